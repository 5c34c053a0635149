namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Linq;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using evrilix.ListLabel23.AdhocDesign.Properties;

    /// <summary>
    /// Display texts and languages for the ad-hoc designer.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class AdhocDesignerLocalization
    {
        /// <summary>
        /// The engine language named like the culture's language, e.g. de-DE gives German; unknown
        /// languages give <see cref="LlLanguage.Default"/>.
        /// </summary>
        public static LlLanguage GetLlLanguageFromCulture(CultureInfo culture)
        {
            var neutral = culture.IsNeutralCulture ? culture : culture.Parent;
            return Enum.TryParse(neutral.EnglishName, out LlLanguage result) ? result : LlLanguage.Default;
        }

        public static string GetAggregateFunctionName(AggregateFunctions function)
        {
            switch (function)
            {
                case AggregateFunctions.Avg: return Resources.Function_Average;
                case AggregateFunctions.Count: return Resources.Function_Count;
                case AggregateFunctions.Maximum: return Resources.Function_Max;
                case AggregateFunctions.Median: return Resources.Function_Median;
                case AggregateFunctions.Minimum: return Resources.Function_Min;
                case AggregateFunctions.StdDeviation: return Resources.Function_StdDeviation;
                case AggregateFunctions.Sum: return Resources.Function_Sum;
                case AggregateFunctions.Variance: return Resources.Function_Variance;
            }

            return function.ToString();
        }

        /// <summary>
        /// The part of the internal name before its first dot, e.g. "SimpleTableLayout".
        /// </summary>
        public static string GetDesignSchemeDisplayName(string internalName)
        {
            return internalName.Split('.')[0];
        }

        /// <summary>
        /// The groupings of a chart's X axis as "value|display name".
        /// </summary>
        public static string[] GetXAxisGroupingFunctions()
        {
            return Enum.GetValues(typeof(GroupingFunctions)).Cast<GroupingFunctions>()
                .Select(g => (int)g + "|" + Resources.ResourceManager.GetString("GroupFunction_" + g, Resources.Culture)).ToArray();
        }
    }
}
