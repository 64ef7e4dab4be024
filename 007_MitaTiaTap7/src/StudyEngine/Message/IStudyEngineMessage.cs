namespace MitaTia.Tap7.StudyEngine.Message
{
    /// <summary>
    /// Marks a message that the study engine client and server exchange over their pipe; each
    /// message class is [Serializable].
    /// </summary>
    public interface IStudyEngineMessage
    {
    }
}
