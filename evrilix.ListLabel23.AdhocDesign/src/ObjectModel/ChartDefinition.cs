/*
 * Base chart definitions that gather the identifiers a chart uses. ChartDefinition collects these
 * from its source table path, both axes and any auto filters. ThreeAxisChartDefinitionBase then
 * adds either its row definitions or its Z axis, as chosen by UseRowDefinitionsForZ. Each subclass
 * supplies the chart type constant.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public abstract class ChartDefinition : IContainsUsedIdentifiers
	{
		public abstract LlChartType GetLlChartType();

		public string SourceTablePath { get; set; }

		public AxisDefinitionX AxisX { get; set; }

		public AxisDefinitionY AxisY { get; set; }

		public List<AutoFilterDefinition> AutoFilterDefinitions { get; set; }

		public virtual void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			TablePathElement.CreateFromSourceTablePath(SourceTablePath).ExtractUsedIdentifiers(result);

			// A missing axis is skipped, and a null filter list contributes nothing.
			AxisX?.ExtractUsedIdentifiers(result);
			AxisY?.ExtractUsedIdentifiers(result);

			if (AutoFilterDefinitions != null)
			{
				foreach (var f in AutoFilterDefinitions)
				{
					f.ExtractUsedIdentifiers(result);
				}
			}
		}
	}


	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public abstract class ThreeAxisChartDefinitionBase : ChartDefinition
	{

		public AxisDefinitionZ AxisZ { get; set; }

		public bool UseRowDefinitionsForZ { get; set; }

		public List<RowDefinition> RowDefinitions { get; set; }

		public override void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			base.ExtractUsedIdentifiers(result);
			// Rows and the Z axis are exclusive: with the flag set, AxisZ is ignored even if it is
			// assigned, and RowDefinitions must not be null, or the loop throws.
			if (UseRowDefinitionsForZ)
			{
				foreach (var r in RowDefinitions)
				{
					r.ExtractUsedIdentifiers(result);
				}
			} else 
			{
				AxisZ?.ExtractUsedIdentifiers(result);
			}
		}
	}
}
