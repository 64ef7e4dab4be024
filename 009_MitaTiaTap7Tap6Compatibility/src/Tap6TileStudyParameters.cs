/*
 * Reads the elevation-data section of a Tap6 tile-threshold task's INI file and exposes it as a
 * Tap7 tile definition. The constructor runs Read once and keeps the resulting TileDefinition,
 * whose rectangle and step values the interface properties pass through. It stores the topo step
 * separately. Spacings and step are converted to meters and rounded before use.
 */
using System;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Study.Tile;

namespace MitaTia.Tap7.Tap6Compatibility
{
    /// <summary>
    /// Class that can read a Tap6 tile study file segment
    /// and create the Tap7 tile params class
    /// </summary>
    public class Tap6TileStudyParameters : ITileDefinition
    {
        private readonly TileDefinition _tileDef;


        public Tap6TileStudyParameters(Tap6Task task)
        {
            MitaTia.Tap7.Common.Utility.Extensions.GenericTypeExtensions.ThrowIfNull(task);
            Task = task;
            Tuple<TileDefinition, double> t = Read(task);
            _tileDef = t.Item1;
            TopoStep = t.Item2;
            GeoCalc = new Tap7GeoCalc();
        }


        /// <summary>
        /// Returns the tile and topo step, or null when the task is not a tile threshold task.
        /// </summary>
        private static Tuple<TileDefinition, double> Read(Tap6Task task)
        {
            if (task.TaskType != Tap6TaskType.TileThreshold)
                return null;

            // 	first line must be 'tile extents from mapper' but we'll not bother checking
            IniFile f = new IniFile();
            f.Read(task.IniPath);
            // contains the actual tile definition and the topo database post spacing
            System.Collections.Generic.IDictionary<string, string> dict = f.Section("Elevation Data");
            // -999 is the fallback for unparsable text and lies outside the latitude and longitude
            // ranges, so a bad coordinate fails the check below.
            double north = TextConverter.Convert(dict["elt_nlat"], -999.0, "Tap6TileStudyParameters.Read");
            double south = TextConverter.Convert(dict["elt_slat"], -999.0, "Tap6TileStudyParameters.Read");
            double west = TextConverter.Convert(dict["elt_wlon"], -999.0, "Tap6TileStudyParameters.Read");
            double east = TextConverter.Convert(dict["elt_elon"], -999.0, "Tap6TileStudyParameters.Read");

            double posts = TextConverter.Convert(dict["elt_nss"], -999.0, "Tap6TileStudyParameters.Read");
            string psuns = dict["elt_nssun"];
            // The spacing is scaled by the factor for its unit string. For example, 30 with a
            // factor of 0.3048 gives 9.144 m, which is then rounded to Tap6Task.SignificantDigits
            // places.
            posts *= Length.GetToMetersConversion(psuns);
            posts = Math.Round(posts, Tap6Task.SignificantDigits);

            double postw = TextConverter.Convert(dict["elt_ews"], -999.0, "Tap6TileStudyParameters.Read");
            psuns = dict["elt_ewsun"];
            postw *= Length.GetToMetersConversion(psuns);
            postw = Math.Round(postw, Tap6Task.SignificantDigits);

            // Any bad coordinate or non-positive spacing aborts with Tap6TaskFileFormatException,
            // and no tile is built.
            if (!GeoConst.DegLatitudeRange.InRange(north) ||
                !GeoConst.DegLatitudeRange.InRange(south) ||
                !GeoConst.DegLongitudeRange.InRange(west) ||
                !GeoConst.DegLongitudeRange.InRange(east) ||
                posts <= 0 ||
                postw <= 0)
                throw new Tap6TaskFileFormatException("Invalid tile definition");

            IWgs84Point sw = new Wgs84Point(west, north);
            IWgs84Point ne = new Wgs84Point(east, south);
            // The box starts from one corner and is grown by the opposite one, so it spans both
            // latitudes and both longitudes.
            GeoBoundingBox rect = new GeoBoundingBox(sw);
            rect.Add(ne);

            TileDefinition tileDef = new TileDefinition(rect, posts, postw);


            // The elevation step is converted and rounded like the spacings but is not part of the
            // validation above; it becomes TopoStep.
            double step = TextConverter.Convert(dict["elt_els"], -999.0, "Tap6TileStudyParameters.Read");
            psuns = dict["elt_elsun"];
            step *= Length.GetToMetersConversion(psuns);
            step = Math.Round(step, Tap6Task.SignificantDigits);

            return new Tuple<TileDefinition, double>(tileDef, step);
        }

        public IGeoBoundingBox Rectangle { get { return _tileDef.Rectangle;} }
        public double HorizontalStep_m { get { return _tileDef.HorizontalStep_m; } }
        public double VerticalStep_m { get { return _tileDef.VerticalStep_m; } }
        public ITapGeoCalc GeoCalc { get; private set; }
        public double TopoStep { get; private set; }
        public Tap6Task Task { get; private set; }
    }
}
