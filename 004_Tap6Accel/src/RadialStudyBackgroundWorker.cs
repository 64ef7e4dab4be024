/*
 * Runs the radial study engine on the base class's background thread and keeps its result. The
 * status line says contour study when the task is of the contour type.
 */
using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Study.Radial;
using System;

namespace Tap6Accel
{
    class RadialStudyBackgroundWorker : StudyBackgroundWorkerBase
    {
        public IRadialStudyResult RadialStudyResult { get; private set; }

        public RadialStudyBackgroundWorker(Tap6AccelModel model, Func<int, int, TimeSpan, bool> progressReportAction, Action studyCompleteAction, IAccelModelStatusReporter statusReporter)
            : base(model, progressReportAction, studyCompleteAction, statusReporter)
        {
            // Must be assigned before Run, because BackgroundWork starts and stops this timer on
            // the worker thread.
            StudyTimer = new StatisticalDiagnosticTimer() { Name = "RadialStudyEngine.Execute", Description = "Total study time" };

            Run();
        }

        protected override void BackgroundWork()
        {
            string taskName = "- Execute radial study";

            if (_model.Task.TaskType == MitaTia.Tap7.Tap6Compatibility.Tap6TaskType.Contour)
                taskName = "- Execute contour study";

            _model.StatusReporter.SetMessage(taskName, false);

            StudyTimer.Start();

            RadialStudyResult = RadialStudyEngine.Execute(_model.RadialParams, _model.StudyJobParams, this);

            StudyTimer.Stop();

            // Reached only if Execute returns without throwing. An exception skips this line and
            // is reported by the base class's DoWork handler.
            Success = true;
        }
    }
}
