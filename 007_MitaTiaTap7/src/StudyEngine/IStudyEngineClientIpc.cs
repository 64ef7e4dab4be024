/*
 * Declares the transport beneath a study engine client: Start and Stop, a HasBeenStarted flag,
 * IsConnected, Send for one IStudyEngineMessage, and four events. Its delegate types match those
 * of IStudyEngineClient but pass an IStudyEngineClientIpc.
 */
#region using
using System;
using MitaTia.Tap7.StudyEngine.Message;
#endregion // using

namespace MitaTia.Tap7.StudyEngine
{
    public delegate void ServerConnectedEventHandler(IStudyEngineClientIpc client);
    public delegate void ServerDisconnectedEventHandler(IStudyEngineClientIpc client);
    public delegate void ServerMessageReceivedEventHandler(IStudyEngineClientIpc client, IStudyEngineMessage message);
    public delegate void ServerMessageExceptionEventHandler(IStudyEngineClientIpc client, IStudyEngineMessage message, Exception ex);
    
    public interface IStudyEngineClientIpc
    {
        bool IsConnected { get; }

        void Start();

        /// <summary>
        /// HasBeenStarted and IsConnected are separate members, so being started and being
        /// connected are reported apart.
        /// </summary>
        bool HasBeenStarted { get;  }
        
        void Stop();

        void Send(IStudyEngineMessage message);

        event ServerConnectedEventHandler ServerConnected;

        event ServerDisconnectedEventHandler ServerDisconnected;

        event ServerMessageReceivedEventHandler ServerMessageReceived;

        event ServerMessageExceptionEventHandler ServerReceiveException;
    }
}
