/*
 * Computes a Bullington inflection loss for one study point. Each path sample is compared against
 * a straight sight line from the transmitter antenna height to the receiver antenna height. The
 * clearance above the height Refraction.BendUp gives for that sample is divided by the first
 * Fresnel zone radius and converted to dB by BuFigure10. Local peaks of loss magnitude along the
 * path are summed and negated, turning the negative dB peaks into a positive loss.
 * BuInflection_Impl stores peaks in parallel arrays sized by InitializeForPath, while
 * BuInflection_Impl_2 collects BuRecord objects and needs InitializeForPath only for its Fresnel
 * zone.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Extensions;
using MitaTia.Tap7.PropagationModel;
using MitaTia.Tap7.RF;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;
using static MitaTia.Tap7.PropagationModel.PropagationModel;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
	/// <summary>
	/// Marked Obsolete; BuInflectionPropagationModel runs BuInflection_Impl_2 instead.
	/// </summary>
	[Obsolete]
	internal sealed class BuInflection_Impl
	{
		/// <summary>
		/// Number of filled entries in the loss arrays; Bu_Fld_Tap6 resets it to zero on each call,
		/// and the trace loop reads only that many entries.
		/// </summary>
		private int _nLoss;
		private double[] _aloss;
		private double[] _dloss;
		private double[] _gloss;
		private double[] _vloss;
		private double[] _hloss;
		private double[] _closs;
		private double[] _floss;
		private double[] _rloss;

		/// <summary>
		/// Must run before Bu_Fld_Tap6, which writes into these arrays; each array holds one slot
		/// per path point.
		/// </summary>
		public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path)
		{
			int count = path.Path.Count;
			_aloss = new double[count];
			_dloss = new double[count];
			_gloss = new double[count];
			_vloss = new double[count];
			_hloss = new double[count];
			_closs = new double[count];
			_floss = new double[count];
			_rloss = new double[count];
		}

		public double Bu_Fld_Tap6(IBuPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, double rxAntennaHeightAgl_m,
			IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double studyPointDistance_m)
		{
			_nLoss = 0;

			var bendAlongPath = Refraction.BendUp(modelParameters.EffectiveCurvature, path, numPathPointsToUse, studyPointDistance_m);
			var finalPoint2 = path.LinearInterpolateElevationAlongPathAt(studyPointDistance_m);
			var agl = finalPoint2 + rxAntennaHeightAgl_m;

			var fresnel = new FresnelZone(1, tx.TxFrequency_MHz);

			// Distances are compared at centimetre precision, so a sample within rounding of the
			// study point ends the loop.
			var dz = Math.Round(studyPointDistance_m, 2);

			double first = 0;
			double firstDist = 0;
			double candidateLoss = 0;
			double priorLoss = 0;
			double candidateElev = 0;
			double candidateDist = 0;
			double candidateBend = 0;
			double candidatePathHeight = 0;
			double candidateClearance = 0;
			double fresnelRadiusSecond = 0;
			double fresnelRatioSecond = 0;
			double osl = 0;
			int numRecords = 0;
			double maxDist = 0;
			// Primed above any table value, so the first sample always becomes the running
			// minimum.
			double maxLoss = 888;

			var maxHeight = txAi.HeightMsl_m;
			for (int i = 1; i < numPathPointsToUse; i++)
			{
				var xgutz = Math.Round(path.Path[i].Distance_m, 2);
				// Samples at or beyond the receiver are never scored.
				if (xgutz >= dz)
				{
					break;
				}

				// Height of the straight line from the transmitter antenna to the receiver antenna
				// at this sample. Example: a 300 m transmitter, a receiver at 100 m, a study point
				// at 10000 m and a sample at 2500 m give 300 - 2500 * 200 / 10000 = 250 m.
				var pathHeight = maxHeight - path.Path[i].Distance_m * (maxHeight - agl) / studyPointDistance_m;
				double pathClearance_m = pathHeight - bendAlongPath[i];
				double fresnelRadiusOverDist = fresnel.RadiusByPath(path.Path[i].Distance_m, studyPointDistance_m);
				double fresnelRatio = 0;
				double loss = 0;
				// A zero or subnormal Fresnel radius is skipped so it is never divided by; such a
				// sample keeps its ratio and loss at 0.
				if (Math.Abs(fresnelRadiusOverDist) > 5e-323)
				{
					fresnelRatio = pathClearance_m / fresnelRadiusOverDist;
					loss = BuFigure10.Interpolate_dB(fresnelRatio);
				}

				if (Math.Round(loss, 2) < maxLoss)
				{
					maxLoss = loss;
					maxDist = path.Path[i].Distance_m;
				}
				first = loss;
				numRecords++;

				var candidateAbs = Math.Round(Math.Abs(candidateLoss), 2);
				var priorAbs = Math.Round(Math.Abs(priorLoss), 2);
				var lossAbs = Math.Round(Math.Abs(loss), 2);
				// The previous sample is a peak when its magnitude rises above the one before it
				// and is not exceeded by the current one. Example: losses -2, -8, -5 record -8
				// when the -5 sample is read.
				if (candidateAbs > priorAbs && candidateAbs >= lossAbs)
				{
					_aloss[_nLoss] = candidateLoss;
					_dloss[_nLoss] = candidateDist;
					_gloss[_nLoss] = candidateElev;
					_vloss[_nLoss] = candidateBend;
					_hloss[_nLoss] = candidatePathHeight;
					_closs[_nLoss] = candidateClearance;
					_floss[_nLoss] = fresnelRadiusSecond;
					_rloss[_nLoss] = fresnelRatioSecond;
					osl += _aloss[_nLoss];

					_nLoss++;
					if (_nLoss >= _aloss.Length)
					{
						NLog.LogManager.GetCurrentClassLogger().Fatal("_nLoss > maximum num allowed losses");
					}
				}

				// Shifts the window: the previous candidate becomes the prior, and this sample
				// becomes the new candidate.
				priorLoss = candidateLoss;
				candidateLoss = loss;
				candidateDist = path.Path[i].Distance_m;
				firstDist = path.Path[i].Distance_m;
				candidateElev = path.Path[i].Point.Elevation_m;
				candidateBend = bendAlongPath[i];
				candidatePathHeight = pathHeight;
				candidateClearance = pathClearance_m;
				fresnelRadiusSecond = fresnelRadiusOverDist;
				fresnelRatioSecond = fresnelRatio;
			}

			// With three or more samples, the last one has no successor, so it is added when it is
			// still negative and deeper than the sample before it, for example -2 followed by a
			// final -5.
			if (numRecords >= 3)
			{
				var lastLoss = Math.Round(first, 3);
				if (lastLoss < 0 && lastLoss < Math.Round(priorLoss, 3))
				{
					_aloss[_nLoss] = first;
					_dloss[_nLoss] = firstDist;
					_nLoss++;
					osl += first;
				}
			}
			else if (numRecords > 0 && numRecords < 3)
			{
				// With one or two samples, any peak already found is replaced by the single
				// deepest loss, provided that loss is negative.
				if (Math.Round(maxLoss, 3) < 0)
				{
					_aloss[0] = maxLoss;
					_dloss[0] = maxDist;
					_nLoss = 1;
					osl = maxLoss;
				}
			}

			if (DetailLog.IsTraceEnabled)
			{
				DetailLog.Trace("i,loss(aloss),clearance(closs),dist(dloss),fresnelRadius(floss),elev(gloss),(hloss),fresnelRatio(rloss),adjHgt(vloss)");
				for (var k = 0; k < _nLoss; k++)
				{
					DetailLog.Trace("{0},{1},{2},{3},{4},{5},{6},{7},{8}", k, _aloss[k], _closs[k], _dloss[k], _floss[k], _gloss[k], _hloss[k], _rloss[k], _vloss[k]);
				}
			}

			osl = -1 * osl; // bullington sum

			return osl;
		}
	}

	/// <summary>
	/// Applies the peak rules of BuInflection_Impl, but scores every sample up to
	/// numPathPointsToUse without stopping at the study point, and keeps peaks as BuRecord objects
	/// instead of fixed-size arrays.
	/// </summary>
	internal sealed class BuInflection_Impl_2
	{
		/// <summary>
		/// Snapshot of one scored sample, kept for the sum and for the trace output.
		/// </summary>
		public class BuRecord
		{
			public void Copy(BuRecord rhs)
			{
				Loss_dBu = rhs.Loss_dBu;
				Distance_m = rhs.Distance_m;
				Elevation_m = rhs.Elevation_m;
				KCorrectedElevation_m = rhs.KCorrectedElevation_m;
				PathHeight_m = rhs.PathHeight_m;
				PathClearance_m = rhs.PathClearance_m;
				FresnelRadius_m = rhs.FresnelRadius_m;
				FresnelRatio = rhs.FresnelRatio;
			}

			public double Loss_dBu { get; set; }
			public double Distance_m { get; set; }
			public double Elevation_m { get; set; }
			public double KCorrectedElevation_m { get; set; }
			public double PathHeight_m { get; set; }
			public double PathClearance_m { get; set; }
			public double FresnelRadius_m { get; set; }
			public double FresnelRatio { get; set; }
		}

		/// <summary>
		/// Set by InitializeForPath; Bu_Fld_Tap6 fails if it is still null.
		/// </summary>
		private FresnelZone _fresnelZone; 

		[SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
		public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz)
		{
			// Rebuilt on each call, so a frequency change between paths takes effect.
			_fresnelZone = new FresnelZone(1, txFrequency_MHz);
		}

		/// <summary>
		/// Sums the Figure 10 Fresnel clearance losses at the loss peaks found along the path.
		/// </summary>
		/// <param name="modelParameters">Supplies the effective earth curvature</param>
		/// <param name="tx"></param>
		/// <param name="txAi"></param>
		/// <param name="rxAntennaHeightAgl_m"></param>
        /// <param name="path">Point one is the tx location</param>
		/// <param name="numPathPointsToUse">num array cells of wgsPath that hold study points to include in calculation</param>
		/// <param name="studyPointDistance_m">the Rx distance_m from the tx (path point 0)</param>
		/// <returns></returns>
		public double Bu_Fld_Tap6(IBuPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, double rxAntennaHeightAgl_m,
            IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double studyPointDistance_m)
		{
		    var effectiveCurvature = modelParameters.EffectiveCurvature;

            // BendUp yields one adjusted terrain height per path index, which the loop subtracts
            // from the sight line.
            var bendAlongPath = Refraction.BendUp(effectiveCurvature, path, numPathPointsToUse, studyPointDistance_m);

            // Receiver antenna elevation: the ground elevation interpolated at the study point
            // plus the antenna height above ground.
            var finalPoint2 = path.LinearInterpolateElevationAlongPathAt(studyPointDistance_m);
			var agl = finalPoint2 + rxAntennaHeightAgl_m;

		    var buList = new List<BuRecord>();
            var firstRecord = new BuRecord();
			var previousLoss_dBu = 0.0;
			var accumulatedLoss = 0.0;
            //prime loss with min arbitrary value for locating tx min fresnel ratio along path
            var minRecord = new BuRecord() { Loss_dBu = 888.0 };

			var txElevAmsl = txAi.HeightMsl_m;

		    var clearance = txElevAmsl;
			for (int i = 1; i < numPathPointsToUse; i++)
			{
				// Same sight line as in BuInflection_Impl: at distance 0 it equals the transmitter
				// height, and at studyPointDistance_m it equals agl.
				var pathHeight_m = clearance - path.Path[i].Distance_m * (clearance - agl) / studyPointDistance_m;
				var pathClearance_m = pathHeight_m - bendAlongPath[i];

				var fresnelRadiusOverDist = _fresnelZone.RadiusByPath(path.Path[i].Distance_m, studyPointDistance_m);
				var fresnelRatio = 0.0;
				var lossDB_i = 0.0;
				if (Math.Abs(fresnelRadiusOverDist) > 5e-323)
				{
					fresnelRatio = pathClearance_m / fresnelRadiusOverDist;
					lossDB_i = BuFigure10.Interpolate_dB(fresnelRatio);
				}

		        // The rounded loss is compared with the unrounded stored minimum; the 888 primer
		        // guarantees that the first sample is taken.
		        if (Math.Round(lossDB_i, 2) < minRecord.Loss_dBu)
				{
                    minRecord.Loss_dBu = lossDB_i;
                    minRecord.Distance_m = path.Path[i].Distance_m;
                    minRecord.Elevation_m = path.Path[i].Point.Elevation_m;
                    minRecord.KCorrectedElevation_m = bendAlongPath[i];
                    minRecord.PathHeight_m = pathHeight_m;
                    minRecord.PathClearance_m = pathClearance_m;
                    minRecord.FresnelRadius_m = fresnelRadiusOverDist;
                    minRecord.FresnelRatio = fresnelRatio;
				}

			    // These are the magnitudes of the previous sample (second), the sample before it
			    // (first) and the current sample (third), each rounded to four places.
			    var secondDistAbs = Math.Round(Math.Abs(firstRecord.Loss_dBu), 4);
                var firstDistAbs = Math.Round(Math.Abs(previousLoss_dBu), 4);
			    var thirdDistAbs = Math.Round(Math.Abs(lossDB_i), 4);

				if (secondDistAbs > firstDistAbs && secondDistAbs >= thirdDistAbs)
				{
                    accumulatedLoss += firstRecord.Loss_dBu;
                    buList.Add(firstRecord);
                    // A fresh record replaces the one just stored, since the assignments below
                    // would otherwise overwrite the peak held in buList; its copied loss lets the
                    // next line read the peak value.
                    firstRecord = new BuRecord() { Loss_dBu = firstRecord.Loss_dBu };
				}

				// The previous sample's loss becomes the two-back value before the current sample
				// is written in.
				previousLoss_dBu = firstRecord.Loss_dBu;

                firstRecord.Loss_dBu = lossDB_i;
                firstRecord.Distance_m = path.Path[i].Distance_m;
	            firstRecord.Elevation_m = path.Path[i].Point.Elevation_m;
                firstRecord.KCorrectedElevation_m = bendAlongPath[i];
                firstRecord.PathHeight_m = pathHeight_m;
                firstRecord.PathClearance_m = pathClearance_m;
                firstRecord.FresnelRadius_m = fresnelRadiusOverDist;
                firstRecord.FresnelRatio = fresnelRatio;
			}

			// numPathPointsToUse is at least 2 here, so the else branch runs only for a single
			// scored sample, where the deepest loss is that sample itself.
			if (numPathPointsToUse >= 3)
			{
				var lastLoss = Math.Round(firstRecord.Loss_dBu, 3);
				if (lastLoss < 0 && lastLoss < Math.Round(previousLoss_dBu, 3))
				{
                    accumulatedLoss += firstRecord.Loss_dBu;
                    buList.Add(firstRecord);
				}
			}
			else
			{
				// A non-negative single loss leaves the total at 0.
				if (Math.Round(minRecord.Loss_dBu, 3) < 0)
				{
                    buList.Clear();
                    buList.Add(minRecord);

                    accumulatedLoss = minRecord.Loss_dBu;
				}
			}

			if (DetailLog.IsTraceEnabled)
			{
				DetailLog.Trace("numPathPointsToUse,i,loss(aloss),clearance(closs),dist(dloss),fresnelRadius(floss),elev(gloss),(hloss),fresnelRatio(rloss),adjHgt(vloss)");
                for (var k = 0; k < buList.Count; k++)
				{
					DetailLog.Trace("{9},{0},{1},{2},{3},{4},{5},{6},{7},{8}", k, 
                        buList[k].Loss_dBu, 
                        buList[k].PathClearance_m, 
                        buList[k].Distance_m, 
                        buList[k].FresnelRadius_m, 
                        buList[k].Elevation_m, 
                        buList[k].PathHeight_m, 
                        buList[k].FresnelRatio, 
                        buList[k].KCorrectedElevation_m,
                        numPathPointsToUse
                        );
				}
			}

			accumulatedLoss = -1 * accumulatedLoss; // bullington sum

            return accumulatedLoss;
		}
	}
}
