/*
 * Raises the obstruction heights of sampled points on constant-azimuth paths wherever a surface
 * feature's circle reaches the path. The first Evaluate call builds a cached feature list from the
 * source, filtered to the study extent, with each feature's bearing and distance measured from
 * that path's start point. Later calls reuse this cache and never remeasure from another start
 * point. Evaluate screens each feature by distance and perpendicular offset, then
 * ApplyFeatureToPath marks a span of points for clutter and vegetation, or the single nearest
 * point for other types. Dispose releases the cached wrappers.
 */
using System;
using System.Collections.Generic;
using NLog;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using ISurfaceFeature = MitaTia.Tap7.Geo.ISurfaceFeature;

namespace MitaTia.Tap7.Study.SurfaceFeatures
{
    public class SurfaceFeatureStudyPathPreProcessor : IStudyPathPreProcessor, IDisposable
    {
        private readonly ISurfaceFeatureSource _surfaceFeatureSource;
        private readonly IGeoBoundingBox _studyExtent;
        /// <summary>
        /// Null until the first Evaluate; InitializeFeatureSet treats null as "not built yet".
        /// </summary>
        private List<SurfaceFeature> _features = null;

        public SurfaceFeatureStudyPathPreProcessor(ISurfaceFeatureSource source, IGeoBoundingBox studyExtent)
        {
            source.ThrowIfNull();
            studyExtent.ThrowIfNull();
            // An empty extent is rejected here, so the source filter is never set to one.
            Validate.Require<ArgumentException>(!studyExtent.IsEmpty, "Study extent is empty");
            _surfaceFeatureSource = source;
            _studyExtent = studyExtent;
        }

        #region IStudyPathPreProcessor Members
        public string Name { get { return "Surface Features"; } }

        /// <summary>
        /// Applies relevant surface features to the supplied path.
        /// 
        /// Right now this just alters the path and contributes ObstructionHeight. Does not do reflections or losses.
        /// </summary>
        public bool Evaluate(IWgs84ConstantAzimuthPath path)
        {
            InitializeFeatureSet(path);

            foreach (var feature in _features)
            {
                // Skips features whose nearest edge lies beyond the path end: centre 5000 m away
                // with radius 300 m gives 4700 m, so a 4500 m path skips it.
                if (feature.MinimumDistance_m > path.Distance_m) continue;

                // Single-bounce reflections for same side or opposite side
                var deltaAz_deg = Math.Abs(path.Azimuth_deg - feature.AzimuthFromTx_deg);
                // deltaAz_deg lies in 0..360, so both tests together mean the feature is within
                // ±90° of the path direction; path 350° and feature 10° give 340°, which is same
                // side.
                var sameSide = deltaAz_deg < 90d || deltaAz_deg > 270d;

                double observeMinDist_m;
                var reflectedPathMinDist_m = double.MaxValue;
                var deltaAz_rad = RealNumberExtensions.DegToRad(deltaAz_deg);
                var sin = Math.Sin(deltaAz_rad);

                if (sameSide)
                {
                    // Perpendicular offset of the centre from the path line: 1000 m at 30° gives
                    // 500 m.
                    observeMinDist_m = Math.Abs(feature.DistanceFromTx_m * sin);
                }
                else
                {
                    // Behind the start point the path never comes nearer than the start itself, so
                    // the full distance is the observed minimum, while the sine term measures the
                    // offset from the line extended backwards.
                    observeMinDist_m = feature.DistanceFromTx_m;
                    reflectedPathMinDist_m = Math.Abs(feature.DistanceFromTx_m * sin);
                }

                // The circle does not reach the path (or its backward extension), so the feature
                // contributes nothing.
                if (observeMinDist_m >= feature.Radius_m) continue;
                ApplyFeatureToPath(path, feature, sameSide, observeMinDist_m, reflectedPathMinDist_m, deltaAz_rad);
            }

            return true;
        }

        private void ApplyFeatureToPath(IWgs84ConstantAzimuthPath path, SurfaceFeature sf, bool sameSide,
                                      double obsMinDist_m, double obsMinDistReflected_m, double deltaAz_rad)
        {
            double closestApproachDist_m;
            var closestApproachDistReflected_m = double.MaxValue;
            var cos = Math.Cos(deltaAz_rad);

            if (sameSide)
            {
                // Along-path distance of the closest approach: 1000 m at 30° gives about 866 m.
                closestApproachDist_m = Math.Abs(sf.DistanceFromTx_m * cos);
            }
            else
            {
                // For an opposite-side feature the closest point on the path is the start point.
                closestApproachDist_m = 0d;
                closestApproachDistReflected_m = Math.Abs(sf.DistanceFromTx_m * cos);
            }

            if (path.Path.Count < 2)
            {
                var logger = LogManager.GetCurrentClassLogger();
                logger.Error("Skipping path at azimuth {0} because it has {1} points and I need 2 for surface features", path.Azimuth_deg, path.Path.Count);
                return;
            }

            // Index 1 and Count-2 are the first and last interior points, so the span is clamped
            // to leave both ends untouched.
            var firstDist_m = path.Path[1].Distance_m;
            var lastDist_m = path.Path[path.Path.Count - 2].Distance_m;

            var applyDistMin_m = closestApproachDist_m;
            var applyDistMax_m = closestApproachDist_m;

            // Clutter and vegetation mark every point inside the circle; other types mark only the
            // one point nearest the closest approach.
            var isplanar = sf.Type == SurfaceFeatureType.Clutter || sf.Type == SurfaceFeatureType.Vegetation;

            if (isplanar)
            {
                if (sameSide)
                {
                    // Half the chord the path cuts through the circle: radius 600 m and offset 500
                    // m give about 331.7 m, so 866 m ± 331.7 m spans about 534 m to 1198 m before
                    // clamping.
                    var zToPlane = Math.Sqrt(sf.Radius_m * sf.Radius_m - obsMinDist_m * obsMinDist_m);
                    applyDistMin_m = Math.Max(closestApproachDist_m - zToPlane, firstDist_m);
                    applyDistMax_m = Math.Min(closestApproachDist_m + zToPlane, lastDist_m);
                }
                else
                {
                    // Chord half-length on the extended line; subtracting the backward closest
                    // approach leaves the part of the circle ahead of the start. If that
                    // difference is negative, no point falls in the span.
                    var zToPlane = Math.Sqrt(sf.Radius_m * sf.Radius_m - obsMinDistReflected_m * obsMinDistReflected_m);
                    applyDistMin_m = firstDist_m;
                    applyDistMax_m = Math.Min(zToPlane - closestApproachDistReflected_m, lastDist_m);
                }
            }

            var bestDist = double.MaxValue;
            IWgs84PathPoint bestPt = null;
            // Index estimate from the step size, one index early; with 534 m and 100 m steps it
            // starts at 4. Clamped to 1 so the start point is never changed.
            var startIndex = (int)Math.Floor(applyDistMin_m / path.Step_m) - 1;
            startIndex = Math.Max(startIndex, 1);            // Don't apply to the start pt
            // The two-step margins only bound the scan; planar marking below still uses the exact
            // span.
            var applyDistMax2Way_m = applyDistMax_m + 2 * path.Step_m;           // Cautious of error in the point-finder
            var applyDistMin2Way_m = applyDistMin_m - 2 * path.Step_m;           // Cautious of error in the point-finder

            // Stops before the last index so the end point is never changed.
            for (var i = startIndex; i < path.Path.Count - 1; ++i)
            {
                // Don't modify the end
                var pt = path.Path[i];

                // Can end the loop
                if (pt.Distance_m > applyDistMax2Way_m) break;

                if (pt.Distance_m < applyDistMin2Way_m) continue;

                if (isplanar)
                {
                    if (pt.Distance_m >= applyDistMin_m && pt.Distance_m <= applyDistMax_m)
                    {
                        // Heights are only raised, so where features overlap the tallest one wins.
                        if (sf.Height_m > pt.Point.ObstructionHeight_m) pt.Point.ObstructionHeight_m = sf.Height_m;
                    }
                }
                else
                {
                    // For opposite-side features closestApproachDist_m is 0, so this picks the
                    // earliest point in the scan window.
                    var thisDist = Math.Abs(pt.Distance_m - closestApproachDist_m);
                    if (thisDist < bestDist)
                    {
                        bestPt = pt;
                        bestDist = thisDist;
                    }
                }
            }

            // bestPt stays null if no point fell inside the widened window.
            if (!isplanar && bestPt != null)
            {
                if (sf.Height_m > bestPt.Point.ObstructionHeight_m) bestPt.Point.ObstructionHeight_m = sf.Height_m;
            }
        }

        /// <summary>
        /// Can't do this in the constructor because the origin of the path may not be known at construction.
        /// So we do only when applied to a path.
        /// </summary>
        /// <param name="path"></param>
        private void InitializeFeatureSet(IWgs84ConstantAzimuthPath path)
        {
            // Built only once, from whichever path is evaluated first.
            if (_features != null) return;

            var origPt = path.StartPt;
            // The filter is set before enumerating, so only features the source returns for the
            // study extent are cached.
            _surfaceFeatureSource.SetFilter(_studyExtent);
            _features = new List<SurfaceFeature>();

            foreach (var feature in _surfaceFeatureSource)
            {
                double azFromTx_deg;
                double d2_m;
                double d1_m;    

                // The third out value is the one kept as the feature's distance from the start
                // point.
                origPt.Point.BearingTo(feature.Centroid, out azFromTx_deg, out d2_m, out d1_m);

                _features.Add(new SurfaceFeature(feature, azFromTx_deg, d1_m));
            }

        }
        #endregion

        #region IDisposable Members
        private bool IsDisposed { get; set; }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// IsDisposed is set in the finally block, so later calls do nothing even if disposal
        /// throws.
        /// </summary>
        private void Dispose(bool isDisposing)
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
            // Nothing was built if Evaluate never ran.
            if (_features == null) return;

            foreach (var feature in _features) feature.Dispose();
        }

        private void DisposeUnmanagedResources()
        {
        }
        #endregion // IDisposable Members


        #region Nested class - SurfaceFeature
        /// <summary>
        /// Wraps a source feature and forwards its ISurfaceFeature members, adding bearing and
        /// distance from the start point computed once at construction.
        /// </summary>
        private sealed class SurfaceFeature : ISurfaceFeature, IDisposable
        {
            private readonly ISurfaceFeature _feature;

            public SurfaceFeature(ISurfaceFeature feature, double azimuthFromTx_deg, double distanceFromTx_m)
            {
                _feature = feature;
                AzimuthFromTx_deg = azimuthFromTx_deg;
                DistanceFromTx_m = distanceFromTx_m;
                // Negative when the start point lies inside the feature's circle, so the distance
                // screen in Evaluate never skips such a feature.
                MinimumDistance_m = distanceFromTx_m - feature.Radius_m;
            }

            public double AzimuthFromTx_deg { get; }
            public double DistanceFromTx_m { get; }
            public double MinimumDistance_m { get; }

            #region ISurfaceFeature
            public IWgs84Point Centroid { get { return _feature.Centroid; } }
            public double Height_m { get { return _feature.Height_m; } }
            public double Radius_m { get { return _feature.Radius_m; } }
            public SurfaceFeatureType Type { get { return _feature.Type; } }
            public string Description { get { return _feature.Description; }
            }
            #endregion // ISurfaceFeature

            #region IDisposable Members
            private bool IsDisposed { get; set; }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            private void Dispose(bool isDisposing)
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
            }

            private void DisposeUnmanagedResources()
            {
            }
            #endregion // IDisposable Members
        }
        #endregion
    }
}
