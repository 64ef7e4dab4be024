using System;
using NLog;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Encapsulates a digital elevation model on disk in a format readable by the GDAL library (.i.e. GeoTIFF, ERDAS)
    /// </summary>
    internal class GdalElevationSource: IElevationSource
    {
        /// <summary>
        /// Float elevations in the file's own vertical units. It stays null until Create runs, so
        /// the members that read it need Create called first.
        /// </summary>
        GdalRasterFile<float> _raster;

        public GdalElevationSource()
        {
            Log = LogManager.GetCurrentClassLogger();
        }
        
        public bool Create(string path, ISpatialReferenceFactory srsFactory)
        {
            path.ThrowIfNull("path");

            if (!System.IO.File.Exists(path))
            {
                Log.Error("GdalElevationSource.Create - file does not exist: |{0}|", path);
                return false;
            }

            // The raster is read as Float32 and -9999 is given to the dataset wrapper as the
            // no-data value.
            _raster = new GdalRasterFile<float>(OSGeo.GDAL.DataType.GDT_Float32, -9999.0f);
            var b = _raster.Create(path, srsFactory);

            // The factor is reset to 1.0 before the result is known. A failed Create then leaves
            // an identity factor, not one left over from an earlier file.
            this.ToMeters = 1.0;
            if(b) this.ToMeters = Length.GetToMetersConversion(_raster.Units);
            
            return b;
        }
        public string Description
        {
            get
            {
                var d = string.Format("Elevation: {0}", _raster.DataSourceFilePath);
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
        public double NoData { get { return _raster.NoDataValue; } }
        public double PixelHeight { get { return _raster.PixelHeight; } }
        public bool IsNoData(double value)
        {
            // A 1e-8 tolerance is used because the stored float values arrive here widened to
            // double.
            var b = Math.Abs(NoData - value) < 1e-8;
            return b;
        }
        public double PixelWidth { get { return _raster.PixelWidth; } }
        /// <summary>
        /// Look up a DEM value for a given point. This function obtains the nearest DEM pixel as indicted by the refined DEM transform.
        /// </summary>
        /// <param name="pt">Specifies a geographic point, where decimal degree longitude/latitude (or projected x/y) is from pt.Coordinate,
        /// and elevation is returned in pt.ElevationDescriptor and Status</param>
        /// <param name="interpolator">Specifies the interpolator for lookup.</param>
        /// <returns>The Elevation_m value, specified for convenience.</returns>
        public double Lookup_m(IWgs84Point pt, IRasterInterpolator<double, float> interpolator)
        {
            pt.ThrowIfNull("pt");
            interpolator.ThrowIfNull("interpolator");

            var xbuf = new double[] { pt.X_deg };
            var ybuf = new double[] { pt.Y_deg };
            var zbuf = new double[1];

            // TransformPoints writes its result back into the single-element buffers, so xbuf and
            // ybuf then hold dataset coordinates.
            _raster.TransformWgs84SrsToDatasetGeo.TransformPoints(1, xbuf, ybuf, zbuf);
            double[] gt = _raster.TransformDatasetGeoToPixel;

            double retval = _raster.NoDataValue;
            // This applies the affine geo-to-pixel transform. With gt = {120000, 1000, 0, ...} and
            // X = -119.9995, x = 120000 - 119999.5 = 0.5, which is pixel 0.
            var x = gt[0] + xbuf[0] * gt[1] + ybuf[0] * gt[2];
            var y = gt[3] + xbuf[0] * gt[4] + ybuf[0] * gt[5];

            // Math.Floor is used instead of an int cast so that x = -0.5 gives -1 and fails the
            // range check. A cast would give 0.
            var xpixel = (int)Math.Floor(x);
            var yline = (int)Math.Floor(y);
            // An out-of-range point returns NoDataValue and leaves pt.ElevationDescriptor and the
            // status counts unchanged.
            if (!XPixelRange.InRange(xpixel) || !YPixelRange.InRange(yline))
            {
                if (Gdal.DetailLog.IsTraceEnabled) 
                {
                    Gdal.DetailLog.Warn(() => string.Format("Lookup: Point out of range: geo {0}, pixel ({1},{2}), pixel limit ({3},{4})", 
                        pt, xpixel, yline, XPixelRange.Max, YPixelRange.Max));
                }
            }
            else
            {
                if (x < 0.0) x = 0.0;
                if (y < 0.0) y = 0.0;

                retval = interpolator.Interpolate(_raster, x, y);
                // A NoData result is not scaled. It stays equal to NoData, so IsNoData still
                // recognises it after the meter conversion.
                if ((int)interpolator.Status != (int)RasterInterpolationStatus.NoData)
                    retval *= ToMeters; // Lookup function specifies elevations in meters.
                
                pt.ElevationDescriptor.Elevation_m = retval;
                pt.ElevationDescriptor.Interpolator = interpolator;
                pt.ElevationDescriptor.Source = this;
                // The descriptor stores the fractional pixel position the interpolator used, not
                // the floored indices.
                pt.ElevationDescriptor.XPixel = x;
                pt.ElevationDescriptor.YPixel = y;
                pt.ElevationDescriptor.InterpolationStatus = interpolator.Status;

                UpdateStatusCount(interpolator.Status);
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
        
        public double ToMeters
        {
            get; private set;
        }

        /// <summary>
        /// There is one counter per RasterInterpolationStatus, indexed by the enum's integer value.
        /// A status outside 0..2 throws IndexOutOfRangeException.
        /// </summary>
        readonly long[] _statusCount = new long[3];

        public long GetStatusCount(RasterInterpolationStatus status)
        {
            var i = (int)status;
            return _statusCount[i];
        }
        public void ResetStatusCount()
        {
            for (int i = 0; i < _statusCount.Length; i++)
            {
                _statusCount[i] = 0;
            }
        }

        private void UpdateStatusCount(RasterInterpolationStatus status)
        {
            var i = (int)status;
            _statusCount[i]++;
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
            get { return _raster.YPixelRange; }
        }

        #region Logging
        Logger Log { get; set; }
        #endregion

        #region Object Disposal
        /// <summary>
        /// This private property is manipulated and may only be referenced by a Dispose method and its ancillaries.
        /// This property returns true if Dispose has been called on this object.
        /// </summary>
        bool IsDisposed
        {
            get { return _isdisposed; }
            set { _isdisposed = value; }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// IsDisposed is set in finally, so a throwing raster Dispose still turns later calls into
        /// no-ops.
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

        private void DisposeManagedResources()
        {
            if (_raster != null) _raster.Dispose();
        }
        private void DisposeUnmanagedResources()
        {
            
        }
        #endregion

        bool _isdisposed = false;
    }
}
