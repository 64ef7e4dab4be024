using System;
using System.Diagnostics.CodeAnalysis;
using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel.Egli {
  /// <summary>
  /// Eg-specific model parameters.
  /// </summary>
  [ExcludeFromCodeCoverage]
  public class EgPropagationModelParameters : PropagationModelParametersBase, IEgPropagationModelParameters {
    /// <summary>
    /// Initializes a new instance of the <see cref="EgPropagationModelParameters"/> class.
    /// </summary>
    public EgPropagationModelParameters() {
      Description = "Egli";
      Notes = string.Empty;
    }
    /// <summary>
    /// Initializes a new instance of the <see cref="EgPropagationModelParameters"/> class.
    /// </summary>
    /// <param name="egParams">The eg params.</param>
    public EgPropagationModelParameters( IEgPropagationModelParameters egParams )
      : base( egParams ) {
      // The base constructor runs first, so a null argument reaches the base before this check.
      egParams.ThrowIfNull();
    }
    IPropagationModel IPropagationModelParameters.CreatePropagationModel() {
      return CreatePropagationModel();
    }
    /// <summary>
    /// Creates an instance of the IPropagationModel implementation that corresponds to this set of model parameters.
    /// </summary>
    /// <returns>A IPropagationModel implementation.</returns>
    public EgPropagationModel CreatePropagationModel() {
      return new EgPropagationModel();
    }
    /// <summary>
    /// A parameters object of another model type is never equal, even when the base fields match.
    /// </summary>
    public override bool Equals( IPropagationModelParameters other ) {
      if( other == null ) return false;
      var egOther = other as IEgPropagationModelParameters;
      if( egOther == null ) return false;
      else return Equals( egOther );
    }
    public bool Equals( IEgPropagationModelParameters other ) {
      if( other == null ) return false;
      // Egli has no fields of its own, so equality is the base comparison; any field added later
      // must be compared here.
      bool isEqual =
        base.Equals( other );
      return isEqual;
    }
  }
}
