/*
 * Connects SelratecHttpClient to RemoteRepositoryBase as its transport. GET and POST outcomes
 * become success flags, with the response's Result cast to the requested type, and failures are
 * logged before the base class throws. Uploads are filtered by type and wrapped into
 * WebdesignerRepositoryItem, so the base type check accepts any RepositoryItem.
 */
using System.IO;
using evrilix.ListLabel23.Repository;

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
    /// <summary>
    /// Repository that reaches the server through a SelratecHttpClient.
    /// </summary>
    internal class WebDesignerRemoteRepository : RemoteRepositoryBase<WebdesignerRepositoryItem>
    {
        private readonly SelratecHttpClient _httpClient;

        public WebDesignerRemoteRepository(SelratecHttpClient httpClient, WebDesignerRemoteRepositoryOptions options)
            : base(options)
        {
            _httpClient = httpClient;
        }

        protected override bool TryHttpGet<T>(string url, out T responseBody)
        {
            SelratecHttpResponse response = _httpClient.Get(url);
            if (!response.Success)
            {
                HandleErrorResponse(response);
                responseBody = null;
                return false;
            }

            // The as cast yields null when Result is not a T, and true is still returned. This
            // happens, for example, when byte[] was requested but the server did not send
            // application/octet-stream, so Result is text.
            responseBody = response.Result as T;
            return true;
        }

        public override void CreateOrUpdateItem(RepositoryItem modifiedItem, string importUserData, Stream sourceStream)
        {
            // Printer configurations and sketch images are neither cached nor uploaded.
            if (modifiedItem.Type == RepositoryItemType.PrinterConfig.Value ||
                modifiedItem.Type == RepositoryItemType.SketchImage.Value)
            {
                // These types are specific. We can ignore them.
                return;
            }

            WebdesignerRepositoryItem item;
            if (ContainsItem(modifiedItem.InternalID))
            {
                item = new WebdesignerRepositoryItem(modifiedItem);
            }
            else
            {
                item = new WebdesignerRepositoryItem(modifiedItem);
            }

            // The wrapped item passes the base class's item-is-T check, and the stream is buffered
            // there.
            base.CreateOrUpdateItem(item, importUserData, sourceStream);
        }

        protected override bool TryHttpPost<T>(string url, string requestBody, bool isJsonContent, out T responseBody)
        {
            // Post takes the body before the URL, the reverse of this method's parameter order.
            SelratecHttpResponse response = _httpClient.Post(requestBody, url, isJsonContent);
            if (!response.Success)
            {
                HandleErrorResponse(response);
                responseBody = null;
                return false;
            }

            responseBody = response.Result as T;
            return true;
        }

        private void HandleErrorResponse(SelratecHttpResponse response)
        {
            // Logs the status code and the body text, which may be a server error page or the
            // placeholder for an unreadable stream.
            Logger.Error(LogCategory.Webdesigner, "Error Response ({0}): {1}", response.StatusCode, response.Result);
        }
    }
}
