/*
 * Computes a Bullington-style diffraction loss that counts only obstructions lying far enough
 * apart along the path. InitializeForPath builds a per-thread Fresnel zone for the transmit
 * frequency. Bu_Fld_Tap6 then scores each path point by its clearance below the
 * transmitter-to-receiver line relative to its Fresnel radius, and looks up a loss for that ratio.
 * It greedily keeps the worst losses that sit at least MinimumDistance_m from every loss already
 * kept, and returns their sum as a positive number.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.RF;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Extensions;
using NLog;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
    internal class BuMinDistance_Impl
    {
        /// <summary>
        /// Must run on the same thread before Bu_Fld_Tap6. The ThreadLocal has no factory, so its
        /// Value stays null on any thread that never set it.
        /// </summary>
        public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz)
        {
            _fresnelZone.Value = new FresnelZone(1.0, txFrequency_MHz);
        }

        public double Bu_Fld_Tap6(IBuMinDistancePropagationModelParameters modelParameters, ITransmitter tx,
            IAntennaInstallation txAi, double rxAntennaHeightAgl_m, IWgs84ConstantAzimuthPathBasic path,
            int numPathPointsToUse, double studyPointDistance_m)
        {
            // Per-point values from Refraction.BendUp, indexed like path.Path, are subtracted from
            // the straight-line height below.
            var pathCurvature = Refraction.BendUp(modelParameters.EffectiveCurvature, path, numPathPointsToUse, studyPointDistance_m);

            double hr = path.LinearInterpolateElevationAlongPathAt(studyPointDistance_m);
            double raisedhr = hr + rxAntennaHeightAgl_m;
            // Keyed by loss, so enumeration yields the most negative loss first. An exact repeat
            // of a loss value overwrites the earlier point index.
            var lossCount = new SortedDictionary<double, int>();
            double aboveatx = txAi.HeightMsl_m;
            // Point 0 is never scored.
            for (var i = 1; i < numPathPointsToUse; i++)
            {
                // Height of the straight line from the transmitter antenna (MSL) to receiver
                // ground plus antenna height, at this point's distance. For example, tx 300 m, rx
                // 100 m, study point 10 km and a point at 2.5 km give 300 - 2500*200/10000 = 250
                // m.
                double linearHeight = aboveatx - path.Path[i].Distance_m * (aboveatx - raisedhr) / studyPointDistance_m;
                double height = linearHeight - pathCurvature[i];
                double f1 = _fresnelZone.Value.RadiusByPath(path.Path[i].Distance_m, studyPointDistance_m);
                double lossl = 0.0;
                // A Fresnel radius at or near zero is not divided by, and that point then
                // contributes no loss.
                if (Math.Abs(f1) > double.Epsilon)
                {
                    double hoverf1 = height / f1;
                    lossl = BuFigure10.Interpolate_dB(hoverf1);
                }
                // Only negative table values count as losses.
                if (lossl < 0.0)
                {
                    lossCount[lossl] = i;
                }
            }

            // No loss at all, or a worst loss no deeper than -0.01, yields zero.
            if (lossCount.Count == 0 || lossCount.First().Key >= -0.01)
            {
                return 0.0;
            }

            var lossCountUnduplicated = new List<KeyValuePair<double, int>>(lossCount.Count);
            var inputCounter = lossCount.ToArray();
            lossCountUnduplicated.Add(inputCounter[0]);
            double ultimateLoss = inputCounter[0].Key;
            // Greedy selection from worst to mildest. For example, -6 at 1000 m, -4 at 1200 m and
            // -3 at 3000 m with MinimumDistance_m 500 keep -6, drop -4 (200 m away) and keep -3,
            // summing to -9.
            for (var i = 1; i < inputCounter.Length; i++)    // for each loss
            {
                int pointId = inputCounter[i].Value;
                double pointDistance = path.Path[pointId].Distance_m;
                bool found = true;
                // Stops at the first kept point closer than MinimumDistance_m, which rejects the
                // candidate.
                for (int ii = 0; found && ii < lossCountUnduplicated.Count; ii++)     // iterate through the results
                {
                    int foundPointId = lossCountUnduplicated[ii].Value;
                    double foundPointDistance = path.Path[foundPointId].Distance_m;
                    double distanceBetweenPoints = Math.Abs(pointDistance - foundPointDistance);
                    found = distanceBetweenPoints >= modelParameters.MinimumDistance_m;
                }

                if (found)
                {
                    ultimateLoss += inputCounter[i].Key;
                    lossCountUnduplicated.Add(inputCounter[i]);
                }
            }

            if (PropagationModel.DetailLog.IsTraceEnabled)
            {
                PropagationModel.DetailLog.Trace("i,loss(aloss),dist(dloss)");
                int ii = 0;
                foreach (var p in lossCountUnduplicated)
                {
                    PropagationModel.DetailLog.Trace("{0},{1},{2}", ii, p.Key, path.Path[p.Value].Distance_m);
                    ii++;
                }
            }

            // Negated so the result is positive, 9 in the example above.
            ultimateLoss = -1.0 * ultimateLoss;
            return ultimateLoss;
        }

        /// <summary>
        /// One Fresnel zone per thread, replaced on each InitializeForPath call from that thread.
        /// </summary>
        private readonly ThreadLocal<FresnelZone> _fresnelZone = new ThreadLocal<FresnelZone>();
    }
}
