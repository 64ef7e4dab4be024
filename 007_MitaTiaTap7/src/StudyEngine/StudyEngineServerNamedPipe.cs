/*
 * Server-side counterpart of StudyEngineClientNamedPipe: it listens on the pipe named by
 * StudyEngineStatic.StudyEngineIpcName so the client can find it, and raises ClientConnected,
 * ClientDisconnected, ClientMessageReceived and SendReceiveException with itself as sender. Start
 * creates the pipe server and wires its callbacks. Stop and Send act on that server, so Start must
 * be called before either of them.
 */
namespace MitaTia.Tap7.StudyEngine
{
    using System;
    using MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper;
    using MitaTia.Tap7.Common.Utility.Extensions;
    using MitaTia.Tap7.StudyEngine.Message;

    /// <summary>
    /// The local NameDPipe wrapper for TAP 7 Engine. 
    /// Used to initialize the server side of Windows NamedPipe communications and send and receive messages.
    /// </summary>
    public class StudyEngineServerNamedPipe : IStudyEngineServerIpc
    {
        private NamedPipeServer<IStudyEngineMessage> _serverPipe;

        #region Implementation of IStudyEngineServerIpc

        /// <summary>
        /// Starts this instance.
        /// </summary>
        public void Start()
        {
            // Each call creates, wires and starts a new server object, replacing whichever one
            // _serverPipe held before.
            _serverPipe = new NamedPipeServer<IStudyEngineMessage>(StudyEngineStatic.StudyEngineIpcName);
            _serverPipe.ClientConnected += connection => RaiseClientConnected();
            _serverPipe.ClientDisconnected += connection => RaiseClientDisconnected();
            _serverPipe.ClientMessage += (connection, message) => RaiseClientMessageReceived(message);
            _serverPipe.Error += RaiseSendReceiveException;
            _serverPipe.Start();
        }

        /// <summary>
        /// Stops this instance.
        /// </summary>
        public void Stop()
        {
            _serverPipe.Stop();
        }
        /// <summary>
        /// Sends the specified message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <exception cref="System.ArgumentNullException">message</exception>
        public void Send(Tap7.StudyEngine.Message.IStudyEngineMessage message)
        {
            // A null message throws ArgumentNullException here, before anything reaches the pipe.
            message.ThrowIfNull();

            _serverPipe.PushMessage(message);
        }

        #region Events


        public event ClientConnectedEventHandler ClientConnected;
        public event ClientDisconnectedEventHandler ClientDisconnected;
        public event ClientMessageReceivedEventHandler ClientMessageReceived;
        public event ClientMessageExceptionEventHandler SendReceiveException;

        /// <summary>
        /// Each raiser copies the handler to a local before the null check, so an unsubscribe on
        /// another thread between the check and the call cannot cause a null reference.
        /// </summary>
        private void RaiseClientConnected()
        {
            ClientConnectedEventHandler evt = ClientConnected;

            if (evt != null)
                evt(this);
        }

        private void RaiseClientDisconnected()
        {
            ClientDisconnectedEventHandler evt = ClientDisconnected;

            if (evt != null)
                evt(this);
        }

        private void RaiseClientMessageReceived(Tap7.StudyEngine.Message.IStudyEngineMessage msg)
        {
            ClientMessageReceivedEventHandler evt = ClientMessageReceived;

            if (evt != null)
                evt(this, msg);
        }

        /// <summary>
        /// Pipe errors carry no message, so handlers receive null for it along with the exception.
        /// </summary>
        private void RaiseSendReceiveException(Exception ex)
        {
            ClientMessageExceptionEventHandler evt = SendReceiveException;

            if (evt != null)
                evt(this, null, ex);
        }

        #endregion events

        #endregion implementation
    }
}
