/*
 * Column names shared by the Tap6 DBF reader and the shapefile writer. Each must match the DBF
 * column text exactly, because records are matched with a switch on these strings.
 */
using System;
using DotNetDBF;


namespace MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures
{
    /// <summary>
    /// Original Tap6 surface feature file format DBF
    /// </summary>
    public sealed class Tap6SurfaceFeatureDbfFields
    {
        /// <summary>
        /// dBASE field names are limited to ten characters, and OBS_BASEUN and OBS_RADIUS already
        /// use all ten.
        /// </summary>
        public const string Id = "OBS_ID";
        public const string Lat = "OBS_LAT";
        public const string Lon = "OBS_LON";
        public const string Datum = "OBS_DATUM";
        public const string Base = "OBS_BASE";
        public const string Baseun = "OBS_BASEUN";
        public const string Hgt = "OBS_HGT";
        public const string Hgtun = "OBS_HGTUN";
        public const string Radius = "OBS_RADIUS";
        public const string Radun = "OBS_RADUN";
        public const string Type = "OBS_TYPE";
        public const string Desc = "OBS_DESC";
        public const string Calc = "OBS_CALC";
        public const string Lulc = "OBS_LULC";
    }
}
