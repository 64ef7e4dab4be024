/*
 * Exposes the rounded obstacle loss calculation through IPropagationModel. The name properties
 * return fixed strings. The CreateModelParameters overloads build RoPropagationModelParameters,
 * either fresh or copied from another RO parameter set, and CreatePropagationModelResult packs the
 * given values into a result. Evaluate checks its arguments, requires RO parameters and hands the
 * work to a per-thread Ro_Impl, whose loss becomes the result Value. InitializeForPath reaches the
 * calling thread's own instance.
 */
namespace MitaTia.Tap7.PropagationModel.RoundedObstacle
{
    using System;
    using System.Threading;

    using MitaTia.Tap7.Infrastructure.Antenna;
    using MitaTia.Tap7.Infrastructure.Transmitter;
    using MitaTia.Tap7.Common.Utility;
    using MitaTia.Tap7.Common.Utility.Extensions;
    using MitaTia.Tap7.Geo;

    /// <summary>
    /// The Rounded Obstacle propagation model.
    /// </summary>
    public class RoPropagationModel : IPropagationModel
    {
        #region IPropagationModel Members

        /// <inheritdoc cref="IPropagationModel.Description" />
        public string Description
        {
            get { return "Default Rounded Obstacle (RO)"; }
        }

        /// <inheritdoc cref="IPropagationModel.Name" />
        public string Name
        {
            get { return "Rounded Obstacle"; }
        }

        /// <inheritdoc cref="IPropagationModel.ShortName" />
        public string ShortName
        {
            get { return "RO"; }
        }

        /// <inheritdoc cref="IPropagationModel.CreateModelParameters()" />
        IPropagationModelParameters IPropagationModel.CreateModelParameters()
        {
            // Explicit interface version; it forwards to the public overload, so interface callers
            // get the same RO defaults.
            return CreateModelParameters();
        }

        /// <inheritdoc cref="IPropagationModel.CreateModelParameters()" />
        public RoPropagationModelParameters CreateModelParameters()
        {
            return new RoPropagationModelParameters();
        }

        /// <inheritdoc cref="IPropagationModel.CreateModelParameters(IPropagationModelParameters)" />
        IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
        {
            return CreateModelParameters(parameters);
        }

        /// <inheritdoc cref="IPropagationModel.CreateModelParameters(IPropagationModelParameters)" />
        public RoPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
        {
            // Only parameters implementing IRoPropagationModelParameters can be copied. A null
            // argument also fails this cast and gets the same ArgumentException.
            var roParams = parameters as IRoPropagationModelParameters;
            if (roParams == null)
            {
                throw new ArgumentException(
                    "Model parameters must be of type " + typeof(IRoPropagationModelParameters), "parameters");
            }

            // The copy carries over LossMode and ObstacleResolution_m in addition to whatever the
            // base constructor takes.
            return new RoPropagationModelParameters(roParams);
        }

        public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
        {
            // Fields are stored exactly as given; nothing here checks that isError agrees with
            // errorNum or errorMessage.
            var result = new RoPropagationModelResult
                             {
                                 Value = value,
                                 IsError = isError,
                                 ErrorMessage = errorMessage,
                                 ErrorNum = errorNum
                             };
            return result;
        }

        /// <inheritdoc cref="IPropagationModel.InitializeForPath(IPropagationModelParameters, ITransmitter, IAntennaInstallation, IWgs84ConstantAzimuthPathBasic, double)" />
        public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m)
        {
            // _ro_impl.Value creates this thread's Ro_Impl on first use; another thread gets a
            // different instance.
            var impl = _ro_impl.Value;
            impl.InitializeForPath(path, tx.TxFrequency_MHz);
        }

        #endregion

        #region IEvaluateModel Members

        /// <inheritdoc cref="IPropagationModel.Evaluate(IPropagationModelParameters, IFreespaceResult, ITransmitter, IAntennaInstallation, double, IWgs84ConstantAzimuthPathBasic, int, double, double)" />
        public IPropagationModelResult Evaluate(
            IPropagationModelParameters modelParameters,
            IFreespaceResult freespace,
            ITransmitter tx,
            IAntennaInstallation txAi,
            double rxAgl_m,
            IWgs84ConstantAzimuthPathBasic path,
            int numPathPointsToUse,
            double topoStepDistance_m,
            double studyPointDistance_m)
        {
            modelParameters.ThrowIfNull();
            tx.ThrowIfNull();
            txAi.ThrowIfNull();
            path.ThrowIfNull();

            // The path and the number of points used must each hold at least two samples, and the
            // count may not exceed the path length. Even so, Ro_Impl returns 0 when fewer than
            // three points are used.
            Validate.Require<ArgumentOutOfRangeException>((path.Path.Count > 1), "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>((numPathPointsToUse > 1), "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>((numPathPointsToUse <= path.Path.Count), "Path points to use is greater than available path points");
            Validate.Require<ArgumentOutOfRangeException>((topoStepDistance_m > 0.0), "Path step must be greater than 0");
            Validate.Require<ArgumentOutOfRangeException>((studyPointDistance_m > 0.0), "Path length must be greater than 0");

            // The cast is repeated because this method accepts any IPropagationModelParameters; a
            // non-RO set is rejected before any computation.
            var parameters = modelParameters as IRoPropagationModelParameters;
            if(parameters == null)
            {
                throw new ArgumentException("Model parameters must be of type " + typeof(IRoPropagationModelParameters), "modelParameters");
            }

            var result = new RoPropagationModelResult();

            try
            {
                var impl = _ro_impl.Value;

                // The returned loss is in dB and is at most 200, because of the cap in Ro_Impl.
                double loss = impl.RoundedObstacle(parameters, tx, txAi, rxAgl_m, path, numPathPointsToUse, studyPointDistance_m);
                result.Value = loss;
            }
            catch (Exception ex)
            {
                result.ErrorNum = int.MaxValue;
                // Any failure inside the calculation surfaces as RoPropagationModelException, with
                // the original exception kept as the inner one. No result is returned in that
                // case.
                throw new RoPropagationModelException("Unknown RoPropagationModel exception", ex);
            }

            return result;
        }

        #endregion

        #region Implementation

        /// <summary>
        /// Holds one Ro_Impl per thread, created lazily by the factory, so concurrent Evaluate
        /// calls on a shared model never share an Ro_Impl.
        /// </summary>
        readonly ThreadLocal<Ro_Impl> _ro_impl = new ThreadLocal<Ro_Impl>(() => new Ro_Impl());

        #endregion
    }
}
