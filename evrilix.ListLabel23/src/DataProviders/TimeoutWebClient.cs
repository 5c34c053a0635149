/*
 * A WebClient that gives each request a timeout in seconds and gzip/deflate decompression, and
 * records the file name sent in a response's Content-Disposition header. FileName keeps its
 * earlier value when a response has no such name.
 */
namespace evrilix.ListLabel23.DataProviders
{
  using System;
  using System.Net;
  using System.ComponentModel;

  [ToolboxItem(false)]
  [DesignerCategory("")]
  public class TimeoutWebClient : WebClient
  {
    public string FileName { get; private set; }

    /// <summary>
    /// Seconds, 10 by default; GetWebRequest multiplies the value by 1000 for the request's
    /// millisecond timeout.
    /// </summary>
    private int _timeout = 10;

    public TimeoutWebClient()
    {
    }

    public TimeoutWebClient(int requestTimeout)
    {
      _timeout = requestTimeout;
    }

    protected override WebRequest GetWebRequest(Uri uri)
    {
      HttpWebRequest req = base.GetWebRequest(uri) as HttpWebRequest;
      req.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
      req.Timeout = _timeout*1000;
      return req;
    }

    protected override System.Net.WebResponse GetWebResponse(System.Net.WebRequest request)
    {
      WebResponse res = base.GetWebResponse(request);
      var cd = ((HttpWebResponse) res).Headers["Content-Disposition"];
      if (!string.IsNullOrEmpty(cd))
      {
        // Takes the value after "filename=", either a quoted string or text up to the next ";". For `attachment;
        // filename="report.csv"` this gives `"report.csv"`, and the quotes are removed below.
        var match = System.Text.RegularExpressions.Regex.Match(cd, @"filename=(""[^""]*""|[^;]*)");
        if (match.Success)
          FileName = match.Groups[1].Value.Trim();

        // Characters that are invalid in file or path names are stripped from the parsed name, so
        // FileName can be used as a file name.
        var invalidChars = new string(System.IO.Path.GetInvalidFileNameChars()) + new string(System.IO.Path.GetInvalidPathChars());
        System.Text.RegularExpressions.Regex re = new System.Text.RegularExpressions.Regex(
          string.Format("[{0}]", System.Text.RegularExpressions.Regex.Escape(invalidChars)));
        if (match.Success)
          FileName = re.Replace(FileName, string.Empty);
      }
      return res;
    }
  }
}
