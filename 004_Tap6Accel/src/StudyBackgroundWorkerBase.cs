/*
 * Wraps a BackgroundWorker so a derived study runs off the calling thread. Run starts DoWork,
 * which initializes the model and then calls the derived BackgroundWork. The study engine calls
 * ReportProgress as an IStudyProgress, and throttled reports reach the supplied callback through
 * ProgressChanged. ReportProgress returns false once CancelStudy is set. The completion callback
 * fires whether the work succeeded, failed initialization or threw, so callers must check Success.
 */
using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Study;
using System;
using System.ComponentModel;
using System.Threading;

namespace Tap6Accel
{
    abstract class StudyBackgroundWorkerBase : IStudyProgress
    {
        protected readonly BackgroundWorker _worker;
        protected readonly Func<int, int, TimeSpan, bool> _progressReportAction;
        protected readonly Action _studyCompleteAction;
        protected readonly Tap6AccelModel _model;
        protected readonly IAccelModelStatusReporter _statusReporter;
        protected int _updateCount = 1; // default to report all iterations
        
        public IStatisticalDiagnosticTimer StudyTimer { get; protected set; }

        public bool CancelStudy { get; set; }

        public bool Success { get; set; }

        protected StudyBackgroundWorkerBase(Tap6AccelModel model, Func<int, int, TimeSpan, bool> progressReportAction, Action studyCompleteAction, IAccelModelStatusReporter statusReporter)
        {
            _model = model;

            _progressReportAction = progressReportAction;

            _studyCompleteAction = studyCompleteAction;

            _worker = new BackgroundWorker();
            _worker.WorkerReportsProgress = true;
            _worker.ProgressChanged += _worker_ProgressChanged;
            _worker.RunWorkerCompleted += _worker_RunWorkerCompleted;
            _worker.DoWork += _worker_DoWork;

            _statusReporter = statusReporter;
        }

        protected void Run()
        {
            _worker.RunWorkerAsync();
        }

        void _worker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Wait for a bit to allow the Progress window to show up
            Thread.Sleep(100);

            try
            {
                // A failed Initialize has already reported its own error, so this returns quietly
                // and Success stays false.
                if (!_model.Initialize())
                    return;

                BackgroundWork();
            }
            catch (Exception ex)
            {
                // Exceptions are reported here rather than left for RunWorkerCompleted, so the
                // completion callback sees no error.
                _statusReporter.ReportException(ex);
            }
        }

        void _worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            _studyCompleteAction();
        }

        public bool ReportProgress(int i, int n, TimeSpan elapsed)
        {
            int peremf = i / n;

            // The check uses the interval set on the previous call. At i 100 the interval is still
            // 1, so it reports. From i 101 only multiples of 10 report (110, 120, …). From i 1001
            // only multiples of 100 report.
            if ( i % _updateCount == 0 )
                _worker.ReportProgress(peremf, new Tuple<int, int, TimeSpan>(i, n, elapsed));

            // The more iterations, the less we want to slow it down by reporting progress
            if (i >= 1000)
                _updateCount = 100;
            else if (i >= 100 )
                _updateCount = 10;

            return !CancelStudy;
        }

        void _worker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // UserState carries the tuple packed in ReportProgress, so the callback gets the
            // iteration, total and elapsed time.
            Tuple<int, int, TimeSpan> p = (Tuple<int, int, TimeSpan>)e.UserState;

            _progressReportAction(p.Item1, p.Item2, p.Item3);
        }

        protected abstract void BackgroundWork();
    }
}
