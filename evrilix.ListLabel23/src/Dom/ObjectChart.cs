#pragma warning disable 1591

using System;
using System.CodeDom;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// The public constructors take a chart type because a newly created chart's definition is
	/// adjusted to it. The internal constructor leaves a loaded chart's stored definition alone.
	/// </summary>
	public class ObjectChart : ObjectBase
	{

        /// <summary>
        /// Initializes a new instance of the <see cref="ObjectChart" /> class.
        /// </summary>
        public ObjectChart(LlChartType chartType, CollectionObjectBases objectCollection) : this(chartType, objectCollection, objectCollection.Count)
        {
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectChart" /> class.
		/// </summary>
		public ObjectChart(LlChartType chartType, CollectionObjectBases itemCollection, int index) : base("LLX:LLChart", itemCollection, index)
		{
			// Runs after the base constructor has created the object, so Definition can be
			// fetched. The new chart then starts with settings that match chartType.
			Helper.AdjustChartDefinitionSettings(chartType, Definition);
		}

		internal ObjectChart(DomItem item) : base("LLX:LLChart", item)
		{
		}

		/// <summary>
		/// See topic `List&amp;Label® Core API` &raquo; `Definition` property &raquo; `Definition` in help file for details.
		/// </summary>
		public PropertyChartDefinition Definition
		{
			get
			{
				return new PropertyChartDefinition(GetObject("Definition", true));
			}
		}

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `SourceTablePath` property &raquo; `SourceTablePath` in help file for details.
        /// </summary>
        public string SourceTablePath
		{
			get
			{
                // An unknown-property error is absorbed: reading returns an empty string and
                // writing does nothing. Filter behaves the same way. Frame and ExportAsPicture
                // have no such guard, and their errors propagate.
                try
                {
                    return GetProperty("SourceTablePath");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
			}
			set
			{
                try
                {
                    SetProperty("SourceTablePath", value);
                }
                catch (LL_UnknownProperty_Exception) 
                {
                }
			}
		}

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `Filter` property &raquo; `Filter` in help file for details.
        /// </summary>
        public string Filter
		{
			get
			{
                try
                {
                    return GetProperty("Filter");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return String.Empty;
                }
			}
			set
			{
                try
                {
                    SetProperty("Filter", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
			}
		}
        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `Frame` property &raquo; `Frame` in help file for details.
        /// </summary>
        public PropertyFrame Frame
        {
            get
            {
                return new PropertyFrame(GetObject("Frame", true));
            }
        }

        /// <summary>
        /// See topic `List&amp;Label® Core API` &raquo; `ExportAsPicture` property &raquo; `ExportAsPicture` in help file for details.
        /// </summary>
        public string ExportAsPicture
        {
            get
            {
                return GetProperty("ExportAsPicture");
            }
            set
            {
                SetProperty("ExportAsPicture", value);
            }
        }
	}
}
