/*
 * Wraps an OGR vector data source for reading. GdalVectorSource opens a file shared and without
 * update access, and builds a GdalVectorLayer for each layer it can fetch. Each layer copies its
 * field and geometry schema into managed objects when it is built, disposing the OGR definitions
 * it read. Its features are reached through an enumerable that allows just one live enumerator,
 * since every read advances the same OGR layer cursor. The extent and the spatial filter are read
 * from and set on the OGR layer directly, using a spatial reference object made on each Srs access
 * and disposed by the method that took it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MitaTia.Tap7.Common.Utility.Extensions;
using NLog;
using OSGeo.OGR;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.GdalImplementation;

namespace MitaTia.Tap7.Geo.Vector
{
    #region GdalVectorFeatureEnumerable

    /// <summary>
    /// Counts the enumerators handed out by GetEnumerator, so a second one fails while the first is
    /// undisposed. Disposing the enumerator, as foreach does on exit, frees the slot again.
    /// </summary>
    internal class GdalVectorFeatureEnumerable : IVectorFeatureEnumerable
    {
        private readonly GdalVectorLayer _vectorLayer;
        private readonly OSGeo.OGR.Layer _gdalLayer;

        /// <summary>
        /// Number of live enumerators, 0 or 1 in practice; raised in FeatureEnumeratorCreated and
        /// lowered, but not below zero, in FeatureEnumeratorDestroyed.
        /// </summary>
        private int _featureEnumeratorCount;

        public GdalVectorFeatureEnumerable(GdalVectorLayer vectorLayer, OSGeo.OGR.Layer gdalLayer)
        {
            _vectorLayer = vectorLayer;
            _gdalLayer = gdalLayer;
        }

        #region IEnumerable<IVectorFeature> Members

        public IEnumerator<IVectorFeature> GetEnumerator()
        {
            FeatureEnumeratorCreated();
            return new GdalVectorFeatureEnumerator(this);
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        #region Private Methods

        private void FeatureEnumeratorCreated()
        {
            // A nested foreach over the same layer throws here, because the outer enumerator has
            // not been disposed yet.
            if (_featureEnumeratorCount >= 1)
                throw new InvalidOperationException(
                    string.Format("Attempted to create a second iterator on layer '{0}'",
                                  _vectorLayer.Name));
            _featureEnumeratorCount++;
        }

        private void FeatureEnumeratorDestroyed()
        {
            _featureEnumeratorCount--;
            // The clamp stops a repeated Dispose of one enumerator from taking the count to -1,
            // which would let two enumerators run at once.
            if (_featureEnumeratorCount < 0)
                _featureEnumeratorCount = 0;
        }

        #endregion

        #region Nested type: GdalVectorFeatureEnumerator

        private class GdalVectorFeatureEnumerator : IEnumerator<IVectorFeature>
        {
            private readonly GdalVectorFeatureEnumerable _enumerable;


            public GdalVectorFeatureEnumerator(GdalVectorFeatureEnumerable enumerable)
            {
                _enumerable = enumerable;
                // Reset rewinds the OGR layer's read cursor, so every new enumeration starts again
                // from the first feature that passes the current spatial filter.
                Reset();
            }

            #region IEnumerator<IVectorFeature> Members

            public IVectorFeature Current
            {
                get;
                private set;
            }

            #endregion

            #region IEnumerator Members

            object System.Collections.IEnumerator.Current
            {
                get { return Current; }
            }

            public void Dispose()
            {
                _enumerable.FeatureEnumeratorDestroyed();
            }

            public bool MoveNext()
            {
                // GetNextFeature returns null once the layer, as limited by any spatial filter,
                // has no more features; that null ends the enumeration.
                var feature = _enumerable._gdalLayer.GetNextFeature();

                var result = feature != null;

                // At the end of the layer Current is not cleared and still holds the last feature
                // returned.
                if (result)
                    Current = new GdalVectorFeature(_enumerable._vectorLayer, feature);

                return result;
            }

            public void Reset()
            {
                _enumerable._gdalLayer.ResetReading();
            }

            #endregion
        }

        #endregion
    }

    #endregion

    #region GdalVectorFeatureFieldSchema

    internal class GdalVectorFeatureFieldSchema : IVectorFeatureFieldSchema
    {
        /// <summary>
        /// Every value is copied into a managed property and then the OGR field definition is
        /// disposed, so this object holds no OGR object afterwards.
        /// </summary>
        public GdalVectorFeatureFieldSchema(OSGeo.OGR.FieldDefn gdalFieldDefn, int index)
        {
            gdalFieldDefn.ThrowIfNull();

            var gdalType = gdalFieldDefn.GetFieldType();

            FieldType = gdalType.GetDotNetType();
            Index = index;
            Name = gdalFieldDefn.GetName();
            Precision = gdalFieldDefn.GetPrecision();
            Width = gdalFieldDefn.GetWidth();

            gdalFieldDefn.Dispose();
        }

        #region IVectorFeatureFieldSchema Members

        public string Name
        {
            get;
            private set;
        }

        public int Index
        {
            get;
            private set;
        }

        public Type FieldType
        {
            get;
            private set;
        }

        public int Width
        {
            get;
            private set;
        }

        public int Precision
        {
            get;
            private set;
        }

        #endregion

        #region IDisposable Members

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

        #endregion

        #region Protected Methods

        /// <summary>
        /// IsDisposed is set in finally, so a second Dispose, or one after a failed release, does
        /// nothing; the same pattern is used by each class in this file.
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

        #endregion

        #region Private Methods

        private void DisposeManagedResources()
        {
        }

        private void DisposeUnmanagedResources()
        {
        }

        #endregion
    }

    #endregion

    #region GdalVectorFeatureSchema

    internal class GdalVectorFeatureSchema : IVectorFeatureSchema
    {
        private readonly List<IVectorFeatureFieldSchema> _fieldDefinitions = new List<IVectorFeatureFieldSchema>();
        /// <summary>
        /// Kept in step with _fieldDefinitions: each field name maps to that field's position,
        /// which is the same in the list and in the OGR definition.
        /// </summary>
        private readonly Dictionary<string, int> _nameToIndex = new Dictionary<string, int>();

        /// <summary>
        /// Reads the name, geometry type and fields from the OGR definition and then disposes it;
        /// the layer passes in a definition it has just fetched for this purpose.
        /// </summary>
        public GdalVectorFeatureSchema(GdalVectorLayer layer, OSGeo.OGR.FeatureDefn gdalFeatureDefn)
        {
            layer.ThrowIfNull();
            gdalFeatureDefn.ThrowIfNull();

            Layer = layer;
            Name = gdalFeatureDefn.GetName();

            var gdalGeomType = gdalFeatureDefn.GetGeomType();

            GeometryType = gdalGeomType.ToTap7();

            GetFieldDefinitions(gdalFeatureDefn);

            gdalFeatureDefn.Dispose();
        }

        #region IVectorFieldDefnSet Members

        public IVectorLayer Layer
        {
            get;
            private set;
        }

        public string Name
        {
            get;
            private set;
        }

        public IList<IVectorFeatureFieldSchema> FieldDefinitions
        {
            get { return _fieldDefinitions; }
        }

        public IDictionary<string, int> NameToIndex
        {
            get { return _nameToIndex; }
        }

        public VectorGeometryType GeometryType
        {
            get;
            private set;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Indices run from 0 to count-1 in OGR order, so FieldDefinitions[i].Index equals i.
        /// Dictionary.Add throws ArgumentException if two fields share a name, which aborts
        /// building the schema and the layer that owns it.
        /// </summary>
        private void GetFieldDefinitions(OSGeo.OGR.FeatureDefn gdalFeatureDefn)
        {
            var count = gdalFeatureDefn.GetFieldCount();

            for (var index = 0; index < count; index++)
            {
                var fieldDef = new GdalVectorFeatureFieldSchema(gdalFeatureDefn.GetFieldDefn(index), index);

                _fieldDefinitions.Add(fieldDef);
                _nameToIndex.Add(fieldDef.Name, fieldDef.Index);
            }
        }

        #endregion


        #region IDisposable Members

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

        #endregion

        #region Protected Methods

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

        #endregion

        #region Private Methods

        /// <summary>
        /// The field schemas hold no OGR objects, so this call only sets their disposed flags.
        /// </summary>
        private void DisposeManagedResources()
        {
            foreach (var fieldDef in _fieldDefinitions)
                fieldDef.Dispose();
        }

        private void DisposeUnmanagedResources()
        {
        }
        #endregion
    }

    #endregion

    #region GdalVectorLayer

    /// <summary>
    /// Wraps one OGR layer. The feature enumerable and the schema are built in the constructor, so
    /// the field set is captured once, while Name, Srs and Extent are read from the OGR layer on
    /// each access.
    /// </summary>
    internal class GdalVectorLayer : IVectorLayer
    {
        private readonly Layer _gdalLayer;
        private readonly ISpatialReferenceFactory _srsFactory;

        public GdalVectorLayer(GdalVectorSource source, int layerIndex, Layer gdalLayer, ISpatialReferenceFactory srsFactory)
        {
            source.ThrowIfNull();
            gdalLayer.ThrowIfNull();
            srsFactory.ThrowIfNull();

            Log = LogManager.GetCurrentClassLogger();

            _gdalLayer = gdalLayer;
            _srsFactory = srsFactory;
            Features = new GdalVectorFeatureEnumerable(this, gdalLayer);
            Index = layerIndex;
            Source = source;
            Schema = new GdalVectorFeatureSchema(this, _gdalLayer.GetLayerDefn());
        }

        #region IVectorEntity Members

        public IGeoBoundingBox Extent
        {
            get { return GetExtent(); }
        }

        /// <summary>
        /// Asks OGR for the extent with force set to 1, so it is computed by scanning if it is not
        /// stored. A non-zero return is an OGR error code; the method then logs it and returns a
        /// default-constructed GeoBoundingBox instead of throwing.
        /// </summary>
        private IGeoBoundingBox GetExtent()
        {
            var extent = new Envelope();

            if (_gdalLayer.GetExtent(extent, 1) != 0)
            {
                Log.Error("Failed getting extent for layer {0} source {1}", Index, Source.Path);
                return new GeoBoundingBox();
            }

            var spatialReference = Srs;
            // Both corners are given as coordinates in the layer's own reference and wrapped as
            // Wgs84Point values. The box starts from the min corner and takes the max corner
            // through Add.
            var topLeft = new Wgs84Point(spatialReference.CreateCoordinate(extent.MinX, extent.MinY));
            var bottomRight = new Wgs84Point(spatialReference.CreateCoordinate(extent.MaxX, extent.MaxY));

            (spatialReference as IDisposable)?.Dispose();

            var result = new GeoBoundingBox(topLeft);
            result.Add(bottomRight);
            return result;
        }

        /// <summary>
        /// Builds a new wrapper from the OGR layer's reference on every access, with 'Unknown'
        /// passed along. The methods here dispose the result after use, so each use should take its
        /// own.
        /// </summary>
        public ISpatialReference Srs
        {
            get
            {
                return GdalSpatialReference.CreateFromSpatialReference(_gdalLayer.GetSpatialRef(), _srsFactory, "Unknown", null);
            }
        }
        #endregion

        #region IVectorEntity Members

        public void ClearFeatureFilter()
        {
            // Null removes any spatial filter, so the next enumeration returns every feature
            // again.
            _gdalLayer.SetSpatialFilter(null);
        }

        public IVectorFeatureEnumerable Features
        {
            get;
            private set;
        }

        public int Index
        {
            get;
            private set;
        }

        public string Name
        {
            get { return _gdalLayer.GetName(); }
        }

        public IVectorFeatureSchema Schema
        {
            get;
            private set;
        }

        public IVectorSource Source
        {
            get;
            private set;
        }

        /// <summary>
        /// An empty box returns early and leaves any existing filter in place. Otherwise the
        /// corners are converted into the layer's coordinate system and set as OGR's rectangle
        /// filter, which limits what the enumerator returns. For example, top-left (10, 50) and
        /// bottom-right (20, 40) give minX 10, minY 40, maxX 20, maxY 50.
        /// </summary>
        public void SetFeatureFilter(IGeoBoundingBox bounds)
        {
            bounds.ThrowIfNull();

            if (bounds.IsEmpty)
                return;

            var srs = Srs;

            var tl = bounds.TopLeft.ToCoordinate(srs);
            var br = bounds.BottomRight.ToCoordinate(srs);

            // SetSpatialFilterRect takes minX, minY, maxX, maxY: top-left supplies min X and max
            // Y, and bottom-right supplies max X and min Y.
            _gdalLayer.SetSpatialFilterRect(tl.X, br.Y, br.X, tl.Y);

            (srs as IDisposable)?.Dispose();
        }

        #endregion
        #region Private Methods
        private NLog.Logger Log
        {
            get;
            set;
        }

        #endregion

        #region IDisposable Members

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

        #endregion

        #region Protected Methods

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

        #endregion

        #region Private Methods

        /// <summary>
        /// Only the OGR layer is released here; the schema holds no OGR objects and is not disposed
        /// by the layer.
        /// </summary>
        private void DisposeManagedResources()
        {
            _gdalLayer.Dispose();
        }

        private void DisposeUnmanagedResources()
        {
        }

        #endregion
    }

    #endregion

    #region GdalVectorDataSource

    /// <summary>
    /// Create must succeed before Name or Layers is used, because both read _gdalDataSource without
    /// a null check.
    /// </summary>
    internal class GdalVectorSource : IVectorSource
    {
        private string _filePath;
        private OSGeo.OGR.DataSource _gdalDataSource;
        private ISpatialReferenceFactory _srsFactory;

        public GdalVectorSource()
        {
            Log = NLog.LogManager.GetCurrentClassLogger();
        }

        /// <summary>
        /// Path and factory are stored first, so Path reports the path even after a failed Create.
        /// Returns false, after logging, when no file exists at the path, and also false when OGR
        /// cannot open it; the 0 opens it without update access.
        /// </summary>
        public bool Create(string path, ISpatialReferenceFactory srsFactory)
        {
            path.ThrowIfNull("path");
            srsFactory.ThrowIfNull();

            _filePath = path;
            _srsFactory = srsFactory;

            if (!System.IO.File.Exists(path))
            {
                Log.Error("GdalElevationSource.Create - file does not exist: |{0}|", path);
                return false;
            }

            _gdalDataSource = OSGeo.OGR.Ogr.OpenShared(path, 0);

            return _gdalDataSource != null;
        }
        #region IVectorSource Members

        public string Name
        {
            get { return _gdalDataSource.GetName(); }
        }

        public string Path
        {
            get { return _filePath; }
        }

        /// <summary>
        /// Reports the stored path as the single entry, in a new list on each call.
        /// </summary>
        public IEnumerable<string> Files
        {
            get
            {
                var result = new List<string>();
                result.Add(_filePath);
                return result;
            }
        }

        public IEnumerable<IVectorLayer> Layers
        {
            get
            {
                var result = new List<IVectorLayer>();

                // GetLayerCount is called on every pass. Each read of Layers makes new
                // GdalVectorLayer wrappers, each with its own schema copy, and leaves disposing
                // them to the caller.
                for(var layerIndex = 0; layerIndex < _gdalDataSource.GetLayerCount(); layerIndex++)
                {
                    var l = _gdalDataSource.GetLayerByIndex(layerIndex);

                    // A null layer stops the loop, but the layers already wrapped are still
                    // returned; a source with 3 layers whose layer 1 fails yields a list of one.
                    if (l == null)
                    {
                        Log.Error("Failed getting layer {0} from source '{1}'", layerIndex, Path);
                        break;
                    }

                    result.Add(new GdalVectorLayer(this, layerIndex, l, _srsFactory));
                }

                return result;
            }
        }

        #endregion


        #region IDisposable Members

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

        #endregion

        #region Protected Methods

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

        #endregion

        #region Private Methods

        private void DisposeManagedResources()
        {
           // The null check covers a source whose Create returned false before opening anything or
           // whose open call failed.
           _gdalDataSource?.Dispose();
        }

        private void DisposeUnmanagedResources()
        {
        }

        #endregion
        #region Private Methods
        private NLog.Logger Log
        {
            get;
            set;
        }
        #endregion

    }

    #endregion
}
