using System;
using OSGeo.GDAL;

namespace MitaTia.Tap7.Geo.GdalImplementation {
	/// <summary>
	/// Class to isolate GDAL objects per thread so as to prevent threading issues between threads.
	/// GDAL is not thread-safe.
	/// </summary>
	internal class GdalThreadState : IDisposable {
		/// <summary>
		/// Opens a separate read-only handle on the file, so these GDAL objects are never shared
		/// with another instance. iBand is GDAL's 1-based band index.
		/// </summary>
		public GdalThreadState(string datasetPath, int iBand) {
			Dataset = OSGeo.GDAL.Gdal.Open(datasetPath, Access.GA_ReadOnly);
			Band = Dataset.GetRasterBand(iBand);
		}

		public Dataset Dataset { get; private set; }
		public Band Band { get; private set; }

		#region IDispose Implementation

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
			// The band belongs to the dataset, so it is released before the dataset that owns it.
			Band.Dispose();
			Dataset.Dispose();
		}

		private void DisposeUnmanagedResources() {
		}
#endregion
	}
}
