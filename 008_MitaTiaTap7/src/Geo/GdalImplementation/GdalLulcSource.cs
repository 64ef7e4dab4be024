/*
 * Answers land-use/land-cover lookups by mapping a WGS84 point to one pixel of a single-band byte
 * raster opened through GdalRasterFile. Create must run first, since the properties, Lookup and
 * disposal all work on the raster it builds. Lookup reprojects the point into the dataset's
 * coordinate system, applies the geo-to-pixel coefficients and floors the result to the containing
 * pixel. It then reads that byte without interpolation and records it on the point's
 * LandUseDescriptor.
 */
using System;
using NLog;
using OSGeo.GDAL;
using OSGeo.OSR;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    internal class GdalLulcSource: ILulcSource
    {
        GdalRasterFile<byte> _raster;

        public GdalLulcSource()
        {
            Log = LogManager.GetCurrentClassLogger();
        }

        public bool Create(string path, ILulcEncoding encodingScheme, ISpatialReferenceFactory srsFactory)
        {
            path.ThrowIfNull("path");
            // The encoding is stored before the file check, so Encoding is set even when Create
            // returns false for a missing file.
            encodingScheme.ThrowIfNull();

            Encoding = encodingScheme;

            if (!System.IO.File.Exists(path))
            {
                Log.Error("GdalLulcSource.Create - file does not exist: |{0}|", path);
                return false;
            }

            // Pixels are read as GDT_Byte, and 255 is passed to the dataset wrapper as the NoData
            // value for this source.
            _raster = new GdalRasterFile<byte>(OSGeo.GDAL.DataType.GDT_Byte, 255);
            var b = _raster.Create(path, srsFactory);
            return b;
        }

        public string Description
        {
            get
            {
                var d = string.Format("Land use: {0}", _raster.DataSourceFilePath);
                return d;
            }
        }
        public string Details
        {
            get { return _raster.Details; }
        }
        public Uri DataSourceAbsoluteUri
        {
            get { return _raster.DataSourceAbsoluteUri; }
        }
        public byte NoData { get { return _raster.NoDataValue; } }
        public double PixelHeight { get { return _raster.PixelHeight; } }
        /// <summary>
        /// Exact equality against the raster's NoData byte is enough for integer class codes.
        /// </summary>
        public bool IsNoData(byte value)
        {
            return value == NoData;
        }
        public double PixelWidth { get { return _raster.PixelWidth; } }
        /// <summary>
        /// Look up a LULC value for a given point. This function obtains the nearest pixel as indicted by the refined DEM transform.
        /// </summary>
        /// <param name="pt">Specifies a geographic point, where decimal degree longitude/latitude (or projected x/y) is from pt.Coordinate,
        /// and the located LULC index value is returned in pt.LandUseDescriptor and Status</param>
        public byte Lookup(IWgs84Point pt)
        {
            pt.ThrowIfNull("pt");

            var xbuf = new double[] { pt.X_deg };
            var ybuf = new double[] { pt.Y_deg };
            var zbuf = new double[1];

            _raster.TransformWgs84SrsToDatasetGeo.TransformPoints(1, xbuf, ybuf, zbuf);
            double[] gt = _raster.TransformDatasetGeoToPixel;

            // Because retval starts as NoData, an out-of-range point returns NoData and leaves the
            // descriptor untouched.
            var retval = _raster.NoDataValue;
            // Applies the six geo-to-pixel coefficients as an affine map. For example, gt = {100,
            // 0.5, 0, 200, 0, -0.5} with dataset coordinates (10, 20) gives x = 100 + 5 = 105 and
            // y = 200 - 10 = 190.
            var x = gt[0] + xbuf[0] * gt[1] + ybuf[0] * gt[2];
            var y = gt[3] + xbuf[0] * gt[4] + ybuf[0] * gt[5];

            // Floor, not rounding, picks the pixel that contains the point. With x = 105.7 the
            // lookup reads column 105, and a small negative x becomes -1 rather than 0.
            var xpixel = (int)Math.Floor(x);
            var yline = (int)Math.Floor(y);
            if (!XPixelRange.InRange(xpixel) || !YPixelRange.InRange(yline))
            {
                Log.Error("Lookup: Point out of range: geo {0}, pixel ({1},{2}), pixel limit ({3},{4})", pt, xpixel, yline, XPixelRange.Max, YPixelRange.Max);
            }
            else
            {
                // Zero offsets read exactly the containing pixel. If GdalRasterFile.PointValue
                // finds the pixel out of range, it writes nothing, so retval keeps its NoData
                // start value.
                _raster.PointValue(xpixel, yline, 0, 0, ref retval);
                
                pt.LandUseDescriptor.LandUse = retval;
                pt.LandUseDescriptor.Source = this;
                // The descriptor keeps the unfloored pixel coordinates, not the whole-pixel
                // indices that were read.
                pt.LandUseDescriptor.XPixel = x;
                pt.LandUseDescriptor.YPixel = y;
            }

            return retval;
        }
        public IGeoBoundingBox CircumscribedExtent
        {
            get { return _raster.CircumscribedExtent; }
        }
        public IGeoBoundingBox InscribedExtent
        {
            get { return _raster.InscribedExtent; }
        }
        /// <summary>
        /// Create assigns this; the internal setter keeps code outside the assembly from replacing
        /// it.
        /// </summary>
        public ILulcEncoding Encoding
        {
            get; internal set;
        }

        public override string ToString()
        {
            return Details;
        }

        public NumericRange<int> XPixelRange
        {
            get
            {
                return _raster.XPixelRange;
            }
        }

        public NumericRange<int> YPixelRange
        {
            get
            {
                return _raster.YPixelRange;
            }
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
                // Set in finally, so later Dispose calls do nothing even if releasing the raster
                // throws.
                IsDisposed = true;
            }
        }
        private void DisposeManagedResources()
        {
            // _raster is null when Create stopped at the missing-file check or was never called.
            if (_raster != null) _raster.Dispose();
        }
        private void DisposeUnmanagedResources()
        {
            
        }
        #endregion
    }
}
