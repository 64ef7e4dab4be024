/*
 * Connects the UI side to a study engine running as a separate local process, then sends it study
 * run requests over a named pipe. ConnectAsync runs DoConnect on a task: it reuses a tracked or
 * already-running engine process or launches the executable, starts the pipe, and waits on an
 * event until the pipe reports a connection or the timeout passes. The pipe's callbacks keep
 * Status and that event in step and re-raise each notification with this client as sender.
 * SubmitStudy validates its paths and then, only while connected, sends a RunStudyMessage.
 */
namespace MitaTia.Tap7.StudyEngine
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Threading;
    using System.Threading.Tasks;
    using MitaTia.Tap7.Common.IO;
    using MitaTia.Tap7.Common.Utility.Extensions;
    using MitaTia.Tap7.Domain.Project;

    /// <summary>
    /// A study engine client that lives on the local computer.
    /// Comprised of a client and a server.
    /// </summary>
    public class LocalStudyEngineClient : IStudyEngineClient
    {
        /// <summary>
        /// Created together with the client and wired to this class's handlers in the constructor;
        /// it is only started on the first connect attempt.
        /// </summary>
        private readonly StudyEngineClientNamedPipe _pipe = new StudyEngineClientNamedPipe();
        /// <summary>
        /// Starts unset; it is set when the pipe reports a connection and reset when the pipe
        /// reports a disconnect, so DoConnect blocks only while no connection exists.
        /// </summary>
        private readonly ManualResetEvent _connectEvent = new ManualResetEvent(false);

        /// <summary>
        /// The filename of the server to run on connect
        /// </summary>
        private readonly string _serverApplicationFilename;

        /// <summary>
        /// The server process
        /// </summary>
        private Process _serverProcess;

        /// <summary>
        /// Throws on a null filename before anything else; the pipe handlers are attached once
        /// here, and every later connect attempt reuses them.
        /// </summary>
        public LocalStudyEngineClient(string serverApplicationFilename)
        {
            serverApplicationFilename.ThrowIfNull();

            this._serverApplicationFilename = serverApplicationFilename;
            Status = StudyEngineClientStatus.Disconnected;


            _pipe.ServerConnected += this.OnServerPipeConnected;
            _pipe.ServerDisconnected += this.OnServerPipeDisconnected;
            _pipe.ServerMessageReceived += this.OnServerPipeMessageReceived;
            _pipe.ServerReceiveException += this.OnServerPipeReceiveException;
        }

        /// <summary>
        /// Is Connected to server engine?
        /// </summary>
        public bool IsConnected { get { return Status == StudyEngineClientStatus.Connected; } }

        /// <summary>
        /// The remote engine client status
        /// </summary>
        /// <value>
        /// The status.
        /// </value>
        public StudyEngineClientStatus Status { get; private set; }

        #region Network Control methods

        /// <summary>
        /// Connects the asynchronous.
        /// </summary>
        /// <returns>Task with sucess flag as result.</returns>
        public Task<bool> ConnectAsync(int timeout_ms)
        {
            // When already connected, no process or pipe work is done and the caller gets a task
            // that already holds true.
            if (IsConnected)
            {
                var tcs = new TaskCompletionSource<bool>();
                tcs.SetResult(true);

                return tcs.Task; // Return a task that's already complete
            }

            // The blocking connect runs on a task-pool task so the caller can await it instead of
            // waiting on the calling thread.
            return Task.Factory.StartNew<bool>(() => DoConnect(timeout_ms));
        }

        #endregion network control methods

        /// <summary>
        /// Submits the specified study.
        /// </summary>
        /// <param name="coverageStudy">The study.</param>
        /// <param name="coverageStudyAbsPath">The coverage study ABS path.</param>
        /// <param name="resultFolderAbsPath">The result folder ABS path.</param>
        /// <returns>True if submitted successfully, false if server not connected</returns>
        /// <exception cref="System.IO.FileNotFoundException">coverageStudyAbsPath does not exist</exception>
        /// <exception cref="System.ArgumentException">resultFolderAbsPath '{0}' is not a valid directory name
        /// </exception>
        public bool SubmitStudy(ICoverageStudy coverageStudy, string coverageStudyAbsPath, string resultFolderAbsPath)
        {
            coverageStudy.ThrowIfNull();
            coverageStudyAbsPath.ThrowIfNull();
            resultFolderAbsPath.ThrowIfNull();


            // Check the input
            //
            if (!File.Exists(coverageStudyAbsPath))
            {
                string msg = string.Format("Submitted study '{0}' absolute path '{1}' does not exist", coverageStudy.Name, coverageStudyAbsPath);
                NLog.LogManager.GetCurrentClassLogger().Error(msg);
                throw new FileNotFoundException(msg);
            }

            if (!DirUtility.IsValidDirname(resultFolderAbsPath))
            {
                string msg = string.Format("Submitted study '{0}' results absolute path '{1}' is not a valid directory name", coverageStudy.Name, resultFolderAbsPath);
                NLog.LogManager.GetCurrentClassLogger().Error(msg);
                throw new ArgumentException(msg);
            }

            // Input is checked before the connection, so a bad path throws even when disconnected,
            // while a valid request made while disconnected just returns false.
            if (!IsConnected)
                return false;

            // Only the study's identifiers and the two paths are sent; the study object itself is
            // not put on the pipe.
            var msgCmd = new Tap7.StudyEngine.Message.RunStudyMessage()
                             {
                                 Id = coverageStudy.Id,
                                 Filename = coverageStudyAbsPath,
                                 Name = coverageStudy.Name,
                                 ResultPath = resultFolderAbsPath
                             };

            _pipe.Send(msgCmd);
            return true;
        }

        #region Events

        public event StudyEngineConnectedEventHandler ServerConnected;
        public event StudyEngineDisconnectedEventHandler ServerDisconnected;
        public event StudyEngineMessageReceivedEventHandler ServerMessageReceived;
        public event StudyEngineMessageExceptionEventHandler ServerReceiveException;
        #endregion events

        /// <summary>
        /// Launching or finding the engine comes first because the pipe connection can only
        /// complete once the server process exists.
        /// </summary>
        private bool DoConnect(int timeout_ms)
        {
            // Launch ther server process
            //
            if (!RunApplication())
                return false;

            // Wait for the server to connect before continuing
            //
            if (!_pipe.HasBeenStarted)
                _pipe.Start();

            // The wait result is ignored: whether it was signalled or timed out, the pipe's own
            // IsConnected decides the return value. A timeout_ms of Timeout.Infinite (-1) waits
            // without limit.
            _connectEvent.WaitOne(timeout_ms);

            return _pipe.IsConnected;
        }

        /// <summary>
        /// Tries three sources in order: the process already tracked, any running process whose
        /// name matches the executable, and finally a new launch. Only the launch can fail, and
        /// only a Win32Exception or FileNotFoundException is turned into a false return here.
        /// </summary>
        private bool RunApplication()
        {

            if (IsServerRunning())
                return true;

            if (FindRunningServerProcess())
                return true;

            bool success = false;

            try
            {
                var psi = new ProcessStartInfo(_serverApplicationFilename);
                _serverProcess = Process.Start(psi);
                success = true;
            }
            catch (System.ComponentModel.Win32Exception w32ex)
            {
                // NotAvailable stays in place until a later pipe connect or disconnect changes
                // Status.
                this.Status = StudyEngineClientStatus.NotAvailable;
                NLog.LogManager.GetCurrentClassLogger().Error(string.Format("Unable to start study engine application '{0}'", _serverApplicationFilename), w32ex);
            }
            catch (FileNotFoundException fofex)
            {
                // Only a missing executable or a Win32 start failure is caught here. Any other
                // start failure propagates out of the connect task.
                this.Status = StudyEngineClientStatus.NotAvailable;
                NLog.LogManager.GetCurrentClassLogger().Error(string.Format("Unable to find study engine application '{0}'", _serverApplicationFilename), fofex);
            }

            return success;
        }

        private bool FindRunningServerProcess()
        {

            // For example, "Engine.exe" gives "Engine", which also matches a process named
            // "EngineHost" because the test is a case-insensitive prefix match.
            var ssn = Path.GetFileNameWithoutExtension(_serverApplicationFilename);

            if (ssn == null)
                return false;

            foreach (var process in Process.GetProcesses())
            {
                Trace.WriteLine(string.Format("TAP 7 UI sees process '{0}'", process.ProcessName));

                // Every process is checked, so when several match, the last one enumerated is the
                // one kept.
                if (process.ProcessName.StartsWith(ssn, StringComparison.OrdinalIgnoreCase))
                {
                    // found it
                    _serverProcess = process;
                }
            }

            // RunApplication calls IsServerRunning first, which leaves the field null unless a
            // live process is tracked, so a true result here means a match was found.
            return _serverProcess != null;
        }

        /// <summary>
        /// Drops the reference to an exited process so that RunApplication goes on to search for or
        /// launch a new one.
        /// </summary>
        private bool IsServerRunning()
        {
            var isRunning = false;
            if (_serverProcess != null)
            {
                if (_serverProcess.HasExited)
                {
                    _serverProcess = null;
                }
                else
                {
                    isRunning = true;
                }
            }

            return isRunning;
        }

        private void OnServerPipeConnected(IStudyEngineClientIpc client)
        {
            // Status changes before the event is set, so code resumed by the wait in DoConnect
            // already sees IsConnected as true.
            Status = StudyEngineClientStatus.Connected;

            _connectEvent.Set();

            // The delegate is copied first, so a handler removed between the null check and the
            // call cannot cause a null reference.
            var evt = ServerConnected;

            if (evt != null)
                evt(this);
        }

        private void OnServerPipeDisconnected(IStudyEngineClientIpc client)
        {
            Status = StudyEngineClientStatus.Disconnected;

            // Resetting makes the next DoConnect wait for a fresh connection instead of passing
            // straight through.
            _connectEvent.Reset();

            var evt = ServerDisconnected;

            if (evt != null)
                evt(this);
        }

        /// <summary>
        /// Forwards the message with this client as sender, so subscribers never see the pipe
        /// object.
        /// </summary>
        private void OnServerPipeMessageReceived(IStudyEngineClientIpc client, Tap7.StudyEngine.Message.IStudyEngineMessage message)
        {
            var evt = ServerMessageReceived;

            if (evt != null)
                evt(this, message);
        }

        private void OnServerPipeReceiveException(IStudyEngineClientIpc client, Tap7.StudyEngine.Message.IStudyEngineMessage message, Exception ex)
        {
            var evt = ServerReceiveException;

            if (evt != null)
                evt(this, message, ex);
        }
    }
}
