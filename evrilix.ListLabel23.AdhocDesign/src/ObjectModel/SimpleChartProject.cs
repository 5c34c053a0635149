/*
 * Chart project that uses a chart layout and takes its identifiers from its chart definition.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class SimpleChartProject : AdhocProject
	{

		public ChartDefinition ChartDefinition;

		public SimpleChartProject()
		{
			Layout = new ChartProjectLayout();
		}

		#region Methods

		public override string ProjectTypeCode => PROJECTTYPE_SIMPLECHART;

		protected override void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			// The constructor does not create ChartDefinition, so it must be assigned before this
			// runs.
			this.ChartDefinition.ExtractUsedIdentifiers(result);
		}
		#endregion
	}
}
