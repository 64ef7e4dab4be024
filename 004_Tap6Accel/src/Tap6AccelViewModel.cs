/*
 * Drives the accelerator's WPF window: it parses the command line, runs a batch of tasks one at a
 * time on background study workers, and writes each finished study's results. At the end it starts
 * the map generator and a TAP 6.1 run for the tasks it set aside. Control starts at a one-shot
 * idle timer, or at the Run command when ManualStart is set, and goes through Initialize into
 * RunStudy, which skips unusable tasks and picks a worker by task type. The worker calls
 * ReportProgress while running and OnStudyComplete at the end; OnStudyComplete saves output and
 * executes the Run command again for the next task. Once the batch is empty, OnAllTasksComplete
 * starts the maps, and RunTap6Tasks follows either at once or after PollForHdmapperToFinish
 * reports that the mapper is done. Elevation and topo-index warnings arrive through NLog delegate
 * targets and are counted in fields that RunStudy resets for each task.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Threading;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.ViewModel;
using Ookii.CommandLine;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Logging;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Study.Contour;
using MitaTia.Tap7.Tap6Compatibility;

using NLog;
using NLog.Config;

namespace Tap6Accel
{
    // ReSharper disable InconsistentNaming
    class Tap6AccelViewModel : NotificationObject, IAccelModelStatusReporter
    {
        /// <summary>
        /// Shown as the window title prefix and in the final "Accelerator has Completed" heading.
        /// </summary>
        public static string MyTapName = "TAP 6.3";

        /// <summary>
        /// Collects the IDs of every task whose results were written (or, in JustMapper mode, every
        /// batch task) so that one map run covers the whole batch.
        /// </summary>
        private readonly Tap6MapGenerator _mapGenerator = new Tap6MapGenerator();
        /// <summary>
        /// Non-null only while a study is running; CmdCancelStudy's can-execute test and the
        /// CancelStudy setter both depend on it.
        /// </summary>
        StudyBackgroundWorkerBase _studyWorker = null;
        /// <summary>
        /// Stays null when the command line fails to parse, which leaves RunButtonVisibility
        /// collapsed and makes Autorun do nothing.
        /// </summary>
        Tap6AccelCmdLine _cmdLine = null;
        readonly Dispatcher _dispatcher = null;
        /// <summary>
        /// One-shot timer: its Tick handler stops it before calling Autorun, so Run fires at most
        /// once from here.
        /// </summary>
        private readonly DispatcherTimer _autorunTimer = null;
        /// <summary>
        /// These three counters are filled by the NLog delegate handlers during a study, reset at
        /// the start of RunStudy, and read by ShowTopoIndexErrors and ShowElevationErrors.
        /// </summary>
        private int _degradedElevationCount = 0;
        private int _nodataElevationCount = 0;
        private int _notSupportedTopoSourceCount = 0;

        GeoModule _gm = null;
        /// <summary>
        /// Set only when every step of Initialize succeeds, so a failed Initialize is tried again
        /// on the next Run.
        /// </summary>
        bool _initialized = false;
        TaskBatch _taskBatch = null;
        /// <summary>
        /// Holds the poller created in GenerateTap6Maps while the mapper process is being watched.
        /// </summary>
        PeriodicPoller _taskCompletePoller;

        public Tap6AccelViewModel(Dispatcher dispatcher)
        {
            // The dispatcher is the target of every BeginInvoke in this class, so it must be the
            // UI thread's dispatcher.
            _dispatcher = dispatcher;
            SetTitle();
            // The status document is built before command-line parsing so that usage text or a
            // parse error can still be shown in it.
            StatusDoc = new FlowDocument();
            // Hanging indent: a 30-unit left margin with a -30 first-line indent makes each
            // message start flush left and its wrapped lines start 30 units in.
            var parStyle = new Style(typeof(Paragraph));
            parStyle.Setters.Add(new Setter(Paragraph.MarginProperty, new Thickness(30, 0, 10, 1)));
            parStyle.Setters.Add(new Setter(Paragraph.TextIndentProperty, -30.0));
            parStyle.Setters.Add(new Setter(Paragraph.FontSizeProperty, 12.0));
            StatusDoc.Resources.Add(typeof(Paragraph), parStyle);

            // On a help request or a parse failure the constructor stops here, so the commands are
            // never created and the autorun timer never starts.
            if (ShowUsageOnly())
                return;

            SetTitleFromCommandLine();
            LastCompleted = 0;
            TotalItems = 100;
            Etc = new TimeSpan();
            TaskBatchN = 1;

            // Cancel is enabled only while a worker exists; Run raises CanExecuteChanged once
            // RunStudy has set the worker.
            CmdCancelStudy = new DelegateCommand(() => CancelStudy = true, () => _studyWorker != null);
            CmdRunStudy = new DelegateCommand(Run);

            // ApplicationIdle priority lets the window finish loading before the first tick, 100
            // ms after construction.
            _autorunTimer = new DispatcherTimer(DispatcherPriority.ApplicationIdle, dispatcher) { Interval = new TimeSpan(0,0,0,0,100)  };
            _autorunTimer.Tick += _autorunTimer_Tick;
            _autorunTimer.Start();
            // DateTime.MinValue marks "no study started yet", which keeps Elapsed at zero.
            StudyStartTime = DateTime.MinValue;
        }

        /// <summary>
        /// A single TaskId takes precedence over a batch list; for example, a batch of just task 7
        /// gives the title "TAP 6.3 - Task 7".
        /// </summary>
        private void SetTitleFromCommandLine()
        {
            if (_cmdLine.TaskId > 0)
            {
                SetTitle("Task " + _cmdLine.TaskId);
            }
            else if (_cmdLine.TaskIdBatch != null)
            {
                var taskIds = new StringBuilder();
                int n = 0;
                foreach (int id in _cmdLine.TaskIdBatch)
                {
                    if (n > 0) taskIds.Append(", ");
                    taskIds.Append(id);
                    n++;
                }
                string plural = (_cmdLine.TaskIdBatch.Length > 1) ? "s " : string.Empty;
                SetTitle("Task" + plural + " " + taskIds);
            }
        }

        /// <summary>
        /// Stopping the timer first keeps Autorun from running again on later idle ticks.
        /// </summary>
        void _autorunTimer_Tick(object sender, EventArgs e)
        {
            _autorunTimer.Stop();
            Autorun();
        }

        /// <summary>
        /// Both this and SwDefaults read through _model, which RunStudy replaces for each task, so
        /// they describe the task currently being run.
        /// </summary>
        public Tap6Task Task
        {
            get
            {
                return _model.Task;
            }
        }

        public Tap6SwDefaultsIni SwDefaults
        {
            get
            {
                return _model.SwDefaults;
            }
        }

        /// <summary>
        /// With ManualStart set, nothing runs until the user invokes CmdRunStudy.
        /// </summary>
        public void Autorun()
        {
            if (_cmdLine != null && !_cmdLine.ManualStart)
                Run();
        }

        /// <summary>
        /// Returns true when only usage text should be shown: either help was requested or parsing
        /// threw. In the help case _cmdLine is still stored, but in the exception case it stays
        /// null.
        /// </summary>
        private bool ShowUsageOnly()
        {
            bool showUsageOnly = false;
            try
            {
                Tap6AccelCmdLine cmdLine = GetCommandlineArguments();
                if (cmdLine.Help)
                {
                    SetMessage(GetUsage(), false);
                    showUsageOnly = true;
                }
                _cmdLine = cmdLine;
            }
            catch (Exception ex)
            {
                NLog.Logger logger = LogManager.GetCurrentClassLogger();
                logger.Error("Bad command line: |{0}|",System.Environment.CommandLine);
                ReportException(ex);
                SetMessage(GetUsage(), false);
                showUsageOnly = true;
            }

            return showUsageOnly;
        }

        /// <summary>
        /// Runs once per process; the NLog hooks are installed before the GeoModule is created so
        /// that elevation warnings from later studies are counted.
        /// </summary>
        private void Initialize()
        {
            if (_initialized) return;

            try
            {
                HookNLog();
                // The runtime environment is logged both before and after SetRuntimeEnvironment so
                // the log shows what that call changed.
                LogRuntimeEnvironment();
                SetRuntimeEnvironment();
                LogRuntimeEnvironment();

                _gm = new GeoModule();
                _gm.Initialize(null);

                _taskBatch = new TaskBatch(_cmdLine, this);
                // TaskBatchN is later used as the mapper time-out in minutes.
                TaskBatchN = _taskBatch.TaskIdList.Count;

                _initialized = true;
            }
            catch (Exception ex)
            {
                ReportException(ex);
                LogRuntimeEnvironment();
            }
        }

        /// <summary>
        /// Entry point for both autorun and CmdRunStudy, and re-executed after each finished,
        /// failed or skipped study to move on to the next task.
        /// </summary>
        private void Run()
        {
            try
            {
                Initialize();
                if (!_initialized) return;
                // JustMapper skips every study and only generates maps for the listed tasks.
                if (_cmdLine.JustMapper)
                {
                    foreach (int id in _taskBatch.TaskIdList)
                    {
                        _mapGenerator.AddTask(id);
                    }

                    GenerateTap6Maps();
                    return;
                }

                RunStudy();
                CmdCancelStudy.RaiseCanExecuteChanged();
            }
            catch (Exception ex)
            {
                ReportException(ex);
                LogRuntimeEnvironment();
            }
        }

        #region Notification property RunButtonVisibility

        /// <summary>
        /// The getter ignores the backing state and derives the value from ManualStart; the setter
        /// only raises the change notification.
        /// </summary>
        public Visibility RunButtonVisibility
        {
            get
            {
                var rv = Visibility.Collapsed;
                if (_cmdLine != null && _cmdLine.ManualStart)
                    rv = Visibility.Visible;

                return rv;
            }

            set
            {
                RaisePropertyChanged(RunButtonVisibilityDepProp);
            }
        }
        public const string RunButtonVisibilityDepProp = "RunButtonVisibility";

        #endregion

        #region Notification property ProgressPercent

        public int ProgressPercent
        {
            get { return _progressPercent; }
            set
            {
                if (value == _progressPercent) return;

                _progressPercent = value;
                RaisePropertyChanged(ProgressPercentDepProp);
            }
        }
        int _progressPercent = 0;
        public const string ProgressPercentDepProp = "ProgressPercent";

        #endregion
        #region Notification property LastCompleted

        public int LastCompleted
        {
            get { return _lastCompleted; }
            set
            {
                if (value == _lastCompleted) return;

                _lastCompleted = value;
                RaisePropertyChanged(LastCompletedDepProp);
            }
        }
        int _lastCompleted = 0;
        public const string LastCompletedDepProp = "LastCompleted";

        #endregion
        #region Notification property TotalItems

        public int TotalItems
        {
            get { return _totalItems; }
            set
            {
                if (value == _totalItems) return;

                _totalItems = value;
                RaisePropertyChanged(TotalItemsDepProp);
            }
        }
        int _totalItems = 0;
        public const string TotalItemsDepProp = "TotalItems";
        #endregion

        #region task batch progress properties
        #region Notification property TaskBatchN

        /// <summary>
        /// Unlike the other notification properties, TaskBatchN, TaskBatchI and CurrentTaskId raise
        /// the change event even when the value is unchanged.
        /// </summary>
        public int TaskBatchN
        {
            get { return _taskBatchN; }
            set
            {
                _taskBatchN = value;
                RaisePropertyChanged(TaskBatchNDepProp);
            }
        }
        int _taskBatchN = 0;
        public const string TaskBatchNDepProp = "TaskBatchN";

        #endregion
        #region Notification property TaskBatchI

        public int TaskBatchI
        {
            get { return _taskBatchI; }
            set
            {
                _taskBatchI = value;
                RaisePropertyChanged(TaskBatchIDepProp);
            }
        }
        int _taskBatchI = 0;
        public const string TaskBatchIDepProp = "TaskBatchI";
        /// <summary>
        /// Counts tasks that are finished, failed or handed on to TAP 6.1, so TaskBatchI climbs
        /// toward TaskBatchN.
        /// </summary>
        private void IncrementTaskProgress()
        {
            TaskBatchI++;
        }

        #endregion

        #region Notification property CurrentTaskId

        public int CurrentTaskId
        {
            get { return _currentTaskId; }
            set
            {
                _currentTaskId = value;
                RaisePropertyChanged(CurrentTaskIdDepProp);
            }
        }
        int _currentTaskId = 0;
        public const string CurrentTaskIdDepProp = "CurrentTaskId";

        #endregion
        #endregion

        private DateTime StudyStartTime { get; set; }

        #region Notification property Elapsed

        /// <summary>
        /// Computed on every read from StudyStartTime, so it only refreshes in the view when a
        /// change event is raised; the Etc setter raises it for that purpose.
        /// </summary>
        public TimeSpan Elapsed
        {
            get
            {
                TimeSpan ts=new TimeSpan(0);
                if (StudyStartTime > DateTime.MinValue)
                    ts = GetTime() - StudyStartTime;
                return ts;
            }
            set
            {
                // The assigned value is never stored; a non-negative one just triggers a re-read
                // of the computed getter.
                if (value.TotalMilliseconds < 0)
                    return;
                RaisePropertyChanged(ElapsedDepProp);
            }
        }
        public const string ElapsedDepProp = "Elapsed";

        private DateTime GetTime()
        {
            return DateTime.Now;
        }


        #endregion
        #region Notification property Etc

        public TimeSpan Etc
        {
            get { return _etc; }
            set
            {
                if (value == _etc) return;

                _etc = value;
                RaisePropertyChanged(EtcDepProp);
                // Each progress report sets Etc, so raising Elapsed here keeps the elapsed time
                // display in step with the estimate.
                RaisePropertyChanged(ElapsedDepProp);
            }
        }
        TimeSpan _etc;
        public const string EtcDepProp = "Etc";

        #endregion

        #region Notification property CancelStudy

        /// <summary>
        /// Once set to true, CancelStudy cannot be set back to false, because the second guard
        /// rejects any change after that.
        /// </summary>
        public bool CancelStudy
        {
            get { return _cancelStudy; }
            set
            {
                if (value == _cancelStudy) return;
                if (_cancelStudy) return;   // cancel is not re-entrant!

                _cancelStudy = value;
                RaisePropertyChanged(CancelStudyDepProp);

                // Passes the request on to the running worker; with no worker the flag is only
                // recorded.
                if (_studyWorker!=null)
                    _studyWorker.CancelStudy = _cancelStudy;
            }
        }
        bool _cancelStudy = false;
        public const string CancelStudyDepProp = "CancelStudy";

        #endregion
        public DelegateCommand CmdCancelStudy { get; private set; }

        public DelegateCommand CmdRunStudy { get; private set; }

        #region Notification property Title

        public string Title
        {
            get { return _title; }
            set
            {
                if (value == _title) return;

                _title = value;
                RaisePropertyChanged(TitleDepProp);
            }
        }
        string _title;
        public const string TitleDepProp = "Title";

        #endregion

        #region Notification property StatusText

        public string StatusText
        {
            get { return _statusText; }
            set
            {
                if (value == _statusText) return;

                _statusText = value;
                RaisePropertyChanged(StatusTextDepProp);
            }
        }
        string _statusText;

        public const string StatusTextDepProp = "StatusText";

        #endregion

        #region Notification property StatusDoc

        public FlowDocument StatusDoc
        {
            get { return _statusDoc; }

            set
            {
                if (ReferenceEquals(value, _statusDoc)) return;

                _statusDoc = value;
                RaisePropertyChanged(StatusDocDepProp);
            }
        }
        public const string StatusDocDepProp = "StatusDoc";
        FlowDocument _statusDoc;

        #endregion

        /// <summary>
        /// Parses the arguments into a Tap6AccelCmdLine; parse errors surface as exceptions, which
        /// ShowUsageOnly catches.
        /// </summary>
        Tap6AccelCmdLine GetCommandlineArguments()
        {
            var parser = new CommandLineParser(typeof(Tap6AccelCmdLine));
            string[] onlyArguments = GetOnlyCommandLineArguments();
            var rv = parser.Parse(onlyArguments);
            return rv as Tap6AccelCmdLine;
        }

        string GetUsage()
        {
            var parser = new CommandLineParser(typeof(Tap6AccelCmdLine));
            var writer = new System.IO.StringWriter();
            // Wraps the usage text at 120 characters.
            parser.WriteUsage(writer,120);
            string rv = writer.ToString();
            return rv;
        }

        Tap6AccelModel _model;

        /// <summary>
        /// Resets the elevation counters, then pulls tasks from the batch until one reads its task
        /// file and is supported (or Development is set). Every rejected task is queued for TAP
        /// 6.1. The accepted task then gets a study worker chosen by its type.
        /// </summary>
        private void RunStudy()
        {
            var okToLoop = true;
            _degradedElevationCount = 0;
            _nodataElevationCount = 0;
            _notSupportedTopoSourceCount = 0;
            while (true)
            {
                // An exhausted batch ends the accelerated phase; the follow-up is posted to the
                // dispatcher instead of being called directly.
                if (!_taskBatch.GetNextTask(_gm))
                {
                    _dispatcher.BeginInvoke(new Action(() => OnAllTasksComplete()));
                    return;
                }

                // StudyStartTime is reset for each task, so Elapsed measures only the current
                // study.
                StudyStartTime = GetTime();
                _model = _taskBatch.Model;
                CurrentTaskId = _model.TaskId;
                if (_model.ReadTaskFile() && (_model.Task.IsSupported || _cmdLine.Development))
                {
                    break;
                }

                // A task that fails to read or is unsupported is queued for TAP 6.1 and counted as
                // progress, and then the loop tries the next one.
                _taskBatch.PushTap6Task(_model.TaskId);
                string warn = String.Format("Task {0} will be run by by TAP 6.1 after all accelerated tasks have been completed", _model.TaskId);
                ((IAccelModelStatusReporter)this).SetMessage(warn,true);
                // The increment is posted through the dispatcher, so it runs after the current
                // call returns instead of immediately.
                _dispatcher.BeginInvoke(new Action(() => IncrementTaskProgress()));
            }

            // Radial and Contour tasks share the radial worker; OnStudyComplete depends on this
            // when it casts the worker for either type.
            if (_model.Task.TaskType == Tap6TaskType.RadialThreshold || _model.Task.TaskType == Tap6TaskType.Contour)
            {
                // Each worker gets ReportProgress and OnStudyComplete as callbacks, plus this
                // object as its status reporter.
                _studyWorker = new RadialStudyBackgroundWorker(_model, ReportProgress, OnStudyComplete, this);
            }
            else if (_model.Task.TaskType == Tap6TaskType.TileThreshold)
            {
                _studyWorker = new TileStudyBackgroundWorker(_model, ReportProgress, OnStudyComplete, this);
            }
            else if (_model.Task.TaskType == Tap6TaskType.TargetThreshold)
            {
                _studyWorker = new TargetStudyBackgroundWorker(_model, ReportProgress, OnStudyComplete, this);
            }
            else
            {
                // An unknown task type is queued for TAP 6.1, and executing the Run command again
                // goes on to the next task; the "started" message is suppressed.
                okToLoop = false;
                SetMessage("Unsupported study type", true);
                _taskBatch.PushTap6Task(_model.TaskId);
                IncrementTaskProgress();
                CmdRunStudy.Execute();
            }

            if (okToLoop)
            {
                string msg = String.Format("{0} study {1} '{2}' started...", Task.TaskType, Task.TaskId, Task.Description);
                ((IAccelModelStatusReporter) this).SetMessage(msg, false);
            }
        }

        /// <summary>
        /// Element 0 of GetCommandLineArgs is the program itself, so it is dropped; for example,
        /// "app.exe /TaskId 5" becomes ["/TaskId", "5"].
        /// </summary>
        private string[] GetOnlyCommandLineArguments()
        {
            var args = Environment.GetCommandLineArgs();
            var onlyArgs = new string[args.Length - 1];
            Array.Copy(args, 1, onlyArgs, 0, onlyArgs.Length);
            return onlyArgs;
        }

        /// <summary>
        /// Writes directly to StatusText and StatusDoc, so it must run on the dispatcher thread;
        /// code on other threads uses the interface version, which posts to the dispatcher.
        /// </summary>
        void SetMessage(string text, bool isError)
        {
            string errorPrefix = isError ? "Error: " : string.Empty;
            // StatusText keeps growing: every message is appended as a new line, with "Error: " in
            // front of errors.
            var sb = new StringBuilder(StatusText, text.Length + errorPrefix.Length + 16);
            sb.Append(errorPrefix);
            sb.AppendLine(text);
            StatusText = sb.ToString();

            GenerateDocument(text, isError);

            Trace.WriteLine(text);
        }

        /// <summary>
        /// Adds a bold heading. The check for more than one block puts a blank paragraph before it
        /// only when the document already has more than one paragraph.
        /// </summary>
        private void Section(string msg)
        {
            if (StatusDoc.Blocks.Count > 1)
            {
                StatusDoc.Blocks.Add(new Paragraph(new LineBreak()));
            }
            var par = new Paragraph(new Run(msg));
            par.Margin = new Thickness(20, 1, 10, 2);
            par.FontWeight = FontWeights.Heavy;
            par.FontSize = 14;
            StatusDoc.Blocks.Add(par);
            RaisePropertyChanged(StatusDocDepProp);
        }

        /// <summary>
        /// Shows and logs the exception and then each inner exception in turn, outermost first.
        /// </summary>
        public void ReportException(Exception ex)
        {
            var logger = LogManager.GetCurrentClassLogger();
            SetMessage(ex.Message,true);
            logger.Error("{0}: '{1}' {2}", ex.GetType().Name, ex.Message, ex.StackTrace);
            for (var iex = ex.InnerException; iex != null; iex = iex.InnerException)
            {
                SetMessage(iex.Message,true);
                logger.Error("{0}: '{1}' {2}", iex.GetType().Name, iex.Message, iex.StackTrace);
            }

            LogRuntimeEnvironment();
        }

        /// <summary>
        /// Each message becomes its own paragraph and picks up the hanging-indent style set in the
        /// constructor; errors are drawn in red.
        /// </summary>
        private void GenerateDocument(string msg, bool isError)
        {
            var run = new Run(msg);
            var par = new Paragraph(run);
            if (isError)
            {
                par.Foreground = Brushes.Red;
            }
            StatusDoc.Blocks.Add(par);

            RaisePropertyChanged(StatusDocDepProp);
        }

        private void SetTitle()
        {
            SetTitle(string.Empty);
        }
        /// <summary>
        /// A blank or whitespace detail leaves the title as MyTapName alone.
        /// </summary>
        private void SetTitle(string detail)
        {
            var title = MyTapName;
            if (!String.IsNullOrWhiteSpace(detail))
            {
                title = title + " - " + detail;
            }
            Title = title;
        }

        /// <summary>
        /// Performs the post-study processing
        /// </summary>
        private void OnStudyComplete()
        {
            // A failed study writes no results and updates no INI file; the batch goes on with the
            // next task, or with the maps and the TAP 6.1 run when none is left.
            if (!_studyWorker.Success)
            {
                // The worker is cleared before CmdRunStudy executes, so the cancel button is
                // disabled and Run can assign a new worker.
                _studyWorker = null;
                CmdCancelStudy.RaiseCanExecuteChanged();
                IncrementTaskProgress();
                CmdRunStudy.Execute();
                return;
            }

            // A cancelled study still counts as successful here and goes on to write whatever
            // results it has.
            if (CancelStudy)
            {
                SetMessage("STUDY CANCELLED!", false);
                SetMessage("Writing incomplete results\n", false);
            }
            // The worker reference is kept in a local so its results can be read after the field
            // is cleared.
            var study = _studyWorker;
            _studyWorker = null;
            CmdCancelStudy.RaiseCanExecuteChanged();
            string msg = String.Format("Study complete in {0:F3} sec",study.StudyTimer.Elapsed);
            SetMessage(msg,false);

            IEnumerable<IStudyPathResult> results = null;
            // Each branch casts the worker to the type RunStudy created for that task type. A
            // contour study uses the radial worker and also writes its contour records.
            if (Task.TaskType == Tap6TaskType.RadialThreshold)
            {
                var radialStudy = study as RadialStudyBackgroundWorker;
                if (radialStudy == null) throw new InvalidOperationException("Study type is radial but background worker is NOT");

                results = radialStudy.RadialStudyResult.Results;
                SaveResultsCsv(results);
                CreateTap6ResultsDatabase(results);
                SummarizeTimers(results,SetMessage);
            }
            else if (Task.TaskType == Tap6TaskType.TargetThreshold)
            {
                var targetStudy = study as TargetStudyBackgroundWorker;
                if (targetStudy == null) throw new InvalidOperationException("Study type is target but background worker is NOT");

                results = targetStudy.StudyResult;
                SaveResultsCsv(results);
                CreateTap6ResultsDatabase(results);
                SummarizeTimers(results,SetMessage);
            }
            else if (Task.TaskType == Tap6TaskType.TileThreshold)
            {
                var tileStudy = study as TileStudyBackgroundWorker;
                if (tileStudy == null) throw new InvalidOperationException("Study type is tile but background worker is NOT");

                results = tileStudy.TileStudyResult.Results;
                SaveResultsCsv(results);
                CreateTap6ResultsDatabase(results);
                SummarizeTimers(results, SetMessage);
            }
            else if (Task.TaskType == Tap6TaskType.Contour)
            {
                var radialStudy = study as RadialStudyBackgroundWorker;
                if (radialStudy == null) throw new InvalidOperationException("Study type is contour but background worker is NOT");

                results = radialStudy.RadialStudyResult.Results;
                SaveResultsCsv(results);
                CreateTap6ResultsDatabase(results);
                SaveContourResults(results);

                SummarizeTimers(results, SetMessage);
            }
            // Writing the INI, queuing the map and writing the summary all happen only after the
            // result files above have been written.
            WriteResultsDataBaseSectionToTaskIni();

            _mapGenerator.AddTask(Task.TaskId);
            ShowTopoIndexErrors(SetMessage);
            ShowElevationErrors(SetMessage);
            WriteSummary(study.StudyTimer.Elapsed,results);
            IncrementTaskProgress();
            // A second study starts through the Run command again; once the batch is empty the map
            // phase is posted to the dispatcher.
            if (_taskBatch.MoreTasks)
            {
                CmdRunStudy.Execute();
            }
            else
            {
                _dispatcher.BeginInvoke(new Action(() => OnAllTasksComplete()));
            }
            
        }

        /// <summary>
        /// Records the results label in the task INI's "Results Data Base" section, for example
        /// "&lt;model short name&gt; RAD" for a radial or contour study. Contour tasks also get a
        /// second label from GetContourDescription. The study's latitude and longitude bounds are
        /// written to the same section.
        /// </summary>
        private void WriteResultsDataBaseSectionToTaskIni()
        {
            string labelSuffix = "???";
            switch (Task.TaskType)
            {
                case Tap6TaskType.RadialThreshold:
                case Tap6TaskType.Contour:
                    labelSuffix = "RAD";
                    break;
                case Tap6TaskType.TargetThreshold:
                    labelSuffix = "TGT";
                    break;
                case Tap6TaskType.TileThreshold:
                    labelSuffix = "TIL";
                    break;
                default:
                    LogManager.GetCurrentClassLogger()
                              .Warn("Unknown task type {0} won't be written correctly to [Results Data Base] in {1}",
                                    Task.TaskType.ToString(), Task.IniPath);
                    break;
            }
            string resultDbLabel = Task.PropagationModel.ShortName + " " + labelSuffix;

            var tini = new IniFile();
            tini.Read(Task.IniPath);
            IDictionary<string, string> section = AddResultsDatabaseValue(tini, resultDbLabel);

            if (Task.TaskType == Tap6TaskType.Contour)
            {
                var contourDescription = GetContourDescription();
                AddResultsDatabaseValue(tini, contourDescription);
            }

            // The bounds are formatted with the thread's current culture, the same culture used
            // for the Number counter.
            var inv = Thread.CurrentThread.CurrentCulture;
            // Min latitude comes from the bottom-right corner and max latitude from the top-left,
            // while min longitude comes from the top-left and max longitude from the bottom-right.
            section["minLat"] = _model.StudyExtent.BottomRight.Latitude_deg.ToString(inv);
            section["maxLat"] = _model.StudyExtent.TopLeft.Latitude_deg.ToString(inv);
            section["minLon"] = _model.StudyExtent.TopLeft.Longitude_deg.ToString(inv);
            section["maxLon"] = _model.StudyExtent.BottomRight.Longitude_deg.ToString(inv);

            // With SafeOutput set, the INI file still on disk is copied under a new name before it
            // is overwritten.
            if (_cmdLine.SafeOutput)
            {
                string workFolder = Path.GetDirectoryName(Task.IniPath);
                string baseName = Path.GetFileNameWithoutExtension(Task.IniPath);
                string newIniPath = FileUtility.GetNextSafeNameForFile(workFolder, baseName, "ini");
                File.Copy(Task.IniPath, newIniPath);
            }

            tini.Write(Task.IniPath);
        }

        /// <summary>
        /// Adds a value under the next RDB key unless it is already present. For example, with
        /// Number=2 a new value is stored as RDB002 and Number becomes 3. A missing or unparsable
        /// Number starts at RDB000. A duplicate value changes nothing.
        /// </summary>
        private IDictionary<string, string> AddResultsDatabaseValue(IniFile tini, string value)
        {
            IDictionary<string, string> section;
            if (tini.SectionNames.Contains("Results Data Base"))
            {
                section = tini.Section("Results Data Base");
            }
            else
            {
                section = tini.AddSection("Results Data Base");
            }
            var inv = Thread.CurrentThread.CurrentCulture;
            if (!section.Values.Contains(value))
            {
                int number;
                if (!section.ContainsKey("Number") || !int.TryParse(section["Number"], out number))
                {
                    number = 0;
                }
                string newKey = string.Format("RDB{0:000}", number);
                section[newKey] = value;
                number++;
                section["Number"] = number.ToString(inv);
            }
            return section;
        }

        /// <summary>
        /// The sink lets the same warning go to the status panel through SetMessage or to the
        /// summary file, which ignores the error flag.
        /// </summary>
        private void ShowTopoIndexErrors(Action<string,bool> messageSink)
        {
            // The count comes from Info-level events on the elevation-index logger.
            if (_notSupportedTopoSourceCount == 0)
                return;
            messageSink("", false);
            var msg = String.Format("WARNING: your topo index contained {0} unsupported file types", _notSupportedTopoSourceCount);
            messageSink(msg, true);
        }

        private void ShowElevationErrors(Action<string,bool> messageSink)
        {
            if (_degradedElevationCount == 0 && _nodataElevationCount == 0)
                return;
            messageSink("",false);
            messageSink("WARNING: one or more points was either not found in your topo sources, or else the topo data contained 'NODATA' points (i.e. no value)",true);
            if (_nodataElevationCount > 0)
            {
                string msg = String.Format("   {0} points had no adjacent elevation values", _nodataElevationCount);
                messageSink(msg,true);
            }
            if (_degradedElevationCount > 0)
            {
                string msg = String.Format("   {0} points had one or more adjacent 'NODATA' elevation values",
                                           _degradedElevationCount);
                messageSink(msg,true);
            }
            messageSink("", false);
        }

        /// <summary>
        /// Writes one DBF record per point over all paths and reports the total count. DbfPath is
        /// read after the writer is disposed.
        /// </summary>
        private void CreateTap6ResultsDatabase(IEnumerable<IStudyPathResult> results)
        {
            var workFolder = Tap6Environment.GetWorkFolder();
            var rdw = new Tap6ResultsDbfWriter(Task, workFolder, true);
            int nPoints = 0;
            using (rdw)
            {
                foreach (var pr in results)
                {
                    nPoints += SaveTap6Result(rdw,pr);
                }
            }
            SetMessage("Wrote " + nPoints + " results to ",false);
            SetMessage("   " + rdw.DbfPath,false);
        }

        /// <summary>
        /// Writes one record per path that has a ContourStudyResult, with the contour description
        /// in place of the other per-point fields; paths without one are skipped. Distances are
        /// converted from metres to kilometres, so 12500 m is stored as 12.5.
        /// </summary>
        private void SaveContourResults(IEnumerable<IStudyPathResult> results)
        {
            var workFolder = Tap6Environment.GetWorkFolder();
            var rdw = new Tap6ResultsDbfWriter(Task, workFolder, false);
            string description = GetContourDescription();
            int n = 0;
            using (rdw)
            {
                foreach (var pr in results)
                {
                    var cpr = pr.PostProcessorResults as ContourStudyResult;
                    if (cpr == null)
                        continue;

                    rdw.WriteResult(0.0,0,0,description,
                        cpr.Point.Point.Latitude_deg, cpr.Point.Point.Longitude_deg,
                        cpr.Point.Azimuth_deg,cpr.Point.Distance_m * 0.001,cpr.Field_dBu, 0, 0);
                    n++;
                }
            }
            SetMessage("Wrote " + n + " contour results to ", false);
            SetMessage("   " + rdw.DbfPath, false);
        }

        /// <summary>
        /// Example: a contour fraction of 0.5 and a field of 34 dBu give "&lt;model short name&gt;
        /// CTR 50.0% 34.000dBu".
        /// </summary>
        private string GetContourDescription()
        {
            var contourPercent = Task.ContourFraction * 100.0;
            var description = string.Format("{0} CTR {1:0.0}% {2:0.000}dBu", Task.PropagationModel.ShortName, contourPercent, Task.ContourField_dBu);
            return description;
        }

        /// <summary>
        /// Writes each point of one path and returns how many it wrote.
        /// </summary>
        private int SaveTap6Result(Tap6ResultsDbfWriter dbfWriter, IStudyPathResult sr)
        {
            int nPoints = 0;
            foreach (var pr in sr.Results)
            {
                double landLoss = 0;
                int anderson = 0;
                // A land-use code is looked up only when land use is enabled and the point has
                // both a descriptor and a source; otherwise 0 is written.
                if (Task.UseLandUse && pr.Point.Point.LandUseDescriptor != null && pr.Point.Point.LandUseDescriptor.Source != null)
                {
                    anderson = GetAnderson(pr);
                }
                if (pr.LandUseLoss_dB.HasValue)
                {
                    landLoss = pr.LandUseLoss_dB.Value;
                }
                // When the result value is a loss in dB, the stored field is the point's
                // Field_dBu; otherwise the result value is written as the field.
                double field = pr.Result.IsValueLoss_dB ? pr.Field_dBu : pr.Result.Value;
                dbfWriter.WriteResult(landLoss,anderson,
                    pr.Point.Point.Elevation_m, pr.Point.Point.Latitude_deg,pr.Point.Point.Longitude_deg,
                    pr.Point.Azimuth_deg, pr.Point.Distance_m*0.001,
                    field, pr.Result.IsError ? 1 : 0, pr.Result.ErrorNum);
                ++nPoints;
            }
            return nPoints;
        }

        /// <summary>
        /// Returns 0 when the source has no encoding or its encoding is not Anderson; the second
        /// case is also logged.
        /// </summary>
        private int GetAnderson(IStudyPointResult spr)
        {
            int anderson = 0;
            if (spr.Point.Point.LandUseDescriptor.Source.Encoding != null)
            {
                var encoding = spr.Point.Point.LandUseDescriptor.Source.Encoding as AndersonLulcEncoding;
                if (encoding != null)
                {
                    var landUse = spr.Point.Point.LandUseDescriptor.LandUse;
                    anderson = encoding.ToNlcd2011(landUse);
                }
                else
                {
                    LogManager.GetCurrentClassLogger().Error("LULC encoding is not Anderson?!");
                }
            }
            return anderson;
        }

        /// <summary>
        /// Worker progress callback: returning false asks the worker to stop. Example: i=3, n=10,
        /// elapsed 2 s gives 30%, and the remaining time is 7*2/3 = 4.667 s, stored as 4 s 666 ms.
        /// </summary>
        bool ReportProgress(int i, int n, TimeSpan elapsed)
        {
            ProgressPercent = i * 100 / n;
            LastCompleted = i;
            TotalItems = n;
            // Despite the name, etTicks is a count of seconds: the average time per finished item
            // multiplied by the items left.
            var etTicks = (n - i) * elapsed.TotalSeconds / i;
            var ms = 1000 * (etTicks - Math.Truncate(etTicks));
            Etc = new TimeSpan(0, 0, 0, (int)etTicks, (int)ms);
            return !CancelStudy;
        }

        /// <summary>
        /// Sends elevation-index events and "GeoNodata" events at Debug level or above to handler
        /// delegates. Rebuilding the configuration applies the new rules to loggers that already
        /// exist.
        /// </summary>
        private void HookNLog()
        {
            HookNLog("Tap6ElevationIndexDelegateTarget", tap6ElevationIndexTarget_LogEventReceived, "MitaTia.Tap7.Tap6Compatibility.Tap6ElevationIndex", LogLevel.Debug);
            HookNLog("ElevationMultisourceDelegateTarget", elevationMultisourceTarget_LogEventReceived, "GeoNodata", LogLevel.Debug);
            LogManager.ReconfigExistingLoggers();
        }

        private void HookNLog(string targetName, Action<LogEventInfo> handler, string loggerNamePattern, LogLevel minLevel)
        {
            var target = new NlogDelegateTarget { Name = targetName};
            target.LogEventReceived += handler;
            LogManager.Configuration.AddTarget(target.Name, target);
            var rule = new LoggingRule(loggerNamePattern, minLevel, target);
            LogManager.Configuration.LoggingRules.Add(rule);
        }

        /// <summary>
        /// Only Error and Fatal events, which rank above Warn, are shown, and they are posted to
        /// the dispatcher. Each Info event counts as one unsupported topo source.
        /// </summary>
        private void tap6ElevationIndexTarget_LogEventReceived(LogEventInfo obj)
        {
            bool bIsError = obj.Level > LogLevel.Warn;
            if (bIsError) _dispatcher.BeginInvoke(new Action<string,bool>(SetMessage), obj.FormattedMessage, true);
            if (obj.Level == LogLevel.Info) _notSupportedTopoSourceCount++;
        }

        /// <summary>
        /// Counts Degraded and NoData interpolation statuses found among the event's parameters;
        /// any other status is ignored.
        /// </summary>
        private void elevationMultisourceTarget_LogEventReceived(LogEventInfo obj)
        {
            var obj2 = obj.Parameters.OfType<RasterInterpolationStatus>();
            foreach (var ris in obj2)
            {
                switch (ris)
                {
                    case RasterInterpolationStatus.Degraded:
                        _degradedElevationCount++;
                        break;
                    case RasterInterpolationStatus.NoData:
                        _nodataElevationCount++;
                        break;
                }
            }
        }

        /// <summary>
        /// Runs only when GenerateCsv is set.
        /// </summary>
        private void SaveResultsCsv(IEnumerable<IStudyPathResult> results)
        {
            if (!_cmdLine.GenerateCsv)
                return;
            var csvName = CalculateCsvName("_Tap6AccelResults");
            int n = 0;
            using (var sw = new StreamWriter(csvName))
            {
                foreach (var sr in results)
                {
                    // The header is written once, taken from the first path that has at least one
                    // point, because n is still zero until rows have been written.
                    if (n == 0 && sr.Results.Count > 0)
                    {
                        var header = "Azimuth,"+sr.Results[0].GetCsvHeader();
                        sw.WriteLine(header);
                    }
                    n += SaveCsvResult(sw, sr);
                }
            }
            SetMessage("Wrote " + n + " results to CSV file:", false);
            SetMessage("   " + csvName, false);
        }

        /// <summary>
        /// Prefixes each point row with the path azimuth, formatted in the invariant culture so the
        /// decimal separator cannot clash with the commas.
        /// </summary>
        private int SaveCsvResult(StreamWriter sw, IStudyPathResult sr)
        {
            int n = 0;
            string azCsv = string.Format(CultureInfo.InvariantCulture, "{0},", sr.Path.Azimuth_deg);
            foreach (var pr in sr.Results)
            {
                sw.WriteLine(azCsv + pr.GetCsv());
                ++n;
            }
            return n;
        }

        /// <summary>
        /// The name is the task INI's base name plus the suffix, placed in the work folder and
        /// passed through FileUtility.GetNextSafeNameForFile.
        /// </summary>
        private string CalculateCsvName(string suffix)
        {
            var workFolder = Tap6Environment.GetWorkFolder();
            var baseFileName = System.IO.Path.GetFileNameWithoutExtension(Task.IniPath) + suffix;
            var rv = FileUtility.GetNextSafeNameForFile(workFolder, baseFileName, "csv");
            return rv;
        }

        /// <summary>
        /// Example: task 42 writes "S0000042_T6.3.txt" in the work folder, with the same timer and
        /// warning text that went to the status panel, followed by the source file lists.
        /// </summary>
        private void WriteSummary(double elapsedTime_s, IEnumerable<IStudyPathResult> results)
        {
            var summaryName = String.Format("S{0:0000000}_T6.3.txt",Task.TaskId);
            var path = Path.Combine(Tap6Environment.GetWorkFolder(), summaryName);
            using (var sw = new StreamWriter(path))
            {
                string s = String.Format("Study completed in {0} sec",elapsedTime_s);
                sw.WriteLine(s);
                sw.WriteLine(string.Empty);

                SummarizeTimers(results,(str,b) => sw.WriteLine(str));
                sw.WriteLine(string.Empty);

                ShowTopoIndexErrors((str, b) => sw.WriteLine(str));
                ShowElevationErrors((str,b) => sw.WriteLine(str));
                sw.WriteLine(string.Empty);

                WriteFileList("Used one or more of the following topo sources:", _model.TopoFileList, str => sw.WriteLine(str));
                sw.WriteLine(string.Empty);

                WriteFileList("Used one or more of the following LULC sources:", _model.LulcFileList, str => sw.WriteLine(str));            
            }
        }

        /// <summary>
        /// A null list writes nothing, not even the heading.
        /// </summary>
        private void WriteFileList(string heading, IEnumerable<string> list, Action<string> write)
        {
            if (list == null)
                return;
            write(heading);
            foreach (var topoFile in list)
            {
                write("   "+topoFile);
            }
        }

        private void SetRuntimeEnvironment()
        {
            NLog.LogManager.GetCurrentClassLogger().Info("Process bitness {0}-bit",(Environment.Is64BitProcess)?"64":"32");

            GdalTap6.SetRuntimeEnvironment(_cmdLine.Development, ReportException);
        }

        /// <summary>
        /// Sums each timer's Total by name over all paths. For example, "Terrain" with 1.2 and 0.8
        /// is reported as "Terrain:  2.000 sec".
        /// </summary>
        private void SummarizeTimers(IEnumerable<IStudyPathResult> results, Action<string,bool> writeTo)
        {
            var dict = new Dictionary<string, double>();
            foreach (var pathResult in results)
            {
                foreach (var timer in pathResult.Timers)
                {
                    double value = 0;
                    if (dict.ContainsKey(timer.Name))
                    {
                        value = dict[timer.Name];
                    }
                    value += timer.Total;
                    dict[timer.Name] = value;
                }
            }
            foreach (var kvp in dict)
            {
                string message = String.Format("{0}:  {1:F3} sec", kvp.Key, kvp.Value);
                writeTo(message,false);
            }
        }


        #region IAccelModelStatusReporter Members

        /// <summary>
        /// These explicit interface members queue the call on the dispatcher, so the workers and
        /// TaskBatch can report from any thread. Casting this to the interface inside the class
        /// picks these queued versions.
        /// </summary>
        void IAccelModelStatusReporter.SetMessage(string msg, bool bIsError)
        {
            _dispatcher.BeginInvoke(new Action<string, bool>(SetMessage), msg, bIsError);
        }

        void IAccelModelStatusReporter.Section(string msg)
        {
            _dispatcher.BeginInvoke(new Action<string>(Section), msg);
        }

        void IAccelModelStatusReporter.ReportException(Exception ex)
        {
            _dispatcher.BeginInvoke(new Action<Exception>(ReportException), ex);
        }

        #endregion

        /// <summary>
        /// Called once the batch has no more tasks, whether or not any study succeeded.
        /// </summary>
        private void OnAllTasksComplete()
        {
            GenerateTap6Maps();
        }

        private void OnAcceleratorCompletelyFinished()
        {
            IAccelModelStatusReporter msr = this;
            msr.Section(MyTapName+" Accelerator has Completed");
        }

        /// <summary>
        /// Sets up and runs the Tap6SwHdCovRun.exe to execute all tasks "missed" by the accelerator
        /// </summary>
        /// <param name="poller">the task completion poller (ignored)</param>
        private void RunTap6Tasks(PeriodicPoller poller)
        {
            IAccelModelStatusReporter msr = this;
            // Only tasks queued by PushTap6Task during the batch are handed to TAP 6.1.
            if (_taskBatch.Tap6TaskList.Count > 0)
            {
                var hdCovRun = new Tap6SwHdCovRun();
                hdCovRun.Run(_taskBatch.Tap6TaskList, _cmdLine, this);
                if (hdCovRun.StartedSuccessfully)
                {
                    msr.SetMessage("Please wait for TAP6.1 to finish", false);
                }
                else
                {
                    msr.SetMessage("Failed to run TAP6.1 coverages", true);
                }
            }
            OnAcceleratorCompletelyFinished();
        }

        /// <summary>
        /// Runs the map generator as a separate process. If no process was started,
        /// the remaining tasks are run right away; otherwise they are run once the
        /// map generator has finished.
        /// </summary>
        private void GenerateTap6Maps()
        {
            // A null process means no map run was started, so the TAP 6.1 step follows at once. On
            // a failed start, only the error is reported and RunTap6Tasks is not reached on this
            // branch.
            Process mapProcess = _mapGenerator.GenerateMaps(_cmdLine, this);
            if (mapProcess == null)
            {
                RunTap6Tasks(null);
            }
            else if (!_mapGenerator.StartedSuccessfully)
            {
                IAccelModelStatusReporter model = this;
                model.SetMessage("Failed to generate coverage maps", true);
            }
            else 
                _taskCompletePoller = new PeriodicPoller(_dispatcher, PollForHdmapperToFinish, new TimeSpan(0, 0, 0, 2),  RunTap6Tasks);
        }

        /// <summary>
        /// Poll function for maps to be created (i.e. Tap6HdMapper64.exe to finish)
        /// </summary>
        /// <param name="poller">the poller object, that contains the run time</param>
        /// <returns>whether the map generator has finished running</returns>
        private bool PollForHdmapperToFinish(PeriodicPoller poller)
        {
            double ttl_m = TaskBatchN;    // total time allowed in minutes; 1 minute per task
            bool timeout = poller.RunTime.TotalMinutes >= ttl_m;
            bool isDone = _mapGenerator.IsMapGenDone(100) | timeout;
            IAccelModelStatusReporter model = this;

            if (timeout)
            {
                string finishedMsg = string.Format("Mapper is still running after {0} minutes", ttl_m);
                model.SetMessage(finishedMsg, false);
                return isDone;
            }

            if (isDone)
            {
                model.SetMessage("Mapper has finished", false);
            }
            else // After every 30 seconds, update status
            {
                // With a 2-second poll period this is 15, so the waiting message appears on every
                // 15th poll.
                int period_30s = (int) (30.0/poller.PollPeriod.TotalSeconds);
                if (poller.PollCount%period_30s == 0)
                {
                    model.SetMessage("...waiting for Mapper...", false);
                }
            }
            return isDone;
        }

        /// <summary>
        /// Called before and after runtime setup, and again after any exception, so the log holds
        /// the environment at each point.
        /// </summary>
        private static void LogRuntimeEnvironment()
        {
            GdalTap6.LogRuntimeEnvironment();
        }
    }
}
