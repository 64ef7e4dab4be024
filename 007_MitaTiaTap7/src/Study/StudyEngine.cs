using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.PropagationModel;
using NLog;

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Holds the shared NLog logger for detailed study messages.
    /// </summary>
    public static class StudyEngine
    {
        /// <summary>
        /// NLog logger name for detailed messages
        /// </summary>
        /// <remarks>
        /// <para>
        /// This is a suitable choice for NLog output that contains a lot of information related
        /// to propagation and can be used to send this information specifically to one or
        /// more outputs.
        /// </para>
        /// </remarks>
        public const string DetailLoggerName = "StudyEngineDetails";

        static StudyEngine ()
        {
            // Set once in the static constructor, so DetailLog is ready before any use.
            DetailLog = LogManager.GetLogger(DetailLoggerName);
        }

        /// <summary>
        /// NLog logger for detailed study engine messages
        /// </summary>
        public static Logger DetailLog { get; private set; }
    }
}
