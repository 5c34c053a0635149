using System;
using System.Web.Mvc;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;
using evrilix.ListLabel23.AdhocDesign.Converter;
using evrilix.ListLabel23.AdhocDesign.Utils;
using System.IO;
using evrilix.ListLabel23.AdhocDesign.Properties;
using System.Web;
using System.Linq;
using System.Collections.Generic;
using System.Drawing.Printing;
using evrilix.ListLabel23.AdhocDesign.ObjectModel;
using evrilix.ListLabel23.AdhocDesign.Web.Infrastructure;
using System.ComponentModel;
using Newtonsoft.Json;
using System.Threading;
using evrilix.ListLabel23.AdhocDesign.Web.ViewModels;
using evrilix.ListLabel23;

// The AdhocDesigner.Web namespace is not part of the public documented API surface;
// It shall only be used via NuGet, to register the Ad-hoc Designer in an ASP.NET MVC project.

namespace evrilix.ListLabel23.AdhocDesign.Web.Controllers
{
    /// <summary>
    /// MVC Controller that is used by the Ad-hoc Designer MVC implementation.
    /// It shall only be used internally (but needs to be public to make ASP.NET MVC Area stuff work).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Browsable(false)]
    public class SelratecAdhocDesignerController : AdhocDesignerControllerBase
    {
        // We dynamically switch the UI culture for each request (and WebWorkerJob) to make sure that controls that rely on Thread.CurrentThread.CurrentUICulture to create localized content use the right language (e.g. jQuery datetime pickers).
        protected override void OnActionExecuting(ActionExecutingContext filterContext)
        {
            // Only actions with an "id" parameter switch culture; the session is looked up here
            // before the action runs and again inside it.
            if (filterContext.ActionParameters.TryGetValue("id", out object id))
            {
                var session = AdhocWebDesigner.SessionManager.GetSession(id as string, User);
                if (session?.Options.Language != null)
                {
                    // Both the UI culture and the formatting culture follow the session language,
                    // so dates and numbers match the translated text.
                    System.Threading.Thread.CurrentThread.CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentCulture = session.Options.Language;
                }
            }
        }

        /// <summary>
        /// Returns a HTML document containing the Ad-hoc Designer with the session id <paramref name="id"/>.
        /// </summary>
        public ActionResult Designer(string id)
        {
            AdhocWebDesigner.EnsureValidConfiguration();

            IAdhocDesignerSession session = AdhocWebDesigner.SessionManager.GetSession(id, User);
            AdhocDesignLog.For(session).Debug(LogCategory.Application, "Opening Ad-hoc Designer for session '{0}'", id);
            var controllerBaseUrl = AdhocWebDesigner.CustomAdhocControllerBaseUrl;
            if (controllerBaseUrl == null)
            {
                // Gives "SelratecAdhocDesigner", the route value that MVC expects without the
                // "Controller" suffix.
                string controllerName = nameof(SelratecAdhocDesignerController);
                // Empty action and id produce the controller's base URL; the client appends action
                // names to it, which is why it must end in a slash.
                controllerBaseUrl = Url.RouteUrl(new { controller = controllerName.Substring(0, controllerName.Length - "Controller".Length), action = string.Empty, id = string.Empty });
                if (!controllerBaseUrl.EndsWith("/"))
                {
                    controllerBaseUrl += "/";
                }
            }
            // A literal placeholder goes through routing and is then swapped for "{0}", so the
            // client can build any resource URL without encoding issues.
            var embeddedResourceUrlTemplate = Url.RouteUrl(AdhocWebDesigner.EMBEDDED_RESOURCE_ROUTE_NAME, new { cacheBuster = StaticFileManager.GetCurrentCacheBuster(), contentIdentifier = "x-template-x" }).Replace("x-template-x", "{0}");

            return View("~/Views/SelratecAdhocDesigner/AdhocDesigner.cshtml", new AdhocDesignerModel
            {
                DesignerSession = session,
                ControllerBaseUrl = controllerBaseUrl,
                EmbeddedResourceUrlTemplate = embeddedResourceUrlTemplate
            });
        }

        /// <summary>
        /// Creates a preview image of the ad-hoc project stated in <paramref name="json"/> (which is a serialized JSON version of the <see cref="UploadProjectRequest"/> class) for the session with the ID <paramref name="id"/>. The returned JSON object is a serialized version of <see cref="CreatePreviewImageResponse"/>.
        /// </summary>
        public override ContentResult CreatePreviewImage(string id, string json, bool allowSvg)
        {
            IAdhocDesignerSession session = null;
            var response = new CreatePreviewImageResponse();

            try
            {
                session = AdhocWebDesigner.SessionManager.GetSession(id, User);
                AdhocDesignLog.For(session).Debug(LogCategory.Application, "Creating preview image for session '{0}'", session.SessionId);

                if (string.IsNullOrEmpty(json))
                {
                    throw new ArgumentException("no project");
                }

                // Preview output uses a constant total page count and no report parameters;
                // SaveProject uses the opposite options, so the two never share a cached file
                // name.
                ProjectConverterContext converterContext = new ProjectConverterContext(session.Options.GetDesignProvider(), session.GetDataSchema(), new ProjectConverterOutputOptions
                {
                    CreateReportParameters = false,
                    UseConstValueForTotalPages = true
                });

                // Project conversion gets one minute; rendering the image below gets five.
                converterContext.Timeout = TimeSpan.FromMinutes(1);

                // The file name comes from the request JSON and the options, so an identical
                // request reuses the file already converted.
                string llProjectFilePath = GetLlProjectFilePath(session, json, converterContext.OutputOptions);
                if (!System.IO.File.Exists(llProjectFilePath))
                {
                    UploadProjectRequest request = AdhocObjectJsonSerializer.Instance.DecodeJson<UploadProjectRequest>(json);
                    session.GetJobProcessor().ConvertAdhocProject(request.Project, llProjectFilePath, converterContext);
                }

                // The client's SVG request is honored only if the session options allow it; this
                // cast assumes the session holds AdhocWebDesignerSessionOptions.
                allowSvg = allowSvg && (session.Options as AdhocWebDesignerSessionOptions).AllowSvgRendering;

                // PNG and SVG previews of the same project sit beside each other under the project
                // file's name with a different extension.
                string imageFile = Path.ChangeExtension(llProjectFilePath, allowSvg ? ".svg" : ".png");
                if (!System.IO.File.Exists(imageFile))
                {
                    try
                    {
                        session.GetJobProcessor().CreatePreviewImage(llProjectFilePath, LlProject.List, imageFile, new CreatePreviewImageOptions()
                        {
                            Timeout = TimeSpan.FromMinutes(5),
                            FileFormat = allowSvg ? LlExportTarget.SvgEmbeddedFonts : LlExportTarget.RasterHiRes
                        });
                    }
                    catch (Exception) 
                    {
                        // Removes a partly written image so the exists check above does not later
                        // serve it as a finished preview.
                        System.IO.File.Delete(imageFile);
                        throw;
                    }
                }

                // Uses the "Default" route; the imageId is the numeric hash-based file name that
                // PreviewImage parses back.
                response.PreviewImageLink = Url.RouteUrl("Default", new
                {
                    controller = "SelratecAdhocDesigner",
                    action = "PreviewImage",
                    id = id,
                    imageId = Path.GetFileNameWithoutExtension(imageFile),
                    format = allowSvg ? "svg" : "png"
                });
            }
            catch (Exception ex)
            {
                // Errors come back in the JSON body through SetError, not as an unhandled
                // exception.
                AdhocDesignLog.For(session).Error(LogCategory.Application, "Error while creating preview image: {0}", ex.ToString());
                response.SetError(this.Response, Resources.Error_CreatePreview, ex);
            }

            return CustomJson(response);
        }
        /// <summary>
        /// The hash is of the raw JSON text, so the same project with different whitespace or
        /// property order gets another file. Example: a hash of 10 and an options identifier of 2
        /// give 10 + 46 = 56, so the file is "56.proj". The sum can overflow and wrap, and Math.Abs
        /// throws if it lands on int.MinValue.
        /// </summary>
        private string GetLlProjectFilePath(IAdhocDesignerSession session, string uploadProjectRequestJson, ProjectConverterOutputOptions options)
        {
            // Note that the id does not contain the session id because it is not session specific, usage of the same instance by a different user would work as well.
            string id = Math.Abs(uploadProjectRequestJson.GetHashCode() + 23 * options.CalculateIdentifier()).ToString();
            // The name is not tied to the session, but the file lives in the session's temp
            // directory.
            return Path.Combine(session.GetSessionSpecificTempDirectory(), id + ".proj");
        }

        /// <summary>
        /// Gets the schema of the data source of the session with the ID <paramref name="id"/> and returns a JSON object (which is a serialized version of <see cref="GetDataStructureResponse"/>) that contains the full data-table, data-relation and data-column structure.
        /// </summary>
        public override ContentResult GetDataStructure(string id)
        {
            IAdhocDesignerSession session = AdhocWebDesigner.SessionManager.GetSession(id, User);
            AdhocDesignLog.For(session).Debug(LogCategory.Application, "Getting data schema for session '{0}'", session.SessionId);
            var response = new GetDataStructureResponse();
            response.DbStructure = session.GetDataSchema();
            return CustomJson(response);
        }

        /// <summary>
        /// Gets a full table definition (with columns and child table names)  for the session with the ID <paramref name="id" /> and the 
        /// <paramref name="tableIdentifier" /> as encoded <see cref="LlDataSchemaUri.Identifier" />.
        /// </summary>
        public override ContentResult GetTableDetails(string id, string tableIdentifier)
        {
            var response = new GetTableDetailsResponse();

            IAdhocDesignerSession session = AdhocWebDesigner.SessionManager.GetSession(id, User);
            AdhocDesignLog.For(session).Debug(LogCategory.Application, "Getting table details (delayed) for table '{1}'. Session: '{0}'", session.SessionId, tableIdentifier);
            // Loads columns for a single table on demand, identified by its encoded schema
            // identifier.
            response.Table = session.GetDataSchema().GetTableWithColumns(tableIdentifier);

            return CustomJson(response);
        }

        /// <summary>
        /// Gets the ad-hoc project of the session with the ID <paramref name="id"/>. The returned JSON object is a serialized version of <see cref="GetProjectResponse"/>.
        /// </summary>
        public override ContentResult GetProject(string id)
        {
            IAdhocDesignerSession session = null;
            var response = new GetProjectResponse();

            try
            {
                session = AdhocWebDesigner.SessionManager.GetSession(id, User);
                AdhocDesignLog.For(session).Debug(LogCategory.Application, "Getting ad-hoc project for session '{0}'", session.SessionId);
                string projectJson = session.GetProject();
                response.Project = AdhocObjectJsonSerializer.Instance.DecodeJson<AdhocProject>(projectJson);
                // When the project is restored the used columns are updated implicitly to fill all data in the need tables
                // But when using the parameter data reloader this has not happened yet, so we postpone this until we actually have the full data (new design, old data)
                if (session is AdhocDesignerSessionBase)
                {
                    // The names are recorded only when the saved project lists the tables it used.
                    if (response.Project?.UsedIdentifiersFromLastSave?.TableNames != null)
                    {
                        (session as AdhocDesignerSessionBase).TablesWithPreloadedSchema = new HashSet<string>(response.Project.UsedIdentifiersFromLastSave.TableNames);
                    }
                }
            }
            catch (Exception ex)
            {
                AdhocDesignLog.For(session).Error(LogCategory.Application, "Error while getting ad-hoc project of session {0}: {1}", id, ex);
                response.SetError(this.Response, Resources.Error_LoadProject, ex);
            }

            return CustomJson(response);
        }

        /// <summary>
        /// Gets server side info about the server configuration (e. g. paper sizes supported by server-side printing) of the session with the ID <paramref name="id"/>. The returned JSON object is a serialized version of <see cref="GetServerParametersResponse"/>.
        /// </summary>
        public override ContentResult GetServerParameters(string id)
        {
            IAdhocDesignerSession session = null;
            var response = new GetServerParametersResponse();

            try
            {
                // Logged before the lookup, so the session is still null at this point.
                AdhocDesignLog.For(session).Debug(LogCategory.Application, "Getting server parameters for adhoc session '{0}'.", id);
                session = AdhocWebDesigner.SessionManager.GetSession(id, User);
                response.AppTitle = session.Options.DesignerTitle;
                // An empty licensing string makes the client show a license warning.
                response.ShowLicenseWarning = string.IsNullOrEmpty(session.Options.LicensingInfo);
                response.DefaultCurrencySymbol = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol;
                // A direct cast, so Translations has to be a SerializableLocalizationDictionary,
                // or the exception is reported through the error response.
                response.Translations = (SerializableLocalizationDictionary)session.Options.Translations;

                // map papersizes to string[]
                var sizes = (from p in ProjectConverterUtils.GetAvailablePaperSizes() select string.Format("{0}|{0} ({1}mm x {2}mm)", p.PaperName, HundredsOfInchToMm(p.Width), HundredsOfInchToMm(p.Height))).ToArray();
                var sizeList = new List<string>(sizes.Length + 1);
                sizeList.Add("|" + Resources.General_StandardSetting);
                sizeList.AddRange(sizes);
                response.ServerPaperSizes = sizeList;

                // Same "internalName|displayName" format as the paper sizes.
                response.DesignSchemes = session.Options.GetDesignProvider().GetKnownDesigns(session.ProjectType).Select(internalName => internalName + "|" + AdhocDesignerLocalization.GetDesignSchemeDisplayName(internalName));

                // The color scheme tuple holds names, localized names and hex values as parallel
                // lists.
                var colorSchemes = session.GetJobProcessor().GetColorSchemes();
                response.ColorSchemeNames = colorSchemes.Item1;
                response.ColorSchemeLocalizedNames = colorSchemes.Item2;
                response.ColorSchemeHexValues = colorSchemes.Item3;

                response.AxisGroupingFunctions = AdhocDesignerLocalization.GetXAxisGroupingFunctions();
            }
            catch (Exception ex)
            {
                AdhocDesignLog.For(session).Error(LogCategory.Application, "Error while loading server parameters for session {1}: {0}", ex, id);
                response.SetError(this.Response, Resources.Error_AnalyzeDatasource, ex);
            }

            return CustomJson(response);
        }

        /// <summary>
        /// Paper sizes are given in hundredths of an inch. Example: 827 gives 827 × 0.254 =
        /// 210.058, rounded to 210 mm.
        /// </summary>
        private double HundredsOfInchToMm(double hundredsOfAnInch)
        {
            return Math.Round(hundredsOfAnInch * 0.254);
        }




        /// <summary>
        /// Returns the preview image with the identifier <paramref name="imageId"/> in the specified <paramref name="format"/> for the session with the ID <paramref name="id"/>.
        /// </summary>
        /// <param name="format">The bytes to write to a response (or browser) depending on the format</param>
        [AllowCompression]
        public override FileResult PreviewImage(string id, string imageId, string format)
        {
            // The id is checked before it is used to find the session directory.
            Validation.EnsureValidGuid(id);
            IAdhocDesignerSession session = AdhocWebDesigner.SessionManager.GetSession(id, User);
            int iImageId;
            // Requiring an integer imageId, and accepting only the two formats below, limits the
            // file that can be opened to a number plus a known extension inside the session's temp
            // directory.
            if (!int.TryParse(imageId, out iImageId))
            {
                throw new ArgumentException();
            }

            string extension;
            string mimeType;
            if (format == "png")
            {
                extension = ".png";
                mimeType = "image/png";
            }
            else if (format == "svg")
            {
                extension = ".svg";
                mimeType = "image/svg+xml";
            }
            else
            { 
                throw new ArgumentException();
            }

            var imageFile = Path.Combine(session.GetSessionSpecificTempDirectory(), iImageId + extension);
            if (System.IO.File.Exists(imageFile))
                return File(imageFile, mimeType);

            // Returning null when the file is missing leaves it to MVC what the client receives.
            return null;
        }

        /// <summary>
        /// Saves the ad-hoc project stated in <paramref name="json"/> (which is a serialized JSON version of the <see cref="UploadProjectRequest"/> class) for the session with the ID <paramref name="id"/> as an online persisting session, so that the saved project can be e. g. printed as long as the session still exists.
        /// </summary>
        public override ContentResult SaveProject(string id, string json)
        {
            string file = null;
            IAdhocDesignerSession session = null;
            // Logged before the lookup, so the session is still null at this point.
            AdhocDesignLog.For(session).Debug(LogCategory.Application, "Saving ad-hoc project of '{0}'.", id);
            try
            {
                session = AdhocWebDesigner.SessionManager.GetSession(id, User);
                var request = AdhocObjectJsonSerializer.Instance.DecodeJson<UploadProjectRequest>(json);
                // Save output includes report parameters and real page totals, unlike the preview.
                var converterOutputOptions = new ProjectConverterOutputOptions { CreateReportParameters = true, UseConstValueForTotalPages = false };
                file = GetLlProjectFilePath(session, json, converterOutputOptions);

                if (!System.IO.File.Exists(file))
                {
                     session.GetJobProcessor().ConvertAdhocProject(request.Project, file, new ProjectConverterContext(session.Options.GetDesignProvider(), session.GetDataSchema(), converterOutputOptions));
                }
                // The identifiers used are stored in the project, so a later GetProject can
                // preload their tables.
                request.Project.UsedIdentifiersFromLastSave = request.Project.ExtractUsedIdentifiers();
                using (var writer = new StringWriter())
                {
                    // The converted project text is written first, and the ad-hoc project JSON is
                    // then merged in after it.
                    writer.Write(System.IO.File.ReadAllText(file));
                    var projectJson = AdhocObjectJsonSerializer.Instance.EncodeJson(request.Project);
                    ProjectMergeUtil.ExtendClassicProjectWithAdhocProject(writer, session.ProjectType, projectJson);
                    session.SaveProject(writer.ToString(), new SaveProjectContext(request.Project));
                }
            }
            catch(Exception ex)
            {
                AdhocDesignLog.For(session).Error(LogCategory.Application, "Error while saving ad-hoc project for session {1}: {0}", ex, id);
                throw;
            }
            finally
            {
                // The converted file is always deleted after a save, whether or not it succeeded,
                // so no stale file can be reused by a later save.
                if (file != null)
                {
                    System.IO.File.Delete(file);
                }
            }

            return Content("ok");
        }

        /// <summary>
        /// Cancels the current set of calculation and/or print/preview jobs for the session with the ID <paramref name="id"/>.
        /// </summary>
        [HttpPost]
        public override ContentResult CancelCurrentJob(string id)
        {
            IAdhocDesignerSession session = null;
            AdhocDesignLog.For(session).Debug(LogCategory.Application, "Cancelling current job of ad-hoc session '{0}'.", id);
            try
            {
                session = AdhocWebDesigner.SessionManager.GetSession(id, User);
                session.GetJobProcessor().CancelCurrentJob();
            }
            catch (Exception ex)
            {
                AdhocDesignLog.For(session).Error(LogCategory.Application, "Error while cancelling current job of ad-hoc session {1}: {0}", ex, id);
                throw;
            }

            return Content("ok");
        }

        

        /// <summary>
        /// Keeps the ad-hoc session with the ID <paramref name="id"/> alive by overriding the session's default sliding expiration - e. g. your application is expected to call this every few minutes when the user is working on an ad-hoc project.
        /// </summary>
        public override ContentResult TouchSession(string id)
        {
            // Keeps the session for another fixed five minutes, so the client has to call this
            // more often than that.
            AdhocWebDesigner.SessionManager.SetSessionExpiration(id, User, TimeSpan.FromMinutes(5));
            return Content("ok");
        }

        #region Helper Methods

        private ContentResult CustomJson(JsonResponseBase responseObject)
        {
            var json = AdhocObjectJsonSerializer.Instance.EncodeJson(responseObject);
            return Content(json, "application/json");
        }

        #endregion

        /// <summary>
        /// Closes (and disposes) the current ad-hoc session after an optional expiration time specified by <paramref name="delaySecs"/>. Use delayed expiration to not interfere with ongoing downloads from a just closed session.
        /// </summary>
        public override ContentResult CloseSession(string id, int delaySecs)
        {
            // A delay of zero ends the session at once; a longer delay keeps downloads that are
            // already running working.
            AdhocWebDesigner.SessionManager.SetSessionExpiration(id, User, TimeSpan.FromSeconds(delaySecs));
            AdhocDesignLog.For(null).Debug(LogCategory.Application, "Ad-hoc Designer session marked for disposal: {0}.", id);
            return Content("ok");
        }

        protected override void OnException(ExceptionContext filterContext)
        {
            // AJAX callers get the error as JSON through JsonResponseBase; other requests get the
            // normal MVC error handling.
            if (filterContext.HttpContext.Request.IsAjaxRequest())
            {
                var jsonResponse = new JsonResponseBase();
                jsonResponse.SetError(Response, Resources.Error_Generic, filterContext.Exception);
                filterContext.ExceptionHandled = true;

                // Serialized with Json.NET directly rather than the shared serializer that
                // CustomJson uses.
                filterContext.Result = Content(JsonConvert.SerializeObject(jsonResponse), "application/json");
            }
            else
            {
                base.OnException(filterContext);
            }
        }
    }
}
