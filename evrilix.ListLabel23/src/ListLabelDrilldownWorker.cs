// Runs one drilldown job that the engine starts from a preview: a print of the drilldown project, then
// reports the job as finished.
using System;

namespace evrilix.ListLabel23
{
	internal class ListLabelDrilldownWorker : ListLabelWorkerBase
	{
		private readonly ListLabel.DrillDownJobFinishedDelegate _finished;
		private DrilldownPrintJobOptions _options;
		private bool _finalized;

		internal ListLabelDrilldownWorker(ListLabel parent, ListLabel.DrillDownJobFinishedDelegate finished)
		{
			_parent = parent;
			_finished = finished;
		}

		internal void SetEventArgs(DrilldownJobEventArgs e)
		{
			_options = new DrilldownPrintJobOptions
			{
				JobId = e.ReturnValue,
				ProjectFile = e.ProjectFile,
				PreviewFileName = e.PreviewFileName,
				Destination = LlPrintMode.Preview,
				BoxType = LlBoxType.None
			};
		}

		internal void Print()
		{
			CreateDebugSinkForWorkerThread();
			try
			{
				if (!_finalized && !string.IsNullOrEmpty(_options.ProjectFile))
					_parent.Print(LlProject.List, _options.ProjectFile, false, LlPrintMode.Preview);
			}
			finally
			{
				ReleaseDebugSinkForWorkerThread();
				_finished(_options.JobId);
			}
		}

		internal void FinalizePrinting() => _finalized = true;
	}
}
