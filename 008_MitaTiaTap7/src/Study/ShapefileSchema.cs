/*
 * Names and types the attribute columns written to study result shapefiles. Every column is
 * declared as double. The names are kept within the 10-character limit that dBase places on
 * shapefile attribute field names.
 */
using System;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Study {

    /// <summary>
    /// Pairs a shapefile column name with the .NET type of the values stored in it.
    /// </summary>
    public class ShapefileSchemaAttribute {
        public ShapefileSchemaAttribute(string name, Type fieldType) {
            Name = name;
            FieldType = fieldType;
        }

        public String Name { get; }
        public Type FieldType { get; }
    }

    /// <summary>
    /// Properties are assigned once in the static constructor and only read afterwards.
    /// </summary>
    public static class ShapefileSchema {
        public static ShapefileSchemaAttribute Azimuth_deg { get; }
        public static ShapefileSchemaAttribute Latitude_deg { get; }
        public static ShapefileSchemaAttribute Longitude_deg { get; }
        public static ShapefileSchemaAttribute Distance_m { get; }
        public static ShapefileSchemaAttribute Elevation_m { get; }
        public static ShapefileSchemaAttribute Loss_dB { get; }
        public static ShapefileSchemaAttribute FreespaceField_dBu { get; }
        public static ShapefileSchemaAttribute Field_dBu { get; }
        /// <summary>
        /// Generic result column, used in place of Loss_dB when the results are not losses.
        /// </summary>
        public static ShapefileSchemaAttribute Value { get; }

        /// <summary>
        /// Changing a name here renames the column both where it is defined and where it is
        /// written, since both read the Name property.
        /// </summary>
        static ShapefileSchema() {
            Azimuth_deg = new ShapefileSchemaAttribute("Az_deg", typeof(double));
            Latitude_deg = new ShapefileSchemaAttribute("Lat_deg", typeof(double));
            Longitude_deg = new ShapefileSchemaAttribute("Lon_deg", typeof(double));
            Distance_m = new ShapefileSchemaAttribute("Dist_m", typeof(Double));
            Elevation_m = new ShapefileSchemaAttribute("Elev_m", typeof(double));
            Loss_dB = new ShapefileSchemaAttribute("Loss_dB", typeof(double));
            Value = new ShapefileSchemaAttribute("Value", typeof(double));

            FreespaceField_dBu = new ShapefileSchemaAttribute("FSpace_dBu", typeof(double));
            Field_dBu = new ShapefileSchemaAttribute("Field_dBu", typeof(double));
        }
    }
}
