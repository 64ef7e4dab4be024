/*
 * Runs a radial target study in BackgroundWork. For each radial, a constant-azimuth path from the
 * facility to the radial's end point is studied, the results are collected in radial order, and
 * progress is reported after each one. Cancellation works in two ways: ReportProgress returning
 * false stops the radial loop, and the nested progress object lets each path study see
 * CancelStudy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Diagnostics;
using MitaTia.Tap7.Tap6Compatibility;
using NLog;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common.Diagnostics;

namespace Tap6Accel
{
	class TargetStudyBackgroundWorker : StudyBackgroundWorkerBase
	{
		#region DummyProgressReporter
		/// <summary>
		/// Ignores the counts it receives and only answers whether to go on, which is false once
		/// CancelStudy is set.
		/// </summary>
		private class DummyProgressReporter : IStudyProgress
		{
			private readonly StudyBackgroundWorkerBase _worker;
			public DummyProgressReporter(StudyBackgroundWorkerBase worker)
			{
				this._worker = worker;
			}
			public Boolean ReportProgress(int i, int n, TimeSpan elapsed)
			{
				return !_worker.CancelStudy;
			}
		}
		#endregion

		public TargetStudyBackgroundWorker(Tap6AccelModel model,
			Func<int, int, TimeSpan, Boolean> progressReportAction,
			Action studyCompleteAction,
			IAccelModelStatusReporter statusReporter)
			: base(model, progressReportAction, studyCompleteAction, statusReporter)
		{
			// Assigned before Run because BackgroundWork starts and stops this timer.
			StudyTimer = new StatisticalDiagnosticTimer() { Name = "TargetStudyEngine.Execute", Description = "Total study time" };
			Run();
		}

		protected override void BackgroundWork()
		{
			_model.StatusReporter.SetMessage("- Execute target study", false);
			StudyTimer.Start();
			Execute();
			StudyTimer.Stop();
			Success = true;
		}
		private void Execute()
		{
			var task = _model.Task;
			var sp = task.RadialStudyParameters;
			var radials = sp.Tap6Radials;
			var results = new List<IStudyPathResult>(radials.Count);
			var progressReporter = new DummyProgressReporter(this);

			// start it off
			ReportProgress(0, radials.Count, new TimeSpan());
			Boolean bContinue = true;
			Stopwatch sw = new Stopwatch();
			sw.Start();
			for (int r = 0; bContinue && r < radials.Count; r++)
			{
				var radial = radials[r];
				// Null radials are logged and skipped, so results can hold fewer entries than
				// there are radials.
				if (radial == null)
				{
					LogManager.GetCurrentClassLogger().Error("one of target study radials is null");
				}
				else
				{

					var path = new Wgs84ConstantAzimuthPath(task.Fac.Location, radial.EndPoint, sp.TopoStep);
					var studyResult = PathStudyEngine.Execute(_model.StudyJobParams,
						path, path.Distance_m, progressReporter);
					results.Add(studyResult);
					// Reports the zero-based index r after radial r finishes. With 10 radials the
					// calls are 0 (start), then 0 through 9, then 10 of 10 if not cancelled.
					bContinue = ReportProgress(r, radials.Count, sw.Elapsed);
					if (LogManager.GetCurrentClassLogger().IsTraceEnabled)
					{
						Logger logger = LogManager.GetCurrentClassLogger();
						logger.Trace("Elevations @ {0} deg:", radial.Azimuth_deg);
						for (int i = 0; i < path.ElevationList.Count; i++)
						{
							logger.Trace("   {0}: {1}", i, path.ElevationList[i]);
						}
					}
				}
			}
			sw.Stop();
			// if still going, send a 100% message
			if (bContinue) ReportProgress(radials.Count, radials.Count, sw.Elapsed);
			// Assigned whether the loop finished or was cancelled, so after a cancellation it
			// holds the partial results.
			StudyResult = results;
		}
		/// <summary>
		/// Copy of results at end of run
		/// Null if the run did not complete
		/// </summary>
		public IList<IStudyPathResult> StudyResult { get; private set; }
	}
}
