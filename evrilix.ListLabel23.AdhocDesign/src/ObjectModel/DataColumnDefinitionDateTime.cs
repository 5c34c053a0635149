/*
 * Date/time column that turns its pipe-separated format identifier into a date, time or combined
 * output formatter built on the target property.
 */
using evrilix.ListLabel23.Dom;
using System;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class DataColumnDefinitionDateTime : DataColumnDefinition
	{
		#region Public Properties
		/// <summary>
		/// Format string for DateTime fields.
		/// Contains (as strings) DateTimeFormatterType first, then custom format strings for ComboBoxEdit: Date first, then Time.
		/// Example: "0|d.m.y|n" - Date 31.01.2015 but no Time.
		/// </summary>
		public string FormatIdentifier { get; set; }

		#endregion

		#region Public Methods

		public override void ApplyOutputFormatter(evrilix.ListLabel23.Dom.PropertyOutputFormatterBase target, AggregateFunctions? aggregateType)
		{
			// With no identifier, no formatter is built and the target is left unchanged.
			if (string.IsNullOrEmpty(this.FormatIdentifier))
				return;

			
			// Part 0 holds the mode number as text; for "1|d.m.y" the mode is "1", so the
			// date-only branch takes "d.m.y" as its template.
			string[] formatParts = this.FormatIdentifier.Split('|');
			string mode = formatParts[0];
			// Modes are compared as text with "0", "1" and "2", so a mode such as "00" or " 1"
			// matches none of them and reaches the exception.
			if (mode == ((int)DateTimeFormatterTypes.DateTime).ToString())
			{
				var formatter = new PropertyOutputFormatterDateTime(target);
				// The combined mode reads parts 1 and 2, and the single modes read part 1; an
				// identifier with too few parts throws IndexOutOfRangeException.
				formatter.Date.FormatTemplate = formatParts[1];
				formatter.Date.FormatType = "0";
				formatter.Time.FormatTemplate = formatParts[2];
				formatter.Time.FormatType = "0";
			}
			else if (mode == ((int)DateTimeFormatterTypes.DateOnly).ToString())
			{
				var formatter = new PropertyOutputFormatterDate(target);
				formatter.FormatTemplate = formatParts[1];
				formatter.FormatType = "0";
			}
			else if (mode == ((int)DateTimeFormatterTypes.TimeOnly).ToString())
			{
				var formatter = new PropertyOutputFormatterTime(target);
				formatter.FormatTemplate = formatParts[1];
				formatter.FormatType = "0";
			}
			else throw new NotImplementedException("Unknown DateTimeFormatterType: " + mode);
		}
		#endregion
	}
}
