/*
 * Parses one pipe-separated path line from a TAP6 E file into a polar vector. Fields 3 to 9 give
 * the azimuth, the topography step and its unit, the distance and its unit, and the end latitude
 * and longitude. Steps and distances are converted to metres and rounded to
 * Tap6Task.SignificantDigits decimal places. The nested comparer orders vectors by azimuth.
 */
using System;
using MitaTia.Tap7.Common.Units;
using System.Collections.Generic;
using System.Globalization;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public class Tap6RadialVector : MitaTia.Tap7.Study.IPolarVector
    {
        /// <summary>
        /// "1|1|1|192.00|0.10|M|7.23|Mi|34.58333330|-85.58333330"
        /// </summary>
        internal Tap6RadialVector(String efileLine)
        {
            // Assumes at least 10 fields. Fewer throw IndexOutOfRangeException. Numbers are parsed
            // with the invariant culture.
            var fields = efileLine.Split(new[] {'|'});
            // Fields 0 to 2 are not used. In the sample line, field 3 "192.00" gives 192.
            Azimuth_deg = Double.Parse(fields[3], CultureInfo.InvariantCulture);

            // ensure TAPRINT's significant digit precision is honored
            Azimuth_deg = Angle.WrapRange360Deg(Azimuth_deg);

            var topoStep_m = Double.Parse(fields[4], CultureInfo.InvariantCulture);
            var topoStepUnit = fields[5];
            // Field 5 is the unit of the step in field 4. In the sample line, 0.10 is multiplied
            // by the metre factor for "M".
            topoStep_m *= Length.GetToMetersConversion(topoStepUnit);

            // Math.Round with a digit count rounds to that many decimal places, so steps from
            // different lines that differ only past that digit compare equal.
            TopoStep_m = Math.Round(topoStep_m, Tap6Task.SignificantDigits);

            var dist_m = Double.Parse(fields[6], CultureInfo.InvariantCulture);
            var distUnit = fields[7];
            dist_m *= Length.GetToMetersConversion(distUnit);
            // The same unit conversion and rounding as the step; in the sample line, 7.23 is
            // scaled by the factor for "Mi".
            Distance_m = Math.Round(dist_m, Tap6Task.SignificantDigits);

            var endLat = Double.Parse(fields[8], CultureInfo.InvariantCulture);
            var endLon = Double.Parse(fields[9], CultureInfo.InvariantCulture);
            // Wgs84Point takes longitude first, while the line stores latitude (field 8) before
            // longitude (field 9).
            EndPoint = new Wgs84Point(endLon, endLat);
        }

        public IWgs84Point EndPoint
        {
            get;
            private set;
        }

        public Double TopoStep_m
        {
            get;
            private set;
        }

        public Double Azimuth_deg
        {
            get;
            private set;
        }

        public Double Distance_m
        {
            get;
            private set;
        }

        /// <summary>
        /// Orders vectors by ascending Azimuth_deg using Double.CompareTo, which places NaN before
        /// every number.
        /// </summary>
        public class AzimuthComparer : IComparer<Tap6RadialVector>
        {
            public int Compare(Tap6RadialVector x, Tap6RadialVector y)
            {
                return x.Azimuth_deg.CompareTo(y.Azimuth_deg);
            }
        }
    }
}
