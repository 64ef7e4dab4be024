namespace MitaTia.Tap7.PropagationModel.Shadow
{
    using RF;
    using Geo;
    using Geo.Extensions;
    using Infrastructure.Transmitter;
    using Infrastructure.Antenna;
    using System;
    using System.Linq;

    /// <summary>
    /// Instances hold per-path state, so one instance must not serve two paths at the same time.
    /// </summary>
    internal sealed class Sh_Impl
    {
        #region Init

		private FresnelZone _fresnelZone;

        /// <summary>
        /// Initializes the specified parameters.
        /// <para>This function MUST be called before any calls to Shadow.</para>
        /// </summary>
        /// <param name="txFrequency_MHz">Frequency in MHz.</param>
        public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz)
        {
			// The zone order is 1, which keeps every radius in first Fresnel zone units.
			_fresnelZone = new FresnelZone(1, txFrequency_MHz);
        }

        #endregion

        #region Impl

        /// <summary>
        /// Returns the smallest first Fresnel zone clearance along the path.
        /// </summary>
        /// <param name="path">Terrain path profile (PtP)</param>
        public double Shadow(IShPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, double rxAntennaHeightAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double studyPointDistance_m)
        {
            // Earth bulge and ground elevation at each path point, adjusted for the configured
            // effective curvature.
            var bendUp = RF.Refraction.BendUp(modelParameters.EffectiveCurvature, path, numPathPointsToUse, studyPointDistance_m);

            var elevation_msl = path.LinearInterpolateElevationAlongPathAt(studyPointDistance_m);
            var rxAntennaHeightMsl_m = elevation_msl + rxAntennaHeightAgl_m;
            // This sentinel is returned unchanged when no point gives a usable Fresnel radius, for
            // example when numPathPointsToUse is 1.
            double smallestClear_f1 = 888888;

            var txAntennaHeightMsl_m = txAi.HeightMsl_m;

            //// Check for shadow along whole radial
            for (int i = 1; i < numPathPointsToUse; i++)
            {
                // Calculate the LOS radio line height (msl)
                var radioLineMsl = txAntennaHeightMsl_m - (path.Path[i].Distance_m * (txAntennaHeightMsl_m - rxAntennaHeightMsl_m))/studyPointDistance_m;
                // The clearance is the straight tx-rx line height minus the bent-up ground height;
                // a negative value means the line is obstructed.
                var radioLineAgl = radioLineMsl - bendUp[i];

                var first_zone_r1 = _fresnelZone.RadiusByPath(path.Path[i].Distance_m, studyPointDistance_m);

                // Near the path ends the radius falls towards zero, so those points are skipped to
                // avoid dividing by zero.
                if(Math.Abs(first_zone_r1) > 5e-323)
                {
                    var fzClearance_in_F1 = radioLineAgl/first_zone_r1;
                    smallestClear_f1 = Math.Min(smallestClear_f1, fzClearance_in_F1);
                }
            }

            return smallestClear_f1;

        }

        #endregion
    }
}
