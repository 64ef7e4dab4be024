/*
 * Accepts or rejects study points by whether they lie inside one named polygon taken from a
 * shapefile. The constructor validates its arguments, opens the shapefile through OGR and walks
 * its layers, then each layer's features, until a feature's name field equals the requested name.
 * That feature and its polygon geometry are kept in fields; Include then tests each point against
 * that geometry. If no polygon feature matches, nothing is kept and Include rejects every call at
 * its guard. Dispose releases the kept feature and geometry.
 */
using System;
using System.IO;
using NLog;
using OSGeo.OGR;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Study
{
    public class PolygonShapefileStudyPointFilter : IStudyPointFilter, IDisposable
    {
        #region -----  Construction  --------------------------
        public PolygonShapefileStudyPointFilter(string shapefilePath, string featureNameField, string featureName)
        {
            shapefilePath.ThrowIfNull();
            featureNameField.ThrowIfNull();
            featureName.ThrowIfNull();
            // The file is checked before OGR is involved, so a missing path raises
            // FileNotFoundException.
            Validate.Require<FileNotFoundException>(File.Exists(shapefilePath), string.Format("Polygon shapefile not found: {0}", shapefilePath));
            // Both strings are trimmed, so a whitespace-only value is rejected. Only the trimmed
            // name is used for matching, while field values read from the file are compared
            // untrimmed.
            featureNameField = featureNameField.Trim();
            Validate.Require<ArgumentException>(featureNameField.Length > 0, "featureNameField must not be empty");
            featureName = featureName.Trim();
            Validate.Require<ArgumentException>(featureName.Length > 0, "featureName must not be empty");

            var shapefileDriver = Ogr.GetDriverByName("ESRI Shapefile");
            if (shapefileDriver is null)
            {
                throw new Tap7Exception("OGR ESRI Shapefile driver not found");
            }

            // The second argument 0 opens the data source without update access.
            var shapefile = shapefileDriver.Open(shapefilePath, 0);
            if (shapefile is null)
            {
                throw new Tap7Exception(string.Format("Unable to open shapefile: {0}", shapefilePath));
            }

            // A failed search does not throw here; it leaves _feature and _geometry null.
            GetFeatureGeometry(shapefile, shapefilePath, featureNameField, featureName);

            // clean up
            shapefileDriver.Dispose();
            shapefile.Dispose();
        }

        #endregion


        #region -----  IStudyPointFilter members  ---------------------------

        /// <summary>
        /// Builds a temporary point from X_deg and Y_deg with z = 0, then asks the polygon whether
        /// it contains it. Under OGR's Contains a point lying exactly on the boundary does not
        /// count as inside.
        /// </summary>
        public bool Include(IWgs84PointBasic pathPoint)
        {
            pathPoint.ThrowIfNull();
            _geometry.ThrowIfNull();

            var point = new Geometry(wkbGeometryType.wkbPoint);
            point.AddPoint(pathPoint.X_deg, pathPoint.Y_deg, z: 0D);
            var isPointInPolygon = _geometry.Contains(point);
            // The temporary point is disposed on every call, so no native objects build up across
            // many calls.
            point.Dispose();
            return isPointInPolygon;
        }

        #endregion


        #region -----  Privates  --------------------------

        /// <summary>
        /// Layers are searched in index order, and the search stops at the first layer that yields
        /// a match.
        /// </summary>
        private void GetFeatureGeometry(DataSource shapefile, string shapefilePath, string featureNameField, string featureName)
        {
            NLog.Logger log = LogManager.GetCurrentClassLogger();

            // search for matching feature in layer(s)
            for (int ilayer = 0; ilayer < shapefile.GetLayerCount(); ilayer++)
            {
                if (FindFeatureGeometryInLayer(shapefile, shapefilePath, featureNameField, featureName, ilayer, log))
                {
                    break;
                }
            }
        }

        /// <summary>
        /// A layer that yields the match is left open; only layers without a match are disposed.
        /// </summary>
        private bool FindFeatureGeometryInLayer(DataSource shapefile, string shapefilePath, string featureNameField,
            string featureName, int ilayer, Logger log)
        {
            var layer = shapefile.GetLayerByIndex(ilayer);
            if (layer is null)
            {
                log.Error("Unable to get layer {0} from shapefile {1}", ilayer, shapefilePath);
                return false;
            }

            var featureFound = false;
            // GetFeatureCount(0) does not force a count. When the driver cannot report one cheaply
            // it returns -1, and the loop then reads no features.
            for (int ifeature = 0; ifeature < layer.GetFeatureCount(0); ifeature++)
            {
                featureFound = FindFeatureGeometryInFeature(shapefilePath, featureNameField, featureName, ilayer, log, layer, ifeature);
                if (featureFound)
                {
                    break;
                }
            }

            if (!featureFound) layer.Dispose();
            return featureFound;
        }

        private bool FindFeatureGeometryInFeature(string shapefilePath, string featureNameField, string featureName, 
            int ilayer, Logger log, Layer layer, int ifeature)
        {
            var feature = layer.GetFeature(ifeature);
            if (feature is null)
            {
                log.Error("Unable to get feature {0} from layer {2} ({3}) in shapefile {1}", ifeature, shapefilePath, layer.GetName(), ilayer);
                return false;
            }

            // A feature without the name field is logged and skipped, so the same error can be
            // logged once per feature.
            var nameFieldIndex = feature.GetFieldIndex(featureNameField);
            if (nameFieldIndex < 0)
            {
                log.Error("Unable to find field {4} in feature {0} from layer {2} ({3}) in shapefile {1}", ifeature, shapefilePath, layer.GetName(), ilayer, featureNameField);
            }
            else
            {
                var name = feature.GetFieldAsString(nameFieldIndex);
                if (featureName.Equals(name))
                {
                    var geometry = feature.GetGeometryRef();
                    var geometryType = geometry.GetGeometryType();
                    // A feature whose name matches but whose geometry is not a plain polygon, such
                    // as a multipolygon, is logged and skipped. The search then goes on to later
                    // features that may carry the same name.
                    if (geometryType != wkbGeometryType.wkbPolygon) // allow only polygon, not multipolygon etc.
                    {
                        log.Error("Unsupported geometry type {5} (i.e. not polygon) in field {4} in feature {0} from layer {2} ({3}) in shapefile {1}", ifeature, shapefilePath, layer.GetName(), ilayer, featureNameField, geometryType);
                        geometry.Dispose();
                    }
                    else
                    {
                        _feature = feature;
                        _geometry = geometry;
                    }
                }
            }

            // A match is detected through the _feature field rather than a local flag, so only a
            // feature stored above counts. Any other feature is disposed before returning.
            var featureFound = _feature != null;
            if (!featureFound) feature.Dispose();
            return featureFound;
        }

        #endregion


        #region -----  IDisposable members  -----------------

        private bool IsDisposed { get; set; }

        public void Dispose()
        {
            Dispose(isDisposing: true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// IsDisposed is set in finally, so a second Dispose call does nothing, even if the first
        /// call threw.
        /// </summary>
        protected virtual void Dispose(bool isDisposing)
        {
            try
            {
                if (!IsDisposed)
                {
                    if (isDisposing)
                    {
                        DisposeManagedResources();
                    }

                    DisposeUnmanagedResources();
                }
            }
            finally
            {
                IsDisposed = true;
            }
        }

        /// <summary>
        /// Releases the match kept by the constructor; both fields stay null when no feature
        /// matched.
        /// </summary>
        private void DisposeManagedResources()
        {
            if (_geometry != null) _geometry.Dispose();
            if (_feature != null) _feature.Dispose();
        }


        private void DisposeUnmanagedResources()
        {
        }

        #endregion

        private Feature _feature;
        private Geometry _geometry;
    }
}
