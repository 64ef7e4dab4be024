/*
 * Declares the client a program uses to reach a study engine. ConnectAsync takes a timeout in _ms
 * and yields a bool. SubmitStudy hands over a coverage study together with its own path and a
 * result folder path, and returns a bool. Four events report connection, disconnection, incoming
 * messages, and exceptions tied to a message.
 */
#region using
using System.Threading.Tasks;
using MitaTia.Tap7.Domain.Project;
#endregion // using

namespace MitaTia.Tap7.StudyEngine
{
    /// <summary>
    /// Each handler receives the client that raised the event, so one handler can serve several
    /// clients; the exception handler also receives the message involved.
    /// </summary>
    public delegate void StudyEngineConnectedEventHandler(IStudyEngineClient client);
    public delegate void StudyEngineDisconnectedEventHandler(IStudyEngineClient client);
    public delegate void StudyEngineMessageReceivedEventHandler(IStudyEngineClient client, Message.IStudyEngineMessage message);
    public delegate void StudyEngineMessageExceptionEventHandler(IStudyEngineClient client, Message.IStudyEngineMessage message, System.Exception ex);

    
    public interface IStudyEngineClient
    {
        bool IsConnected { get;  }

        /// <summary>
        /// A three-state StudyEngineClientStatus kept beside the plain IsConnected flag, so
        /// NotAvailable can be told apart from Disconnected.
        /// </summary>
        StudyEngineClientStatus Status { get; }

        Task<bool> ConnectAsync(int timeout_ms);

        bool SubmitStudy(ICoverageStudy coverageStudy, string coverageStudyAbsPath, string resultFolderAbsPath);        

        event StudyEngineConnectedEventHandler ServerConnected;

        event StudyEngineDisconnectedEventHandler ServerDisconnected;

        event StudyEngineMessageReceivedEventHandler ServerMessageReceived;

        event StudyEngineMessageExceptionEventHandler ServerReceiveException;
    }
}
