/*
 * Converts a simple table project into a List & Label list project file, written through the DOM
 * classes. ConvertToLlProject checks the project type, opens a new project file, applies the page
 * layout and asks the design provider for a design sized to the first region's paper. The per-call
 * fields _design, _utils and _state are shared by every helper. Header and footer helpers move
 * _state.CurrentY down and _state.MaximumY up, and the report container then fills whatever area
 * is left. CreateTable adds the header, data, group and footer lines. The finally block switches
 * silent mode back off and discards the state, so one instance can run only one conversion at a
 * time.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using evrilix.ListLabel23.AdhocDesign.Designs;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.AdhocDesign.Properties;
using evrilix.ListLabel23.AdhocDesign.Utils;
using evrilix.ListLabel23.Dom;

namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    internal class SimpleTableConverter : IAdhocProjectConverter
    {
        /// <summary>
        /// Set partway through ConvertToLlProject and read by every helper below, so the helpers
        /// are only meaningful during a conversion.
        /// </summary>
        private ITableDesign _design;
        /// <summary>
        /// Created fresh at the start of each conversion and set to null in the finally block.
        /// </summary>
        private ProjectConverterUtils _utils;
        /// <summary>
        /// Holds the shared layout cursor (CurrentX/CurrentY), the usable bounds
        /// (MaximumX/MaximumY) and the RenderedItems map; placement only works if its steps run in
        /// the order ConvertToLlProject calls them.
        /// </summary>
        private ProjectRendererState _state;
        private readonly ProjectConverterContext _context;

        public SimpleTableConverter(ProjectConverterContext context)
        {
            _context = context;
        }

        public AdhocConverterResult ConvertToLlProject(AdhocProject p, ListLabel ll, string outputFile)
        {
            // Any other AdhocProject subtype, or null, ends in the ArgumentException below before
            // any List & Label option is changed.
            SimpleTableProject project = p as SimpleTableProject;
            if(project == null)
            {
                throw new ArgumentException("Project is not of Type SimpleTableProject");
            }

            // Both objects are new on every call, so no positions or rendered items carry over
            // from an earlier conversion.
            _utils = new ProjectConverterUtils(_context);
            _state = new ProjectRendererState();
            AdhocConverterResult result = new AdhocConverterResult();

            try
            {
                //disable automatic output window, etc. everything that can show a UI
                ll.Core.LlSetOption(LlOption.ListLabelSilentMode, 1);

                // The using block disposes the project on the early empty-project return and on
                // exceptions as well as on the normal path.
                using (ProjectList llProj = new ProjectList(ll))
                {
                    llProj.Open(outputFile, LlDomFileMode.Create, LlDomAccessMode.TempFile);

                    //do general page settings
                    _utils.SetGeneralProjectLayoutProperties(llProj, project.Layout);

                    // The first region's paper extent drives the design's sizing and the
                    // empty-project rendering.
                    Size paperSize = llProj.Regions[0].Paper.Extent.Get();

                    _design = _context.DesignProvider.CreateDesignInstance<ITableDesign>(project.ProjectTypeCode, project.Layout.DesignScheme, paperSize);
                    // This has to run before any positioning, because every later placement reads
                    // and moves the bounds held in _state.
                    _design.InitializeRenderState(_state);

                    // With no table definition or no source path, a placeholder project is saved
                    // and the result is returned without report parameters.
                    if(project.TableDefinition == null || string.IsNullOrEmpty(project.TableDefinition.SourceTablePath))
                    {
                        _utils.RenderEmptyProject(llProj.Objects, paperSize);
                        llProj.Save();
                        return result;
                    }

                    // Headers, footers and the title must be placed first, because they shrink the
                    // vertical area the report container receives.
                    CreateHeadersAndFooters(project, _state, _context, llProj);

                    ObjectReportContainer reportContainer = new ObjectReportContainer(llProj.Objects);
                    // The container takes all remaining space; for example, CurrentX 10000 and
                    // MaximumX 200000 give a width of 190000.
                    int tableWidth = _state.MaximumX - _state.CurrentX;
                    int tableHeight = _state.MaximumY - _state.CurrentY;
                    reportContainer.Position.Set(_state.CurrentX, _state.CurrentY, tableWidth, tableHeight);
                    _state.CurrentY += tableHeight;
                    // The container is linked below the title that CreateHeadersAndFooters stored,
                    // so it moves and stretches with the title.
                    reportContainer.LinkTo(_state.RenderedItems[RenderItems.DocumentTitle], LlDomVerticalLinkType.Below, LlDomVerticalSizeAdaptionType.Elastic);

                    SubItemTable llTable = CreateTable(project.TableDefinition, reportContainer, tableWidth, project.Layout as TableProjectLayout);

                    // Each auto filter becomes a report parameter, and the conditions are joined,
                    // so two filters A and B give "A .and. B".
                    string filterValues = string.Empty;
                    if(_context.OutputOptions.CreateReportParameters && project.TableDefinition.AutoFilterDefinitions != null)
                    {
                        foreach(AutoFilterDefinition afd in project.TableDefinition.AutoFilterDefinitions)
                        {
                            if(!string.IsNullOrEmpty(filterValues))
                            {
                                filterValues += " .and. ";
                            }
                            filterValues += _utils.CreateReportParameter(afd, llProj.ReportParameters);
                            result.HasCreatedReportParameters = true;
                        }
                    }
                    // With no filters, or with report parameters turned off, the filter is the
                    // constant formula "True", which accepts every record.
                    llTable.Filter = string.IsNullOrEmpty(filterValues) ? "True" : filterValues;

                    llProj.Save();
                    return result;
                }
            }
            finally
            {
                // Runs on success, on the early return and on exceptions, so silent mode never
                // stays switched on after a conversion.
                ll.Core.LlSetOption(LlOption.ListLabelSilentMode, 0);
                _utils = null;
                _state.RenderedItems.Clear();
                _state = null;
            }
        }

        /// <summary>
        /// Places the optional date and page-number texts and then the title, which leaves
        /// _state.CurrentY below the title and _state.MaximumY above the footer band.
        /// </summary>
        private void CreateHeadersAndFooters(SimpleTableProject project, ProjectRendererState state, ProjectConverterContext context, ProjectList llProj)
        {
            // Relies on Layout being a TableProjectLayout; anything else leaves layout null, and
            // the next lines then fail.
            TableProjectLayout layout = project.Layout as TableProjectLayout;

            int headerHeight = 0;
            int footerHeight = 0;
            // A Default setting is resolved through the design, which can itself return None to
            // leave the object out.
            PageObjectPosition datePos = layout.PageDatePosition == PageObjectPosition.Default ? _design.GetDefaultPageDatePosition() : layout.PageDatePosition;
            PageObjectPosition pageNrPos = layout.PageNumberPosition == PageObjectPosition.Default ? _design.GetDefaultPageNumberPosition() : layout.PageNumberPosition;

            if(datePos != PageObjectPosition.None)
            {
                ObjectText dateText = _utils.CreateText(llProj.Objects, "\"date\"");
                dateText.Paragraphs[0].Contents = "Date$(Now(),\"%02d.%02m.%04y, %02H:%02i:%02s\")";
                // Heights are collected per object and merged with Math.Max, so a date and a page
                // number that are both on top reserve one 10000 band, not 20000.
                int headerH = 0, footerH = 0;
                PositionPageObject(dateText, state, datePos, ref headerH, ref footerH);
                headerHeight = Math.Max(headerHeight, headerH);
                footerHeight = Math.Max(footerHeight, footerH);
            }
            if(pageNrPos != PageObjectPosition.None)
            {
                ObjectText pageText = _utils.CreateText(llProj.Objects, "\"pagenr\"");
                // The useConstValueForTotalPages option decides whether the total appears as a
                // placeholder or as a TotalPages$() call.
                pageText.Paragraphs[0].Contents = GetFormulaForPageNumber(layout.PageNumberFormat, context.OutputOptions.UseConstValueForTotalPages);
                int headerH = 0, footerH = 0;
                PositionPageObject(pageText, state, pageNrPos, ref headerH, ref footerH);
                headerHeight = Math.Max(headerHeight, headerH);
                footerHeight = Math.Max(footerHeight, footerH);
            }

            // Moves the cursor below the header band and raises the bottom limit above the footer
            // band; for example, a top date and a bottom page number each take 10000.
            state.CurrentY += headerHeight;
            state.MaximumY -= footerHeight;

            ObjectText titleText = _utils.CreateText(llProj.Objects, _utils.TextToFormula(project.Title), true);
            // The design computes the title rectangle from the state after the header offset, and
            // the cursor then moves below it.
            Rectangle pos = _design.GetTitlePosition(state);
            titleText.Position.Set(pos);
            state.CurrentY += pos.Height;
            _design.ApplyFontStyle(StyleTypes.Title, titleText.Paragraphs[0].Font);
            // Stored so ConvertToLlProject can link the report container below the title.
            state.RenderedItems[RenderItems.DocumentTitle] = titleText;
        }

        /// <summary>
        /// Builds a quoted formula from a resource pattern, in which {0} receives the page
        /// expression and {1} the total pages.
        /// </summary>
        private string GetFormulaForPageNumber(PageNumberFormatTypes format, bool useConstantValueForTotalPages)
        {
            string formatString;
            switch(format)
            {
                case PageNumberFormatTypes.Default:
                case PageNumberFormatTypes.Format_X_Slash_N:
                formatString = Resources.General_PageNumberFormat_1_Slash_X;
                break;

                case PageNumberFormatTypes.Format_X:
                formatString = Resources.General_PageNumberFormat_N;
                break;

                case PageNumberFormatTypes.Format_Page_X:
                formatString = Resources.General_PageNumberFormat_Page1;
                break;

                case PageNumberFormatTypes.Format_Page_X_Of_N:
                formatString = Resources.General_PageNumberFormat_Page1_Of_X;
                break;

                default:
                throw new NotImplementedException("Cannot create formula for unknown page number type: " + format);
            }
            // The constant option writes the literal text [TotalPages] into the string; otherwise
            // the quote marks close the string, concatenate TotalPages$() and reopen it.
            string totalPagesValue = useConstantValueForTotalPages ? "[TotalPages]" : "\" + TotalPages$() + \"";

            string pageNrValue = "\" + Page$() + \"";

            // The outer quotes turn the pattern into a string literal, so a pattern of {0}/{1}
            // gives "" + Page$() + "/" + TotalPages$() + "".
            return string.Format("\"" + formatString + "\"", pageNrValue, totalPagesValue);
        }

        /// <summary>
        /// Splits the usable width into three equal columns and puts the text in the top or bottom
        /// band of the matching column.
        /// </summary>
        private void PositionPageObject(ObjectText textObj, ProjectRendererState state, PageObjectPosition position, ref int headerHeight, ref int footerHeight)
        {
            const int HeaderFooterHeight = 10000;
            // Integer division means a width of 190000 gives columns of 63333, and TopCenter then
            // starts at CurrentX + 63333.
            int x = (state.MaximumX - state.CurrentX) / 3;
            ParagraphAlignment alignment;

            switch(position)
            {
                case PageObjectPosition.TopLeft:
                textObj.Position.Set(state.CurrentX, state.CurrentY, x, HeaderFooterHeight);
                alignment = ParagraphAlignment.Left;
                headerHeight += HeaderFooterHeight;
                break;

                case PageObjectPosition.TopCenter:
                textObj.Position.Set(state.CurrentX + x, state.CurrentY, x, HeaderFooterHeight);
                alignment = ParagraphAlignment.Center;
                headerHeight += HeaderFooterHeight;
                break;

                case PageObjectPosition.TopRight:
                textObj.Position.Set(state.CurrentX + (2 * x), state.CurrentY, x, HeaderFooterHeight);
                alignment = ParagraphAlignment.Right;
                headerHeight += HeaderFooterHeight;
                break;

                case PageObjectPosition.BottomLeft:
                // Bottom positions are measured up from MaximumY, which must still be the full
                // page limit here; the caller lowers it only after both objects are placed.
                textObj.Position.Set(state.CurrentX, state.MaximumY - HeaderFooterHeight, x, HeaderFooterHeight);
                alignment = ParagraphAlignment.Left;
                footerHeight += HeaderFooterHeight;
                break;

                case PageObjectPosition.BottomCenter:
                textObj.Position.Set(state.CurrentX + x, state.MaximumY - HeaderFooterHeight, x, HeaderFooterHeight);
                alignment = ParagraphAlignment.Center;
                footerHeight += HeaderFooterHeight;
                break;

                case PageObjectPosition.BottomRight:
                textObj.Position.Set(state.CurrentX + (2 * x), state.MaximumY - HeaderFooterHeight, x, HeaderFooterHeight);
                alignment = ParagraphAlignment.Right;
                footerHeight += HeaderFooterHeight;
                break;

                default:
                throw new NotImplementedException("Unknown PageObjectPosition: " + position);
            }
            // Alignment is applied only to the first paragraph, which is the only one CreateText's
            // result is given contents in.
            textObj.Paragraphs[0].Alignment = _utils.GetLlAlignment(alignment);
            textObj.Paragraphs[0].Adjusted = _utils.IsAdjustedAlignment(alignment);
        }

        /// <summary>
        /// Builds the table inside the report container; column widths are percentages converted
        /// against maxTableWidth.
        /// </summary>
        private SubItemTable CreateTable(SimpleTable table, ObjectReportContainer reportContainer, int maxTableWidth, TableProjectLayout layout)
        {
            SubItemTable llTable = new SubItemTable(reportContainer.SubItems);
            // The table is bound to the database table that the source path resolves to.
            llTable.TableId = TablePathElement.CreateFromSourceTablePath(table.SourceTablePath).DbTable;
            llTable.DistanceTop = "1000"; //gap between table-header-text and table

            // A table with no data lines, or with an empty first line, gets only its id and
            // spacing, with no header or data lines.
            if(table.DataLines.Count == 0 || table.DataLines[0].ColumnDefinitions.Count == 0)
            {
                //empty table
                return llTable;
            }

            if(table.SortDescriptors != null && table.SortDescriptors.Count > 0)
            {
                // Sort descriptors are joined with tabs inside single quotes, so two descriptors A
                // and B give 'A<tab>B'.
                llTable.SortOrderId = "'" + string.Join("\t", table.SortDescriptors.Select(d => d.InternalDescriptor)) + "'";
            }

            //header line
            TableLineHeader llDataLineHeader = new TableLineHeader(llTable.Lines.Header);
            // Adds up the column percentages of every data line; the group header field uses the
            // total as its width.
            double width = 0;
            bool tableContainsGroupFooter = false, tableContainsTableFooter = false;
            foreach(TableLine dataLine in table.DataLines)
            {
                //data lines
                //could be multiple data lines
                TableLineData llDataLineData = new TableLineData(llTable.Lines.Data);

                foreach(DataColumnDefinition dataColumn in dataLine.ColumnDefinitions)
                {
                    // The header field and the data field share this absolute width, which keeps
                    // each header above its column.
                    string fieldWidth = _utils.PercentToAbs(dataColumn.Width, maxTableWidth);
                    // A single header line is created before the loop, so the columns of every
                    // data line add their fields to that same header row.
                    TableFieldText headerField = new TableFieldText(llDataLineHeader.Fields).WithDefaults();
                    _design.ApplyFontStyle(StyleTypes.TableHeader, headerField.Font);
                    headerField.Contents = _utils.TextToFormula(dataColumn.HeaderColumnName);
                    headerField.Width = fieldWidth;

                    string columnReference = dataColumn.TableName + "." + dataColumn.ColumnName;
                    DataColumnDefinitionBoolean boolDataColumn = dataColumn as DataColumnDefinitionBoolean;
                    // Boolean columns get a checkbox field, which has no alignment or output
                    // formatter step; all other columns get formatted text.
                    if(boolDataColumn != null)
                    {
                        TableFieldCheckbox checkboxField = new TableFieldCheckbox(llDataLineData.Fields);
                        checkboxField.Definition.Contents = columnReference;
                        checkboxField.Width = fieldWidth;
                    }
                    else
                    {
                        TableFieldText dataField = new TableFieldText(llDataLineData.Fields).WithDefaults();
                        dataField.Contents = columnReference;
                        dataField.Width = fieldWidth;
                        dataField.AlignmentHorizontal.Alignment = _utils.GetLlAlignment(dataColumn.Alignment);
                        dataField.Adjusted = _utils.IsAdjustedAlignment(dataColumn.Alignment);
                        dataColumn.ApplyOutputFormatter(dataField.OutputFormatter, null);
                    }
                    width += dataColumn.Width;

                    // Only the flags are recorded here; the footer lines are built after the loop,
                    // once it is known whether any column needs them.
                    if(dataColumn.GroupFooterEnabled && dataColumn.GroupFooter != null)
                    {
                        tableContainsGroupFooter = true;
                    }
                    if(dataColumn.TableFooterEnabled && dataColumn.TableFooter != null)
                    {
                        tableContainsTableFooter = true;
                    }
                }

                //whole table  zebrastrip
                if(layout.UseZebraPattern)
                {
                    // This is a table-wide option, so setting it once per data line has the same
                    // effect as setting it once.
                    llTable.LineOptions.Data.ZebraPattern.Style = "1";
                }
            }

            //group column
            if(!string.IsNullOrEmpty(table.GroupColumn))
            {
                //group by column stuff
                string groupByColumn = table.GetTransformedGroupColumn();
                // The group header is a single text field spanning the summed column width and
                // showing the grouping value.
                TableFieldText headerField = new TableFieldText(new TableLineGroupHeader(llTable.Lines.GroupHeader) { GroupBy = groupByColumn }.Fields).WithDefaults();
                headerField.Contents = groupByColumn;
                headerField.Width = _utils.PercentToAbs(width, maxTableWidth);
                _design.ApplyFontStyle(StyleTypes.TableHeader, headerField.Font);
            }
            // Each footer type uses two lines, one for captions and one for values, both built
            // from the first data line's columns only.
            if(tableContainsGroupFooter)
            {
                //group by column footer
                TableLineGroupFooter groupFooterCaptions = new TableLineGroupFooter(llTable.Lines.GroupFooter);
                groupFooterCaptions.GroupBy = table.GetTransformedGroupColumn();
                TableLineGroupFooter groupFooterValues = new TableLineGroupFooter(llTable.Lines.GroupFooter);
                // Both group footer lines must share the same GroupBy value, so the caption and
                // value rows break on the same group.
                groupFooterValues.GroupBy = groupFooterCaptions.GroupBy;
                CreateFooterLine(groupFooterCaptions, groupFooterValues, table.DataLines[0].ColumnDefinitions, maxTableWidth, true);
            }
            if(tableContainsTableFooter)
            {
                //footer
                TableLineFooter footerCaptions = new TableLineFooter(llTable.Lines.Footer);
                TableLineFooter footerValues = new TableLineFooter(llTable.Lines.Footer);
                CreateFooterLine(footerCaptions, footerValues, table.DataLines[0].ColumnDefinitions, maxTableWidth, false);
            }
            return llTable;
        }

        /// <summary>
        /// Creates a caption field and a value field for every column, even a column without an
        /// aggregate, so the footer cells stay in line with the data columns.
        /// </summary>
        private void CreateFooterLine(TableLineBase captionsLine, TableLineBase valuesLine, IEnumerable<DataColumnDefinition> columns, int maxTableWidth, bool isGroupFooter)
        {
            foreach(DataColumnDefinition dataColumn in columns)
            {
                TableFieldText captionField = new TableFieldText(captionsLine.Fields).WithDefaults();
                TableFieldText valueField = new TableFieldText(valuesLine.Fields).WithDefaults();
                //local function
                void CreateLabelAndValueCels(DataColumnDefinition sourceColumn, FooterColumnDefinition footerDefinition)
                {
                    captionField.Contents = _utils.TextToFormula(AdhocDesignerLocalization.GetAggregateFunctionName(footerDefinition.Aggregate) + ":");
                    valueField.Contents = CreateLlAggregateFunction(footerDefinition.Aggregate, sourceColumn.TableName + "." + sourceColumn.ColumnName);
                    sourceColumn.ApplyOutputFormatter(valueField.OutputFormatter, footerDefinition.Aggregate);
                }

                valueField.Width = captionField.Width = _utils.PercentToAbs(dataColumn.Width, maxTableWidth);
                _design.ApplyFontStyle(isGroupFooter ? StyleTypes.TableGroupFooter : StyleTypes.TableFooter, valueField.Font);
                _design.ApplyFontStyle(isGroupFooter ? StyleTypes.TableGroupFooter : StyleTypes.TableFooter, captionField.Font);

                valueField.AlignmentHorizontal.Alignment = _utils.GetLlAlignment(dataColumn.Alignment);

                // Fills a pair only when the footer type being built is enabled and defined for
                // that column; otherwise the cells stay empty but keep their width and font.
                if(isGroupFooter && dataColumn.GroupFooterEnabled && dataColumn.GroupFooter != null)
                {
                    CreateLabelAndValueCels(dataColumn, dataColumn.GroupFooter);
                }
                if(!isGroupFooter && dataColumn.TableFooterEnabled && dataColumn.TableFooter != null)
                {
                    CreateLabelAndValueCels(dataColumn, dataColumn.TableFooter);
                }

                // Removing the bottom space and border of the caption cell, and the top border and
                // space of the value cell, makes each caption and value pair look like one framed
                // block.
                captionsLine.ReservedSpace.Bottom = "0";
                captionField.Frame.Default = false.ToString();
                captionField.Frame.Bottom.Line.Visible = false.ToString();
                captionField.Frame.Bottom.Space = "0";

                valueField.Frame.Default = false.ToString();
                valueField.Frame.Top.Line.Visible = false.ToString();
                valueField.Frame.Top.Space = "0";
            }
        }

        /// <summary>
        /// The enum member's name becomes the function name, so a member X applied to column T.C
        /// gives X(T.C).
        /// </summary>
        private string CreateLlAggregateFunction(AggregateFunctions function, string fieldName)
        {
            return function.ToString() + "(" + fieldName + ")";
        }
    }
}
