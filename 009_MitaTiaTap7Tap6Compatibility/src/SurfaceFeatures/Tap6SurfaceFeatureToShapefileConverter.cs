using System;
using System.Collections.Generic;
using System.IO;
using DotNetDBF;
using NLog;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Shapefile;


namespace MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures
{
    /// <summary>
    /// Converts Tap6 surface feature DBF file to a Tap7 shapefile
    /// </summary>
    public class Tap6SurfaceFeatureToShapefileConverter
    {
        /// <summary>
        /// Puts "_t7" on the name in the same folder, for example C:\d\bldg.dbf gives
        /// C:\d\bldg_t7.shp.
        /// </summary>
        public static string Tap7ShapefileNameFromTap6SurfaceFeatureDbfName(string dbfFilename)
        {
            Validate.Require<ArgumentException>(FileUtility.IsValidFilename(dbfFilename), string.Format("Invalid shapefile name '{0}'", dbfFilename));

            // append t7 to the original surface features dbf filename
            string dir = Path.GetDirectoryName(dbfFilename);
            string name = Path.GetFileNameWithoutExtension(dbfFilename);
            string shapefileName = Path.Combine(dir, name + "_t7.shp");

            return shapefileName;
        }

        /// <summary>
        /// Converts a Tap6 surface feature DBF file to a Tap7 surface feature shapefile
        /// </summary>
        /// <param name="spatialReferenceFactory">Supplies needed transform methods 
        /// for converting the surface feature coords to WGS84 lat/lon</param>
        /// <returns></returns>
        public static bool Convert(string dbfFilename, bool deleteExistingShapefile, ISpatialReferenceFactory spatialReferenceFactory)
        {
            Validate.Require<FileNotFoundException>(File.Exists(dbfFilename), string.Format("Surface feature DBF file not found: '{0}'", dbfFilename));

            string shapefilename = Tap7ShapefileNameFromTap6SurfaceFeatureDbfName(dbfFilename);
            
            return Convert(dbfFilename, shapefilename, deleteExistingShapefile, spatialReferenceFactory);
        }

        /// <summary>
        /// Returns false without writing anything when the target exists and deletion is not
        /// allowed or fails.
        /// </summary>
        public static bool Convert(string dbfFilename, string shapefileName, bool deleteExistingShapefile, ISpatialReferenceFactory spatialReferenceFactory)
        {
            Validate.Require<FileNotFoundException>(File.Exists(dbfFilename), string.Format("Surface feature DBF file not found: '{0}'", dbfFilename));
            Validate.Require<ArgumentException>(!string.IsNullOrWhiteSpace(shapefileName), "Empty shapefile name");
            Validate.Require<ArgumentException>(FileUtility.IsValidFilename(shapefileName), string.Format("Invalid shapefile name '{0}'", shapefileName));

            // remove prev
            if (File.Exists(shapefileName))
            {
                if (! deleteExistingShapefile)
                    // previous file exists but caller doesn't want to delete - cancel the conversion
                    return false;

                if (! DeleteExistingShapefile(shapefileName))
                    // failed to delete - cancel the conversion
                    return false;
            }

            return Convert(dbfFilename, shapefileName, spatialReferenceFactory);
        }

        /// <summary>
        /// Records that fail validation are dropped without any log entry; the result is true even
        /// when no feature was written.
        /// </summary>
        private static bool Convert(string dbfFilename, string shapefileName, ISpatialReferenceFactory spatialReferenceFactory)
        {
            // NOTE: 'OBS_' field names taken from official Tap 6 Task Filer Users Manual

            // the Tap6 shapefile name is also the name of the MapInfo table that ties the shapefile features to attributes
            // we use the shapefile name as the layer name in the new ShapefileBuilder also
            string tableName = Path.GetFileNameWithoutExtension(dbfFilename);

            ShapefileBuilder shpBuilder = MakeBuilder(shapefileName, tableName);

            // FileShare.ReadWrite lets the DBF be read while another program still has it open.
            using (FileStream stream = File.Open(dbfFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (DBFReader reader = new DBFReader(stream))
            {
                object[] oFields;
                while ((oFields = (object[]) reader.NextRecord()) != null)
                {
                    Tap6SurfaceFeatureDbf f = new Tap6SurfaceFeatureDbf(reader.Fields, oFields);
                    if (! f.IsValid)
                    {
                        continue;
                    }

                    AddSurfaceFeature(f, shpBuilder, spatialReferenceFactory);
                }
            }
            // The builder is only disposed on success; if reading throws, it is left open.
            shpBuilder.Dispose();

            return true;
        }

        /// <summary>
        /// Writes one polygon feature: the original columns, then values converted to meters and
        /// WGS84, then a 360-point circle.
        /// </summary>
        private static void AddSurfaceFeature(ITap6SurfaceFeature surfFeat, ShapefileBuilder sfbuilder, ISpatialReferenceFactory spatialReferenceFactory)
        {
            ShapefileFeature sf = sfbuilder.CreateNewFeature();

            // copy all into a new shapefile
            sf.SetField(Tap6SurfaceFeatureDbfFields.Id, surfFeat.OBS_ID);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Lat, surfFeat.OBS_LAT);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Lon, surfFeat.OBS_LON);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Datum, surfFeat.OBS_DATUM);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Base, surfFeat.OBS_BASE);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Baseun, surfFeat.OBS_BASEUN);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Hgt, surfFeat.OBS_HGT);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Hgtun, surfFeat.OBS_HGTUN);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Radius, surfFeat.OBS_RADIUS);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Radun, surfFeat.OBS_RADUN);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Type, surfFeat.OBS_TYPE);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Desc, surfFeat.OBS_DESC);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Calc, surfFeat.OBS_CALC);
            sf.SetField(Tap6SurfaceFeatureDbfFields.Lulc, surfFeat.OBS_LULC);

            sf.SetField("T7SF_DESC", surfFeat.OBS_DESC);

            // Tap7 Surface feature fields
            char tp6tp = surfFeat.OBS_TYPE == null ? 'K' : surfFeat.OBS_TYPE[0];
            SurfaceFeatureType tap7feattype = SurfaceFeatureType.KnifeEdgeObstruction;
            switch (tp6tp)
            {
                case 'C':
                    tap7feattype = SurfaceFeatureType.Clutter;
                    break;
                case 'V':
                    tap7feattype = SurfaceFeatureType.Vegetation;
                    break;
            }
            // The type is written as an int into a string field, so it is stored as text.
            sf.SetField("T7SF_TYPE", (int)tap7feattype);

		    // Tap7 requires it in meters
		    double dObsHgtMeters = surfFeat.OBS_HGT*Length.GetToMetersConversion(surfFeat.OBS_HGTUN);
            sf.SetField("T7SF_HGTM", dObsHgtMeters);
		    // Tap7 requires it in meters
		    double dObsRadMeters = surfFeat.OBS_RADIUS*Length.GetToMetersConversion(surfFeat.OBS_RADUN);
            sf.SetField("T7SF_RADM", dObsRadMeters);

        	// Tap6 lat lon is the base (ground) point
    		// Tap6 lat lon is in some datum we convert to WGS84
            ISpatialReference sr = spatialReferenceFactory.Lookup(surfFeat.OBS_DATUM);
            if (sr == null)
            {
                sr = spatialReferenceFactory.Wgs84SpatialReference;
            }

            // originally in Tap6 as a different datum, convert
            ICoordinate cd = sr.CreateCoordinate(surfFeat.OBS_LON, surfFeat.OBS_LAT);
            Wgs84Point wLL = new Wgs84Point(cd);

            sf.SetField("T7SF_LAT", wLL.Latitude_deg);
            sf.SetField("T7SF_LON", wLL.Longitude_deg);
            
            // the base is the center of the surface feature polygon
            List<IWgs84Point> shape = new List<IWgs84Point>(360);
            // One vertex per whole degree of bearing at the radius in meters; a zero radius gives
            // 360 copies of the centre point.
            for (int i=0; i<360; i++)
            {
                Wgs84Point p = wLL.TranslateTo(i, dObsRadMeters);
                shape.Add(p);
            }
            sf.SetPolygonGeometry(shape);

            // Save must run before Dispose or the feature is not written.
            sf.Save();
            sf.Dispose();
        }

        private static ShapefileBuilder MakeBuilder(string shapefileName, string layerName)
        {
            Validate.Require<ArgumentException>(!string.IsNullOrWhiteSpace(layerName), "Invalid shapefile layer name for shapefile");

            // The field order here sets the column order of the output DBF; AddSurfaceFeature
            // fills fields by name.
            ShapefileBuilder shpBuildr = new ShapefileBuilder();
            shpBuildr.Create(layerName, ShapefileGeometry.Polygon, shapefileName);

            // build the Tap6 fields, leaving Wgs84 version of LLs to later
            // init these fields or radius or Hgt could bomb out the DBF writer if something is odd in the tap6 file
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Id);
            shpBuildr.AddRealField(Tap6SurfaceFeatureDbfFields.Lat);
            shpBuildr.AddRealField(Tap6SurfaceFeatureDbfFields.Lon);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Datum);
            shpBuildr.AddRealField(Tap6SurfaceFeatureDbfFields.Base);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Baseun);
            shpBuildr.AddRealField(Tap6SurfaceFeatureDbfFields.Hgt);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Hgtun);
            shpBuildr.AddRealField(Tap6SurfaceFeatureDbfFields.Radius);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Radun);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Type);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Desc);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Calc);
            shpBuildr.AddStringField(Tap6SurfaceFeatureDbfFields.Lulc);

            // Tap 7 fields
            shpBuildr.AddRealField("T7SF_LAT");
            shpBuildr.AddRealField("T7SF_LON");
            shpBuildr.AddRealField("T7SF_HGTM");
            shpBuildr.AddRealField("T7SF_RADM");
            shpBuildr.AddStringField("T7SF_TYPE");
            shpBuildr.AddStringField("T7SF_DESC");

            return shpBuildr;
        }

        private static bool DeleteExistingShapefile(string shapefileName)
        {
            // the Tap6 surface features DBF file that's converted to shapefile defines the shapefile name
            // it's a shapefile file set with extensions: dbf, prj, qix, shp, shx as a minimum (possibly mi?)

            // shapefile path 
            string dir = Path.GetDirectoryName(shapefileName);
            string name = Path.GetFileNameWithoutExtension(shapefileName);

            // Returns false instead of scanning when there is no directory part, such as for a
            // root path.
            if (dir == null || name == null)
                return false;

            // shapefilename (no extension) . any extension
            string fileNameAndExtPattern = name + ".*";

            bool deleteFiles = true;
            // delete any file that's part of the shapefilename set
            foreach (string file in Directory.EnumerateFiles(dir, fileNameAndExtPattern, SearchOption.TopDirectoryOnly))
            {
                // Only access errors are caught; stop at the first one and report failure, leaving
                // any files already deleted gone. Other IO errors propagate.
                try
                {
                    File.Delete(file);
                }
                catch (UnauthorizedAccessException ex)
                {
                    LogManager.GetCurrentClassLogger().Error<UnauthorizedAccessException>("Failed deleting shapefile", ex);
                    deleteFiles = false;
                    break;
                }
            }

            return deleteFiles;
        }
    }
}
