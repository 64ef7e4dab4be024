/*
 * Exposes the obstacle-peaks Bullington calculation through IPropagationModel. It names the model,
 * creates and copies its parameter objects, wraps values in result objects, and forwards path
 * setup and evaluation to a per-thread BuObstaclePeaks_Impl. Callers run InitializeForPath and
 * then Evaluate for that path on the same thread, because the implementation's arrays and Fresnel
 * zone live in thread-local state. Evaluate checks its arguments, requires
 * IBuObstaclePeaksPropagationModelParameters, and returns the computed loss in a
 * BuPropagationModelResult.
 */
using System;
using System.Threading;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
    public class BuObstaclePeaksPropagationModel : IPropagationModel
    {
        public string Description
        {
            get { return "Bullington (BU) - Obstacle Peaks"; }
        }

        public string Name
        {
            get { return "Bullington - Obstacle Peaks"; }
        }

        public string ShortName
        {
            get { return "BU"; }
        }

        /// <summary>
        /// Explicit interface versions forward to the typed public methods so callers holding the
        /// concrete model get concrete parameter types.
        /// </summary>
        IPropagationModelParameters IPropagationModel.CreateModelParameters()
        {
            return CreateModelParameters();
        }

        public BuObstaclePeaksPropagationModelParameters CreateModelParameters()
        {
            return new BuObstaclePeaksPropagationModelParameters();
        }

        IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
        {
            return CreateModelParameters(parameters);
        }

        /// <summary>
        /// Copies any implementation of IBuObstaclePeaksPropagationModelParameters into a new
        /// concrete object. Other parameter types, and null, get ArgumentException.
        /// </summary>
        public BuObstaclePeaksPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
        {
            var pm = parameters as IBuObstaclePeaksPropagationModelParameters;
            if (pm == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuObstaclePeaksPropagationModelParameters), "parameters");

            return new BuObstaclePeaksPropagationModelParameters(pm);
        }

        /// <summary>
        /// Only packages caller-supplied values; nothing is computed.
        /// </summary>
        public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
        {
            var result = new BuPropagationModelResult()
                {
                    Value = value,
                    IsError = isError,
                    ErrorMessage = errorMessage,
                    ErrorNum = errorNum
                };

            return result;
        }

        /// <summary>
        /// Only the path and transmitter frequency are used. Setup lands in the calling thread's
        /// implementation, so an Evaluate on another thread would not see it.
        /// </summary>
        public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx,
                                      IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path,
                                      double topoStepDistance_m)
        {
            BuObstaclePeaks_Impl buImpl = _bu_impl.Value;
            buImpl.InitializeForPath(path, tx.TxFrequency_MHz);
        }

        public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters,
                                                IFreespaceResult freespace,
                                                ITransmitter tx, IAntennaInstallation txAi,
                                                double rxAgl_m, IWgs84ConstantAzimuthPathBasic path,
                                                int numPathPointsToUse, double topoStepDistance_m,
                                                double studyPointDistance_m)
        {
            // All checks run before any computation: at least two points used, no more than the
            // path holds, and positive step and study distances.
            modelParameters.ThrowIfNull();
            tx.ThrowIfNull();
            txAi.ThrowIfNull();
            path.ThrowIfNull();
            Validate.Require<ArgumentOutOfRangeException>(path.Path.Count > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points");
            Validate.Require<ArgumentOutOfRangeException>(topoStepDistance_m > 0.0, "Path step must be greater than 0");
            Validate.Require<ArgumentOutOfRangeException>(studyPointDistance_m > 0.0, "Path length must be greater than 0");

            // Parameters of another model type are rejected here even after passing the null
            // check.
            var parameters = modelParameters as IBuObstaclePeaksPropagationModelParameters;
            if (parameters == null) throw new ArgumentException("Model parameters must be of type " + typeof(IBuObstaclePeaksPropagationModelParameters), "modelParameters");

            var result = new BuPropagationModelResult();
            // Any exception from the calculation surfaces as BuPropagationModelException with the
            // original as its inner exception, so no result object is returned on failure.
            try
            {
                BuObstaclePeaks_Impl buImpl = _bu_impl.Value;

                // Returns the negated sum of table losses over the detected peaks.
                double ultimateLoss = buImpl.Bu_ObstaclePeaks(parameters, tx, txAi, rxAgl_m, path, numPathPointsToUse, studyPointDistance_m);

                result.Value = ultimateLoss;
            }
            catch (Exception ex)
            {
                result.ErrorNum = int.MaxValue;
                throw new BuPropagationModelException("Unknown BuObstaclePeaksPropagationModel exception", ex);
            }
            return result;
        }

        /// <summary>
        /// Each thread lazily gets its own implementation, so concurrent evaluations on different
        /// threads never share scratch arrays.
        /// </summary>
        private readonly ThreadLocal<BuObstaclePeaks_Impl> _bu_impl = new ThreadLocal<BuObstaclePeaks_Impl>(() => new BuObstaclePeaks_Impl());
    }
}
