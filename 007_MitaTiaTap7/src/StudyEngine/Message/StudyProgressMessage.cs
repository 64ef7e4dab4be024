namespace MitaTia.Tap7.StudyEngine.Message
{
    using System;

    /// <summary>
    /// This message notifies its receiver of the study's progress status.
    /// </summary>
    [Serializable]
    public class StudyProgressMessage : IStudyEngineMessage
    {
        /// <summary>
        /// The Id of the study being reported on.
        /// </summary>
        public Guid Id { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// Step and TotalSteps are raw counts. For example, 3 of 12 prints "Study progress 3 / 12";
        /// turning that into a fraction is up to the receiver.
        /// </summary>
        public int Step { get; set; }

        public int TotalSteps { get; set; }

        public override string ToString()
        {
            return string.Format("Study progress {0} / {1}", this.Step, this.TotalSteps);
        }
    }
}
