/*
 * Declares the contract for splitting a SQL statement into clause strings: a tokenizer yields a
 * tokenized query whose read-only clauses sit beside settable counterparts, and ToSql renders the
 * query for a given DbCommandType.
 */
using System;
using System.Collections.Generic;

namespace evrilix.ListLabel23.DataProviders.SqlTokenizer
{
	internal interface ISqlTokenizer
	{
		ITokenizedSqlQuery GetTokenizedQuery();
	}

	internal interface ITokenizedSqlQuery
	{
		bool SuccessfullyParsed { get; }

		string OriginalSql { get; }

		string Select { get; }
		bool Distinct { get; }
		Int32? Limit { get; }
		string From { get; }
		string Join { get; }
		string Where { get; }
		string GroupBy { get; }
		string Having { get; }
		string OrderBy { get; }

		Int32? LimitOverride { get; set; }
		string SelectOverride { get; set; }
		string AndWhere { get; set; }
		string WhereOverride { get; set; }

		string FromOverride { get; set; }
		string JoinOverride { get; set; }

		string OrderByOverride { get; set; }
		Boolean? DistinctOverride { get; set; }

		string ToSql(DbCommandType dbType);

		ITokenizedSqlQuery Clone();

		/// <summary>
		/// Returns nothing, so results go into the dictionary the caller passes in.
		/// </summary>
		void ExtractUserDefinedAliasesTo(Dictionary<string, string> targetDictionary);
	}
}
