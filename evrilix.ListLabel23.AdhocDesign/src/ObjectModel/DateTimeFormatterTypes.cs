/*
 * Modes stored as the numeric first part of a date/time format identifier.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public enum DateTimeFormatterTypes
	{
		DateTime = 0,
		DateOnly = 1,
		TimeOnly = 2
	}
}
