/*
 * Puts the Okumura calculation behind the IPropagationModel interface. The parameter factories
 * turn generic parameters into OkPropagationModelParameters. InitializeForPath and Evaluate both
 * go through the calling thread's own Ok_Impl, so anything InitializeForPath leaves in that object
 * is seen only by Evaluate calls made on the same thread. Evaluate checks its arguments before it
 * computes, and any exception from the calculation comes back wrapped as
 * OkPropagationModelException.
 */
using System;
using System.Threading;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Okumura model: the basic median field of Figure 41 plus the corrections the parameters
    /// switch on. Its result is the loss below the free-space field in dB.
    /// </summary>
    public class OkPropagationModel : IPropagationModel
    {
        // one Ok_Impl object per thread it is used in
        private readonly ThreadLocal<Ok_Impl> _ok_impl = new ThreadLocal<Ok_Impl>(() => new Ok_Impl());

        public string Description { get { return "Okumura (OK)"; } }

        public string Name { get { return "Okumura"; } }

        public string ShortName { get { return "OK"; } }

        /// <summary>
        /// Forwards to the typed overload, so callers holding only the interface get the same new
        /// parameters object.
        /// </summary>
        IPropagationModelParameters IPropagationModel.CreateModelParameters()
        {
            return CreateModelParameters();
        }

        public OkPropagationModelParameters CreateModelParameters()
        {
            return new OkPropagationModelParameters();
        }

        IPropagationModelParameters IPropagationModel.CreateModelParameters(IPropagationModelParameters parameters)
        {
            return CreateModelParameters(parameters);
        }

        /// <summary>
        /// Always builds a copy rather than returning the argument. Any parameter type other than
        /// IOkPropagationModelParameters throws ArgumentException instead of returning null.
        /// </summary>
        public OkPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters)
        {
            var okParams = parameters as IOkPropagationModelParameters;
            if (okParams == null)
                throw new ArgumentException("Model parameters must be of type " + typeof(IOkPropagationModelParameters), "parameters");
            return new OkPropagationModelParameters(okParams);
        }

        public IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum)
        {
            return new OkPropagationModelResult {Value = value, IsError = isError, ErrorMessage = errorMessage, ErrorNum = errorNum};
        }

        /// <summary>
        /// Only the path reaches Ok_Impl; modelParameters, tx, txAi and topoStepDistance_m are not
        /// used here.
        /// </summary>
        public void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m)
        {
            _ok_impl.Value.InitializeForPath(path);
        }

        public IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters, IFreespaceResult freespace, ITransmitter tx, IAntennaInstallation txAi, double rxAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double topoStepDistance_m, double studyPointDistance_m)
        {
            modelParameters.ThrowIfNull();
            freespace.ThrowIfNull();
            tx.ThrowIfNull();
            txAi.ThrowIfNull();
            path.ThrowIfNull();
            // numPathPointsToUse must lie between 2 and path.Path.Count, so on an 80-point path
            // both 1 and 81 throw.
            Validate.Require<ArgumentOutOfRangeException>(path.Path.Count > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse > 1, "Path must contain at least 2 points");
            Validate.Require<ArgumentOutOfRangeException>(numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points");
            Validate.Require<ArgumentOutOfRangeException>(topoStepDistance_m > 0, "Path step must be greater than 0");
            Validate.Require<ArgumentOutOfRangeException>(studyPointDistance_m > 0, "Path length must be greater than 0");

            // The type check runs after the null checks, so a null argument fails in ThrowIfNull
            // first and a wrong type fails here.
            var okParams = modelParameters as IOkPropagationModelParameters;
            if (okParams == null)
                throw new ArgumentException("Model parameters must be of type " + typeof(IOkPropagationModelParameters), "modelParameters");

            var result = new OkPropagationModelResult();
            // Failures are reported by throwing, never through IsError, which stays false on a
            // returned result. The original exception is kept as the inner one.
            try
            {
                // If InitializeForPath was never called on this thread, _ok_impl.Value creates a
                // fresh Ok_Impl here.
                result.Value = _ok_impl.Value.Ok_Fld_Tap6(okParams, tx, txAi, rxAgl_m, path, numPathPointsToUse, studyPointDistance_m, freespace);
            }
            catch (Exception ex)
            {
                throw new OkPropagationModelException("Unknown OkPropagationModel exception", ex);
            }
            return result;
        }
    }
}
