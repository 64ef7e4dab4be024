/*
 * Runs a tile study in BackgroundWork using the model's tile definition and study job parameters.
 * It stores the engine's result and marks success once the engine returns.
 */
using System;
using MitaTia.Tap7.Study.Tile;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Common.Diagnostics;

namespace Tap6Accel
{
	class TileStudyBackgroundWorker : StudyBackgroundWorkerBase
	{
		#region Public access
		public ITileDefinition TileStudyJob
		{
			get { return _model.TileParams; }
		}
		public ITileStudyResult TileStudyResult { get; private set; }
		#endregion

		public TileStudyBackgroundWorker(Tap6AccelModel model,
			Func<int, int, TimeSpan, Boolean> progressReportAction,
			Action studyCompleteAction,
			IAccelModelStatusReporter statusReporter)
			: base(model, progressReportAction, studyCompleteAction, statusReporter)
		{
			// Set before Run because BackgroundWork times the engine call with it.
			StudyTimer = new StatisticalDiagnosticTimer() { Name = "TileStudyEngine.Execute", Description = "Total study time" };
			Run();
		}

		protected override void BackgroundWork()
		{
			_model.StatusReporter.SetMessage("- Execute tile study", false);
			StudyTimer.Start();
			// The worker itself is passed as the engine's last argument.
			TileStudyResult = TileStudyEngine.Execute(TileStudyJob, _model.StudyJobParams, this);
			StudyTimer.Stop();
			Success = true;
		}
	}
}
