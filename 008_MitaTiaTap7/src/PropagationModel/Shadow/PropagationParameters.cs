namespace MitaTia.Tap7.PropagationModel.Shadow
{
    /// <summary>
    /// Marks parameters for the Shadow model (smallest first Fresnel zone clearance).
    /// </summary>
    public interface IShPropagationModelParameters : IPropagationModelParameters
    {
    }

    /// <summary>
    /// Marks parameters for the Shadow fixed-angle model.
    /// </summary>
    public interface ISfPropagationModelParameters : IPropagationModelParameters
    {
    }
}
