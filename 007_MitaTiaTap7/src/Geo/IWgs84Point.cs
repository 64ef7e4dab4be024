/*
 * Full WGS84 point adding elevation and land use descriptors, an EPSG code, bearing and distance
 * to another point, flat earth distance, translation by bearing and distance, and conversion to
 * well-known text or another reference.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IWgs84Point : IWgs84PointBasic, IEquatable<IWgs84Point>
    {
        Wgs84ElevationDescriptor ElevationDescriptor { get; }

        Wgs84LulcDescriptor LandUseDescriptor { get; }

        int Epsg { get; }

        void BearingTo(IWgs84Point destPt, out double forwardBearing_deg, out double backBearing_deg, out double distance_m);

        double FlatEarthDistanceTo(IWgs84Point destPt);

        IWgs84Point TranslateTo(double bearing_deg, double distance_m);

        string ToWellKnownTextPoint();

        ICoordinate ToCoordinate(ISpatialReference srs);

    }
}
