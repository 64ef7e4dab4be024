using System;
using System.Threading;

using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Infrastructure.Transmitter;


namespace MitaTia.Tap7.PropagationModel.Egli {
  /// <summary>
  /// Represents DLL translation of the DWEST Eg model for service coverage prediction
  /// </summary>
  public class EgPropagationModel : IPropagationModel {
    #region Data
    // one Eg_Impl object per thread it is used in
    private readonly ThreadLocal<Eg_Impl> _eg_impl = new ThreadLocal<Eg_Impl>( () => new Eg_Impl( ) );
    #endregion

    /// <summary>
    /// Gets the description.
    /// </summary>
    /// <value>The description.</value>
    public String Description { get { return "Egli (EG)"; } }
    /// <summary>
    /// Gets the model name.
    /// </summary>
    /// <value>The model name.</value>
    public String Name { get { return "Egli"; } }
    /// <summary>
    /// Gets the short version of the model name.
    /// </summary>
    /// <value>The short model name.</value>
    public String ShortName { get { return "EG"; } }

    /// <summary>
    /// Creates the Egli model parameters objects.
    /// </summary>
    /// <returns>A Egli propagation model parameters object.</returns>
    IPropagationModelParameters IPropagationModel.CreateModelParameters() { return CreateModelParameters(); }
    /// <summary>
    /// Creates the Egli model parameters objects.
    /// </summary>
    /// <returns>A Egli propagation model parameters object.</returns>
    public EgPropagationModelParameters CreateModelParameters() {
      return new EgPropagationModelParameters();
    }

    /// <summary>
    /// Creates an Egli propagation model parameters object based on the specified parameter interface.
    /// </summary>
    /// <param name="parameters">The base propagation model parameter interface.</param>
    /// <returns>A Egli propagation model result object.</returns>
    IPropagationModelParameters IPropagationModel.CreateModelParameters( IPropagationModelParameters parameters ) { return CreateModelParameters( parameters ); }
    /// <summary>
    /// Creates an Egli propagation model parameters object based on the specified parameter interface.
    /// </summary>
    /// <param name="parameters">The base propagation model parameter interface.</param>
    /// <returns>A Egli propagation model result object.</returns>
    public EgPropagationModelParameters CreateModelParameters( IPropagationModelParameters parameters ) {
      // The interface cast lets any IEgPropagationModelParameters implementation be copied;
      // parameters for other models throw ArgumentException.
      var egParams = parameters as IEgPropagationModelParameters;
      if( egParams == null ) {
        throw new ArgumentException( "Model parameters must be of type " + typeof( IEgPropagationModelParameters ), "parameters" );
      }
      var result = new EgPropagationModelParameters( egParams );
      return result;
    }

    /// <summary>
    /// Creates a Egli propagation model result object.
    /// </summary>
    /// <param name="value">The computational result (dB). This value may or may not be valid. Check the error flags to ensure the returned result is valid.</param>
    /// <param name="isError">true if this result represents an error.</param>
    /// <param name="errorMessage">The error message.</param>
    /// <param name="errorNum">The error number.</param>
    /// <returns>A Egli propagation model result object.</returns>
    public IPropagationModelResult CreatePropagationModelResult( double value, bool isError, string errorMessage, int errorNum ) {
      var result = new EgPropagationModelResult {
        Value = value,
        IsError = isError,
        ErrorMessage = errorMessage,
        ErrorNum = errorNum
      };
      return result;
    }

    /// <summary>
    /// Performs model initialization before any path evaluations are performed.
    /// </summary>
    /// <param name="modelParameters">The model parameters instance.</param>
    /// <param name="tx">The transmitter descriptor.</param>
    /// <param name="txAi">The transmitter antenna installation descriptor.</param>
    /// <param name="path">The path to be evaluated.</param>
    /// <param name="topoStepDistance_m">The topography sample distance (m).</param>
    public void InitializeForPath( IPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, IWgs84ConstantAzimuthPathBasic path, double topoStepDistance_m ) {
      // no-op for this mode
    }

    /// <summary>
    /// Computes Egli loss for one study point. Argument checks throw first; model checks on antenna
    /// heights come back as an IsError result.
    /// </summary>
    public IPropagationModelResult Evaluate(
                IPropagationModelParameters modelParameters,
                IFreespaceResult freespace,
                ITransmitter tx,
                IAntennaInstallation txAi,
                double rxAgl_m,
                IWgs84ConstantAzimuthPathBasic path,
                int numPathPointsToUse,
                double topoStepDistance_m,
                double studyPointDistance_m ) {
      // validate arguments
      modelParameters.ThrowIfNull();
      tx.ThrowIfNull();
      txAi.ThrowIfNull();
      path.ThrowIfNull();
      Validate.Require<ArgumentOutOfRangeException>( path.Path.Count > 1, "Path must contain at least 2 points" );
      Validate.Require<ArgumentOutOfRangeException>( numPathPointsToUse > 1, "Path must contain at least 2 points" );
      Validate.Require<ArgumentOutOfRangeException>( numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points" );
      Validate.Require<ArgumentOutOfRangeException>( topoStepDistance_m > 0, "Path step must be greater than 0" );
      // The model repeats the distance check as error -1, but a non-positive distance is already
      // rejected here with an exception.
      Validate.Require<ArgumentOutOfRangeException>( studyPointDistance_m > 0, "Path length must be greater than 0" );

      // Evaluate may receive parameters built for another model; the cast check rejects them
      // before the per-thread implementation is used.
      var egParams = modelParameters as IEgPropagationModelParameters;
      if( egParams == null ) {
        throw new ArgumentException( "Model parameters must be of type " + typeof( IEgPropagationModelParameters ), "modelParameters" );
      }

      var result = new EgPropagationModelResult();
      try {
        // Each thread gets its own Eg_Impl instance.
        var impl = _eg_impl.Value;
        bool isError;
        int errorNum;
        string errMsg;
        var value = impl.Egli(
          egParams,
          tx,
          txAi,
          rxAgl_m,
          path,
          numPathPointsToUse,
          studyPointDistance_m,
          out isError,
          out errorNum,
          out errMsg );
        result.Value = value;
        result.ErrorMessage = errMsg;
        result.ErrorNum = errorNum;
        result.IsError = isError;
      } catch( Exception ex ) {
        // This assignment is never observed, because the exception thrown next replaces the return
        // of the result.
        result.ErrorNum = int.MaxValue;
        throw new EgPropagationModelException( "Unknown EgPropagationModel exception", ex );
      }
      return result;
    }
  }
}
