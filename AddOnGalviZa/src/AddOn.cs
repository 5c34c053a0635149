/*
 * Sends an order to a web service as a single JSON POST, on behalf of the add-on interface.
 * sendData first parses the main parameter text into a login URL, user id and password, which are
 * stored in instance fields. callJson then fills the constructor's JSON template with those values
 * and with one article/quantity pair per item line, and posts it through SendJsonRequest. It reads
 * "status" and "msg" from the reply. setMainVariables must run before callJson, because callJson
 * reads the fields it sets. Any exception is rethrown, tagged with the name of the step that was
 * running.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.IO;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using AddOnGalviZa.wsRef;
using BRIVIREL;

namespace AddOnGalviZa
{
	public class AddOn : AddOnInterface.IAddOn
	{
	#region "eigene Subroutinen"
            /// <summary>
            /// Set by setMainVariables and read by callJson, so these hold the values from the most
            /// recent sendData call.
            /// </summary>
            string loginUrl;
            string loginUserId;
            string loginPassword;
            string loginJsonString;
            /// <summary>
            /// One parsed item line; both values stay raw text from the line.
            /// </summary>
            public class articles
            {
                public string article { get; set; }
                public string qty { get; set; }
            }
            public AddOn()
            {
                // callJson replaces "@1" and "@2" together with their quotes, and @3 bare inside
                // the brackets. Replace returns a new string and this field is never reassigned,
                // so every call starts from the same template.
                loginJsonString = "{\"user\":\"@1\",\"pwd\":\"@2\",\"articles\": [@3]}";
            }
	#endregion
	#region "IAddOn"
		private string _webShopUrl;
		public string get_WebShopUrl()
		{
			return _webShopUrl;
		}
		public void set_WebShopUrl(string value)
		{
			_webShopUrl = value;
		}
		string AddOnInterface.IAddOn.WebShopUrl { get => get_WebShopUrl(); set => set_WebShopUrl(value); }
		int AddOnInterface.IAddOn.StartBrowser { get => get_StartBrowser(); set => set_StartBrowser(value); }
		private int _startBrowser;
		public int get_StartBrowser()
		{
			return _startBrowser;
		}
		public void set_StartBrowser(int value)
		{
			_startBrowser = value;
		}
        private string _mainParams;
        public string MainParams
        {
            get
            {
                return _mainParams;
            }
            set {
                _mainParams = value;
            }
        }
		private string _itemParams;
		public string ItemParams {
            get { return _itemParams; }
            set { _itemParams = value; }
        }


        /// <summary>
        /// Returns true only when the reply's status is exactly "success". Otherwise it returns
        /// false, and retMessage still receives the reply's msg.
        /// </summary>
        public bool sendData(string mainParams, List<string> items, ref string retMessage)
		{
			bool sendData = false;
            // Names the current step for the error text; "getToken" covers the whole callJson
            // step, POST included.
            string fName = "Start";
			try
			{
                fName = "setMainVariables";
                setMainVariables(mainParams);

                fName = "getToken";
                if (callJson(loginUrl, loginJsonString, items, ref retMessage) == "success")
                {
                    sendData = true;
                }
                
                else
                {
                    sendData = false;
                }
            }
			catch (Exception ex)
			{
                string eMessage = ex.Message;
                if (ex.InnerException != null)
                {
                    eMessage = eMessage + "." + ex.InnerException.Message;
                }
                // The thrown exception carries only text, such as
                // "\r\nFUNCTION:getToken\r\nERROR:msg.inner msg"; the caught exception is not
                // attached as its inner exception.
                throw new Exception("\r\nFUNCTION:" + fName + "\r\nERROR:" + eMessage);
            }
			return sendData;
		}
    #endregion
    #region "eigene Subroutinen"
        void setMainVariables(string _params)
        {
            // Turning line breaks into '|' and appending one more ends every line with '|', the
            // last line included. "LoginUrl=x\r\nLoginUserId=u" becomes
            // "LoginUrl=x|LoginUserId=u|".
            string BestellString = _params.Replace("\r\n", "|") + "|";
            loginUrl = IWR_WIN.Text.get_WertAusString(BestellString, "LoginUrl=", "|");
            loginUserId = IWR_WIN.Text.get_WertAusString(BestellString, "LoginUserId=", "|");
            loginPassword = IWR_WIN.Text.get_WertAusString(BestellString, "LoginPassword=", "|");
        }
        private articles getItemVariables(string _itemLine)
        {
            articles Article = new articles();
            // Same scheme as setMainVariables, using the keys Artikel= and Menge=.
            string ItemString = _itemLine.Replace("\r\n", "|") + "|";
            Article.article = IWR_WIN.Text.get_WertAusString(ItemString, "Artikel=", "|");
            Article.qty = IWR_WIN.Text.get_WertAusString(ItemString, "Menge=", "|");
            return Article;

        }
        private string callJson(string Url, string JsonString, List<string> items, ref string retMsg)
        {
            // A malformed URL throws here, before any request is built.
            Uri uri = new Uri(Url);
            // Placeholders are swapped by plain text replacement, in the order @1, @2, @3. User id
            // and password go in as JSON strings with their @ written as \u0040, so no later step
            // replaces a placeholder inside them.
            JsonString = JsonString.Replace("\"@1\"", JsonConvert.ToString(loginUserId).Replace("@", "\\u0040"));
            JsonString = JsonString.Replace("\"@2\"", JsonConvert.ToString(loginPassword).Replace("@", "\\u0040"));

            string articleStr = "";
            foreach (string item in items)
            {
                articles Article = getItemVariables(item);
                // Lines with an empty article are skipped; if every line is skipped, the JSON gets
                // an empty array.
                if (Article.article != string.Empty)
                {
                    // The article number goes in as a JSON string; the quantity is unquoted, so it
                    // lands in the JSON as whatever text the line held. Article "A1", Menge "3"
                    // gives ["A1",3].
                    articleStr = articleStr + "," + "[" + JsonConvert.ToString(Article.article) + "," + Article.qty + "]";
                }
            }
            // Each pair was added with a leading comma, so only the first needs cutting:
            // ",[\"A1\",3],[\"B2\",1]" becomes "[\"A1\",3],[\"B2\",1]".
            if (articleStr.StartsWith(","))
            {
                articleStr = articleStr.Substring(1);
            }
            JsonString = JsonString.Replace("@3", articleStr);

            byte[] jsonDataBytes = System.Text.Encoding.UTF8.GetBytes(JsonString);
            JObject obj = SendJsonRequest(uri, jsonDataBytes, "application/json", "POST");
            // A reply without "status" casts to null, which makes sendData return false.
            string statusReturn = (string)obj["status"];
            retMsg = (string)obj["msg"];

            return statusReturn;
        }
        private JObject SendJsonRequest(Uri uri, byte[] jsonDataBytes, string contentType, string method)
        {
            WebRequest req = WebRequest.Create(uri);
            // These ServicePointManager settings are process-wide and affect every later request,
            // not just this one.
            ServicePointManager.UseNagleAlgorithm = false;
            ServicePointManager.Expect100Continue = false;
            req.ContentType = contentType;
            req.Method = method;
            // Uses the byte count, so multi-byte UTF-8 characters are counted correctly.
            req.ContentLength = jsonDataBytes.Length;

            Stream stream = req.GetRequestStream();
            stream.Write(jsonDataBytes, 0, jsonDataBytes.Length);
            stream.Close();

            // GetResponse throws WebException for error HTTP statuses, and sendData wraps it. The
            // body must be a JSON object, or JObject.Parse throws.
            Stream response = req.GetResponse().GetResponseStream();
            StreamReader reader = new StreamReader(response);
            string res = reader.ReadToEnd();
            reader.Close();
            response.Close();
            return JObject.Parse(res);
        }
    #endregion
    }
}
