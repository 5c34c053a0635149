/*
 * Shared HTTP helpers for the BigQuery and spreadsheet providers. GetAuthToken trades a refresh
 * token for an access token through GetPostResult. GetLlExceptionForWebException turns failed web
 * calls into ListLabelException, taking the message from the error body when there is one.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using LitJson;

namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// Helper for the Google BigQuery and spreadsheets data provider.
    /// </summary>
    internal static class GoogleDataProviderHelper
    {
        internal static string GetAuthToken(string refreshToken, string clientID, string clientSecret)
        {
            string url = "https://accounts.google.com/o/oauth2/token";
            // The values are trimmed and then joined into a form-encoded body as they are, with no
            // further encoding.
            string data = "grant_type=refresh_token&client_id=" + clientID.Trim() + "&client_secret=" + clientSecret.Trim() + "&refresh_token=" + refreshToken.Trim();

            var responseString = GetPostResult(url, data, "application/x-www-form-urlencoded");
            var json = JsonMapper.ToObject(responseString);
            return json["access_token"].ToString();
        }

        internal static string GetPostResult(string url, string data, string contentType)
        {
            var request = WebRequest.Create(new Uri(url));
            request.Method = "POST";
            request.ContentType = contentType;
            // The body is encoded as ASCII. ContentLength is set from the encoded bytes, so it
            // must be set before the request stream is opened.
            var encoding = new ASCIIEncoding();
            var requestByteArray = encoding.GetBytes(data);
            request.ContentLength = requestByteArray.Length;
            using (Stream dataStream = request.GetRequestStream())
            {
                dataStream.Write(requestByteArray, 0, requestByteArray.Length);
            }
            // The whole response body is read into a string. The caller parses it, for example as
            // JSON for the token or query result.
            using (var reader = new StreamReader(((HttpWebResponse)request.GetResponse()).GetResponseStream()))
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>
        /// Gets the LL exception for a web exception.
        /// </summary>
        /// <param name="exception">The exception.</param>
        /// <param name="handleJson">Whether to handle the exception message as json.</param>
        /// <returns>ListLabelException with message.</returns>
        internal static ListLabelException GetLlExceptionForWebException(WebException exception, bool handleJson)
        {
            // When the server sent a response, its body becomes the message; with no response, the
            // exception's own text is used.
            string message = exception.Response != null ? new StreamReader(exception.Response.GetResponseStream()).ReadToEnd() : exception.Message;
            // In JSON mode, the message shown is the body's error.message. Without a response
            // body, the exception's text is used even in JSON mode.
            if (handleJson && exception.Response != null)
            {
                var json = JsonMapper.ToObject(message);
                return new ListLabelException(json["error"]["message"].ToString(), exception);
            }
            else
            {
                return new ListLabelException(message, exception);
            }
        }
    }
}
