// ObjectDataProvider, which GetDataProvider() creates for object collections, and its tables: ObjectTables of the
// objects' public properties, with a child table for each property that holds a collection of objects.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace evrilix.ListLabel23.DataProviders
{
	/// <summary>
	/// A collection of objects (IEnumerable, IListSource, BindingSource): a table of their public properties, named after
	/// the first object's type, and for each property holding a collection of objects a child table named after the
	/// property, related to its parent table ("Parent2Property").
	/// </summary>
	public sealed class ObjectDataProvider : IDataProvider
	{
		private readonly List<ITable> _tables = new List<ITable>();
		private readonly List<ITableRelation> _relations = new List<ITableRelation>();

		public ObjectDataProvider(object source)
		{
			IEnumerable items = source is IListSource listSource ? listSource.GetList() : (IEnumerable)source;
			var first = items.Cast<object>().FirstOrDefault(o => o != null);
			var properties = first == null ? new PropertyDescriptorCollection(null) : TypeDescriptor.GetProperties(first);
			Add(new ObjectCollectionTable(first == null ? "Data" : first.GetType().Name, properties) { Source = items }, new List<Type> { first?.GetType() });
		}

		/// <summary>Adds a table and, below it, the child tables of its collection properties (none for an item type already on the path).</summary>
		private void Add(ObjectCollectionTable table, List<Type> path)
		{
			_tables.Add(table);
			foreach (PropertyDescriptor property in table.Properties)
			{
				Type itemType = ObjectCollectionTable.ItemTypeOf(property.PropertyType);
				if (itemType == null || path.Contains(itemType)) continue;
				var child = new ObjectCollectionTable(property.Name, TypeDescriptor.GetProperties(itemType))
				{
					ParentTable = table, SourcePropertyName = property.Name, ParentEnumerable = table.Items
				};
				table.Children.Add(child);
				_relations.Add(new ObjectTableRelation(table.TableName + "2" + property.Name, table.TableName, child.TableName, property.Name));
				Add(child, path.Concat(new[] { itemType }).ToList());
			}
		}

		public bool SupportsAnyBaseTable => false;
		public ReadOnlyCollection<ITable> Tables => _tables.AsReadOnly();
		public ReadOnlyCollection<ITableRelation> Relations => _relations.AsReadOnly();
		public ITable GetTable(string tableName) => _tables.FirstOrDefault(t => t.TableName == tableName);
		public ITableRelation GetRelation(string relationName) => _relations.FirstOrDefault(r => r.RelationName == relationName);
	}

	/// <summary>A parent table's relation to the child table of one of its objects' collection properties.</summary>
	internal sealed class ObjectTableRelation : ITableRelation
	{
		public ObjectTableRelation(string relationName, string parentTableName, string childTableName, string sourcePropertyName)
		{
			RelationName = relationName;
			ParentTableName = parentTableName;
			ChildTableName = childTableName;
			ParentColumnName = sourcePropertyName;
		}

		public string RelationName { get; private set; }
		public string ParentColumnName { get; private set; }
		public string ChildColumnName => string.Empty;
		public string ParentTableName { get; private set; }
		public string ChildTableName { get; private set; }
	}

	/// <summary>
	/// The objects of Source as rows; without Source (a child table), the objects in the SourcePropertyName collections
	/// of the ParentEnumerable objects: all parents' for the table opened by name, one parent's for a row's child table.
	/// </summary>
	internal sealed class ObjectCollectionTable : ObjectTable, ITable
	{
		public ObjectCollectionTable(string tableName, PropertyDescriptorCollection properties)
		{
			TableName = tableName;
			Properties = properties;
		}

		public string TableName { get; private set; }
		public PropertyDescriptorCollection Properties { get; private set; }
		public List<ObjectCollectionTable> Children { get; private set; } = new List<ObjectCollectionTable>();

		/// <summary>The type of the objects a property's collection holds; null when it holds no collection of objects.</summary>
		internal static Type ItemTypeOf(Type type)
		{
			var enumerable = new[] { type }.Concat(type.GetInterfaces()).FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
			Type itemType = enumerable?.GetGenericArguments()[0];
			return itemType == null || itemType.IsValueType || itemType == typeof(string) ? null : itemType;
		}

		internal IEnumerable Items => Source ?? ParentEnumerable.Cast<object>().Where(p => p != null)
			.SelectMany(p => (TypeDescriptor.GetProperties(p)[SourcePropertyName]?.GetValue(p) as IEnumerable)?.Cast<object>() ?? Enumerable.Empty<object>());

		/// <summary>This child table for one parent object: the objects of its collection.</summary>
		internal ObjectCollectionTable For(object parent) => new ObjectCollectionTable(TableName, Properties)
		{
			ParentTable = ParentTable, SourcePropertyName = SourcePropertyName, ParentEnumerable = new[] { parent }, Children = Children
		};

		public bool SupportsCount => true;
		public bool SupportsSorting => false;
		public bool SupportsAdvancedSorting => false;
		public bool SupportsFiltering => false;
		public void ApplySort(string sortDescription) => throw new NotSupportedException();
		public void ApplyFilter(string filter) => throw new NotSupportedException();
		public int Count => Items.Cast<object>().Count(o => o != null);
		public IEnumerable<ITableRow> Rows => Items.Cast<object>().Where(o => o != null).Select(o => new ObjectTableRow(this, o));
		public ReadOnlyCollection<string> SortDescriptions => new List<string>().AsReadOnly();
		public ITableRow SchemaRow => new ObjectTableRow(this, null);
	}

	/// <summary>An object as row: a column for each property but its collections of objects (the child tables); no schema row object.</summary>
	internal sealed class ObjectTableRow : ITableRow
	{
		private readonly ObjectCollectionTable _table;
		private readonly object _item;

		public ObjectTableRow(ObjectCollectionTable table, object item)
		{
			_table = table;
			_item = item;
		}

		/// <summary>Rows cannot navigate to their parent, and GetParentRow throws.</summary>
		public bool SupportsGetParentRow => false;
		public string TableName => _table.TableName;

		public ReadOnlyCollection<ITableColumn> Columns => _table.Properties.Cast<PropertyDescriptor>()
			.Where(p => !_table.Children.Any(c => c.SourcePropertyName == p.Name))
			.Select(p => (ITableColumn)new DataColumnWrapper(p.Name, Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType, (_item == null ? null : p.GetValue(_item)) ?? DBNull.Value))
			.ToList().AsReadOnly();

		public ITable GetChildTable(ITableRelation relation) => _table.Children.First(c => c.TableName == relation.ChildTableName).For(_item);
		public ITableRow GetParentRow(ITableRelation relation) => throw new NotSupportedException();
	}
}
