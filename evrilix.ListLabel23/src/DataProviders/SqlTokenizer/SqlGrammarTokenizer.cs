/*
 * Parses a SQL query with an Irony grammar and turns the resulting AST into a tokenized query
 * whose parts are cut from the original text by node spans. The tokenizer does all its work in the
 * constructor: on parser errors or a missing root AST node it keeps the parser messages and no
 * result, and otherwise it wraps the root SqlStatementNode. GrammarTokenizedSqlQuery copies each
 * clause's inner text into the base class and records alias-to-column pairs from the select list.
 * It can hand those pairs to a shared dictionary that rejects repeated aliases.
 */
namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data;
    using System.Linq;
    using Irony;
    using Irony.Ast;
    using Irony.Parsing;

    internal sealed class SqlGrammarTokenizer : ISqlTokenizer
    {
        #region Fields

        /// <summary>
        /// Holds the parser messages of a failed parse; it is empty otherwise.
        /// </summary>
        private readonly List<LogMessage> _parseErrors;

        private readonly ITokenizedSqlQuery _result;
        #endregion

        #region Constructors

        /// <summary>
        /// Constructor for SqlGrammarTokenizer.
        /// </summary>
        /// <param name="query">The sql query to be tokenized.</param>
        /// <param name="parseTable">The LanguageData for the Irony language.</param>
        public SqlGrammarTokenizer(string query, LanguageData parseTable)
        {
            if (parseTable == null)
            {
                throw new ArgumentNullException(@"sqlGrammar for SqlGrammarTokenizer is null");
            }

            if (query == null)
            {
                throw new ArgumentNullException(@"query for SqlGrammarTokenizer is null");
            }

            // Starts empty so that ParseErrors returns an empty collection, not null, after a
            // successful parse.
            this._parseErrors = new List<LogMessage>(0);

            Parser parser = new Parser(parseTable);

            ParseTree parseTree = parser.Parse(query);

            // A query that parses but yields no root AST node is treated like a failed parse.
            if (parseTree.HasErrors() || parseTree.Root.AstNode == null)
            {
                // The list held from here on is the parse tree's own message list, and
                // GetTokenizedQuery returns null in this case.
                this._parseErrors = parseTree.ParserMessages;
                return;
            }

            this._result = new GrammarTokenizedSqlQuery(parseTree.Root.AstNode as SqlStatementNode, query);
        }
        #endregion

        #region Properties
        
        /// <summary>
        /// Returns all parsing errors if HasParseErrors() == true.
        /// </summary>
        public ReadOnlyCollection<LogMessage> ParseErrors
        {
            get
            {
                return this._parseErrors.AsReadOnly();
            }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Returns a GrammarTokenizedSqlQuery object if no error occurred. Otherwise null.        
        /// </summary>
        /// <returns>A ParsedSqlQuery or null.</returns>
        public ITokenizedSqlQuery GetTokenizedQuery()
        {
            // This is null when the constructor recorded parse errors.
            return this._result;
        }
        #endregion
    }

    internal sealed class GrammarTokenizedSqlQuery : TokenizedSqlQuery
    {
        /// <summary>
        /// Creates the object from all possible params. Intentionally set private.
        /// </summary>
        private GrammarTokenizedSqlQuery(string originalQuery, string select, bool isDistinct, string from, string join, string where, string groupBy, string having, string orderBy, int? topOrLimit, string union, Dictionary<string, string> userDefinedAliases)
            : base(originalQuery, select, isDistinct, from, join, where, groupBy, having, orderBy, topOrLimit, union, true)
        {
            this._userDefinedAliases = userDefinedAliases;
        }

        /// <summary>
        /// Each part is the trimmed source text under that node's span. TopOrLimit comes from the
        /// statement as parsed, and the query is always flagged as successfully parsed.
        /// </summary>
        public GrammarTokenizedSqlQuery(SqlStatementNode statement, string originalQuery)
            : base(
                originalQuery,
                statement.Select.GetInnerText(originalQuery),
                statement.Select.SelectType.IsDistinct,
                statement.From.GetInnerText(originalQuery),
                statement.Join.GetInnerText(originalQuery),
                statement.Where.GetInnerText(originalQuery),
                statement.GroupBy.GetInnerText(originalQuery),
                statement.Having.GetInnerText(originalQuery),
                statement.OrderBy.GetInnerText(originalQuery),
                statement.TopOrLimit,
                statement.Union.GetInnerText(originalQuery),
                true)
        {
            this._userDefinedAliases = this.ExtractUserDefinedAliases(statement, originalQuery);
        }

        private readonly Dictionary<string, string> _userDefinedAliases;

        /// <summary>
        /// Creates a copy of this object and all overrides.
        /// </summary>
        /// <returns>An identical copy of this ITokenizedSqlQuery object.</returns>
        public override ITokenizedSqlQuery Clone()
        {
            // The alias dictionary is passed by reference, so the copy and this object share it;
            // the override values are copied afterwards by CloneOptionalMembersFrom.
            return new GrammarTokenizedSqlQuery(
                                this.OriginalSql,
                                this.Select,
                                this.Distinct,
                                this.From,
                                this.Join,
                                this.Where,
                                this.GroupBy,
                                this.Having,
                                this.OrderBy,
                                this.Limit,
                                this.Union,
                                this._userDefinedAliases).CloneOptionalMembersFrom(this);
        }

        /// <summary>
        /// Maps each aliased column's alias text to its column definition text, so 'price * qty AS
        /// total' gives total -&gt; price * qty. Columns without an alias are left out, and
        /// Dictionary.Add throws if an alias repeats within one select.
        /// </summary>
        private Dictionary<string, string> ExtractUserDefinedAliases(SqlStatementNode statement, string originalQuery)
        {
            Dictionary<string, string> extractedAliases = new Dictionary<string, string>(statement.Select.SelectedColumns.Count);

            foreach (SelectItem item in statement.Select.SelectedColumns)
            {
                if (item.Alias != null)
                {
                    extractedAliases.Add(item.Alias.GetInnerText(originalQuery), item.ColumnDefinition.GetInnerText(originalQuery));
                }
            }

            return extractedAliases;
        }

        public override void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary)
        {
            foreach (var kvp in this._userDefinedAliases)
            {
                // The check runs per alias, so the aliases before a clash are already in the
                // target when the exception is thrown.
                if (targetDictionary.ContainsKey(kvp.Key))
                {
                    throw new ListLabelException("Queries containing equal aliases are currently not supported");
                }

                targetDictionary.Add(kvp.Key, kvp.Value);
            }
        }
    }
}
