/*
 * A path along one azimuth sampled at Step_m, with its points, start and end, distance, and lists
 * of elevation and elevation plus obstruction.
 */
using System.Collections.Generic;


namespace MitaTia.Tap7.Geo
{
    public interface IWgs84ConstantAzimuthPathBasic
    {
        IList<IWgs84PathPointBasic> Path { get; }

        IList<double> ElevationList { get; }

        IList<double> ElevationPlusObstructionList { get; }

        IWgs84PathPointBasic StartPt { get; }

        IWgs84PathPointBasic EndPt { get; }

        double Azimuth_deg { get; }

        double Distance_m { get; }

        double Step_m { get; }
    }
}
