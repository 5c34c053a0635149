// JsonDataProvider (base of the REST and CouchDB providers) and CouchDB's ViewInfo: a JSON document read into
// related ADO.NET tables and served through the part's DataView providers.
using System;
using System.Collections;
using System.Data;
using System.IO;
using LitJson;

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>A design document's view of a CouchDB database.</summary>
	internal sealed class ViewInfo
	{
		public string Id { get; set; }
		public string Revision { get; set; }
		public string ViewName { get; set; }
	}

	/// <summary>
	/// A JSON document as tables: the root (an object, or an array of objects) is the table RootTableName; an array
	/// of objects in an item becomes a child table named after its property, related to its parent by "__ID" and
	/// "__ParentID". Nested objects become columns "Property.Member" with FlattenStructure, else child tables.
	/// </summary>
	public sealed class JsonDataProvider : DataSetBackedDataProvider
	{
		private readonly TextReader _reader;

		public JsonDataProvider(string json) : this(new StringReader(json)) { }

		public JsonDataProvider(TextReader reader)
		{
			_reader = reader;
			RootTableName = "Root";
			FlattenStructure = true;
		}

		public string RootTableName { get; set; }
		public bool FlattenStructure { get; set; }

		protected override DataSet Load()
		{
			var set = new DataSet();
			JsonData data;
			using (_reader)
				data = JsonMapper.ToObject(_reader);
			AddItems(set, RootTableName, data, null);
			return set;
		}

		private void AddItems(DataSet set, string tableName, JsonData items, DataRow parent)
		{
			DataTable table = set.Tables[tableName] ?? set.Tables.Add(tableName);
			if (!table.Columns.Contains("__ID"))
			{
				table.Columns.Add("__ID", typeof(int));
				if (parent != null)
				{
					table.Columns.Add("__ParentID", typeof(int));
					set.Relations.Add(parent.Table.TableName + "2" + tableName, parent.Table.Columns["__ID"], table.Columns["__ParentID"], false);
				}
			}
			foreach (JsonData item in items.IsArray ? (IEnumerable)items : new[] { items })
			{
				DataRow row = table.NewRow();
				row["__ID"] = table.Rows.Count + 1;
				if (parent != null) row["__ParentID"] = parent["__ID"];
				table.Rows.Add(row);
				if (item.IsObject) AddMembers(set, row, string.Empty, item);
				else SetValue(row, "Value", item);
			}
		}

		private void AddMembers(DataSet set, DataRow row, string prefix, JsonData item)
		{
			foreach (DictionaryEntry member in (IDictionary)item)
			{
				var value = (JsonData)member.Value;
				string name = prefix + member.Key;
				if (value != null && value.IsArray)
					AddItems(set, (string)member.Key, value, row);
				else if (value != null && value.IsObject && FlattenStructure)
					AddMembers(set, row, name + ".", value);
				else if (value != null && value.IsObject)
					AddItems(set, (string)member.Key, value, row);
				else
					SetValue(row, name, value);
			}
		}

		private static void SetValue(DataRow row, string column, JsonData value)
		{
			object content = value == null ? null : value.IsBoolean ? (bool)value : value.IsInt ? (int)value : value.IsLong ? (long)value : value.IsDouble ? (double)value : (object)(string)value;
			if (!row.Table.Columns.Contains(column))
				row.Table.Columns.Add(column, content == null || content is string || content is bool ? content?.GetType() ?? typeof(string) : typeof(double));
			try { row[column] = content ?? DBNull.Value; }
			catch (ArgumentException) { row[column] = DBNull.Value; }
		}
	}
}
