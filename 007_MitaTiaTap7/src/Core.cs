using MitaTia.Tap7.Common.Utility;
using NLog;


namespace MitaTia.Tap7
{
    /// <summary>
    /// Holds the shared NLog logger for Geodata no-data messages, so callers never fetch it by name
    /// themselves.
    /// </summary>
    public static class Core
    {
        /// <summary>
        /// NLog logger name for GEO no-data conditions
        /// </summary>
        public const string GeoNodataLoggerName = "GeoNodata";

        static Core ()
        {
            // Set once in the static constructor, so GeoNodataLog is never null once any member of
            // Core is touched.
            GeoNodataLog = LogManager.GetLogger(GeoNodataLoggerName);
        }

        /// <summary>
        /// NLog logger for diagnostic messages related to Geodata.NoData
        /// </summary>
        public static Logger GeoNodataLog { get; private set; }
    }
}
