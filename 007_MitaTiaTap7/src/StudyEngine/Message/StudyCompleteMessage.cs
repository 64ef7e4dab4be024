/*
 * Serializable notice, sent as an IStudyEngineMessage, that the study with the given Id has
 * finished; it carries the paths of its shapefile, CSV and summary outputs and the time the
 * calculation took.
 */
namespace MitaTia.Tap7.StudyEngine.Message
{
    using System;

    /// <summary>
    /// This message notifies it's receiver that a coverage study is complete.
    /// </summary>
    [Serializable]
    public class StudyCompleteMessage : IStudyEngineMessage
    {
        public Guid Id { get; set; }

        public string Name { get; set; }

        public string Filename { get; set; }

        public string ResultShapefilePath { get; set; }

        public string ResultCsvPath { get; set; }


        public string ResultSummaryPath { get; set; }

        public TimeSpan ResultCalculationTime { get; set; }


        /// <summary>
        /// Reports only Name and Filename, not the result paths or the time.
        /// </summary>
        public override string ToString()
        {
            return string.Format("Study {0} complete '{1}'", this.Name, this.Filename);
        }
    }
}
