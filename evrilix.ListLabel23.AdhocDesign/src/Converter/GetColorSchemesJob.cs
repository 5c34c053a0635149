/*
 * Fetches the color scheme lists on the processor thread; Result stays null if the lookup throws,
 * and no timeout applies.
 */
using System;
using evrilix.ListLabel23.AdhocDesign.Designs;

namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    internal class GetColorSchemesJob : AdhocProcessorJob
    {
        public Tuple<string[], string[], string[]> Result { get; private set; }

        public override void Execute(ListLabel ll)
        {
            Result = DesignHelper.GetLlColorSchemes(ll.Core);
        }
    }
}
