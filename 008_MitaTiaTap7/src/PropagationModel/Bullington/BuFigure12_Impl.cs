using System;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Extensions;
using MitaTia.Tap7.RF;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
	/// <summary>
	/// Bullington's single equivalent knife edge: the steepest ray from the transmitter over the
	/// curvature-corrected terrain and the steepest one from the receiver meet at the edge that
	/// stands for all obstacles. Its clearance below the direct ray, over the first Fresnel radius
	/// there, gives the loss from Figure 10. A path in line of sight takes its point of least
	/// clearance instead.
	/// </summary>
	internal sealed class BuFigure12_Impl
	{
		private FresnelZone _fresnelZone;

		public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz)
		{
			_fresnelZone = new FresnelZone(1, txFrequency_MHz);
		}

		public double Bu_Fld_Tap6(IBuPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, double rxAntennaHeightAgl_m,
			IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double studyPointDistance_m)
		{
			var bendAlongPath = Refraction.BendUp(modelParameters.EffectiveCurvature, path, numPathPointsToUse, studyPointDistance_m);
			var txHeight_m = txAi.HeightMsl_m;
			var rxHeight_m = path.LinearInterpolateElevationAlongPathAt(studyPointDistance_m) + rxAntennaHeightAgl_m;

			var txSlope = double.NegativeInfinity;
			var rxSlope = double.NegativeInfinity;
			var obstructed = false;
			var minRatio = double.PositiveInfinity;
			for (var i = 1; i < numPathPointsToUse; i++)
			{
				var d = path.Path[i].Distance_m;
				if (d >= studyPointDistance_m) break;

				var rayHeight_m = txHeight_m - d * (txHeight_m - rxHeight_m) / studyPointDistance_m;
				var clearance_m = rayHeight_m - bendAlongPath[i];
				obstructed |= clearance_m < 0;
				txSlope = Math.Max(txSlope, (bendAlongPath[i] - txHeight_m) / d);
				rxSlope = Math.Max(rxSlope, (bendAlongPath[i] - rxHeight_m) / (studyPointDistance_m - d));

				var f1 = _fresnelZone.RadiusByPath(d, studyPointDistance_m);
				if (Math.Abs(f1) > 5e-323)
					minRatio = Math.Min(minRatio, clearance_m / f1);
			}

			var ratio = minRatio;
			if (obstructed)
			{
				// Where the two horizon rays meet: txHeight + txSlope*x = rxHeight + rxSlope*(D - x).
				var x = (rxHeight_m - txHeight_m + rxSlope * studyPointDistance_m) / (txSlope + rxSlope);
				var edgeHeight_m = txHeight_m + txSlope * x;
				var rayHeight_m = txHeight_m - x * (txHeight_m - rxHeight_m) / studyPointDistance_m;
				ratio = (rayHeight_m - edgeHeight_m) / _fresnelZone.RadiusByPath(x, studyPointDistance_m);
			}
			if (double.IsInfinity(ratio))
				return 0.0;

			// Figure 10 gives the loss as a negative dB value; it is returned as a positive loss.
			return -1 * BuFigure10.Interpolate_dB(ratio);
		}
	}
}
