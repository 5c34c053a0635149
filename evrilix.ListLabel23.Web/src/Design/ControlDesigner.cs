/*
 * Three design-time designers each remove a fixed set of inherited style and theming properties
 * from the property grid, after the base filtering has run. They differ only in what they remove:
 * the first keeps BackColor, the second removes it, and the third also removes Width and Height.
 */
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Web.UI.Design;

namespace evrilix.ListLabel23.Web.Design
{
    internal class AjaxViewerControlDesigner : ControlDesigner
    {
        protected override void PostFilterProperties(IDictionary properties)
        {
            Trace.WriteLine("PostFilterProperties");
            // The base filtering runs first, so the removals below apply to the dictionary it
            // leaves.
            base.PostFilterProperties(properties);

            // BackColor is not listed here, so it stays editable for AjaxViewer, which sets its
            // own default color.
            List<string> excludedProperties = new List<string>();
            excludedProperties.Add("ForeColor");
            excludedProperties.Add("BorderStyle");
            excludedProperties.Add("BorderWidth");
            excludedProperties.Add("BorderColor"); 
            excludedProperties.Add("Font");
            excludedProperties.Add("CssClass");
            excludedProperties.Add("SkinID");
            excludedProperties.Add("EnableTheming");
            excludedProperties.Add("ToolTip");

            foreach (string propToRemove in excludedProperties)
            {
                // IDictionary.Remove leaves the dictionary unchanged and throws nothing when a
                // name is absent.
                properties.Remove(propToRemove);
            }
        }
    }

    internal class DesignerControlControlDesigner : ControlDesigner
    {
        protected override void PostFilterProperties(IDictionary properties)
        {
            Trace.WriteLine("PostFilterProperties");
            base.PostFilterProperties(properties);

            foreach (string propToRemove in new List<string> { "ForeColor", "BorderStyle", "BorderWidth", "BorderColor", "BackColor", "Font", "CssClass", "SkinID", "EnableTheming", "ToolTip" })
            {
                properties.Remove(propToRemove);
            }
        }
    }

    internal class Html5ViewerControlDesigner : ControlDesigner
    {
        protected override void PostFilterProperties(IDictionary properties)
        {
            Trace.WriteLine("PostFilterProperties");
            base.PostFilterProperties(properties);

            // This list adds Width and Height to the previous designer's list, so neither can be
            // edited here.
            foreach (string propToRemove in new List<string> { "ForeColor", "BorderStyle", "BorderWidth", "BorderColor", "BackColor", "Font", "CssClass", "SkinID", "EnableTheming", "ToolTip", "Width", "Height" })
            {
                properties.Remove(propToRemove);
            }
        }
    }
}
