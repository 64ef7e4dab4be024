/*
 * An azimuth and distance pair, both settable, comparable for equality.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IAzimuthAndDistance : IEquatable<IAzimuthAndDistance>
    {
        double Azimuth_deg { get; set; }
        double Distance_m { get; set; }
    }
}
