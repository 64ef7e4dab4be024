/*
 * Exposes the shadow calculation through IPropagationModel. It names the model, builds and copies
 * ShPropagationModelParameters, wraps values in ShPropagationModelResult, and delegates path setup
 * and evaluation to a per-thread Sh_Impl. InitializeForPath and Evaluate for a path must run on
 * the same thread, because the Fresnel zone is stored in that thread's Sh_Impl. Evaluate validates
 * its inputs and returns the minimum shadow ratio along the path.
 */
using System;
using System.Threading;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Shadow
{
    public class ShPropagationModel : IPropagationModel
    {
        public string Description
        {
            get { return "Shadow (SH)"; }
        }

        public string Name
        {
            get { return "Shadow"; }
        }

        public string ShortName
        {
            get { return "SH"; }
        }

        /// <summary>
        /// Explicit interface versions forward to the typed public methods.
        /// </summary>
        IPropagationModelParameters IPropagationModel.CreateModelParameters()
        {
            return CreateModelParameters();
        }

        public ShPropagationModelParameters CreateModelParameters()
        {
            return new ShPropagationModelParameters();
        }

        IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
        {
            return CreateModelParameters(parameters);
        }

        /// <summary>
        /// Copies any IShPropagationModelParameters into a new concrete object; other types and
        /// null raise ArgumentException.
        /// </summary>
        public ShPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
        {
            IShPropagationModelParameters pm = parameters as IShPropagationModelParameters;
            if (pm == null) throw new ArgumentException("Model parameters must be of type " + typeof(IShPropagationModelParameters), "parameters");

            return new ShPropagationModelParameters(pm);
        }

        /// <summary>
        /// Packages caller-supplied values without computing anything.
        /// </summary>
        public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
        {
            var result = new ShPropagationModelResult()
                {
                    Value = value,
                    IsError = isError,
                    ErrorMessage = errorMessage,
                    ErrorNum = errorNum
                };

            return result;
        }

        /// <summary>
        /// Only the path and transmitter frequency are passed on, and only into the calling
        /// thread's Sh_Impl.
        /// </summary>
        public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx,
                                      IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path,
                                      double topoStepDistance_m)
        {
            Sh_Impl shImpl = _sh_impl.Value;
            shImpl.InitializeForPath(path, tx.TxFrequency_MHz);
        }

        public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters,
                                                IFreespaceResult freespace,
                                                ITransmitter tx, IAntennaInstallation txAi,
                                                double rxAgl_m, IWgs84ConstantAzimuthPathBasic path,
                                                int numPathPointsToUse, double topoStepDistance_m,
                                                double studyPointDistance_m)
        {
            // All checks precede computation: at least two points used, no more than the path
            // holds, and positive step and study distances.
            modelParameters.ThrowIfNull();
            tx.ThrowIfNull();
            txAi.ThrowIfNull();
            path.ThrowIfNull();
            Validate.Require<ArgumentOutOfRangeException>(path.Path.Count > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points");
            Validate.Require<ArgumentOutOfRangeException>(topoStepDistance_m > 0.0, "Path step must be greater than 0");
            Validate.Require<ArgumentOutOfRangeException>(studyPointDistance_m > 0.0, "Path length must be greater than 0");

            // Parameters built for another model are rejected here.
            IShPropagationModelParameters parameters = modelParameters as IShPropagationModelParameters;
            if (parameters == null) throw new ArgumentException("Model parameters must be of type " + typeof(IShPropagationModelParameters), "modelParameters");

            var result = new ShPropagationModelResult();
            // Any exception during the calculation is rethrown as ShPropagationModelException with
            // the original inside, so no result is returned on failure.
            try
            {
                Sh_Impl shImpl = _sh_impl.Value;
                double modelValue = shImpl.Shadow(parameters, tx, txAi, rxAgl_m, path, numPathPointsToUse, studyPointDistance_m);
                result.Value = modelValue;
            }
            catch (Exception ex)
            {
                result.ErrorNum = int.MaxValue;
                throw new ShPropagationModelException("Unknown ShPropagationModel exception", ex);
            }
            return result;
        }

        /// <summary>
        /// Lazily creates one Sh_Impl per thread so concurrent paths never share a Fresnel zone.
        /// </summary>
        private readonly ThreadLocal<Sh_Impl> _sh_impl = new ThreadLocal<Sh_Impl>(() => new Sh_Impl());
    }
}
