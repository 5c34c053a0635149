/*
 * Renders the HTML5 report viewer into an ASP.NET page. The report name is kept in ViewState, and
 * the viewer options live in a field that page markup can fill as an inner property. At render
 * time both values go to Html5ViewerRenderer together with the current HTTP context, and the
 * resulting markup is written out. In design mode only placeholder text is emitted.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using evrilix.ListLabel23.Web.Design;
using evrilix.ListLabel23;

namespace evrilix.ListLabel23.Web
{
    [ToolboxData("<{0}:Html5ViewerControl runat=server></{0}:Html5ViewerControl>")]
    [Designer(typeof(Html5ViewerControlDesigner))]
    [DesignerCategory("Component")]
    [ToolboxBitmap(typeof(Html5ViewerControl), "evrilix.ListLabel23.Web.DesignerControl.bmp")]
    [Description("HTML5 viewer control")]
    [DefaultProperty("ReportName")]
    public class Html5ViewerControl : WebControl
    {
        /// <summary>
        /// Gets or sets the report that shall be rendered.
        /// </summary>
        [Browsable(true)]
        [Bindable(true)]
        [DefaultValue("")]
        [Description("Report name required for OnListLabelRequest")]
        public string ReportName
        {
            // When no name was stored, an empty string is returned instead of null.
            get { return (string)ViewState["ReportName"] ?? string.Empty; }
            set { ViewState["ReportName"] = value; }
        }

        /// <summary>
        /// Gets or sets the options for the viewer control
        /// </summary>
        [Browsable(true)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
        [Description("Viewer options")]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        private Html5ViewerOptions _options = new Html5ViewerOptions();
        /// <summary>
        /// Unlike ReportName, the options are held in a field rather than ViewState, so each new
        /// control instance starts with default options unless markup or code sets them.
        /// </summary>
        public Html5ViewerOptions Options
        {
            get
            {
                return _options;
            }
            set
            {
                _options = value;
            }
        }

        /// <summary>
        /// Contains logic for rendering the Html5Viewer Control.
        /// </summary>
        /// <param name="output"></param>
        protected override void RenderContents(HtmlTextWriter output)
        {
            // The designer surface shows only a label, so no renderer or HTTP context is used
            // there.
            if (DesignMode)
            {
                output.Write("evrilix List & Label Html5Viewer Control");
                return;
            }

            // A new renderer is built on each render from the current ReportName and Options, so
            // changes made before rendering take effect.
            Html5ViewerRenderer v = new Html5ViewerRenderer(ReportName, Options);
            output.Write(v.Render(new HttpContextWrapper(Context)));
        }
    }
}
