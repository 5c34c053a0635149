/*
 * Wraps chart-engine settings and layout items as typed C# properties over a handle-based object
 * model, in which each property reads or writes a named string through GetProperty and
 * SetProperty, or wraps a named child object through GetObject. The chart-engine classes form a
 * hierarchy where each concrete type passes its LlChartType to the base and adds the axes or
 * switches its chart kind exposes. Most of the chart-engine accessors turn
 * LL_UnknownProperty_Exception into null, an empty string or a silent no-op. The DomItem
 * subclasses share one creation pattern: a public constructor asks the owning collection for a new
 * native item, copies its handle and parent into this wrapper, and then inserts the wrapper at the
 * chosen index, while an internal constructor wraps an item that already exists. Child wrappers
 * are rebuilt on every read, except two collections that are cached on first use.
 */
using System;

namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Shape-file chart engine; none of its three accessors catch LL_UnknownProperty_Exception, so
    /// a missing property reaches the caller instead of turning into null as in most radar and
    /// treemap accessors below.
    /// </summary>
    public class PropertyChartEngineShapeFile : PropertyChartEngineBase
    {
        public PropertyShapeDefinition ShapeDefinition
        {
            get
            {
                // A new wrapper is built on every read, so two reads return two distinct objects;
                // keep one reference if identity matters.
                return new PropertyShapeDefinition(GetObject("ShapeDefinition", true));
            }
        }
        /// <summary>
        /// Cache for YAxes; it stays null until the first read and is then reused for the life of
        /// this wrapper.
        /// </summary>
        private CollectionPropertyShapeAxis _YAxes;
        public CollectionPropertyShapeAxis YAxes
        {
            get
            {

                // The collection is built only on the first read, and every later read returns
                // that same object without calling GetObject or InitializeList again.
                if (_YAxes == null)
                {
                    _YAxes = new CollectionPropertyShapeAxis(GetObject("YAxes", true));
                    // Called once, right after construction, before the collection is first handed
                    // out.
                    _YAxes.InitializeList();
                }
                return _YAxes;
            }
        }

        public PropertyShapeXAxis XAxis
        {
            get
            {
                return new PropertyShapeXAxis(GetObject("XAxis", true));
            }
        }
        /// <summary>
        /// Public, unlike the radar and treemap base constructors, and fixes the chart type to
        /// LlChartType.ShapeFile while passing item to the base unchanged.
        /// </summary>
        public PropertyChartEngineShapeFile(PropertyChartEngineBase item)
            : base(LlChartType.ShapeFile, item)
        {
        }
    }

    /// <summary>
    /// Shared base for the radar engines: holds the switches common to the radar variants and the
    /// category X axis, while subclasses add their own Y or Z axes and choose the chart type.
    /// </summary>
    public class PropertyChartEngineRadarBase : PropertyChartEngineBase
    {
        public PropertyCategoryAxisXRadar XAxis
        {
            get
            {
                // Only LL_UnknownProperty_Exception is caught and turned into null, so callers
                // must null-check XAxis; any other exception still propagates.
                try
                {
                    return new PropertyCategoryAxisXRadar(GetObject("XAxis", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Each radar switch follows one pattern: the getter returns the raw string of the native
        /// property, or string.Empty when the name is unknown, so an empty result can mean either
        /// an empty value or an unsupported property.
        /// </summary>
        public string RadarCenterMinimumValue
        {
            get
            {
                try
                {
                    return GetProperty("RadarCenterMinimumValue");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    // An unknown name is swallowed, so assigning to an engine that lacks this
                    // property changes nothing and raises nothing.
                    SetProperty("RadarCenterMinimumValue", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        public string RadarCircularMode
        {
            get
            {
                try
                {
                    return GetProperty("RadarCircularMode");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("RadarCircularMode", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        public string RadarForceAutoZeroValues
        {
            get
            {
                try
                {
                    return GetProperty("RadarForceAutoZeroValues");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("RadarForceAutoZeroValues", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        public string RadarForceCentered
        {
            get
            {
                try
                {
                    return GetProperty("RadarForceCentered");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("RadarForceCentered", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        public string RadarRotateClockwise
        {
            get
            {
                try
                {
                    return GetProperty("RadarRotateClockwise");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("RadarRotateClockwise", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        /// <summary>
        /// Kept as text; this wrapper does no numeric parsing or range check, so whatever string is
        /// assigned goes straight to SetProperty.
        /// </summary>
        public string RadarRotationDelta
        {
            get
            {
                try
                {
                    return GetProperty("RadarRotationDelta");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("RadarRotationDelta", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }
         /// <summary>
         /// Unlike the other radar accessors, Filling has no catch, so an error from GetObject
         /// reaches the caller.
         /// </summary>
         public PropertyFilling Filling
         {
             get { return new PropertyFilling(GetObject("Filling", true)); }
         }

        /// <summary>
        /// Internal and parameterised by chart type, so only code in this assembly picks which
        /// radar kind a wrapper represents.
        /// </summary>
        internal PropertyChartEngineRadarBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }

    }

    /// <summary>
    /// Radar engine with a category Y axis and a value Z axis; it is the base of the clustered,
    /// stacked and relative stacked radar types.
    /// </summary>
    public class PropertyChartEngineRadar : PropertyChartEngineRadarBase
    {
        public PropertyCategoryAxisYRadar YAxis
        {
            get
            {
                try
                {
                    // Read from the single object named YAxis, whereas RadarSimple takes element 0
                    // of the YAxes array.
                    return new PropertyCategoryAxisYRadar(GetObject("YAxis", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// kleiner Lapsus: die api meldet z-axes. Um keinen Fehler zu werfen, einfach das erste aus der liste nehmen.
        /// </summary>
        public PropertyValueAxisRadar ZAxis
        {
            get
            {
                try
                {
                    // Wraps the ZAxes array and returns element 0; only
                    // LL_UnknownProperty_Exception becomes null, so any error raised by the
                    // indexer itself is not caught here.
                    return new PropertyValueAxisArrayRadar(GetObject("ZAxes", true))[0];
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Takes the chart type as a parameter so the clustered, stacked and relative stacked
        /// subclasses can all share this class.
        /// </summary>
        internal PropertyChartEngineRadar(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }
    }

    /// <summary>
    /// Simple radar: no category Y axis and no Z axis; its value axis is the first entry of the
    /// YAxes array.
    /// </summary>
    public class PropertyChartEngineRadarSimple : PropertyChartEngineRadarBase
    {
        public PropertyValueAxisRadar YAxis
        {
            get
            {
                try
                {
                    // Same first-element pattern as Radar.ZAxis, applied to YAxes instead.
                    return new PropertyValueAxisArrayRadar(GetObject("YAxes", true))[0];
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

         /// <summary>
         /// Public constructor that fixes LlChartType.RadarSimple.
         /// </summary>
         public PropertyChartEngineRadarSimple(PropertyChartEngineBase item)
             : base(LlChartType.RadarSimple, item)
         {
         }
    }

    /// <summary>
    /// Adds RadarDrawHiddenLines, which the stacked radar variants do not expose.
    /// </summary>
    public class PropertyChartEngineRadarClustered : PropertyChartEngineRadar
    {
        public string RadarDrawHiddenLines
        {
            get
            {
                try
                {
                    return GetProperty("RadarDrawHiddenLines");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    // Same silent no-op on an unknown property as the shared radar switches.
                    SetProperty("RadarDrawHiddenLines", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        public PropertyChartEngineRadarClustered(PropertyChartEngineBase item)
            : base(LlChartType.RadarClustered, item)
        {
        }
    }

    /// <summary>
    /// Adds no members; it differs from its siblings only in passing LlChartType.RadarStacked.
    /// </summary>
    public class PropertyChartEngineRadarStacked : PropertyChartEngineRadar
    {
        public PropertyChartEngineRadarStacked(PropertyChartEngineBase item)
            : base(LlChartType.RadarStacked, item)
        {
        }
    }

    /// <summary>
    /// Adds no members; it differs from its siblings only in passing
    /// LlChartType.RadarStackedRelative.
    /// </summary>
    public class PropertyChartEngineRadarStackedRelative : PropertyChartEngineRadar
    {
        public PropertyChartEngineRadarStackedRelative(PropertyChartEngineBase item)
            : base(LlChartType.RadarStackedRelative, item)
        {
        }
    }

    /// <summary>
    /// Shared base for the treemap engines; its string switches follow the same empty-string getter
    /// and silent setter rule as the radar switches, and its Filling returns null on an unknown
    /// property, unlike the radar Filling.
    /// </summary>
    public class PropertyChartEngineTreeMapBase : PropertyChartEngineBase
    {
        public PropertyFilling Filling
        {
            get
            {
                try
                {
                    return new PropertyFilling(GetObject("Filling", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
        /// <summary>
        /// Passed through as text; no set of allowed algorithm values is checked in this wrapper.
        /// </summary>
        public string TreemapAlgorithm
        {
            get
            {
                try
                {
                    return GetProperty("TreemapAlgorithm");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("TreemapAlgorithm", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        public string TreemapLightFactor
        {
            get
            {
                try
                {
                    return GetProperty("TreemapLightFactor");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("TreemapLightFactor", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        /// <summary>
        /// Category X axis shared by both treemap variants; null when the property is unknown.
        /// </summary>
        public PropertyCategoryAxisXTreeMap XAxis
        {
            get
            {
                try
                {
                    return new PropertyCategoryAxisXTreeMap(GetObject("XAxis", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// A string rather than a bool: whatever text the native side holds comes back unchanged,
        /// with no True/False mapping.
        /// </summary>
        public string Sorted
        {
            get
            {
                try
                {
                    return GetProperty("Sorted");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    SetProperty("Sorted", value);
                }
                catch (LL_UnknownProperty_Exception)
                {

                }
            }
        }

        /// <summary>
        /// Internal; the two subclasses each pass their own fixed LlChartType.
        /// </summary>
        internal PropertyChartEngineTreeMapBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }
    }

    /// <summary>
    /// Single treemap: its value axis is element 0 of YAxes.
    /// </summary>
    public class PropertyChartEngineTreeMapSingle : PropertyChartEngineTreeMapBase
    {
        public PropertyValueAxisTreeMap YAxis
        {
            get
            {
                // No try/catch here, so any exception from GetObject or the indexer reaches the
                // caller, unlike YAxis on the clustered treemap.
                return new PropertyValueAxisArrayTreeMap(GetObject("YAxes", true))[0];
            }
        }

        /// <summary>
        /// Passes LlChartType.TreeMapSimple to the base.
        /// </summary>
        internal PropertyChartEngineTreeMapSingle(PropertyChartEngineBase item)
            : base(LlChartType.TreeMapSimple, item)
        {
        }
    }

    /// <summary>
    /// Clustered treemap: a category Y axis from the single YAxis object plus a value Z axis from
    /// element 0 of ZAxes.
    /// </summary>
    public class PropertyChartEngineTreeMapClustered : PropertyChartEngineTreeMapBase
    {
        public PropertyCategoryAxisYTreeMap YAxis
        {
             get
            {
                try
                {
                    return new PropertyCategoryAxisYTreeMap(GetObject("YAxis", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        public PropertyValueAxisTreeMap ZAxis
        {
            get
            {
                // Not wrapped in try/catch, unlike YAxis above, so failures here propagate to the
                // caller.
                return new PropertyValueAxisArrayTreeMap(GetObject("ZAxes", true))[0];
            }
        }

        internal PropertyChartEngineTreeMapClustered(PropertyChartEngineBase item)
            : base(LlChartType.TreeMapClustered, item)
        {
        }
    }

}

namespace evrilix.ListLabel23.Dom
{

    /// <summary>
    /// Ruler guide item with typed int and bool accessors, where the other items in this file
    /// expose raw strings.
    /// </summary>
    public class RulerGuide : DomItem
    {
        /// <summary>
        /// Shared by both public constructors: the base was built with a zero handle, so here the
        /// collection creates the native item, its handle and parent are copied into this wrapper,
        /// and only then is the wrapper inserted, already carrying the new handle.
        /// </summary>
        protected void Initialize(CollectionRulerGuides rulerGuideCollection, int index)
        {
            DomItem di = rulerGuideCollection.NewItem(index, "");
            this.domHandle = di.Handle; this.internalParentComponent = di.Parent;
            // The same index is used for NewItem and Insert, so the wrapper is inserted at the
            // position the new item was created at.
            rulerGuideCollection.Insert(index, this);
        }
        /// <summary>
        /// Appends: index is the current Count, so with three guides present the new one is created
        /// and inserted at index 3.
        /// </summary>
        public RulerGuide(CollectionRulerGuides rulerGuideCollection)
            : base(rulerGuideCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(rulerGuideCollection, rulerGuideCollection.Count);
        }
        public RulerGuide(CollectionRulerGuides rulerGuideCollection, int index)
            : base(rulerGuideCollection.DomItem.Parent, IntPtr.Zero)
        {
            // index goes unchecked to NewItem and Insert, so out-of-range handling is left to the
            // collection.
            Initialize(rulerGuideCollection, index);
        }

        /// <summary>
        /// Wraps an existing item by reusing its handle and parent; nothing is created or inserted.
        /// </summary>
        internal RulerGuide(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        public int CatchRangePixels
        {
            // Convert.ToInt32 on a string returns 0 for null and throws FormatException or
            // OverflowException for text that is not an in-range integer.
            get { return Convert.ToInt32(this.GetProperty("CatchRangePixels")); }
            set { this.SetProperty("CatchRangePixels", value.ToString()); }
        }
        public bool Locked
        {
            // Only the exact, case-sensitive string "True" reads as true; "true", "1" or an empty
            // value all read as false.
            get { return this.GetProperty("Locked") == "True" ? true : false; }
            // Writes "True" or "False", so a value set here reads back unchanged through the
            // getter.
            set { this.SetProperty("Locked", value == true ? "True" : "False"); }
        }
        public int Position
        {
            // Same parsing rules as CatchRangePixels; the number is passed through with no unit
            // conversion.
            get { return Convert.ToInt32(this.GetProperty("Position")); }
            set { this.SetProperty("Position", value.ToString()); }
        }

    }

    /// <summary>
    /// Signal item holding min and max bounds with a colour for each, all kept as raw strings.
    /// </summary>
    public class SignalItem : DomItem
    {
        /// <summary>
        /// Same create, copy handle, then insert sequence as RulerGuide.Initialize.
        /// </summary>
        protected void Initialize(CollectionSignalItems signalRegionCollection, int index)
        {
            DomItem di = signalRegionCollection.NewItem(index, "");
            this.domHandle = di.Handle; this.internalParentComponent = di.Parent;
            signalRegionCollection.Insert(index, this);
        }
        public SignalItem(CollectionSignalItems signalRegionCollection)
            : base(signalRegionCollection.DomItem.Parent, IntPtr.Zero)
        {
            // Appends at index Count, as in RulerGuide.
            Initialize(signalRegionCollection, signalRegionCollection.Count);
        }
        public SignalItem(CollectionSignalItems signalItemsCollection, int index)
            : base(signalItemsCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(signalItemsCollection, index);
        }

        /// <summary>
        /// Wraps an item that already exists; nothing is created or inserted.
        /// </summary>
        internal SignalItem(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>
        /// Max and Min are plain strings, so no ordering between them and no numeric format is
        /// checked here.
        /// </summary>
        public string Max
        {
            get { return this.GetProperty("Max"); }
            set { this.SetProperty("Max", value); }
        }
        public string MaxColor
        {
            get { return this.GetProperty("MaxColor"); }
            set { this.SetProperty("MaxColor", value); }
        }
        public string Min
        {
            get { return this.GetProperty("Min"); }
            set { this.SetProperty("Min", value); }
        }
        public string MinColor
        {
            get { return this.GetProperty("MinColor"); }
            set { this.SetProperty("MinColor", value); }
        }


    }

	/// <summary>Represents an item of the <see cref="CollectionTextItems">collection of text elements</see> of a layout.
	/// </summary>
	public class TextItem : DomItem
	{
        /// <summary>
        /// Same create, copy handle, then insert sequence as the other items in this file.
        /// </summary>
        protected void Initialize(CollectionTextItems textRegionCollection, int index)
        {
            DomItem di = textRegionCollection.NewItem(index, "");
            this.domHandle = di.Handle; this.internalParentComponent = di.Parent;
            textRegionCollection.Insert(index, this);
        }
        public TextItem(CollectionTextItems textRegionCollection)
            : base(textRegionCollection.DomItem.Parent, IntPtr.Zero)
        {
            // Appends at index Count; the indexed overload below inserts at a chosen position
            // instead.
            Initialize(textRegionCollection, textRegionCollection.Count);
        }
        public TextItem(CollectionTextItems textRegionCollection, int index)
            : base(textRegionCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(textRegionCollection, index);
        }
	
		
		internal TextItem(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		
		/// <summary>
		/// The @ prefix only marks a verbatim identifier; callers see the property as Contents.
		/// </summary>
		public string @Contents
		{
			get { return this.GetProperty("Contents");}
			set { this.SetProperty("Contents", value); }
		}
		
		public PropertyOutputFormatterBase @OutputFormatter
		{
			get
			{
				try
				{
					// The wrapper built from the OutputFormatter child is passed through
					// Helper.SafeFormatterCast and that result is returned; an unknown property
					// yields null instead of an exception.
					return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true)));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
		public string @Size
		{
			get { return this.GetProperty("Size");}
			set { this.SetProperty("Size", value); }
		}
		public string @Condition
		{
			get { return this.GetProperty("Condition");}
			set { this.SetProperty("Condition", value); }
		}
		public string @Rotation
		{
			get { return this.GetProperty("Rotation");}
			set { this.SetProperty("Rotation", value); }
		}
		/// <summary>
		/// Background, Font and Position build a new wrapper on each read and have no catch, unlike
		/// OutputFormatter above.
		/// </summary>
		public PropertyTextItemBackground @Background
		{
			get
			{
				return new PropertyTextItemBackground(this.GetObject("Background", true));
			}
		}
		public PropertyFontExt @Font
		{
			get
			{
				return new PropertyFontExt(this.GetObject("Font", true));
			}
		}
		public PropertyPosition @Position
		{
			get
			{
				return new PropertyPosition(this.GetObject("Position", true));
			}
		}
	}
	
	/// <summary>Represents an item of the <see cref="CollectionUserVariables">collection of user variables</see> of a layout.
	/// </summary>
	public class UserVariable : DomItem
	{
        /// <summary>
        /// Same create, copy handle, then insert sequence as the other items.
        /// </summary>
        protected void Initialize(CollectionUserVariables userVariableCollection, int index)
        {
            DomItem di = userVariableCollection.NewItem(index, "");
            this.domHandle = di.Handle; this.internalParentComponent = di.Parent;
            userVariableCollection.Insert(index, this);
        }
        public UserVariable(CollectionUserVariables userVariableCollection)
            : base(userVariableCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(userVariableCollection, userVariableCollection.Count);
        }
        public UserVariable(CollectionUserVariables userVariableCollection, int index)
            : base(userVariableCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(userVariableCollection, index);
        }
	
		
		internal UserVariable(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		
		/// <summary>
		/// Contents and Name are plain pass-throughs; nothing here checks that Name is unique
		/// within the collection.
		/// </summary>
		public string @Contents
		{
			get { return this.GetProperty("Contents");}
			set { this.SetProperty("Contents", value); }
		}
		public string @Name
		{
			get { return this.GetProperty("Name");}
			set { this.SetProperty("Name", value); }
		}


	}
	
	/// <summary>Represents an item of the <see cref="CollectionSumVariables">collection of sum variables</see> of a layout.
	/// </summary>
	public class SumVariable : DomItem
	{
        /// <summary>
        /// Same create, copy handle, then insert sequence as the other items.
        /// </summary>
        protected void Initialize(CollectionSumVariables sumVariableCollection, int index)
        {
            DomItem di = sumVariableCollection.NewItem(index, "");
            this.domHandle = di.Handle; this.internalParentComponent = di.Parent;
            sumVariableCollection.Insert(index, this);
        }
        public SumVariable(CollectionSumVariables sumVariableCollection)
            : base(sumVariableCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(sumVariableCollection, sumVariableCollection.Count);
        }
        public SumVariable(CollectionSumVariables sumVariableCollection, int index)
            : base(sumVariableCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(sumVariableCollection, index);
        }
	
		
		internal SumVariable(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		
		public string @Contents
		{
			get { return this.GetProperty("Contents");}
			set { this.SetProperty("Contents", value); }
		}
		public string @Name
		{
			get { return this.GetProperty("Name");}
			set { this.SetProperty("Name", value); }
		}
		/// <summary>
		/// A string rather than a bool; unlike RulerGuide.Locked, no "True"/"False" mapping is
		/// applied, so callers interpret the text themselves.
		/// </summary>
		public string @IsPageSum
		{
			get { return this.GetProperty("IsPageSum");}
			set { this.SetProperty("IsPageSum", value); }
		}
	}
	
	/// <summary>Represents an item of the <see cref="CollectionParagraphs">collection of paragraphs</see> of a layout region.
	/// </summary>
	public class Paragraph : DomItem
	{
        /// <summary>
        /// Same create, copy handle, then insert sequence as the other items.
        /// </summary>
        protected void Initialize(CollectionParagraphs paragraphCollection, int index)
        {
            DomItem di = paragraphCollection.NewItem(index, "");
            this.domHandle = di.Handle; this.internalParentComponent = di.Parent;
            paragraphCollection.Insert(index, this);
        }
        public Paragraph(CollectionParagraphs paragraphCollection)
            : base(paragraphCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(paragraphCollection, paragraphCollection.Count);
        }
        public Paragraph(CollectionParagraphs paragraphCollection, int index)
            : base(paragraphCollection.DomItem.Parent, IntPtr.Zero)
        {
            Initialize(paragraphCollection, index);
        }
	
		
		internal Paragraph(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		
		/// <summary>
		/// Like most Paragraph properties, this is a raw string pass-through with no parsing.
		/// </summary>
		public string @Adjusted
		{
			get { return this.GetProperty("Adjusted");}
			set { this.SetProperty("Adjusted", value); }
		}
		public string @Alignment
		{
			get { return this.GetProperty("Alignment");}
			set { this.SetProperty("Alignment", value); }
		}
		public string @Condition
		{
			get { return this.GetProperty("Condition");}
			set { this.SetProperty("Condition", value); }
		}
		public string @Contents
		{
			get { return this.GetProperty("Contents");}
			set { this.SetProperty("Contents", value); }
		}
		public PropertyFontExt @Font
		{
			get
			{
				return new PropertyFontExt(this.GetObject("Font", true));
			}
		}
		
		/// <summary>
		/// Cache for ConditionalFormatter; filled on the first read made while the handle is
		/// non-zero.
		/// </summary>
		private CollectionConditionalFormatterItems _conditionalFormatter;
		public CollectionConditionalFormatterItems @ConditionalFormatter
		{
            get
            {
                // With a zero handle there is no native item yet, so null is returned and nothing
                // is cached; a later read after the handle is set builds the collection.
                if (this.domHandle == IntPtr.Zero)
                    return null;
				// Built and filled only once; later reads return the cached collection.
				if (_conditionalFormatter == null) 
                {
					_conditionalFormatter = new CollectionConditionalFormatterItems(this.GetObject("ConditionalFormatter", true));
					_conditionalFormatter.InitializeList();
				}
				return _conditionalFormatter;
			}
		}
		public string @LineSpacing
		{
			get { return this.GetProperty("LineSpacing");}
			set { this.SetProperty("LineSpacing", value); }
		}
		public PropertyParagraphWrapping @Wrapping
		{
			get
			{
				return new PropertyParagraphWrapping(this.GetObject("Wrapping", true));
			}
		}
		public PropertyOutputFormatterBase @OutputFormatter
		{
			get
			{
				// Unlike TextItem.OutputFormatter, this getter has no catch, so an unknown
				// OutputFormatter property raises instead of returning null.
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true)));
			}
		}
		public string @OptimizeSpaces
		{
			get { return this.GetProperty("OptimizeSpaces");}
			set { this.SetProperty("OptimizeSpaces", value); }
		}
		public string @ParagraphSpacing
		{
			get { return this.GetProperty("ParagraphSpacing");}
			set { this.SetProperty("ParagraphSpacing", value); }
		}
		public string @TabAlignment
		{
			get { return this.GetProperty("TabAlignment");}
			set { this.SetProperty("TabAlignment", value); }
		}
		/// <summary>
		/// Kept as text; no unit or numeric conversion happens in this wrapper.
		/// </summary>
		public string @TabPosition
		{
			get { return this.GetProperty("TabPosition");}
			set { this.SetProperty("TabPosition", value); }
		}
		public string @Unerasable
		{
			get { return this.GetProperty("Unerasable");}
			set { this.SetProperty("Unerasable", value); }
		}
	}
}
