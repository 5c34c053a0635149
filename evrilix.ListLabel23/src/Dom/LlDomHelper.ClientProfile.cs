using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace evrilix.ListLabel23.Dom
{
    #region Variables

    /// <summary>
    /// Represents a <see cref="CollectionCollectionVariables"/> collections item, defining a collection variable, which loops through all entries in a arbitrary field container (list, table).
    /// </summary>
    public class CollectionVariableCollectionItem : DomItem
    {
        CollectionVariable _parent;
        CollectionCollectionVariableColumns _items;

        internal CollectionVariableCollectionItem(DomItem item, CollectionVariable parent)
            : base(item.Parent, item.Handle)
        {
            _parent = parent;
        }

        /// <summary>
        /// Initializes this 
        /// </summary>
        /// <param name="collectionCollectionVarCollectionItems"></param>
        /// <param name="index"></param>
        protected void Initialize(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems, int index)
        {
            // The new native item goes in at the requested index; the constructors that append
            // pass Count, so the item lands after the current last entry. Example: with 3 entries
            // and index 3, the native item is created at 3 and the wrapper is inserted at 3 too.
            DomItem newItem = collectionCollectionVarCollectionItems.NewItem(index, "");
            // The wrapper was built with a zero handle, so it only refers to a real native item
            // once this handle and the parent below are taken from the freshly created one.
            domHandle = newItem.Handle;
            internalParentComponent = newItem.Parent;

            // The wrapper list is kept in step with the native list by inserting at the same
            // position, index, that NewItem used.
            collectionCollectionVarCollectionItems.Insert(index, this);
        }

        /// <summary>
        /// Used by AddNew so that the new item carries the owning collection variable, which its
        /// Items collection needs for its columns.
        /// </summary>
        internal CollectionVariableCollectionItem(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems, CollectionVariable parent)
            : base(collectionCollectionVarCollectionItems.DomItem.Parent, System.IntPtr.Zero)
        {
            // Initialize runs before _parent is assigned, so nothing it does may read _parent.
            Initialize(collectionCollectionVarCollectionItems, collectionCollectionVarCollectionItems.Count);
            _parent = parent;
        }

        /// <summary>
        /// Creates a new subitem for the collections
        /// </summary>
        /// <param name="collectionCollectionVarCollectionItems"></param>
        public CollectionVariableCollectionItem(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems)
            : base(collectionCollectionVarCollectionItems.DomItem.Parent, System.IntPtr.Zero)
        {
            // This public constructor leaves _parent null, so a column collection opened through
            // Items on such an item is built with no owning collection variable.
            Initialize(collectionCollectionVarCollectionItems, collectionCollectionVarCollectionItems.Count);
        }

        /// <summary>
        /// Creates a new subitem for the collections, and inserts it at the specified index.
        /// </summary>
        /// <param name="collectionCollectionVarCollectionItems"></param>
        /// <param name="index"></param>
        public CollectionVariableCollectionItem(CollectionCollectionVariableCollectionItems collectionCollectionVarCollectionItems, int index)
            : base(collectionCollectionVarCollectionItems.DomItem.Parent, System.IntPtr.Zero)
        {
            Initialize(collectionCollectionVarCollectionItems, index);
        }

        /// <summary>
        /// Gets and sets optional conditional supression of the item; If the condition is not empty and nether "0" nor "false" the item is not printed.
        /// </summary>
        public string Condition
        {
            get { return GetProperty("Condition"); }
            set { SetProperty("Condition", value); }
        }

        /// <summary>
        /// Gets the collection variable item collection.
        /// </summary>
        public CollectionCollectionVariableColumns Items
        {
            get
            {
                // Built once, on first access, from the native "Items" object and then cached;
                // later changes made to the native list by other means are not picked up.
                if (_items == null)
                {
                    // The owning collection variable is passed down so the columns can relate to
                    // its name prefix.
                    _items = new CollectionCollectionVariableColumns(GetObject("Items", true), _parent);
                    _items.InitializeList();
                }
                return _items;
            }
        }


    }

    /// <summary>
    /// Represents a collection of <see cref="CollectionVariableCollectionItem"/> collection items.
    /// </summary>
    public class CollectionCollectionVariableCollectionItems : DomCollectionBase
    {
        CollectionVariable _parent;

        internal CollectionCollectionVariableCollectionItems(DomItem item, CollectionVariable parent)
            : base(item)
        {
            _parent = parent;
        }

        internal override void InitializeList()
        {
            // The wrapper list is rebuilt from scratch so that it mirrors the native item list one
            // to one, in the same order.
            Clear();
            int count = this.DomItem.ItemCount;
            for (int index = 0; index < count; index++)
                Insert(index, new CollectionVariableCollectionItem(this.DomItem[index], _parent));
        }

        /// <summary>
        /// Gets the item having the specified index.
        /// </summary>
        public new CollectionVariableCollectionItem this[int index]
        {
            get { return (CollectionVariableCollectionItem)List[index]; }
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        public new CollectionEnumerator<CollectionVariableCollectionItem> GetEnumerator()
        {
            return new CollectionEnumerator<CollectionVariableCollectionItem>(this);
        }

        /// <summary>
        /// Creates and adds new <see cref="CollectionVariableCollectionItem"/>'s subject to optional condition. 
        /// </summary>
        /// <param name="condition">See <see cref="CollectionVariableCollectionItem.Condition" /></param>
        /// <returns></returns>
        public CollectionVariableCollectionItem AddNew(String condition)
        {
            // The constructor has already inserted the item into this collection, so Count below
            // includes it.
            CollectionVariableCollectionItem item = new CollectionVariableCollectionItem(this, _parent) { Condition = condition };
            // With only one item there is nothing to copy from. With two or more, the column names
            // of the item at position 0 are copied to the new one, so every condition branch
            // offers the same columns.
            if (Count > 1)
            {
                // We have to iterate over all the items of the last CollectionCollectionVariableColumns (0)
                // and create new items for the columns we just added to this CollectionCollectionVariableColumns (all others)
                foreach (CollectionVariableColumn col in (List[0] as CollectionVariableCollectionItem).Items)
                {
                    // Only the postfix is carried over; the new column is added without a
                    // condition of its own.
                    item.Items.AddNewUnconditional(col.NamePostfix);
                }
            }
            return item;
        }
    }

    /// <summary>
    /// Collection variables with a sub-collection of container variables.
    /// </summary>
    public class CollectionVariable : DomItem
    {
        CollectionCollectionVariableCollectionItems _items;

        internal CollectionVariable(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>
        /// Initializes this 
        /// </summary>
        /// <param name="collectionCollectionVariables"></param>
        /// <param name="index"></param>
        protected void Initialize(CollectionCollectionVariables collectionCollectionVariables, int index)
        {
            // The native item and the wrapper are both placed exactly at index, so appending
            // with Count puts the new variable last.
            DomItem newItem = collectionCollectionVariables.NewItem(index, "");
            domHandle = newItem.Handle;
            internalParentComponent = newItem.Parent;

            // The wrapper list is kept in the same order as the native list.
            collectionCollectionVariables.Insert(index, this);
        }

        /// <summary>
        /// Creates a new subitem for the collections
        /// </summary>
        /// <param name="collectionCollectionVariables"></param>
        public CollectionVariable(CollectionCollectionVariables collectionCollectionVariables)
            : base(collectionCollectionVariables.DomItem.Parent, System.IntPtr.Zero)
        {
            Initialize(collectionCollectionVariables, collectionCollectionVariables.Count);
        }

        /// <summary>
        /// Creates a new subitem for the collections, and inserts it at the specified index.
        /// </summary>
        /// <param name="collectionCollectionVariables"></param>
        /// <param name="index"></param>
        public CollectionVariable(CollectionCollectionVariables collectionCollectionVariables, int index)
            : base(collectionCollectionVariables.DomItem.Parent, System.IntPtr.Zero)
        {
            Initialize(collectionCollectionVariables, index);
        }

        /// <summary>
        /// Gets and sets the variable name prefix, which denotes the container variables.
        /// </summary>
        /// <remarks>
        /// Syntax: @&lt;unique name&gt;#@&lt;field name&gt; for container variables, e.g. "@myCollection#@myField".
        /// </remarks>
        public string NamePrefix
        {
            get { return GetProperty("NamePrefix"); }
            set { SetProperty("NamePrefix", value); }
        }

        /// <summary>
        /// Gets the collection variable item collection.
        /// </summary>
        public CollectionCollectionVariableCollectionItems Items
        {
            get
            {
                // Created lazily and cached, and this variable is passed as the parent so that
                // items and columns can reach the name prefix.
                if (_items == null)
                {
                    _items = new CollectionCollectionVariableCollectionItems(GetObject("Items", true), this);
                    _items.InitializeList();
                }
                return _items;
            }
        }

    }

    /// <summary>
    /// Represents a collection of <see cref="CollectionVariable"/> collection items.
    /// </summary>
    public class CollectionCollectionVariables : DomCollectionBase
    {
        internal CollectionCollectionVariables(DomItem item)
            : base(item) { }

        internal override void InitializeList()
        {
            // The wrapper list is rebuilt so that it mirrors the native list one to one.
            Clear();
            int count = this.DomItem.ItemCount;
            for (int index = 0; index < count; index++)
                Insert(index, new CollectionVariable(this.DomItem[index]));
        }

        /// <summary>
        /// Gets the item having the specified index.
        /// </summary>
        public new CollectionVariable this[int index]
        {
            get { return (CollectionVariable)List[index]; }
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        public new CollectionEnumerator<CollectionVariable> GetEnumerator()
        {
            return new CollectionEnumerator<CollectionVariable>(this);
        }


        /// <summary>
        /// Creates and adds a new <see cref="CollectionVariable"/>.
        /// </summary>
        /// <param name="name">See <see cref="CollectionVariable.NamePrefix" /></param>
        /// <returns></returns>
        public CollectionVariable AddNew(String name)
        {
            // The prefix always has to start with "@", so it is prepended when missing. Example:
            // "myCollection" becomes "@myCollection", and "@x" is kept as it is. A null name
            // throws here.
            if (!name.StartsWith("@"))
                name = "@" + name;
            return new CollectionVariable(this) { NamePrefix = name };
        }

    }

    /// <summary>
    /// Specifies the properties of the chart.
    /// </summary>
    public class PropertyChartDefinition : DomItem
    {
        CollectionChartConditionalColors _conditionalColors;
        CollectionManualLegend _manualLegends;

        internal PropertyChartDefinition(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>
        /// Gets and sets a value of <see cref="llChartTitlePosition"/>, containing the position of the chart title.
        /// </summary>
        public string TitlePosition //set/get
        {
            get { return GetProperty("TitlePosition"); }
            set { SetProperty("TitlePosition", value); }
        }

        /// <summary>
        /// Gets the <see cref="PropertyBackground"/> of the chart background,
        /// </summary>
        public PropertyBackground Background
        {
            get { return new PropertyBackground(GetObject("Background", true)); }
        }

        /// <summary>
        /// Gets the <see cref="PropertyChartEngineBase"/> specifing type and layout of the chart. 
        /// </summary>
        public PropertyChartEngineBase ChartEngine
        {
            // The generic engine read from the "ChartEngine" object is handed to
            // Helper.SafeChartEngineCast, and a new wrapper is built on every access, so callers
            // get the specialised engine type without caching it.
            get { return Helper.SafeChartEngineCast(new PropertyChartEngineBase(GetObject("ChartEngine", true))); }
        }

        /// <summary>
        /// Gets the <see cref="PropertyChartColorArray"/> palette containing standard colors for chart series coloring.
        /// </summary>
        public PropertyChartColorArray Colors
        {
            get { return new PropertyChartColorArray(GetObject("Colors", true)); }
        }

        /// <summary>
        /// The <see cref="Dom.CollectionChartConditionalColors"/> collection containing a list of conditional chart colors.
        /// <para>
        /// Conditional colors assigned by this collection will overrule (manual/dynamic) series color.
        /// </para>
        /// </summary>
        public CollectionChartConditionalColors ConditionalColors
        {
            get
            {
                // A definition that has no native handle has no conditional colors; null is
                // returned instead of creating the native object.
                if (domHandle == System.IntPtr.Zero)
                {
                    return null;
                }

                // Built once and cached; the list is filled from the native object on first
                // access.
                if (_conditionalColors == null)
                {
                    _conditionalColors = new CollectionChartConditionalColors(GetObject("ConditionalColors", true));
                    _conditionalColors.InitializeList();
                }
                return _conditionalColors;
            }

        }

        /// <summary>
        /// Gets the <see cref="PropertyChartTitle"/> which specifies the title of the chart.
        /// </summary>
        public PropertyChartTitle Title
        {
            get { return new PropertyChartTitle(GetObject("Title", true)); }
        }

        /// <summary>
        /// The <see cref="CollectionManualLegend"/> collection containing a list of manual legend definitions..
        /// </summary>
        public CollectionManualLegend ManualLegend
        {
            get
            {
                // As with ConditionalColors, there is nothing to read without a native handle, so
                // null is returned.
                if (domHandle == System.IntPtr.Zero)
                {
                    return null;
                }

                if (_manualLegends == null)
                {
                    _manualLegends = new CollectionManualLegend(GetObject("ManualLegend", true));
                    _manualLegends.InitializeList();
                }
                return _manualLegends;
            }

        }

    }

    /// <summary>
    /// Represents the basic Property for different <see cref="PropertyChartEngineBase"/> specifing type and layout of a chart.
    /// </summary>
    public class PropertyChartEngineBase : DomItem
    {
        /// <summary>
        /// Internal constructor, which initializes new instance depending on type of chart.
        /// </summary>
        /// <param name="chartType">type</param>
        /// <param name="item">Parent</param>
        internal PropertyChartEngineBase(LlChartType chartType, DomItem item)
            : base(item.Parent, item.Handle)
        {
            // Ensure the chart engine is properly set up.
            Helper.ChartDefinitions definition = new Helper.ChartDefinitions();
            // The expected ChartType, DataMode and Flat values for chartType are filled into the
            // definition, and the native engine is then brought into line with them.
            Helper.AdjustChartDefinitionSettings(chartType, definition);

            // Set built-in settings of ChartEngine accordingly - otherwise LL may ignore these values!
            if (this.ChartType != definition.ChartType)
                this.ChartType = definition.ChartType;
            // Each value is written only when it differs, which avoids redundant native set calls.
            // All three have to match the chart type, or the engine may ignore the type-specific
            // settings.
            if (this.DataMode != definition.DataMode)
                this.DataMode = definition.DataMode;
            if (this.Flat != definition.Flat)
                this.Flat = definition.Flat;
        }

        /// <summary>
        /// Internal constructor
        /// </summary>
        /// <param name="item">Parent</param>
        internal PropertyChartEngineBase(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }


        /// <summary>
        /// Gets or sets the sub type index to which to assign the chart. By changing this value the sub-type of the chart<para />
        /// is specified, depending on the chart type: "1" for bar3D 'multirow' sub type, "1-4" for bar3D 'stacked' sub type, etc.
        /// <para>
        /// This property is available since version 12.0.1.8.
        /// </para>
        /// </summary>
        internal string SubTypeIndex
        {
            // SubTypeIndex is not known on every engine; in that case an empty string is returned
            // instead of throwing.
            get
            {
                try
                {
                    return GetProperty("SubTypeIndex");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    // An empty string here means "not available", not an actual sub type.
                    return String.Empty;
                }
            }
            set
            {
                // A failed write is ignored, so a caller cannot tell whether the sub type was set.
                try
                {
                    SetProperty("SubTypeIndex", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
                catch (LL_Bad_Objecttype_Exception) { }
            }
        }

        /// <summary>
        /// Gets and sets a value of the <see cref="llChartType"/> enumeration that specifies the chart type.
        /// </summary>
        internal string ChartType
        {
            get { return GetProperty("ChartType"); }
            set { SetProperty("ChartType", value); }
        }

        /// <summary>
        /// Gets and sets the value of the <see cref="llChartDataMode"/> enumeration that specifies the presentation of field content.
        /// </summary>
        internal string DataMode
        {
            get { return GetProperty("DataMode"); }
            set { SetProperty("DataMode", value); }
        }

        /// <summary>
        /// Gets and sets a Boolean value that specifies whether the chart is a two-dimensional chart.
        /// </summary>
        internal bool Flat
        {
            // Only the exact string "True" counts as true; any other value, including "true",
            // reads as false.
            get { return GetProperty("Flat") == "True" ? true : false; }
            set { SetProperty("Flat", value ? "True" : "False"); }
        }

        /// <summary>
        /// Gets and sets the RGB colour value for the frame of the chart.
        /// <para>
        /// This property is available since version 12.0.0.7.
        /// </para>
        /// </summary>
        internal string FrameColor
        {
            // An empty string is returned when the property is unknown or cannot be read on this
            // engine.
            get
            {
                try
                {
                    return GetProperty("FrameColor");
                }
                catch (LL_InvalidOperation_Exception)
                {
                    return String.Empty;
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                // A write that is rejected or unknown is ignored without notice.
                try
                {
                    SetProperty("FrameColor", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }

        }

        /// <summary>
        /// Gets or sets the bool value specifying if the chart is being printed with light effect.
        /// <para>
        /// This property is available since version 12.0.0.7.
        /// </para>
        /// </summary>
        public string UseLightEffect
        {
            // Same fallback as FrameColor: an empty string when the property cannot be read.
            get
            {
                try
                {
                    return GetProperty("UseLightEffect");
                }
                catch (LL_InvalidOperation_Exception)
                {
                    return String.Empty;
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set
            {
                // Rejected or unknown writes are ignored.
                try
                {
                    SetProperty("UseLightEffect", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }
        }

        internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            // A unique variable name for this engine is taken from the shared name table, keyed by
            // the runtime type name.
            String objName = ListLabelCodeDomHelper.GetObjectName(GetType().ToString(), ref objectNames, true);

            Type targetType = GetType();
            CodeVariableDeclarationStatement fieldDefStatement;
            // A MultiRow engine is declared as a new wrapper built around the chart's engine
            // expression. The generated code uses whichever chart variable is already in the name
            // table, objObjectChart or objSubItemChart. Every other type is declared as a cast of
            // the prefix expression.
            if (this is PropertyChartEngineBar3DMultiRow)
            {
                CodeSnippetExpression expression;
                // The choice depends on which chart variable name was registered earlier in the
                // same generation run.
                if (objectNames.ContainsKey("objObjectChart"))
                {
                    expression = new CodeSnippetExpression("objObjectChart.Definition.ChartEngine");
                }
                else
                {
                    expression = new CodeSnippetExpression("objSubItemChart.Definition.ChartEngine");
                }
                CodeObjectCreateExpression createExpression = new CodeObjectCreateExpression(typeof(PropertyChartEngineBar3DMultiRow), expression);

                fieldDefStatement = new CodeVariableDeclarationStatement(
                    targetType, objName, createExpression);
            }
            else
            {
                CodeCastExpression castElement = new CodeCastExpression(targetType.ToString(), new CodeSnippetExpression(prefix));
                fieldDefStatement = new CodeVariableDeclarationStatement(targetType, objName, castElement);

            }
            // The declaration has to be emitted before any statement that sets a property on
            // objName.
            method.Statements.Add(fieldDefStatement);

            // set preoperties, for which the Set opertor is protected.
            //
            try
            {
                // The secondary value axis has no public setter, so its code is produced here
                // through reflection, and only on engine types that expose such a property.
                PropertyInfo pi = targetType.GetProperty("SecondaryValueAxis");
                if (pi != null)
                {
                    DomItem subItem = (DomItem)pi.GetValue(this, null);
                    if (subItem != null)
                    {
                        // The sub item's code refers to it as objName.SecondaryValueAxis, so it
                        // depends on the declaration emitted above.
                        subItem.GenerateCode(method, objName + "." + pi.Name, objectNames);
                    }
                }
            }
            catch (ListLabelException)
            {
                // An engine that does not support the secondary axis throws a ListLabelException;
                // in that case no code is produced for the axis.
                ; //property not supported
            }

            // The code for the remaining properties is produced against the declared variable
            // instead of the raw prefix.
            base.GenerateCode(method, objName, objectNames);
        }

        public override void CopyFrom(DomItem source)
        {
            // if types are not of equal type, the chart types are different!
            if (Helper.ObjectsAreOfEqualType(source, this) == false)
            {
                // Only reached when the two runtime types differ; the "as" cast yields null if
                // source is not a chart engine.
                PropertyChartEngineBase sourceItem = source as PropertyChartEngineBase;

                // 1. Ensure that the main values are the same first! 
                this.ChartType = sourceItem.ChartType;
                // The type-defining values are copied first, in this order, so that the native
                // engine already has the target chart type before the specialised properties are
                // copied.
                this.DataMode = sourceItem.DataMode;
                this.Flat = sourceItem.Flat;
                this.SubTypeIndex = sourceItem.SubTypeIndex;

                // Aalso, we can only cast to PropertyChartEngineBase since we do not know the real type.
                // So simply override copying the original and replace it by copying the more specialized definition.
                //            
                // Otherwise chart may be broken after changing data mode!
                if (sourceItem.ChartType == "-1")
                {
                    // Not supported for this version of object model
                    throw new NotImplementedException();
                }

                // custom copy method workaround if source/this are of different types!
                Helper.SafeChartEngineCast(this).CopyFrom(source);
            }
            else
            {

                // When both sides have the same runtime type, the ordinary property copy is
                // enough.
                base.CopyFrom(source);
            }

        }
    }

    /// <summary>
    /// Represents and base class for specialized <see cref="PropertyChartEngineBase"/> for efficient processing of different chart types.
    /// </summary>
    public abstract class PropertyChartEngineBar3DExtendedBase : PropertyChartEngineBar3DBase
    {

        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="chartType">type</param>
        /// <param name="item"> Parent</param>
        protected PropertyChartEngineBar3DExtendedBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }

        /// <summary>
        /// Gets and sets The specifications of the category axis (Y-axis) For a definition of the Category display 
        /// <para>
        /// (in 3D charts).
        /// </para>
        /// </summary>
        public PropertyCategoryAxisY YAxis
        {
            get { return new PropertyCategoryAxisY(GetObject("YAxis", true)); }
        }

        /// <summary>
        /// Gets an array containing 0 to 8 value axis specifications, starting from left to right.
        /// </summary>
        public PropertyValueZAxisArray ZAxes
        {
            get { return new PropertyValueZAxisArray(GetObject("ZAxes", true)); }
        }
    }

    /// <summary>
    /// Represents and base class for specialized <see cref="PropertyChartEngineBase"/> for efficient processing of different chart types.
    /// </summary>
    public abstract class PropertyChartEngineBar3DBase : PropertyChartEngineBarBase
    {

        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="chartType">type</param>
        /// <param name="item"> Parent</param>
        protected PropertyChartEngineBar3DBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }


        /// <summary>
        /// Gets or sets the bool value indicating if x, y,z axis are drawn with same factor, so that a cube is drawn.
        /// </summary>
        public string Isotropic
        {
            get { return GetProperty("Isotropic"); }
            set { SetProperty("Isotropic", value); }
        }

        /// <summary>
        /// Gets or sets the value between 0.0 and 1.0, representing the percentage of a 3D effect.
        /// <para>
        /// This
        /// </para>
        /// <para>
        /// value must be in the range 0% to 100%. This x rotation specifies the visible inclination of the y- and z axes.
        /// </para>
        /// <para>
        /// This property is available since version 12.0.0.7.
        /// </para>
        /// </summary>
        public string Perspective
        {
            get
            {
                try
                {
                    return GetProperty("Perspective");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
            }
            set { SetProperty("Perspective", value); }
        }

        /// <summary>
        /// Gets or sets the value between 0.0 and 100.0, representing the inclination of the Category axis compared to the Value axis (x axis compared to y axis in xyz system).
        /// <para>
        /// This value must be in the range 0% to 100%. 
        /// </para>
        /// </summary>
        public string XRotation
        {
            get { return GetProperty("XRotation"); }
            set { SetProperty("XRotation", value); }
        }

        /// <summary>
        ///Gets or sets the value between 0.0 and 100.0, representing the angle saying how much the value axis is turned compared to the category axis (z axis compared to x axis in xyz system).
        /// <para>
        /// This value must be in the range 0-100 and represents the percentage rotation of z against x axis out of a full cycle.
        /// </para>
        /// </summary>
        public string ZRotation
        {
            get { return GetProperty("ZRotation"); }
            set { SetProperty("ZRotation", value); }
        }
    }

    /// <summary>
    /// Represents and base class for specialized <see cref="PropertyChartEngineBase"/> for efficient processing of different chart types.
    /// </summary>
    public abstract class PropertyChartEngineBar2DBase : PropertyChartEngineBarBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="chartType">type</param>
        /// <param name="item"> Parent</param>
        protected PropertyChartEngineBar2DBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }

        /// <summary>
        /// Gets and sets The specifications of the category axis (Y-axis) For a definition of the Category display 
        /// <para>
        /// (in 3D charts).
        /// </para>
        /// </summary>
        public PropertyCategoryAxisY YAxis
        {
            get { return new PropertyCategoryAxisY(GetObject("YAxis", true)); }
        }

        /// <summary>
        /// Gets an array containing 0 to 8 value axis specifications, starting from left to right.
        /// </summary>
        public PropertyValueZAxisArray ZAxes
        {
            get { return new PropertyValueZAxisArray(GetObject("ZAxes", true)); }
        }
    }

    /// <summary>
    /// Represents and base class for specialized <see cref="PropertyChartEngineBase"/> for efficient processing of different chart types.
    /// </summary>
    public abstract class PropertyChartEngineBarBase : PropertyChartEngineBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="chartType">type</param>
        /// <param name="item">Parent</param>
        protected PropertyChartEngineBarBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }

        /// <summary>
        /// Gets and sets The specifications of the category axis
        /// <para>
        /// For a definition of the axis in 2D charts (see also chart wizard presets description)
        /// </para>
        /// </summary>
        public PropertyCategoryAxisX XAxis
        {
            get { return new PropertyCategoryAxisX(GetObject("XAxis", true)); }
        }

        /// <summary>
        /// Gets and sets the optional "secondary" value axis used for scaled chart series (i.e. series having a different axis assignment)
        /// </summary>
        public PropertyChartSecondaryValueAxis SecondaryValueAxis
        {
            get { return new PropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis", true)); }
        }

        /// <summary>
        /// Gets or sets a value of <see cref="llOrientation"/> that specifies the orientation of the chart.
        /// </summary>
        public string Orientation
        {
            get { return GetProperty("Orientation"); }
            set { SetProperty("Orientation", value); }
        }

        /// <summary>
        /// Gets or sets a value of the <see cref="llFilling"/> enumeration to determine if the chart is filled: vertically, horizontally or diagonally, etc.
        /// </summary>
        public PropertyFilling Filling
        {
            get { return new PropertyFilling(GetObject("Filling", true)); }

        }
    }

    /// <summary>
    /// Represents the Property for 2D <see cref="PropertyChartEngineBar2D"/> for efficient processing of different chart types.
    /// </summary>
    public class PropertyChartEngineBar2D : PropertyChartEngineBarBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar2D(PropertyChartEngineBase item)
            : base(LlChartType.Bar2D, item)
        {
        }

        /// <summary>
        /// Gets an array containing 0 to 8 value axis specifications, starting from top to bottom.
        /// </summary>
        public PropertyValueAxisArray YAxes
        {
            get { return new PropertyValueAxisArray(GetObject("YAxes", true)); }
        }
    }

    /// <summary>
    /// Represents the Property for 2D <see cref="PropertyChartEngineBar2DClustered"/> chart having clustered display mode for efficient processing of different chart types.
    /// </summary>
    public class PropertyChartEngineBar2DClustered : PropertyChartEngineBar2DBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar2DClustered(PropertyChartEngineBase item)
            : base(LlChartType.Bar2DClustered, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property for 2D <see cref="PropertyChartEngineBar2DStacked"/> chart having stacked display mode for efficient processing of different chart types.
    /// </summary>
    public class PropertyChartEngineBar2DStacked : PropertyChartEngineBar2DBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar2DStacked(PropertyChartEngineBase item)
            : base(LlChartType.Bar2DStacked, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of 2D <see cref="PropertyChartEngineBar2DStackedRelative"/> chart having stacked relative display mode   for efficient processing of different chart types.
    /// </summary>
    public class PropertyChartEngineBar2DStackedRelative : PropertyChartEngineBar2DBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar2DStackedRelative(PropertyChartEngineBase item)
            : base(LlChartType.Bar2DStackedRelative, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of 3D <see cref="PropertyChartEngineBar3D"/>  chart.
    /// </summary>
    public class PropertyChartEngineBar3D : PropertyChartEngineBar3DBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar3D(PropertyChartEngineBase item)
            : base(LlChartType.Bar3D, item)
        {
        }

        /// <summary>
        /// Gets an array containing 0 to 8 value axis specifications, starting from left to right.
        /// </summary>
        public PropertyValueAxisArray YAxes
        {
            get { return new PropertyValueAxisArray(GetObject("YAxes", true)); }
        }
    }

    /// <summary>
    /// Represents the Property of 3D <see cref="PropertyChartEngineBar3DClustered"/> chart having clustered display mode.
    /// </summary>
    public class PropertyChartEngineBar3DClustered : PropertyChartEngineBar3DExtendedBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar3DClustered(PropertyChartEngineBase item)
            : base(LlChartType.Bar3DClustered, item)
        {
        }

        /// <summary>
        /// Gets and sets a value of <see cref="llColorMode3D"/> that specifying the color mode of 3D charts. This color mode can
        /// be specified independent of the value specified with the DataMode property.
        /// </summary>
        public string ColorMode
        {
            get { return GetProperty("ColorMode"); }
            set { SetProperty("ColorMode", value); }
        }
    }

    /// <summary>
    /// Represents the Property of 3D <see cref="PropertyChartEngineBar3DMultiRow"/> chart having MultyRow display mode.
    /// </summary>
    public class PropertyChartEngineBar3DMultiRow : PropertyChartEngineBar3DExtendedBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar3DMultiRow(PropertyChartEngineBase item)
            : base(LlChartType.Bar3DMultiRow, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of 3D <see cref="PropertyChartEngineBar3DStacked"/> chart having stacked display mode.
    /// </summary>
    public class PropertyChartEngineBar3DStacked : PropertyChartEngineBar3DExtendedBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar3DStacked(PropertyChartEngineBase item)
            : base(LlChartType.Bar3DStacked, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of 3D <see cref="PropertyChartEngineBar3DStackedRelative"/> chart having stacked relative display mode.
    /// </summary>
    public class PropertyChartEngineBar3DStackedRelative : PropertyChartEngineBar3DExtendedBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBar3DStackedRelative(PropertyChartEngineBase item)
            : base(LlChartType.Bar3DStackedRelative, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineLineStacked"/> line chart having stacked display mode. 
    /// </summary>
    public class PropertyChartEngineLineStacked : PropertyChartEngineLineAreaBubbleBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineLineStacked(PropertyChartEngineBase item)
            : base(LlChartType.LineStacked, item)
        {
        }
    }

    /// <summary>
    /// Base for <see cref="PropertyChartEngineLineStacked"/>, <see cref="PropertyChartEngineAreaStacked"/>, <see cref="PropertyChartEngineBubbleSorted"/>, etc.
    /// </summary>
    public abstract class PropertyChartEngineLineAreaBubbleBase : PropertyChartEngineBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="chartType">type</param>
        /// <param name="item"> Parent</param>
        protected PropertyChartEngineLineAreaBubbleBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }
        
        /// <summary>
        /// Gets and sets a value of the <see cref="llFilling"/> enumeration to determine if the chart is filled: vertically, horizontally or diagonally, etc. 
        /// </summary>
        public PropertyFilling Filling
        {
            get { return new PropertyFilling(GetObject("Filling", true)); }
        }

        /// <summary>
        /// Gets and sets the optional "secondary" value axis used for scaled chart series (i.e. series having a different axis assignment)
        /// </summary>
        public PropertyChartSecondaryValueAxis SecondaryValueAxis
        {
            get { return new PropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis", true)); }
        }

        /// <summary>
        /// Gets and sets The specifications of the category axis
        /// </summary>
        public PropertyCategoryAxisX XAxis
        {
            get { return new PropertyCategoryAxisX(GetObject("XAxis", true)); }
        }

        /// <summary>
        /// Gets and sets The Y series second dimension groups specification (in 3D charts).
        /// </summary>
        public PropertyCategoryAxisY YAxis
        {
            get { return new PropertyCategoryAxisY(GetObject("YAxis", true)); }
        }

        /// <summary>
        /// Gets an array containing specifications for the value axes..
        /// </summary>
        public PropertyValueZAxisArray ZAxes
        {
            get { return new PropertyValueZAxisArray(GetObject("ZAxes", true)); }
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineLineStackedRelative"/> line chart having stacked relative display mode. 
    /// </summary>
    public class PropertyChartEngineLineStackedRelative : PropertyChartEngineLineAreaBubbleBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineLineStackedRelative(PropertyChartEngineBase item)
            : base(LlChartType.LineStackedRelative, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineLineMultiRow"/> line chart having multi row display mode. 
    /// </summary>
    public class PropertyChartEngineLineMultiRow : PropertyChartEngineLineAreaBubbleBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineLineMultiRow(PropertyChartEngineBase item)
            : base(LlChartType.LineMultiRow, item)
        {
        }

        /// <summary>
        /// Gets or sets the index, specifiying which value axis (YAxis property) is used as the x axis of the chart. The first value axis of YAxes is index value "0".
        /// </summary>
        public string LinearAxis
        {
            get { return GetProperty("LinearAxis"); }
            set { SetProperty("LinearAxis", value); }
        }
    }

    /// <summary>
    /// Represents and base for line chart types of <see cref="PropertyChartEngineLineSimple"/>, <see cref="PropertyChartEngineAreaSimple"/>.
    /// </summary>
    public class PropertyChartEngineLineSimple : PropertyChartEngineBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineLineSimple(PropertyChartEngineBase item)
            : base(LlChartType.LineSimple, item)
        {
        }

        internal PropertyChartEngineLineSimple(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {

        }

        /// <summary>
        /// Gets and sets The optional "secondary" value axis used for scaled chart series (i.e. series having a different axis assignment)
        /// </summary>
        public PropertyChartSecondaryValueAxis SecondaryValueAxis
        {
            get { return new PropertyChartSecondaryValueAxis(GetObject("SecondaryValueAxis", true)); }
        }

        /// <summary>
        /// Gets and sets a value of the <see cref="llFilling"/> enumeration to determine if the chart is filled: vertically, horizontally or diagonally, etc. 
        /// </summary>
        public PropertyFilling Filling
        {
            get { return new PropertyFilling(GetObject("Filling", true)); }
        }

        /// <summary>
        /// Gets and sets The specifications of the category axis
        /// </summary>
        public PropertyCategoryAxisX XAxis
        {
            get { return new PropertyCategoryAxisX(GetObject("XAxis", true)); }
        }

        /// <summary>
        /// Gets an array containing 0 to 8 value axis specifications, starting from top to bottom for 2D charts and from left to right for 3D charts.
        /// </summary>
        public PropertyValueAxisArray YAxes
        {
            get { return new PropertyValueAxisArray(GetObject("YAxes", true)); }
        }

        /// <summary>
        /// Gets or sets the index, specifiying which value axis (YAxes property) is used as the x axis of the chart. The first value axis of YAxes is index value "0".
        /// </summary>
        public string LinearAxis
        {
            get { return GetProperty("LinearAxis"); }
            set { SetProperty("LinearAxis", value); }
        }

    }

    /// <summary>
    /// Represents the Property of 2D <see cref="PropertyChartEnginePie2D" /> pie chart.
    /// </summary>
    public class PropertyChartEnginePie2D : PropertyChartEnginePieDonutBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEnginePie2D(PropertyChartEngineBase item)
            : base(LlChartType.Pie2D, item)
        {
        }

        /// <summary>
        /// Gets and sets The display defintion of the value axis of this pie chart. The value axis defines the thema series of a circle segment.
        /// </summary>
        public PropertyValueAxisPie2D YAxis
        {
            // Only the first entry of the "YAxes" array is exposed; a pie has a single value axis.
            get { return new PropertyValueAxisPie2DArray(GetObject("YAxes", true))[0]; }
        }

        /// <summary>
        /// Gets and sets The value axis gradient defintion for this pie chart
        /// </summary>
        public PropertyGradient Gradient
        {
            get { return new PropertyGradient(GetObject("Gradient", true)); }
        }
    }

    /// <summary>
    /// Represents the Property of 3D <see cref="PropertyChartEnginePie3D"/> pie chart.
    /// </summary>
    public class PropertyChartEnginePie3D : PropertyChartEnginePieDonutBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEnginePie3D(PropertyChartEngineBase item)
            : base(LlChartType.Pie3D, item)
        {
        }

        /// <summary>
        /// Gets and sets The display defintion of the value axis of this pie chart. The value axis defines the thema series of a circle segment.
        /// </summary>
        public PropertyValueAxisPie3D YAxis
        {
            get { return new PropertyValueAxisPie3DArray(GetObject("YAxes", true))[0]; }
        }

        /// <summary>
        /// Gets or sets the value between 0.0 and 100.0, representing the inclination of the Category axis compared to the Value axis (x axis compared to y axis in xyz system).
        /// <para>
        /// This value must be in the range 0% to 100%. 
        /// </para>
        /// </summary>
        public string XRotation
        {
            get { return GetProperty("XRotation"); }
            set { SetProperty("XRotation", value); }
        }

        /// <summary>
        /// Gets or sets the value between 0.0 and 1.0, representing the percentage of a 3D effect.
        /// </summary>
        public string Perspective
        {
            get { return GetProperty("Perspective"); }
            set { SetProperty("Perspective", value); }

        }

        /// <summary>
        /// Gets and sets The value axis gradient defintion for this pie chart
        /// </summary>
        public PropertyGradient Gradient
        {
            get { return new PropertyGradient(GetObject("Gradient", true)); }
        }
    }

    /// <summary>
    /// Represents a single chart series collection item of <see cref="Dom.CollectionChartRows"/>, containing infomation about a chart series.
    /// </summary>
    public class ChartRow : DomItem
    {
        internal ChartRow(DomItem item)
            : base(item.Parent, item.Handle)
        {
        }

        /// <summary>
        /// Initializes this 
        /// </summary>
        /// <param name="rowCollection"></param>
        /// <param name="index"></param>
        protected void Initialize(CollectionChartRows rowCollection, int index)
        {
            DomItem newItem = rowCollection.NewItem(index, "");
            domHandle = newItem.Handle;
            internalParentComponent = newItem.Parent;

            rowCollection.Insert(index, this);
        }

        /// <summary>
        /// Creates a new subitem for the collections
        /// </summary>
        /// <param name="rowCollection"></param>
        public ChartRow(CollectionChartRows rowCollection)
            : base(rowCollection.DomItem.Parent, System.IntPtr.Zero)
        {
            Initialize(rowCollection, rowCollection.Count);
        }

        /// <summary>
        /// Creates a new subitem for the collections, and inserts it at the specified index.
        /// </summary>
        /// <param name="rowCollection"></param>
        /// <param name="index"></param>
        public ChartRow(CollectionChartRows rowCollection, int index)
            : base(rowCollection.DomItem.Parent, System.IntPtr.Zero)
        {
            Initialize(rowCollection, index);
        }

        /// <summary>
        /// Gets or sets the valid RGB colour value (hexademical representation) for this chart series.
        /// </summary>
        public string Color
        {
            get { return GetProperty("Color"); }
            set { SetProperty("Color", value); }
        }

        /// <summary>
        /// Gets or sets the label used for positioning the chart symbols in a chart with separately defined parameters for this axis in the chart series.
        /// </summary>
        public string CoordinateLabel
        {
            get { return GetProperty("CoordinateLabel"); }
            set { SetProperty("CoordinateLabel", value); }
        }

        /// <summary>
        /// Gets the <see cref="PropertyChartLabelCoordinateOnObject"/> property object specifing Ordinate label of every row for dynamic coordinating.
        /// </summary>
        public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject
        {
            get { return new PropertyChartLabelCoordinateOnObject(GetObject("CoordinateLabelOnObject", true)); }
        }


        /// <summary>
        /// Gets or sets the series name.
        /// </summary>
        /// <remarks>
        /// The value of this property is used by
        /// <list type="bullet">
        /// <item>the legend</item>
        /// <item>the tooltip</item>
        /// <item>the code-drilldown</item>
        /// </list>
        /// </remarks>
        public string Name
        {
            get { return GetProperty("Name"); }
            set { SetProperty("Name", value); }
        }

        /// <summary>
        /// Gets or sets the chart symbol value of the series specified by this row.
        /// </summary>        
        public string Value
        {
            get { return GetProperty("Value"); }
            set { SetProperty("Value", value); }
        }

        /// <summary>
        /// Gets the <see cref="PropertyVisual"/> property object define a corresponding image for the chart symbol(e.g. a pie.  
        /// </summary>
        /// <remarks>
        /// <para>See also <see cref="ChartRow.VisualSymbol"/></para>
        /// </remarks>
        public PropertyVisual Visual
        {
            get
            {
                try
                {
                    // A null Visual means that the engine does not know this property.
                    return new PropertyVisual(GetObject("Visual", true));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Gets or sets the value of <see cref="llChartVisualSymbol"/> enumeration specifing a symbol to use as an alternative to the visual of the chart.
        /// </summary>
        public string VisualSymbol
        {
            get
            {
                try
                {
                    // An empty string is returned when the property is unknown or cannot be read
                    // here.
                    return GetProperty("VisualSymbol");
                }
                catch (LL_InvalidOperation_Exception)
                {
                    return String.Empty;
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }

            }
            set
            {
                try
                {
                    // Rejected or unknown writes are ignored without notice.
                    SetProperty("VisualSymbol", value);
                }
                catch (LL_InvalidOperation_Exception) { }
                catch (LL_UnknownProperty_Exception) { }
            }
        }

        /// <summary>
        /// Gets or sets the value of <see cref="llChartSeriesWidth"/> enumeration specifing the size of the chart symbol of this series.
        /// </summary>
        public string Width
        {
            get { return GetProperty("Width"); }
            set { SetProperty("Width", value); }
        }

        /// <summary>
        /// Gets and sets the optional "secondary" value axis used for scaled chart series for this chart series.
        /// <para>
        /// This data can be missing (i.e. not set) of the series had no value the previous line.
        /// </para>
        /// </summary>
        public string ValueAxisAssignment
        {
            get
            {
                try
                {
                    // Null rather than an empty string is returned when the property is unknown,
                    // so callers can tell "absent" apart from "empty".
                    return GetProperty("ValueAxisAssignment");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
            set { SetProperty("ValueAxisAssignment", value); }
        }

        /// <summary>
        /// Gets <see cref="PropertyPostProcessing"/> property object.
        /// </summary>
        public PropertyPostProcessing PostProcessing
        {
            get { return new PropertyPostProcessing(GetObject("PostProcessing", true)); }
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineAreaSimple"/> area line chart.
    /// </summary>
    public class PropertyChartEngineAreaSimple : PropertyChartEngineLineSimple
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineAreaSimple(PropertyChartEngineBase item)
            : base(LlChartType.AreaSimple, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineAreaStacked"/> area stacked chart.
    /// </summary>
    public class PropertyChartEngineAreaStacked : PropertyChartEngineLineAreaBubbleBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineAreaStacked(PropertyChartEngineBase item)
            : base(LlChartType.AreaStacked, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineAreaStackedRelative"/> area stacked relative chart.
    /// </summary>
    public class PropertyChartEngineAreaStackedRelative : PropertyChartEngineLineAreaBubbleBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineAreaStackedRelative(PropertyChartEngineBase item)
            : base(LlChartType.AreaStackedRelative, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineBubbleSorted"/> bubble sorted chart.
    /// </summary>
    public class PropertyChartEngineBubbleSorted : PropertyChartEngineLineAreaBubbleBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBubbleSorted(PropertyChartEngineBase item)
            : base(LlChartType.BubbleSorted, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineBubbleScattered"/> bubble scattered chart.
    /// </summary>
    public class PropertyChartEngineBubbleScattered : PropertyChartEngineLineAreaBubbleBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineBubbleScattered(PropertyChartEngineBase item)
            : base(LlChartType.BubbleScattered, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineFunnelBase"/> funnel chart.
    /// </summary>
    public abstract class PropertyChartEngineFunnelBase : PropertyChartEngineBase
    {
        internal PropertyChartEngineFunnelBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }

        /// <summary>
        /// Gets and sets a value of <see cref="llColor2Mode"/> specifing the color mode of a funnel chart.
        /// <para>
        /// A funnel chart can only have the two color modes shown here, "RGB table" and "RGB table per category". As the default is "RGB table per category". Be sure to
        /// set the color mode to CategoryList if you want to employ the default color table in your chart.
        /// </para>
        /// </summary>
        public string ColorMode
        {
            // The native property is "ColorModeFunnel", not "ColorMode".
            get { return GetProperty("ColorModeFunnel"); }
            set { SetProperty("ColorModeFunnel", value); }
        }


        /// <summary>
        /// Gets and sets a value of <see cref="llBoolean"/> specifing weather a line is drawn to separate the partial surfaces of a funnel chart.
        /// </summary>
        public string ShowSeparatorLines
        {
            get { return GetProperty("ShowSeparatorLines"); }
            set { SetProperty("ShowSeparatorLines", value); }
        }

        /// <summary>
        /// Gets and sets a value between "0.0" and "1.0" specifing the top radius size when the funnel chart is printed.
        /// <para>
        /// Use these properties to control the form of your funnel chart.
        /// </para>
        /// </summary>
        public string RelativeRadiusOfStart
        {
            get { return GetProperty("RelativeRadiusOfStart"); }
            set { SetProperty("RelativeRadiusOfStart", value); }
        }

        /// <summary>
        /// Gets and sets a value between "0.0" and "1.0" specifing the smallest radius size when the funnel chart is printed.
        /// </summary>
        public PropertyRelativeRadiusOfParallelPart RelativeRadiusOfParallelPart
        {
            get { return new PropertyRelativeRadiusOfParallelPart(GetObject("RelativeRadiusOfParallelPart", true)); }
        }

        /// <summary>
        /// Gets and sets the display defintion of the value axis of this funnel chart. The value axis defines the thema series of a funnel segment.
        /// </summary>
        public PropertyValueAxisFunnel YAxis
        {
            // Only the first element of "YAxes" is used, as for the pie charts.
            get { return new PropertyValueAxisFunnelArray(GetObject("YAxes", true))[0]; }
        }

        /// <summary>
        /// Gets and sets The display defintion of the x axis for this funnel chart.
        /// </summary>
        public PropertyCategoryAxisFunnel XAxis
        {
            get { return new PropertyCategoryAxisFunnel(GetObject("XAxis", true)); }
        }

        internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            String objName = ListLabelCodeDomHelper.GetObjectName(GetType().ToString(), ref objectNames, true);

            Type targetType = GetType();
            // Declares a variable of the concrete funnel type, cast from the prefix expression.
            CodeCastExpression castElement = new CodeCastExpression(targetType.ToString(), new CodeSnippetExpression(prefix));
            CodeVariableDeclarationStatement fieldDefStatement = new CodeVariableDeclarationStatement(targetType, objName, castElement);
            method.Statements.Add(fieldDefStatement);

            // set preoperties, for which the Set opertor is protected.
            //
            try
            {
                // YAxis has no setter, so its code is produced through reflection under
                // objName.YAxis. If the getter returns null, obj.GetType() throws a
                // NullReferenceException, which the catch below does not handle.
                PropertyInfo pi = targetType.GetProperty("YAxis");
                object obj = pi.GetValue(this, null);
                if (typeof(DomItem).IsAssignableFrom(obj.GetType()))
                {
                    DomItem subItem = obj as DomItem;
                    if (subItem != null)
                    {
                        subItem.GenerateCode(method, objName + "." + pi.Name, objectNames);
                    }
                }
            }
            catch (ListLabelException) { }

            base.GenerateCode(method, objName, objectNames);
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineFunnelVertical"/> vertical funnel chart.
    /// </summary>
    public class PropertyChartEngineFunnelVertical : PropertyChartEngineFunnelBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineFunnelVertical(PropertyChartEngineBase item)
            : base(LlChartType.FunnelVertical, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineFunnelHorizontal"/> horizontal funnel chart.
    /// </summary>
    public class PropertyChartEngineFunnelHorizontal : PropertyChartEngineFunnelBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineFunnelHorizontal(PropertyChartEngineBase item)
            : base(LlChartType.FunnelHorizontal, item)
        {
        }
    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineDonut2D"/> 2D donut chart.
    /// </summary>
    public class PropertyChartEngineDonut2D : PropertyChartEnginePieDonutBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineDonut2D(PropertyChartEngineBase item)
            : base(LlChartType.Donut2D, item)
        {
        }

        /// <summary>
        /// Gets and sets a value between 0.0 and 1.0, representing the percentage of the gap specifing the re. The default is "0.25".
        /// </summary>
        public string InnerRadiusPercentage
        {
            get { return GetProperty("InnerRadiusPercentage"); }
            set { SetProperty("InnerRadiusPercentage", value); }
        }

        /// <summary>
        /// Gets and sets The display defintion of the value axis of this donut chart. The value axis defines the thema series of a donut segment.
        /// </summary>
        public PropertyValueAxisPie2D YAxis
        {
            // The value axis is the first entry of "YAxes".
            get { return new PropertyValueAxisPie2DArray(GetObject("YAxes", true))[0]; }
        }

    }

    /// <summary>
    /// Represents the Property of <see cref="PropertyChartEngineDonut3D"/> 3D donut chart.
    /// </summary>
    public class PropertyChartEngineDonut3D : PropertyChartEnginePieDonutBase
    {
        /// <summary>
        /// Internal constructor.
        /// </summary>
        /// <param name="item">Parent</param>
        public PropertyChartEngineDonut3D(PropertyChartEngineBase item)
            : base(LlChartType.Donut3D, item)
        {
        }

        /// <summary>
        /// Gets and sets a value between 0.0 and 1.0, representing the percentage of the gap specifing the re. The default is "0.25".
        /// </summary>
        public string InnerRadiusPercentage
        {
            get { return GetProperty("InnerRadiusPercentage"); }
            set { SetProperty("InnerRadiusPercentage", value); }
        }

        /// <summary>
        /// Gets or sets the value between 0.0 and 100.0, representing the inclination of the Category axis compared to the Value axis (x axis compared to y axis in xyz system).
        /// </summary>
        public string XRotation
        {
            get { return GetProperty("XRotation"); }
            set { SetProperty("XRotation", value); }
        }

        /// <summary>
        /// Gets and sets The display defintion of the value axis of this 3D donut chart. The value axis defines the thema series of a donut segment.
        /// </summary>
        public PropertyValueAxisPie3D YAxis
        {
            get { return new PropertyValueAxisPie3DArray(GetObject("YAxes", true))[0]; }
        }
    }

    /// <summary>
    /// Represents and base class for specialized <see cref="PropertyChartEngineBase"/> for efficient processing of different chart types.
    /// </summary>
    public abstract class PropertyChartEnginePieDonutBase : PropertyChartEngineBase
    {
        internal PropertyChartEnginePieDonutBase(LlChartType chartType, PropertyChartEngineBase item)
            : base(chartType, item)
        {
        }

        /// <summary>
        /// Gets and sets a value of <see cref="llColorModePie"/> specifing the color mode of a pie chart or a donut chart.
        /// </summary>
        public string ColorMode
        {
            // The native property is "ColorModePie", which is shared by the pie and donut engines.
            get { return GetProperty("ColorModePie"); }
            set { SetProperty("ColorModePie", value); }

        }
        /// <summary>
        /// Gets and sets a value of <see cref="llBoolean"/> specifing weather a line is drawn to separate the segments of a pie chart.
        /// </summary>
        public string ShowSeparatorLines
        {
            get { return GetProperty("ShowSeparatorLines"); }
            set { SetProperty("ShowSeparatorLines", value); }
        }


        /// <summary>
        /// Gets or sets the value between 0.0 and 100.0, representing the angle saying how much the startpoint of the segments are shifted compared to the (x,y) plane (the earth). 
        /// <para>
        /// This value must be in the range 0-100.
        /// </para>
        /// </summary>
        public string ZRotation
        {
            get { return GetProperty("ZRotation"); }
            set { SetProperty("ZRotation", value); }
        }

        /// <summary>
        /// Gets and sets the specifications of the category axis (x-axis) and its position. For a definition of the category display. 
        /// </summary>
        public PropertyCategoryAxisPie XAxis
        {
            get { return new PropertyCategoryAxisPie(GetObject("XAxis", true)); }
        }

        internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            String objName = ListLabelCodeDomHelper.GetObjectName(GetType().ToString(), ref objectNames, true);

            Type targetType = GetType();
            CodeCastExpression castElement = new CodeCastExpression(targetType.ToString(), new CodeSnippetExpression(prefix));
            CodeVariableDeclarationStatement fieldDefStatement = new CodeVariableDeclarationStatement(targetType, objName, castElement);
            method.Statements.Add(fieldDefStatement);

            // set preoperties, for which the Set opertor is protected.
            //
            try
            {
                // The derived types each declare their own YAxis, so GetProperty on the runtime
                // type finds the specialised axis; the generated code then refers to it as
                // objName.YAxis.
                PropertyInfo pi = targetType.GetProperty("YAxis");
                object obj = pi.GetValue(this, null);
                if (typeof(DomItem).IsAssignableFrom(obj.GetType()))
                {
                    DomItem subItem = obj as DomItem;
                    if (subItem != null)
                    {
                        subItem.GenerateCode(method, objName + "." + pi.Name, objectNames);
                    }
                }
            }
            catch (ListLabelException) { }

            // The code for the remaining properties is produced against the declared variable.
            base.GenerateCode(method, objName, objectNames);
        }
    }

    #endregion

}
