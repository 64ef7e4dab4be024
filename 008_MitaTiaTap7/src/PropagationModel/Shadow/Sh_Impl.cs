/*
 * Computes a shadow ratio as the minimum, over every point after the first, of clearance divided
 * by Fresnel radius. Clearance is measured from a straight ray leaving the transmitter antenna at
 * its electrical tilt, over an Earth of radius EffectiveCurvature times
 * Constants.EarthRadiusMean_meters. InitializeForPath must supply the Fresnel zone before Shadow
 * runs.
 */
using System;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.RF;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Shadow
{
    internal sealed class Sh_Impl
    {
        /// <summary>
        /// Shared by every call on this instance; ShPropagationModel keeps one instance per thread.
        /// </summary>
        private FresnelZone _fresnelZone;

        public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz)
        {
            _fresnelZone = new FresnelZone(1.0, txFrequency_MHz);
        }

        public double Shadow(IShPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, double rxAntennaHeightAgl_m,
                IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double studyPointDistance_m)
        {

            // Returned unchanged when every point's Fresnel radius is within double.Epsilon of
            // zero.
            double shadowRatio = 888888.0;
            double aboveatx = txAi.HeightMsl_m;

            for (var i = 1; i < numPathPointsToUse; i++)
            {

                // at/ar gives the distance from the Earth's centre to the tilted ray at this
                // point's central angle. Subtracting k·R and the elevation plus obstruction leaves
                // the ray's clearance, negative when terrain rises through it.
                double at = (txAi.HeightMsl_m + modelParameters.EffectiveCurvature * Constants.EarthRadiusMean_meters) * Math.Cos(-txAi.ElectricalTilt_rad);
                double ar = Math.Cos(path.Path[i].Distance_m / (modelParameters.EffectiveCurvature * Constants.EarthRadiusMean_meters) + txAi.ElectricalTilt_rad);
                double rtmp = at / ar - modelParameters.EffectiveCurvature * Constants.EarthRadiusMean_meters - path.Path[i].Point.ElevationPlusObstruction_m;

                double f1 = _fresnelZone.RadiusByPath(path.Path[i].Distance_m, studyPointDistance_m);
                if (Math.Abs(f1) > double.Epsilon)
                {
                    // For example, -2 m clearance over a 4 m radius gives -0.5, which replaces any
                    // larger ratio seen so far.
                    double shr = rtmp / f1;
                    shadowRatio = Math.Min(shadowRatio, shr);
                }

            }

            return shadowRatio;
        }
    }
}
