/*
 * Converts a simple chart project into a new List & Label project file that holds a single chart
 * filling the page. ConvertToLlProject checks the project type, creates the output file and
 * applies the layout, then loads a chart design. It then picks a Render method by the chart
 * definition's type. Each Render method builds an ObjectChart through CreateChart and fills its
 * axes with formula strings from ApplyGrouping and ApplyAggregate; bar, line, radar and tree map
 * charts with a third axis share ConfigureDataRows. The shared fields _utils and _design are set
 * during ConvertToLlProject, and _utils is cleared in its finally block, so the helpers only work
 * inside that call.
 */
using System;
using evrilix.ListLabel23.AdhocDesign.Designs;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.AdhocDesign.Properties;
using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    /// <summary>
    /// Converter for "simple" charts (charting wizard) only, no analysis cubes.
    /// </summary>
    internal partial class SimpleChartConverter : IAdhocProjectConverter
    {
        /// <summary>
        /// Its members are cast to int and written as strings into the chart's TitlePosition
        /// property.
        /// </summary>
        private enum ChartTitlePosition
        {
            Top_WidthOfChart = 0,
            Bottom_WidthOfChart = 1,
            Top_WidthOfGraph = 2,
            Bottom_WidthOfGraph = 3
        }

        /// <summary>
        /// Holds the chart design that CreateDesignInstance returns for the project type code,
        /// design scheme and paper size; ConvertToLlProject uses it to style the title font.
        /// </summary>
        private IChartDesign _design;
        /// <summary>
        /// Created at the start of each conversion and set to null in its finally block; every
        /// helper that calls TextToFormula needs it, so those helpers fail with a
        /// NullReferenceException if they run outside ConvertToLlProject.
        /// </summary>
        private ProjectConverterUtils _utils;
        /// <summary>
        /// Supplies the design provider and the output options, which decide whether report
        /// parameters are created.
        /// </summary>
        private readonly ProjectConverterContext _context;

        public SimpleChartConverter(ProjectConverterContext context) => _context = context;

        /// <summary>
        /// Throws ArgumentException for anything but a SimpleChartProject or for an unknown chart
        /// definition type. A project without a chart definition is saved as an empty project. The
        /// returned result reports whether report parameters were added for the chart filter.
        /// </summary>
        public AdhocConverterResult ConvertToLlProject(AdhocProject p, ListLabel ll, string outputFile)
        {
            if (!(p is SimpleChartProject projectToRender))
                throw new ArgumentException("Project is not of Type SimpleChartProject");

            _utils = new ProjectConverterUtils(_context);
            var result = new AdhocConverterResult();
            // The explicit cast throws InvalidCastException if the layout is not a
            // ChartProjectLayout, and this happens before the option change and the try block.
            var layout = (ChartProjectLayout)projectToRender.Layout;
            try
            {
                // NOTE: Necessary because otherwise design loading will attempt to load type set as project code, which will fail if its invalid, because chart designs are handled by the SimpleChart project
                ll.Core.LlSetOption(LlOption.IgnoreProjectCode, 1);
                // Disposing the project ends the DOM session; both return paths call Save before
                // leaving the using block.
                using (var llProj = new ProjectList(ll))
                {
                    // Create mode writes a new project at outputFile, and ReadWrite lets the code
                    // below change it.
                    llProj.Open(outputFile, LlDomFileMode.Create, LlDomAccessMode.ReadWrite);
                    _utils.SetGeneralProjectLayoutProperties(llProj, layout);
                    // Note we assume that we do not need any grouping,
                    // since the entire project is dedicated to the chart.
                    var paperSize = llProj.Regions[0].Paper.Extent.Get();

                    // Load design for chart project
                    _design = _context.DesignProvider.CreateDesignInstance<IChartDesign>(projectToRender.ProjectTypeCode, projectToRender.Layout.DesignScheme, paperSize);

                    // With no chart definition, the page is filled with the empty-project content
                    // and saved, and the result comes back with no report parameters flagged.
                    if (projectToRender.ChartDefinition is null)
                    {
                        _utils.RenderEmptyProject(llProj.Objects, paperSize);
                        llProj.Save();
                        return result;
                    }

                    // Each branch assigns c, and any other definition type throws, so c is always
                    // set after this chain. The funnel and pie render methods take no layout,
                    // because they never call ConfigureDataRows or ApplyLabelsOnAxisOrDataPoints.
                    ObjectChart c;
                    if (projectToRender.ChartDefinition is PieChartDefinition)
                        c = RenderPieChart(projectToRender.ChartDefinition as PieChartDefinition, llProj.Objects);
                    else if (projectToRender.ChartDefinition is FunnelChartDefinition)
                        c = RenderFunnelChart(projectToRender.ChartDefinition as FunnelChartDefinition, llProj.Objects);
                    else if (projectToRender.ChartDefinition is LineChartDefinition)
                        c = RenderLineOrAreaChart(projectToRender.ChartDefinition as LineChartDefinition, llProj.Objects, layout);
                    else if (projectToRender.ChartDefinition is BarChartDefinition)
                        c = RenderBarChart(projectToRender.ChartDefinition as BarChartDefinition, llProj.Objects, layout);
                    else if (projectToRender.ChartDefinition is RadarChartDefinition rcd)
                        c = RenderRadarChart(layout, rcd, llProj.Objects);
                    else if (projectToRender.ChartDefinition is TreeMapChartDefinition tcd)
                        c = RenderTreeMapChart(layout, tcd, llProj.Objects);
                    else
                        throw new ArgumentException("Invalid project type for SimpleChartConverter: " + projectToRender.ChartDefinition.GetType().Name);

                    // The chart starts at the origin and spans the full paper extent from the
                    // first region, so it is the only visible content on the page.
                    c.Position.Set(0, 0, paperSize.Width, paperSize.Height);
                    // The title is wrapped in double quotes so that the formula evaluates to the
                    // literal text, e.g. a title of Sales becomes the formula "Sales".
                    c.Definition.Title.Contents = "\"" + projectToRender.Title + "\"";
                    // Top_WidthOfChart casts to 0, so the property gets the string "0".
                    c.Definition.TitlePosition = ((int)ChartTitlePosition.Top_WidthOfChart).ToString();
                    _design.ApplyFontStyle(StyleTypes.Title, c.Definition.Title.Font);

                    // Each auto-filter definition adds the expression returned by
                    // CreateReportParameter, joined by " .and. "; for example, two filters
                    // returning A and B give "A .and. B". The separator is only added once the
                    // text built so far is non-empty.
                    var filterExpr = String.Empty;
                    if (_context.OutputOptions.CreateReportParameters && projectToRender.ChartDefinition.AutoFilterDefinitions != null)
                    {
                        foreach (var f in projectToRender.ChartDefinition.AutoFilterDefinitions)
                        {
                            if (!string.IsNullOrEmpty(filterExpr))
                            {
                                filterExpr += " .and. ";
                            }
                            filterExpr += _utils.CreateReportParameter(f, llProj.ReportParameters);
                            // The flag is set as soon as any filter definition is processed.
                            result.HasCreatedReportParameters = true;
                        }
                    }
                    // With no filter text, the constant formula True lets every record into the
                    // chart.
                    c.Filter = string.IsNullOrEmpty(filterExpr) ? "True" : filterExpr;

                    llProj.Save();
                    return result;
                }
            }
            finally
            {
                // The finally block runs on every exit, including early returns and exceptions. It
                // turns project-code loading back on and drops the per-call utils instance.
                ll.Core.LlSetOption(LlOption.IgnoreProjectCode, 0);
                _utils = null;
            }
        }

        /// <summary>
        /// Reads the chart type from the definition and creates a chart of that type over the given
        /// source table. The render methods cast Definition.ChartEngine to engine classes that must
        /// fit this type; if they do not fit, the cast throws InvalidCastException.
        /// </summary>
        private ObjectChart CreateChart(ChartDefinition chartDef, CollectionObjectBases objectList, out LlChartType chartType)
        {
            chartType = chartDef.GetLlChartType();
            return new ObjectChart(chartType, objectList) { SourceTablePath = chartDef.SourceTablePath };
        }

        /// <summary>
        /// The plain 2D and 3D bar engines take their values from YAxes[0]. Every other bar engine
        /// treats Y as a second category axis and Z as the value axis, and both are filled through
        /// ConfigureDataRows. The Y aggregate and label are then written to whichever value axis
        /// was chosen.
        /// </summary>
        private ObjectChart RenderBarChart(BarChartDefinition chartDef, CollectionObjectBases objectList, ChartProjectLayout layout)
        {
            var result = CreateChart(chartDef, objectList, out var chartType);

            var engine = (PropertyChartEngineBarBase)result.Definition.ChartEngine;
            engine.XAxis.Value = ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, false);
            engine.XAxis.Label.Contents = _utils.TextToFormula(chartDef.AxisX.Label);

            PropertyValueAxisBase YAxis;
            // The two plain bar engines have no third axis, so no row or series setup is done for
            // them.
            if (chartType == LlChartType.Engine_Bar2D)
            {
                YAxis = ((PropertyChartEngineBar2D)result.Definition.ChartEngine).YAxes[0];
            }
            else if (chartType == LlChartType.Engine_Bar3D)
            {
                YAxis = ((PropertyChartEngineBar3D)result.Definition.ChartEngine).YAxes[0];
            }
            else
            {
                // Enable3D picks which base class the extended engine is cast to; the wrong choice
                // for the created engine throws InvalidCastException.
                if (chartDef.Enable3D)
                {
                    var engine3D = ((PropertyChartEngineBar3DExtendedBase)result.Definition.ChartEngine);
                    // there's a catch in defining the *number* of stacked axes in our charting dialog - using X, Y and Z is confusing!
                    YAxis = engine3D.ZAxes[0];
                    // The engine's Y axis becomes the series axis and ZAxes[0] the value axis,
                    // following the definition's row or column mode.
                    ConfigureDataRows(chartDef, engine3D.YAxis, YAxis, layout);

                    // 3D needs higher rotation for it to look nice
                    engine3D.XRotation = "30";
                    engine3D.ZRotation = "30";
                }
                else
                {
                    var engine2D = ((PropertyChartEngineBar2DBase)result.Definition.ChartEngine);
                    YAxis = engine2D.ZAxes[0];
                    ConfigureDataRows(chartDef, engine2D.YAxis, YAxis, layout);
                }
            }

            // This runs after ConfigureDataRows. In column mode it writes the same aggregate and
            // label that ConfigureDataRows already set. In row mode it also fills the value axis
            // value, which ConfigureDataRows leaves alone there.
            YAxis.Value = ApplyAggregate(chartDef.AxisY.AggregateFunction, chartDef.AxisY.Content);
            YAxis.Label.Contents = _utils.TextToFormula(chartDef.AxisY.Label);

            return result;
        }

        /// <summary>
        /// The Simple subtype fills X and YAxes[0] directly. Every other subtype is treated as a
        /// three-axis engine whose Y axis holds the series and ZAxes[0] the values, both set up by
        /// ConfigureDataRows.
        /// </summary>
        private ObjectChart RenderLineOrAreaChart(LineChartDefinition chartDef, CollectionObjectBases objectList, ChartProjectLayout layout)
        {
            var result = CreateChart(chartDef, objectList, out var chartType);
            if (chartDef.SubType == LineBarAreaChartSubTypes.Simple)
            {
                // simple has LineLimit 
                var engine = (PropertyChartEngineLineSimple)result.Definition.ChartEngine;

                engine.XAxis.Value = ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, false);
                engine.XAxis.Label.Contents = _utils.TextToFormula(chartDef.AxisX.Label);
                engine.YAxes[0].Value = ApplyAggregate(chartDef.AxisY.AggregateFunction, chartDef.AxisY.Content);
                engine.YAxes[0].Label.Contents = _utils.TextToFormula(chartDef.AxisY.Label);
            }
            else
            {
                // complex is basically the same as area (stacked areas are merged) but with a ZAxis definition instead of LineLimit
                var engine = (PropertyChartEngineLineAreaBubbleBase)result.Definition.ChartEngine;

                engine.XAxis.Value = ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, false);
                engine.XAxis.Label.Contents = _utils.TextToFormula(chartDef.AxisX.Label);

                // No Y label or aggregate is set here, because ConfigureDataRows writes the value
                // axis label and, in column mode, its aggregate.
                ConfigureDataRows(chartDef, engine.YAxis, engine.ZAxes[0], layout);
            }

            return result;
        }

        /// <summary>
        /// The Simple subtype puts values on the Y axis and applies the label choice itself. The
        /// complex subtype uses Y as the series axis and Z for values through ConfigureDataRows.
        /// Both then share the same X axis setup and grid line colour.
        /// </summary>
        private ObjectChart RenderRadarChart(ChartProjectLayout layout, RadarChartDefinition chartDef, CollectionObjectBases objectList)
        {
            var result = CreateChart(chartDef, objectList, out var chartType);

            PropertyCategoryAxisXRadar XAxis;
            PropertyValueAxisBase YAxis;
            // XAxis and YAxis are set in both branches, so the shared code after the if block can
            // use them without knowing the subtype.
            if (chartDef.SubType == LineBarAreaChartSubTypes.Simple)
            {
                // simple has LineLimit 
                var engine = (PropertyChartEngineRadarSimple)result.Definition.ChartEngine;
                XAxis = engine.XAxis;
                YAxis = engine.YAxis;
                engine.YAxis.Value = ApplyAggregate(chartDef.AxisY.AggregateFunction, chartDef.AxisY.Content);

                // Radar needs different label configuration
                ApplyLabelsOnAxisOrDataPoints(layout, engine.YAxis.CoordinateLabel, engine.YAxis.CoordinateLabelOnObject);
            }
            else
            {
                // complex has a ZAxis definition
                var engine = (PropertyChartEngineRadar)result.Definition.ChartEngine;
                XAxis = engine.XAxis;
                YAxis = engine.ZAxis;

                ConfigureDataRows(chartDef, engine.YAxis, engine.ZAxis, layout);
            }

            // The grouped X value is turned into a string, e.g. Date_ByYear on a column
            // Orders.Date gives ToString$(Year(Orders.Date)).
            XAxis.Value = "ToString$(" + ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, false) + ")";
            XAxis.CoordinateLabel.Font.Bold = "True";
            XAxis.GridLines.Visible = "True";
            // In the complex branch YAxis refers to the Z axis, so this grey colour goes on the
            // value axis in both subtypes.
            YAxis.GridLines.Color = "LL.Color.Gray";

            return result;
        }

        /// <summary>
        /// Fills a second category axis and a value axis in one of two modes. In row mode, each row
        /// definition becomes its own series with its own aggregate. In column mode, the distinct
        /// values of AxisZ.Content form the series, all sharing the Y aggregate. Value axes other
        /// than PropertyValueAxisBase and the tree map axis throw NotImplementedException.
        /// </summary>
        private void ConfigureDataRows(ThreeAxisChartDefinitionBase chartDef, PropertyCategoryAxisBase secondaryCategoryAxis, PropertyValueAxisBaseMinimal valueAxis, ChartProjectLayout layout)
        {
            string zLabel;
            PropertyChartLabelCoordinate valueAxisTicksLabel;
            PropertyChartLabelCoordinateOnObject dataPointLabel;
            PropertyChartLabel valueAxisLabel;


            // Radar charts take the series axis caption from AxisY.Label instead of AxisZ.Label.
            var isRadarChart = secondaryCategoryAxis is PropertyCategoryAxisYRadar;

            if (valueAxis is PropertyValueAxisBase valueAxisBase)
            {
                valueAxisTicksLabel = valueAxisBase.CoordinateLabel;
                dataPointLabel = valueAxisBase.CoordinateLabelOnObject;
                valueAxisLabel = valueAxisBase.Label;
            }
            else if (valueAxis is PropertyValueAxisTreeMap valueAxisTreeMap)
            {
                // TreeMap has identical labelling option, but no CoordinateLabel
                valueAxisTicksLabel = null;
                dataPointLabel = valueAxisTreeMap.CoordinateLabelOnObject;
                valueAxisLabel = null;
            }
            else
            {
                throw new NotImplementedException();
            }
            if (valueAxisLabel != null)
            {
                valueAxisLabel.Contents = _utils.TextToFormula(chartDef.AxisY.Label);
            }

            // Row mode sets SourceMode to "1" and uses the axis coordinate as the category value,
            // so each category is one of the rows built below and not a data column.
            if (chartDef.UseRowDefinitionsForZ)
            {
                secondaryCategoryAxis.SourceMode = "1";
                secondaryCategoryAxis.Value = "LL.ChartObject.AxisCoordinate";

                // In row mode a null label stays null, while an empty label is passed to
                // TextToFormula; the check before assigning secondaryAxisLabel skips both cases.
                zLabel = isRadarChart ? chartDef.AxisY.Label : chartDef.AxisZ.Label;
                if (zLabel != null)
                    zLabel = _utils.TextToFormula(zLabel);

                CollectionChartRows rows;
                // Only these three category axis classes expose Rows, so any other axis stops here
                // before any rows are changed.
                if (secondaryCategoryAxis is PropertyCategoryAxisY categoryAxis)
                    rows = categoryAxis.Rows;
                else if (secondaryCategoryAxis is PropertyCategoryAxisYRadar axisRadar)
                    rows = axisRadar.Rows;
                else if (secondaryCategoryAxis is PropertyCategoryAxisYTreeMap axisTreeMap)
                    rows = axisTreeMap.Rows;
                else
                    throw new NotImplementedException("Unexpected type of categoryAxis - cannot access Rows property.");
                // Clearing first leaves exactly one chart row per row definition in the order
                // given, even if the axis already had rows.
                rows.Clear();

                foreach (var row in chartDef.RowDefinitions)
                {
                    var newRow = new ChartRow(rows);
                    // Each row carries its own aggregate, e.g. Sum applied to Orders.Amount gives
                    // Sum(Orders.Amount), while Caption supplies both the row name and its
                    // coordinate label formula.
                    newRow.Value = ApplyAggregate(row.Aggregate, row.Content);
                    newRow.Name = row.Caption;
                    newRow.CoordinateLabel = _utils.TextToFormula(row.Caption);

                    // The shared value-axis tick label is passed for every row, so with
                    // LabelsOnDataPoints set it is emptied once per row, always with the same
                    // result.
                    ApplyLabelsOnAxisOrDataPoints(layout, valueAxisTicksLabel, newRow.CoordinateLabelOnObject);
                }
            }
            else
            {
                // Column mode sets SourceMode to "0" and uses the AxisZ content formula as the
                // series value, so each distinct value becomes one series.
                secondaryCategoryAxis.SourceMode = "0";
                secondaryCategoryAxis.Value = chartDef.AxisZ.Content;

                valueAxis.Value = ApplyAggregate(chartDef.AxisY.AggregateFunction, chartDef.AxisY.Content);
                ApplyLabelsOnAxisOrDataPoints(layout, valueAxisTicksLabel, dataPointLabel);

                // If the matching label is empty, the caption falls back to the column name after
                // the last dot of AxisZ.Content.
                zLabel = GetExplicitLabelOrColumnName(isRadarChart ? chartDef.AxisY.Label : chartDef.AxisZ.Label,
                    chartDef.AxisZ.Content);
            }

            // In both modes the series axis shows each coordinate's own text.
            secondaryCategoryAxis.CoordinateLabel.Contents = "LL.ChartObject.AxisCoordinate";
            secondaryCategoryAxis.CoordinateLabelPlacement.Placement = "4"; // small on axis

            // Only the Y and YRadar category axes have a caption; for the tree map axis both casts
            // give null, so no caption is written.
            PropertyChartLabel secondaryAxisLabel = (secondaryCategoryAxis as PropertyCategoryAxisY)?.Label;
            secondaryAxisLabel ??= (secondaryCategoryAxis as PropertyCategoryAxisYRadar)?.Label;

            if (!string.IsNullOrEmpty(zLabel) && secondaryAxisLabel != null)
            {
                // here for bar, 3B bar, stacked area, stacked line
                secondaryAxisLabel.Contents = zLabel;
            }
        }

        /// <summary>
        /// Labels either the value-axis ticks or the data points, never both. With
        /// LabelsOnDataPoints set, the tick label contents are emptied and the data point labels
        /// are placed small. Otherwise the data point label contents are emptied. If either
        /// reference is null, for example for tree maps, nothing is changed.
        /// </summary>
        private void ApplyLabelsOnAxisOrDataPoints(ChartProjectLayout layout,
            PropertyChartLabelCoordinate valueAxisTicksLabel, PropertyChartLabelCoordinateOnObject dataPointLabel)
        {
            if (valueAxisTicksLabel == null || dataPointLabel == null)
                return;

            if (layout.LabelsOnDataPoints)
            {
                valueAxisTicksLabel.Contents = _utils.TextToFormula(string.Empty);
                dataPointLabel.Placement = "1"; // 3 = legend placement, 4 = floating placement, 1 = small visualization, 2 = large visualization, 0 = none (hide)
            }
            else
            {
                dataPointLabel.Contents = _utils.TextToFormula(string.Empty);
            }
        }

        /// <summary>
        /// An explicit label wins. Otherwise the text after the last dot is used, e.g.
        /// Orders.Country gives TextToFormula("Country"). A value without a dot gives LastIndexOf
        /// -1, so Substring(0) returns it whole, and a null column with no label throws
        /// NullReferenceException.
        /// </summary>
        private string GetExplicitLabelOrColumnName(string explicitLabelText, string tableDotColumn)
        {
            if (!string.IsNullOrEmpty(explicitLabelText))
            {
                return _utils.TextToFormula(explicitLabelText);
            }
            return _utils.TextToFormula(tableDotColumn.Substring(tableDotColumn.LastIndexOf('.') + 1));
        }

        /// <summary>
        /// The four pie and donut engines expose the same axis types, so the switch only picks the
        /// typed engine, and the shared code below fills the axes. Any other chart type throws
        /// NotImplementedException.
        /// </summary>
        private ObjectChart RenderPieChart(PieChartDefinition chartDef, CollectionObjectBases objectList)
        {
            var result = CreateChart(chartDef, objectList, out var chartType);
            PropertyCategoryAxisPie CategoryAxis;
            PropertyValueAxisPie2D ValueAxis;
            switch (chartType)
            {
                case LlChartType.Engine_Pie2D:
                    var pie2 = (PropertyChartEnginePie2D)result.Definition.ChartEngine;
                    CategoryAxis = pie2.XAxis;
                    ValueAxis = pie2.YAxis;
                    break;
                case LlChartType.Engine_Pie3D:
                    var pie3 = (PropertyChartEnginePie3D)result.Definition.ChartEngine;
                    CategoryAxis = pie3.XAxis;
                    ValueAxis = pie3.YAxis;
                    break;
                case LlChartType.Engine_Donut2D:
                    var donut2 = (PropertyChartEngineDonut2D)result.Definition.ChartEngine;
                    CategoryAxis = donut2.XAxis;
                    ValueAxis = donut2.YAxis;
                    break;
                case LlChartType.Engine_Donut3D:
                    var donut3 = (PropertyChartEngineDonut3D)result.Definition.ChartEngine;
                    CategoryAxis = donut3.XAxis;
                    ValueAxis = donut3.YAxis;
                    break;
                default:
                    throw new NotImplementedException("Cannot render unknonw pie chart type: " + chartType);
            }
            // The value uses the sortable numeric grouping, while the coordinate label on the next
            // line uses the readable legend text of the same grouping.
            CategoryAxis.Value = ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, false);
            CategoryAxis.CoordinateLabelPie.Contents = ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, true);
            // MinimumShare is passed on as text to the category axis minimum percentage, and
            // ExplosionDistance below is passed on in the same way.
            CategoryAxis.MinimumPercentage = chartDef.MinimumShare.ToString();

            ValueAxis.Value = ApplyAggregate(chartDef.AxisY.AggregateFunction, chartDef.AxisY.Content);
            ValueAxis.CoordinateLabelOnObject.Placement = "1";
            // With SegmentLabelPercent set, each segment shows its rounded percentage followed by
            // " %"; otherwise it shows its raw value.
            ValueAxis.CoordinateLabelOnObject.Contents = chartDef.SegmentLabelPercent ? "Str$(LL.ChartObject.ArcPerc,0,0) + \" %\"" : "LL.ChartObject.ArcValue";
            ValueAxis.ExplosionPercentage = chartDef.ExplosionDistance.ToString();

            return result;
        }

        private ObjectChart RenderFunnelChart(FunnelChartDefinition chartDef, CollectionObjectBases objectList)
        {
            // A funnel is a side view of a pie, so its axes are set like the pie's.
            var result = CreateChart(chartDef, objectList, out var chartType);
            // One base-class cast covers every funnel engine that the chart type can produce. The
            // bool UseLightEffect is written as its ToString text, "True" or "False".
            var engine = (PropertyChartEngineFunnelBase)result.Definition.ChartEngine;
            engine.UseLightEffect = chartDef.UseLightEffect.ToString();
            engine.XAxis.Value = ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, false);
            engine.XAxis.CoordinateLabelPie.Contents = ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, true);

            engine.YAxis.Value = ApplyAggregate(chartDef.AxisY.AggregateFunction, chartDef.AxisY.Content);
            engine.YAxis.CoordinateLabelOnObject.Placement = "1";
            engine.YAxis.CoordinateLabelOnObject.Contents = chartDef.SegmentLabelPercent ? "Str$(LL.ChartObject.ArcPerc,0,0) + \" %\"" : "LL.ChartObject.ArcValue";
            engine.YAxis.ExplosionPercentage = chartDef.ExplosionDistance.ToString();

            return result;
        }

        /// <summary>
        /// Simple tree maps put values on the Y axis directly. Clustered ones use Y for the nested
        /// series and Z for values, set up by ConfigureDataRows. Both get the same grid line style
        /// and node labels, a top-N limit on their grouping axis, the chosen layout algorithm, and
        /// a bold category label.
        /// </summary>
        private ObjectChart RenderTreeMapChart(ChartProjectLayout layout, TreeMapChartDefinition chartDef, CollectionObjectBases objectList)
        {
            // Applies only when TopNLimit is above zero, e.g. 5 keeps five entries and groups the
            // rest under the localized other-values label. Zero or a negative value leaves the
            // property as it is.
            void ApplyMaxEntryCount(PropertyMaxEntryCount prop)
            {
                if (chartDef.TopNLimit > 0)
                {
                    prop.MaxEntries = chartDef.TopNLimit.ToString();
                    prop.WithOthers = "True";
                    prop.Label = _utils.TextToFormula(Properties.Resources.General_OtherValues);
                }
            }
            // Hides the axis coordinate labels and shows, on each node, the parent node text, a
            // chr$(13) line break and the node sum in parentheses, formatted with %g.
            void SetLabelForNodes(CoordinateLabelPlacement axisLabel, PropertyChartLabelCoordinateOnObject nodeLabel)
            {
                // Node <parentNodeDimension> (<value>)
                axisLabel.Placement = "0"; //  0 = hide
                nodeLabel.Contents = "LL.ChartObject.ParentNodeText0 + chr$(13) + \" (\" + CStr$(LL.ChartObject.NodeSum,\"%g\") + \")\"";
                nodeLabel.Placement = "3"; // 3 = legend placement, 4 = floating placement, 1 = small visualization, 2 = large visualization, 0 = none (hide)
                nodeLabel.Font.Size = "36";// needs to match the header label typically, which is 22pt
            }
            // Both grid line sets are made visible and white, and the primary set is given a
            // larger width than the secondary set.
            void ApplyDefaultTreemapStyle(PropertyChartEngineTreeMapBase treeMapEngine,
                PropertyGridLines primaryGridLines, PropertyGridLines secondaryGridLines)
            {
                primaryGridLines.Visible = secondaryGridLines.Visible = "True";
                primaryGridLines.Color = secondaryGridLines.Color = "LL.Color.White";
                primaryGridLines.Width = "2000";
                secondaryGridLines.Width = "500";
                treeMapEngine.TreemapLightFactor = "1"; // leave color as is
            }

            var result = CreateChart(chartDef, objectList, out var chartType);

            PropertyCategoryAxisXTreeMap categoryAxis;
            PropertyValueAxisTreeMap valueAxis;
            PropertyChartEngineTreeMapBase engineBaseRef;
            // The subtype must fit the engine that CreateChart made, or the cast in the chosen
            // branch throws InvalidCastException.
            if (chartDef.SubType == LineBarAreaChartSubTypes.Simple)
            {
                // simple has LineLimit (hidden)
                var engine = (PropertyChartEngineTreeMapSingle)result.Definition.ChartEngine;
                engineBaseRef = engine;
                categoryAxis = engine.XAxis;
                valueAxis = engine.YAxis;
                engine.YAxis.Value = ApplyAggregate(chartDef.AxisY.AggregateFunction, chartDef.AxisY.Content);

                SetLabelForNodes(categoryAxis.CoordinateLabelPlacement, engine.YAxis.CoordinateLabelOnObject);
                // On the simple engine the top-N limit goes on the X axis; on the clustered engine
                // it goes on the Y series axis.
                ApplyMaxEntryCount(engine.XAxis.MaxEntryCount);

                // try to create a similar appearance as embedded charts (charts till v23.xx) - "background" primary/white
                ApplyDefaultTreemapStyle(engine, engine.XAxis.GridLines, engine.YAxis.GridLines);
            }
            else
            {
                // complex has a ZAxis definition
                var engine = (PropertyChartEngineTreeMapClustered)result.Definition.ChartEngine;
                engineBaseRef = engine;
                categoryAxis = engine.XAxis;
                valueAxis = engine.ZAxis;

                // The tree map value axis has no tick or title label, so ConfigureDataRows only
                // sets the series source, the rows or the value, and the coordinate labels here.
                ConfigureDataRows(chartDef, engine.YAxis, engine.ZAxis, layout);

                ApplyMaxEntryCount(engine.YAxis.MaxEntryCount);
                ApplyDefaultTreemapStyle(engine, engine.XAxis.GridLines, engine.YAxis.GridLines);

                // rectangles/cells for names won't work - they would be hidden below any eventual inner nodes/cells
                if (chartDef.UseRowDefinitionsForZ)
                {
                    // This must run after ConfigureDataRows, because the rows it rebuilt are the
                    // ones labelled here. The same axis placement is written again on each pass,
                    // and with no row definitions it is not set at all.
                    foreach (ChartRow row in engine.YAxis.Rows)
                    {
                        SetLabelForNodes(engine.YAxis.CoordinateLabelPlacement, row.CoordinateLabelOnObject);
                    }
                }
                else
                {
                    SetLabelForNodes(engine.YAxis.CoordinateLabelPlacement, engine.ZAxis.CoordinateLabelOnObject);
                }
            }
           
            // apply the treemap algorithm
            engineBaseRef.TreemapAlgorithm = ((int)chartDef.Algorithm).ToString();

            valueAxis.Visual.Contents = "10";

            // Like the radar X axis, the grouped category is turned into a string, and its label
            // is bold with a fixed 22 point size.
            categoryAxis.Value = "ToString$(" + ApplyGrouping(chartDef.AxisX.GroupingFunction, chartDef.AxisX.Content, false) + ")";
            categoryAxis.CoordinateLabel.Font.Bold = "True";
            categoryAxis.CoordinateLabel.Font.Size = "22";
            categoryAxis.CoordinateLabel.FixedFontSize = "True";

            return result;
        }

        /// <summary>
        /// Builds the category formula for a grouping; legendText picks readable text over a
        /// sortable value where the two differ. For Date_ByQuarter, a year Y and quarter 3 give the
        /// numeric key Y + 0.3, which sorts in time order, while the legend form builds "Q" +
        /// Str$(3) + "/" + Year$. Values not handled here throw NotImplementedException.
        /// </summary>
        private string ApplyGrouping(GroupingFunctions grouping, string formula, bool legendText)
        {
            switch (grouping)
            {
                case GroupingFunctions.None:
                    return formula;
                case GroupingFunctions.Date_ByYear:
                    return $"Year({formula})";
                case GroupingFunctions.Date_ByQuarter:
                    return legendText ? $"\"Q\" + Str$(Quarter({formula})) + \"/\" + Year$({formula})" : $"Year({formula}) + 0.1 * Quarter({formula})";
                case GroupingFunctions.Date_ByDayOfWeek:
                    return legendText ? $"Dow$({formula})" : $"Dow({formula})";
            }
            throw new NotImplementedException("Unknown GroupingFunction to apply: " + grouping);
        }

        /// <summary>
        /// Wraps the formula in the aggregate that fits the enum value, e.g. Sum on Orders.Amount
        /// gives Sum(Orders.Amount). First returns the formula unchanged, DistinctCount nests
        /// Distinct inside Count, and values not handled here throw NotImplementedException.
        /// </summary>
        private string ApplyAggregate(ChartAggregateFunctions aggregate, string formula)
        {
            switch (aggregate)
            {
                case ChartAggregateFunctions.First:
                    return formula;
                case ChartAggregateFunctions.Sum:
                    return $"Sum({formula})";
                case ChartAggregateFunctions.ArithmeticAverage:
                    return $"Avg({formula})";
                case ChartAggregateFunctions.GeometricAverage:
                    return $"GeometricAvg({formula})";
                case ChartAggregateFunctions.Median:
                    return $"Median({formula})";
                case ChartAggregateFunctions.Mode:
                    return $"Mode({formula})";
                case ChartAggregateFunctions.Maximum:
                    return $"Maximum({formula})";
                case ChartAggregateFunctions.Minimum:
                    return $"Minimum({formula})";
                case ChartAggregateFunctions.Variance:
                    return $"Variance({formula})";
                case ChartAggregateFunctions.StdDeviation:
                    return $"StdDeviation({formula})";
                case ChartAggregateFunctions.Count:
                    return $"Count({formula})";
                case ChartAggregateFunctions.DistinctCount:
                    return $"Count(Distinct({formula}))";
            }
            throw new NotImplementedException("Unknown ChartAggregateFunctions value to apply: " + aggregate);
        }
    }
}
