/*
 * Reads single raster cells from a GDAL dataset on demand, with no caching. It opens its own
 * read-only dataset and band through GdalThreadState, but takes the no-data value, pixel size,
 * data type and path from the shared GdalDataset. PointValue reads under a lock on this instance,
 * and Dispose releases the private handles.
 */
using System;
using NLog;
using OSGeo.GDAL;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation {
	/// <summary>
	/// Class to handle reading from a GDAL data set (DEM) without any buffering (caching) of any type
	/// </summary>
	/// <typeparam name="TRaster">The data storage type</typeparam>
	internal class NoBufferingBufferScheme<TRaster> : IGdalRasterBufferScheme<TRaster>, IRasterInterpolationPointSource<TRaster>, IDisposable where TRaster : struct, IConvertible {
		private readonly GdalDataset<TRaster> _gdalDs;
		private readonly GdalThreadState _gdalObjs;

		public NoBufferingBufferScheme(GdalDataset<TRaster> gdalDs, int iBand) {
			gdalDs.ThrowIfNull();
			// GDAL numbers bands from 1, so a band index of 0 or below is rejected before any file
			// is opened.
			if (iBand < 1) throw new ArgumentOutOfRangeException("iBand", "GDAL band index must be greater than 0");

			_gdalDs = gdalDs;
			_gdalObjs = new GdalThreadState(gdalDs.DataSourceFilePath, iBand);
			Log = LogManager.GetCurrentClassLogger();
		}
		#region IGdalRasterBufferScheme implementation
		public TRaster NoDataValue {
			get { return _gdalDs.NoDataValue; }
		}
		public double PixelWidth {
			get { return _gdalDs.PixelWidth; }
		}
		public double PixelHeight {
			get { return _gdalDs.PixelHeight; }
		}
		#endregion
		#region IRasterInterpolationPointSource
		public bool PointValue(int xpixel, int yline, int dx, int dy, ref TRaster point) {
			// The cell that is read is at the offset position: xpixel 10 with dx -1 reads column
			// 9.
			var xbuff = xpixel + dx;
			var ybuff = yline + dy;

			var success = true;
			// A new array holds default(TRaster), which point receives unless GDAL writes into it.
			var raw = new TRaster[1];
			// Cheesy, but make the GDAL call thread-safe
			lock (this) {
				// Pinning keeps the array from moving while GDAL writes through its raw address.
				// The finally block frees the pin even if the read throws.
				var handle = System.Runtime.InteropServices.GCHandle.Alloc(
					raw,
					System.Runtime.InteropServices.GCHandleType.Pinned);

				CPLErr err;
				try {
					err = _gdalObjs.Band.ReadRaster(
						xbuff,
						ybuff,
						1,
						1,
						handle.AddrOfPinnedObject(),
						1,
						1,
						_gdalDs.RasterDataType,
						0,
						0);

					success = true;
				} finally {
					handle.Free();
				}
				if (err != CPLErr.CE_None) {
					success = false;
					Log.Error("Data() - path = |{0}|, error {1} reading data", _gdalDs.DataSourceFilePath, err);
				}
				point = raw[0];
			}

			return success;
		}
		#endregion
		#region IDispose pattern
		private NLog.Logger Log { get; set;}

		private bool IsDisposed { get; set;}

		public void Dispose() {
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool isDisposing) {
			try {
				if (!IsDisposed) {
					if (isDisposing) {
						DisposeManagedResources();
					}
					DisposeUnmanagedResources();
				}
			} finally {
				IsDisposed = true;
			}
		}

		private void DisposeManagedResources() {
			_gdalObjs.Dispose();
		}

		private void DisposeUnmanagedResources() {
		}
		#endregion
	}
}
