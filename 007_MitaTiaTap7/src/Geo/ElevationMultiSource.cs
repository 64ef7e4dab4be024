using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

using MitaTia.Tap7.Common.Logging;
using NLog;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Utility;
using System.Windows;

namespace MitaTia.Tap7.Geo {
  /// <summary>
  /// Represents a DEM (elevation) dataset from multiple source data objects.
  /// </summary>
  public class ElevationMultiSource : IElevationMultiSource {

    public ElevationMultiSource() {
      // Initialize properties
      this.DataSourceAbsoluteUri = null;
      Log = LogManager.GetCurrentClassLogger();
      this.Description = "IElevationMultiSource";
      this.Details = "IElevationMultiSource";
      this.NoData = -9999.0;
      this.ToMeters = 1.0;
      this.PixelWidth = 1.0;
      this.PixelHeight = 1.0;
      this.CircumscribedExtent = new GeoBoundingBox();
      this.InscribedExtent = new GeoBoundingBox();
    }
    public string Description { get; private set; }
    public string Details { get; private set; }
    public Uri DataSourceAbsoluteUri { get; private set; }
    public double NoData { get; private set; }
    public double ToMeters { get; private set; }

    public bool IsNoData(double value) {
      // Matches NoData within 1e-8 rather than by exact equality.
      bool isNoData = Math.Abs(this.NoData - value) < 0.00000001;
      return isNoData;
    }

    public double PixelWidth { get; private set; }
    public double PixelHeight { get; private set; }
    public IGeoBoundingBox CircumscribedExtent { get; private set; }
    public IGeoBoundingBox InscribedExtent { get; private set; }
    public bool IsEmpty { get; private set; }

    /// <summary>
    /// Lookup the elevation (in meters) of a geographic point.
    /// </summary>
    public double Lookup_m(IWgs84Point pt, IRasterInterpolator<double, float> interpolator) {
      // The caller of this overload does not need the source.
      IElevationSource dummyPointSource;
      return Lookup_m(pt, interpolator, out dummyPointSource);
    }

    /// <summary>
    /// Lookup the elevation of a geographic point and indicate which source the elevation was found in.
    /// </summary>
    /// <remarks>
    /// If the point is not inside any elevation source, the 'pointSource' argument will be null and the elevation 
    /// returned will be NoData.
    /// Note: this method does NOT use DRP, i.e LookupResult.Delegate will never be returned when this method is used.
    /// </remarks>
    public double Lookup_m(IWgs84Point pt, IRasterInterpolator<double, float> interpolator, out IElevationSource pointSource) {
      pt.ThrowIfNull();
      interpolator.ThrowIfNull();
      // Initialize must run first. Dispose clears the table, so lookups after disposal throw here
      // too.
      Common.Utility.Validate.Require<InvalidOperationException>(_table != null, "ElevationMultiSource has not been initialized");
      double elevation = this.NoData;
      pointSource = null;
      var sourceList = _table.GetSourceList(pt);
      // A null list leaves the elevation at NoData and the lookup uncounted.
      if (sourceList != null) {
        foreach (var dem in sourceList) {
          elevation = dem.Lookup_m(pt, interpolator);
          // Sources are tried in the order the table returns them, and the first that fully
          // satisfies the interpolator wins. If none does, the value from the last source tried is
          // returned and pointSource stays null.
          if (interpolator.Status == RasterInterpolationStatus.FullySatisfied) {
            pointSource = dem;
            break;
          }
        }
        // Counts one status per lookup, taken from the last source tried.
        this.UpdateStatusCount(interpolator.Status);
        if (interpolator.Status != RasterInterpolationStatus.FullySatisfied) {
          Core.GeoNodataLog.Debug("{0} elevation for {1}", interpolator.Status, pt);
        }
      }
      return elevation;
    }

    public void Initialize(IEnumerable<IElevationSource> sourceList) {
      _table = new RasterSourceTable<IElevationSource, double>();
      // Materialized once so the sequence is not enumerated a second time by Any below.
      var srcList = sourceList as IList<IElevationSource> ?? sourceList.ToList();
      _table.Initialize(srcList);
      this.CircumscribedExtent = _table.CircumscribedExtent;
      this.InscribedExtent = _table.InscribedExtent;
      this.IsEmpty = !srcList.Any();
    }

    private RasterSourceTable<IElevationSource, double> _table;
    private readonly long[] _statusCount = new long[3];

    /// <summary>
    /// Get the number of occurences of a particular RasterInterpolationStatus value while performing Lookup_m.
    /// </summary>
    public long GetStatusCount(RasterInterpolationStatus status) {
      var statIdx = (int)status;
      return _statusCount[statIdx];
    }

    /// <summary>
    /// Counts keep accumulating across lookups until this is called.
    /// </summary>
    public void ResetStatusCount() {
      for (int i = 0;  i < _statusCount.Length;  i++) {
        _statusCount[i] = 0;
      }
    }

    private void UpdateStatusCount(RasterInterpolationStatus status) {
      var statIdx = (int)status;
      _statusCount[statIdx]++;
    }

    #region IDisposable & IClosable

    private Logger Log { get; set; }
    private bool IsDisposed { get; set; }

    public void Dispose() {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    protected virtual void Dispose(bool isDisposing) {
      try {
        if (!this.IsDisposed) {
          if (isDisposing) {
            DisposeManagedResources();
          }
          DisposeUnmanagedResources();
        }
      }
      finally {
        // Set in finally so a dispose that throws is not attempted again.
        this.IsDisposed = true;
      }
    }

    private void DisposeManagedResources() {
      _table = null;
    }

    private void DisposeUnmanagedResources() {
    }

    #endregion

  }
}
