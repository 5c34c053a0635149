using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace evrilix.ListLabel23.Web
{
  /// <summary>
  /// This control integrates the List & Label viewer to Web.Forms pages.
  /// </summary>
  [
      Obsolete("This control has been replaced with the new Html5Viewer control that supports all browsers and operating systems."),
      DefaultProperty("FileURL"),
      ToolboxData("<{0}:ListLabelWebViewer runat=server></{0}:ListLabelWebViewer>")
  ]
  public class ListLabelWebViewer : WebControl
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="ListLabelWebViewer"/> class.
    /// </summary>
    public ListLabelWebViewer()
    {
      if (ViewState["IsInit"] == null)
      {
        ViewState["FileURL"] = "";
        ViewState["CabFileURL"] = "cmll23v.cab";
        ViewState["CabFileVersion"] = "23,0,0,0";
        ViewState["ActiveXNotSupportedText"] = "<p>ActiveX support disabled. Unable to show plugin...</p>";
        ViewState["ToolBarEnabled"] = true;
        ViewState["Width"] = (Unit)400;
        ViewState["Height"] = (Unit)300;
        ViewState["IsInit"] = true;
        ViewState["ShowThumbnails"] = true;
        ViewState["AsyncDownload"] = true;
      }
    }

    /// <summary>
    /// URL to a List &amp; Label file (*.LL).
    /// </summary>
    [Category("Viewer")]
    [DefaultValue("")]
    [PersistenceMode(PersistenceMode.Attribute)]
    [Description("URL to a List & Label file (*.LL)")]
    public string FileURL
    {
      get { return (string) ViewState["FileURL"]; }
      set { ViewState["FileURL"] = value; }
    }

    /// <summary>
    /// URL to the Viewer CAB file.
    /// </summary>
    [Category("Viewer")]
    [DefaultValue("cmll23v.cab")]
    [PersistenceMode(PersistenceMode.Attribute)]
    [Description("URL to the Viewer CAB file")]
    public string CabFileURL
    {
      get { return (string) ViewState["CabFileURL"]; }
      set { ViewState["CabFileURL"] = value; }
    }

    /// <summary>
    /// Version of the Viewer CAB file.
    /// </summary>
    [Category("Viewer")]
    [DefaultValue("23,0,0,0")]
    [PersistenceMode(PersistenceMode.Attribute)]
    [Description("Version of the Viewer CAB file")]
    public string CabFileVersion
    {
      get { return (string) ViewState["CabFileVersion"]; }
      set { ViewState["CabFileVersion"] = value; }
    }

    /// <summary>
    /// Text showed in the browser if ActiveX support is disabled.
    /// </summary>
    [Category("Viewer")]
    [DefaultValue("<p>It seems as if you have ActiveX support disabled in your Browser's security page.</p>")]
    [PersistenceMode(PersistenceMode.Attribute)]
    [Description("Text showed in the browser if ActiveX support is disabled")]
    public string ActiveXNotSupportedText
    {
      get { return (string) ViewState["ActiveXNotSupportedText"]; }
      set { ViewState["ActiveXNotSupportedText"] = value; }
    }

    /// <summary>
    /// If true asynchonous downloading of LL Print Preview files is used.
    /// </summary>
    [Category("Viewer")]
    [DefaultValue(true)]
    [PersistenceMode(PersistenceMode.Attribute)]
    public bool AsyncDownload
    {
      get { return (bool)ViewState["AsyncDownload"]; }
      set { ViewState["AsyncDownload"] = value; }
    }

    /// <summary>
    /// Gets or sets the width of the web viewer control.
    /// </summary>
    [Category("Appearance")]
    [DefaultValue("400")]
    [PersistenceMode(PersistenceMode.Attribute)]
    public override Unit Width
    {
      get { return (Unit)ViewState["Width"]; }
      set { ViewState["Width"] = value; }
    }

    /// <summary>
    /// Gets or sets the height of the web viewer control.
    /// </summary>
    [Category("Appearance")]
    [DefaultValue("300")]
    [PersistenceMode(PersistenceMode.Attribute)]
    public override Unit Height
    {
      get { return (Unit)ViewState["Height"]; }
      set { ViewState["Height"] = value; }
    }

    /// <summary>
    /// If true the built-in toolbar is show.
    /// </summary>
    [Category("Appearance")]
    [DefaultValue(true)]
    [PersistenceMode(PersistenceMode.Attribute)]
    public bool ToolBarEnabled
    {
      get { return (bool)ViewState["ToolBarEnabled"]; }
      set { ViewState["ToolBarEnabled"] = value; }
    }

    /// <summary>
    /// If true page thumbnails are show in the built-in toolbar.
    /// </summary>
    [Category("Appearance")]
    [DefaultValue(true)]
    [PersistenceMode(PersistenceMode.Attribute)]
    public bool ShowThumbnails
    {
      get { return (bool)ViewState["ShowThumbnails"]; }
      set { ViewState["ShowThumbnails"] = value; }
    }

    /// <summary>
    /// Writes the embedding html code for Internet Explorer or other browsers into the web page
    /// </summary>
    /// <param name="writer">The HtmlTextWriter</param>
    protected override void Render(HtmlTextWriter writer)
    {
      string html = string.Empty;
      if (this.Page.Request.Browser.Browser.ToUpper().IndexOf("IE") >= 0 || System.Text.RegularExpressions.Regex.IsMatch(this.Page.Request.UserAgent ?? string.Empty, "Trident/7.*rv:11")) // Compatibility with IE11
      {
        html += "<object \n";
        html += " id=\"" + this.ID + "\"\n";
        html += " name=\"" + this.ID + "\"\n";
        html += " classid=\"CLSID:28EBE213-E7C7-11D0-B183-0040E994B58E\"\n";
        html += " codebase=\"" + CabFileURL + "#version=" + CabFileVersion + "\"\n";
        html += " border=\"" + BorderWidth + "\"\n";
        html += " width=\"" + Width + "\"\n";
        html += " height=\"" + Height + "\"\n";
        html += " class=\"" + CssClass + "\"\n";
        html += ">\n";
        html += "\n";
        html += " <param name=\"FileURL\" value=\"" + FileURL + "\">\n";
        html += " <param name=\"ShowExitButton\" value=\"False\">\n";
        html += " <param name=\"ToolbarEnabled\" value=\"" + (ToolBarEnabled ? "True" : "False") + "\">\n";
        html += " <param name=\"AsyncDownload\" value=\"" + (AsyncDownload ? "True" : "False") + "\">\n";
        html += " <param name=\"ShowThumbnails\" value=\"" + (ShowThumbnails ? "True" : "False") + "\">\n";
        html += " <param name=\"Enabled\" value=\"" + (Enabled ? "True" : "False") + "\">\n";
        html += "</object>\n";
      }
      else
      {
        html = "<embed id=\"" + this.ID + "\" name=\"" + this.ID + "\" class=\"" + CssClass + "\" style=\"height:" + Height + ";width:" + Width + "\" src=\"" + FileURL + "\" type=\"application/ll\">";
      }
      writer.Write(html);
    }
  }
}
