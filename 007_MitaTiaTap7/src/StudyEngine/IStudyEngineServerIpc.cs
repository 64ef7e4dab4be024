/*
 * Declares the server end that matches IStudyEngineClientIpc: Start, Stop, Send and four events
 * whose handlers receive the server. Unlike the client it has no connection or started flag, and
 * its exception event is named SendReceiveException.
 */
#region using
using System;
using MitaTia.Tap7.StudyEngine.Message;
#endregion // using

namespace MitaTia.Tap7.StudyEngine
{
    public delegate void ClientConnectedEventHandler(IStudyEngineServerIpc server);
    public delegate void ClientDisconnectedEventHandler(IStudyEngineServerIpc server);
    public delegate void ClientMessageReceivedEventHandler(IStudyEngineServerIpc server, IStudyEngineMessage message);
    public delegate void ClientMessageExceptionEventHandler(IStudyEngineServerIpc server, IStudyEngineMessage message, Exception ex);

    public interface IStudyEngineServerIpc
    {
        void Start();
        
        void Stop();

        void Send(IStudyEngineMessage message);

        event ClientConnectedEventHandler ClientConnected;

        event ClientDisconnectedEventHandler ClientDisconnected;

        event ClientMessageReceivedEventHandler ClientMessageReceived;

        event ClientMessageExceptionEventHandler SendReceiveException;
    }
}
