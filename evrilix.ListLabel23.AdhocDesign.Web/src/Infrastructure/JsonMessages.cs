using System;
using System.Collections.Generic;
using System.Web;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using Newtonsoft.Json;

namespace evrilix.ListLabel23.AdhocDesign.Web.Infrastructure
{
    /// <summary>
    /// Base of the controller's JSON answers; an answer that failed carries the error text.
    /// </summary>
    public class JsonResponseBase
    {
        public string ErrorMessage { get; set; }

        public string ErrorDetails { get; set; }

        /// <summary>
        /// Marks the answer as failed: the message and the exception's text go to the client with status 500.
        /// </summary>
        public void SetError(HttpResponseBase response, string message, Exception exception)
        {
            ErrorMessage = message;
            ErrorDetails = exception.Message;
            response.StatusCode = 500;
            response.TrySkipIisCustomErrors = true;
        }
    }

    public class GetProjectResponse : JsonResponseBase
    {
        public AdhocProject Project { get; set; }
    }

    public class GetDataStructureResponse : JsonResponseBase
    {
        public DbStructure DbStructure { get; set; }
    }

    public class GetTableDetailsResponse : JsonResponseBase
    {
        public DbTableInfoWithColumns Table { get; set; }
    }

    public class CreatePreviewImageResponse : JsonResponseBase
    {
        public string PreviewImageLink { get; set; }
    }

    public class GetServerParametersResponse : JsonResponseBase
    {
        public string AppTitle { get; set; }
        public bool ShowLicenseWarning { get; set; }
        public string DefaultCurrencySymbol { get; set; }
        public SerializableLocalizationDictionary Translations { get; set; }
        public List<string> ServerPaperSizes { get; set; }
        // Written as a plain array whatever enumeration it is set to.
        [JsonProperty(TypeNameHandling = TypeNameHandling.None)]
        public IEnumerable<string> DesignSchemes { get; set; }
        public string[] ColorSchemeNames { get; set; }
        public string[] ColorSchemeLocalizedNames { get; set; }
        public string[] ColorSchemeHexValues { get; set; }
        public string[] AxisGroupingFunctions { get; set; }
    }

    /// <summary>
    /// The project sent by the client for a preview or to be saved.
    /// </summary>
    public class UploadProjectRequest
    {
        public AdhocProject Project { get; set; }
    }
}
