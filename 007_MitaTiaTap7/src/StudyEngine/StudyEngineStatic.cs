namespace MitaTia.Tap7.StudyEngine
{
    /// <summary>
    /// This class defines general constants used by both engine client and server
    /// </summary>
    public sealed class StudyEngineStatic
    {
        /// <summary>
        /// The name both pipe ends use. Changing it on only one side means the client can never
        /// connect.
        /// </summary>
        public const string StudyEngineIpcName = "MitaTia.Tap7.StudyEngineIpc";
    }
}
