// Items of the project DOM (regions, parameters, report container sub-items, table lines and fields), the wrapper
// casts of Helper and the stream cache of ProjectBase.
using System;
using System.IO;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>LlProjectOpen's mode: file mode in the low bits, access mode and settings above (IgnoreErrors is LL_PRJOPEN_EM_IGNORE_FORMULAERRORS).</summary>
	public enum LlDomFileMode { Open = 0, Create = 1, CreateNew = 2, OpenOrCreate = 3 }
	/// <summary>
	/// The access modes sit in bits above the file modes 0 to 3, so one of each can be OR'd into a
	/// single mode value without overlap; for example Create (1) | ReadOnly (0x10) gives 0x11.
	/// </summary>
	public enum LlDomAccessMode { ReadWrite = 0x00, ReadOnly = 0x10, TempFile = 0x20 }
	[Flags]
	public enum LlDomSettings { None = 0, IgnoreErrors = 0x08000000 }

	public enum LlDomCurrentObjectLevel { Object = 0, ContainerItem = 1 }
	public enum LlDomGaugeType { Linear = 0, Circular = 1 }
	public enum LlDomHorizontalLinkType { None = 0, Left = 1, Right = 2, Width = 3 }
	public enum LlDomHorizontalSizeAdaptionType { None = 0, Inverse = 1, Parallel = 2 }
	public enum LlDomVerticalLinkType { None = 0, Top = 1, Bottom = 2, Height = 3, Below = 4 }
	public enum LlDomVerticalSizeAdaptionType { None = 0, Inverse = 1, Parallel = 2, Elastic = 3 }
	public enum LlDomSourceType { Manual = 0, ManualList = 1, Database = 2 }
	public enum LlDomSourceContentsType { String = 0, Number = 1, DateTime = 2, Boolean = 3 }
	public enum LlDomControlType { InputField = 0, CheckBox = 1, ComboBox = 2 }

	/// <summary>
	/// Streams handed to ProjectBase.Open(Stream, ...), kept until the project is closed.
	/// </summary>
	internal class StreamPropertyCache
	{
		/// <summary>
		/// The cache only holds the stream references; nothing in this class opens, reads or
		/// disposes them.
		/// </summary>
		public Stream ProjectStream { get; set; }
		public Stream PrinterSettingsStream { get; set; }
	}

	/// <summary>
	/// Value types of a drilldown report parameter.
	/// </summary>
	public enum ReportParameterValueType { String = 0, Number = 1, Date = 2, Boolean = 3 }

	/// <summary>
	/// A region of the project (paper and printer range).
	/// </summary>
	public class Region : DomItem
	{
		/// <summary>
		/// The wrapper reuses the parent and handle of an existing item, so no new DOM node is
		/// created, and every wrapper built on the same handle reads and writes the same
		/// properties.
		/// </summary>
		internal Region(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Each read builds a new PropertyPaper wrapper over the "Paper" sub-object rather than
		/// caching one.
		/// </summary>
		public PropertyPaper Paper => new PropertyPaper(GetObject("Paper", true));
	}

	/// <summary>
	/// A project parameter: name, contents and flags.
	/// </summary>
	public class ProjectParameter : DomItem
	{
		internal ProjectParameter(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// The base gets a zero handle first; the new DOM item is then created at index Count, its
		/// handle is stored, and only then is this wrapper inserted at the end of the collection.
		/// </summary>
		public ProjectParameter(CollectionProjectParameters collection) : base(collection.DomItem.Parent, IntPtr.Zero)
		{
			DomItem item = collection.NewItem(collection.Count, "");
			domHandle = item.Handle;
			collection.Insert(collection.Count, this);
		}

		public string Name
		{
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		public string Contents
		{
			get { return GetProperty("Contents"); }
			set { SetProperty("Contents", value); }
		}

		/// <summary>
		/// The flag is stored in the DOM as its decimal string; Convert.ToInt32 gives 0 for a null
		/// string and throws FormatException for text that is not a number.
		/// </summary>
		public LlProjectParameterFlag ParameterType
		{
			get { return (LlProjectParameterFlag)Convert.ToInt32(GetProperty("ParameterType")); }
			set { SetProperty("ParameterType", ((int)value).ToString()); }
		}
	}

	/// <summary>
	/// A report parameter of the project (prompted before printing).
	/// </summary>
	public class ReportParameter : DomItem
	{
		internal ReportParameter(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Same append order as ProjectParameter: create the DOM item at the end, take its handle,
		/// then insert this wrapper at index Count.
		/// </summary>
		public ReportParameter(CollectionReportParameters collection) : base(collection.DomItem.Parent, IntPtr.Zero)
		{
			DomItem item = collection.NewItem(collection.Count, "");
			domHandle = item.Handle;
			collection.Insert(collection.Count, this);
		}

		public string Identifier
		{
			get { return GetProperty("Identifier"); }
			set { SetProperty("Identifier", value); }
		}

		public string Prompt
		{
			get { return GetProperty("Prompt"); }
			set { SetProperty("Prompt", value); }
		}

		/// <summary>
		/// AllowNull, AllowBlank and AllowMultipleValues pass the raw property text through
		/// unchanged, with no conversion to bool.
		/// </summary>
		public string AllowNull
		{
			get { return GetProperty("AllowNull"); }
			set { SetProperty("AllowNull", value); }
		}

		public string AllowBlank
		{
			get { return GetProperty("AllowBlank"); }
			set { SetProperty("AllowBlank", value); }
		}

		public string AllowMultipleValues
		{
			get { return GetProperty("AllowMultipleValues"); }
			set { SetProperty("AllowMultipleValues", value); }
		}

		/// <summary>
		/// The control type round-trips as a decimal string, so ComboBox is written as "2" and read
		/// back through Convert.ToInt32.
		/// </summary>
		public LlDomControlType ControlType
		{
			get { return (LlDomControlType)Convert.ToInt32(GetProperty("ControlType")); }
			set { SetProperty("ControlType", ((int)value).ToString()); }
		}

		public PropertySource Source => new PropertySource(GetObject("Source", true));

		public PropertyDefaultValues DefaultValues => new PropertyDefaultValues(GetObject("DefaultValues", true));
	}

	/// <summary>
	/// A drilldown report parameter: name (starting with "@"), value and value type.
	/// </summary>
	public class DrillDownReportParameterListItem : DomItem
	{
		internal DrillDownReportParameterListItem(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Name, Value and ContentType are assigned only after the item has been created and
		/// inserted, so the three writes go to the new handle.
		/// </summary>
		internal DrillDownReportParameterListItem(CollectionDrillDownReportParameter collection, string name, string value, ReportParameterValueType type)
			: base(collection.DomItem.Parent, IntPtr.Zero)
		{
			DomItem item = collection.NewItem(collection.Count, "");
			domHandle = item.Handle;
			collection.Insert(collection.Count, this);
			Name = name;
			Value = value;
			ContentType = type;
		}

		public string Name
		{
			get { return GetProperty("Name"); }
			set { SetProperty("Name", value); }
		}

		public string Value
		{
			get { return GetProperty("Value"); }
			set { SetProperty("Value", value); }
		}

		public ReportParameterValueType ContentType
		{
			get { return (ReportParameterValueType)Convert.ToInt32(GetProperty("ContentType")); }
			set { SetProperty("ContentType", ((int)value).ToString()); }
		}
	}

	/// <summary>
	/// A conditional formatter of a text or field.
	/// </summary>
	public class ConditionalFormatterItem : DomItem
	{
		internal ConditionalFormatterItem(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// The new item is created at index Count inside the base-constructor argument, so its
		/// handle exists before the base constructor runs.
		/// </summary>
		internal ConditionalFormatterItem(CollectionConditionalFormatterItems collection)
			: base(collection.DomItem.Parent, collection.NewItem(collection.Count, "").Handle) { }
	}

	/// <summary>
	/// A column of a collection variable's item.
	/// </summary>
	public class CollectionVariableColumn : DomItem
	{
		internal CollectionVariableColumn(DomItem item) : base(item.Parent, item.Handle) { }

		public string NamePostfix
		{
			get { return GetProperty("NamePostfix"); }
			set { SetProperty("NamePostfix", value); }
		}
	}

	/// <summary>
	/// Definition of a data graphic object.
	/// </summary>
	public class PropertyDataGraphicDefinition : DomItem
	{
		internal PropertyDataGraphicDefinition(DomItem item) : base(item.Parent, item.Handle) { }
	}

	/// <summary>
	/// An element of a report container (table, chart, crosstab, ...).
	/// </summary>
	public class SubItemBase : DomItem
	{
		internal SubItemBase(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// The parameterless base constructor runs first; handle, parent component and object type
		/// are then taken from the new item, and the given index lets the sub-item go anywhere, not
		/// only at the end.
		/// </summary>
		protected SubItemBase(string objectType, CollectionSubItemBases collection, int index)
		{
			DomItem item = collection.NewItem(index, objectType);
			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			collection.Insert(index, this);
			InternalObjectType = objectType;
		}
	}

	/// <summary>
	/// A table of a report container: its source table, lines and filter.
	/// </summary>
	public class SubItemTable : SubItemBase
	{
		/// <summary>
		/// Lazily built by Lines and reused on every later read.
		/// </summary>
		PropertyTableLines _lines;

		internal SubItemTable(DomItem item) : base(item) { }

		/// <summary>
		/// Appends a sub-item of object type "Table" at the end of the collection.
		/// </summary>
		public SubItemTable(CollectionSubItemBases collection) : base("Table", collection, collection.Count) { }

		public string TableId
		{
			get { return GetProperty("TableId"); }
			set { SetProperty("TableId", value); }
		}

		public string SortOrderId
		{
			get { return GetProperty("SortOrderId"); }
			set { SetProperty("SortOrderId", value); }
		}

		public string Filter
		{
			get { return GetProperty("Filter"); }
			set { SetProperty("Filter", value); }
		}

		public string DistanceTop
		{
			get { return GetProperty("DistanceTop"); }
			set { SetProperty("DistanceTop", value); }
		}

		/// <summary>
		/// The first read builds and caches the wrapper, so later reads return the same object;
		/// LineOptions, in contrast, builds a new wrapper on each read.
		/// </summary>
		public PropertyTableLines Lines => _lines ?? (_lines = new PropertyTableLines(GetObject("Lines", true)));

		public PropertyLineOptions LineOptions => new PropertyLineOptions(GetObject("LineOptions", true));
	}

	/// <summary>
	/// Base of a table line: its fields and reserved space.
	/// </summary>
	public class TableLineBase : DomItem
	{
		/// <summary>
		/// Lazily built by Fields; InitializeList runs on it once.
		/// </summary>
		CollectionTableFields _fields;

		internal TableLineBase(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Appends a line with an empty object type at the end of whichever typed line collection
		/// is passed.
		/// </summary>
		protected TableLineBase(DomCollectionBase collection)
		{
			DomItem item = collection.NewItem(collection.Count, "");
			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			collection.Insert(collection.Count, this);
		}

		public CollectionTableFields Fields
		{
			get
			{
				// InitializeList runs only on the first read, right after the wrapper is built, so
				// later reads return the same list without initializing it again.
				if (_fields == null)
				{
					_fields = new CollectionTableFields(GetObject("Fields", true));
					_fields.InitializeList();
				}
				return _fields;
			}
		}

		public PropertyReservedSpace ReservedSpace => new PropertyReservedSpace(GetObject("ReservedSpace", true));
	}

	/// <summary>
	/// Header, data and footer lines differ from TableLineBase only in the collection type their
	/// public constructor accepts.
	/// </summary>
	public class TableLineHeader : TableLineBase
	{
		internal TableLineHeader(DomItem item) : base(item) { }
		public TableLineHeader(CollectionTableLinesHeader collection) : base(collection) { }
	}

	public class TableLineData : TableLineBase
	{
		internal TableLineData(DomItem item) : base(item) { }
		public TableLineData(CollectionTableLinesData collection) : base(collection) { }
	}

	public class TableLineFooter : TableLineBase
	{
		internal TableLineFooter(DomItem item) : base(item) { }
		public TableLineFooter(CollectionTableLinesFooter collection) : base(collection) { }
	}

	/// <summary>
	/// Group lines add a GroupBy expression, stored as plain text.
	/// </summary>
	public class TableLineGroupHeader : TableLineBase
	{
		internal TableLineGroupHeader(DomItem item) : base(item) { }
		public TableLineGroupHeader(CollectionTableLinesGroupHeader collection) : base(collection) { }

		public string GroupBy
		{
			get { return GetProperty("GroupBy"); }
			set { SetProperty("GroupBy", value); }
		}
	}

	public class TableLineGroupFooter : TableLineBase
	{
		internal TableLineGroupFooter(DomItem item) : base(item) { }
		public TableLineGroupFooter(CollectionTableLinesGroupFooter collection) : base(collection) { }

		public string GroupBy
		{
			get { return GetProperty("GroupBy"); }
			set { SetProperty("GroupBy", value); }
		}
	}

	/// <summary>
	/// Base of a field in a table line: width and frame.
	/// </summary>
	public class TableFieldBase : DomItem
	{
		internal TableFieldBase(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Same creation order as SubItemBase, but the field is always appended at index Count.
		/// </summary>
		protected TableFieldBase(string objectType, CollectionTableFields collection)
		{
			DomItem item = collection.NewItem(collection.Count, objectType);
			domHandle = item.Handle;
			internalParentComponent = item.Parent;
			collection.Insert(collection.Count, this);
			InternalObjectType = objectType;
		}

		public string Width
		{
			get { return GetProperty("Width"); }
			set { SetProperty("Width", value); }
		}

		public PropertyFrameExt Frame => new PropertyFrameExt(GetObject("Frame", true));
	}

	/// <summary>
	/// A text field of a table line.
	/// </summary>
	public class TableFieldText : TableFieldBase
	{
		internal TableFieldText(DomItem item) : base(item) { }
		/// <summary>
		/// New text fields are created with the object type "Text".
		/// </summary>
		public TableFieldText(CollectionTableFields collection) : base("Text", collection) { }

		public string Contents
		{
			get { return GetProperty("Contents"); }
			set { SetProperty("Contents", value); }
		}

		public string Adjusted
		{
			get { return GetProperty("Adjusted"); }
			set { SetProperty("Adjusted", value); }
		}

		public PropertyFontExt Font => new PropertyFontExt(GetObject("Font", true));
		public PropertyFieldWrapping Wrapping => new PropertyFieldWrapping(GetObject("Wrapping", true));
		public PropertyAlignmentHorizontal AlignmentHorizontal => new PropertyAlignmentHorizontal(GetObject("AlignmentHorizontal", true));
		/// <summary>
		/// The formatter is passed through SafeFormatterCast, so the object returned can be a
		/// subclass chosen by its stored FormatterType.
		/// </summary>
		public PropertyOutputFormatterBase OutputFormatter => Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter", true)));
	}

	/// <summary>
	/// A checkbox field of a table line.
	/// </summary>
	public class TableFieldCheckbox : TableFieldBase
	{
		internal TableFieldCheckbox(DomItem item) : base(item) { }
		/// <summary>
		/// New checkbox fields are created with the object type "LLX:LLCheckbox".
		/// </summary>
		public TableFieldCheckbox(CollectionTableFields collection) : base("LLX:LLCheckbox", collection) { }

		public PropertyCheckboxDefinition Definition => new PropertyCheckboxDefinition(GetObject("Definition", true));
	}

	/// <summary>
	/// Unit conversion of object coordinates.
	/// </summary>
	internal static class CoordinateHelper
	{
		/// <summary>A value in the job's unit as 1/1000 mm.</summary>
		public static int SCMFromPosition(double value, LlUnits unit)
		{
			// Each case multiplies by the number of 1/1000 mm in one unit; for example, 12.5 in
			// 1/10 mm becomes 1250, and 3 in 1/100 inch becomes 762.
			switch (unit)
			{
				case LlUnits.Millimeter_1_10: return (int)Math.Round(value * 100);
				case LlUnits.Millimeter_1_100: return (int)Math.Round(value * 10);
				// One 1/100 inch is 0.254 mm, or 254 thousandths of a mm.
				case LlUnits.Inch_1_100: return (int)Math.Round(value * 254);
				// Math.Round rounds midpoints to even, so 0.5 in 1/1000 inch gives 12.7, which
				// rounds to 13.
				case LlUnits.Inch_1_1000: return (int)Math.Round(value * 25.4);
				// Any other unit is taken as already in 1/1000 mm and is only rounded.
				default: return (int)Math.Round(value);
			}
		}
	}

	/// <summary>
	/// Narrows a DOM wrapper to the class its stored type names, and sets up chart and gauge definitions.
	/// </summary>
	internal static class Helper
	{
		internal class ChartDefinitions
		{
			public string ChartType;
			/// <summary>
			/// DataMode starts as "0" for every new definition.
			/// </summary>
			public string DataMode = "0";
			public bool Flat;
		}

		/// <summary>
		/// Compares exact runtime types, so a subclass and its base count as different; a null
		/// argument throws.
		/// </summary>
		public static bool ObjectsAreOfEqualType(object first, object second) => first.GetType() == second.GetType();

		public static PropertyOutputFormatterBase SafeFormatterCast(PropertyOutputFormatterBase formatter)
		{
			// The match is exact and case-sensitive; a missing or unknown formatter type returns
			// the original wrapper.
			switch (formatter.GetProperty("FormatterType", false))
			{
				case "DOUBLE": return new PropertyOutputFormatterDouble(formatter);
				case "CURRENCY": return new PropertyOutputFormatterCurrency(formatter);
				case "DATE": return new PropertyOutputFormatterDate(formatter);
				case "TIME": return new PropertyOutputFormatterTime(formatter);
				case "DATETIME": return new PropertyOutputFormatterDateTime(formatter);
				case "PERCENTAGE": return new PropertyOutputFormatterPercentage(formatter);
				case "DEGREE": return new PropertyOutputFormatterDegree(formatter);
				case "DATEDIFF": return new PropertyOutputFormatterDateTimeDiff(formatter);
				default: return formatter;
			}
		}

		public static PropertyInputButtonActionBase SafeButtonActionCast(PropertyInputButtonActionBase action)
		{
			// The action code is a decimal string from "0" to "4"; any other value, including
			// null, returns the base wrapper.
			switch (action.GetProperty("Action", false))
			{
				case "0": return new PropertyInputButtonActionSendTo(action);
				case "1": return new PropertyInputButtonActionSaveAs(action);
				case "2": return new PropertyInputButtonActionHttpPost(action);
				case "3": return new PropertyInputButtonActionLink(action);
				case "4": return new PropertyInputButtonActionPdfSig(action);
				default: return action;
			}
		}

		/// <summary>
		/// The axis is returned unchanged, with no narrowing.
		/// </summary>
		public static PropertyValueAxisBase SafeValueAxisCast(PropertyValueAxisBase axis) => axis;

		public static void AdjustChartDefinitionSettings(LlChartType chartType, ChartDefinitions definition)
		{
			// The chart type is stored as its numeric value in decimal text.
			definition.ChartType = ((int)chartType).ToString();
			// Flat depends on the enum name: Bar3DClustered contains "3D" and gives false, while
			// Pie2D gives true; an undefined value prints as a number, so it also gives true.
			definition.Flat = !chartType.ToString().Contains("3D");
		}

		public static void AdjustChartDefinitionSettings(LlChartType chartType, PropertyChartDefinition definition) =>
			CreateChartEngine(chartType, new PropertyChartEngineBase(definition.GetObject("ChartEngine", true)));

		/// <summary>
		/// The gauge type is written as its decimal value, so Circular becomes "1".
		/// </summary>
		public static void AdjustGaugeDefinitionSettings(LlDomGaugeType gaugeType, PropertyGaugeDefinition definition) =>
			definition.SetProperty("GaugeType", ((int)gaugeType).ToString());

		public static PropertyChartEngineBase SafeChartEngineCast(PropertyChartEngineBase engine)
		{
			string chartType = engine.GetProperty("ChartType", false);
			// A stored ChartType that is null or not an integer returns the engine unchanged; a
			// number is cast to LlChartType and narrowed by CreateChartEngine.
			return int.TryParse(chartType, out int type) ? CreateChartEngine((LlChartType)type, engine) : engine;
		}

		private static PropertyChartEngineBase CreateChartEngine(LlChartType chartType, PropertyChartEngineBase engine)
		{
			// Each listed chart type maps to its own engine wrapper built over the same engine;
			// TreeMapSimple maps to the TreeMapSingle class, and any unlisted value returns the
			// engine as it was.
			switch (chartType)
			{
				case LlChartType.Bar2D: return new PropertyChartEngineBar2D(engine);
				case LlChartType.Bar2DClustered: return new PropertyChartEngineBar2DClustered(engine);
				case LlChartType.Bar2DStacked: return new PropertyChartEngineBar2DStacked(engine);
				case LlChartType.Bar2DStackedRelative: return new PropertyChartEngineBar2DStackedRelative(engine);
				case LlChartType.Bar3D: return new PropertyChartEngineBar3D(engine);
				case LlChartType.Bar3DClustered: return new PropertyChartEngineBar3DClustered(engine);
				case LlChartType.Bar3DMultiRow: return new PropertyChartEngineBar3DMultiRow(engine);
				case LlChartType.Bar3DStacked: return new PropertyChartEngineBar3DStacked(engine);
				case LlChartType.Bar3DStackedRelative: return new PropertyChartEngineBar3DStackedRelative(engine);
				case LlChartType.Pie2D: return new PropertyChartEnginePie2D(engine);
				case LlChartType.Pie3D: return new PropertyChartEnginePie3D(engine);
				case LlChartType.LineSimple: return new PropertyChartEngineLineSimple(engine);
				case LlChartType.LineMultiRow: return new PropertyChartEngineLineMultiRow(engine);
				case LlChartType.LineStacked: return new PropertyChartEngineLineStacked(engine);
				case LlChartType.LineStackedRelative: return new PropertyChartEngineLineStackedRelative(engine);
				case LlChartType.AreaSimple: return new PropertyChartEngineAreaSimple(engine);
				case LlChartType.AreaStacked: return new PropertyChartEngineAreaStacked(engine);
				case LlChartType.AreaStackedRelative: return new PropertyChartEngineAreaStackedRelative(engine);
				case LlChartType.BubbleSorted: return new PropertyChartEngineBubbleSorted(engine);
				case LlChartType.BubbleScattered: return new PropertyChartEngineBubbleScattered(engine);
				case LlChartType.FunnelHorizontal: return new PropertyChartEngineFunnelHorizontal(engine);
				case LlChartType.FunnelVertical: return new PropertyChartEngineFunnelVertical(engine);
				case LlChartType.Donut2D: return new PropertyChartEngineDonut2D(engine);
				case LlChartType.Donut3D: return new PropertyChartEngineDonut3D(engine);
				case LlChartType.RadarSimple: return new PropertyChartEngineRadarSimple(engine);
				case LlChartType.RadarClustered: return new PropertyChartEngineRadarClustered(engine);
				case LlChartType.RadarStacked: return new PropertyChartEngineRadarStacked(engine);
				case LlChartType.RadarStackedRelative: return new PropertyChartEngineRadarStackedRelative(engine);
				case LlChartType.ShapeFile: return new PropertyChartEngineShapeFile(engine);
				case LlChartType.TreeMapSimple: return new PropertyChartEngineTreeMapSingle(engine);
				case LlChartType.TreeMapClustered: return new PropertyChartEngineTreeMapClustered(engine);
				default: return engine;
			}
		}
	}
}
