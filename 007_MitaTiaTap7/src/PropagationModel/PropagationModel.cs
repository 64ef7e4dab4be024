/*
 * Holds shared constants and an NLog logger for propagation model details.
 */
using MitaTia.Tap7.Geo;
using NLog;

namespace MitaTia.Tap7.PropagationModel
{
    public static class PropagationModel
    {
        /// <summary>
        /// The static constructor fetches the logger by DetailLoggerName once, before the class is
        /// first used.
        /// </summary>
        static PropagationModel ( )
        {
            DetailLog = LogManager.GetLogger (DetailLoggerName);
        }

        /// <summary>
        /// Log
        /// </summary>
        public static Logger DetailLog { get; private set; }
        
        /// <summary>
        /// DetailLog
        /// </summary>
        public const string DetailLoggerName = "PropagationModelDetails";

        /// <summary>
        /// Error code paired with the message format below, whose two placeholders take the antenna
        /// height and the terrain height in metres MSL.
        /// </summary>
        public const int Error_RxAntennaBelowTerrain         = -8888;

        public const string ErrorFormatString_RxAntennaBelowTerrain = "Receiver antenna height {0} m MSL is below the terrain {1} m MSL";

    }
}
