using evrilix.ListLabel23.Web.WebDesigner.Client;
using Microsoft.Web.Infrastructure.DynamicModuleHelper;
using Newtonsoft.Json;
using System;
using System.IO.Compression;
using System.Net;
using System.Net.Http;
using System.Runtime.Caching;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;
using System.Web.WebPages;
using evrilix.ListLabel23.Repository;
using evrilix.ListLabel23.Web.WebDesigner.Server;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
    /// <summary>
    /// Custom WebApi error class since they don't work out of the box...
    /// </summary>
    internal class WebDesignerControllerErrorHandlingAttribute : ExceptionFilterAttribute
    {
        /// <summary>
        /// Custom Web Api errorhandling
        /// Provides callstack and exceptionmessage to our controllers
        /// </summary>
        /// <param name="context"></param>
        public override void OnException(HttpActionExecutedContext context)
        {
            // Every unhandled exception in an action with this filter becomes 400 with the message
            // and stack trace as plain text.
            context.Response = new HttpResponseMessage(System.Net.HttpStatusCode.BadRequest);
            context.Response.Content = new StringContent("Message: " + Environment.NewLine + context.Exception.Message + Environment.NewLine + Environment.NewLine + "StackTrace:" + Environment.NewLine + context.Exception.StackTrace);
        }
    }
}
