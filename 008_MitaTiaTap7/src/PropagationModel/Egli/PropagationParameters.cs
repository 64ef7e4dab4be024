namespace MitaTia.Tap7.PropagationModel.Egli
{
    /// <summary>
    /// Marks parameters for the Egli model, which has no values of its own.
    /// </summary>
    public interface IEgPropagationModelParameters : IPropagationModelParameters
    {
    }
}
