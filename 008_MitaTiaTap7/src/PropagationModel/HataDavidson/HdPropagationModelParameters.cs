using System;
using System.Diagnostics.CodeAnalysis;
using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel.HataDavidson {
  /// <summary>
  /// Hd-specific model parameters.
  /// </summary>
  [ExcludeFromCodeCoverage]
  public class HdPropagationModelParameters : PropagationModelParametersBase, IHdPropagationModelParameters {
    /// <summary>
    /// Initializes a new instance of the <see cref="HdPropagationModelParameters"/> class.
    /// </summary>
    public HdPropagationModelParameters() {
      Description = "Hata/Davidson";
      Notes = string.Empty;
      CorrectionOption = HdCorrectionOption.UrbanMedium;
    }
    /// <summary>
    /// Initializes a new instance of the <see cref="HdPropagationModelParameters"/> class.
    /// </summary>
    /// <param name="hdParams">The hd params.</param>
    public HdPropagationModelParameters( IHdPropagationModelParameters hdParams )
      : base( hdParams ) {
      // The base constructor runs first, so a null argument reaches the base before this check can
      // throw.
      hdParams.ThrowIfNull();
      // CorrectionOption is the only Hd-specific field; it must be copied here and compared in
      // Equals to keep the two in step.
      this.CorrectionOption = hdParams.CorrectionOption;
    }
    IPropagationModel IPropagationModelParameters.CreatePropagationModel() {
      return CreatePropagationModel();
    }
    /// <summary>
    /// Creates an instance of the IPropagationModel implementation that corresponds to this set of model parameters.
    /// </summary>
    /// <returns>A IPropagationModel implementation.</returns>
    public HdPropagationModel CreatePropagationModel() {
      return new HdPropagationModel();
    }
    /// <summary>
    /// Gets or sets the correction option.
    /// </summary>
    /// <value>The correction option.</value>
    public HdCorrectionOption CorrectionOption { get; set; }


    /// <summary>
    /// A parameters object of another model type is never equal, even when the base fields match.
    /// </summary>
    public override bool Equals( IPropagationModelParameters other ) {
      if( other == null ) return false;
      var hdOther = other as IHdPropagationModelParameters;
      if( hdOther == null ) return false;
      else return Equals( hdOther );
    }
    public bool Equals( IHdPropagationModelParameters other ) {
      if( other == null ) return false;
      // If a new Hd-specific setting is added, it must join this comparison, or objects that
      // differ in it will compare equal.
      bool isEqual =
        base.Equals( other ) && 
        this.CorrectionOption == other.CorrectionOption;
      return isEqual;
    }
  }
}
