/*
 * Static helpers for the viewer markup: building param elements, turning app-relative URLs into
 * absolute ones from the current request, and checking GUID-formatted strings.
 */
using System;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Mvc;

namespace evrilix.ListLabel23.Web
{
  internal static class WebHelper
  {
    public static string ParamMaker(string name, string value)
    {
      var builder = new TagBuilder("param");
      builder.MergeAttribute("name", name);
      builder.MergeAttribute("value", value);

      // TagBuilder encodes the attribute values, and the tag is rendered self-closing.
      return builder.ToString(TagRenderMode.SelfClosing);
    }

    public static string GetAbsoluteUrl(HttpContextBase httpContext, string fileUrl)
    {
      var url = httpContext.Request.Url;
      UrlHelper urlHelper = new UrlHelper(httpContext.Request.RequestContext);
      // Content resolves a "~/" path against the application root; the trailing slash of the
      // server address is trimmed so the joined URL has a single slash.
      var relativeUrl = urlHelper.Content(fileUrl);
      return (WebHelper.GetServerAdress(httpContext).TrimEnd('/') + relativeUrl);
    }

    public static string GetServerAdress(HttpContextBase context, bool includeVirtualDirectory = false)
    {
      var url = context.Request.Url;

      if (includeVirtualDirectory) {
        return url.GetLeftPart(UriPartial.Authority) + context.Request.ApplicationPath.TrimEnd('/') + "/";
      }
      else {
        return string.Format("{0}://{1}{2}/", url.Scheme, url.Host, url.Port == 80 ? string.Empty : ":" + url.Port);
      }
    }

    private static Regex _validGuid;

    private static Regex ValidGuid {
      get {
        if (_validGuid == null) {
          // Matches hyphenated 8-4-4-4-12 hex groups in either case, without braces; it is built
          // on first use.
          _validGuid = new Regex(@"^[a-f0-9]{8}-[a-f0-9]{4}-[a-f0-9]{4}-[a-f0-9]{4}-[a-f0-9]{12}$", RegexOptions.IgnoreCase);
        }

        return _validGuid;
      }
    }

    public static bool IsValidGuid(string guid)
    {
      // Null or empty input is rejected before the regex is consulted.
      if (string.IsNullOrEmpty(guid)) {
        return false;
      }

      return ValidGuid.IsMatch(guid);
    }
  }
}
