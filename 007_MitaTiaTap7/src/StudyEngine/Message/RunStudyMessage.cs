namespace MitaTia.Tap7.StudyEngine.Message
{
    using System;

    /// <summary>
    /// This message instructs it's receiver to execute a coverage study.
    /// </summary>
    [Serializable]
    public class RunStudyMessage : IStudyEngineMessage
    {
        /// <summary>
        /// Copied from the study's Id so that the progress, complete and failed replies can be
        /// matched back to this request.
        /// </summary>
        public Guid Id { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// An absolute path, already checked to exist by SubmitStudy before sending.
        /// </summary>
        public string Filename { get; set; }

        public string ResultPath { get; set; }

        public override string ToString()
        {
            return string.Format("Run study {0} '{1}'", this.Name, this.Filename);
        }
    }
}
