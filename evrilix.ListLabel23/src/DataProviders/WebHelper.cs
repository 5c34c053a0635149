/*
 * Sends an HTTP GET with optional credentials and a timeout in seconds, and returns a reader over
 * the response body that the caller must dispose.
 */
namespace evrilix.ListLabel23.DataProviders
{
  using System.IO;
  using System.Net;

  internal static class WebHelper
  {
    public static StreamReader DoWebRequest(string url, int timeout, string username, string password, string domain)
    {
      var req = WebRequest.Create(url) as HttpWebRequest;
      if (!string.IsNullOrEmpty(username))
      {
        req.Credentials = new NetworkCredential(username, password ?? string.Empty, domain);
      }
      req.Method = "GET";
      // The timeout covers connecting and reading; zero or a negative value becomes -1, which
      // means no timeout.
      req.Timeout = req.ReadWriteTimeout = timeout > 0 ? timeout * 1000 : -1;

      return new StreamReader((req.GetResponse() as HttpWebResponse).GetResponseStream());
    }
  }
}
