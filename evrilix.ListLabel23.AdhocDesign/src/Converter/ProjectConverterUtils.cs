using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Printing;
using System.Globalization;
using System.Linq;
using System.Threading;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.Dom;
using LlResources = evrilix.ListLabel23.AdhocDesign.Properties.Resources;
using System;

// ReSharper disable once CheckNamespace
namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    /// <summary>
    /// This is an internal class not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public class ProjectConverterUtils
    {
        private const string XpsPrinterName = "Microsoft XPS Document Writer";
        private static Lazy<List<PaperSize>> _cachedPaperSizes;

        private readonly ProjectConverterContext _context;

        public ProjectConverterUtils(ProjectConverterContext context)
        {
            _context = context;
        }

        static ProjectConverterUtils()
        {
            // PublicationOnly lets several threads run the printer query at once, but only the
            // first result is stored and kept. Once the list has been read, later changes to
            // DefaultPrinterName do not affect it.
            _cachedPaperSizes = new Lazy<List<PaperSize>>(GetAvailablePaperSizesInternal, LazyThreadSafetyMode.PublicationOnly);
            // DefaultPrinterName has to be set before the first call to GetAvailablePaperSizes,
            // because the paper list is queried only once.
            DefaultPrinterName = XpsPrinterName;
        }

        /// <summary>
        /// This is an internal property not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public static string DefaultPrinterName { get; set; }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public static List<PaperSize> GetAvailablePaperSizes()
        {
            return _cachedPaperSizes.Value;
        }

        private static List<PaperSize> GetAvailablePaperSizesInternal()
        {
            var printerSettings = new PrinterSettings {PrinterName = DefaultPrinterName};
            List<PaperSize> availablePaperSizes = new List<PaperSize>();
            foreach (PaperSize paperSize in printerSettings.PaperSizes)
            {
                availablePaperSizes.Add(paperSize);
            }
            return availablePaperSizes;
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public void SetGeneralProjectLayoutProperties(ProjectBase llProj, ProjectLayout layout)
        {
            if (!string.IsNullOrEmpty(layout.PaperSize))
            {
                // Paper sizes are matched by exact name against the printer's list. If the name is
                // unknown, format and extent stay unchanged, but orientation is still applied
                // below.
                var paper = GetAvailablePaperSizes().FirstOrDefault(p => p.PaperName == layout.PaperSize);

                if (paper != null)
                {
                    llProj.Regions[0].Paper.Format = paper.RawKind.ToString();
                    llProj.Regions[0].Paper.Extent.Horizontal = HundredsOfInchToThsnOfMm(paper.Width).ToString();
                    llProj.Regions[0].Paper.Extent.Vertical = HundredsOfInchToThsnOfMm(paper.Height).ToString();
                }
            }

            // Portrait is written as "1" and landscape as "2".
            llProj.Regions[0].Paper.Orientation = layout.OrientationPortrait ? "1" : "2";

            if (!string.IsNullOrEmpty(layout.ColorScheme))
            {
                var designScheme = llProj.ProjectParameters["LL.DesignScheme"];
                designScheme.ParameterType = LlProjectParameterFlag.Text;
                // The scheme is stored as a quoted, upper-case string literal, because the
                // parameter holds formula text.
                designScheme.Contents = "\"" + layout.ColorScheme.ToUpperInvariant() + "\"";
            }
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public double HundredsOfInchToThsnOfMm(double value)
        {
            // Converts 1/100 inch to 1/1000 mm. One hundredth of an inch is 0.254 mm, so a width
            // of 850 (8.5 inch) gives 850 × 254 = 215900.
            return Math.Round(value * 0.254 * 1000);
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public ObjectText CreateText(CollectionObjectBases parent, string text, bool onlyOnFirstPage = false)
        {
            ObjectText objectText = new ObjectText(parent);
            if (onlyOnFirstPage)
            {
                // Layer 1 is the layer used when the text should appear only on the first page.
                objectText.LayerId = 1;
            }
            Paragraph textParagraph = new Paragraph(objectText.Paragraphs);
            textParagraph.Contents = text;
            return objectText;
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public ObjectText RenderEmptyProject(CollectionObjectBases parent, System.Drawing.Size paperSize)
        {
            var objectText = CreateText(parent, TextToFormula(LlResources.General_EmptyProject), false);

            // The placeholder is centred horizontally using 5% margins and a 90% width. It is
            // placed 42% down the page with a height of 10%, so it sits around the vertical
            // middle.
            objectText.Position.Set(
                (int)(0.05 * paperSize.Width),
                (int)(0.42 * paperSize.Height),
                (int)(0.9 * paperSize.Width),
                (int)(0.1 * paperSize.Height));
            objectText.Paragraphs[0].Wrapping.Line = LL_LINEWRAP_OPTIMALFIT;
            objectText.Paragraphs[0].Font.Color = "LL.Color.LightGray";
            objectText.Paragraphs[0].Alignment = GetLlAlignment(ParagraphAlignment.Center);

            return objectText;
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public string PercentToAbs(double percentValue, double maxValue)
        {
            // For example, 25 percent of 800 gives "200". The result is rounded to 2 decimals and
            // formatted with invariant culture, so the decimal separator is always a dot.
            return Math.Round((percentValue * 0.01) * maxValue, 2).ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public string TextToFormula(string value)
        {
            value = value ?? string.Empty;

            // Each double quote inside the text is replaced by closing the string, adding a
            // single-quoted quote character and reopening the string. For example, a"b becomes "a"
            // + '"' + "b". Null is turned into "".
            return "\"" + (value ?? string.Empty).Replace("\"", "\" + '\"' + \"") + "\"";
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public string GetLlAlignment(ParagraphAlignment alignment)
        {
            // Full justification has no alignment code of its own, so it is written as 0 here.
            // IsAdjustedAlignment reports it separately.
            if (alignment == ParagraphAlignment.Full)
            {
                return 0.ToString();
            }

            return ((int)alignment).ToString();
        }

        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public string IsAdjustedAlignment(ParagraphAlignment alignment)
        {
            if (alignment == ParagraphAlignment.Full)
            {
                return "True";
            }

            return "False";
        }

        /// <summary>
        /// This is an internal constant not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public const string LL_LINEWRAP_OPTIMALFIT="4";

        private string CreateDateTimeFilters(DateTimeFilterDefinition filter, string fieldName, CollectionReportParameters reportParamList)
        {
            var filterSuffixFrom = " (" + LlResources.General_Filter_From + ")";
            var filterSuffixUntil = " (" + LlResources.General_Filter_Until + ")";

            var allComparisonList = new List<string>();

            // 2 Different filters
            // 1. Create a general date time filter, that allows to select a From and Until - date/time value
            // 2. Filter specifically on grouping elements (Year, Month, Quarter, ... )
            if (!filter.EnableFilterByGroupings)
            {
                // BETWEEN

                if (filter.InputType == FilterInputTypes.Range)
                {
                    // CREATE From Parameter
                    var paramFrom = new ReportParameter(reportParamList);
                    // The identifier is built from Count after the constructor has run. When each
                    // filter has one parameter, the first one created in an empty list is @param1.
                    paramFrom.Identifier = "@param" + reportParamList.Count + "_from";
                    paramFrom.Prompt = TextToFormula(filter.Caption + filterSuffixFrom);

                    // CREATE Until Parameter
                    var paramUntil = new ReportParameter(reportParamList);
                    // Count was already raised when paramFrom was added, so Count - 1 gives the
                    // same index as paramFrom. For example, with 3 existing parameters the pair
                    // becomes @param3_from and @param3_to.
                    paramUntil.Identifier = "@param" + (reportParamList.Count - 1) + "_to";
                    paramUntil.Prompt = TextToFormula(filter.Caption + filterSuffixUntil);

                    paramFrom.Source.SourceType = paramUntil.Source.SourceType = LlDomSourceType.Manual;
                    paramFrom.Source.ContentsType = paramUntil.Source.ContentsType = LlDomSourceContentsType.DateTime;

                    paramFrom.ControlType = paramUntil.ControlType = LlDomControlType.InputField;

                    paramFrom.AllowNull = paramUntil.AllowNull = false.ToString();

                    // Both bounds are strict. A value equal to the from or until date does not
                    // pass this filter.
                    allComparisonList.Add(String.Format("({0} > {1} .and. {0} < {2})", fieldName, paramFrom.Identifier, paramUntil.Identifier));
                }
                else if (filter.InputType == FilterInputTypes.Manual)
                {
                    var param = new ReportParameter(reportParamList);
                    param.Identifier = "@param" + reportParamList.Count;
                    param.Prompt = TextToFormula(filter.Caption);

                    param.Source.SourceType = LlDomSourceType.Manual;
                    param.Source.ContentsType = LlDomSourceContentsType.DateTime;

                    param.ControlType = LlDomControlType.InputField;

                    allComparisonList.Add(String.Format("({0} = {1})", fieldName, param.Identifier));
                }
                else
                {
                    // Date filters without groupings support only the Range and Manual input
                    // types.
                    throw new NotImplementedException();
                }
            }
            else
            {
                if (filter.FilterByYear)
                {
                    // CREATE Year parameter control
                    var param = new ReportParameter(reportParamList);
                    param.Identifier = "@param" + reportParamList.Count;
                    param.Prompt = TextToFormula(String.Format("{0} ({1})", LlResources.General_Year, filter.Caption));

                    param.Source.SourceType = LlDomSourceType.Database;
                    param.Source.TableId = filter.Table;
                    param.Source.Field = fieldName;
                    // If no sort descriptor is found, an empty string is stored instead of null.
                    param.Source.SortOrderId = _context.DbStructure.TryFindSortDescriptor(filter.Table, filter.Column, true) ?? string.Empty;

                    param.Source.ContentsType = LlDomSourceContentsType.Number;
                    param.Source.DisplayFormula = String.Format("Year$({0})", fieldName);
                    param.ControlType = LlDomControlType.InputField;

                    allComparisonList.Add(String.Format("(Year({0}) = Year({1}))", fieldName, param.Identifier));
                }

                if (filter.FilterByQuarter)
                {
                    // CREATE Quarter parameter control
                    var param = new ReportParameter(reportParamList);
                    param.Identifier = "@param" + reportParamList.Count;
                    param.Prompt = TextToFormula(String.Format("{0} ({1})", LlResources.General_Quarter, filter.Caption));

                    param.Source.SourceType = LlDomSourceType.ManualList;
                    param.Source.ContentsType = LlDomSourceContentsType.Number;
                    // Shows the stored quarter numbers 1 to 4 as Q1 to Q4.
                    param.Source.DisplayFormula = String.Format("\"Q\" + Str$({0}, 1, 0)", param.Identifier);
                    param.DefaultValues.All = true;
                    param.AllowMultipleValues = true.ToString();
                    for (int i = 1; i <= 4; i++)
                        param.Source.ManualItems.Add(i.ToString());

                    allComparisonList.Add(String.Format("(Quarter({0}) = {1})", fieldName, param.Identifier));
                }

                if (filter.FilterByMonth)
                {
                    // CREATE Month parameter control
                    var param = new ReportParameter(reportParamList);
                    param.Identifier = "@param" + reportParamList.Count;
                    param.Prompt = TextToFormula(String.Format("{0} ({1})", LlResources.General_Month, filter.Caption));

                    param.Source.SourceType = LlDomSourceType.ManualList;
                    param.Source.ContentsType = LlDomSourceContentsType.Number;

                    // The year is fixed and only gives a valid date, so Month$ can produce the
                    // month name for the numbers 1 to 12.
                    param.Source.DisplayFormula = String.Format("Month$(DateYMD(1974, {0}, 1))", param.Identifier);
                    param.DefaultValues.All = true;
                    param.AllowMultipleValues = true.ToString();
                    for (int i = 1; i <= 12; i++)
                        param.Source.ManualItems.Add(i.ToString());

                    allComparisonList.Add(String.Format("(Month({0}) = {1})", fieldName, param.Identifier));
                }
            }

            // The comparisons are joined with .and., so a row must match every grouping that is
            // enabled. If no grouping flag is set, this returns "()".
            return "(" + string.Join(" .and. ", allComparisonList) + ")";
        }
        private string CreateStringFilter(StringFilterDefinition filter, string fieldName, CollectionReportParameters reportParamList)
        {
            var param = new ReportParameter(reportParamList);
            param.Identifier = "@param" + reportParamList.Count;
            param.Prompt = TextToFormula(filter.Caption);
            param.Source.ContentsType = LlDomSourceContentsType.String;

            if (filter.InputType == FilterInputTypes.Datasource_SingleValue || filter.InputType == FilterInputTypes.Datasource_MultiValue)
            {
                param.Source.SourceType = LlDomSourceType.Database;
                param.Source.TableId = filter.Table;
                param.Source.Field = fieldName;

                // This assumes fieldName begins with the table name and a dot, which is how
                // CreateReportParameter builds it. The column part is what remains.
                var columnName = fieldName.Substring(filter.Table.Length + 1);
                // If no ascending sort descriptor exists for the column, the null-conditional
                // yields null, and the sort order becomes two empty quotes, ''.
                param.Source.SortOrderId = String.Format("'{0}'", _context.DbStructure.GetTableWithColumns(filter.Table).SortDescriptors.FirstOrDefault(sd => sd.FieldName == columnName && sd.IsAscending)?.InternalDescriptor);

                if (filter.InputType == FilterInputTypes.Datasource_MultiValue)
                {
                    param.AllowMultipleValues = true.ToString();
                    param.DefaultValues.All = true;
                }

                param.AllowNull = filter.AllowNullValue.ToString();
                // Blank input is accepted exactly when null is accepted, so the two settings stay
                // the same.
                param.AllowBlank = param.AllowNull;
                return GetComparisonWithNullHandling(fieldName, param, filter);
            }
            else
            {
                param.Source.SourceType = LlDomSourceType.Manual;
                param.AllowBlank = filter.AllowNullValue.ToString();
                return GetComparisonWithNullHandling(fieldName, param, filter);
            }
        }

        private string CreateNumericFilter(NumericFilterDefinition filter, string fieldName, CollectionReportParameters reportParamList)
        {
            var filterSuffixFrom = " (" + LlResources.General_Filter_From + ")";
            var filterSuffixUntil = " (" + LlResources.General_Filter_Until + ")";

            if (filter.InputType == FilterInputTypes.Datasource_SingleValue || filter.InputType == FilterInputTypes.Datasource_MultiValue)
            {
                var param = new ReportParameter(reportParamList);
                param.Identifier = "@param" + reportParamList.Count;
                param.Prompt = TextToFormula(filter.Caption);

                param.Source.SourceType = LlDomSourceType.Database;

                if (filter.InputType == FilterInputTypes.Datasource_MultiValue)
                {
                    param.AllowMultipleValues = true.ToString();
                    param.DefaultValues.All = true;
                }

                param.Source.TableId = filter.Table;
                param.Source.Field = fieldName;
                param.AllowNull = filter.AllowNullValue.ToString();

                return GetComparisonWithNullHandling(fieldName, param, filter);
            }
            else if (filter.InputType == FilterInputTypes.Range)
            {
                // CREATE From Parameter
                var paramFrom = new ReportParameter(reportParamList);
                paramFrom.Identifier = "@param" + reportParamList.Count + "_from";
                paramFrom.Prompt = TextToFormula(filter.Caption + filterSuffixFrom);

                // CREATE Until Parameter
                var paramUntil = new ReportParameter(reportParamList);
                // Count - 1 makes the until parameter reuse the index of the from parameter, so
                // both bounds form one pair, for example @param5_from and @param5_to.
                paramUntil.Identifier = "@param" + (reportParamList.Count - 1) + "_to";
                paramUntil.Prompt = TextToFormula(filter.Caption + filterSuffixUntil);

                paramFrom.Source.SourceType = paramUntil.Source.SourceType = LlDomSourceType.Manual;
                paramFrom.Source.ContentsType = paramUntil.Source.ContentsType = LlDomSourceContentsType.Number;
                paramFrom.AllowNull = paramUntil.AllowNull = false.ToString();

                // The comparison is strict on both ends. A value exactly equal to either bound is
                // excluded.
                return String.Format("({0} > {1} .and. {0} < {2})", fieldName, paramFrom.Identifier, paramUntil.Identifier);
            }
            else if (filter.InputType == FilterInputTypes.Manual)
            {
                var param = new ReportParameter(reportParamList);
                param.Identifier = "@param" + reportParamList.Count;
                param.Prompt = TextToFormula(filter.Caption);

                param.Source.SourceType = LlDomSourceType.Manual;
                param.Source.ContentsType = LlDomSourceContentsType.Number;
                param.AllowNull = filter.AllowNullValue.ToString();

                return GetComparisonWithNullHandling(fieldName, param, filter);
            }
            else
            {
                // Numeric filters support only the data source, Range and Manual input types.
                throw new NotImplementedException();
            }
        }
        /// <summary>
        /// This is an internal method not intended to be used by any user code. It can be modified or removed at any time without prior notice. 
        /// </summary>
        public string CreateReportParameter(AutoFilterDefinition filter, CollectionReportParameters reportParamList)
        {
            // The full field name, Table.Column, is what CreateStringFilter later splits to find
            // the column name.
            var fieldName = filter.Table + "." + filter.Column;
            if (filter is DateTimeFilterDefinition)
            {
                return CreateDateTimeFilters((DateTimeFilterDefinition)filter, fieldName, reportParamList);
            }
            else if (filter is StringFilterDefinition)
            {
                return CreateStringFilter((StringFilterDefinition)filter, fieldName, reportParamList);
            }
            else if (filter is NumericFilterDefinition)
            {
                return CreateNumericFilter((NumericFilterDefinition)filter, fieldName, reportParamList);
            }
            else if (filter is BooleanFilterDefinition)
            {
                var param = new ReportParameter(reportParamList);
                param.Identifier = "@param" + reportParamList.Count;
                param.Prompt = TextToFormula(filter.Caption);

                param.ControlType = LlDomControlType.CheckBox;

                param.Source.ContentsType = LlDomSourceContentsType.Boolean;
                param.AllowNull = filter.AllowNullValue.ToString();

                return GetComparisonWithNullHandling(fieldName, param, filter);
            }
            else
            {
                throw new NotImplementedException("Cannot create report parameter for unknown AutoFilterType: " + filter.GetType().Name);
            }
        }

        private string GetComparisonWithNullHandling(string fieldName, ReportParameter param, AutoFilterDefinition filter)
        {
            // Multi-value parameters and filters without null support always get a plain equality
            // test. The blank and null branches below apply only to single-value filters that
            // allow null.
            if (!filter.AllowNullValue || param.AllowMultipleValues == true.ToString())
            {
                return string.Format("({0} = {1})", fieldName, param.Identifier);
            }
            else if (param.Source.ContentsType == LlDomSourceContentsType.String && param.Source.SourceType == LlDomSourceType.Manual)
            {
                // Allow Blank
                return string.Format("({0} = {1} OR (LEN({1}) = 0 AND IsNull({0})))", fieldName, param.Identifier);
            }
            else
            {
                // Allow Null
                return string.Format("({0} = {1} OR (IsNull({0}) AND IsNull({1})))", fieldName, param.Identifier);
            }
        }
    }
}
