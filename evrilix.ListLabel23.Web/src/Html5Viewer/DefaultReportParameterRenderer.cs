/*
 * Builds the HTML for report parameter input controls: check-list dropdowns, select boxes, radio
 * buttons, text fields and date pickers. RenderInitialReportParameterControls wraps each visible
 * parameter's control in a heading, a div carrying its guid, control type and dependents, and a
 * validation span. RefreshReportParameter stores a selection sent by the client on a parameter's
 * parent and re-renders only that parameter. Both go through RenderInputControl, which walks the
 * nested dependency tree from the root down the parent chain for any parameter listed in the
 * dependency dictionary, then narrows its choices and prunes its Selection on the shared parameter
 * objects.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using evrilix.ListLabel23.DataProviders;
using System.Globalization;
using System.ComponentModel;

namespace evrilix.ListLabel23.Web.Html5Viewer
{
	/// <summary>
	/// All UI texts and the date pattern come in through the constructor, and every rendering
	/// method is virtual, so a subclass can replace single pieces of the markup.
	/// </summary>
	[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
	public class DefaultReportParameterRenderer : IReportParameterRenderer
	{
		/// <summary>
		/// Only consulted in RenderInputControlSeparator, for its UseUIMiniStyle check.
		/// </summary>
		private readonly Html5ViewerOptions _viewerOptions;
		public CultureInfo Culture { get; private set; }
		public string DatePattern { get; set; }
		public string TimePattern { get; set; }
		public string StringSelectAll { get; set; }
		public string StringSelectValues { get; set; }
		public string StringMayNotBeEmpty { get; set; }
		public string StringMayNotBeNull { get; set; }
		public string StringFormatError { get; set; }
		public string EmptyValuePlaceholder { get; set; }

		public DefaultReportParameterRenderer(Html5ViewerOptions viewerOptions, string cultureIsoCode, string datePattern, string selectAllStr, string selectValuesStr, string mayNotBeEmpty, string mayNotBeNull, string formatError, string emptyValuePlaceholder)
		{
			_viewerOptions = viewerOptions;
			// The culture name must be one CultureInfo knows, or construction throws; none of the
			// rendering code below formats with this culture.
			Culture = new CultureInfo(cultureIsoCode);
			DatePattern = datePattern;
			// The leading space matters because DateTime rendering appends this to DatePattern,
			// e.g. "dd.MM.yyyy" + " HH:mm" gives "dd.MM.yyyy HH:mm".
			TimePattern = " HH:mm";
			StringSelectAll = selectAllStr;
			StringSelectValues = selectValuesStr;
			StringMayNotBeEmpty = mayNotBeEmpty;
			StringMayNotBeNull = mayNotBeNull;
			StringFormatError = formatError;
			EmptyValuePlaceholder = emptyValuePlaceholder;
		}

		/// <summary>
		/// Finds the parameter by guid and its parent by ParentGuid with First(), so both must
		/// exist or an InvalidOperationException is thrown; returns only the control markup,
		/// without heading or wrapper div.
		/// </summary>
		public virtual string RefreshReportParameter(string rpId, string selection, List<ReportParameterWithData> reportParameters, Dictionary<string, System.Collections.IEnumerable> reportParameterDependencies)
		{
			var currentRp = reportParameters.Where(i => i.Guid == rpId).First();
			var parentRp = reportParameters.Where(i => i.Guid == currentRp.ParentGuid).First();

			// Several selected keys arrive joined by "{-}", so "DE{-}FR" becomes ["DE", "FR"]; a
			// blank string empties the parent's selection, which makes RenderInputControl clear a
			// dependent child's choices.
			if (!string.IsNullOrWhiteSpace(selection))
				parentRp.Selection = selection.Split(new[] { "{-}" }, System.StringSplitOptions.None).ToList();
			else
				parentRp.Selection.Clear();

			// MultipleChoice is passed as selectAll, so a refreshed multi-choice parameter gets
			// every remaining choice selected, while a single-choice one falls back to all choices
			// only when its pruned selection is empty.
			return RenderInputControl(currentRp, currentRp.MultipleChoice, reportParameters, reportParameterDependencies).Value;
		}

		public virtual string RenderInitialReportParameterControls(List<ReportParameterWithData> reportParameters, Dictionary<string, System.Collections.IEnumerable> reportParameterDependencies)
		{
			var sb = new StringBuilder();
			for (int i = 0; i < reportParameters.Count; i++)
			{
				var rp = reportParameters[i];
				// Skipped parameters still count in reportParameters.Count, so the separator check
				// below compares against the full list, not just the visible ones.
				if (!rp.VisibleInControlGroup)
					continue;
				// A non-blank result means other parameters depend on this one; it is written
				// unchanged into the data-dependents attribute.
				var dependentRpsJson = ReportParametersHelper.GetReportParameterDependencies(rp.Guid, reportParameters);

				// Rendering Pattern: <h4>{0}:<h4><div>{1}</div>
				if (string.IsNullOrWhiteSpace(rp.Label))
					sb.AppendFormat("<h4 style='margin-bottom: 0.5em;'>{0}:</h4>", HttpUtility.HtmlEncode(rp.Name.TrimEnd(':')));
				else
					sb.AppendFormat("<h4 style='margin-bottom: 0.5em;'>{0}</h4>", HttpUtility.HtmlEncode(rp.Label));

				// selectAll is false on first render, so stored selections stay unless dependency
				// pruning leaves none; Key is the control type name and Value the markup.
				var render = RenderInputControl(rp, false, reportParameters, reportParameterDependencies);
				if (string.IsNullOrWhiteSpace(dependentRpsJson))
					sb.AppendFormat("<div id='rp-control-{0}' class='RpControl' data-rp-guid='{0}' data-rp-type='{1}'>", rp.Guid, render.Key);
				else
					sb.AppendFormat("<div id='rp-control-{0}' class='RpControl' data-rp-guid='{0}' data-rp-type='{2}' data-dependents='{1}' >", rp.Guid, dependentRpsJson, render.Key);

				sb.Append(render.Value);
				sb.Append("</div>");

				// Empty placeholder for validation text, tied to the parameter by the same guid.
				sb.AppendFormat("<span data-validation-rp-guid='{0}' style='font-weight:bold;color:#b42e2e;font-size:0.85em;'></span>", rp.Guid);

				RenderInputControlSeparator(sb, rp, i < reportParameters.Count - 1);
			}
			return sb.ToString();
		}

		public virtual void RenderInputControlSeparator(StringBuilder html, ReportParameterWithData lastReportParam, bool hasMoreControls)
		{
			// A line break goes only between controls, and only when the viewer does not use the
			// mini UI style.
			if (!_viewerOptions.UseUIMiniStyle & hasMoreControls)
			{
				html.Append("</br>");
			}
		}

		/// <summary>
		/// Returns the control type name ("dropdown", "multidropdown", "text", "date", "radio", or
		/// empty when no case matches) as Key and the HTML as Value. Selection is changed in place
		/// during dependency syncing, so the caller and later renders see the pruned or filled
		/// selection.
		/// </summary>
		protected virtual KeyValuePair<string, string> RenderInputControl(ReportParameterWithData rpToRefresh, bool selectAll, List<ReportParameterWithData> reportParameters, Dictionary<string, System.Collections.IEnumerable> reportParameterDependencies)
		{
			// Choices filterd by depends
			var currentChoices = rpToRefresh.Choices.ToDictionary(k => k.Key, v => v.Value);

			// Sync selection and available choices depending on dependencies
			if ((reportParameterDependencies != null) && reportParameterDependencies.ContainsKey(rpToRefresh.Guid))
			{
				var parentRp = reportParameters.Where(i => i.Guid == rpToRefresh.ParentGuid).First();
				// With nothing chosen in the direct parent, the child offers no choices and its
				// selection is emptied.
				if (parentRp.Selection.Count == 0)
				{
					currentChoices.Clear();
					rpToRefresh.Selection.Clear();
				}
				else
				{
					// Recursively iterate and flatten array as needed on multiline multilevel dependency tree
					var chain = new List<ReportParameterWithData>();
					// Build chain to target rp
					chain.Add(rpToRefresh);
					// Walks ParentGuid links upward, inserting each ancestor at the front, until a
					// ParentGuid matches no parameter; chain[0] ends as the root and the last
					// element is the parameter being rendered.
					while (true)
					{
						var p = reportParameters.Where(i => i.Guid == chain[0].ParentGuid).FirstOrDefault();
						if (p == null)
							break;
						chain.Insert(0, p);
					}
					// Traverse from dependency root
					System.Collections.IEnumerable currentDepends = reportParameterDependencies[chain[1].Guid];
					// The whole tree is read from the entry of chain[1], the root's direct child,
					// and each ancestor index filters one level by that ancestor's selected keys.
					// Example: entry {"DE": ["Berlin","Hamburg"], "FR": ["Paris"]} with root
					// selection ["DE"] leaves ["Berlin","Hamburg"] as the allowed keys for the
					// child.
					for (var rpIndex = 0; rpIndex < chain.Count; rpIndex++)
					{
						// Last element is target rp. This is not neccessary
						if (rpIndex != chain.Count - 1)
						{
							// Holds only the entries whose value (list level) or key (dictionary
							// level) is in this ancestor's Selection.
							System.Collections.IEnumerable flattenedChain;
							// Traverse selection to control
							if (currentDepends is List<string>)
								flattenedChain = (currentDepends as List<string>).Where(i => chain[rpIndex].Selection.Contains(i)).ToList();
							else
								flattenedChain = (currentDepends as Dictionary<string, System.Collections.IEnumerable>).Where(i => chain[rpIndex].Selection.Contains(i.Key)).ToDictionary(i => i.Key, i => i.Value);

							// Take target element of tree, remove bad elements or step deeper
							if (currentDepends is List<string>)
							{
								// Finished for traverse. The target element is a list. Set it to to be refreshed as dependent.
								currentDepends = flattenedChain;
							}
							else
							{
								//Step deeper
								var firstChild = (currentDepends as Dictionary<string, System.Collections.IEnumerable>).First();
								// Depth is decided from the first entry of the unfiltered level,
								// so all entries of a level must share one shape, and an empty
								// level makes First() throw.
								if (firstChild.Value.GetType().IsAssignableFrom(typeof(List<string>)))
								{
									// Lists of all selected branches are concatenated; duplicate
									// keys are kept, which does not affect the Contains test
									// later.
									var result = new List<string>();
									foreach (var dependendBuffer in flattenedChain as Dictionary<string, System.Collections.IEnumerable>)
									{
										result.AddRange(dependendBuffer.Value as List<string>);
									}
									// Finished for traverse. Set depend as list
									currentDepends = result;
								}
								else
								{
									// Build next dependency tree
									currentDepends = new Dictionary<string, System.Collections.IEnumerable>();
									// Merges the nested dictionaries of all selected branches into
									// one level; the same key under two branches makes Add throw
									// an ArgumentException.
									foreach (var buffer in flattenedChain as Dictionary<string, System.Collections.IEnumerable>)
									{
										foreach (var newDependent in buffer.Value as Dictionary<string, System.Collections.IEnumerable>)
										{
											(currentDepends as Dictionary<string, System.Collections.IEnumerable>).Add(newDependent.Key, newDependent.Value);
										}
									}
								}
							}
						}
						else
						{
							// Validate target rp selection
							// Set now the choices to available tree members
							currentChoices = rpToRefresh.Choices.Where(i => (currentDepends as List<string>).Contains(i.Key)).ToDictionary(i => i.Key, i => i.Value);
							// Check if current is still part of tree. If the target rp is null we still have to select the whole tree.
							if (currentChoices.Count > 0)
							{
								// currentChoices now holds only the target's choices whose keys
								// are in the final key list; with none left, the selection is not
								// touched here.
								if (rpToRefresh.Selection.Count > 0)
								{
									// Only the first selected key is tested; while it is still
									// offered, the rest of the selection is kept as is.
									if (!currentChoices.Any(i => i.Key == rpToRefresh.Selection[0]))
									{
										// Sync selection and available choices
										rpToRefresh.Selection = rpToRefresh.Selection.Where(i => currentChoices.ContainsKey(i)).ToList();
										// Example: selection ["Paris"] after the parent switched
										// to "DE" filters to [], so Berlin and Hamburg both become
										// selected below.
										if (rpToRefresh.Selection.Count == 0)
											selectAll = true;
									}
								}
							}
						}
					}
				}
				// Manual whole tree selection
				if (selectAll)
					rpToRefresh.Selection = currentChoices.Select(x => x.Key).ToList();
			}


			var sb = new StringBuilder();
			string controlType = string.Empty;
			// A parameter with dependents gets an onchange that calls the page's
			// refreshReportParams.
			var hasDependent = !string.IsNullOrWhiteSpace(ReportParametersHelper.GetReportParameterDependencies(rpToRefresh.Guid, reportParameters));
			string refreshDependent = hasDependent ? "onchange='refreshReportParams(this);'" : string.Empty;
			// SourceMode values without a case here yield empty markup and an empty control type.
			switch (rpToRefresh.SourceMode)
			{
				case ReportParameterSourceMode.Choices:
				case ReportParameterSourceMode.ChoicesInternalOnly:
					if (rpToRefresh.MultipleChoice)
					{
						controlType = "multidropdown";
						RenderCheckListDropdownHtml(sb, rpToRefresh.Selection, currentChoices, refreshDependent);
					}
					else
					{
						controlType = "dropdown";
						sb.AppendFormat("<select {0}>", refreshDependent);
						// If no option ends up selected, a hidden, disabled, empty option is
						// marked selected so the box shows blank rather than the first real
						// choice.
						var found = false;
						foreach (var c in currentChoices)
						{
							var selected = rpToRefresh.Selection.Contains(c.Key);
							found |= selected;
							sb.AppendFormat("<option value='{0}' {1}>{2}</option>", HttpUtility.HtmlAttributeEncode(c.Key),
								selected ? "selected" : string.Empty,
								HttpUtility.HtmlEncode(string.IsNullOrEmpty(c.Value) ? EmptyValuePlaceholder : c.Value));
						}
						if (!found)
							sb.Append("<option selected disabled hidden value=''></option>");
						sb.Append("</select>");
					}
					break;
				case ReportParameterSourceMode.FreeInput:
					switch (rpToRefresh.ControlType)
					{
						case ReportParameterControlType.String:
							var pSelection = string.Empty;
							// Selection[0] is in stored form and GetVariantFromProfContents turns
							// it back into an object; Date sources are cast to DateTime and
							// printed with DatePattern under the invariant culture, others via
							// ToString().
							if (rpToRefresh.Selection.Count > 0)
							{
								if (rpToRefresh.SourceType == ReportParameterSourceType.Date)
								{
									var dt = (DateTime)LlCore.GetVariantFromProfContents(rpToRefresh.Selection[0]);
									pSelection = dt.ToString(DatePattern, CultureInfo.InvariantCulture);
								}
								else
									pSelection = LlCore.GetVariantFromProfContents(rpToRefresh.Selection[0]).ToString();
							}
							controlType = "text";
							sb.AppendFormat("<input type='text' value='{0}' />", HttpUtility.HtmlAttributeEncode(pSelection));
							break;
						case ReportParameterControlType.Date:
							controlType = "date";
							var currentDate = string.Empty;
							// A DBNull value counts as no selection and leaves the field empty;
							// otherwise only the date part is kept.
							if (rpToRefresh.Selection.Count > 0 && LlCore.GetVariantFromProfContents(rpToRefresh.Selection[0]) != System.DBNull.Value)
							{
								var dt = (DateTime)LlCore.GetVariantFromProfContents(rpToRefresh.Selection[0]);
								currentDate = dt.Date.ToString(DatePattern, CultureInfo.InvariantCulture);
							}
							// For nullable parameters, a checkbox labeled NullUiValue and keyed
							// with NullKey is checked when no date is set; the picker is still
							// emitted, then filled with today's date and flagged
							// data-initalInvisible.
							if (rpToRefresh.MayBeNull)
							{
								bool initallyInvisible = string.IsNullOrEmpty(currentDate);
								// Escapes &, < and > before the label is written, storing the
								// escaped text back on the parameter.
								rpToRefresh.NullUiValue = rpToRefresh.NullUiValue.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
								sb.Append("<fieldset data-role='controlgroup'>");
								sb.AppendFormat("<label>{0}<input type='checkbox' data-rp-key='{1}' {2} {3} onchange='toggleDatePicker(this);' data-rp-guid='{4}'></label>", rpToRefresh.NullUiValue, rpToRefresh.NullKey, initallyInvisible ? "checked" : string.Empty, refreshDependent, rpToRefresh.Guid);
								if (initallyInvisible)
									sb.AppendFormat("<input id='{0}' class='ll-datetimepicker' type='text' value='{1}' data-initalInvisible='true'/>", rpToRefresh.Guid, DateTime.Now.Date.ToString(DatePattern));
								else
									sb.AppendFormat("<input id='{0}' class='ll-datetimepicker' type='text' value='{1}'/>", rpToRefresh.Guid, currentDate);
								sb.Append("</fieldset>");
							}
							else
								sb.AppendFormat("<input type='text' class='ll-datetimepicker' value='{0}'/>", currentDate);
							break;
						case ReportParameterControlType.DateTime:
							{
								// Shares the "date" control type with plain dates; only the
								// ll-datetimepickerwithtime class and the DatePattern +
								// TimePattern format differ.
								controlType = "date";
								var currentDateTime = string.Empty;
								if (rpToRefresh.Selection.Count > 0 && LlCore.GetVariantFromProfContents(rpToRefresh.Selection[0]) != System.DBNull.Value)
								{
									currentDateTime = ((DateTime)LlCore.GetVariantFromProfContents(rpToRefresh.Selection[0])).ToString(DatePattern + TimePattern, CultureInfo.InvariantCulture);
								}
								if (rpToRefresh.MayBeNull)
								{
									bool initallyInvisible = string.IsNullOrEmpty(currentDateTime);
									rpToRefresh.NullUiValue = rpToRefresh.NullUiValue.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
									sb.Append("<fieldset data-role='controlgroup'>");
									sb.AppendFormat("<label>{0}<input type='checkbox' data-rp-key='{1}' {2} {3} onchange='toggleDatePicker(this);' data-rp-guid='{4}'></label>", rpToRefresh.NullUiValue, rpToRefresh.NullKey, initallyInvisible ? "checked" : string.Empty, refreshDependent, rpToRefresh.Guid);
									if (initallyInvisible)
										sb.AppendFormat("<input id='{0}' class='ll-datetimepickerwithtime' type='text' value='{1}' data-initalInvisible='true'/>", rpToRefresh.Guid, DateTime.Now.ToString(DatePattern));
									else
										sb.AppendFormat("<input id='{0}' class='ll-datetimepickerwithtime' type='text' value='{1}'/>", rpToRefresh.Guid, currentDateTime);
									sb.Append("</fieldset>");
								}
								else
									sb.AppendFormat("<input type='text' class='ll-datetimepickerwithtime' value='{0}'/>", currentDateTime);
							}
							break;
						// Free numeric input is rendered from the choices list: check-list when
						// MultipleChoice, otherwise radio buttons.
						case ReportParameterControlType.Integer:
						case ReportParameterControlType.Float:
							if (rpToRefresh.MultipleChoice)
							{
								controlType = "multidropdown";
								RenderCheckListDropdownHtml(sb, rpToRefresh.Selection, currentChoices, refreshDependent);
							}
							else
							{
								controlType = "radio";
								// The parameter guid becomes the radio group name, so at most one
								// button per parameter is on.
								RenderRadioButtonsHtml(sb, rpToRefresh.Selection, currentChoices, refreshDependent, rpToRefresh.Guid);
							}
							break;
					}
					break;
			}
			return new KeyValuePair<string, string>(controlType, sb.ToString());
		}

		/// <summary>
		/// Emits a collapsible fieldset titled StringSelectValues + "..." with one checkbox per
		/// choice, checked when its key is in selection; onchange is the dependents hook or empty.
		/// </summary>
		public virtual void RenderCheckListDropdownHtml(StringBuilder result, List<string> selection, Dictionary<string, string> currentChoices, string onchange)
		{
			result.Append("<fieldset data-role='collapsible' data-collapsed-icon='carat-d' data-expanded-icon='carat-u' data-iconpos='right'><legend>");
			result.Append(HttpUtility.HtmlEncode(StringSelectValues + "..."));
			result.Append("</legend><div data-role='controlgroup' class='ctrlGroup'>");
			// The select-all box appears only with more than two choices and starts checked when
			// the counts match, e.g. 3 of 3 selected; keys themselves are not compared.
			if (currentChoices.Count > 2)
			{
				result.AppendFormat("<label>{0}<input type='checkbox' {1} onchange='toggleCheckedReportParams(this);'></label>",
					HttpUtility.HtmlEncode(StringSelectAll),
					selection.Count == currentChoices.Count ? "checked" : string.Empty);
			}

			foreach (var c in currentChoices)
			{
				string nameOrEmptyPlaceholder = string.IsNullOrEmpty(c.Value) ? EmptyValuePlaceholder : c.Value;
				result.AppendFormat("<label>{0}<input type='checkbox' data-rp-key='{1}' {2} {3}></label>", HttpUtility.HtmlEncode(nameOrEmptyPlaceholder), HttpUtility.HtmlAttributeEncode(c.Key), selection.Contains(c.Key) ? "checked" : string.Empty, onchange);
			}
			result.Append("</div></fieldset>");
		}
		/// <summary>
		/// Unlike the other renderers, an empty choice text is not replaced with
		/// EmptyValuePlaceholder here.
		/// </summary>
		public virtual void RenderRadioButtonsHtml(StringBuilder result, List<string> selection, Dictionary<string, string> currentChoices, string onchange, string rpId)
		{
			result.Append("<fieldset data-role='controlgroup'>");
			foreach (var c in currentChoices)
			{
				result.AppendFormat("<label>{4}<input type='radio' name='{0}' value='{1}' {2} {3}/></label>", rpId, HttpUtility.HtmlAttributeEncode(c.Key), selection.Contains(c.Key) ? "checked" : string.Empty, onchange, HttpUtility.HtmlEncode(c.Value));
			}
			result.Append("</fieldset>");
		}
	}
}
