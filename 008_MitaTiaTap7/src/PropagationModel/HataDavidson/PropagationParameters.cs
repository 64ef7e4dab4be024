/*
 * Adds a settable correction option to the general propagation model parameters, chosen from five
 * area categories.
 */
namespace MitaTia.Tap7.PropagationModel.HataDavidson
{
    public enum HdCorrectionOption
    {
        UrbanLarge,
        UrbanMedium,
        Suburban,
        QuasiOpen,
        Open
    }
    public interface IHdPropagationModelParameters : IPropagationModelParameters
    {
        HdCorrectionOption CorrectionOption { get; set; }
    }
}
