using System;
using System.Runtime.InteropServices;
using OSGeo.GDAL;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Reads the whole band into one managed array of XSize * YSize elements on the first lookup,
    /// then serves every later lookup from that array.
    /// </summary>
    internal class AllDataInMemoryBufferScheme<TRaster> : IGdalRasterBufferScheme<TRaster>, IRasterInterpolationPointSource<TRaster>, IDisposable
        where TRaster : struct, IConvertible
    {
        private readonly GdalDataset<TRaster> _gdalDs;
        private readonly int _iBand;
        private TRaster[] _rasterData;

        public AllDataInMemoryBufferScheme( GdalDataset<TRaster> gdalDs, int iBand )
        {
            gdalDs.ThrowIfNull();
            // GDAL band numbers start at 1, so 0 and negatives are rejected.
            if (iBand < 1)
                throw new ArgumentOutOfRangeException( "iBand", "GDAL band index must be greater than 0" );
            _gdalDs = gdalDs;
            _iBand = iBand;
            Log = NLog.LogManager.GetCurrentClassLogger();
        }

        #region properties

        public TRaster NoDataValue
        {
            get { return _gdalDs.NoDataValue; }
        }

        public double PixelWidth
        {
            get { return _gdalDs.PixelWidth; }
        }

        public double PixelHeight
        {
            get { return _gdalDs.PixelHeight; }
        }

        #endregion

        /// <summary>
        /// Get the raster value at the specified pixel coordinate.
        /// The method is thread safe.
        /// </summary>
        /// <param name="point">On method success, this contains the raster value.</param>
        /// <returns>True on success, false otherwise.</returns>
        /// <remarks>For TRaster == double, the underlying raster value must be float or double. </remarks>
        public bool PointValue( int xpixel, int yline, int dx, int dy, ref TRaster point )
        {
            int xpix = xpixel + dx;
            int yli = yline + dy;
            // Row-major index with the raster width as stride. For a width of 1000, xpixel 10, dx
            // 1, yline 2 and dy 0, the index is 2 * 1000 + 11 = 2011.
            int i = yli * _gdalDs.XPixelRange.Max + xpix;
            bool success;
            // The lock makes the first load happen on one thread only; concurrent callers wait for
            // it instead of reading the file again.
            lock (this)
            {
                var data = Data();
                // False when the read failed. _rasterData stays null, so the next call tries the
                // read again.
                success = data != null;
                if (success)
                    point = data[i];
            }
            return success;
        }

        /// <summary>
        /// Read the data and store it in RAM.
        /// </summary>
        private TRaster[] Data()
        {
            if (_rasterData == null)
            {
                int xsize = _gdalDs.XPixelRange.Max;
                int ysize = _gdalDs.YPixelRange.Max;
                Log.Info( "Thread {1} begin read of {0}", _gdalDs.DataSourceFilePath, System.Threading.Thread.CurrentThread.ManagedThreadId );
                // Create thread-local bands
                var ts = new GdalThreadState( _gdalDs.DataSourceFilePath, _iBand );
                Band bd = ts.Band;
                // allocate a managed buffer 
                TRaster[] data = new TRaster[xsize * ysize];
                // Pinned so the GC cannot move the array while GDAL writes into its address; it is
                // freed right after the read.
                GCHandle handle = GCHandle.Alloc( data, GCHandleType.Pinned );
                System.Diagnostics.Stopwatch sw = new System.Diagnostics.Stopwatch();
                sw.Start();
                // The buffer type passed is RasterDataType, so its element size must equal
                // TRaster's or GDAL fills the array with the wrong byte count. Spacing 0, 0 means
                // tightly packed rows.
                CPLErr err = bd.ReadRaster( 0, 0, xsize, ysize, handle.AddrOfPinnedObject(), xsize, ysize, _gdalDs.RasterDataType, 0, 0 );
                sw.Stop();
                Log.Info( "Thread {0} end read took {2} ms for {1}", System.Threading.Thread.CurrentThread.ManagedThreadId, _gdalDs.DataSourceFilePath, sw.ElapsedMilliseconds );
                handle.Free();
                ts.Dispose();
                if (err != CPLErr.CE_None)
                {
                    Log.Error( "AllDataInMemoryBufferScheme - path = |{0}|, error {1} reading data", _gdalDs.DataSourceFilePath, err );
                }
                else
                {
                    // Cached only on success, so a failed read is never served as data.
                    _rasterData = data;
                }
            }
            return _rasterData;
        }

        #region Dispose pattern

        private NLog.Logger Log
        {
            get;
            set;
        }

        private bool IsDisposed
        {
            get;
            set;
        }

        /// <summary>
        /// See http:// msdn.microsoft.com/en-us/library/b1yfkh5e%28VS.71%29.aspx
        /// </summary>
        public void Dispose()
        {
            Dispose( true );
            System.GC.SuppressFinalize( this );
        }

        /// <summary>
        /// Dispose of this object's resources.
        /// </summary>
        /// <param name="isDisposing">A boolean value indicating whether the method has been called from Dispose (true). 
        /// If the method has been called from the finalizer (false, the default), then other objects should not be referenced because they may have already been finalized.</param>
        protected virtual void Dispose( bool isDisposing )
        {
            try
            {
                if (!IsDisposed)
                {
                    if (isDisposing)
                    {
                        // dispose-only, i.e. non-finalizable logic
                        DisposeManagedResources();
                    }

                    // shared cleanup logic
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
            // Dropping the reference lets the array be collected; a later PointValue would read
            // the file again.
            _rasterData = null;
        }

        private void DisposeUnmanagedResources()
        {
        }
        #endregion
    }
}
