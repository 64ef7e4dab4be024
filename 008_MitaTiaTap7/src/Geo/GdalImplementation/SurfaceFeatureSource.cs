/*
 * Loads surface features from one or more OGR vector files and enumerates them as ISurfaceFeature
 * objects. Create must be called once first: it opens each file read-only and collects every layer
 * of every data source into one list. A SetFilter overload then applies the same spatial filter, a
 * line or a rectangle, to every layer, so enumeration returns only the features that pass the
 * filter. The nested enumerator walks the layers in order, reads each feature's T7SF_* fields and
 * builds a SurfaceFeature. The source and its enumerators share the layers' read positions.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using NLog;
using OSGeo.OGR;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation {
	/// <summary>
	/// Concrete class implementing a surface feature source
	/// </summary>
	internal class SurfaceFeatureSource : ISurfaceFeatureSource, IEnumerable<ISurfaceFeature>, IDisposable {
		private List<string> _sourceFileList;
		private List<DataSource> _ogrDataSources;
		private List<Layer> _layers;		// Note: Layers are owned by it's data source and don't need to be closed or disposed
		public SurfaceFeatureSource() {
			Log = LogManager.GetCurrentClassLogger();
		}
		#region ISurfaceFeatureSource implementation
		/// <summary>
		/// A single file is wrapped in a one-item list, so both overloads share the same checks and
		/// the one-time initialization.
		/// </summary>
		public bool Create(string sourceName) {
			sourceName.ThrowIfNull();
			var sourceList = new List<string> { sourceName };
			return Create(sourceList);
		}

		public bool Create(IEnumerable<string> sourceList) {
			sourceList.ThrowIfNull();
			// The lists are created only once, and a second Create call throws whether or not the
			// first one succeeded.
			if (_sourceFileList != null) throw new InvalidOperationException("Object has already been initialized");
			_sourceFileList = new List<string>();
			_ogrDataSources = new List<DataSource>();
			_layers = new List<Layer>();

			var success = true;
			foreach (var filename in sourceList) {
				filename.ThrowIfNull();
				// A bad name or a missing file throws and stops the loop. A file that exists but
				// that OGR cannot open only makes the result false, and the remaining files are
				// still added.
				Validate.Require<ArgumentException>(FileUtility.IsValidFilename(filename), string.Format("Invalid source file name '{0}'", filename));
				Validate.Require<FileNotFoundException>(File.Exists(filename), string.Format("Invalid source file name '{0}'", filename));
				success &= AddSource(filename);
			}
			return success;
		}

		public bool SetFilter(IWgs84ConstantAzimuthPath path) {
			path.ThrowIfNull();
			// A path filter needs at least two points to form a line geometry.
			Validate.Require<ArgumentException>(path.Path.Count > 1, "Can't set a path filter with 1 point");
			var success = true;
			// The geometry is disposed after the loop. If setting the filter on one layer fails,
			// the failure is logged and the result turns false, but the other layers still get the
			// filter.
			using (var g = OgrGeometryHelper.CreateLineGeometry(path)) {
				foreach (var l in _layers) {
					try {
						l.SetSpatialFilter(g);
					} catch (Exception e) {
						Log.Error("Failed setting line filter for layer {0}: {1}", l.GetName(), e.Message);
						Log.Error(e);
						success = false;
					}
				}
			}
			return success;
		}

		public bool SetFilter(IWgs84Point start, IWgs84Point end) {
			start.ThrowIfNull();
			end.ThrowIfNull();
			var success = true;
			using (var g = OgrGeometryHelper.CreateLineGeometry(start, end)) {
				foreach (var l in _layers) {
					try {
						l.SetSpatialFilter(g);
					} catch (Exception e) {
						Log.Error("Failed setting line filter for layer {0}: {1}", l.GetName(), e.Message);
						Log.Error(e);
						success = false;
					}
				}
			}
			return success;
		}

		public bool SetFilter(IGeoBoundingBox extent) {
			extent.ThrowIfNull();
			Validate.Require<ArgumentException>(!extent.IsEmpty, "Can't set an empty filter");
			var success = true;
			foreach (var l in _layers) {
				try {
					// OGR takes minX, minY, maxX, maxY, so longitude comes from the left and right
					// edges and latitude from the bottom (min) and top (max).
					l.SetSpatialFilterRect(extent.TopLeft.X_deg, extent.BottomRight.Y_deg, extent.BottomRight.X_deg, extent.TopLeft.Y_deg);
				} catch (Exception e) {
					Log.Error("Failed setting extent filter for layer {0}: {1}", l.GetName(), e.Message);
					Log.Error(e);
					success = false;
				}
			}
			return success;
		}

		private bool AddSource(string filename) {
			var success = false;
			try {
				var ds = Ogr.Open(filename, 0);		// 0 = Read only
				if (ds == null) throw new IOException(string.Format("OGR could not open '{0}'", filename));
				_ogrDataSources.Add(ds);
				_sourceFileList.Add(filename);
				// Layers are appended in file order and then in layer index order, which is the
				// order the enumerator visits them.
				for (var i = 0; i < ds.GetLayerCount(); ++i) {
					_layers.Add(ds.GetLayerByIndex(i));
				}
				success = true;
			} catch (Exception e) {
				Log.Error("Failed opening surface feature source {0}: {1}", filename, e.Message);
				Log.Error(e);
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
			if (_layers != null) {
				foreach (var l in _layers) {
					l.Dispose();
				}
			}
			if (_ogrDataSources != null) {
				foreach (var ds in _ogrDataSources) {
					ds.Dispose();
				}
			}
		}

		private void DisposeUnmanagedResources() {}
		#endregion
		#region IEnumerable implementation
		/// <summary>
		/// Enumerate the source as IEnumerable
		/// </summary>
		/// <returns>An enumerable collection of surface features</returns>
		/// <remarks>Required by IEnumerable</remarks>
		public IEnumerator<ISurfaceFeature> GetEnumerator() {
			return new SurfaceFeatureEnumerator(this);
		}

		/// <summary>
		/// Enumerate the source as IEnumerable
		/// </summary>
		/// <returns>An enumerable collection of surface features</returns>
		/// <remarks>Required by IEnumerable</remarks>
		IEnumerator IEnumerable.GetEnumerator() {
			return GetEnumerator();
		}

		/// <summary>
		/// Custom surface feature enumerator
		/// </summary>
		private class SurfaceFeatureEnumerator : IEnumerator<ISurfaceFeature> {
			private readonly SurfaceFeatureSource _sfs;
			private int _ilayer;
			private SurfaceFeature _current;

			public SurfaceFeatureEnumerator(SurfaceFeatureSource sfs) {
				_sfs = sfs;
			}

			// IEnumerator implementation
			public bool MoveNext() {
				// ReSharper disable once ConvertIfStatementToReturnStatement
				if (_ilayer >= _sfs._layers.Count) return false;
				// A null from GetNextFeature means every remaining layer is exhausted, which ends
				// the enumeration.
				_current = GetNextFeature();
				return _current != null;
			}

			/// <summary>
			/// Rewinds every layer's read cursor as well as the index. A new enumerator starts at
			/// layer 0 but does not rewind the layers itself.
			/// </summary>
			public void Reset() {
				foreach (var l in _sfs._layers) {
					l.ResetReading();
				}
				_ilayer = 0;
			}

			public ISurfaceFeature Current => _current;

			object IEnumerator.Current => Current;

			private SurfaceFeature GetNextFeature() {
				if (_ilayer >= _sfs._layers.Count) return null;
				var f = GetNextFeatureFromCurrentLayer();
#pragma warning disable RCS1055 // Consider using coalesce expression.
				if (f != null) return f;
#pragma warning restore RCS1055 // Consider using coalesce expression.

				// An exhausted layer advances the index and tries the next one. With three layers
				// where layer 1 is empty, reading moves from layer 0 through layer 1 straight to
				// layer 2.
				_ilayer++;
				return GetNextFeature();
			}

			// ReSharper disable once CyclomaticComplexity
			private SurfaceFeature GetNextFeatureFromCurrentLayer() {
				SurfaceFeature sf = null;
				using (var feature = _sfs._layers[_ilayer].GetNextFeature()) {
#pragma warning disable RCS1155 // Use StringComparison when comparing strings.

					if (feature != null) {
						var lat = feature.GetFieldAsDouble("T7SF_LAT");
						var lon = feature.GetFieldAsDouble("T7SF_LON");
						var h_m = feature.GetFieldAsDouble("T7SF_HGTM");
						var r_m = feature.GetFieldAsDouble("T7SF_RADM");
						var t = feature.GetFieldAsInteger("T7SF_TYPE");
						// A null description becomes an empty string, so SurfaceFeature never
						// receives null.
						var d = feature.GetFieldAsString("T7SF_DESC") ?? string.Empty;
						var type = SurfaceFeatureType.KnifeEdgeObstruction;
						// A type code with no matching SurfaceFeatureType member stays KnifeEdgeObstruction.
						var et = Enum.ToObject(typeof(SurfaceFeatureType), t);
						if (Enum.IsDefined(typeof(SurfaceFeatureType), et)) {
							type = (SurfaceFeatureType) et;
						}
						// The point is constructed with longitude first, the same X-then-Y order
						// that the extent filter uses.
						sf = new SurfaceFeature(new Wgs84Point(lon, lat), h_m, r_m, type, d);
					}
#pragma warning restore RCS1155 // Use StringComparison when comparing strings.
				}
				return sf;
			}

			public void Dispose() {
				// NADA: OGR objects don't use this pattern
			}
		}
		#endregion
	}
}
