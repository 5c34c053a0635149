using System;
using System.ComponentModel;
using System.Linq;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	/// <summary>
	/// Column metadata with read-only properties. Type and ClrType are both passed in and never
	/// checked against each other, so callers must keep them consistent.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public sealed class DbTableColumn
	{
		#region Public Properties

		/// <summary>
		/// Name (alias) of database column as seen by ad-hoc designer and rendering engine. Is unique for each project. Can be renamed by user.
		/// </summary>
		public string Name { get; private set; }

		/// <summary>
		/// Physical (original) name of database column.
		/// </summary>
		public string PhysicalName { get; private set; }

		/// <summary>
		/// Simplified type of database column (.NET-style). When reading array data, a normalizaion step converts all value to fit this type.
		/// </summary>
		public DbColumnTypes Type { get; private set; }

		/// <summary>
		/// Type of this column in .NET CLR notation, e.g. "System.String", "System.DateTime", "ARRAY.System.Double". Use TypeCodeUtil to convert to/from DbColumnTypes.
		/// </summary>
		public string ClrType { get; private set; }

		/// <summary>
		/// Original data type name of this column as provided by the database
		/// </summary>
		public string OriginalDataTypeName { get; private set; }

		#endregion

		#region Constructor

		/// <summary>
		/// OriginalDataTypeName stays null when this overload is used.
		/// </summary>
		public DbTableColumn(string name, string physicalName, DbColumnTypes type, string clrType)
		{
			Name = name;
			Type = type;
			ClrType = clrType;
			PhysicalName = physicalName;
		}

		/// <summary>
		/// Chains to the four-argument constructor first, then only adds the database's own type
		/// name.
		/// </summary>
		public DbTableColumn(string name, string physicalName, DbColumnTypes type, string clrType, string originalDataTypeName) : this(name, physicalName, type, clrType)
		{
			this.OriginalDataTypeName = originalDataTypeName;
		}
		#endregion
	}
}
