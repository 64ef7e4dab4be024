namespace MitaTia.Tap7.StudyEngine.Message
{
    using System;

    /// <summary>
    /// This message notifies it's receiver that a "Contour" coverage study is complete.
    /// </summary>
    [Serializable]
    public class ContourStudyCompleteMessage : StudyCompleteMessage
    {
        /// <summary>
        /// Extra result location sent only by contour studies. It is not included in ToString.
        /// </summary>
        public string RadialResultPath { get; set; }

        public override string ToString()
        {
            return string.Format("Contour study complete '{0}'", this.Filename);
        }
    }
}
