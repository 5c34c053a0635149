using System;
using System.CodeDom;
using System.Collections;
using System.ComponentModel;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Collection of Chart.ZAxis.AxisValue.AxisEntry objects.
	/// </summary>
	public class PropertyValueZAxisArray : PropertyValueAxisArray
	{
		internal PropertyValueZAxisArray(DomItem item)
			: base(item)
        {
        }

		#region Properties
		
		/// <summary>
		/// Collection of drawings.
		/// </summary>
		public PropertyPostProcessing PostProcessing
		{
			// Returns null when the node has no "PostProcessing" object, instead of throwing.
			get
			{
				try
				{
					return new PropertyPostProcessing(GetObject("PostProcessing",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		#endregion
    }

	/// <summary>
	/// Class that provides access to the axis values of a chart.
	/// </summary>
	public class PropertyValueAxisRadar : PropertyValueAxisBase
	{
		internal PropertyValueAxisRadar (DomItem item)
			: base(item)
		{			
		}
		#region Properties
		/// <summary>
		/// Value formatter
		/// </summary>
		[Browsable(false)]
		public override PropertyChartLabel Label 
		{ 
			get
			{
				try
				{
					return new PropertyChartLabel(GetObject("Label",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Post-processing All results in the table range of an axis can be aggregated
		///using the Max function and the maximum value of these aggregated entries can be used
		///for the axis max value, for example. The property type is:
		/// </summary>
		public PropertyPostProcessing PostProcessing 
		{ 
			// Returns null when the "PostProcessing" object is absent.
			get
			{
				try
				{
					return new PropertyPostProcessing(GetObject("PostProcessing",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Specifies the upper range limit. The property type is:
		/// type=Range automatic="on|off" value="60"
		/// </summary>
		public PropertyRange Max 
		{ 
			// Returns null when "Max" is unknown for this axis. The non-radar PropertyValueAxis
			// lets the exception propagate instead.
			get
			{
				try
				{
					return new PropertyRange(GetObject("Max",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Specifies the lower range limit. The property type is:
		/// type=Range automatic="on|off" value="60"
		/// </summary>
		public PropertyRange Min 
		{ 
			// Returns null when "Min" is unknown for this axis.
			get
			{
				try
				{
					return new PropertyRange(GetObject("Min",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// The dilation / compression of the entire axis body without increase / decrease of the interval between labels, for example. The property type is:
		/// </summary>
		public string AxisScale 
		{ 
			// Reads as an empty string when the property is unknown. Writes to an unknown property
			// are silently ignored.
			get
			{
				try
				{
					return GetProperty("AxisScale");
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
					SetProperty("AxisScale",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
}

		/// <summary>
		/// Gets a PropertyVisual object.
		/// </summary>
		public PropertyVisual Visual
		{
			get
			{
				try
				{
					return new PropertyVisual(GetObject("Visual",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Specifies the axis width as defined in:
		/// </summary>
		public string Width
		{
			// An unknown "Width" reads as an empty string, and writing to it has no effect.
			get
			{
				try
				{
					return GetProperty("Width");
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
					SetProperty("Width",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
}

		#endregion
	}
	
    /// <summary>
	/// Class that provides access to the axis values of a chart.
	/// </summary>
	public class PropertyValueAxisArrayRadar : DomItem
	{
		internal PropertyValueAxisArrayRadar(DomItem item)
			: base(item.Parent, item.Handle)
        {
        }
		/// <summary>
		/// The "new" keyword hides the DomItem indexer, giving entries typed as
		/// PropertyValueAxisRadar.
		/// </summary>
		public new PropertyValueAxisRadar this[int index]
		{
			get
			{
				try
				{
					// Only the upper bound is checked here. The IndexOutOfRangeException is not
					// caught below, because only LL_UnknownProperty_Exception is handled, so it
					// reaches the caller.
					if(index > ItemCount -1)
					throw new IndexOutOfRangeException();
					return new PropertyValueAxisRadar(base[index]);
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
    }
	/// <summary>
	/// Collection of Chart.YAxis.AxisValue.AxisEntry objects.
	/// </summary>
	public class PropertyValueAxisArray : DomArrayBase<PropertyValueAxisBase>
	{
		internal PropertyValueAxisArray(DomItem item)
			: base(item)
        {
        }
		public override PropertyValueAxisBase this[int index]
		{
			get
			{
				// Out-of-range indexes, negative or too large, give null instead of an exception.
				// GenerateCode and CopyFrom rely on this to stop their loops.
				if (index < 0 || index > Length - 1)
					return null; 
				// The entry is wrapped as the base axis type and then narrowed by
				// SafeValueAxisCast to the matching derived axis class.
				return Helper.SafeValueAxisCast(new PropertyValueAxisBase(BaseGetItem(index)));
			}
		}
		/// <summary>
		/// Emits a typed local variable for each axis entry, assigns it from prefix[i] cast to the
		/// entry's runtime type, and then recurses into the entry with that variable as its prefix.
		/// </summary>
		internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
		{
			int i = 0;
			// The indexer returns null once i reaches Length, so a null here ends the loop. An
			// empty array emits nothing.
			while (this[i] != null)
			{
				DomItem item = this[i];
				if (item != null)
				{
					// The variable name is registered in objectNames, so entries of the same type
					// get distinct names.
					string varName = ListLabelCodeDomHelper.GetObjectName(item.GetType().ToString(),ref objectNames,true);

					CodeVariableDeclarationStatement declaration = new CodeVariableDeclarationStatement(new CodeTypeReference(item.GetType()), varName);
					method.Statements.Add(declaration);

					CodeExpression[] expr = { new CodeSnippetExpression(i.ToString()) };
					CodeIndexerExpression indexer = new CodeIndexerExpression(new CodeVariableReferenceExpression(prefix), expr);

					// The cast uses the concrete type returned by SafeValueAxisCast. The generated
					// variable therefore has the derived type and exposes its extra properties.
					CodeCastExpression cast = new CodeCastExpression(item.GetType(), indexer);
					CodeSnippetExpression variableReference = new CodeSnippetExpression(declaration.Name);
					ListLabelCodeDomHelper.WriteValue(method, variableReference, cast);
					
					// The index is advanced before recursing. The recursive call only uses
					// varName, so this order does not change what is emitted.
					i++;

					item.GenerateCode(method,varName, objectNames);
				}
			}
		}
		/// <summary>
		/// Copies the the components of the current instance from the specified source instance.
		/// </summary>
		/// <param name="source">A valid object that is derived from the DomItem class.</param>
		/// <exception cref="LL_InvalidOperation_Exception" />
		public override void CopyFrom(DomItem source)
		{
			// Both objects must have exactly the same type, so the paired entries below line up.
			if (!Helper.ObjectsAreOfEqualType(this,source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			PropertyValueAxisArray axis = source as PropertyValueAxisArray;
			
			int i =0;
			// Entries are copied pairwise until either array runs out. With three source entries
			// and five target entries, only the first three are overwritten, and the remaining two
			// keep their values.
			while ((axis[i] != null) && (this[i] != null))
			{	
				this[i].CopyFrom(axis[i]);
				i++;
			}
			// The base copy runs after the entries have been copied one by one.
			base.CopyFrom(source);
		}
	}

		    /// <summary>
	/// Class that provides access to the axis values of a chart.
	/// </summary>
	public class PropertyValueAxisBaseMinimal : DomItem
	{
		internal PropertyValueAxisBaseMinimal(DomItem item)
			: base(item.Parent, item.Handle)
		{			
		}
		/// <summary>
		/// Data source to which this axis has been assigned.
		/// </summary>
		public string Value
		{
			get
			{
				try
				{
					return GetProperty("Value");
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
					SetProperty("Value",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}
		
		/// <summary>
		/// Specifies the source mode. The property type is:
		/// </summary>
		public string SourceMode 
		{ 
			// Unlike Value, there is no catch here, so an unknown "SourceMode" throws to the
			// caller.
			get
			{
				return GetProperty("SourceMode");
			}
			set
			{
				SetProperty("SourceMode",value);
			}
		}
	}

    /// <summary>
	/// Class that provides access to the axis values of a chart.
	/// </summary>
	public class PropertyValueAxisBase : PropertyValueAxisBaseMinimal
	{
		internal PropertyValueAxisBase (DomItem item)
			: base(item)
		{			
		}
		#region Properties
		/// <summary>
		/// Specifies the label of the coordinates.
		/// </summary>
		public PropertyChartLabelCoordinate CoordinateLabel
		{
			get
			{
				return new PropertyChartLabelCoordinate(GetObject("CoordinateLabel",true));
			}
		}

		/// <summary>
		/// Specifies the label of points depending on the axis entry. The format definition of this label is inherited by the axis entries, if the action="FormatDefinition" attribute has been specified for this axis entry. This attribute can be specified together with the following actions: takeover of the format definition no usage of the "point label" of the axis entry.
		/// </summary>
		public virtual PropertyChartLabel Label 
		{ 
			get
			{
				try
				{
					return new PropertyChartLabel(GetObject("Label",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					throw ;
				}
			}
		}

		/// <summary>
		/// Specifies the label of the coordinates on the side of a coordinate system.
		/// </summary>
		public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject 
		{ 
			get
			{
				try
				{
					return new PropertyChartLabelCoordinateOnObject(GetObject("CoordinateLabelOnObject",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Specifies the configuration for the axis labels.
		/// </summary>
		public CoordinateLabelPlacement CoordinateLabelPlacement
		{
			get
			{
				return new CoordinateLabelPlacement(GetObject("CoordinateLabelPlacement",true));
			}
		}

		/// <summary>
		/// This property contains the ticks at the axis. The property type is:
		/// </summary>
		public PropertyGridLines GridLines 
		{ 
			get
			{
				return new PropertyGridLines(GetObject("GridLines",true));
			}
		}

		/// <summary>
		/// This property specifies the color of the axis ticks. The property type is:
		/// </summary>
		public string TickmarkColor 
		{ 
			get
			{
				return GetProperty("TickmarkColor");
			}
			set
			{
				SetProperty("TickmarkColor",value);
			}
		}
		
		/// <summary>
		/// This property specifies the choice of main axis ticks. The new ticks are placed at the axis. The property type is:
		/// </summary>
		public PropertyTickmarks Tickmarks 
		{ 
			get
			{
				return new PropertyTickmarks(GetObject("Tickmarks",true));
			}
		}

		/// <summary>
		/// This property specifies the count of intermediate ticks. The property type is:
		/// </summary>
		public string IntermediateTickCount 
		{ 
			get
			{
				// An unknown "IntermediateTickCount" reads as an empty string. A write to it is
				// dropped without an error.
				try
				{
					return GetProperty("IntermediateTickCount");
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
					SetProperty("IntermediateTickCount",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}

		/// <summary>
		/// So-called zebra colors can be set up for the value axis range. This can be used to highlight zones for specific range of values for which notable colors can hereby be set up.
		///The stripes are defined by the color and the formula.
		/// </summary>
		public PropertyFillingExt ZebraPattern 
		{ 
			get
			{
				return new PropertyFillingExt(GetObject("ZebraPattern",true));
			}
		}
		#endregion
	}

	/// <summary>
	/// Class that provides access to the axis values of a chart.
	/// </summary>
	public class PropertyValueAxis : PropertyValueAxisBase
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="item">Item that holds the parent and the XML node handle</param>
		internal PropertyValueAxis (DomItem item)
			: base(item)
		{			
		}
		#region Properties
		/// <summary>
		/// Specifies the upper range limit.
		/// </summary>
		public PropertyRange Max
		{
			get
			{
				return new PropertyRange(GetObject("Max",true));
			}
		}

		/// <summary>
		/// Specifies the lower range limit.
		/// </summary>
		public PropertyRange Min
		{
			get
			{
				return new PropertyRange(GetObject("Min",true));
			}
		}

		/// <summary>
		/// The dilation / compression of the entire axis body without increase / decrease of the interval between labels, for example. The property type is:
		/// </summary>
		public string AxisScale
		{
			get
			{
				return GetProperty("AxisScale");
			}
			set
			{
				SetProperty("AxisScale",value);
			}
		}

		/// <summary>
		/// Specifies the type of aggregation the axis entries in one axis should have.
		/// </summary>
		public string AggregateType 
		{ 
			get
			{
				// An unknown "AggregateType" reads as an empty string, and a write to it is
				// ignored.
				try
				{
					return GetProperty("AggregateType");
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
					SetProperty("AggregateType",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}

		/// <summary>
		/// Gets a PropertyVisual object.
		/// </summary>
		public PropertyVisual Visual
		{
			get
			{
				try
				{
					return new PropertyVisual(GetObject("Visual",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Specifies the axis width as defined in:
		/// </summary>
		public string Width
		{
			get
			{
				try
				{
					return GetProperty("Width");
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
					SetProperty("Width",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}
		#endregion
	}

	/// <summary>
	/// Specifies the depiction of the bubbles, for example, of a bubble chart.
	/// </summary>
	public class PropertyBubbleDesign : DomItem
	{
		internal PropertyBubbleDesign(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Style
		/// </summary>
		public string DesignMode
		{
			get
			{
				return GetProperty("DesignMode");
			}
			set
			{
				SetProperty("DesignMode",value);
			}
		}

		/// <summary>
		/// Drawing file to be used when one option from IconFile is used for DesignMode
		/// </summary>
		public PropertyDrawingFileInfo FileInfo
		{
			get
			{
				return new PropertyDrawingFileInfo(GetObject("FileInfo",true));
			}
		}

		/// <summary>
		/// Size of the bubbles/icons as determined by the calculation of a percentage of the axis body height.
		/// </summary>
		public string SizeFactor
		{
			get
			{
				return GetProperty("SizeFactor");
			}
			set
			{
				SetProperty("SizeFactor",value);
			}
		}
		#endregion
	}

	/// <summary>
	/// Class that provides access to the axis values of a chart.
	/// </summary>
	public class PropertyValueAxisBubbleChartSorted : PropertyValueAxisBase
	{
		internal PropertyValueAxisBubbleChartSorted (DomItem item)
			: base(item)
		{			
		}
		#region Properties
		/// <summary>
		/// Specifies the depiction of the bubbles, for example, of a bubble chart.
		/// </summary>
		public PropertyBubbleDesign BubbleDesign
		{
			get
			{
				return new PropertyBubbleDesign(GetObject("BubbleDesign",true));
			}
		}

		/// <summary>
		/// Specifies the size of a bubble or the icon as defined in the axis entry. The bubble size depends on the element size in relation to the axis dimension in this direction
		/// </summary>
		public string BubbleSize 
		{ 
			get
			{
				return GetProperty("BubbleSize");
			}
			set
			{
				SetProperty("BubbleSize",value);
			}
		}
		#endregion
	}

	/// <summary>
	/// Class that provides access to the axis values of a chart.
	/// </summary>
	public class PropertyValueAxisBubbleChartScattered : PropertyValueAxis
	{
		internal PropertyValueAxisBubbleChartScattered (DomItem item)
			: base(item)
		{			
		}
		#region Properties
		/// <summary>
		/// Specifies the depiction of the bubbles, for example, of a bubble chart.
		/// </summary>
		public PropertyBubbleDesign BubbleDesign
		{
			get
			{
				return new PropertyBubbleDesign(GetObject("BubbleDesign",true));
			}
		}

		/// <summary>
		/// Specifies the size of a bubble or the icon as defined in the axis entry. The bubble size depends on the element size in relation to the axis dimension in this direction
		/// </summary>
		public string BubbleSize 
		{ 
			get
			{
				return GetProperty("BubbleSize");
			}
			set
			{
				SetProperty("BubbleSize",value);
			}
		}
		#endregion
	}

	/// <summary>
	/// Class that provides access to the value axis of a 2D pie chart. The Pie2D chart is a circle pie chart. The "Value" property of this axis provides the basis for the calculated proportions of the piece of pie in question.
	/// </summary>
	public class PropertyValueAxisPie2D : DomItem
	{
		internal PropertyValueAxisPie2D(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Describes the label of coordinates places on the side of a coordinate system.
		/// </summary>
		public PropertyChartLabelCoordinateOnObjectPie CoordinateLabelOnObject 
		{ 
			get
			{
				return new PropertyChartLabelCoordinateOnObjectPie(GetObject("CoordinateLabelOnObject",true));
			}
		}

		/// <summary>
		/// Describes the shearing of the pies in relation to the current pie center. The shearing functionality makes it possible to make the pie segments protrude from the overreaching chart pie like pie charts do. The percentage indicates for how much of the pie pieces this properyy is effective.
		///After the shearing has been carried out, all items referring to this axis enter applies and all items referring to the axis enter itself are refreshed.The property type is:
		/// </summary>
		public string ExplosionPercentage 
		{ 
			get
			{
				return GetProperty("ExplosionPercentage");
			}
			set
			{
				SetProperty("ExplosionPercentage",value);
			}
		}

		/// <summary>
		/// Specifies the table row that the value for the respective pie piece is to be taken from.
		/// </summary>
		public string Value 
		{ 
			get
			{
				return GetProperty("Value");
			}
			set
			{
				SetProperty("Value",value);
			}
		}

		/// <summary>
		/// This property contains the type of aggregation that has to take place for all values that are assigned per to this axis. The aggregation takes place before the post processing function is being called.
		/// </summary>
		public string AggregateType 
		{ 
			get
			{
				try
				{
					return GetProperty("AggregateType");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			// Unlike the getter, the setter lets a missing "AggregateType" propagate, because the
			// catch only rethrows.
			set
			{
				try
				{
					SetProperty("AggregateType",value);
				}
				catch (LL_UnknownProperty_Exception)
				{
					throw;
				}
			}
		}
		#endregion
	}

    /// <summary>
	/// Class that provides access to the value axis of a 3D pie chart. The Pie3D chart is a circle pie chart with three dimensional impression. The "Value" property of this axis provides the basis for the calculated proportions of the piece of pie in question.
	/// </summary>
	public class PropertyValueAxisPie3D : PropertyValueAxisPie2D 
	{
		internal PropertyValueAxisPie3D (DomItem item)
			: base(item)
		{			
		}
		#region Properties
		/// <summary>
		/// Specifies the width of the pieces in the case of 3D charts; the value "0" means that the chart is drawn in 100 percent width; in this case, there is no 3-dimensional impression. The draw component gets as parameter percentage of chart size, i.e. its height where the width is irrelevant.
		/// </summary>
		public string Width
		{
			get
			{
				return GetProperty("Width");
			}
			set
			{
				SetProperty("Width",value);
			}
		}
		#endregion
	}
	
	/// <summary>
	/// Class that provides access to the value axis of a funnel chart.
	///The Funnel chart is merely a side view of the pie chart which is why only a few properties are specified in this class.
	/// </summary>
	public class PropertyValueAxisFunnel : DomItem
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="item">Item that holds the parent and the XML node handle</param>
		internal PropertyValueAxisFunnel(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Describes the label of coordinates places on the side of a coordinate system.
		/// </summary>
		public PropertyChartLabelCoordinateOnObjectPie CoordinateLabelOnObject 
		{ 
			get
			{
				return new PropertyChartLabelCoordinateOnObjectPie(GetObject("CoordinateLabelOnObject",true));
			}
		}

		/// <summary>
		/// Describes the shearing of the bars in relation to the current chart center. The shearing functionality makes it possible to make the chart segments protrude from the overreaching chart like funnel charts do. The percentage indicates for how much of the pie pieces this properyy is effective.
		///The property type is:
		/// </summary>
		public string ExplosionPercentage 
		{ 
			get
			{
				return GetProperty("ExplosionPercentage");
			}
			set
			{
				SetProperty("ExplosionPercentage",value);
			}
		}

		/// <summary>
		/// Specifies the table row that the value for the respective pie piece is to be taken from.
		/// </summary>
		public string Value 
		{ 
			get
			{
				return GetProperty("Value");
			}
			set
			{
				SetProperty("Value",value);
			}
		}
		#endregion
	}

	/// <summary>
	/// Class that provides access to the value axis of a treemap chart.
	/// </summary>
	public class PropertyValueAxisTreeMap : PropertyValueAxisBaseMinimal
	{
		internal PropertyValueAxisTreeMap (DomItem item)
			: base(item)
		{			
		}

		#region Properties
		/// <summary>
		/// Describes the label of coordinates places on the side of a coordinate system.
		/// </summary>
		public PropertyChartLabelCoordinateOnObject CoordinateLabelOnObject
		{
			get
			{
				return new PropertyChartLabelCoordinateOnObject(GetObject("CoordinateLabelOnObject",true));
			}
		}

		/// <summary>
		/// Optional; defines a fixed assignment of leaves to one of the ten colors from the chart color array (#1 - #10).
		/// Groups of items within the axis can be coloured with the same color. A substitution by variables is possible.
		/// Sample: 1st grouping member is value of field "Class"
		/// FixedColorGroup="#{$Class:%T}"
		/// </summary>
		public string FixedColorGroup 
		{ 
			get
			{
				try
				{
					return GetProperty("FixedColorGroup");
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
					SetProperty("FixedColorGroup",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}

		/// <summary>
		/// This property contains the ticks at the axis. The property type is:
		/// </summary>
		public PropertyGridLines GridLines
		{
			get
			{
				// Returns null when the treemap axis has no "GridLines" object.
				try
				{
					return new PropertyGridLines(GetObject("GridLines",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Use the object Visual.
		/// </summary>
		/// <remarks>Uses the object Visual - the FormatFile object will be deprecated and should no longer be used.</remarks>
		public PropertyVisual Visual
		{
			get
			{
				try
				{
					return new PropertyVisual(GetObject("Visual",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		public CollectionDrillDownLinks DrillDownLinks 
		{ 
			get
			{
				try
				{
					CollectionDrillDownLinks retValue = new CollectionDrillDownLinks(GetObject("DrillDownLinks",true));
					// The list is initialized before the collection is handed out, so callers can
					// enumerate it right away.
					retValue.InitializeList();
					return retValue;
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
		#endregion //Properties
	}

	/// <summary>
	/// Collection of Chart.ValueAxis.AxisEntry objects.
	/// </summary>
	public class PropertyValueAxisArrayTreeMap : DomItem
	{
		internal PropertyValueAxisArrayTreeMap(DomItem item)
			: base(item.Parent, item.Handle)
        {
        }
		/// <summary>
		/// The "new" keyword hides the DomItem indexer, giving entries typed as
		/// PropertyValueAxisTreeMap.
		/// </summary>
		public new PropertyValueAxisTreeMap this[int index]
		{
			get
			{
				try
				{
					// Only the upper bound is checked. An index past the last item throws to the
					// caller instead of returning null.
					if(index > ItemCount -1)
						throw new IndexOutOfRangeException();
					return new PropertyValueAxisTreeMap(base[index]);
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}
    }

	/// <summary>
	/// Class that provides access to the category axis of a chart.
	/// </summary>
	public class PropertyCategoryAxisXTreeMap  : PropertyCategoryAxisBase
	{
		internal PropertyCategoryAxisXTreeMap (DomItem item)
			: base(item)
		{			
		}
		#region Properties
		/// <summary>
		/// Specifies a difference from the list label standards - using the round function at the limits. The property type is:
		/// </summary>
		[Browsable(false)]
		public string RoundLimits 
		{ 
			// Hidden from property browsers. An unknown "RoundLimits" reads as an empty string,
			// and a write to it is ignored.
			get
			{
				try
				{
					return GetProperty("RoundLimits");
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
					SetProperty("RoundLimits",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}

		/// <summary>
		/// An unknown "FixedColorGroup" reads as an empty string, and a write to it is ignored.
		/// </summary>
		public string FixedColorGroup 
		{ 
			get
			{
				try
				{
					return GetProperty("FixedColorGroup");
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
					SetProperty("FixedColorGroup",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}

		/// <summary>
		/// Max Entry Count Defines a maximum axis entry count of rectangles which are printed.
		///The rectangles are provided by records according to your definitions: AxisEntries, links to other
		///tables and conditional list definitions (SubList objects).
		///If too many axis entries occur, the axis is being foreshortened at either its beginning or end - depending on the setting in the "Placement" attribute and a message box shows up that states that there are too many* axis entries have been calculated.
		///There are three settings available:
		/// </summary>
		public PropertyMaxEntryCount MaxEntryCount 
		{ 
			get
			{
				// Returns null when "MaxEntryCount" is not defined for this axis.
				try
				{
					return new PropertyMaxEntryCount(GetObject("MaxEntryCount",true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// This property contains the ticks at the axis. The property type is:
		/// </summary>
		public PropertyGridLines GridLines 
		{ 
			get
			{
				// Passes false as the second argument to GetObject, unlike the other accessors in
				// this file.
				return new PropertyGridLines(GetObject("GridLines",false));
			}
		}
		#endregion
	}

	/// <summary>
	/// PropertyChartLabelCoordinateOthers
	/// </summary>
	public class PropertyChartLabelCoordinateOthers : DomItem
	{
		internal PropertyChartLabelCoordinateOthers(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Font to use for this label
		/// </summary>
		public PropertyFontExt Font
		{
			get
			{
				return new PropertyFontExt(GetObject("Font",true));
			}
		}

		/// <summary>
		/// Value formatter
		/// </summary>
		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{
				// The formatter is narrowed by SafeFormatterCast to its concrete formatter class.
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter",true)));    
			}
		}

		/// <summary>
		/// Length: 1..255 Text that printed except the charts number (xx-axis or yy-axis).
		/// </summary>
		public virtual string Contents
		{
			get
			{
				return GetProperty("Contents");
			}
			set
			{
				SetProperty("Contents",value);
			}
		}
		#endregion
	}

	/// <summary>
	/// Class that provides access to the chart "caption" objects of a chart. For this purpose
	///the instance of this class requires the name of the chart. The chart name can be provided in the constructor. If you do not want to provide the name in the constructor, you may set a name afterwards with the "SetChartName" method which updates the "dom" according to the specified name.
	///This class is used for the - category axis text
	///- legend text
	///- value axis text
	/// </summary>
	public class PropertyChartLabel : DomItem
    {
		internal PropertyChartLabel(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}

		#region Properties
		/// <summary>
		/// Font to use for this label
		/// </summary>
		public PropertyFontExt Font
		{
			get
			{
				return new PropertyFontExt(GetObject("Font",true));
			}
		}

		/// <summary>
		/// Value formatter
		/// </summary>
		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter",true)));    
			}
		}

		/// <summary>
		/// Length: 1..255 Text that printed except the charts number (xx-axis or yy-axis).
		/// </summary>
		public virtual string Contents
		{
			get
			{
				return GetProperty("Contents");
			}
			set
			{
				SetProperty("Contents",value);
			}
		}

		/// <summary>
		/// Specifies the height in degrees the label should be turned around its bottom left point.
		/// </summary>
		public string Rotation
		{
			get
			{
				return GetProperty("Rotation");
			}
			set
			{
				SetProperty("Rotation",value);
			}
		}
		#endregion //Properties
	}

	/// <summary>
	/// Label settings for pie charts. They add a fixed font size to the common font, formatter and
	/// contents.
	/// </summary>
	public class PropertyChartLabelPie : DomItem
	{
		internal PropertyChartLabelPie(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Font to use for this label
		/// </summary>
		public PropertyFontExt Font
		{
			get
			{
				return new PropertyFontExt(GetObject("Font",true));
			}
		}

		/// <summary>
		/// Value formatter
		/// </summary>
		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter",true)));    
			}
		}

		/// <summary>
		/// Length: 1..255 Text that printed except the charts number (xx-axis or yy-axis).
		/// </summary>
		public virtual string Contents
		{
			get
			{
				return GetProperty("Contents");
			}
			set
			{
				SetProperty("Contents",value);
			}
		}

		/// <summary>
		/// Font to use
		/// </summary>
		public string FixedFontSize
		{
			get
			{
				return GetProperty("FixedFontSize");
			}
			set
			{
				SetProperty("FixedFontSize",value);
			}
		}
		#endregion //Properties
	}

	/// <summary>
	/// Class that provides access to the coordinate label of a chart axis in case that it is placed at the axis.
	/// </summary>
	public class PropertyChartLabelCoordinateOnObject : DomItem
	{
		internal PropertyChartLabelCoordinateOnObject(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// This property contains the texture filling for the area element.
		///TextureFile: Specifies a drawing to be used as texture fill... This property makes it available to tile a foreground drawing around the elements bounds.
		///Placement: Describes where the texture fill should be placed and how it should be tilted.
		///Parts: Tells where the texture sample starts at the drawing and where it stops. Left and Top specify the left upper startpoint of the tile, Right and Bottom specify the end of the tile.
		///Example: the texture sample is 600 twips striked. The upper left 200 twips square of the sample should be used for tiling.
		///=> Left, Top = 0
		///Right, Bottom = 200
		///Destroy; Defines which attributes are to be destructed, e.g. no one, in cases where properties have been changed. You can do without a pattern if the color contrast between colors that are printed on highlighted basis proves to be low.
		/// </summary>
		public PropertyFillingExt Filling 
		{ 
			get
			{
				return new PropertyFillingExt(GetObject("Filling",true));
			}
		}

		/// <summary>
		/// Font to use for this label
		/// </summary>
		public PropertyFontExt Font
		{
			get
			{
				return new PropertyFontExt(GetObject("Font",true));
			}
		}

		/// <summary>
		/// Value formatter
		/// </summary>
		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter",true)));    
			}
		}

        /// <summary>
		/// Specifies at what point of the axis (north, east, south, west) of the coordinate system the label should be placed. Please note that classes inheriting from this class will have more restricted possibilities of what positions they allow as opposed to what this class allows. The property type is:
		/// </summary>
		public string Placement 
		{ 
			get
			{
				// Both unknown-property and invalid-operation errors read as an empty string. The
				// setter below only swallows unknown-property errors.
				try
				{
					return GetProperty("Placement");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
				catch (LL_InvalidOperation_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Placement",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
}

		/// <summary>
		/// Specifies the formula for the label at the area.
		/// </summary>
		public string Contents
		{
			// The Contents property maps onto the DOM property "Formula".
			get
			{
				return GetProperty("Formula");
			}
			set
			{
				SetProperty("Formula",value);
			}
		}

		/// <summary>
		/// Specifies the height in degrees the label should be turned around its bottom left point.
		/// </summary>
		public string Rotation 
		{ 
			get
			{
				// Both unknown-property and invalid-operation errors read as an empty string.
				try
				{
					return GetProperty("Rotation");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
				catch (LL_InvalidOperation_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				try
				{
					SetProperty("Rotation",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
}
  
		#endregion //Properties
	}

	/// <summary>
	/// Shared base for label placement. The funnel and standard variants add one relative-part
	/// property each.
	/// </summary>
	public abstract class CoordinateLabelPlacementBase : DomItem
	{
		internal CoordinateLabelPlacementBase(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Methods
		/// <summary>
		/// Specifies at what distance from the axes the axes labels are to be printed.
		/// </summary>
		public string Placement
		{
			get
			{
				return GetProperty("Placement");
			}
			set
			{
				SetProperty("Placement",value);
			}
		}
		
		/// <summary>
		/// Defines whether the interval between the axis entries (also printed with the lable) is to be distribute evenly or not.
		///This setting has no import for printing of category axes.
		/// </summary>
		public string Equidistant 
		{ 
			get
			{
				return GetProperty("Equidistant");
			}
			set
			{
				SetProperty("Equidistant",value);
			}
		}

		/// <summary>
		/// This property contains the frame around an polygon.
		/// </summary>
		public PropertyFrame Frame
		{
			get
			{
				return new PropertyFrame(GetObject("Frame",true));
			}
		}
		#endregion
    }

	public class CoordinateLabelPlacementFunnel : CoordinateLabelPlacementBase
	{
		internal CoordinateLabelPlacementFunnel(DomItem item)
			: base(item)
		{
		}

		#region Methods
		public string RelativePartOfAtAxisText
		{
			get
			{
				return GetProperty("RelativePartOfAtAxisText");
			}
			set
			{
				SetProperty("RelativePartOfAtAxisText",value);
			}
		}
		#endregion
    }

    public class CoordinateLabelPlacement : CoordinateLabelPlacementBase
	{
		internal CoordinateLabelPlacement(DomItem item)
			: base(item)
		{
		}
		#region Methods
		/// <summary>
		/// Defines where the label is to be printed for not *rotated (the default setting) pie legends.
		/// </summary>
		public string RelativePartOfLegendText 
		{ 
			get
			{
				return GetProperty("RelativePartOfLegendText");
			}
			set
			{
				SetProperty("RelativePartOfLegendText",value);
			}
		}
		#endregion
    }

	/// <summary>
	/// Class that provides access to the coordinate label of a chart axis in case that it is placed at the axis.
	/// </summary>
	public class PropertyChartLabelCoordinateOnObjectPie : DomItem
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="item">Item that holds the parent and the XML node handle</param>
		internal PropertyChartLabelCoordinateOnObjectPie(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// This property contains the texture filling for the area element.
		///TextureFile: Specifies a drawing to be used as texture fill... This property makes it available to tile a foreground drawing around the elements bounds.
		///Placement: Describes where the texture fill should be placed and how it should be tilted.
		///Parts: Tells where the texture sample starts at the drawing and where it stops. Left and Top specify the left upper startpoint of the tile, Right and Bottom specify the end of the tile.
		///Example: the texture sample is 600 twips striked. The upper left 200 twips square of the sample should be used for tiling.
		///=> Left, Top = 0
		///Right, Bottom = 200
		///Destroy; Defines which attributes are to be destructed, e.g. no one, in cases where properties have been changed. You can do without a pattern if the color contrast between colors that are printed on highlighted basis proves to be low.
		/// </summary>
		public PropertyFillingExt  Filling 
		{ 
			get
			{
				return new PropertyFillingExt(GetObject("Filling",true));
			}
		}

		/// <summary>
		/// Font to use for this label
		/// </summary>
		public PropertyFontExt Font
		{
			get
			{
				return new PropertyFontExt(GetObject("Font",true));
			}
		}

		/// <summary>
		/// Value formatter
		/// </summary>
		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter",true)));    
			}
		}

		/// <summary>
		/// Specifies whether the print of the label is to be at the inner or outer end of the axis. *
		/// </summary>
		public string Placement 
		{ 
			get
			{
				return GetProperty("Placement");
			}
			set
			{
				SetProperty("Placement",value);
			}
		}

		/// <summary>
		/// Specifies the formula for the label at the axis.
		/// </summary>
		public string Contents
		{
			// The Contents property maps onto the DOM property "Formula".
			get
			{
				return GetProperty("Formula");
			}
			set
			{
				SetProperty("Formula",value);
			}
		}
#endregion
	}

	/// <summary>
	/// Class that provides access to the coordinate label of a chart axis.
	/// </summary>
	public class PropertyChartLabelCoordinate : DomItem
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="item">Item that holds the parent and the XML node handle</param>
		internal PropertyChartLabelCoordinate(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Font to use for this label
		/// </summary>
		public PropertyFontExt Font
		{
			get
			{
				return new PropertyFontExt(GetObject("Font",true));
			}
		}

		/// <summary>
		/// Value formatter
		/// </summary>
		public PropertyOutputFormatterBase OutputFormatter
		{
			get
			{
				return Helper.SafeFormatterCast(new PropertyOutputFormatterBase(GetObject("OutputFormatter",true)));    
			}
		}

		/// <summary>
		/// Length: 1..255 Text that printed except the charts number (xx-axis or yy-axis).
		/// </summary>
		public string Contents
		{
			get
			{
				// An unknown "Contents" reads as an empty string, and a write to it is ignored.
				try
				{
					return GetProperty("Contents");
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
					SetProperty("Contents",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
}

		/// <summary>
		/// Specifies the height in degrees the label should be turned around its bottom left point.
		/// </summary>
		public string Rotation 
		{ 
			get
			{
				// A missing "Rotation" reads as an empty string, but the setter has no catch, so
				// writing to it can throw.
				try
				{
					return GetProperty("Rotation");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				SetProperty("Rotation",value);
			}
		}

		/// <summary>
		/// Font to use
		/// </summary>
		public string FixedFontSize 
		{ 
			get
			{
				return GetProperty("FixedFontSize");
			}
			set
			{
				SetProperty("FixedFontSize",value);
			}
		}
		#endregion //Properties
	}

	/// <summary>
	/// This is used to set the lower and upper limit of a chart axis.
	/// </summary>
	public class PropertyRange : DomItem
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="item">Item that holds the parent and the XML node handle</param>
		internal PropertyRange(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Char: "on" | "off" If the value "on" is chosen then the values specified in this property will always be disregarded. Specifies where the rotation point of each label is situated. For the charts inheriting the PropertyChartLabel class, the highest value is specified away from the 90 degree angle sector.
		/// </summary>
		public string Automatic 
		{ 
			get
			{
				// An unknown "Automatic" reads as an empty string, and a write to it is ignored.
				try
				{
					return GetProperty("Automatic");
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
					SetProperty("Automatic",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}

		/// <summary>
		/// Length: 0..255
		/// </summary>
		public string Value
		{
			get
			{
				return GetProperty("Value");
			}
			set
			{
				SetProperty("Value",value);
			}
		}
		#endregion //Properties
	}

	/// <summary>
	/// This property specifies the choice of main axis ticks. The new ticks are placed at the axis. The property type is:
	/// </summary>
	public class PropertyTickmarks : DomItem
	{
		internal PropertyTickmarks (DomItem item)
			: base(item.Parent, item.Handle)
        {
        }
		#region Properties
		/// <summary>
		/// Defines whether the distance of the ticks is to be automatically determined or not. If not, the next attribute comes into play.
		/// </summary>
		public string Automatic 
		{ 
			get
			{
				// Only LL_Unknown_Exception is caught here. It reads as an empty string, and the
				// setter has no catch.
				try
				{
					return GetProperty("Automatic");
				}
				catch (LL_Unknown_Exception)
				{
					return string.Empty;
				}
			}
			set
			{
				SetProperty("Automatic",value);
			}
		}

		/// <summary>
		/// This determines the interval in which the ticks are near-by the axis. If the attribute value is negative, the distance will be computed automatically.
		/// </summary>
		public string Distance
		{
			get
			{
				return GetProperty("Distance");
			}
			set
			{
				SetProperty("Distance",value);
			}
		}
		#endregion //Properties
	}

	/// <summary>
	/// This property contains the ticks at the axis. The property type is:
	/// </summary>
	public class PropertyGridLines : DomItem
	{
		internal PropertyGridLines (DomItem item)
			: base(item.Parent, item.Handle)
        {
        }

		#region Properties
		/// <summary>
		/// Determines the printing of the gridlines.
		/// </summary>
		public string Visible
		{
			get
			{
				return GetProperty("Visible");
			}
			set
			{
				SetProperty("Visible",value);
			}
		}

		/// <summary>
		/// Sets the color of the gridlines.
		/// </summary>
		public string Color 
		{ 
			get
			{
				return GetProperty("Color");
			}
			set
			{
				SetProperty("Color",value);
			}
		}

		/// <summary>
		/// Char: "Solid" | "LongDash" | "Dotted" | "DotDashed" | "DotDotDashed" | "Empty" Length: 1..255 Units in which the width should be specified:
		/// </summary>
		public string LineType 
		{ 
			// An unknown "LineType" reads as an empty string, and a write to it is ignored.
			get
			{
				try
				{
					return GetProperty("LineType");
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
					SetProperty("LineType",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}

		/// <summary>
		/// Specifies the width of the gridlines.
		/// </summary>
		public string Width 
		{ 
			// An unknown "Width" reads as an empty string, and a write to it is ignored.
			get
			{
				try
				{
					return GetProperty("Width");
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
					SetProperty("Width",value);
				}
				catch (LL_UnknownProperty_Exception){}
			}
		}
		#endregion
	}

	/// <summary>
	/// Schema: Char Length: 1..255 This property describes a color grading.
	/// If the intensity is given, there heavy color beams will be modified to affect a better presentation effect. By default (or when intensity is 0), the color maximum is 255 for 8-Bit color selection.
	///With values near by 0 (i.e. -2) the color intensity is enhanced (-2 = color modification to 510). With positive values the color intensity is weakened, i.e.
	///the maximum value 255 is inflicted harder (2 = 127).
	///Char: Length: 1..255
	/// </summary>
	public class PropertyGradient  : DomItem
	{
		internal PropertyGradient(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// Intensity Defines the color intensity of the area elements.
		/// </summary>
		public string Intensity 
		{ 
			get
			{
				return GetProperty("Intensity");
			}
			set
			{
				SetProperty("Intensity",value);
			}
		}

		/// <summary>
		/// ElevatedBorder Defines the height of the raised borders. The height is specified in a nominal length unit.
		/// </summary>
		public string ElevatedBorder 
		{ 
			get
			{
				return GetProperty("ElevatedBorder");
			}
			set
			{
				SetProperty("ElevatedBorder",value);
			}
		}
		#endregion
	}

	/// <summary>
	/// This property controls if secondary value axes are printed.
	/// </summary>
	public class PropertyChartSecondaryValueAxis : DomItem
	{
		internal PropertyChartSecondaryValueAxis (DomItem item)
			: base(item.Parent, item.Handle)
        {
        }
		#region Properties
		/// <summary>
		/// Specifies whether values around the lower limit of an axis shall be printed.
		/// </summary>
		public string Enabled 
		{ 
			get
			{
				return GetProperty("Enabled");
			}
			// The value is passed through as text, with no conversion or check.
			set
			{
				SetProperty("Enabled",value);
			}
		}

		/// <summary>
		/// This property contains an assignment for secondary axes.
		/// </summary>
		/// <remarks>Assignment to axes is being achieved either with multiple vertical axes via the declaration of property Chart.YAxis or by assigning a specific axis number to a series </remarks>
		public string Assignment
		{
			get
			{
				return GetProperty("Assignment");
			}
			set
			{
				SetProperty("Assignment",value);
			}
		}
		#endregion
    }
	
	/// <summary>
	/// This is actually a PropertyChartColor collection
	/// </summary>
	public class PropertyChartColorArray : DomArrayBase<PropertyChartColor>
	{
		internal PropertyChartColorArray(DomItem item)
			: base(item)
        {
        }
		/// <summary>
		/// The chart color array always reports ten entries, whatever the document holds.
		/// </summary>
		public override int Length
		{
			get
			{
				return 10;
			}
		}
		public override PropertyChartColor this[int index]
		{
			get
			{
				try
				{
					// Only the upper bound is checked. The ten slots are stored as the named
					// sub-objects "Color0" to "Color9".
					if (index >= 10)
						throw new System.IndexOutOfRangeException();
					// The child name is built from the index, so index 3 reads the object
					// "Color3".
					return new PropertyChartColor(GetObject("Color" + index.ToString(),true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		/// <summary>
		/// Emits one assignment per slot, always all ten, of the form prefix[i].Color = "value".
		/// Each slot is read back through this[i] first, so the generated code rebuilds the current
		/// colors.
		/// </summary>
		internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, System.Collections.Hashtable objectNames)
		{
			for (int i=0;i<10;i++)
			{
				PropertyChartColor color = this[i];

				// indexer expr
				CodeExpression[] expr = { new CodeSnippetExpression(i.ToString()) };
				CodeIndexerExpression indexer = new CodeIndexerExpression(new CodeVariableReferenceExpression(prefix), expr);

				// color property expr
				CodePropertyReferenceExpression propertyExpr = new CodePropertyReferenceExpression(indexer, "Color");
				propertyExpr.PropertyName = "Color";
				propertyExpr.TargetObject = indexer;
				// The color text is wrapped in literal quotes so the generated code assigns a
				// string.
				CodeSnippetExpression colorValue = new CodeSnippetExpression("\"" + color.Color + "\"");
				ListLabelCodeDomHelper.WriteValue(method, propertyExpr, colorValue);
			}
		}
		#region EnhancedColorContrast Property
		/// <summary>
		/// Char: "Yes" | "No" Length: 1..255 If the value "Yes" has been chosen, the contrast between the color of the value axes and the values being printed in bars. neither to color the axis body nor the  values, the bar element is not only printed in the folder definition's format.
		/// </summary>
		public string EnhancedColorContrast
		{
			get
			{
				return GetProperty("EnhancedColorContrast");
			}
			set
			{
				SetProperty("EnhancedColorContrast",value);
			}
		}
		#endregion
	}

	/// <summary>
	/// This represents a single color entry of the StackColArray
	/// </summary>
	public class PropertyChartColor : DomItem
	{
		internal PropertyChartColor(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Properties
		/// <summary>
		/// This represents a chart color
		/// </summary>
		public string Color
		{
			get
			{
				// The chart color is stored in the "Contents" property of the entry, not in a
				// property named "Color".
				return GetProperty("Contents");
			}
			set
			{
				SetProperty("Contents",value);
			}
		}
		#endregion
	}

    public class PropertyChartConditionalColor : DomItem
	{
		/// <summary>
		/// Creates a new DOM entry at index in the collection. This object then adopts that entry's
		/// handle and parent, and registers itself in the collection at the same index.
		/// </summary>
		protected void Initialize(CollectionChartConditionalColors chartConditionalColorsCollection, int index)
		{
			DomItem itm = chartConditionalColorsCollection.NewItem(index, string.Empty);
			// The public constructors pass IntPtr.Zero to the base. The object only refers to a
			// real DOM node after these two assignments.
			this.domHandle = itm.Handle;
			this.internalParentComponent = itm.Parent;
			// The same index is used for NewItem and Insert, so the wrapper and its DOM node stay
			// at matching positions.
			chartConditionalColorsCollection.Insert(index, this);
		}
		internal PropertyChartConditionalColor(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="Dom::ChartConditionalColor"/> class.
		/// </summary>
		/// <param name="chartConditionalColorsCollection">A valid ChartConditionalColor collection.</param>
		public PropertyChartConditionalColor(CollectionChartConditionalColors chartConditionalColorsCollection)
			: base(chartConditionalColorsCollection.DomItem.Parent, System.IntPtr.Zero)
        {
			// Uses Count as the index, so the new color is appended at the end of the collection.
			Initialize(chartConditionalColorsCollection, chartConditionalColorsCollection.Count);
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="Dom::ChartConditionalColor"/> class.
		/// </summary>
		/// <param name="chartConditionalColorsCollection">A valid ChartConditionalColor collection.</param>
		/// <param name="index">The index where this member will be inserted into the ChartConditionalColors collection.</param>
		public PropertyChartConditionalColor(CollectionChartConditionalColors chartConditionalColorsCollection, int index)
			: base(chartConditionalColorsCollection.DomItem.Parent, System.IntPtr.Zero)
        {
			Initialize(chartConditionalColorsCollection, index);
        }
		#region Methods
		/// <summary>
		/// Char: Length: 1..255
		/// </summary>
		public string Color
		{
			get
			{
				return GetProperty("Color");
			}
			set
			{
				SetProperty("Color",value);
			}
		}

		/// <summary>
		/// Length: 1..255
		/// </summary>
		public string Formula		
		{
			get
			{
				return GetProperty("Formula");
			}
			set
			{
				SetProperty("Formula",value);
			}
		}
		#endregion
	}
	/// <summary>
	/// This describes the output device on which the pages are printed.
	/// </summary>

	public class PropertyDevice : DomItem
	{
		internal PropertyDevice(DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Methods
		/// <summary>
		/// Specifies the name of the output device driver.
		/// </summary>
		public string Name
		{
			get
			{
				return GetProperty("Name");
			}
			set
			{
				SetProperty("Name",value);
			}
		}
		
		/// <summary>
		/// Specifies the device mode of the output device in hex string format.
		/// </summary>
		public string Devmode 
		{ 
			get
			{
				// A missing "Devmode" reads as null rather than as an empty string. The setter has
				// no catch.
				try
				{
					return GetProperty("Devmode");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
			set
			{
				SetProperty("Devmode",value);
			}
		}

		/// <summary>
		/// Specifies the device's extra data in hex string format.
		/// </summary>
		public string ExtraData 
		{ 
			get
			{
				// A missing "ExtraData" reads as null rather than as an empty string.
				try
				{
					return GetProperty("ExtraData");
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
			set
			{
				SetProperty("ExtraData",value);
			}
		}
		#endregion
    }

	/// <summary>
	/// Specifies how much printable space the output device has at all.
	/// </summary>
	public class PropertyPrintableArea : DomItem
	{
		internal PropertyPrintableArea (DomItem item)
			: base(item.Parent, item.Handle)
		{
		}
		#region Methods
		/// <summary>
		/// The absolute width extent of this area.
		/// </summary>
		public PropertyReadOnlySize Extent 
		{ 
			get
			{
				return new PropertyReadOnlySize(GetObject("Extent",true));
			}
		}

		/// <summary>
		/// Describes the relative positioning of the printable area within the physical size.
		/// </summary>
		public PropertyReadOnlySize Offset 
		{ 
			get
			{
				return new PropertyReadOnlySize(GetObject("Offset",true));
			}
		}
		#endregion
    }

	/// <summary>
	/// This describes the paper format and orientation, which are used by the output device on which the pages are printed.
	/// </summary>
	public class PropertyPaper : DomItem
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="item">Item that holds the parent and the XML node handle</param>
		internal PropertyPaper (DomItem item)
			: base(item.Parent, item.Handle)
        {
        }

		#region Methods
		/// <summary>
		/// Specifies the name of the paper format (A4, letter, etc.).
		/// </summary>
		public string Format 
		{ 
			get
			{
				return GetProperty("Format");
			}
			set
			{
				SetProperty("Format",value);
			}
		}

		/// <summary>
		/// Specifies whether the pages are to be printed in "Landscape" or "Portrait" orientation.
		/// </summary>
		public string Orientation 
		{ 
			get
			{
				return GetProperty("Orientation");
			}
			set
			{
				SetProperty("Orientation",value);
			}
		}

		/// <summary>
		/// Specifies the width and height extend of the paper's format and orientation combination.
		/// </summary>
		public PropertySize Extent
		{
			get
			{
				return new PropertySize (GetObject("Extent",true));
			}
		}

		/// <summary>
		/// Describes the physical size of the entire output media.
		/// </summary>
		public PropertyPrintableArea PrintableArea 
		{ 
			get
			{
				return new PropertyPrintableArea(GetObject("PrintableArea",true));
			}
		}
		#endregion
    }

	/// <summary>
	/// This contains physical attributes of the page.
	/// </summary>
	public class PropertyLayout : DomItem
	{
		internal PropertyLayout (DomItem item)
			: base(item.Parent, item.Handle)
        {
        }

		#region Methods
		/// <summary>
		/// Specifies the order (and choice of dimension) in which the pages should be printed on the paper in multi-column print mode.
		/// </summary>
		public string PrintOrder
		{
			get
			{
				return GetProperty("PrintOrder");
			}
			set
			{
				SetProperty("PrintOrder",value);
			}
		}

		/// <summary>
		/// Specifies the count of physical pages to be printed horizontally within a virtual page.
		/// </summary>
		public string XCount
		{
			get
			{
				return GetProperty("XCount");
			}
			set
			{
				SetProperty("XCount",value);
			}
		}

		/// <summary>
		/// Specifies the distance which is to be formatted between two horizontal contiguous pages of a virtual page.
		/// </summary>
		public string XDistance
		{
			get
			{
				return GetProperty("XDistance");
			}
			set
			{
				SetProperty("XDistance",value);
			}
		}

		/// <summary>
		/// Specifies at what distance from the left edge of the pyhsical paper the print of a virtual page is to begin.
		/// </summary>
		public string XOffset 
		{ 
			get
			{
				return GetProperty("XOffset");
			}
			set
			{
				SetProperty("XOffset",value);
			}
		}

		/// <summary>
		/// Specifies the width of a (virtual) page.
		/// </summary>
		public string XSize
		{
			get
			{
				return GetProperty("XSize");
			}
			set
			{
				SetProperty("XSize",value);
			}
		}

		/// <summary>
		/// Specifies the count of physical pages to be printed vertical within a virtual page.
		/// </summary>
		public string YCount 
		{ 
			get
			{
				return GetProperty("YCount");
			}
			set
			{
				SetProperty("YCount",value);
			}
		}

		/// <summary>
		/// Specifies the distance which is to be formatted between two vertical contiguous pages of a virtual page.
		/// </summary>
		public string YDistance
		{
			get
			{
				return GetProperty("YDistance");
			}
			set
			{
				SetProperty("YDistance",value);
			}
		}

		/// <summary>
		/// Specifies at what distance from the upper edge of the pyhsical paper the print of a virtual page is to begin.
		/// </summary>
		public string YOffset
		{
			get
			{
				return GetProperty("YOffset");
			}
			set
			{
				SetProperty("YOffset",value);
			}
		}

		/// <summary>
		/// Specifies the height of a (virtual) page.
		/// </summary>
		public string YSize
		{
			get
			{
				return GetProperty("YSize");
			}
			set
			{
				SetProperty("YSize",value);
			}
		}
		#endregion
    }
}
