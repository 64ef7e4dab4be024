/*
 * Enumerable, disposable set of surface features created from one or more source names and
 * narrowed by a filter on a path, a start and end point, or an extent.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface ISurfaceFeatureSource : IEnumerable<ISurfaceFeature>, IDisposable
    {
        bool Create(string sourceName);
        bool Create(IEnumerable<string> sourceList);
        bool SetFilter(IWgs84ConstantAzimuthPath path);
        bool SetFilter(IWgs84Point start, IWgs84Point end);
        bool SetFilter(IGeoBoundingBox extent);
    }
}
