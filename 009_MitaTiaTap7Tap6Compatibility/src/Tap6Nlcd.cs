/*
 * Finds NLCD land-cover GeoTIFFs for an extent. Create1X1DegTileNameList names every 1-degree cell
 * the extent touches, in a form such as n40w105. GetLulcFileList then looks in each configured
 * directory for files named nlcd20??_<tile>.tif. It searches the directory's top level first and
 * then a subfolder named after the tile. When NLCD use is off it returns an empty list.
 */
using System.Collections.Generic;
using System.IO;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using System;
using System.Diagnostics.CodeAnalysis;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public sealed class Tap6Nlcd
    {
        #region Public methods

        /// <summary>
        /// Returns a list of NLCD filenames intersecting the given study area.
        /// </summary>
        /// <param name="swDefaults">The sw defaults.</param>
        /// <param name="extent">The extent.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", MessageId = "System.IO.Path.Combine(System.String,System.String)"), SuppressMessage("Microsoft.Performance", "CA1809:AvoidExcessiveLocals", Justification = "This really isn't silly at all!"), SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Directory.EnumerateFiles(System.String,System.String,System.IO.SearchOption)")]
        public static IList<string> GetLulcFileList(Tap6SwDefaultsIni swDefaults, IGeoBoundingBox extent)
        {
            extent.ThrowIfNull();
            // Only the UseNlcd flag ends the search early; an empty extent is not checked here.
            if(!swDefaults.UseNlcd)
                return new List<string>();
            // the folder structure contains a folder for each 1x1 deg tile
            IList<string> tileNames = Create1X1DegTileNameList(extent);
            List<string> rtn = new List<string>();
            foreach(string baseDir in swDefaults.Dirs)
            {
                if(!Directory.Exists(baseDir))
                    continue;

                foreach(string name in tileNames)
                {
                    // first search the base directory for a matching NLCD file
                    string wildcard = "nlcd20??_" + name + ".tif";
                    // Each folder is searched only at its top level; a missing tile subfolder is
                    // skipped without error.
                    foreach(string candidate in Directory.EnumerateFiles(baseDir, wildcard, SearchOption.TopDirectoryOnly))
                    {
                        rtn.Add(candidate);
                    }
                    // then check if a subdirectory with the tile name may exist
                    string dir = Path.Combine(baseDir, name);
                    if(!Directory.Exists(dir))
                        continue;
                    foreach(string candidate in Directory.EnumerateFiles(dir, wildcard, SearchOption.TopDirectoryOnly))
                    {
                        rtn.Add(candidate);
                    }
                }
            }
            return rtn;
        }

        /// <summary>
        /// Creates the tile name list.
        /// </summary>
        /// <param name="extent">The extent.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "extent")]
        public static IList<string> Create1X1DegTileNameList(IGeoBoundingBox extent)
        {
            // The boundaries round outward as in the MODIS list. Lat runs from ceil(north) down to
            // floor(south)+1 and lon from floor(west) to ceil(east)-1, giving one name per
            // 1-degree cell.
            int southBoundary = (int)Math.Floor(extent.BottomRight.Y_deg);
            int northBoundary = (int)Math.Ceiling(extent.TopLeft.Y_deg);
            int westBoundary = (int)Math.Floor(extent.TopLeft.X_deg);
            int eastBoundary = (int)Math.Ceiling(extent.BottomRight.X_deg);

            List<string> rtn = new List<string>();
            for (int lat = northBoundary; lat > southBoundary; lat--)
            {
                for (int lon = westBoundary; lon < eastBoundary; lon++)
                {
                    // Zero counts as north and as east, and negative values get s or w with their
                    // absolute value. So lat 40, lon -105 gives n40w105, and lat -5, lon 7 gives
                    // s05e007.
                    char latPrefix = lat < 0 ? 's' : 'n';
                    char lonPrefix = lon < 0 ? 'w' : 'e';
                    string latlon = string.Format("{0}{1:00}{2}{3:000}", latPrefix, Math.Abs(lat), lonPrefix, Math.Abs(lon));
                    // There is no duplicate check, because the loops visit each (lat, lon) pair
                    // once.
                    rtn.Add(latlon);
                }
            }
            return rtn;
        }

        #endregion
    }
}
