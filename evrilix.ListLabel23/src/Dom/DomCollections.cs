// Collections of the project DOM: each mirrors the items of its native DOM object
// (InitializeList) and creates new items through NewItem/Insert; some give typed indexed access and enumeration.
using System;
using System.CodeDom;
using System.Collections;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Base of the DOM collections: the wrapped DOM object and the list of item wrappers in native order.
	/// </summary>
	public abstract class DomCollectionBase : CollectionBase
	{
		internal DomCollectionBase(DomItem item)
		{
			DomItem = item;
		}

		internal DomItem DomItem { get; }

		/// <summary>
		/// Each subclass implements this by calling Fill with the wrapper type for its items.
		/// </summary>
		internal abstract void InitializeList();

		/// <summary>Refills the list with one wrapper per native item, in native order.</summary>
		internal void Fill(Func<DomItem, DomItem> wrap)
		{
			// Clearing first lets InitializeList run again, for example after CopyFrom adds native
			// items, without leaving duplicate wrappers.
			Clear();
			// The native count is read once, so the loop covers exactly the items present when the
			// fill starts; with 3 native items, wrappers go to indexes 0, 1 and 2.
			int count = DomItem.ItemCount;
			for (int index = 0; index < count; index++)
				Insert(index, wrap(DomItem[index]));
		}

		/// <summary>
		/// The index is clamped to the current count, so an index past the end appends: with 2
		/// items, Insert(5, x) puts x at position 2. It writes to InnerList directly, so
		/// CollectionBase's OnInsert hooks do not run.
		/// </summary>
		internal void Insert(int index, DomItem item) => InnerList.Insert(Math.Min(index, InnerList.Count), item);

		/// <summary>
		/// This only creates the native subobject; no wrapper is added here, so callers must follow
		/// it with InitializeList or Insert before indexing the new item.
		/// </summary>
		internal DomItem NewItem(int index, string objectName) => DomItem.CreateSubobject(index, objectName);

		/// <summary>
		/// The item is cast to DomItem, and an index outside the list throws from the underlying
		/// list.
		/// </summary>
		public DomItem this[int index] => (DomItem)List[index];

		/// <summary>
		/// Each item is generated with its index appended to the prefix: with prefix "p", items get
		/// "p[0]", "p[1]" and so on.
		/// </summary>
		internal virtual void GenerateCode(CodeMemberMethod method, string prefix, ref Hashtable objectNames)
		{
			for (int index = 0; index < Count; index++)
				this[index].GenerateCode(method, prefix + "[" + index + "]", objectNames);
		}

		/// <summary>Creates the source's items anew in this collection, then copies their properties.</summary>
		public virtual void CopyFrom(DomCollectionBase source)
		{
			// Native items are created only for indexes this collection lacks, each with the
			// source item's object type. For example, with 2 items here and 5 in the source, new
			// items are made at 2, 3 and 4. Items here beyond the source's count stay.
			for (int index = Count; index < source.Count; index++)
				NewItem(index, source[index].InternalObjectType);
			// Rewrapping is needed before the copy loop; without it this[index] would throw for
			// the newly created native items.
			InitializeList();
			// Properties are copied pairwise by position, so an item that already existed at an
			// index keeps its own type and only receives the source's properties.
			for (int index = 0; index < source.Count; index++)
				this[index].CopyFrom(source[index]);
		}
	}

	public class CollectionBackgroundShapesItems : DomCollectionBase
	{
		internal CollectionBackgroundShapesItems(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new PropertyBackgroundShapesItem(item));
	}

	public class CollectionForegroundShapesItems : DomCollectionBase
	{
		internal CollectionForegroundShapesItems(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new PropertyForegroundShapesItem(item));
	}

	public class CollectionChartConditionalColors : DomCollectionBase
	{
		internal CollectionChartConditionalColors(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new PropertyChartConditionalColor(item));
	}

	public class CollectionChartRows : DomCollectionBase
	{
		internal CollectionChartRows(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new ChartRow(item));

		/// <summary>
		/// This hides CollectionBase.GetEnumerator, so foreach over a CollectionChartRows variable
		/// yields typed ChartRow items. Through IEnumerable, the base enumerator is used instead.
		/// </summary>
		public new CollectionEnumerator<ChartRow> GetEnumerator() => new CollectionEnumerator<ChartRow>(this);
	}

	public class CollectionCrosstabCellGroupLabels : DomCollectionBase
	{
		internal CollectionCrosstabCellGroupLabels(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new CrosstabCellGroupLabel(item));
	}

	public class CollectionCrosstabCellSumLabels : DomCollectionBase
	{
		internal CollectionCrosstabCellSumLabels(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new CrosstabCellSumLabel(item));
	}

	public class CollectionParagraphs : DomCollectionBase
	{
		internal CollectionParagraphs(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new Paragraph(item));

		public new Paragraph this[int index] => (Paragraph)List[index];
	}

	public class CollectionPropertyShapeAxis : DomCollectionBase
	{
		internal CollectionPropertyShapeAxis(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new PropertyShapeYAxis(item));

		public new PropertyShapeYAxis this[int index] => (PropertyShapeYAxis)List[index];
	}

	public class CollectionRegions : DomCollectionBase
	{
		internal CollectionRegions(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new Region(item));

		public new Region this[int index] => (Region)List[index];
	}

	public class CollectionReportParameters : DomCollectionBase
	{
		internal CollectionReportParameters(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new ReportParameter(item));
	}

	public class CollectionReportParametersFromTemplates : DomCollectionBase
	{
		internal CollectionReportParametersFromTemplates(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new ReportParameter(item));
	}

	public class CollectionRulerGuides : DomCollectionBase
	{
		internal CollectionRulerGuides(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new RulerGuide(item));
	}

	public class CollectionSignalItems : DomCollectionBase
	{
		internal CollectionSignalItems(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new SignalItem(item));
	}

	public class CollectionSumVariables : DomCollectionBase
	{
		internal CollectionSumVariables(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new SumVariable(item));
	}

	public class CollectionTextItems : DomCollectionBase
	{
		internal CollectionTextItems(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new TextItem(item));
	}

	public class CollectionUserVariables : DomCollectionBase
	{
		internal CollectionUserVariables(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new UserVariable(item));
	}

	public class CollectionTableLinesHeader : DomCollectionBase
	{
		internal CollectionTableLinesHeader(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new TableLineHeader(item));
	}

	public class CollectionTableLinesData : DomCollectionBase
	{
		internal CollectionTableLinesData(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new TableLineData(item));
	}

	public class CollectionTableLinesFooter : DomCollectionBase
	{
		internal CollectionTableLinesFooter(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new TableLineFooter(item));
	}

	public class CollectionTableLinesGroupHeader : DomCollectionBase
	{
		internal CollectionTableLinesGroupHeader(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new TableLineGroupHeader(item));
	}

	public class CollectionTableLinesGroupFooter : DomCollectionBase
	{
		internal CollectionTableLinesGroupFooter(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new TableLineGroupFooter(item));
	}

	public class CollectionDrillDownLinks : DomCollectionBase
	{
		internal CollectionDrillDownLinks(DomItem item) : base(item) { }

		/// <summary>
		/// The native DomItems themselves are stored, with no wrapper class.
		/// </summary>
		internal override void InitializeList() => Fill(item => item);
	}

	public class CollectionFormulas : DomCollectionBase
	{
		internal CollectionFormulas(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => item);
	}

	public class CollectionLayers : DomCollectionBase
	{
		internal CollectionLayers(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => item);
	}

	public class CollectionTemplates : DomCollectionBase
	{
		internal CollectionTemplates(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => item);
	}

	public class CollectionObjectBases : DomCollectionBase
	{
		internal CollectionObjectBases(DomItem item) : base(item) { }

		/// <summary>Wraps each native object in the class of its engine type name ("_Type").</summary>
		internal override void InitializeList() => Fill(Wrap);

		private static DomItem Wrap(DomItem item)
		{
			// The engine type name in "_Type" chooses the wrapper class; matching is exact and
			// case-sensitive, so "LLX:LlHTMLObject" must match letter for letter.
			string type = item.GetProperty("_Type");
			ObjectBase obj;
			switch (type)
			{
				case "Text": obj = new ObjectText(item); break;
				case "Barcode": obj = new ObjectBarcode(item); break;
				case "Drawing": obj = new ObjectDrawing(item); break;
				case "Ellipse": obj = new ObjectEllipse(item); break;
				case "Line": obj = new ObjectLine(item); break;
				case "Rectangle": obj = new ObjectRectangle(item); break;
				case "RTFText": obj = new ObjectRtf(item); break;
				case "Input": obj = new ObjectInputEdit(item); break;
				case "ReportContainer": obj = new ObjectReportContainer(item); break;
				case "Template": obj = new ObjectTemplate(item); break;
				case "PDF": obj = new ObjectPdf(item); break;
				case "Gauge": obj = new ObjectGauge(item); break;
				case "DataGraphic": obj = new ObjectDataGraphic(item); break;
				case "LLX:LLChart": obj = new ObjectChart(item); break;
				case "LLX:LLCheckbox": obj = new ObjectCheckbox(item); break;
				case "LLX:LLCrosstab": obj = new ObjectCrosstab(item); break;
				case "LLX:LlHTMLObject": obj = new ObjectHtml(item); break;
				// Unlisted "LLX:" types become an ExtensionObject named without the 4-character
				// prefix, so "LLX:Foo" becomes "Foo". Any other type becomes a plain ObjectBase
				// carrying its type name.
				default: obj = type.StartsWith("LLX:") ? new ExtensionObject(type.Substring(4), item) : new ObjectBase(type, item); break;
			}
			return obj;
		}

		public new CollectionEnumerator<ObjectBase> GetEnumerator() => new CollectionEnumerator<ObjectBase>(this);
	}

	public class CollectionSubItemBases : DomCollectionBase
	{
		internal CollectionSubItemBases(DomItem item) : base(item) { }

		/// <summary>
		/// Only items whose "_Type" is exactly "Table" get the table wrapper; all others become
		/// SubItemBase.
		/// </summary>
		internal override void InitializeList() => Fill(item => item.GetProperty("_Type") == "Table" ? new SubItemTable(item) : new SubItemBase(item));

		public new CollectionEnumerator<SubItemBase> GetEnumerator() => new CollectionEnumerator<SubItemBase>(this);
	}

	/// <summary>The fields of a table line.</summary>
	public class CollectionTableFields : DomCollectionBase
	{
		internal CollectionTableFields(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item =>
		{
			string type = item.GetProperty("_Type");
			// "Text" and "LLX:LLCheckbox" get specialised field wrappers, and any other type falls
			// back to TableFieldBase.
			return type == "Text" ? new TableFieldText(item) : type == "LLX:LLCheckbox" ? new TableFieldCheckbox(item) : new TableFieldBase(item);
		});
	}

	public class CollectionProjectParameters : DomCollectionBase
	{
		internal CollectionProjectParameters(DomItem item) : base(item) { }

		internal override void InitializeList() => Fill(item => new ProjectParameter(item));

		/// <summary>
		/// The enum member name is prefixed with "LL." and resolved by the string indexer.
		/// </summary>
		public ProjectParameter this[LlProjectParameter parameter] => this["LL." + parameter];

		/// <summary>The parameter of that name; created when the project has none yet.</summary>
		public ProjectParameter this[string name]
		{
			get
			{
				// This is a linear search by exact name, and the first match wins.
				foreach (ProjectParameter parameter in List)
					if (parameter.Name == name)
						return parameter;
				// When no listed parameter matches, a new ProjectParameter bound to this
				// collection is built here with Name set, instead of being taken from the list.
				return new ProjectParameter(this) { Name = name };
			}
		}
	}

	/// <summary>The columns of a collection variable's item.</summary>
	public class CollectionCollectionVariableColumns : DomCollectionBase
	{
		CollectionVariable _parent;

		internal CollectionCollectionVariableColumns(DomItem item, CollectionVariable parent) : base(item)
		{
			_parent = parent;
		}

		internal override void InitializeList() => Fill(item => new CollectionVariableColumn(item));

		/// <summary>Adds a column with the name postfix and no condition of its own.</summary>
		public CollectionVariableColumn AddNewUnconditional(string namePostfix)
		{
			// The native column is created first at index Count with an empty object name, and the
			// wrapper is then appended at the same index. With 3 columns, both land at index 3,
			// which keeps list positions equal to native positions.
			DomItem item = NewItem(Count, "");
			var column = new CollectionVariableColumn(item) { NamePostfix = namePostfix };
			Insert(Count, column);
			return column;
		}
	}
}
