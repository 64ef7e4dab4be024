/*
 * Supplies shared GDAL settings: a logger for detailed GDAL messages, created once by the static
 * constructor, and the GDAL_DATA variable name with its current value.
 */
using System;
using OSGeo;
using OSGeo.OGR;
using OSGeo.OSR;
using NLog;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    internal static class Gdal
    {
        #region Public Constants

        /// <summary>
        /// Name of the logger for GDAL detailed messages
        /// </summary>
        public const string DetailLoggerName = "GdalDetails";

        #endregion

        #region Static Constructor
        static Gdal()
        {
            // The static constructor runs before any member is first used, so DetailLog is set
            // before a caller can read it.
            DetailLog = LogManager.GetLogger(DetailLoggerName);
        }
        #endregion
        #region Public Properties

        /// <summary>
        /// GDAL detail messages
        /// </summary>
        public static Logger DetailLog { get; private set; }

        public static string DataEnvVar { get { return "GDAL_DATA"; } }
        /// <summary>
        /// Read from the environment on every access, so this is null while GDAL_DATA is unset.
        /// </summary>
        public static string DataDir { get { return Environment.GetEnvironmentVariable(DataEnvVar); } }
        #endregion
    }
}
