/*
 * Collects the table names and identifiers a project uses into sets, so a repeated definition is
 * stored only once; both sets are serialized to JSON under fixed names.
 */
using System.Collections.Generic;
using evrilix.ListLabel23.AdhocDesign.Utils;
using Newtonsoft.Json;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	internal class UsedIdentifierList : IUsedIdentifierList
	{
		[JsonProperty("TableNames"), JsonConverter(typeof(StringHashSetJsonConverter))]
		private HashSet<string> _tableNames = new HashSet<string>();

		[JsonProperty("Identifiers"), JsonConverter(typeof(StringHashSetJsonConverter))]
		private HashSet<string> _identifiers = new HashSet<string>();

		[JsonIgnore]
		public IEnumerable<string> TableNames => _tableNames;

		/// <summary>
		/// Exposes the live set, so items added through this collection go straight into the
		/// identifiers.
		/// </summary>
		[JsonIgnore]
		public ICollection<string> Identifiers => _identifiers;

		#region Public Methods

		public void DefineUsedIdentifier(string tableName, string columnName)
		{
			// Joins table and column with a dot, so Orders and Id give "Orders.Id"; a null part
			// becomes empty text, giving ".Id".
			_identifiers.Add(tableName + "." + columnName);
		}


		public void DefineUsedIdentifier(string tableAndColumnName)
		{
			_identifiers.Add(tableAndColumnName);
		}


		public void DefineUsedTable(string tableName)
		{
			_tableNames.Add(tableName);
		}
		#endregion
	}
}
