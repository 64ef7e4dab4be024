/*
 * Finds local peaks in the values returned by Refraction.BendUp and sums a table-based loss at
 * those peaks only. InitializeForPath sizes per-thread arrays to the path length and builds the
 * Fresnel zone. Bu_ObstaclePeaks then sorts each point into height bins of MinimumHeight_m, marks
 * the middle of each raised plateau as a peak, and turns each peak's clearance over its Fresnel
 * radius into a loss.
 */
using System.Threading;
using NLog;
using MitaTia.Tap7.RF;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Extensions;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
    internal sealed class BuObstaclePeaks_Impl
    {
        /// <summary>
        /// Per-thread scratch. The arrays are sized to path.Path.Count, so numPathPointsToUse must
        /// not exceed the count given at initialisation.
        /// </summary>
        private sealed class State
        {
            public int[] _iPeaks;
            public int[] _binCount;
            public FresnelZone _fresnelZone;
        }

        public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz)
        {
            State state = _state.Value;
            state._iPeaks = new int[path.Path.Count];
            state._binCount = new int[path.Path.Count];
            state._fresnelZone = new FresnelZone(1.0, txFrequency_MHz);
        }

        public double Bu_ObstaclePeaks(IBuObstaclePeaksPropagationModelParameters modelParameters, ITransmitter tx,
            IAntennaInstallation txAi, double rxAntennaHeightAgl_m, IWgs84ConstantAzimuthPathBasic path,
            int numPathPointsToUse, double studyPointDistance_m)
        {
            var pathCurvature = Refraction.BendUp(modelParameters.EffectiveCurvature, path, numPathPointsToUse, studyPointDistance_m);

            double maxpcurvature = double.MinValue;
            double mincurvature = double.MaxValue;
            foreach (double pc in pathCurvature)
            {
                mincurvature = System.Math.Min(mincurvature, pc);
                maxpcurvature = System.Math.Max(maxpcurvature, pc);
            }

            State state = _state.Value;

            for (int i = 0; i < numPathPointsToUse; i++) // BIN-COUNT-ARRAY
            {
                // Bins count down from the highest value, whose points sit in bin 0. For example,
                // with maximum 10, a value of 4 and MinimumHeight_m 2.5, (10-4)/2.5 = 2.4 floors
                // to 2, giving bin -2.
                int binIndex = -(int)(System.Math.Floor((maxpcurvature - pathCurvature[i]) / modelParameters.MinimumHeight_m));
                state._binCount[i] = binIndex;
            }

            int oldhtl = state._binCount[0];
            int montmp = 0;
            bool flag = false;
            int numPeaks = 0;
            // A rise records its index, and the next fall after a rise emits the midpoint between
            // the last rise and the point before the fall. Bins -3,-2,-1,-1,-1,-2 rise at 1 and 2
            // and fall at 5, giving peak (5+2-1)/2 = 3. A rise still open at the last point emits
            // no peak.
            for (int i = 0; i < numPathPointsToUse; i++)
            {
                if (state._binCount[i] > oldhtl)
                {
                    flag = true;
                    montmp = i;
                }
                else if (state._binCount[i] < oldhtl & flag)
                {
                    state._iPeaks[numPeaks] = (i + montmp - 1) / 2;
                    numPeaks++;
                    flag = false;
                }
                oldhtl = state._binCount[i];
            }

            double hr = path.LinearInterpolateElevationAlongPathAt(studyPointDistance_m);
            double raisedhr = hr + rxAntennaHeightAgl_m;
            double aboveatx = txAi.HeightMsl_m;
            double ultimateLoss = 0.0;
            for (var i = 0; i < numPeaks; i++)
            {
                int targetPointId = state._iPeaks[i];
                double targetDistance = path.Path[targetPointId].Distance_m;

                // Straight-line height from the transmitter to receiver ground plus antenna height
                // at the peak's distance; the bend-up value is then removed.
                double linearHeight = aboveatx - targetDistance * (aboveatx - raisedhr) / studyPointDistance_m;
                double height = linearHeight - pathCurvature[targetPointId];
                double f1 = state._fresnelZone.RadiusByPath(targetDistance, studyPointDistance_m);
                double loss = 0.0;
                // A near-zero Fresnel radius gives that peak zero loss.
                if (System.Math.Abs(f1) > double.Epsilon)
                {
                    double hoverf1 = height / f1;
                    loss = BuFigure10.Interpolate_dB(hoverf1);
                }
                ultimateLoss += loss;
            }
            // With no peaks the sum stays 0 and the result is 0.
            ultimateLoss = -1.0 * ultimateLoss;
            return ultimateLoss;
        }

        /// <summary>
        /// Lazily created per thread; InitializeForPath must fill it before Bu_ObstaclePeaks runs
        /// on that thread.
        /// </summary>
        readonly ThreadLocal<State> _state = new ThreadLocal<State>(() => new State());
    }
}
