using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Description of a Spatial Reference System
    /// </summary>
    public class SpatialReferenceDescriptor : ISpatialReferenceDescriptor
    {

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="name"> Name, ex: "WGS 84"</param>
        /// <param name="category">Category, ex: "World"</param>
        /// <param name="wellKnownText">WKT, ex: "GEOGCS[\"WGS 84\",DATUM["WGS_1984",SPHEROID[\"WGS 84\",6378137,298.257223563,AUTHORITY[\"EPSG\",\"7030\"]],AUTHORITY["EPSG","6326"]]...</param>
        /// <param name="epsg">EPSG code, ex: 4326.  EPSG/WKID codes, defined by European Petroleum Survey Group (www.epsg.org), are authoritative</param>
        /// <param name="factory">Factory which can provide a system of this type, it will be set after creation by the provider</param>
        /// <param name="xrange">Range of valid X values</param>
        /// <param name="yrange">Range of valid Y values</param>
        /// <param name="isGeographic">Whether or not a geographic coordinate system, as opposed to Projected</param>
        /// <param name="isProjected">Whether or not a Projected coordinate system, as opposed to Geographic</param>
        /// <param name="projectionLinearUnits">If projected, this ultimately read from the WKT.</param>
        public SpatialReferenceDescriptor(string name, string category, string wellKnownText, int epsg,
            ISpatialReferenceFactory factory, NumericRange<double> xrange, NumericRange<double> yrange,
            bool isGeographic, bool isProjected, string projectionLinearUnits)
        {
            // Only the name is checked for blank text; the category and WKT may be empty strings,
            // they just must not be null.
            Validate.Require<System.ArgumentException>(!string.IsNullOrWhiteSpace(name),
                                                       "SRS description name must not be empty");
            category.ThrowIfNull();
            wellKnownText.ThrowIfNull();
            // EPSG codes are positive integers, so zero or a negative value is rejected rather
            // than stored as "unknown".
            Validate.Require<System.ArgumentOutOfRangeException>(epsg > 0, "EPSG must be greater than 0");
            factory.ThrowIfNull();
            xrange.ThrowIfNull();
            yrange.ThrowIfNull();

            // Both flags equal (both true or both false) is inconsistent but is only logged, not
            // rejected, so callers must not assume exactly one flag is set.
            if (isGeographic == isProjected)
            {
                NLog.LogManager.GetCurrentClassLogger().Warn("SpatialReferenceDescriptor is both projected and geographic??");
            }

            // All checks run before any property is assigned, so a failed argument never leaves a
            // partly filled descriptor.
            Name = name;
            Category = category;
            WellKnownText = wellKnownText;
            EpsgCode = epsg;
            Factory = factory;
            XRange = xrange;
            YRange = yrange;
            IsGeographic = isGeographic;
            IsProjected = isProjected;
            // Not validated: this may be null, which is expected for geographic systems.
            ProjectionLinearUnits = projectionLinearUnits;

        }

        /// <summary>
        /// Name, ex: "WGS 84"
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Category, ex: "World"
        /// </summary>
        public string Category { get; private set; }

        /// <summary>
        /// WKT, ex: "GEOGCS[\"WGS 84\",DATUM["WGS_1984",SPHEROID[\"WGS 84\",6378137,298.257223563,AUTHORITY[\"EPSG\",\"7030\"]],AUTHORITY["EPSG","6326"]]...
        /// </summary>
        public string WellKnownText { get; private set; }

        /// <summary>
        /// EPSG value, ex: 4326
        /// </summary>
        public int EpsgCode { get; private set; }

        /// <summary>
        /// Factory which can create systems of this type.  Will be set by the provider after its creation to
        /// allow creation of the underlying system.
        /// </summary>
        public ISpatialReferenceFactory Factory { get; private set; }

        /// <summary>
        /// Range of valid X values
        /// </summary>
        public NumericRange<double> XRange { get; private set; }

        /// <summary>
        /// Range of valid Y values
        /// </summary>
        public NumericRange<double> YRange { get; private set; }

        /// <summary>
        /// Whether or not the spatial reference is geographic
        /// </summary>
        public bool IsGeographic { get; private set; }

        /// <summary>
        /// Whether of not the spatial reference is projected
        /// </summary>
        public bool IsProjected { get; private set; }

        /// <summary>
        /// If projected, the linear unit parsed from the WKT by the converter
        /// </summary>
        public string ProjectionLinearUnits { get; private set; }

    }

    
}
