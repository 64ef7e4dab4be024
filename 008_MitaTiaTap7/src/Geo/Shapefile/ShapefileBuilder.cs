/*
 * Creates a new, empty shapefile through OGR and lets callers define its fields and then write
 * features into it. Create checks its arguments and then builds the driver, data source and layer
 * in that order, each step needing the one before. Fields can be added only after Create and
 * before the first CreateNewFeature, which caches the layer definition and so freezes the field
 * set. Each feature comes back wrapped with a reference to this builder, and AddFeatureToLayer
 * writes a finished OGR feature into the layer. Dispose releases the OGR objects in the reverse
 * order of their creation.
 */
using System;
using System.IO;

using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

using OGR = OSGeo.OGR;

namespace MitaTia.Tap7.Geo.Shapefile
{
    public class ShapefileBuilder : IDisposable
    {
        /// <summary>
        /// Checked in VerifyAddFieldState before any field reaches OGR; for example 'population'
        /// has 10 characters and passes, while 'population2' has 11 and throws.
        /// </summary>
        private const int FieldNameMaxChars = 10;

        private OGR.Driver _driver;
        private OGR.DataSource _dataSource;
        private OGR.Layer _layer;
        /// <summary>
        /// Stays null until the first CreateNewFeature; once set, it marks the field set as frozen
        /// and VerifyAddFieldState rejects any further field.
        /// </summary>
        private OGR.FeatureDefn _featureDefn;
        
        /// <summary>
        /// Set by Create after every argument check passes but before the OGR objects are made, so
        /// it keeps its value even if making the driver, data source or layer then fails.
        /// </summary>
        public ShapefileGeometry GeometryType
        {
            get; private set;
        }

        /// <summary>
        /// Checks run in order: path not null, '.shp' extension, no file already at the path, layer
        /// name not null or blank, geometry value defined in the enum. The first failing check
        /// throws and nothing is created on disk.
        /// </summary>
        public void Create(string layerName, ShapefileGeometry layerGeomType, string path)
        {
            path.ThrowIfNull();

            // Verify extension
            var extension = System.IO.Path.GetExtension(path);
            // The compare ignores case, so 'roads.SHP' passes, while 'roads.shp.bak' yields '.bak'
            // and is rejected.
            Validate.Require<ArgumentException>(string.Equals(extension, ".shp", StringComparison.OrdinalIgnoreCase), "Shapefile name must have '.shp' extension");

            // Verify file does not exist
            Validate.Require<ArgumentException>(!File.Exists(path), "Shapefile already exists");
            
            // Verify layer name
            layerName.ThrowIfNull();
            Validate.Require<ArgumentException>(!string.IsNullOrWhiteSpace(layerName), "Layer name must not be empty or whitespace");

            // Verify shapefile geometry type
            Validate.Require<ArgumentException>(Enum.IsDefined(typeof(ShapefileGeometry), layerGeomType), "Invalid shapefile geometry");

            GeometryType = layerGeomType;

            // Get shapefile driver, create datasource and then layer
            GetDriver();
            CreateDataSource(path);
            CreateLayer(layerName, layerGeomType.ToOgrGeometryType());
        }

        public void AddIntField(string fieldName)
        {
            VerifyAddFieldState(fieldName);
            OGR.FieldDefn fieldDef = new OGR.FieldDefn(fieldName, OGR.FieldType.OFTInteger);
            // The 1 is OGR's approx_ok flag, which lets the driver adjust a definition it cannot
            // store exactly instead of failing.
            _layer.CreateField(fieldDef, 1);
        }

        public void AddRealField(string fieldName)
        {
            VerifyAddFieldState(fieldName);
            OGR.FieldDefn fieldDef = new OGR.FieldDefn(fieldName, OGR.FieldType.OFTReal);
            _layer.CreateField(fieldDef, 1);
        }

        /// <summary>
        /// Width must be at least 1 and precision at least 0. Width 0 or precision -1 throws
        /// ArgumentOutOfRangeException, but only after the state and name checks have passed.
        /// </summary>
        public void AddRealField(string fieldName, int width, int precision)
        {
            VerifyAddFieldState(fieldName);

            Validate.IsGreater<int, ArgumentOutOfRangeException>(width, 0, "Field width must be > 0");
            Validate.IsGreaterOrEqual<int, ArgumentOutOfRangeException>(precision, 0, "Field precision must be zero or positive");

            OGR.FieldDefn fieldDef = new OGR.FieldDefn(fieldName, OGR.FieldType.OFTReal);
            fieldDef.SetWidth(width);
            fieldDef.SetPrecision(precision);

            _layer.CreateField(fieldDef, 1);
        }

        public void AddStringField(string fieldName)
        {
            VerifyAddFieldState(fieldName);
            OGR.FieldDefn fieldDef = new OGR.FieldDefn(fieldName, OGR.FieldType.OFTString);
            _layer.CreateField(fieldDef, 1);
        }

        public void AddStringField(string fieldName, int width)
        {
            VerifyAddFieldState(fieldName);

            Validate.IsGreater<int, ArgumentOutOfRangeException>(width, 0, "Field width must be > 0");

            OGR.FieldDefn fieldDef = new OGR.FieldDefn(fieldName, OGR.FieldType.OFTString);
            fieldDef.SetWidth(width);

            _layer.CreateField(fieldDef, 1);
        }

        /// <summary>
        /// Shared by every Add*Field overload. It requires a created layer, a field set not yet
        /// frozen, a non-null name of at most 10 characters, and a name not already on the layer.
        /// </summary>
        private void VerifyAddFieldState(string fieldName)
        {
            if (_driver == null || _dataSource == null || _layer == null)
                throw new InvalidOperationException("Shapefile has not been created");

            if (_featureDefn != null)
                throw new InvalidOperationException("Shapefile field set has been frozen by previous call to CreateNewFeature");

            fieldName.ThrowIfNull();
            Validate.Require<ArgumentException>(fieldName.Length <= FieldNameMaxChars, "Shapefile field name limited to 10 characters");

            // GetFieldIndex returns -1 when the layer has no field of that name, so any other
            // index means a duplicate.
            if (_layer.GetLayerDefn().GetFieldIndex(fieldName) != -1)
                throw new ArgumentException("Shapefile field '" + fieldName + "' already on the layer");
        }

        /// <summary>
        /// Caching the layer definition on the first call is what freezes the schema: every later
        /// feature is built from that same definition, and VerifyAddFieldState refuses new fields
        /// once it is set.
        /// </summary>
        public ShapefileFeature CreateNewFeature()
        {
            if (_driver == null || _dataSource == null || _layer == null)
                throw new InvalidOperationException("Shapefile has not been created");

            // Feature definition freezes the field set once first feature is constructed
            if (_featureDefn == null)
            {
                _featureDefn = _layer.GetLayerDefn();
            }

            var ogrFeature = new OGR.Feature(_featureDefn);
            return new ShapefileFeature(this, ogrFeature);
        }

        /// <summary>
        /// Uses _layer without checking it, so Create must have run first.
        /// </summary>
        internal void AddFeatureToLayer(OGR.Feature feature)
        {
            feature.ThrowIfNull();

            _layer.CreateFeature(feature);
        }

        /// <summary>
        /// Guarded so it runs once per builder; any exception from OGR is rethrown as
        /// ShapefileEngineException with the original kept as the inner exception.
        /// </summary>
        protected void GetDriver()
        {
            Validate.Require<ShapefileEngineException>(_driver == null, "Shapefile driver has already been initialized");

            try
            {
                _driver = OGR.Ogr.GetDriverByName("ESRI Shapefile");
            }
            catch (Exception ex)
            {
                throw new ShapefileEngineException("Failed to get shapefile driver", ex);
            }
        }

        protected void CreateDataSource(string path)
        {
            Validate.Require<ShapefileEngineException>(_dataSource == null, "Shapefile datasource has already been initialized");

            try
            {
                _dataSource = _driver.CreateDataSource(path, null);
            }
            catch (Exception ex)
            {
                throw new ShapefileEngineException("Failed to create shapefile datasource", ex);
            }
        }

        protected void CreateLayer(string layerName, OGR.wkbGeometryType layerGeomType)
        {
            Validate.Require<ShapefileEngineException>(_layer == null, "Shapefile layer has already been initialized");
         
            try
            {
                // Layer Spatial Referece
                const string wkt = @"GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563,AUTHORITY[""EPSG"",""7030""]],TOWGS84[0,0,0,0,0,0,0],AUTHORITY[""EPSG"",""6326""]],PRIMEM[""Greenwich"",0,AUTHORITY[""EPSG"",""8901""]],UNIT[""degree"",0.0174532925199433,AUTHORITY[""EPSG"",""9108""]],AUTHORITY[""EPSG"",""4326""]]";

                // Every layer made by this builder is tagged with the WGS 84 geographic reference
                // written in the WKT above, whatever the geometry type.
                var srs = new OSGeo.OSR.SpatialReference(wkt);
                _layer = _dataSource.CreateLayer(layerName, srs, layerGeomType, null);
            }
            catch (Exception ex)
            {
                throw new ShapefileEngineException("Failed to create shapefile layer", ex);
            }
        }

        private bool IsDisposed
        {
            get;
            set;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// IsDisposed is set in finally, so even if releasing an OGR object throws, any later
        /// Dispose call does nothing.
        /// </summary>
        protected virtual void Dispose(bool isDisposing)
        {
            try
            {
                if (!IsDisposed)
                {
                    if (isDisposing)
                        DisposeManagedResources();

                    DisposeUnmanagedResources();
                }
            }
            finally
            {
                IsDisposed = true;
            }
        }

        /// <summary>
        /// The null checks cover a builder whose Create never ran or stopped partway.
        /// </summary>
        private void DisposeManagedResources()
        {
            _layer?.Dispose();
            _dataSource?.Dispose();
            _driver?.Dispose();
        }

        private void DisposeUnmanagedResources()
        {
        }
    }

    /// <summary>
    /// Raised when an OGR step in building the shapefile fails or is repeated; when there is one,
    /// the underlying exception is kept as the inner exception.
    /// </summary>
    public class ShapefileEngineException : Tap7Exception
    {
        public ShapefileEngineException()
        {
        }

        public ShapefileEngineException(string message)
            : base(message)
        {
        }

        public ShapefileEngineException(string message, Exception inner)
            : base(message, inner)
        {
        }
    }
}
