using System;
using System.Web;
using System.Web.Mvc;

namespace evrilix.ListLabel23.Web
{
  public static class PreviewControlMVC
  {
    /// <summary>
    /// Renders the <see cref="ListLabelWebViewer"/> as an &lt;object&gt; element, suitable for Internet Explorer browsers.
    /// </summary>
    /// <param name="html">Supported by this extension method.</param>
    /// <param name="viewerOptions">The viewer options object to use to render the generated viewer that can be shared between ASP.NET Core and .NET Framework MVC projects.</param>
    /// <returns>A <see cref="MvcHtmlString"/> instance with markup for the Web Viewer or preview image, if the browser detected is not Internet Explorer.</returns>
    /// <remarks>This overload differs from the RTM version in so far as it includes support for Internet Explorer 11, which sends an agent string that is unrecognized
    /// by the built-in browser detection, which only supports Internet Explorer 10 and Internet Explorer 7 for compatibility.</remarks>
    [Obsolete("This control has been replaced with the new Html5Viewer control that supports all browsers and operating systems.")]
    public static MvcHtmlString ListLabelMvcWebViewer(this HtmlHelper html, ViewerOptions viewerOptions)
    {
      if (html.ViewContext.HttpContext.Request.Browser.ActiveXControls ||  System.Text.RegularExpressions.Regex.IsMatch(html.ViewContext.HttpContext.Request.UserAgent ?? string.Empty, "Trident/7.*rv:11")){
        // TagBuilder for the OBJECT
        TagBuilder objBuilder = new TagBuilder("object");
        objBuilder.GenerateId("ListLabelViewer");
        objBuilder.MergeAttribute("name", objBuilder.Attributes["id"]);
        objBuilder.MergeAttribute("classid", "CLSID:28EBE213-E7C7-11D0-B183-0040E994B58E");

        var codeBase = "http://downloads.example/viewer/cmll23v.cab#version=23,0,0,0";
        objBuilder.MergeAttribute("codebase", string.IsNullOrEmpty(viewerOptions.CodeBase) ? codeBase : viewerOptions.CodeBase);
        objBuilder.MergeAttribute("border", viewerOptions.Border);
        objBuilder.MergeAttribute("width", viewerOptions.Width);
        objBuilder.MergeAttribute("height", viewerOptions.Height);
        objBuilder.AddCssClass(viewerOptions.CssClass);
        
        objBuilder.InnerHtml =
        WebHelper.ParamMaker("FileURL", VirtualPathUtility.ToAbsolute(viewerOptions.FileUrl)) + 
        WebHelper.ParamMaker("ShowExitButton", viewerOptions.ShowExitButton.ToString()) +
        WebHelper.ParamMaker("ToolbarEnabled", viewerOptions.ToolbarEnabled.ToString()) +
        WebHelper.ParamMaker("AsyncDownload", viewerOptions.AsyncDownload.ToString()) +
        WebHelper.ParamMaker("ShowThumbnails", viewerOptions.ShowThumbnails.ToString()) +
        WebHelper.ParamMaker("Enabled", viewerOptions.Enabled.ToString());
        
        return MvcHtmlString.Create(objBuilder.ToString(TagRenderMode.Normal));
      }
      else {
        // TagBuilder for the EMBED tag suitable for other browsers
        TagBuilder embedBuilder = new TagBuilder("embed");
        embedBuilder.GenerateId("ListLabelViewer");
        embedBuilder.MergeAttribute("name", embedBuilder.Attributes["id"]);
        embedBuilder.AddCssClass(viewerOptions.CssClass);
        embedBuilder.MergeAttribute("style", string.Format("height:{0};width:{1};", viewerOptions.Height, viewerOptions.Width));
        embedBuilder.MergeAttribute("src", WebHelper.GetAbsoluteUrl(html.ViewContext.HttpContext, viewerOptions.FileUrl));
        embedBuilder.MergeAttribute("type", "application/ll");

        return MvcHtmlString.Create(embedBuilder.ToString(TagRenderMode.SelfClosing));
      }
    }

    #region Private Methods
    private static PreviewFile GetPreviewFile(string fileUrl, string tempFile )
    {

      try
      {
        System.Net.WebClient wc = new System.Net.WebClient();
        wc.DownloadFile(new Uri(fileUrl), tempFile);
        return new PreviewFile(tempFile, true);
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine("GetPreviewFile : " + fileUrl + " failed : " + ex.Message);
        throw;
      }
    }
    #endregion
  }
}
