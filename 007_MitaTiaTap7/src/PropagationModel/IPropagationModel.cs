#region using
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.Geo;
#endregion // using

namespace MitaTia.Tap7.PropagationModel
{
    /// <summary>
    /// A propagation model that works out loss or field one terrain path at a time.
    /// </summary>
    public interface IPropagationModel
    {
        string Description { get; }
        
        string Name { get; }
        
        string ShortName { get; }

        /// <summary>
        /// create a propagation model parameter with default values based on the particular model
        /// </summary>
        /// <returns></returns>
        IPropagationModelParameters CreateModelParameters();

        /// <summary>
        /// construct a contained copy of the input parameters
        /// </summary>
        IPropagationModelParameters CreateModelParameters(IPropagationModelParameters parameters);
        
        /// <summary>
        /// Wraps one value or error in this model's result type, so callers need not know the
        /// concrete type.
        /// </summary>
        IPropagationModelResult CreatePropagationModelResult(double value, bool isError, string errorMessage, int errorNum);
        
        /// <summary>
        /// Must be called once for each path before Evaluate is called on that path.
        /// </summary>
        void InitializeForPath(IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m);

        /// <summary>
        /// Evaluates at the study point reached after numPathPointsToUse path points; pass the same
        /// topo step used in InitializeForPath, or the point indices will not match.
        /// </summary>
        IPropagationModelResult Evaluate(IPropagationModelParameters modelParameters, IFreespaceResult freespace, ITransmitter tx, IAntennaInstallation txAi, double rxAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double topoStepDistance_m, double studyPointDistance_m);
    }
}
