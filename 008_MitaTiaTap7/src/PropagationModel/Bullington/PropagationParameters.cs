namespace MitaTia.Tap7.PropagationModel.Bullington
{
    /// <summary>
    /// Marks parameters that every Bullington variant accepts; the curvature is their only value.
    /// </summary>
    public interface IBuPropagationModelParameters : IPropagationModelParameters
    {
    }
}
