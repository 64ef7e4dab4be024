/*
 * Wraps a generic named-pipe client that exchanges IStudyEngineMessage objects on the pipe named
 * by StudyEngineStatic.StudyEngineIpcName, the same name the server wrapper listens on. Start
 * creates the client once and turns its connect, disconnect, message and error callbacks into this
 * class's events, dropping the connection argument and passing itself as sender. Send pushes
 * messages onto that pipe.
 */
namespace MitaTia.Tap7.StudyEngine
{
    using System;
    using MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper;
    using MitaTia.Tap7.StudyEngine.Message;

    /// <summary>
    /// The local NameDPipe wrapper for the TAP 7 study engine client.
    /// Used to initialize the client side of Windows NamedPipe communications and send messages
    /// </summary>
    public class StudyEngineClientNamedPipe : IStudyEngineClientIpc
    {
        /// <summary>
        /// Null until Start is called; both HasBeenStarted and IsConnected depend on whether it has
        /// been created.
        /// </summary>
        private NamedPipeClient<IStudyEngineMessage> _clientPipe;

        #region Implementation of IStudyEngineClientIpc

        /// <summary>
        /// Is Connected to server engine?
        /// </summary>
        public bool IsConnected { get { return (_clientPipe != null) && _clientPipe.IsConnected; } }

        /// <summary>
        /// Starts this instance.
        /// </summary>
        public void Start()
        {
            // Repeat calls return early, so the callbacks are never attached twice.
            if (HasBeenStarted)
                return;

            _clientPipe = new NamedPipeClient<IStudyEngineMessage>(StudyEngineStatic.StudyEngineIpcName);
            _clientPipe.Connected += (connection) => RaiseServerConnected();
            _clientPipe.Disconnected += (connection) => RaiseServerDisconnected();
            _clientPipe.ServerMessage += (connection, message) => RaiseServerMessageReceived(message);
            _clientPipe.Error += RaiseServerReceiveException;
            _clientPipe.Start();

        }


        public bool HasBeenStarted { get { return _clientPipe != null; } }
        /// <summary>
        /// Stops this instance.
        /// </summary>
        public void Stop()
        {
            // Like Send, this requires Start to have run, since _clientPipe is only created there.
            _clientPipe.Stop();
        }

        /// <summary>
        /// Sends the specified message.
        /// </summary>
        /// <param name="message">The message.</param>
        public void Send(IStudyEngineMessage message)
        {
            _clientPipe.PushMessage(message);
        }

        #region Events

        public event ServerConnectedEventHandler ServerConnected;
        public event ServerDisconnectedEventHandler ServerDisconnected;
        public event ServerMessageReceivedEventHandler ServerMessageReceived;
        public event ServerMessageExceptionEventHandler ServerReceiveException;


        /// <summary>
        /// The delegate is copied to a local so that a concurrent unsubscribe cannot null it
        /// between the check and the call.
        /// </summary>
        private void RaiseServerConnected()
        {
            var evt = this.ServerConnected;

            if (evt != null)
                evt(this);
        }

        private void RaiseServerDisconnected()
        {
            var evt = this.ServerDisconnected;

            if (evt != null)
                evt(this);
        }

        private void RaiseServerMessageReceived(Tap7.StudyEngine.Message.IStudyEngineMessage msg)
        {
            var evt = ServerMessageReceived;

            if (evt != null)
                evt(this, msg);
        }

        /// <summary>
        /// Pipe errors have no associated message, so null is passed in its place alongside the
        /// exception.
        /// </summary>
        private void RaiseServerReceiveException(Exception ex)
        {
            var evt = ServerReceiveException;

            if (evt != null)
                evt(this, null, ex);
        }

        #endregion events

        #endregion implementation
    }
}
