/*
 * Exposes the shadow fixed angle calculation through IPropagationModel. It names the model, builds
 * and copies SfPropagationModelParameters, wraps values in SfPropagationModelResult, and hands
 * path setup and evaluation to an Sf_Impl held per thread. InitializeForPath must run on the same
 * thread before Evaluate, because the Fresnel zone it builds lives in that thread's Sf_Impl.
 * Evaluate validates its inputs and returns the minimum shadow ratio, not a loss.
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
    public class SfPropagationModel : IPropagationModel
    {
        public string Description
        {
            get { return "Shadow Fixed Angle (SF)"; }
        }

        public string Name
        {
            get { return "Shadow Fixed Angle"; }
        }

        public string ShortName
        {
            get { return "SF"; }
        }

        /// <summary>
        /// Explicit interface versions forward to the typed public methods.
        /// </summary>
        IPropagationModelParameters IPropagationModel.CreateModelParameters()
        {
            return CreateModelParameters();
        }

        public SfPropagationModelParameters CreateModelParameters()
        {
            return new SfPropagationModelParameters();
        }

        IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
        {
            return CreateModelParameters(parameters);
        }

        /// <summary>
        /// Any ISfPropagationModelParameters is copied into a new concrete object; other types and
        /// null raise ArgumentException.
        /// </summary>
        public SfPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
        {
            ISfPropagationModelParameters pm = parameters as ISfPropagationModelParameters;
            if (pm == null) throw new ArgumentException("Model parameters must be of type " + typeof(ISfPropagationModelParameters), "parameters");

            return new SfPropagationModelParameters(pm);
        }

        /// <summary>
        /// Wraps caller-supplied values only.
        /// </summary>
        public IPropagationModelResult
            CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
        {
            var result = new SfPropagationModelResult()
                {
                    Value = value,
                    IsError = isError,
                    ErrorMessage = errorMessage,
                    ErrorNum = errorNum
                };

            return result;
        }

        /// <summary>
        /// Only the path and transmitter frequency reach the implementation, and only for the
        /// calling thread.
        /// </summary>
        public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx,
                                      IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path,
                                      double topoStepDistance_m)
        {
            Sf_Impl sfImpl = _sf_impl.Value;
            sfImpl.InitializeForPath(path, tx.TxFrequency_MHz);
        }

        public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters,
                                                IFreespaceResult freespace,
                ITransmitter tx, IAntennaInstallation txAi,
                                                double rxAgl_m, IWgs84ConstantAzimuthPathBasic path,
                                                int numPathPointsToUse, double topoStepDistance_m,
                                                double studyPointDistance_m)
        {
            // Checks run before any computation: at least two points used, no more than the path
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

            // A parameters object from another model fails here with ArgumentException.
            ISfPropagationModelParameters parameters = modelParameters as ISfPropagationModelParameters;
            if (parameters == null) throw new ArgumentException("Model parameters must be of type " + typeof(ISfPropagationModelParameters), "modelParameters");

            var result = new SfPropagationModelResult();
            // Failures inside the calculation are rethrown as SfPropagationModelException wrapping
            // the original, so no result object is returned on error.
            try
            {
                Sf_Impl sfImpl = _sf_impl.Value;
                double modelValue = sfImpl.ShadowFixedAngle(parameters, tx, txAi, rxAgl_m, path, numPathPointsToUse,
                                                            studyPointDistance_m);
                result.Value = modelValue;
            }
            catch (Exception ex)
            {
                result.ErrorNum = int.MaxValue;
                throw new SfPropagationModelException("Unknown SfPropagationModel exception", ex);
            }
            return result;
        }

        /// <summary>
        /// One Sf_Impl per thread, created lazily, keeps each thread's Fresnel zone separate.
        /// </summary>
        private readonly ThreadLocal<Sf_Impl> _sf_impl = new ThreadLocal<Sf_Impl>(() => new Sf_Impl());
    }
}
