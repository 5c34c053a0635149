/*
 * Sends GET and POST requests and wraps each outcome, including HTTP errors and failures without a
 * response, in a SelratecHttpResponse instead of throwing. Relative URLs are resolved against
 * ConnectionIp and ControllerName. Every request is built by CreateWebRequest, which attaches the
 * shared cookie container, the read timeout, Windows credentials and any proxy. A static lock
 * serializes request execution across all instances, so only one Get or Post runs at a time in the
 * process. The constructor also widens the process-wide TLS protocol set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;
using evrilix.ListLabel23.Web.WebDesigner.Server;
using Newtonsoft.Json;

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SelratecHttpClient
    {
        /// <summary>
        /// One container is shared by every request from this instance, so cookies set by the
        /// server are sent back on later calls.
        /// </summary>
        private readonly CookieContainer _cookieContainer;
        private string _contentType;
        private int _writeTimeoutMilliSeconds;
        private string _connectionIp;
        private string _controllerName;

        public int WriteTimeoutMilliSeconds
        {
            get => _writeTimeoutMilliSeconds;
            set => _writeTimeoutMilliSeconds = value;
        }

        public TimeSpan ReadTimeout { get; set; }

        public string ContentType
        {
            get => _contentType;
            set => _contentType = value;
        }

        public string ConnectionIp
        {
            get => _connectionIp;
            set => _connectionIp = value;
        }

        public string ControllerName
        {
            get => _controllerName;
            set => _controllerName = value;
        }

        public IWebProxy Proxy { get; set; }

        public WebDesignerAuthenticationModes AuthenticationMode { get; set; }

        public string DesignerInstanceID { get; set; }

        /// <summary>
        /// This property is static, so it applies to GET requests from every instance.
        /// </summary>
        public static bool DisableHttpCompression { get; set; }

        #region Constructor

        public SelratecHttpClient()
        {
            // Adds TLS protocols to ServicePointManager, which affects all HTTP connections in the
            // process, not only this client's.
            TryEnableModernTlsSupport();
            _contentType = "application/x-www-form-urlencoded; charset=utf-8";
            // 300000 ms is five minutes for writing form POST bodies; the ReadTimeout of 100
            // seconds becomes each request's timeout.
            _writeTimeoutMilliSeconds = 300000;
            _cookieContainer = new CookieContainer();
            ReadTimeout = TimeSpan.FromSeconds(100);
        }

        #endregion

        public void AddCookie(Cookie cookie)
        {
            _cookieContainer.Add(cookie);
        }

        public SelratecHttpResponse Get(params string[] url)
        {
            // The segments are joined by UriCombine; a result that is still relative is resolved
            // by the string overload.
            string absoluteUrl = UriCombine.Combine(url);
            return Get(absoluteUrl);
        }

        /// <summary>
        /// Static: one lock for all instances, held for the whole request and the reading of its
        /// response.
        /// </summary>
        private static readonly object _lock = new object();

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public SelratecHttpResponse Get(string url)
        {
            if (!Uri.IsWellFormedUriString(url, UriKind.Absolute))
            {
                // Example: a relative 'List' becomes ConnectionIp, ControllerName and 'List'
                // joined by UriCombine; absolute URLs pass through unchanged.
                url = UriCombine.Combine(_connectionIp, ControllerName, url);
            }

            Trace.TraceInformation("GET: " + url);

            var request = CreateWebRequest(url);
            request.Method = "GET";

            if (DisableHttpCompression)
            {
                request.AutomaticDecompression = DecompressionMethods.None;
                // Asks the server for an uncompressed body so nothing needs decoding.
                request.Headers.Set(HttpRequestHeader.AcceptEncoding, "identity");
            }
            else
            {
                // Gzip and deflate bodies are decompressed before they are read.
                request.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
            }

            try
            {
                lock (_lock)
                {
                    using (var httpWebResponse = (HttpWebResponse)request.GetResponse())
                    {
                        using (var responseStream = httpWebResponse.GetResponseStream())
                        {
                            // Only an exact 'application/octet-stream' header yields a byte[]
                            // result; any other value, including one with parameters, is read as
                            // text.
                            if (httpWebResponse.GetResponseHeader("Content-Type") == "application/octet-stream")
                            {
                                using (var memoryStream = new MemoryStream())
                                {
                                    responseStream.CopyTo(memoryStream);
                                    return new SelratecHttpResponse(httpWebResponse, memoryStream.ToArray());
                                }
                            }   
                            // StreamReader detects the encoding from a byte order mark and
                            // otherwise uses UTF-8.
                            using (var responseReader = new StreamReader(responseStream))
                            {   
                                    return new SelratecHttpResponse(httpWebResponse, responseReader.ReadToEnd());
                            }
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                // Non-success HTTP statuses arrive as a WebException that carries a response; its
                // body is read as text, so even binary error bodies become strings.
                if (ex.Response is HttpWebResponse)
                {
                    return ReadHttpResponse((HttpWebResponse)ex.Response);
                }

                // Without an HTTP response, a timeout maps to 408 and any other failure, such as a
                // connection error, maps to 500.
                if (ex.Status == WebExceptionStatus.Timeout)
                {
                    return new SelratecHttpResponse(HttpStatusCode.RequestTimeout);
                }

                return new SelratecHttpResponse(HttpStatusCode.InternalServerError);
            }
        }

        public SelratecHttpResponse PostAsJson(object postData, params string[] url)
        {
            string absoluteUrl = UriCombine.Combine(url);
            string postDataStr = JsonConvert.SerializeObject(postData);

            return Post(postDataStr, absoluteUrl, true);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        public SelratecHttpResponse Post(string postData, string url, bool postDataIsJson = false)
        {
            if (!Uri.IsWellFormedUriString(url, UriKind.Absolute))
            {
                url = UriCombine.Combine(_connectionIp, ControllerName, url);
            }

            Trace.TraceInformation("POST: " + url);

            var request = CreateWebRequest(url);

            request.Method = "POST";

            // The length is computed from UTF-8 bytes. The JSON path writes the same text through
            // a StreamWriter, whose default UTF-8 encoding writes no byte order mark, so the bytes
            // sent still match ContentLength.
            var data = Encoding.UTF8.GetBytes(postData);

            request.ContentLength = data.Length;

            if (postDataIsJson)
            {
                request.ContentType = "text/json";
            }
            else
            {
                request.ContentType = "application/x-www-form-urlencoded; charset=utf-8";
            }

            try
            {
                // The request body is written and the response read while holding the static lock.
                lock (_lock)
                {
                    using (var requestStream = request.GetRequestStream())
                    {
                        if (postDataIsJson)
                        {
                            using (var sw = new StreamWriter(requestStream))
                            {
                                sw.Write(postData);
                                sw.Flush();
                                sw.Close();
                            }
                        }
                        else
                        {
                            // The write timeout is set only for form bodies; JSON bodies use the
                            // stream's default.
                            requestStream.WriteTimeout = _writeTimeoutMilliSeconds;
                            requestStream.Write(data, 0, data.Length);
                            requestStream.Flush();
                            requestStream.Close();
                        }

                        using (var response = request.GetResponse())
                        {
                            // Success responses are always read as text, so Post never returns a
                            // byte[] result.
                            return ReadHttpResponse((HttpWebResponse)response);
                        }
                    }
                }

            }
            catch (WebException e)
            {
                if (e.Response is HttpWebResponse)
                {
                    return ReadHttpResponse((HttpWebResponse)e.Response);
                }

                // Any failure without an HTTP response, including a timeout, is reported as 403.
                return new SelratecHttpResponse(HttpStatusCode.Forbidden);
            }
        }

        private SelratecHttpResponse ReadHttpResponse(HttpWebResponse response)
        {
            using (var mStream = response.GetResponseStream())
            {
                // A stream that cannot be read yields the placeholder text instead of an
                // exception.
                if (mStream.CanRead)
                {

                    using (var reader = new StreamReader(mStream))
                    {
                        return new SelratecHttpResponse(response, reader.ReadToEnd());
                    }
                }

                return new SelratecHttpResponse(response, "<not available>");
            }
        }

        private HttpWebRequest CreateWebRequest(string url)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.CookieContainer = _cookieContainer;
            // Example: the default 100 seconds becomes 100000 ms, applied to getting the response
            // and the request stream.
            request.Timeout = (int)ReadTimeout.TotalMilliseconds;
            if (AuthenticationMode == WebDesignerAuthenticationModes.Windows)
            {
                // Only Windows mode sends the credentials of the current process.
                request.UseDefaultCredentials = true;
            }

            if (Proxy != null)
            {
                // Without a Proxy, the request keeps the default proxy that WebRequest.Create
                // assigned.
                request.Proxy = Proxy;
            }

            return request;
        }

        public static void TryEnableModernTlsSupport()
        {
            const SecurityProtocolType Tls = SecurityProtocolType.Tls;
            // The two later protocol values are given as cast numbers rather than named members;
            // Enum.IsDefined below checks whether the runtime's enum defines the Tls12 value.
            const SecurityProtocolType Tls11 = (SecurityProtocolType)768;
            const SecurityProtocolType Tls12 = (SecurityProtocolType)3072;

            var protocolsThatBetterBeAvailable = Tls12;

            const SecurityProtocolType optionalProtocols = Tls11 | Tls;
            if (Enum.IsDefined(typeof(SecurityProtocolType), protocolsThatBetterBeAvailable))
            {
                // The flags are OR-ed into the existing set, so protocols already enabled stay
                // enabled; if the Tls12 value is not defined, nothing changes.
                ServicePointManager.SecurityProtocol |= protocolsThatBetterBeAvailable | optionalProtocols;
            }
        }
    }
}
