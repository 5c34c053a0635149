namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    using System.Collections.Generic;
    using System.Data;
    using System.Text;

    /// <summary>
    /// Contains parts of a parsed sql query.
    /// </summary>
    internal abstract class TokenizedSqlQuery : ITokenizedSqlQuery
    {
        #region Fields

        private readonly bool _successfullyParsed;

        private readonly string _originalQuery;

        private readonly string _select;

        private readonly int? _topNLimit;

        private readonly bool _isDistinct;

        private readonly string _from;

        private readonly string _join;

        private readonly string _where;

        private readonly string _groupBy;

        private readonly string _having;

        private readonly string _orderBy;

        private readonly string _union;
        #endregion

        #region Properties

        /// <summary>
        /// The original SQL query which is internally used. This part of an override cannot be replaced by a custom value.
        /// </summary>
        public string OriginalSql
        {
            get
            {
                return this._originalQuery;
            }
        }

        /// <summary>
        /// Parsed value of SELECT. Does contain the elements of the select without "SELECT ". Use SelectOverride to get a Property to set.
        /// </summary>
        public string Select
        {
            get
            {
                return this._select;
            }
        }

        /// <summary>
        /// Parsed value of TOP or LIMIT. Can be overridden by LimitOverride. Returns null if no TOP or LIMIT is set.
        /// </summary>
        public int? Limit
        {
            get
            {
                return this._topNLimit;
            }
        }

        /// <summary>
        /// Parsed value of DISTINCT. Can be overridden by DistinctOverride.
        /// </summary>
        public bool Distinct
        {
            get
            {
                return this._isDistinct;
            }
        }

        /// <summary>
        /// Parsed value of FROM. Does contain the elements of the from without "FROM ". Use FromOverride to get a Property to set.
        /// </summary>
        public string From
        {
            get
            {
                return this._from;
            }
        }

        /// <summary>
        /// Parsed value of JOIN. Does contain the elements of the join without "JOIN ". Use JoinOverride to get a Property to set.
        /// </summary>
        public string Join
        {
            get
            {
                return this._join;
            }
        }

        /// <summary>
        /// Parsed value of WHERE. Does contain the elements of the where without "WHERE ". Use WhereOverride or AndWhere to set.
        /// </summary>
        public string Where
        {
            get
            {
                return this._where;
            }
        }

        /// <summary>
        /// Parsed value of GROUP BY. Does contain the elements of the group by without "GROUP BY ".
        /// </summary>
        public string GroupBy
        {
            get
            {
                return this._groupBy;
            }
        }

        /// <summary>
        /// Parsed value of HAVING. Does contain the elements of the having without "HAVING ".
        /// </summary>
        public string Having
        {
            get
            {
                return this._having;
            }
        }

        /// <summary>
        /// Parsed value of UNION.
        /// </summary>
        public string Union
        {
            get
            {
                return this._union;
            }
        }

        /// <summary>
        /// Parsed value of ORDER BY. Does contain the elements of the order by without "ORDER BY ". Use OrderByOverride to get a Property to set.
        /// </summary>
        public string OrderBy
        {
            get
            {
                return this._orderBy;
            }
        }

        /// <summary>
        /// True if SqlQuery could be successfully parsed, otherwise false.
        /// </summary>
        public bool SuccessfullyParsed
        {
            get
            {
                return this._successfullyParsed;
            }
        }

        /// <summary>
        /// Overrides the parsed SELECT and will be used in ToSql(). For origin query part use OriginalSql.
        /// </summary>
        public string SelectOverride { get; set; }

        /// <summary>
        /// Appends the specified where clause to the parsed WHERE if existent. For origin query part use OriginalSql.
        /// </summary>
        public string AndWhere { get; set; }

        /// <summary>
        /// Overrides the parsed WHERE. For origin query part use OriginalSql, and you can append the string with AndWhere.
        /// </summary>
        public string WhereOverride { get; set; }

        /// <summary>
        /// Overrides the parsed ORDER BY. For origin query part use OriginalSql.
        /// </summary>
        public string OrderByOverride { get; set; }

        /// <summary>
        /// Overrides the parsed FROM. For origin query part use OriginalSql.
        /// </summary>
        public string FromOverride { get; set; }

        /// <summary>
        /// Overrides the parsed JOIN. For origin query part use OriginalSql.
        /// </summary>
        public string JoinOverride { get; set; }

        /// <summary>
        /// Overrides the parsed DISTINCT. If the parsed value was harmful, it can be set to false.
        /// </summary>
        public bool? DistinctOverride { get; set; }

        /// <summary>
        /// Overrides the parsed TOP or LIMIT.  If the parsed value was harmful, it can be set to another value.
        /// </summary>
        public int? LimitOverride { get; set; }
        #endregion

        #region ConstructorAbstract
        /// <summary>
        /// Parsed parts are fixed once built; only the Override properties and AndWhere can be
        /// changed later.
        /// </summary>
        public TokenizedSqlQuery(string originalQuery, string select, bool isDistinct, string from, string join, string where, string groupBy, string having, string orderBy, int? topNLimit, string union, bool successfullyParsed)
        {
            this._successfullyParsed = successfullyParsed;

            this._originalQuery = originalQuery;

            this._select = select;
            this._isDistinct = isDistinct;

            this._from = from;
            
            this._join = join;
            this._where = where;
            this._groupBy = groupBy;
            this._having = having;
            this._orderBy = orderBy;

            this._union = union;

            this._topNLimit = topNLimit;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Concatenates fields of the query and overrides, and optionally add TOP or LIMIT into the statement.
        /// </summary>
        /// <param name="dbComandType">Identifies which statements to use.</param>
        /// <returns>The combined query.</returns>
        public string ToSql(DbCommandType dbComandType)
        {
            var stringBuilder = new StringBuilder();
            // The output starts with a line break, so the text begins with an empty line.
            stringBuilder.AppendLine();
            stringBuilder.Append("SELECT ");
            
            int? validLimit;

            // A DistinctOverride of false switches DISTINCT off even when the query had it; null
            // keeps the parsed value.
            if ((this.DistinctOverride ?? this.Distinct))
            {
                stringBuilder.Append("DISTINCT ");
            }
            
            validLimit = this.LimitOverride ?? this.Limit;

            if (validLimit != null)
            {
                // SQL Server and Access place the limit as TOP after SELECT; the other systems are
                // handled after ORDER BY, and any other command type gets no limit.
                if (dbComandType == DbCommandType.SqlCommand || dbComandType == DbCommandType.AccessCommand)
                {
                    stringBuilder.Append("TOP ");
                    stringBuilder.Append(validLimit.Value.ToString());
                    stringBuilder.Append(" ");
                }
            }

            // An empty SelectOverride counts as not set, so it cannot clear the column list.
            if (!string.IsNullOrEmpty(this.SelectOverride))
            {
                stringBuilder.AppendLine(this.SelectOverride);
            }
            else if (!string.IsNullOrEmpty(this.Select))
            {
                stringBuilder.AppendLine(this.Select);
            }

            // Unlike SelectOverride, an empty FromOverride or JoinOverride is used and removes the
            // parsed clause.
            if (this.FromOverride != null)
            {
                stringBuilder.Append("FROM ").AppendLine(this.FromOverride);
            }
            else if (!string.IsNullOrEmpty(this.From))
            {
                stringBuilder.Append("FROM ").AppendLine(this.From);
            }

            if (this.JoinOverride != null)
            {
                stringBuilder.AppendLine(this.JoinOverride);
            }
            else if (!string.IsNullOrEmpty(this.Join))
            {
                stringBuilder.AppendLine(this.Join);
            }

            bool appendWhere = !string.IsNullOrEmpty(this.AndWhere);
            // WhereOverride replaces the parsed condition even when empty, then AndWhere is added
            // on top.
            string effectiveWhere = this.WhereOverride != null ? this.WhereOverride : this.Where;

            if (appendWhere)
            {
                if (string.IsNullOrEmpty(effectiveWhere))
                {
                    stringBuilder.Append("WHERE ").AppendLine(this.AndWhere);
                }
                else
                {
                    // Both conditions are put in brackets so an OR in either one stays inside its
                    // own side. For where "a=1 OR b=2" and AndWhere "c=3" this gives "WHERE (a=1
                    // OR b=2) AND (c=3)". No line break follows this branch.
                    stringBuilder.Append("WHERE (").Append(effectiveWhere).Append(") AND (").Append(this.AndWhere).Append(')');
                }
            }
            else if (!string.IsNullOrEmpty(effectiveWhere))
            {
                stringBuilder.Append("WHERE ").AppendLine(effectiveWhere);
            }

            if (!string.IsNullOrEmpty(this.GroupBy))
            {
                stringBuilder.Append("GROUP BY ").AppendLine(this.GroupBy);
            }

            if (!string.IsNullOrEmpty(this.Having))
            {
                stringBuilder.Append("HAVING ").AppendLine(this.Having);
            }

            if (!string.IsNullOrEmpty(this.Union))
            {
                stringBuilder.AppendLine(this.Union);
            }

            // An empty OrderByOverride removes the parsed ORDER BY; only null keeps it.
            if (this.OrderByOverride != null)
            {
                if (this.OrderByOverride.Length > 0)
                {
                    stringBuilder.Append("ORDER BY ").AppendLine(this.OrderByOverride);
                }
            }
            else if (!string.IsNullOrEmpty(this.OrderBy))
            {
                stringBuilder.Append("ORDER BY ").AppendLine(this.OrderBy);
            }


            if (validLimit != null)
            {
                // PostgreSQL and MySQL get LIMIT at the end, after ORDER BY.
                if (dbComandType == DbCommandType.PostgresSQLCommand || dbComandType == DbCommandType.MySqlCommand)
                {
                    stringBuilder.Append("LIMIT ");
                    stringBuilder.Append(validLimit.Value.ToString());
                    stringBuilder.Append(" ");
                }
                else if (dbComandType == DbCommandType.OracleCommand)
                {
                    // Oracle wraps the whole statement and filters by ROWNUM in the outer query.
                    // For a limit of 10 the text becomes "SELECT * FROM( ... ) WHERE ROWNUM <=
                    // 10".
                    stringBuilder.Insert(0, "SELECT * FROM( ");
                    stringBuilder.Append(" ) WHERE ROWNUM <= ");
                    stringBuilder.Append(validLimit.Value.ToString());
                }
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Copies every override except LimitOverride, which a clone does not take over.
        /// </summary>
        protected ITokenizedSqlQuery CloneOptionalMembersFrom(ITokenizedSqlQuery source)
        {
            this.SelectOverride = source.SelectOverride;
            this.AndWhere = source.AndWhere;
            this.OrderByOverride = source.OrderByOverride;
            this.FromOverride = source.FromOverride;
            this.JoinOverride = source.JoinOverride;
            this.WhereOverride = source.WhereOverride;
            this.DistinctOverride = source.DistinctOverride;

            return this;
        }

        public abstract ITokenizedSqlQuery Clone();

        public abstract void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary);

        #endregion
    }

}
