namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using evrilix.ListLabel23.Dom;

    /* Keep in mind: Designed to be an internal extension class for ListLabel.Dom.
     * Initial intention was to put missing methods.
     */
#pragma warning disable SA1649 // File name should match first type name

    internal static class ListLabelDomExtensions
    {
        /// <summary>
        /// Applies line wrapping with forcing enabled, then returns the same field so calls can be
        /// chained.
        /// </summary>
        public static TableFieldText WithDefaults(this TableFieldText field)
        {
            field.Wrapping.Line = "1";
            field.Wrapping.Force = "True";
            return field;
        }
    }
}
