using System;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// One sort key on a table column. It is also registered as a used identifier so the sorted
	/// field is included in the data the report fetches.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public sealed class DbSortDescriptor : IContainsUsedIdentifiers
	{
		#region Public Properties

		/// <summary>
		/// Name of DB table to sort (either real name or alias).
		/// </summary>
		public string TableName { get; set; }

		/// <summary>
		/// Name of DB column.
		/// </summary>
		public string FieldName { get; set; }

		/// <summary>
		/// If true, sort ascending. Else, sort descending.
		/// </summary>
		public bool IsAscending { get; set; }

		/// <summary>
		/// Original sort descriptor string as created by Table descriptor.
		/// </summary>
		public string InternalDescriptor { get; set; }

		#endregion

		#region Public Methods

		/// <summary>
		/// Accepts "clause" or "clause|internal". For example, "Name [+]|x" gives FieldName "Name",
		/// ascending, and InternalDescriptor "x". A descriptor with no direction marker throws
		/// NotImplementedException.
		/// </summary>
		public static DbSortDescriptor ParseFromInternalDescriptor(string descriptor, string tableName)
		{
			var parts = descriptor.Split('|');

			var result = new DbSortDescriptor();

			result.TableName = tableName;
			// Without a '|', the whole descriptor doubles as the internal descriptor.
			if (parts.Length > 1)
					result.InternalDescriptor = parts[1];
			else
					result.InternalDescriptor = parts[0];

			string clause = parts[0];

			// Math.Max picks whichever ascending marker is present, because IndexOf returns -1
			// when a marker is missing. Only the text before the marker becomes the field name.
			int sortDirIdx = Math.Max(clause.IndexOf(" [+]"), clause.IndexOf(" ASC", StringComparison.OrdinalIgnoreCase));
			if (sortDirIdx != -1)
			{
				result.IsAscending = true;
				result.FieldName = clause.Substring(0, sortDirIdx).Trim();
			}
			else
			{
				// Descending markers are checked only when no ascending marker matched.
				sortDirIdx = Math.Max(clause.IndexOf(" [-]"), clause.IndexOf(" DESC", StringComparison.OrdinalIgnoreCase));
				if (sortDirIdx != -1)
				{
					result.FieldName = clause.Substring(0, sortDirIdx).Trim();
					result.IsAscending = false;
				}
				else
				{
					throw new NotImplementedException("Cannot parse sort descriptor: " + descriptor);
				}
			}

			return result;
		}
		#endregion

		/// <summary>
		/// Registers the table and field as "TableName.FieldName".
		/// </summary>
		public void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			result.DefineUsedIdentifier(TableName, FieldName);
		}
	}
}
