namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Parses a query string into its main elements SELECT and WHERE.
    /// </summary>
    internal sealed class SqlRegexTokenizer : ISqlTokenizer
    {
        #region Fields
        
        private readonly List<string> _parseErrors;

        private readonly ITokenizedSqlQuery _result;
        
        private readonly string _identifierDelimiterPattern;
        #endregion

        #region Constructors

        /// <summary>
        /// Constructor for SqlRegexTokenizer.
        /// </summary>
        /// <param name="query">The sql query to be tokenized.</param>
        /// <param name="identifierDelimiterPattern">The identifier delimiter char for the current Db provider.</param>
        public SqlRegexTokenizer(string query, string identifierDelimiterPattern)
        {
            // The pattern is later applied to alias names; its first group is taken as the bare
            // name.
            this._identifierDelimiterPattern = identifierDelimiterPattern;
            this._parseErrors = new List<string>(1);
            this._result = this.ParseStatement(query);
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Returns a RegexTokenizedSqlQuery object if no error occurred. Otherwise null.        
        /// </summary>
        /// <returns>A ParsedSqlQuery or null.</returns>
        public ITokenizedSqlQuery GetTokenizedQuery()
        {
            return this._result;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Returns all parsing errors if HasParseErrors() == true.
        /// </summary>
        public ReadOnlyCollection<string> ParseErrors
        {
            get
            {
                return this._parseErrors.AsReadOnly();
            }
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Main parsing method for input query. 
        /// Parse errors are saved in _parseErrors.
        /// </summary>
        /// <param name="query">The query to be parsed.</param>
        /// <returns>The parsed elements of query in one object.</returns>
        private ITokenizedSqlQuery ParseStatement(string query)
        {
            // Used if only warnings appeared.
            bool success = true;

            // Uses the unchanged query for comparison reasons.
            string originalQuery = query;

            // Replaces carriage returns and line feeds with spaces, and trims the remaining string.
            query = query.Replace(oldChar: '\r', newChar: ' ');
            // Line breaks become spaces so the patterns below, which use "." without Singleline,
            // can match across the whole query.
            query = query.Replace(oldChar: '\n', newChar: ' ').Trim();

            // Return (and produce error) if SELECT is missing at the beginning.
            if (!query.StartsWith(value: "SELECT", comparisonType: StringComparison.OrdinalIgnoreCase))
            {
                this._parseErrors.Add(item: "SqlRegexTokenizer: Query needs to be in the format SELECT ... WHERE ... ORDER BY ...");
                return null;
            }
            // Produces a warning if a nested SELECT was found.
            if (Regex.Matches(input: query, pattern: @"select(.*?)from", options: RegexOptions.IgnoreCase).Count > 1)
            {
                this._parseErrors.Add(item: "SqlRegexTokenizer: Nested SELECTs are not supported.");
                success = false;
            }

            // If a DISTINCT was found the flag will be set.
            bool distinctFound = query.StartsWith(value: "SELECT DISTINCT", comparisonType: StringComparison.OrdinalIgnoreCase);
            
            // SELECT and FROM are parsed first.
            const string SelectFromRegexPattern = @"SELECT\s+(?:DISTINCT )?(.+?)\sFROM\s+(.+?)\s?((?:LEFT|LEFT OUTER|RIGHT|RIGHT OUTER|FULL OUTER|INNER|CROSS)? JOIN.*|WHERE.*| GROUP BY.*| HAVING.*| ORDER BY.*|$)";

            Match match = Regex.Match(input: query, pattern: SelectFromRegexPattern, options: RegexOptions.IgnoreCase
                                                                                            | RegexOptions.CultureInvariant);

            if (!match.Success)
            {
                this._parseErrors.Add(item: "SqlRegexTokenizer: Can not parse the value of SELECT or FROM. Please check the SQL Query.");
                return null;
            }
            
            // Gets the parsed value of SELECT.
            string selectStatement = match.Result(replacement: "$1");

            int? topOrLimitValue = null;

            // A leading TOP with a bare or bracketed number is split off the column list, so "TOP
            // (5) a, b" gives the limit 5 and the columns " a, b".
            var match2 = Regex.Match(input: selectStatement, pattern: @"^\s*TOP\s*([\(\)0-9]+)(\s+.*)", options: RegexOptions.IgnoreCase | RegexOptions.Singleline);
            
            if (match2.Success)
            {
                // A value too large for an int makes int.Parse throw.
                topOrLimitValue = int.Parse(match2.Groups[1].Value.Trim('(', ')'));
                selectStatement = match2.Groups[2].Value;
            }

            // Gets the parsed value of FROM.
            string fromStatement = match.Result(replacement: "$2");

            // The remainging query is further tokenized.
            query = match.Result(replacement: "$3");
            
            // JOIN and WHERE are parsed after SELECT and FROM.
            const string JoinRegexPattern = @"((LEFT|LEFT OUTER|RIGHT|RIGHT OUTER|FULL OUTER|INNER|CROSS)? JOIN.+?)\s?(WHERE.*| GROUP BY.*| HAVING.*| ORDER BY.*|$)";

            match = Regex.Match(input: query, pattern: JoinRegexPattern, options: RegexOptions.IgnoreCase);

            // Gets the parsed value of JOIN.
            string joinStatement;
            if (match.Success)
            {
                joinStatement = match.Result(replacement: "$1");
                // After a JOIN the rest starts at WHERE or a later clause; without one, the rest
                // keeps its value.
                query = match.Result(replacement: "$3");
            }
            else
            {
                // Since JOIN is optional, do not raise an exception here.
                joinStatement = string.Empty; 
            }

            // The original query without the remaining part that starts with the WHERE clause.
            string queryUntilWhere = originalQuery.Substring(0, originalQuery.TrimEnd().Length - query.Length);

            // Next try to match WHERE clause
            const string WhereRegexPattern = @"WHERE (.+?)\s?(GROUP BY.*| HAVING.*| ORDER BY.*|\bLIMIT\b.*|$)";

            match = Regex.Match(input: query, pattern: WhereRegexPattern, options: RegexOptions.IgnoreCase);
            
            // Gets the parsed value of WHERE.
            string whereStatement;
            if (match.Success)
            {
                whereStatement = match.Result(replacement: "$1");
                query = match.Result(replacement: "$2");
            }
            else
            {
                // Since WHERE is optional, do not raise an exception here.
                whereStatement = string.Empty;
            }

            // Next try to match GROUP BY clause
            const string GroupByRegexPattern = @"GROUP BY (.+?)\s?(HAVING.*| ORDER BY.*|\bLIMIT\b.*|$)";

            match = Regex.Match(input: query, pattern: GroupByRegexPattern, options: RegexOptions.IgnoreCase);

            // Gets the parsed value of GROUP BY.
            string groupByStatement;
            if (match.Success)
            {
                groupByStatement = match.Result(replacement: "$1");
                query = match.Result(replacement: "$2");
            }
            else
            {
                groupByStatement = string.Empty;
            }

            // Next try to match HAVING clause
            const string HavingRegexPattern = @"HAVING (.+?)\s?(ORDER BY.*|\bLIMIT\b.*|$)";

            match = Regex.Match(input: query, pattern: HavingRegexPattern, options: RegexOptions.IgnoreCase);
            
            // Gets the parsed value of HAVING.
            string havingStatement;
            if (match.Success)
            {
                havingStatement = match.Result(replacement: "$1");
                query = match.Result(replacement: "$2");
            }
            else
            {
                // Since HAVING is optional, do not raise an exception here.
                havingStatement = string.Empty;
            }

            // Next try to match ORDER BY clause
            const string OrderByRegexPattern = @"ORDER BY (.+?)\s*?(\bLIMIT\b.*|$)";

            match = Regex.Match(input: query, pattern: OrderByRegexPattern, options: RegexOptions.IgnoreCase);
            
            string orderByStatement, queryUntilOrderBy;

            // Gets the parsed value of ORDER BY.
            if (match.Success)
            {
                orderByStatement = match.Result(replacement: "$1");
                query = match.Result(replacement: "$2");

                // Found with LastIndexOf in the original query, so an "order by " in a subquery
                // before the main one is skipped.
                int orderByIndex = originalQuery.Replace(oldChar: '\r', newChar: ' ').Replace(oldChar: '\n', newChar: ' ').LastIndexOf(value: "order by ", comparisonType: StringComparison.OrdinalIgnoreCase);
                queryUntilOrderBy = orderByIndex >= 0 ? originalQuery.Substring(0, orderByIndex) : originalQuery;
            }
            else
            {
                queryUntilOrderBy = originalQuery;
                // Since ORDER BY is optional, do not raise an exception here.
                orderByStatement = string.Empty;
            }

            // Next try to match LIMIT
            const string LimitRegexPattern = @"LIMIT\s+([0-9]+)";

            match = Regex.Match(input: query, pattern: LimitRegexPattern, options: RegexOptions.IgnoreCase);
            
            // Gets the parsed value of LIMIT.
            int? limit = null;
            if (match.Success)
            {
                // A value too large for an int makes int.Parse throw.
                limit = int.Parse(match.Result("$1"));
            }

            return new RegexTokenizedSqlQuery(
                originalQuery: originalQuery,
                select: selectStatement,
                isDistinct: distinctFound,
                from: fromStatement,
                join: joinStatement,
                where: whereStatement,
                groupBy: groupByStatement,
                topN: topOrLimitValue ?? limit,
                having: havingStatement,
                orderBy: orderByStatement,
                union: null,
                successfullyParsed: success,
                identifierDelimiterPattern: _identifierDelimiterPattern,
                queryUntilOrderBy: queryUntilOrderBy,
                queryUntilWhere: queryUntilWhere);
        }
        #endregion
    }

    internal sealed class RegexTokenizedSqlQuery : TokenizedSqlQuery
    {
        /// <summary>
        /// To deal with parsing errors of SELECT and later use the query for output, more members were needed. Since the original query itself is split during parsing these members exist.
        /// </summary>
        private readonly string _queryUntilOrderBy;

        private readonly string _queryUntilWhere;

        private readonly string _identifierDelimiterPattern;

        public RegexTokenizedSqlQuery(string originalQuery, string select, bool isDistinct, string from, string join, string where, string groupBy, int? topN, string having, string orderBy, string union, bool successfullyParsed, string identifierDelimiterPattern, string queryUntilOrderBy, string queryUntilWhere)
            : base(originalQuery, select, isDistinct, from, join, where, groupBy, having, orderBy, topN, union, successfullyParsed)
        {
            this._identifierDelimiterPattern = identifierDelimiterPattern;
            this._queryUntilOrderBy = queryUntilOrderBy;
            this._queryUntilWhere = queryUntilWhere;
        }

        public string QueryUntilOrderBy
        {
            get
            {
                return this._queryUntilOrderBy;
            }
        }

        public string QueryUntilWhere
        {
            get
            {
                return this._queryUntilWhere;
            }
        }

        /// <summary>
        /// A UNION is never kept; both the parser and the clone pass null.
        /// </summary>
        public override ITokenizedSqlQuery Clone()
        {
            return new RegexTokenizedSqlQuery( 
                originalQuery: this.OriginalSql,
                select: this.Select,
                isDistinct: this.Distinct,
                from: this.From,
                join: this.Join,
                where: this.Where,
                groupBy: this.GroupBy,
                topN: this.Limit,
                having: this.Having,
                orderBy: this.OrderBy,
                union: null,
                successfullyParsed: this.SuccessfullyParsed,
                identifierDelimiterPattern: this._identifierDelimiterPattern,
                queryUntilOrderBy: this._queryUntilOrderBy,
                queryUntilWhere: this._queryUntilWhere).CloneOptionalMembersFrom(this);
        }

        public override void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary)
        {
            // Runs only when parsing succeeded, so the fallback to _queryUntilOrderBy below never
            // applies.
            if (SuccessfullyParsed && Select.ToUpperInvariant().Contains(" AS "))
            {
                string selectNameInQuery = SuccessfullyParsed ? Select : _queryUntilOrderBy;
                
                // Takes each "expression AS name" pair separated by commas or spaces; an
                // expression containing a space or comma outside brackets is matched only from its
                // last part. A bracketed part, nested or not, belongs to the expression, so the AS
                // in CAST(x AS INT) is no alias.
                MatchCollection matches = Regex.Matches(input: selectNameInQuery, pattern: @"((?:[^, ()]|\((?>[^()]|(?<o>\()|(?<-o>\)))*(?(o)(?!))\))+?)\s+AS\s+([^, ()]+)(?=\s|,|$)", options: RegexOptions.IgnoreCase);

                foreach (Match m in matches)
                {
                    string key = m.Result("$2");
                    // When the delimiter pattern matches, its first group is used as the alias,
                    // dropping delimiters such as quotes or brackets.
                    Match dm = Regex.Match(key, _identifierDelimiterPattern);

                    if (dm.Success)
                    {
                        key = dm.Result("$1");
                    }

                    key = key.Trim();

                    // An alias already present in the dictionary throws, so aliases must be unique
                    // across all queries added.
                    if (targetDictionary.ContainsKey(key))
                    {
                        throw new ListLabelException("Queries containing equal aliases are currently not supported");
                    }

                    targetDictionary.Add(key: key, value: m.Result("$1"));
                }
            }
        }
    }
}
