using System;
using System.Threading;

using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Infrastructure.Transmitter;


namespace MitaTia.Tap7.PropagationModel.HataDavidson {
  /// <summary>
  /// Represents DLL translation of the DWEST Hata/Davidson model for service coverage prediction
  /// </summary>
  public class HdPropagationModel : IPropagationModel {
    #region Data
    // one Hd_Impl object per thread it is used in
    private readonly ThreadLocal<Hd_Impl> _hd_impl = new ThreadLocal<Hd_Impl>(() => new Hd_Impl());
    #endregion

    /// <summary>
    /// Gets the description.
    /// </summary>
    /// <value>The description.</value>
    public String Description { get { return "Hata/Davidson (HD)"; } }
    /// <summary>
    /// Gets the model name.
    /// </summary>
    /// <value>The model name.</value>
    public String Name { get { return "Hata/Davidson"; } }
    /// <summary>
    /// Gets the short version of the model name.
    /// </summary>
    /// <value>The short model name.</value>
    public String ShortName { get { return "HD"; } }

    /// <summary>
    /// Creates the Hd model parameters objects.
    /// </summary>
    /// <returns>A Hd propagation model parameters object.</returns>
    IPropagationModelParameters IPropagationModel.CreateModelParameters() { return CreateModelParameters(); }
    /// <summary>
    /// Creates the Hd model parameters objects.
    /// </summary>
    /// <returns>A Hd propagation model parameters object.</returns>
    public HdPropagationModelParameters CreateModelParameters() {
      return new HdPropagationModelParameters();
    }

    /// <summary>
    /// Creates an Hd propagation model parameters object based on the specified parameter interface.
    /// </summary>
    /// <param name="parameters">The base propagation model parameter interface.</param>
    /// <returns>A Hd propagation model result object.</returns>
    IPropagationModelParameters IPropagationModel.CreateModelParameters( IPropagationModelParameters parameters ) { return CreateModelParameters( parameters ); }
    /// <summary>
    /// Creates an Hd propagation model parameters object based on the specified parameter interface.
    /// </summary>
    /// <param name="parameters">The base propagation model parameter interface.</param>
    /// <returns>A Hd propagation model result object.</returns>
    public HdPropagationModelParameters CreateModelParameters( IPropagationModelParameters parameters ) {
      // The interface cast lets any IHdPropagationModelParameters implementation be copied into
      // the concrete type; parameters for other models throw ArgumentException.
      var hdParams = parameters as IHdPropagationModelParameters;
      if( hdParams == null ) {
        throw new ArgumentException( "Model parameters must be of type " + typeof( IHdPropagationModelParameters ), "parameters" );
      }
      var result = new HdPropagationModelParameters( hdParams );
      return result;
    }

    /// <summary>
    /// Creates a Hd propagation model result object.
    /// </summary>
    /// <param name="value">The computational result (dB). This value may or may not be valid. Check Hd flags to ensure the returned result is valid.</param>
    /// <param name="isError">true if this result represents an error.</param>
    /// <param name="errorMessage">The error message.</param>
    /// <param name="errorNum">The error number.</param>
    /// <returns>A Hd propagation model result object.</returns>
    public IPropagationModelResult CreatePropagationModelResult( double value, bool isError, string errorMessage, int errorNum ) {
      // Values are copied as given; nothing checks that isError agrees with errorNum or
      // errorMessage.
      var result = new HdPropagationModelResult {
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
    /// Computes Hata/Davidson loss for one study point. Argument checks throw before any model
    /// work; model-level problems such as a non-positive receiver height come back as a result with
    /// IsError set rather than as an exception.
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
      // The point-count checks are enforced here even though the model reads only the study-point
      // distance and the elevation list, so both models keep the same argument contract.
      Validate.Require<ArgumentOutOfRangeException>( path.Path.Count > 1, "Path must contain at least 2 points" );
      Validate.Require<ArgumentOutOfRangeException>( numPathPointsToUse > 1, "Path must contain at least 2 points" );
      Validate.Require<ArgumentOutOfRangeException>( numPathPointsToUse <= path.Path.Count, "Path points to use is greater than available path points" );
      Validate.Require<ArgumentOutOfRangeException>( topoStepDistance_m > 0, "Path step must be greater than 0" );
      Validate.Require<ArgumentOutOfRangeException>( studyPointDistance_m > 0, "Path length must be greater than 0" );

      // Evaluate may receive parameters built for another model; the cast check rejects them
      // before the per-thread implementation is touched.
      var hdParams = modelParameters as IHdPropagationModelParameters;
      if( hdParams == null ) {
        throw new ArgumentException( "Model parameters must be of type " + typeof( IHdPropagationModelParameters ), "modelParameters" );
      }

      var result = new HdPropagationModelResult();
      try {
        // Each thread gets its own Hd_Impl, so concurrent path evaluations never share an
        // implementation instance.
        var impl = _hd_impl.Value;
        bool isError;
        int errorNum;
        string errMsg;
        var value = impl.HataDavidson(
          hdParams,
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
        // This assignment is never observed, because the exception thrown on the next line
        // replaces the return of the result.
        result.ErrorNum = int.MaxValue;
        // Any exception from the model is wrapped, and the original is kept as the inner exception
        // for diagnosis.
        throw new HdPropagationModelException( "Unknown HdPropagationModel exception", ex );
      }
      return result;
    }
  }
}
