/*
 * Turns a latitude, longitude and datum name from a TAP6 task file into a Wgs84Point.
 * CreateWgs84Point range-checks the numbers and reduces the datum name through MapDatumToWkt to
 * one of four names. It looks up the spatial reference for that name and passes a private
 * ICoordinate that carries the position and that reference to the Wgs84Point constructor.
 */
using System;
using static MitaTia.Tap7.Common.Ranges;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using NLog;

namespace MitaTia.Tap7.Tap6Compatibility
{
    internal class Tap6FixedFacilityLocation : ICoordinate, ICloneable
    {
        #region Private ctors

        /// <summary>
        /// Private, so instances come only from CreateWgs84Point and Clone; this is also why Srs
        /// has a private setter.
        /// </summary>
        private Tap6FixedFacilityLocation()
        {
        }
        
        #endregion

        #region Public methods

        public static IWgs84Point CreateWgs84Point(ISpatialReferenceFactory srsFactory, double lat, double lon, string datum)
        {
            datum.ThrowIfNull();
            // Out-of-range values raise Tap6TaskFileFormatException with the offending number, as
            // they come from task file content; null arguments go through ThrowIfNull instead.
            Validate.Require<Tap6TaskFileFormatException>(Latitude_deg.InRange(lat), "Invalid task file latitude: " + lat);
            Validate.Require<Tap6TaskFileFormatException>(Longitude_deg.InRange(lon), "Invalid task file longitude: " + lon);
            srsFactory.ThrowIfNull();

            string wkt = MapDatumToWkt(datum);
            ISpatialReference srs = srsFactory.Lookup(wkt);
            // X holds the longitude and Y the latitude, the reverse of the parameter order.
            Tap6FixedFacilityLocation rtn = new Tap6FixedFacilityLocation {X = lon, Y = lat, Srs = srs};
            return new Wgs84Point(rtn);
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Returns the equivalent WKT spatial reference string from the given TAP6/.DAT <paramref name="datum"/>.
        /// </summary>
        /// <param name="datum">The datum.</param>
        /// <returns></returns>
        private static string MapDatumToWkt(string datum)
        {
            string dst = datum.ToUpper();
            // remove any spaces
            for(int i = 0; (i = dst.IndexOf(' ')) > -1; dst = dst.Remove(i, 1))
            {
                // do nothing
            }

            switch(dst)
            {
                case "NAD27":
                    return "NAD27";
                case "WGS72":
                    return "WGS72";
                case "NAD83":
                case "LL83":
                    return "NAD83";
                case "WGS84":
                case "LL84":
                case "NOADJUSTMENT":
                    return "WGS84";
                // An unknown name falls back to WGS84 after a warning, so it never makes the
                // lookup fail.
                default:
                    LogManager.GetCurrentClassLogger().Warn("Unexpected TAP6 datum {0}; using WGS-84", datum);
                    return "WGS84";
            }
        }

        #endregion

        #region Data

        public double X { get; set; }
        public double Y { get; set; }
        public ISpatialReference Srs { get; private set; }

        #region ICoordinate implementation
        
        public ICoordinate Clone()
        {
            return new Tap6FixedFacilityLocation {X = X, Y = Y, Srs = Srs};
        }

        public bool Equals(ICoordinate c)
        {
            if (c == null)
                return false;
            // Coordinates are compared exactly, and object.Equals lets two null Srs values count
            // as equal.
            return X.Equals(c.X) && Y.Equals(c.Y) && object.Equals(Srs, c.Srs);
        }

        object ICloneable.Clone()
        {
            return Clone();
        }

        #endregion

        #endregion
    }
}
