/*
 * Builds one surface feature from a single DBF record by matching each column name against the
 * Tap6SurfaceFeatureDbfFields constants and storing the value through DotNetDbfHelper. A missing
 * numeric, datum, unit or type value marks the record invalid without stopping the scan, while a
 * missing identifier or text value becomes an empty string. Columns with other names are ignored.
 * A column absent from the file leaves its property at its default and does not affect IsValid.
 */
using System;
using System.Globalization;
using DotNetDBF;


namespace MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures
{
    /// <summary>
    /// Original Tap6 surface feature file format DBF
    /// </summary>
    internal class Tap6SurfaceFeatureDbf : ITap6SurfaceFeature
    {
        /// <summary>
        /// fields and rec are parallel: rec[i] holds the value of column fields[i], so rec needs at
        /// least fields.Length entries.
        /// </summary>
        public Tap6SurfaceFeatureDbf(DBFField[] fields, object[] rec)
        {
            IsValid = true;
            // The current culture is handed to the numeric setter, so number parsing follows the
            // machine's regional settings.
            CultureInfo culture = CultureInfo.CurrentCulture;


            for (int field = 0; field < fields.Length; field++)
            {
                object val = rec[field];
                string fieldName = fields[field].Name;

                switch (fieldName)
                {
                    case Tap6SurfaceFeatureDbfFields.Lat:
                    case Tap6SurfaceFeatureDbfFields.Lon:
                    case Tap6SurfaceFeatureDbfFields.Base:
                    case Tap6SurfaceFeatureDbfFields.Hgt:
                    case Tap6SurfaceFeatureDbfFields.Radius:

                        // A null here clears IsValid, but the loop continues, so the remaining
                        // columns are still stored.
                        if (val == null)
                            IsValid = false;
                        else
                            DotNetDbfHelper.SetDoubleField(this, val, fieldName, culture);

                        break;

                    case Tap6SurfaceFeatureDbfFields.Datum:
                    case Tap6SurfaceFeatureDbfFields.Baseun:
                    case Tap6SurfaceFeatureDbfFields.Hgtun:
                    case Tap6SurfaceFeatureDbfFields.Radun:
                    case Tap6SurfaceFeatureDbfFields.Type:

                        if (val == null)
                            IsValid = false;
                        else
                            DotNetDbfHelper.SetStringField(this, val, fieldName);

                        break;

                    case Tap6SurfaceFeatureDbfFields.Id:
                    case Tap6SurfaceFeatureDbfFields.Desc:
                    case Tap6SurfaceFeatureDbfFields.Calc:
                    case Tap6SurfaceFeatureDbfFields.Lulc:

                        // convert null to string to prevent bombing out on cast
                        if (val == null)
                            val = string.Empty;

                        DotNetDbfHelper.SetStringField(this, val, fieldName);

                        break;
                }
            }
        }


        /// <summary>
        /// Starts true, and only a null in a required column sets it false; callers skip records
        /// where it is false.
        /// </summary>
        public bool IsValid { get; private set; }
        public string OBS_ID { get; private set; }
        public double OBS_LAT { get; private set; }
        public double OBS_LON { get; private set; }
        public string OBS_DATUM { get; private set; }
        public double OBS_BASE { get; private set; }
        public string OBS_BASEUN { get; private set; }
        public double OBS_HGT { get; private set; }
        public string OBS_HGTUN { get; private set; }
        public double OBS_RADIUS { get; private set; }
        public string OBS_RADUN { get; private set; }
        public string OBS_TYPE { get; private set; }
        public string OBS_DESC { get; private set; }
        public string OBS_CALC { get; private set; }
        public string OBS_LULC { get; private set; }
    }
}
