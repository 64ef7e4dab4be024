/*
 * Combines a GdalDataset with a buffer scheme and exposes both as one raster point source typed by
 * TRaster. The dataset supplies the file's metadata, extents, NoData value and coordinate
 * transforms; the buffer scheme reads pixel values. Most members forward to the dataset. Create
 * opens the file through ReadProperties and then builds the buffer scheme, so PointValue works
 * only after Create has got that far. Disposal releases the dataset and then the buffer scheme.
 */
using System;
using System.IO;
using NLog;
using OSGeo.GDAL;
using OSGeo.OSR;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    internal class GdalRasterFile<TRaster>: IRasterInterpolationPointSource<TRaster> where TRaster: struct, IConvertible
    {
        /// <summary>
        /// Built in the constructor from the raster type and NoData value, so it exists before
        /// Create is called.
        /// </summary>
        readonly GdalDataset<TRaster> _gdalDs;
        /// <summary>
        /// Null until Create reaches the buffer-scheme step; an exception from ReadProperties
        /// leaves it null.
        /// </summary>
        IGdalRasterBufferScheme<TRaster> _rasterData;

        public GdalRasterFile(OSGeo.GDAL.DataType rasterDataType, TRaster nodata)
        {
            _gdalDs = new GdalDataset<TRaster>(rasterDataType, nodata);
            Log = LogManager.GetCurrentClassLogger();
        }

        public IGeoBoundingBox CircumscribedExtent
        {
            get { return _gdalDs.CircumscribedExtent; }
        }
        public IGeoBoundingBox InscribedExtent
        {
            get { return _gdalDs.InscribedExtent; }
        }
        public string Details
        {
            get { return _gdalDs.Details; }
        }
        public string DataSourceFilePath
        {
            get { return _gdalDs.DataSourceFilePath; }
        }
        public Uri DataSourceAbsoluteUri
        {
            get { return _gdalDs.DataSourceAbsoluteUri; }
        }
        public CoordinateTransformation TransformWgs84SrsToDatasetGeo
        {
            get { return _gdalDs.TransformWgs84SrsToDatasetGeo; }
        }
        public double[] TransformDatasetGeoToPixel
        {
            get { return _gdalDs.TransformDatasetGeoToPixel; }
        }
        public double[] TransformDatasetPixelToGeo
        {
            get { return _gdalDs.TransformDatasetPixelToGeo; }
        }
        
        public NumericRange<int> XPixelRange
        {
            get { return _gdalDs.XPixelRange; }
        }
        public NumericRange<int> YPixelRange
        {
            get { return _gdalDs.YPixelRange; }
        }
        public string Units
        {
            get
            {
                return _gdalDs.Units;
            }
        }
        /// <summary>
        /// Bounds are checked on the offset pixel (px + dx, py + dy); for example, px = 10 with dx
        /// = -1 tests column 9. Out of range returns false without touching point.
        /// </summary>
        public bool PointValue(int px, int py, int dx, int dy, ref TRaster point)
        {
            if (XPixelRange.InRange(px + dx) && YPixelRange.InRange(py + dy))
                return _rasterData.PointValue(px, py, dx, dy, ref point);
            return false;
        }
        public TRaster NoDataValue
        {
            get { return _gdalDs.NoDataValue; }
        }
        
        public double PixelHeight
        {
            get { return _gdalDs.PixelHeight; }
        }

        public double PixelWidth
        {
            get { return _gdalDs.PixelWidth; }
        }

        public bool Create(string path, ISpatialReferenceFactory srsFactory)
        {
            path.ThrowIfNull("path");

            bool retval = false;
            if (!File.Exists(path))
            {
                Log.Error("Create - file does not exist: |{0}|", path);
                return false;
            }
            
            try
            {
                // retval reflects only ReadProperties; the buffer scheme is still built when that
                // call returns false.
                retval = _gdalDs.ReadProperties(path, srsFactory);
                 _rasterData = new NoBufferingBufferScheme<TRaster>(_gdalDs, 1);
                
                Log.Trace("Create - successfully opened: |{0}|\n{1}", path, Details);
            }
            catch (Exception e)
            {
                // Exceptions are logged rather than propagated, and one thrown by ReadProperties
                // leaves retval false.
                Log.Error("Create - path = |{0}|, exception {1}", path, e);
            }
            
            return retval;
        }

        #region Logging
        Logger Log { get; set; }
        #endregion

        #region Object Disposal
        bool IsDisposed { get; set; }
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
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
        private void DisposeManagedResources()
        {
            // _gdalDs is readonly and set in the constructor, so unlike _rasterData it needs no
            // null check.
            _gdalDs.Dispose();
            if (_rasterData != null) ((IDisposable)_rasterData).Dispose();
        }
        private void DisposeUnmanagedResources()
        {
            
        }
        #endregion
    }
}
