#pragma warning disable 1591

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Like ObjectChart, a new gauge needs its type up front. The one-argument constructor appends
	/// it using objectCollection.Count as index.
	/// </summary>
	public class ObjectGauge : ObjectBase
	{
        /// <summary>
        /// Initializes a new instance of the <see cref="ObjectGauge" /> class.
        /// </summary>
        public ObjectGauge(LlDomGaugeType gaugeType, CollectionObjectBases objectCollection) : this(gaugeType, objectCollection, objectCollection.Count)
        {
        }

		/// <summary>
		/// Initializes a new instance of the <see cref="ObjectGauge" /> class.
		/// </summary>
		public ObjectGauge(LlDomGaugeType gaugeType, CollectionObjectBases objectCollection, int index) : base("Gauge", objectCollection, index)
		{
			// Adjusts the freshly created gauge's definition to gaugeType. Loaded gauges keep
			// their stored settings.
			Helper.AdjustGaugeDefinitionSettings(gaugeType, Definition);
		}

		internal ObjectGauge(DomItem item) : base("Gauge", item)
		{
		}

		/// <summary>
		/// See topic `List&amp;Label°  Core API` &raquo; `Definition` property &raquo; `Definition` in help file for details.
		/// </summary>
		public PropertyGaugeDefinition Definition
		{
			get
			{
				return new PropertyGaugeDefinition(GetObject("Definition", true));
			}

		}

		/// <summary>
		/// See topic `List&amp;Label°  Core API` &raquo; `Frame` property &raquo; `Frame` in help file for details.
		/// </summary>
		public PropertyFrame Frame
		{
			get
			{
				return new PropertyFrame(GetObject("Frame", true));
			}
		}

		/// <summary>
		/// See topic `List&amp;Label°  Core API` &raquo; `ExportAsPicture` property &raquo; `ExportAsPicture` in help file for details.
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
