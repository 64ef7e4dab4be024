// Small in-memory stand-ins the tests hand to 007's jobs: a raster elevation source, a land-use
// source, a surface-feature source and a propagation model whose loss is the terrain height.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.FixedFacility;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.PropagationModel;
using MitaTia.Tap7.Study;

namespace MitaTia.Tap7.Core.Tests.Unit
{
    /// <summary>Raster of float cells, row 0 at the north edge, cell (x, y) centred at pixel x + 0.5.</summary>
    internal sealed class GridElevationSource : IElevationSource, IRasterInterpolationPointSource<float>
    {
        /// <summary>
        /// Indexed [row, column], so GetLength(0) is the row count and GetLength(1) the column
        /// count, with row 0 at the north edge.
        /// </summary>
        private readonly float[,] _cells; // [row, column]
        private readonly double _west, _north, _cell_deg;

        public GridElevationSource(double west, double north, double cell_deg, float[,] cells, double pixelWidth = 1.0)
        {
            _west = west; _north = north; _cell_deg = cell_deg; _cells = cells;
            PixelWidth = PixelHeight = pixelWidth;
            var box = new GeoBoundingBox(new Wgs84Point(west, north));
            // The south-east corner is the north-west corner moved east by columns times cell size
            // and south by rows times cell size; a 4 by 4 grid of 0.25-degree cells from (-100.5,
            // 40.5) ends at (-99.5, 39.5). Both extents share this one box.
            box.Add(new Wgs84Point(west + cells.GetLength(1) * cell_deg, north - cells.GetLength(0) * cell_deg));
            CircumscribedExtent = InscribedExtent = box;
        }

        /// <summary>
        /// Converts longitude and latitude into fractional pixel coordinates, measured east from
        /// the west edge and south from the north edge. The interpolator samples the grid through
        /// PointValue, and the value, this source and the interpolator's status are written to the
        /// point's elevation descriptor before the value is returned. For (-100, 40) on the default
        /// grid, x = 0.5 / 0.25 = 2 and y = 2.
        /// </summary>
        public double Lookup_m(IWgs84Point pt, IRasterInterpolator<double, float> interpolator)
        {
            var x = (pt.X_deg - _west) / _cell_deg;
            var y = (_north - pt.Y_deg) / _cell_deg;
            var v = interpolator.Interpolate(this, x, y);
            pt.ElevationDescriptor.Elevation_m = v;
            pt.ElevationDescriptor.Source = this;
            pt.ElevationDescriptor.InterpolationStatus = interpolator.Status;
            return v;
        }

        /// <summary>
        /// Gives the interpolator the cell at (px + dx, py + dy) and returns false for any cell
        /// outside the grid. Stored -9999 cells come back unchanged, which leaves no-data detection
        /// to NoDataValue and IsNoData.
        /// </summary>
        public bool PointValue(int px, int py, int dx, int dy, ref float point)
        {
            int x = px + dx, y = py + dy;
            if (x < 0 || y < 0 || x >= _cells.GetLength(1) || y >= _cells.GetLength(0)) return false;
            point = _cells[y, x];
            return true;
        }

        public float NoDataValue { get { return -9999f; } }
        public double NoData { get { return -9999.0; } }
        /// <summary>
        /// Compares within 1e-8, so a -9999 value that has passed through double arithmetic still
        /// counts as no data.
        /// </summary>
        public bool IsNoData(double value) { return Math.Abs(value - NoData) < 1e-8; }
        public double ToMeters { get { return 1.0; } }
        public double PixelWidth { get; private set; }
        public double PixelHeight { get; private set; }
        public IGeoBoundingBox CircumscribedExtent { get; private set; }
        public IGeoBoundingBox InscribedExtent { get; private set; }
        public string Description { get { return "grid"; } }
        public string Details { get { return "grid"; } }
        public Uri DataSourceAbsoluteUri { get { return null; } }
        public long GetStatusCount(RasterInterpolationStatus status) { return 0; }
        public void ResetStatusCount() { }
        public void Dispose() { }
    }

    /// <summary>One land-use code over a box; NoData outside it.</summary>
    internal sealed class BoxLulcSource : ILulcSource
    {
        private readonly byte _code;

        public BoxLulcSource(IGeoBoundingBox box, byte code, double pixelWidth = 1.0)
        {
            CircumscribedExtent = InscribedExtent = box;
            _code = code;
            PixelWidth = PixelHeight = pixelWidth;
        }

        /// <summary>
        /// Points outside the box return NoData (0) and leave the land-use descriptor untouched;
        /// points inside get the descriptor filled before the single code is returned.
        /// </summary>
        public byte Lookup(IWgs84Point pt)
        {
            if (!InscribedExtent.Contains(pt)) return NoData;
            pt.LandUseDescriptor.LandUse = _code;
            pt.LandUseDescriptor.Source = this;
            return _code;
        }

        public ILulcEncoding Encoding { get; } = new NlcdLulcEncoding();
        public byte NoData { get { return 0; } }
        public bool IsNoData(byte value) { return value == NoData; }
        public double PixelWidth { get; private set; }
        public double PixelHeight { get; private set; }
        public IGeoBoundingBox CircumscribedExtent { get; private set; }
        public IGeoBoundingBox InscribedExtent { get; private set; }
        public string Description { get { return "box"; } }
        public string Details { get { return "box"; } }
        public Uri DataSourceAbsoluteUri { get { return null; } }
        public void Dispose() { }
    }

    internal sealed class Feature : ISurfaceFeature
    {
        public Feature(IWgs84Point centroid, double height_m, double radius_m, SurfaceFeatureType type)
        {
            Centroid = centroid; Height_m = height_m; Radius_m = radius_m; Type = type;
        }

        public IWgs84Point Centroid { get; private set; }
        public double Height_m { get; private set; }
        public double Radius_m { get; private set; }
        public SurfaceFeatureType Type { get; private set; }
        public string Description { get { return Type.ToString(); } }
        public void Dispose() { }
    }

    internal sealed class ListSurfaceFeatureSource : ISurfaceFeatureSource
    {
        private readonly List<ISurfaceFeature> _features;
        private IGeoBoundingBox _filter;

        public ListSurfaceFeatureSource(params ISurfaceFeature[] features) { _features = features.ToList(); }

        public bool SetFilter(IGeoBoundingBox extent) { _filter = extent; return true; }
        /// <summary>
        /// Filtering tests only the centroid, so a feature centred outside the extent is dropped
        /// even if its radius reaches inside, and with no filter set every feature is listed. The
        /// filter is applied each time enumeration starts, so a later SetFilter changes what the
        /// next enumeration returns.
        /// </summary>
        public IEnumerator<ISurfaceFeature> GetEnumerator() { return _features.Where(f => _filter == null || _filter.Contains(f.Centroid)).GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
        public bool Create(string sourceName) { throw new NotSupportedException(); }
        public bool Create(IEnumerable<string> sourceList) { throw new NotSupportedException(); }
        public bool SetFilter(IWgs84ConstantAzimuthPath path) { throw new NotSupportedException(); }
        public bool SetFilter(IWgs84Point start, IWgs84Point end) { throw new NotSupportedException(); }
        public void Dispose() { }
    }

    internal sealed class LossResult : IPropagationModelResult
    {
        public double Value { get; set; }
        public bool IsValueLoss_dB { get; set; }
        public bool IsError { get; set; }
        public string ErrorMessage { get; set; }
        public int ErrorNum { get; set; }
        /// <summary>
        /// The invariant culture makes the CSV value use a dot decimal separator whatever the
        /// machine's locale.
        /// </summary>
        public string GetCsv() { return string.Format(CultureInfo.InvariantCulture, "{0}", Value); }
        public string GetCsvHeader() { return "Loss (dB)"; }
    }

    /// <summary>Loss in dB equal to the terrain plus obstruction height at the study point.</summary>
    internal sealed class TerrainLossModel : IPropagationModel, IPropagationModelParameters
    {
        /// <summary>
        /// Incremented by each InitializeForPath call.
        /// </summary>
        public int InitializeCount;

        public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters, IFreespaceResult freespace, ITransmitter tx, IAntennaInstallation txAi, double rxAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double topoStepDistance_m, double studyPointDistance_m)
        {
            // The loss is the elevation plus obstruction height of the last path point in use,
            // index numPathPointsToUse - 1, which is the study point, so callers must pass at
            // least 1. On 200 m terrain with a 20 m obstruction at the study point this gives 220.
            return new LossResult { Value = path.ElevationPlusObstructionList[numPathPointsToUse - 1], IsValueLoss_dB = true };
        }

        public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
        {
            return new LossResult { Value = value, IsValueLoss_dB = true, IsError = isError, ErrorMessage = errorMessage, ErrorNum = errorNum };
        }

        public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m) { InitializeCount++; }
        public string Description { get { return "terrain loss"; } }
        public string Name { get { return "Terrain"; } }
        public string ShortName { get { return "TL"; } }
        /// <summary>
        /// The model is its own parameter object, so every create call returns this same instance
        /// and Equals compares by reference.
        /// </summary>
        public IPropagationModelParameters CreateModelParameters() { return this; }
        public IPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters) { return this; }
        public IPropagationModel CreatePropagationModel() { return this; }
        public string Notes { get { return string.Empty; } }
        public double EffectiveCurvature { get { return 4.0 / 3.0; } }
        public bool Equals(IPropagationModelParameters other) { return ReferenceEquals(this, other); }
        /// <summary>
        /// The accessors discard any handler, so no property-change notification is ever raised.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged { add { } remove { } }
    }

    internal sealed class ProgressLog : IStudyProgress
    {
        public readonly List<Tuple<int, int>> Reports = new List<Tuple<int, int>>();
        public int StopAfter = int.MaxValue;

        /// <summary>
        /// Records every (i, n) pair and returns false once the count reaches StopAfter, which the
        /// radial engine treats as a request to stop; the int.MaxValue default never stops a run.
        /// </summary>
        public bool ReportProgress(int i, int n, TimeSpan elapsed)
        {
            Reports.Add(Tuple.Create(i, n));
            return Reports.Count < StopAfter;
        }
    }

    internal static class Jobs
    {
        /// <summary>
        /// The antenna installation adds 30 m, so the default site at 100 m puts the antenna at 130
        /// m, the height FreeSpace_dBu assumes.
        /// </summary>
        public static FixedFacility Site(double lon = -100.0, double lat = 40.0, double elevation_m = 100.0)
        {
            return new FixedFacility
            {
                Location = new Wgs84Point(lon, lat, elevation_m),
                Transmitter = new Transmitter(100.0, 30.0),
                Antenna = new OmnidirectionalAntenna(0.0, true),
                AntennaInstallation = new AntennaInstallation(30.0, elevation_m + 30.0, 0, 0, 0, 0, false),
            };
        }

        /// <summary>
        /// Unless overridden, the job uses the closest-point interpolator, fills no-data terrain
        /// with 0 m, turns land use off, puts the receiver 10 m above ground, studies every point
        /// and does no pre- or post-processing. A single TerrainLossModel instance serves as both
        /// the model and its parameters.
        /// </summary>
        public static StudyJobParameters Job(IElevationMultiSource elevation, IFixedFacility site = null, ILulcParameters lulc = null,
                                             IStudyPathPreProcessor pre = null, IStudyPathPostProcessor post = null, double step_m = 100.0)
        {
            var model = new TerrainLossModel();
            return new StudyJobParameters(
                new TopographicParameters(step_m, elevation, new ElevationClosestPointInterpolator(), new ConstantValueElevationGeoRasterNoDataPolicy(0.0)),
                lulc ?? new LulcParameters(false, false, null, null),
                model, model, site ?? Site(),
                new MobileFacility { Height_m = 10.0, IsAglReferencedHeight = true },
                new AllStudyPointFilter(), pre ?? new NullStudyPathPreProcessor(), post ?? new NullStudyPathPostProcessor());
        }

        public static IElevationMultiSource Elevation(params IElevationSource[] sources)
        {
            // Initialize runs before the multi-source is returned, so callers receive it already
            // built over the given sources.
            var multi = new ElevationMultiSource();
            multi.Initialize(sources);
            return multi;
        }
    }
}
