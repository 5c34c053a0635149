/*
 * Serves an HTML5 report viewer through Web API actions that are keyed by an instance id.
 * CreateInstance stores a stack of ViewerPrintState objects in the ASP.NET runtime cache under a
 * new GUID. The main report sits at the bottom of that stack, and each drill-down pushes a child
 * state on top. Most actions fetch the top state, answer 410 Gone when the cache entry is missing,
 * and hand printing, page waits, exports and report parameter rendering to that state. When the
 * entry leaves the cache, every state still on the stack is disposed, and failures are sent back
 * as themed HTML fragments marked with an error-message header.
 */
namespace evrilix.ListLabel23.Web
{
    #region using...

    using System;
    using System.Linq;
    using System.IO;
    using System.Net;
    using System.Net.Http;
    using System.Web;
    using System.Web.Caching;
    using System.Web.Http;
    using System.Web.Http.Controllers;
    using System.Net.Http.Headers;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Text;

    #endregion

    /// <summary>
    /// Web API creates a new controller object for each request, so instance fields such as
    /// drillDownLevel last only for one request. Lasting per-session data lives on the cached
    /// stack.
    /// </summary>
    public class Html5ViewerController : ApiController
    {
        #region Properties

        /// <summary>
        /// Starts at 0 on every request. TriggerPrint reloads it from the cached stack's
        /// DrillDownLevel before incrementing it.
        /// </summary>
        private int drillDownLevel;
        /// <summary>
        /// Current drill-down level
        /// </summary>
        internal int DrillDownLevel
        {
            get
            {
                return drillDownLevel;
            }
            set
            {
                this.drillDownLevel = value;
            }
        }

        /// <summary>
        /// Builds the suffix for a drill-down state's id: level 0 gives an empty string and level 2
        /// gives "_2", so the child id becomes "&lt;guid&gt;_2".
        /// </summary>
        internal string GetDrillDownLevel()
        {
            if (DrillDownLevel == 0)
            {
                return "";
            }
            return "_" + DrillDownLevel;
        }

        #region events
        /// <summary>
        /// Static, so one subscription serves all requests in the app domain. GetNewListLabel uses
        /// it only when no handler is passed in explicitly.
        /// </summary>
        internal static event EventHandler<ListLabelRequestEventArgs> OnListLabelRequest;
        #endregion

        #endregion

        #region Constructor

		/// <summary>
		/// Standard constructor
		/// </summary>
		public Html5ViewerController()
		{
        }

		#endregion

		#region Methods
		#region Cache
		/// <summary>
		/// Returns the GUID that the client must send as instanceId to every action. The absolute
		/// expiry of DateTime.MaxValue means only the 30-minute sliding window applies.
		/// NotRemovable keeps the entry from being dropped under memory pressure, but it still
		/// expires after 30 idle minutes and then runs OnViewerPrintStateStackRemoved.
		/// </summary>
		internal static string CreateInstance(string reportName, Html5ViewerOptions viewerOptions)
		{
			string instanceId = Guid.NewGuid().ToString();
			viewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): >Controller:CreateInstance(report_ '{1}')", instanceId, reportName);
			Cache cache = Html5ViewerController.GetCache();

			// The main state is pushed before the stack is inserted, so a lookup never sees an
			// empty stack for a newly created instance. Its parent is null because it is the root
			// of any later drill-downs.
			var stateStack = new ViewerStack<ViewerPrintState>();
			var viewerPrintStateInstance = new ViewerPrintState(reportName, instanceId, null, viewerOptions);
			stateStack.Push(viewerPrintStateInstance);
			
			cache.Insert(instanceId, stateStack, null, DateTime.MaxValue, new TimeSpan(0, 30, 0),
				CacheItemPriority.NotRemovable, OnViewerPrintStateStackRemoved);
			viewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): <Controller:CreateInstance()", instanceId);
			
			return instanceId;
		}

		/// <summary>
		/// Every cache access in the controller goes through here. Entries are shared across
		/// requests but held only in this process's memory.
		/// </summary>
		internal static Cache GetCache()
		{
			return HttpRuntime.Cache;
		}

		/// <summary>
		/// Cache Entry Got Removed Callback
		/// </summary>
		private static void OnViewerPrintStateStackRemoved(string key, object value, CacheItemRemovedReason reason)
		{
			// Runs on sliding expiry, on explicit removal through the Cleanup action and when the
			// key is replaced. Only CreateInstance registers this callback, so the value is always
			// the viewer stack.
			var castedValue = (ViewerStack<ViewerPrintState>)value;
			Html5ViewerConfig.Logger.Debug(LogCategory.Controller, "Html5ViewerController:OnViewerPrintStateStackRemoved(" + key + ")");
			// Clean up file storage and other resources if necessary
			while (castedValue.Count > 0)
			{
				// Pops from the top, so drill-down children are disposed before their parents, and
				// the main state is disposed last.
				var state = castedValue.Pop();
				state.Dispose();
			}
		}

        /// <summary>
        /// A handler passed in is used in place of the static OnListLabelRequest event. Either way,
        /// the handler must fill args.NewInstance and a non-blank args.ExportPath, or a
        /// ListLabelException is thrown. If there is no handler and no event subscriber, it throws
        /// before anything is called.
        /// </summary>
        internal static void GetNewListLabel(ListLabelRequestEventArgs args, EventHandler<ListLabelRequestEventArgs> onListLabelRequestHandler, string instanceId)
        {
            Html5ViewerConfig.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.GetNewListLabel()", instanceId); 
			if (onListLabelRequestHandler != null)
            {
                // The sender is null because this method is static and has no controller instance
                // to pass.
                onListLabelRequestHandler(null, args);

                if (args.NewInstance == null)
                    throw new ListLabelException("Please set the NewInstance in OnListLabelRequestDelegate");

                if (string.IsNullOrWhiteSpace(args.ExportPath))
                    throw new ListLabelException("Please set the ExportPath in OnListLabelRequestDelegate");
            }
            else
            {
                if (OnListLabelRequest == null)
                    throw new ListLabelException("The OnListLabelRequest event must be handled");


                OnListLabelRequest(null, args);
                if (args.NewInstance == null)
                    throw new ListLabelException("Please handle the OnListLabelRequest event and set the NewInstance there");

                if (string.IsNullOrWhiteSpace(args.ExportPath))
                    throw new ListLabelException("Please handle the OnListLabelRequest event and set the ExportPath there");
            }

			//avoid changes from the report file
			args.NewInstance.AutoBoxType = LlBoxType.None;
			// The automatic print-options and file-selection prompts are switched off, because
			// they would otherwise open while the report is produced on the server.
			args.NewInstance.AutoShowPrintOptions = false;
			args.NewInstance.AutoShowSelectFile = false;
			args.NewInstance.Core.LlSetOption(109, 1); // always use new API
			// These core option numbers are set to 1 unconditionally on every new instance, after
			// the handler has run, so a handler cannot change them.
			args.NewInstance.Core.LlSetOption(304, 1);
			args.NewInstance.Core.LlSetOption(321, 1);
		}

		/// <summary>
		/// Peeks, so the state stays on the stack. It returns null when the entry has expired or
		/// been removed, or when the stack is empty. HttpContext.Current can be null outside a
		/// request thread, hence the null-conditional in the log call.
		/// </summary>
		internal static ViewerPrintState GetViewerPrintState(string instanceId)
		{
			var stateStack = Html5ViewerController.GetCache().Get(instanceId) as ViewerStack<ViewerPrintState>;
			if(stateStack != null && stateStack.Count > 0)
				return stateStack.Peek();

		    Html5ViewerConfig.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.GetViewerPrintState() --> Not found [Request: {1}]", instanceId, HttpContext.Current?.Request.RawUrl);
			return null;
		}

		/// <summary>
		/// Stores the level on the stack so a later request, with its fresh controller, can
		/// continue counting. If the cache entry is gone, nothing is pushed and no error is raised.
		/// </summary>
		internal static void PushState(string instanceId, ViewerPrintState state, int drillDownLevel)
		{
			Html5ViewerConfig.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.PushState()", instanceId);
			var stateStack = Html5ViewerController.GetCache().Get(instanceId) as ViewerStack<ViewerPrintState>;
			if(stateStack != null)
			{
			    stateStack.DrillDownLevel = drillDownLevel;
				stateStack.Push(state);
			}
		}

		/// <summary>
		/// Removes the top state and hands ownership to the caller, which must dispose it, as
		/// GetPage does. When only the main state remains, that one is popped too, and later
		/// lookups for the instance return null.
		/// </summary>
		internal static ViewerPrintState PopState(string instanceId)
		{
			Html5ViewerConfig.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.PopState()", instanceId);
			var stateStack = Html5ViewerController.GetCache().Get(instanceId) as ViewerStack<ViewerPrintState>;
			if(stateStack != null && stateStack.Count > 0)
			{
				return stateStack.Pop();
			}
			Html5ViewerConfig.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.PopState()   -->  Stack is empty, return null", instanceId);
			return null;
		}
        #endregion

		#region Html5Controller Actions
		/// <summary>
		/// Removing the entry fires OnViewerPrintStateStackRemoved, which disposes all states. An
		/// unknown id changes nothing.
		/// </summary>
		[HttpGet]
		[ActionName("Cleanup")]
		public void RemoveInstance(string instanceId)
		{
			Html5ViewerConfig.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.RemoveInstance()", instanceId);
			Html5ViewerController.GetCache().Remove(instanceId);
		}

        /// <summary>
        /// Prevents report instance deletion.
        /// Call this method periodically to make sure that the instance is kept alive.
        /// </summary>
        /// <returns>True if everything is ok, false if the instance is no longer valid/available</returns>
		[HttpGet]
        [ActionName("PreventViewerPrintCacheExpiration")]
        public bool PreventViewerPrintCacheExpiration(string instanceId)
        {
            // Reading the entry renews its sliding 30-minute expiry, so a periodic call keeps the
            // session alive. Every other action that reads the cache renews it the same way.
            if(Html5ViewerController.GetCache().Get(instanceId) != null)
                return true;
            
            return false;
        }

        /// <summary>
        /// Checks only the top state. An unknown or expired instance reports true, meaning not
        /// aborted.
        /// </summary>
        [HttpGet]
        [ActionName("PrintNotAborted")]
        public bool PrintNotAborted(string instanceId)
        {
            ViewerPrintState state = GetViewerPrintState(instanceId);
            if (state != null)
            {
                if (state.PrintAborted || state.GlobalAborted) return false;
            }
            return true;
        }


        /// <summary>
        /// Aborts only the top state, so during a drill-down the child's processing is cancelled
        /// while the parent is left alone. isDrillDown is only logged.
        /// </summary>
        [HttpGet]
        [ActionName("CancelPrint")]
        public HttpResponseMessage CancelPrint(string instanceId, bool isDrillDown)
        {
            ViewerPrintState state = GetViewerPrintState(instanceId);
            if (state == null)
            {
                // This is 'Gone' instead of Not found (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
                return new HttpResponseMessage(HttpStatusCode.Gone);
            }

            state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.CancelPrint(isDrilldown: {1}):  Going back", instanceId, isDrillDown);

            // Cancel current processing
            state.Abort();

            return new HttpResponseMessage(HttpStatusCode.OK) { Headers = { { "Aborted", "True" } } };
        }

		/// <summary>
		/// Page request without the isTN flag, which gives the normal page flow with history
		/// handling.
		/// </summary>
		[HttpGet]
		[ActionName("Page")]
		public HttpResponseMessage GetPage(string instanceId, int pageNum, bool isBack)
		{
			return GetPage(instanceId, pageNum, isBack, false);
		}

        /// <summary>
        /// With isBack set and isTN unset, the drill-down child is popped and disposed first, so
        /// the lookup below returns the parent. The page is then taken from the parent's history.
        /// </summary>
        [HttpGet]
        [ActionName("Page")]
        public HttpResponseMessage GetPage(string instanceId, int pageNum, bool isBack, bool isTN)
        {
			// Pop from state stack and use the previous instance for drill-down back printing
			if(isBack && !isTN)
				Html5ViewerController.PopState(instanceId)?.Dispose();

            // When the pop above removed the last state, this lookup returns null and the client
            // gets Gone.
            ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
            if (state == null)
            {
				// This is 'Gone' instead of Not founf (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
				return new HttpResponseMessage(HttpStatusCode.Gone);
            }
            state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.GetPage(pageNum: {1}, isBack: {2}, isTN: {3})", instanceId, pageNum, isBack, isTN);

			var isDrillDownInstance = state != null && state.IsDrillDownInstance;

			try 
			{
				var response = new HttpResponseMessage(HttpStatusCode.OK);


				// Page history is touched only when isTN is false. A back request pops a history
				// item, and a forward request records the requested page.
				if (!isTN)
				{
					if (isBack)
					{
						// Try to get page number from history item
						var historyItem = state.HistoryPop();
					    state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.GetPage():  Going back", instanceId);
                        state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.GetPage():  historyItem.Data: {1}", instanceId, historyItem?.Data);
                        state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.GetPage():  historyItem.PageNumber: {1}", instanceId, historyItem?.PageNumber);

					    // The stored page is clamped to the pages that exist now. For example,
					    // history page 12 with PageCount 9 serves page 9. A PageCount header of -1
					    // tells the client that the export is still running, so the total is not
					    // yet known.
					    if (historyItem != null)
					    {
					        pageNum = historyItem.PageNumber;
					        if (pageNum > state.PageCount)
					        {
					            pageNum = state.PageCount;
					        }

					        response.Headers.Add("CurrentPage", pageNum.ToString());
					        if (state.ExportFinished)
					        {
					            response.Headers.Add("PageCount", state.PageCount.ToString());
					        }
					        else
					        {
					            response.Headers.Add("PageCount", "-1");
					        }
					    }
					    else
					    {
					        // With no history item left, the client is told it is on page 1.
					        response.Headers.Add("CurrentPage", "1");
					    }
					}
					else
					{
						state.HistoryPush(string.Empty, ViewerPrintState.HistoryItemType.Page, pageNum);
					}
				}

				// bool.ToString yields "True" or "False", which is the header value the client
				// reads.
				response.Headers.Add("EnableBackButton", isDrillDownInstance.ToString());

				// Wait until page is available
				bool waitSucceeded = state.StartExportAndWaitForPage(pageNum);

                // A failed wait returns 200 with only the Aborted header and no page content.
                if (!waitSucceeded)
                {
                    response.Headers.Add("Aborted", "True");
                }
                else
                {                
				    // An error recorded on the state during export replaces the page with an error
				    // fragment. rp-errors carries the separate client-facing text when there is
				    // any.
				    if (!string.IsNullOrWhiteSpace(state?.ErrorMessage))
				    {
				        response = GetFormattedErrorMessage(state.GetTranslatedString(9059), state.ErrorMessage, state.ViewerOptions);
				        if (!string.IsNullOrWhiteSpace(state.ErrorMessageClient))
				        {
				            response.Headers.Add("rp-errors", state.ErrorMessageClient);    
				        }
				        
				        return response;
				    }

                    // fix the page number to the existing pages if necessary
                    if (pageNum > state.PageCount)
                    {
                        pageNum = state.PageCount;
                    }

                    // For a normal page, StreamContent takes over the open stream and it is
                    // released with the response. For isTN, the using block disposes the reader
                    // and, with it, the file stream after the text has been read into memory.
                    var stream = new FileStream(state.GetPagePath(pageNum), FileMode.Open, FileAccess.Read);                
				    if (isTN)
				    {
				        string content = string.Empty;
				        using (StreamReader streamReader = new StreamReader(stream, Encoding.UTF8))
				            content = streamReader.ReadToEnd();

				       // The page file is prefixed with a doctype before it is returned as a
				       // string.
				       response.Content = new StringContent("<!DOCTYPE html>" + content);
				    }
				    else
				    {
				       response.Content = new StreamContent(stream);
				    }
                
                    // Both branches are labelled as UTF-8 HTML.
                    response.Content.Headers.ContentType = new MediaTypeHeaderValue("text/html") { CharSet = "UTF-8" };
                }
			
				return response;
			}
			catch(Exception exception)
			{
			    // We have no valid data for viewer options, so we just take default
			    return state != null ? GetFormattedErrorMessage(exception, state.ViewerOptions) : GetFormattedErrorMessage(exception, new Html5ViewerOptions { DataTheme = "a" });
			}
		}

        /// <summary>
        /// This action has no ActionName, so it is routed by its method name. On success it returns
        /// an empty body, and the export runs inside the state.
        /// </summary>
        [HttpGet]
        public HttpResponseMessage TriggerExport(string instanceId, string target, string data)
		{
            ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
		    if (state == null)
		    {
		        // This is 'Gone' instead of Not founf (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
		        return new HttpResponseMessage(HttpStatusCode.Gone);
		    }

			state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.TriggerExport(data: {2}, target: {1})", instanceId, target, data);
			try
			{
				state.TriggerExport(target, data);
				return new HttpResponseMessage(HttpStatusCode.OK) { Content = new StringContent(string.Empty) };
			}
            catch (Exception exception)
            {
                // We have no valid data for viewer options, so we just take default
                return state != null ? GetFormattedErrorMessage(exception, state.ViewerOptions) : GetFormattedErrorMessage(exception, new Html5ViewerOptions { DataTheme = "a" });
            }
        }

		/// <summary>
		/// The state maps target to the exported file's full path. The content type forces a
		/// download under the file's own name, and public caching for one day is allowed
		/// (TimeSpan(1,0,0,0)).
		/// </summary>
		[HttpGet]
		[ActionName("Download")]
		public HttpResponseMessage DownloadExported(string instanceId, string target)
		{
			ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
		    if (state == null)
		    {
		        return new HttpResponseMessage(HttpStatusCode.Gone);
		    }
			state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.DownloadExported(target: {1})", instanceId, target);
			try
			{
                string filePath = state.GetFullReportPath(target);
                var fileName = Path.GetFileName(filePath);

				// The stream is not disposed here, because StreamContent reads from it after the
				// method returns.
				var fs = new FileStream(filePath, FileMode.Open, FileAccess.Read);
				var result = new HttpResponseMessage(HttpStatusCode.OK);
				result.Content = new StreamContent(fs);
				result.Content.Headers.ContentType = new MediaTypeHeaderValue("application/force-download");
				result.Content.Headers.ContentDisposition = new ContentDispositionHeaderValue("attachment") {FileName = fileName};
				result.Headers.CacheControl = new CacheControlHeaderValue {Public = true, MaxAge = new TimeSpan(1, 0, 0, 0)};
				return result;
			}
            catch (Exception exception)
            {
                // We have no valid data for viewer options, so we just take default
                return state != null ? GetFormattedErrorMessage(exception, state.ViewerOptions) : GetFormattedErrorMessage(exception, new Html5ViewerOptions { DataTheme = "a" });
			}
		}

		/// <summary>
		/// Encodes progress in one string. A leading underscore marks a final count, so 12 finished
		/// pages give "_12", while 4 pages so far with the export still running give "4". An
		/// unknown instance gives "_0".
		/// </summary>
		[HttpGet]
		public string PageCount(string instanceId)
		{
			ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
			if (state == null) return "_0";
			if (state.ExportFinished) return  "_" + state.PageCount;
			return state.PageCount.ToString();
		}

		/// <summary>
		/// Same as the flagged overload with flags set to 0.
		/// </summary>
		[HttpPost]
		public HttpResponseMessage TriggerPrint(string instanceId, string data, int pageNum, bool isDrillDown, [FromBody] string reportParams)
		{
			return TriggerPrint(instanceId, data, pageNum, isDrillDown, reportParams, 0);
		}

		/// <summary>
		/// The body holds report parameters and saved parameter HTML, separated by "{|}". For
		/// example, "a=1{|}&lt;div&gt;..&lt;/div&gt;" gives the parameters "a=1" and the saved HTML
		/// "&lt;div&gt;..&lt;/div&gt;". A first part of the literal "null" becomes empty, and parts
		/// after the second are ignored.
		/// </summary>
		[HttpPost]
		public HttpResponseMessage TriggerPrint(string instanceId, string data, int pageNum, bool isDrillDown, [FromBody] string reportParams, int flags)
		{
            if (reportParams != null)
            {
                string[] allData = reportParams.Split(new string[] { "{|}" }, StringSplitOptions.None);
                return TriggerPrint(instanceId, data, pageNum, isDrillDown, allData[0] == "null" ? string.Empty : allData[0], flags, allData.Length > 1 ? allData[1] : string.Empty );
            }
            return TriggerPrint(instanceId, data, pageNum, isDrillDown, string.Empty, flags, string.Empty);
        }

		/// <summary>
		/// The main print entry point. For a drill-down it first creates and pushes a child state,
		/// then prints with whichever state is current, holding that state's PrintLocker
		/// throughout.
		/// </summary>
		[HttpPost]
		public HttpResponseMessage TriggerPrint(string instanceId, string data, int pageNum, bool isDrillDown, [FromBody] string reportParams, int flags, string savedReportParamsContainerHtml)
		{
            ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
		    if (state == null)
		    {
		        // This is 'Gone' instead of Not founf (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
		        return new HttpResponseMessage(HttpStatusCode.Gone);
		    }
			state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.TriggerPrint(data: {1}, pageNum: {2}, isDrillDown: {3}, flags: {4}, ...)", instanceId, data, pageNum, isDrillDown, flags);

			// The saved parameter HTML is stored on the parent before the child replaces it as the
			// current state. InitReportParameters can then send the parent's controls back once
			// the client returns from the drill-down.
			if (isDrillDown)
			{
                // save report parameters of main report
                var parameterState = state;
			    if (parameterState != null)
			    {
			        parameterState.ReportParamsSaved = savedReportParamsContainerHtml;
			    }

				// When a drilldown action is triggered, create a new instance of ViewerPrintState
				// and use this while the drilldown action is being processed. When it's finished,
				// throw the ViewerPrintState away and proceed using the old one (which holds the complete
				// history, allowing for back-printing).
				// 
				// The parent ViewerPrintState is needed to build a new one: By doing this, e.g.
				// creating the StreamReader is possible only once.
                    
			    var stack = Html5ViewerController.GetCache().Get(instanceId) as ViewerStack<ViewerPrintState>;
			    if(stack != null && stack.Count > 0)
				{
			        // The controller field starts at 0 each request, so the level is taken from
			        // the stack. For example, a stored level of 1 becomes 2 after the increment,
			        // and the child id becomes "<guid>_2".
			        DrillDownLevel = stack.DrillDownLevel;
				}
			    
			    DrillDownLevel++;
				// The child is built from the parent and pushed on top, so all later lookups for
				// this instance return the child until GetPage pops it on the way back.
				state = new ViewerPrintState(parameterState, instanceId, instanceId + GetDrillDownLevel());
				Html5ViewerController.PushState(instanceId, state, DrillDownLevel);
			}

			try
			{
                // Report parameters can be changed only if the current parent instance is not printing anymore

                if (!isDrillDown)
			    {
                    // Only a non-drill-down print aborts the current state. A drill-down leaves
                    // the parent untouched and prints with the new child.
                    state?.Abort();
                }

			    // PrintLocker serialises parameter changes and printing on one state, so
			    // concurrent TriggerPrint calls on the same state run one after another.
			    lock (state.PrintLocker)
			    {
			        // A globally aborted state returns a null response message without setting
			        // parameters or printing.
			        if (state.GlobalAborted) return null;

			        List<ReportParametersHelper.ReportParameterError> setParamErrors = state?.SetReportParameters(reportParams);
                    // Each parameter error's full text goes on its own line, which the formatter
                    // turns into <br /> breaks. The rp-errors header carries the errors in the
                    // form built by ReportParametersHelper.
                    if (setParamErrors.Count > 0)
			        {
			            string[] errors = setParamErrors
			                .Select(x => x.FullErrorText)
			                .ToArray();
			        
			            var response = GetFormattedErrorMessage(state.GetTranslatedString(16038), String.Join(Environment.NewLine, errors), state.ViewerOptions);
			            response.Headers.Add("rp-errors", ReportParametersHelper.GetSingleErrorsString(setParamErrors));
			       
			            return response;
			        }

                    var msg = new HttpResponseMessage(HttpStatusCode.OK);

			        // A print that does not complete returns 200 with the Aborted header and no
			        // content.
			        if (!state.TriggerPrint(data, isDrillDown, pageNum, flags))
			        {
			            msg.Headers.Add("Aborted", "True");
			            return msg;
			        }

			        if (!String.IsNullOrWhiteSpace(state.ErrorMessage))
			            return GetFormattedErrorMessage(state.GetTranslatedString(9059), state.ErrorMessage, state.ViewerOptions);

			        // The first page is sent straight back with the print response, clamped to the
			        // existing pages. A print that produced no pages is reported as aborted.
			        if (state.PageCount > 0)
			        {
			            // fix the page number to the existing pages if necessary
			            if (pageNum > state.PageCount)
			            {
			                pageNum = state.PageCount;
			            }

			            var stream = new FileStream(state.GetPagePath(pageNum), FileMode.Open, FileAccess.Read);
			      
			            msg.Content = new StreamContent(stream);
			            // A freshly triggered print always disables the client's back button.
			            msg.Headers.Add("EnableBackButton", "False");
			            msg.Content.Headers.ContentType = new MediaTypeHeaderValue("text/html");
			        }
			        else
			        {
			            msg.Headers.Add("Aborted", "True");
			        }

			        return msg;
			    }
			}
            catch (Exception exception)
            {
                // We have no valid data for viewer options, so we just take default
                return state != null ? GetFormattedErrorMessage(exception, state.ViewerOptions) : GetFormattedErrorMessage(exception, new Html5ViewerOptions { DataTheme = "a" });
			}
		}

		/// <summary>
		/// Returns the rendered parameter controls, or an empty HTML body when the report has no
		/// parameters.
		/// </summary>
		[HttpGet]
		public HttpResponseMessage InitReportParameters(string instanceId)
		{
			ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
		    if (state == null)
		    {
		        // This is 'Gone' instead of Not founf (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
		        return new HttpResponseMessage(HttpStatusCode.Gone);
		    }
			state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.InitReportParameters()", instanceId);
			try
			{
				var result = new HttpResponseMessage(HttpStatusCode.OK);
				if (state.ReportParameters != null && state.ReportParameters.Count > 0)
				{
                    string renderedReportParameters = string.Empty;
                    // When a drill-down saved the parameter HTML on this state, it is appended
                    // inside a div with id reportParamsSaved after the freshly rendered controls.
                    if(!string.IsNullOrEmpty(state.ReportParamsSaved))
                    {
                        renderedReportParameters = state.ReportParameterRenderer.RenderInitialReportParameterControls(state.ReportParameters, state.ReportParameterDependencies) + "<div id='reportParamsSaved'>" + state.ReportParamsSaved + "</div>";
                    }
                    else
                    {
                        renderedReportParameters = state.ReportParameterRenderer.RenderInitialReportParameterControls(state.ReportParameters, state.ReportParameterDependencies);
                    }
                    result.Content = new StringContent(renderedReportParameters);
				}
                else
				{
                    result.Content = new StringContent(string.Empty);
                }
                result.Content.Headers.ContentType = new MediaTypeHeaderValue("text/html");
                return result;
			}
            catch (Exception exception)
            {
                // state is never null at this point. If ViewerOptions were null, the formatter
                // would fall back to theme "c".
                return GetFormattedErrorMessage(exception, state?.ViewerOptions);
			}
		}

        /// <summary>
        /// Re-renders the parameter identified by rpId after the user picks a selection, taking its
        /// dependencies into account. rpId is echoed in rp-guid so the client can tell which
        /// control the HTML belongs to.
        /// </summary>
        [HttpGet]
		public HttpResponseMessage RefreshReportParameter(string instanceId, string rpId, string selection)
		{
			ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
		    if (state == null)
		    {
		        // This is 'Gone' instead of Not founf (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
		        return new HttpResponseMessage(HttpStatusCode.Gone);
		    }
			state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.RefreshReportParameter(rpId: {1})", instanceId, rpId);
			try
			{
                string html = state.ReportParameterRenderer.RefreshReportParameter(rpId, selection, state.ReportParameters, state.ReportParameterDependencies);

			    var result = new HttpResponseMessage(HttpStatusCode.OK);
				result.Content = new StringContent(html);
				result.Content.Headers.ContentType = new MediaTypeHeaderValue("text/html");
				result.Headers.Add("rp-guid", rpId);
				return result;	
			}
			catch (Exception exception)
			{
				return GetFormattedErrorMessage(exception, state.ViewerOptions);
			}
		}

	  	/// <summary>
	  	/// picName is combined with the export folder and normalised with GetFullPath. The result
	  	/// is served only when it still starts with that folder, and any other path raises
	  	/// UnauthorizedAccessException, which the catch turns into an error fragment.
	  	/// </summary>
	  	[HttpGet]
		[ActionName("Picture")]
		public HttpResponseMessage GetPicture(string instanceId, string picName)
		{
			ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
		    if (state == null)
		    {
		        // This is 'Gone' instead of Not founf (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
		        return new HttpResponseMessage(HttpStatusCode.Gone);
		    }
			state.ViewerOptions.Logger.Debug(LogCategory.Controller, "Html5Viewer({0}): Controller.GetPicture(picName: {1})", instanceId, picName);
			try
			{
				string fullPath = System.IO.Path.GetFullPath(System.IO.Path.Combine(state.ExportPath, picName));
				if (!IsInsideFolder(state.ExportPath, fullPath))
				{
					throw new UnauthorizedAccessException("Invalid picture name.");
				}
				// The no-cache and no-store headers, plus MaxAge of TimeSpan.MinValue, tell
				// clients to fetch the picture again on every request.
				var result = new HttpResponseMessage(HttpStatusCode.OK) { Headers = { {"Pragma-directive", "no-cache"}, {"Cache-directive", "no-cache"} } };
				result.Headers.CacheControl = new CacheControlHeaderValue { NoCache = true, NoStore = true, MaxAge = TimeSpan.MinValue };
				result.Headers.Add("Pragma", "no-cache");

				var stream = new FileStream(fullPath, FileMode.Open, FileAccess.Read);

				result.Content = new StreamContent(stream);
				// Every picture is labelled image/png, whatever the file contains.
				result.Content.Headers.ContentType = new MediaTypeHeaderValue("image/png");
				return result;
			}
            catch (Exception exception)
            {
                // We have no valid data for viewer options, so we just take default
                return state != null ? GetFormattedErrorMessage(exception, state.ViewerOptions) : GetFormattedErrorMessage(exception, new Html5ViewerOptions { DataTheme = "a" });
			}
		}

		/// <summary>
		/// Converts a page id into its page number and returns the number as plain text in the
		/// body.
		/// </summary>
		[HttpGet]
		public HttpResponseMessage PageIdToNumber(string instanceId, string pageId)
		{
		    ViewerPrintState state = Html5ViewerController.GetViewerPrintState(instanceId);
		    if (state == null)
		    {
                // This is 'Gone' instead of 'not found' (404) because otherwise some apps do additional requests which might cause deadlocks (e.g. in combination with window.print())
		        return new HttpResponseMessage(HttpStatusCode.Gone);
		    }
		    
		    try
			{
				var result = new HttpResponseMessage(HttpStatusCode.OK);
				result.Content = new StringContent(state.GetPageNumberById(pageId).ToString());
				result.Content.Headers.ContentType = new MediaTypeHeaderValue("text/html");
				return result;
			}
			catch (Exception exception)
			{
			    // We have no valid data for viewer options, so we just take default
				return state != null ? GetFormattedErrorMessage(exception, state.ViewerOptions) : GetFormattedErrorMessage(exception, new Html5ViewerOptions { DataTheme = "a" });
			}
		}
        #endregion

        #region Helper methods
        /// <summary>
        /// Both texts are HTML-encoded before being placed in the markup, and the message's line
        /// breaks become &lt;br /&gt; after encoding. With theme "a", the classes become "ui-bar
        /// ui-bar-a" and "ui-body ui-body-a". The response keeps the default 200 status, so clients
        /// detect errors by the error-message header instead.
        /// </summary>
        [NonAction]
		private HttpResponseMessage GetFormattedErrorMessage(string caption, string msg, Html5ViewerOptions viewerOptions)
		{
			HttpResponseMessage msgResponse = new HttpResponseMessage();
			msg = HttpUtility.HtmlEncode(msg).Replace(Environment.NewLine, "<br />");
			string dataTheme = viewerOptions != null ? viewerOptions.DataTheme : "c";

			var content = string.Format("<div class='ui-corner-all custom-corners'><div class='ui-bar ui-bar-{2}'><h3>{0}</h3></div><div class='ui-body ui-body-{2}'><p>{1}</p></div></div>", HttpUtility.HtmlEncode(caption), msg, dataTheme);
			msgResponse.Content = new StringContent(content);
			msgResponse.Headers.Add("error-message", "1"); //Identify error response on client side
			msgResponse.Content.Headers.ContentType = new MediaTypeHeaderValue("text/html");
			return msgResponse;
		}

		[NonAction]
		private HttpResponseMessage GetFormattedErrorMessage(Exception ex, Html5ViewerOptions viewerOptions)
		{
			// The exception message becomes the caption and the stack trace becomes the body.
			return GetFormattedErrorMessage(ex.Message, ex.StackTrace, viewerOptions);
		}

		/// <summary>
		/// A directory separator is appended before the prefix test. Without it, a base of "C:\exp"
		/// would also match "C:\export2\a.png". The comparison ignores case.
		/// </summary>
		[NonAction]
		private static bool IsInsideFolder(string baseFolder, string fullPath)
		{
			string basePath = Path.GetFullPath(baseFolder);
			if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
				basePath += Path.DirectorySeparatorChar;
			return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
		}
		#endregion

		#region Static helper methods
		/// <summary>
		/// Uses a tab as the separator and strips "&amp;". For example, "&amp;Save\tCtrl+S" gives
		/// "Save".
		/// </summary>
		internal static string GetTranslatedStringFromButton(string instanceId, uint stringRessourceID)
		{
			return GetTranslatedStringFromButton(instanceId, stringRessourceID, "\t", "&");
		}

		internal static string GetTranslatedStringFromButton(string instanceId, uint stringRessourceID, string splitString, string removeString)
		{
			// Keeps the text before the first splitString, removes every removeString and
			// HTML-encodes the result. The instance must still be in the cache, because the
			// looked-up state is used without a null check.
			return HttpUtility.HtmlEncode(Html5ViewerController.GetViewerPrintState(instanceId).GetTranslatedString(stringRessourceID).Split(new string[] { splitString }, StringSplitOptions.None)[0].Replace(removeString, ""));
		}

		internal static string GetTranslatedString(string instanceId, uint stringRessourceID, bool javaScriptEncode = false)
		{
			// Chooses JavaScript-string encoding for text placed in scripts and HTML encoding
			// otherwise. The instance must exist in the cache.
			return javaScriptEncode ? HttpUtility.JavaScriptStringEncode(Html5ViewerController.GetViewerPrintState(instanceId).GetTranslatedString(stringRessourceID)) : HttpUtility.HtmlEncode(Html5ViewerController.GetViewerPrintState(instanceId).GetTranslatedString(stringRessourceID));
		}

		internal static KeyValuePair<string, string> GetLanguage(string instanceId)
		{
			 // Returns the language pair of the current top state, so during a drill-down it comes
			 // from the child. The instance must exist in the cache.
			 return Html5ViewerController.GetViewerPrintState(instanceId).LlLanguagei18n;
		}

		internal static ReadOnlyCollection<string> GetSupportedExportFormats(string instanceId)
		{
			// Read from the current top state. The instance must exist in the cache.
			return Html5ViewerController.GetViewerPrintState(instanceId).SupportedExportFormats;
		}
		#endregion
		#endregion
	}
}
