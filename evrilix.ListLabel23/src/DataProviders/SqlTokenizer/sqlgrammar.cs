/*
 * Defines an Irony grammar for a SQL SELECT dialect that the parser uses to turn query text into
 * an AST. The constructor turns on AST creation and then calls InitializeGrammar, which builds the
 * terminals and non-terminals and wires their rules, with Root set to a single statement. Clause
 * non-terminals map to specific node types such as SelectNode, FromNode or WhereNode, while most
 * helper terms map to DummyNode. Identifiers come from CreateSqlIdentifierTerminal and
 * GetColumnOrTableIdentifier, which accept plain, bracketed, double-quoted and back-ticked names.
 * Comments are registered as non-grammar terminals, so the scanner skips them between tokens.
 */
using System;
using Irony;
using Irony.Ast;
using Irony.Parsing;
using System.Collections.Generic;
using System.Globalization;
using System.ComponentModel;

namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
    /// <summary>
    /// EditorBrowsable(Never) hides the class from IntelliSense listings, and the Language
    /// attribute gives the grammar its display name in Irony tooling.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Language("SelratecSql")]
    public sealed class SqlGrammar : Grammar
    {
        /// <summary>
        /// These three names are given to the alias non-terminals built in InitializeGrammar, so
        /// the strings are defined in one place.
        /// </summary>
        internal const string AliasPrefix = "aliasPrefix";
        internal const string AsAlias = "asAlias";
        internal const string OptAsAlias = "optAsAlias";

        #region Constructors
        /// <summary>
        /// Passing false to the base constructor makes the grammar case-insensitive, so keywords
        /// such as SELECT, select and Avg all match.
        /// </summary>
        internal SqlGrammar()
            : base(false)
        {
            // CreateAst makes the parser build AST nodes from the AstConfig.NodeType set on each
            // term, not just a parse tree.
            LanguageFlags |= LanguageFlags.CreateAst;

            this.InitializeGrammar();
        }
        #endregion

        private void InitializeGrammar()
        {
            // Single-quoted strings, where a doubled quote stands for one quote character
            // ('it''s'). The N prefix also allows N'text'.
            var sqlString = new StringLiteral("string", "'", StringOptions.AllowsDoubledQuote);
            sqlString.AddPrefix("N", StringOptions.None);

            // Comment terminals go into NonGrammarTerminals, so they may appear anywhere between
            // tokens without appearing in any rule.
            this.AddCommentTerminals(NonGrammarTerminals);

            var sqlNumber = new NumberLiteral("number");
            // A number in parentheses, used only by TOP so that both TOP 10 and TOP (10) parse.
            var parNumber = new NonTerminal("numberInBrackets", typeof(NumberInBracketsNode));
            parNumber.Rule = "(" + sqlNumber + ")";
        
            var sqlIdentifier = this.CreateSqlIdentifierTerminal("identifier");
            // The output terminal gets the same node type, so tokens reported through it also
            // produce a DummyNode.
            sqlIdentifier.AstConfig.NodeType = typeof(DummyNode);
            sqlIdentifier.OutputTerminal.AstConfig.NodeType = typeof(DummyNode);
            sqlString.AstConfig.NodeType = typeof(DummyNode);
            sqlNumber.AstConfig.NodeType = typeof(DummyNode);

            // One segment of a dotted name. It accepts a plain identifier or a bracketed,
            // double-quoted or back-ticked one.
            var sqlIdentifierPart = GetColumnOrTableIdentifier(this, "columnRefPart");
            var comma = ToTerm(",");
            var dot = ToTerm(".");

            var sqlNull = ToTerm("NULL");
            var sqlNot = ToTerm("NOT");
            var sqlSelect = ToTerm("SELECT");
            var sqlFrom = ToTerm("FROM");
            var sqlAs = ToTerm("AS");
            var sqlCount = ToTerm("COUNT");
            var sqlJoin = ToTerm("JOIN");
            var sqlOn = ToTerm("ON");
            var sqlBy = ToTerm("BY");
            var sqlCase = ToTerm("CASE");
            var sqlInner = ToTerm("INNER");
            var sqlLeft = ToTerm("LEFT");
            var sqlOuter = ToTerm("OUTER");
            var sqlRight = ToTerm("RIGHT");
            var sqlFull = ToTerm("FULL");
            var sqlUnion = ToTerm("UNION");
            var sqlAll = ToTerm("ALL");

            // A column or table reference made of one or more dotted segments.
            var sqlColumnRef = new NonTerminal("columnRef", typeof(ColumnRef));     // table.col1.col2
            var sqlStatement = new NonTerminal("sqlStatement", typeof(SqlStatementNode));
            var selectClause = new NonTerminal("selectClause", typeof(SelectNode));
            var columnList = new NonTerminal("columnList", typeof(DummyNode));
            var orderList = new NonTerminal("orderList", typeof(DummyNode));
            var orderMember = new NonTerminal("orderMember", typeof(DummyNode));
            var orderDirOpt = new NonTerminal("orderDirOpt", typeof(DummyNode));
            var orderNullTypeOpt = new NonTerminal("orderNullTypeOpt", typeof(DummyNode));
            var whereClauseOpt = new NonTerminal("whereClauseOpt", typeof(WhereNode));
            var expression = new NonTerminal("expression", typeof(DummyNode));
            var exprList = new NonTerminal("exprList", typeof(DummyNode));
            var selRestrOpt = new NonTerminal("selRestrOpt", typeof(SelectTypeNode));
            var selTopN = new NonTerminal("selTopN", typeof(TopNOrLimitNode));
            var selectDefinition = new NonTerminal("selectDefinition", typeof(DummyNode));
            var allColsOfTable = new NonTerminal("allColsOfTable", typeof(DummyNode));
            var fromClauseOpt = new NonTerminal("fromClauseOpt", typeof(FromNode));
            var joinChainOpt = new NonTerminal("joinChainOpt", typeof(JoinNode));
            var joinSource = new NonTerminal("joinSource", typeof(DummyNode));
            var joinOnOpt = new NonTerminal("joinOnOpt", typeof(DummyNode));
            var joinClause = new NonTerminal("joinClause", typeof(DummyNode));
            var joinKindOpt = new NonTerminal("joinKindOpt", typeof(DummyNode));
            var unionClauseOpt = new NonTerminal("unionClauseOpt", typeof(UnionNode));
            var groupByOpt = new NonTerminal("groupClauseOpt", typeof(GroupByNode));
            var groupList = new NonTerminal("groupItemList", typeof(DummyNode));
            var groupMember = new NonTerminal("groupItemList", typeof(DummyNode));
            var havingClauseOpt = new NonTerminal("havingClauseOpt", typeof(HavingNode));
            var orderClauseOpt = new NonTerminal("orderClauseOpt", typeof(OrderByNode));
            var limitClauseOpt = new NonTerminal("limitClauseOpt", typeof(TopNOrLimitNode));
            var selectList = new NonTerminal("selectListItems", typeof(SelectItemList));
            var selectItem = new NonTerminal("selectItem", typeof(SelectItem));
            var asOpt = new NonTerminal("asOpt", typeof(DummyNode));
            var aggregateFunction = new NonTerminal("aggregate", typeof(DummyNode));
            var aggregateArg = new NonTerminal("aggregateArg", typeof(DummyNode));
            var aggregateName = new NonTerminal("aggregateName", typeof(DummyNode));
            var tuple = new NonTerminal("tuple", typeof(DummyNode));
            var term = new NonTerminal("term", typeof(DummyNode));
            var unaryExpr = new NonTerminal("unExpr", typeof(DummyNode));
            var unaryOp = new NonTerminal("unOp", typeof(DummyNode));
            var binExpr = new NonTerminal("binExpr", typeof(DummyNode));
            var binOp = new NonTerminal("binOp", typeof(DummyNode));
            var betweenExpr = new NonTerminal("betweenExpr", typeof(DummyNode));
            var inExpr = new NonTerminal("inExpr", typeof(DummyNode));
            var parExpression = new NonTerminal("parExpression", typeof(DummyNode));
            var parSelectStmt = new NonTerminal("parSelectStmt", typeof(DummyNode));
            var caseWhenExpr = new NonTerminal("caseWhenExpr", typeof(DummyNode));
            var notOpt = new NonTerminal("notOpt", typeof(DummyNode));
            var functionCall = new NonTerminal("funCall", typeof(DummyNode));
            var castFuncCall = new NonTerminal("castFuncCall", typeof(DummyNode));
            var extractFuncCall = new NonTerminal("extractFuncCall", typeof(DummyNode));
            var statementLine = new NonTerminal("stmtLine", typeof(DummyNode));
            var semicolonOpt = new NonTerminal("semicolonOpt", typeof(DummyNode));
            var functionArgs = new NonTerminal("funArgs", typeof(DummyNode));
            var inStmt = new NonTerminal("inStmt", typeof(DummyNode));
            var typeDef = new NonTerminal("typeDef", typeof(DummyNode));
            var dateLiteral = new NonTerminal("dateLiteral", typeof(DummyNode));

            // Query parameters start with @ or : followed by word characters, for example
            // @customerId or :id.
            var queryParam = new RegexBasedTerminal("queryParam", @"[@:]\w+");
            queryParam.AstConfig.NodeType = typeof(DummyNode);

            #region Rules
            // 6.2.3  <sql statement>
            Root = sqlStatement;
            // Clauses must appear in this fixed order. fromClauseOpt has no Empty alternative, so
            // a FROM clause is required. joinChainOpt matches zero or more joins, and each other
            // clause may be empty.
            sqlStatement.Rule =
                selectClause 
                + fromClauseOpt
                + joinChainOpt
                + whereClauseOpt
                + groupByOpt
                + havingClauseOpt
                + unionClauseOpt
                + orderClauseOpt
                + limitClauseOpt
                + semicolonOpt;
            
            // MakePlusRule builds a dot-separated list of at least one segment. For example,
            // dbo.Orders.Id yields three segments.
            sqlColumnRef.Rule = MakePlusRule(sqlColumnRef, dot, sqlIdentifierPart);
            columnList.Rule = MakePlusRule(columnList, comma, sqlColumnRef);
            semicolonOpt.Rule = Empty | ";";

            //Expressions
            exprList.Rule = MakePlusRule(exprList, comma, expression);
            // binExpr is left and right recursive through expression. The ambiguity this creates
            // is resolved by the operator precedences registered near the end of
            // InitializeGrammar.
            expression.Rule =
                term |
                unaryExpr |
                binExpr |
                betweenExpr;

            term.Rule =
                sqlString |
                sqlNumber |
                functionCall |
                dateLiteral | 
                sqlColumnRef |
                tuple |
                queryParam |
                parSelectStmt |
                caseWhenExpr;

            dateLiteral.Rule = ToTerm("DATE") + sqlString;

            // ( expression, expression )
            tuple.Rule = "(" + exprList + ")";
            // PreferShiftHere tells the parser to shift on a conflict at this point. This helps
            // the parser choose between parExpression and tuple, which both start with "(".
            parExpression.Rule = 
                 ToTerm("(") + expression
                 + PreferShiftHere()
                 + ")";
            // A whole nested statement in parentheses, usable as a term, a select item or a FROM
            // source.
            parSelectStmt.Rule = "(" + sqlStatement + ")";
            
            // Unary operators apply to a term, not a full expression, so -a + b parses as (-a) +
            // b.
            unaryExpr.Rule = unaryOp + term;
            unaryOp.Rule = sqlNot | "+" | "-" | "~";
            binExpr.Rule = expression + binOp + expression;
            // NOT LIKE and NOT IN are two-token operators. binOp inherits the precedence of its
            // operator token through the InheritPrecedence flag set at the end.
            binOp.Rule =
                ToTerm("+") | "-" | "*" | "/" | "%" |
                "||" | "&" | "|" | "^" |
                "=" | ">" | "<" | ">=" | "<=" | "<>" | "!=" | "!<" | "!>" |
                 "AND" | "OR" | "LIKE" | sqlNot + "LIKE" | "IN" | sqlNot + "IN" | "IS";

            // Only one WHEN/THEN pair with a required ELSE is accepted, either bare or wrapped in
            // parentheses.
            caseWhenExpr.Rule =
                ("(" + sqlCase + "WHEN" + expression + "THEN" + expression + "ELSE" + expression + "END" + PreferShiftHere() + ")") |
                (sqlCase + "WHEN" + expression + "THEN" + expression + "ELSE" + expression + "END");
            
            // Operands are terms rather than expressions, so in x NOT BETWEEN 1 AND 10 the AND
            // belongs to BETWEEN and is not read as the logical operator.
            betweenExpr.Rule = term + notOpt + "BETWEEN" + term + "AND" + term;
            notOpt.Rule = Empty | sqlNot;
            
            //Type definition  (name or name(size))
            typeDef.Rule = sqlIdentifier | (sqlIdentifier + "(" + sqlNumber + ")");

            // The function name is a columnRef, so a dotted name such as schema.fn(...) works.
            // Arguments are either a full nested statement or a comma list of one or more
            // expressions.
            functionCall.Rule =
                sqlColumnRef + "(" + functionArgs + ")" |
                castFuncCall |
                extractFuncCall;

            // CAST takes a term and a type that may carry a size, for example CAST(price AS
            // DECIMAL(10)).
            castFuncCall.Rule = ToTerm("CAST") + "(" + term + sqlAs + typeDef + ")";
            // EXTRACT takes a field identifier and a column, for example EXTRACT(YEAR FROM
            // orderDate).
            extractFuncCall.Rule = ToTerm("EXTRACT") + "(" + sqlIdentifier + sqlFrom + sqlColumnRef + ")";
            functionArgs.Rule = sqlStatement | exprList;
            inStmt.Rule = expression + "IN" + "(" + exprList + ")";
            #endregion
            
            #region rules for expressions, and operator precedences
            //Alias declaration for select list.  optAs alias | alias =
            var aliasPrefix = new NonTerminal(AliasPrefix, typeof(AliasNode));
            var optAsAlias = new NonTerminal(OptAsAlias, typeof(AliasNode));
            var alias = new NonTerminal(AsAlias, typeof(AliasNode));

            // Alias written with AS, for example AS total. PreferShiftHere favours consuming AS
            // when the parser hits a conflict at this point.
            alias.Rule = PreferShiftHere() + sqlAs + sqlColumnRef;
            // Prefix alias form, as in Total = SUM(amount), where the name comes before an equals
            // sign.
            aliasPrefix.Rule = sqlColumnRef + "=";
            // Trailing alias, with or without AS. Empty allows items with no alias at all.
            optAsAlias.Rule = Empty | (asOpt + sqlColumnRef);
            asOpt.Rule = Empty | (PreferShiftHere() + sqlAs);
            #endregion
            
            #region SQL SELECT
            
            // 1.1  <SELECT expression>
            selectClause.Rule =
               sqlSelect + selRestrOpt + selTopN + selectDefinition;
            
            // 1.1  SELECT - select list
            selectDefinition.Rule = "*" | allColsOfTable |selectList;
            // One or more comma-separated select items. Most item kinds accept either a prefix
            // alias or a trailing alias. Parenthesized sub-selects, parenthesized expressions and
            // bare binary expressions accept only the trailing form.
            selectList.Rule = MakePlusRule(selectList, comma, selectItem);
            selectItem.Rule =
                aliasPrefix + caseWhenExpr |
                caseWhenExpr + optAsAlias |
                aliasPrefix + aggregateFunction |
                aggregateFunction + optAsAlias |
                aliasPrefix + sqlString |
                sqlString + optAsAlias |
                aliasPrefix + sqlNumber |
                sqlNumber + optAsAlias |
                aliasPrefix + functionCall |
                functionCall + optAsAlias |
                parSelectStmt + optAsAlias |
                aliasPrefix + sqlColumnRef |
                sqlColumnRef + optAsAlias |
                parExpression + optAsAlias |
                binExpr + optAsAlias;
            // All columns of one table, for example Orders.*.
            allColsOfTable.Rule = sqlColumnRef + ".*";
            selRestrOpt.Rule = Empty | "DISTINCT";
            // TOP accepts a bare number or a parenthesized one. TOP and DISTINCT both follow
            // SELECT, with DISTINCT first.
            selTopN.Rule = Empty | ("TOP" + sqlNumber) | ("TOP" + parNumber);
            
            aggregateFunction.Rule = aggregateName + "(" + aggregateArg + ")";
            aggregateArg.Rule = expression | "*";
            // The grammar is case-insensitive, so these names also match in any letter case, such
            // as SUM or count.
            aggregateName.Rule =
                sqlCount | "Avg" | "Min" | "Max" |
                "StDev" | "StDevP" | "Sum" |
                "Var" | "VarP";
            
            #endregion

            #region SQL FROM

            // 4.2  <FROM expression>
            var fromListSource = new NonTerminal("fromListItem", typeof(DummyNode)); 
            // A FROM source is a table reference, a sub-select or a function call, each with an
            // optional alias.
            fromListSource.Rule = (sqlColumnRef + optAsAlias) |
                                 (parSelectStmt + optAsAlias) |
                                 (functionCall + optAsAlias);
             
            var fromListItems = new NonTerminal("fromItems", typeof(DummyNode));
            fromListItems.Rule = MakePlusRule(fromListItems,comma, fromListSource);

            // At least one source is required after FROM, and several sources are separated by
            // commas.
            fromClauseOpt.Rule = sqlFrom + fromListItems;

            var joinOuterOpt = new NonTerminal("joinOuterOpt", typeof(DummyNode));
            joinOuterOpt.Rule = Empty | "OUTER";

            var sqlLeftJoin = new NonTerminal("leftJoin", typeof(DummyNode));
            // LEFT JOIN and LEFT OUTER JOIN both match here, because OUTER is optional.
            sqlLeftJoin.Rule = sqlLeft + joinOuterOpt + sqlJoin;
            var sqlRightJoin = new NonTerminal("leftJoin", typeof(DummyNode));
            sqlRightJoin.Rule = sqlRight + joinOuterOpt + sqlJoin;
            var sqlInnerJoin = new NonTerminal("innerJoin", typeof(DummyNode));
            sqlInnerJoin.Rule = sqlInner + sqlJoin;
            var sqlFullJoin = new NonTerminal("fullOuterJoin", typeof(DummyNode));
            // FULL requires OUTER, so FULL JOIN alone does not match this rule.
            sqlFullJoin.Rule = sqlFull + sqlOuter + sqlJoin;

            // A bare JOIN is also accepted, so a join kind must always be present.
            joinKindOpt.Rule = sqlJoin | sqlLeftJoin | sqlRightJoin | sqlInnerJoin | sqlFullJoin;

            // A join source is either a comma list of table references or a sub-select.
            joinSource.Rule = columnList | parSelectStmt;
            // ON is optional, so a join may appear without a condition.
            joinOnOpt.Rule = Empty | (sqlOn + expression);

            // Each join carries its own optional alias and condition. MakeStarRule allows any
            // number of joins in a row.
            joinClause.Rule = joinKindOpt + joinSource + optAsAlias + joinOnOpt;
            joinChainOpt.Rule = MakeStarRule(joinChainOpt, joinClause);
            #endregion

            #region SQL UNION
            var unionClauseType = new NonTerminal("unionClauseType", typeof(DummyNode));
            var baseUnionSelectClause = new NonTerminal("baseUnionSelectClause", typeof(DummyNode));
            var parUnionSelect = new NonTerminal("parUnionSelect", typeof(DummyNode));

            // UNION -> UNION [ALL]
            unionClauseType.Rule = sqlUnion | (sqlUnion + sqlAll);
            // This mirrors the statement without UNION, ORDER BY or LIMIT. Because of that, a
            // statement holds at most one top-level UNION, and the second branch can only take
            // ORDER BY when it is parenthesized.
            baseUnionSelectClause.Rule = selectClause + fromClauseOpt +
                                         joinChainOpt + whereClauseOpt + groupByOpt + havingClauseOpt;
            parUnionSelect.Rule = "(" + baseUnionSelectClause + orderClauseOpt + ")";

            // UNION and UNION ALL can each be followed by a bare or a parenthesized select.
            unionClauseOpt.Rule = Empty | (unionClauseType + parUnionSelect) | (unionClauseType + baseUnionSelectClause);
            #endregion

            #region SQL WHERE
            // 5  <WHERE expression>
            whereClauseOpt.Rule = Empty | ("WHERE" + expression);
            #endregion

            #region GROUP BY
            // 6  <GROUP expression>
            groupMember.Rule = sqlColumnRef | functionCall;
            // GROUP BY takes one or more column references or function calls.
            groupList.Rule = MakePlusRule(groupList, comma, groupMember);
            groupByOpt.Rule = Empty | ("GROUP" + sqlBy + groupList);
            
            havingClauseOpt.Rule = Empty | ("HAVING" + expression);
            #endregion

            #region ORDER BY
            // ORDER BY members are column references only, each with an optional direction and
            // null ordering.
            orderClauseOpt.Rule = Empty | ("ORDER" + sqlBy + orderList);
            orderList.Rule = MakePlusRule(orderList, comma, orderMember);
            orderMember.Rule = sqlColumnRef + orderDirOpt + orderNullTypeOpt;
            // NULLS FIRST and NULLS LAST are each defined as a single two-word keyword term.
            orderNullTypeOpt.Rule = Empty | ToTerm("NULLS FIRST") | ToTerm("NULLS LAST");
            orderDirOpt.Rule = Empty | "ASC" | "DESC";
            #endregion

            #region LIMIT
            // LIMIT takes a single number, for example LIMIT 50.
            limitClauseOpt.Rule = Empty | ("LIMIT" + sqlNumber);
            #endregion

            // A higher number binds tighter. For example, a + b * c = d AND e OR f parses as (((a
            // + (b * c)) = d) AND e) OR f.
            RegisterOperators(10, "*", "/", "%");
            RegisterOperators(9, "+", "-", "||");
            RegisterOperators(8, "=", ">", "<", ">=", "<=", "<>", "!=", "!<", "!>", "LIKE", "IN", "IS");
            RegisterOperators(7, "^", "&", "|");
            RegisterOperators(6, sqlNot);
            RegisterOperators(5, "AND");
            RegisterOperators(4, "OR");

            // Mark punctuation symbols  
            MarkPunctuation(",");
            MarkPunctuation(semicolonOpt);
            
            // Transient terminals
            MarkTransient(selectDefinition, joinSource);
        
            // Without this flag, binOp would carry no precedence of its own and the registered
            // operator levels would not apply to binExpr.
            binOp.SetFlag(TermFlags.InheritPrecedence);
        }
        public void AddCommentTerminals(TerminalSet nonGrammarTerminals)
        {
            nonGrammarTerminals.Add(new CommentTerminal("multiline_comment", "/*", "*/"));
            nonGrammarTerminals.Add(new CommentTerminal("singleline_comment", "--", "\n", "\r\n"));
        }

        /// <summary>
        /// Builds an identifier terminal from Unicode categories rather than fixed character lists,
        /// so letters from any script are accepted.
        /// </summary>
        private IdentifierTerminal CreateSqlIdentifierTerminal(string terminalName)
        {
            IdentifierTerminal sqlIdentifier = new IdentifierTerminal(terminalName);

            //character classes
            UnicodeCategory[] firstCharCats = {
		        UnicodeCategory.UppercaseLetter,	// L, Lu 
                UnicodeCategory.LowercaseLetter,	// L, Ll 
                UnicodeCategory.TitlecaseLetter,	// L, Lt 
                UnicodeCategory.ModifierLetter,     // L, LM 
                UnicodeCategory.OtherLetter,        // L, Lo
                UnicodeCategory.LetterNumber,       // N, Nl 
                UnicodeCategory.DecimalDigitNumber  // N, Nd
            };
            // Decimal digits and letter numbers are part of this set, and the same set is used for
            // the first character below. As a result, a name such as 2ndCol scans as an
            // identifier.
            sqlIdentifier.CharCategories.AddRange(firstCharCats);

            // This copy runs after the AddRange above. Running it earlier would leave the start
            // categories empty.
            sqlIdentifier.StartCharCategories.AddRange(sqlIdentifier.CharCategories);

            return sqlIdentifier;
        }

        /// <summary>
        /// Builds one name segment. The segment may be a plain identifier, or text delimited by [
        /// ], double quotes or back ticks taken verbatim without escapes.
        /// </summary>
        public NonTerminal GetColumnOrTableIdentifier(Grammar grammar, string name)
        {
            var sqlIdentifierQuoted = this.CreateSqlIdentifierTerminal(name);
            var sqlIdentifierQuotedStr = new StringLiteral(name + "_quoted");
            sqlIdentifierQuotedStr.AstConfig.NodeType = typeof(DummyNode);
            sqlIdentifierQuotedStr.AddStartEnd("[", "]", StringOptions.NoEscapes);
            sqlIdentifierQuotedStr.AddStartEnd("\"", StringOptions.NoEscapes);
            sqlIdentifierQuotedStr.AddStartEnd("`", StringOptions.NoEscapes);
            // SetOutputTerminal makes a delimited name scanned by this literal appear as the plain
            // identifier terminal, so rules that expect an identifier also accept it.
            sqlIdentifierQuotedStr.SetOutputTerminal(grammar, sqlIdentifierQuoted);

            sqlIdentifierQuoted.AstConfig.NodeType = typeof(DummyNode);
            sqlIdentifierQuoted.OutputTerminal.AstConfig.NodeType = typeof(DummyNode);

            var sqlIdentifierPart = new NonTerminal(name, typeof(DummyNode));

            // FreeTextLiteral reads everything up to its terminator. For example, [Order Details]
            // becomes "[" followed by the content Order Details.
            var bracketSqlIdentifier = new FreeTextLiteral("id_content_1", "]");
            bracketSqlIdentifier.AstConfig.NodeType = typeof(DummyNode);
            var doubleQuoteSqlIdentifier = new FreeTextLiteral("id_content_1", "\"");
            doubleQuoteSqlIdentifier.AstConfig.NodeType = typeof(DummyNode);
            var backTickSqlIdentifier = new FreeTextLiteral("id_content_1", "`");
            backTickSqlIdentifier.AstConfig.NodeType = typeof(DummyNode);

            // Beyond the plain identifier, each quoted alternative is an opening delimiter token
            // followed by free text read up to the matching closing character.
            sqlIdentifierPart.Rule =
                            sqlIdentifierQuoted |
                            "[" + bracketSqlIdentifier |
                            "\"" + doubleQuoteSqlIdentifier |
                            "`" + backTickSqlIdentifier;

            return sqlIdentifierPart;
        }
}
}
