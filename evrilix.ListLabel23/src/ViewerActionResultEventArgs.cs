/*
 * Converts a viewer action notification into a managed action value and a dictionary of its
 * parameters, parsed from native key=value strings.
 */
using System;
using System.Collections.Generic;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
    public class ViewerActionResultEventArgs : EventArgs
    {
        /// <summary>
        /// Action that was performed
        /// </summary>
        public LlViewerAction Action { get; private set; }

        /// <summary>
        /// Action-specific parameters
        /// </summary>
        public Dictionary<string, string> Parameters { get; private set; }

        internal ViewerActionResultEventArgs(LsNtfyAction item)
        {
            // Codes 0 to 3 map to the four actions; any other code matches no case and leaves
            // Action at the enum's default value.
            switch (item.Action)
            {
                case 0:
                    Action = LlViewerAction.PrintPagerange;
                    break;
                case 1:
                    Action = LlViewerAction.Fax;
                    break;
                case 2:
                    Action = LlViewerAction.SendTo;
                    break;
                case 3:
                    Action = LlViewerAction.SaveAs;
                    break;
            }
            
            Parameters = new Dictionary<string, string>();
            using (var wrapper = new NativeVariantWrapper(item.ParameterList))
            {
                var parameters = wrapper.Object as object[];
                foreach (var element in parameters)
                {
                    // Splits at the first '=' only, so a=b=c gives key a and value b=c; elements
                    // with no '=' are skipped, and a repeated key makes Dictionary.Add throw.
                    var keyValue = element.ToString().Split(new char[] { '=' }, 2);
                    if (keyValue.Length == 2)
                        Parameters.Add(keyValue[0], keyValue[1]);
                }
            }

        }

        private ViewerActionResultEventArgs()
        {
        }
    }
}
