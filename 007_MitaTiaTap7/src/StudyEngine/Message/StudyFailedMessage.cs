namespace MitaTia.Tap7.StudyEngine.Message
{
    using System;

    /// <summary>
    /// This message notifies its receiver that a coverage study has produced an unrecoverable error.
    /// </summary>
    [Serializable]
    public class StudyFailedMessage : IStudyEngineMessage
    {
        /// <summary>
        /// The Id of the study that failed; a failure ends that study's run.
        /// </summary>
        public Guid Id { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// Numeric error code. Its meanings are defined by the engine that sends it.
        /// </summary>
        public int ErrorId { get; set; }

        public string Filename { get; set; }

        public string ResultPath { get; set; }


        public override string ToString()
        {
            return string.Format("Study {0} FAILED '{1}'", this.Name, this.Filename);
        }
    }
}
