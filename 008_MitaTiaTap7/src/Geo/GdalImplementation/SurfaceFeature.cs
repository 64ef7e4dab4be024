/*
 * Holds one immutable surface feature: a centroid, a height and radius in metres, a feature type
 * and a description, all fixed by the internal constructor.
 */
using System;

namespace MitaTia.Tap7.Geo.GdalImplementation {
	/// <summary>
	/// Concrete class identifying a surface feature (feature displayed as aboveground when processing terrain)
	/// </summary>
	internal class SurfaceFeature : ISurfaceFeature, IDisposable {
		internal SurfaceFeature(
			IWgs84Point centroid,
			double height_m,
			double radius_m,
			SurfaceFeatureType type,
			string description) {
			Centroid = centroid;
			Height_m = height_m;
			Radius_m = radius_m;
			Type = type;
			Description = description;
		}

		#region ISurfaceFeature members
		public IWgs84Point Centroid { get; }
		public double Height_m { get; }
		public double Radius_m { get; }
		public SurfaceFeatureType Type { get; }
		public string Description { get; }
		#endregion
		#region IDispose pattern
		private bool IsDisposed { get; set;}

		public void Dispose() {
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// IsDisposed is set in the finally block, so later calls do nothing. The managed and
		/// unmanaged steps are empty because the class holds no disposable resources.
		/// </summary>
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

		private void DisposeManagedResources() {}

		private void DisposeUnmanagedResources() {}
		#endregion
	}
}
