/*
 * Finds MODIS land-cover GeoTIFFs that cover an extent. CreateTileNameList walks the extent's
 * 1-degree cells and maps each one to a tile name. The name joins a latitude letter pair from
 * GetLatPair with two two-digit longitude indices. GetLulcFileList then searches the top level of
 * each configured directory for .tif files whose names contain any of those tile names. When MODIS
 * use is off or the extent is empty, it returns an empty list instead of null.
 */
using System.Collections.Generic;
using System.IO;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using System;
using NLog;
using System.Diagnostics.CodeAnalysis;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public sealed class Tap6Modis
    {
        #region Public methods

        /// <summary>
        /// Returns a list of MODIS filenames intersecting the given study area.
        /// </summary>
        /// <param name="swDefaults">The sw defaults.</param>
        /// <param name="extent">The extent.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "MitaTia.Tap7.Common.Logging.LogManager.Log4NetLogger.Info(System.String,System.Object[])"), SuppressMessage("Microsoft.Performance", "CA1809:AvoidExcessiveLocals", Justification = "This really isn't silly at all!"), SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", MessageId = "inputArray"), SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Directory.EnumerateFiles(System.String,System.String,System.IO.SearchOption)")]
        public static IList<string> GetLulcFileList(Tap6SwDefaultsIni swDefaults, IGeoBoundingBox extent)
        {
            extent.ThrowIfNull();
            List<string> rtn = new List<string>();

            if(!swDefaults.UseModis || extent.IsEmpty)
                return rtn;

            IList<string> tileNames = CreateTileNameList(extent);

            foreach(string directory in swDefaults.Dirs)
            {
                if(!Directory.Exists(directory))
                    continue;
                foreach(string name in tileNames)
                {
                    // The leading * lets any prefix come before the tile name, so a file ending in
                    // TS1314.tif matches the name TS1314.
                    string wildcard = "*" + name + ".tif";
                    // A file is added once for every match, so a directory listed twice in Dirs
                    // gives its files twice.
                    rtn.AddRange(Directory.EnumerateFiles(directory, wildcard, SearchOption.TopDirectoryOnly));
                }
            }
            
            foreach(string candidate in rtn)
            {
                LogManager.GetCurrentClassLogger().Info("Found MODIS file: {0}", candidate);
            }

            return rtn;
        }

        /// <summary>
        /// Creates the tile name list.
        /// </summary>
        /// <param name="extent">The extent.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "extent")]
        public static IList<string> CreateTileNameList(IGeoBoundingBox extent)
        {
            // The boundaries widen outward to whole degrees. An extent from 38.5 to 40.2 gives
            // south 38 and north 41, so lat takes the values 41, 40 and 39, the upper edge of each
            // row. Lon takes the western edge of each column.
            int southBoundary = (int)Math.Floor(extent.BottomRight.Y_deg);
            int northBoundary = (int)Math.Ceiling(extent.TopLeft.Y_deg);
            int westBoundary = (int)Math.Floor(extent.TopLeft.X_deg);
            int eastBoundary = (int)Math.Ceiling(extent.BottomRight.X_deg);
            Logger log = LogManager.GetCurrentClassLogger();
            List<string> rtn = new List<string>();
            for (int lat = northBoundary; lat > southBoundary; lat--)
            {
                for (int lon = westBoundary; lon < eastBoundary; lon++)
                {
                    string s = GetLatPair(lat);
                    // Worked example: lon -100 gives 80/12 = 6 by integer division, then 6*2+1 =
                    // 13, so lonval2 is 14. With lat 40 ("TS") the name is TS1314.
                    int lonval = (180 + lon)/12; // returns an int
                    lonval = lonval*2 + 1; // up to now, this is what TAP6 does, however, lonval can never be greater than 59 because of the limits of -180,180 of the official MODIS files. 
                    int lonval1 = lonval;
                    // An index outside 1..59 is logged and replaced by 1. For example, lon 180
                    // gives 30*2+1 = 61 and ends up here.
                    if(lonval1 < 1 || lonval1 > 59)
                    {
                        log.Error("calculated bad lon index {0} for lon {1}", lonval1, lon);
                        lonval1 = 1;
                    }
                    int lonval2 = lonval1 + 1;
                    string latlon = string.Format("{0}{1:00}{2:00}", s, lonval1, lonval2);

                    // Neighbouring longitudes in the same 12-degree band give the same name, and
                    // Contains keeps each name once, in first-seen order.
                    if (!rtn.Contains(latlon))
                    {
                        rtn.Add(latlon);
                        log.Info("Calculate MODIS filename: {0}", latlon);
                    }
                }
            }
            return rtn;
        }

        #endregion

        #region Private methods

        private static string GetLatPair(int lat)
        {
            // The thresholds are checked from south to north, and the first upper bound that lat
            // does not exceed picks the pair. For example, lat 0 gives ML, lat 1 gives PN, and
            // anything above 80 gives ZY.
            if (lat <= -80)
                return "BA";
            if (lat <= -64)
                return "DC";
            if (lat <= -48)
                return "FE";
            if (lat <= -32)
                return "HG";
            if (lat <= -16)
                return "KJ";
            if (lat <= 0)
                return "ML";
            if (lat <= 16)
                return "PN";
            if (lat <= 32)
                return "RQ";
            if (lat <= 48)
                return "TS";
            if (lat <= 64)
                return "VU";
            if (lat <= 80)
                return "XW";
            return "ZY";
        }

        #endregion
    }
}
