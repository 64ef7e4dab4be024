/*
 * Adds a loss mode and an obstacle resolution in metres to the model parameters. TapDefault
 * aliases Figure9_9, the zero value.
 */
namespace MitaTia.Tap7.PropagationModel.RoundedObstacle
{
    public enum RoLossMode
    {
        Figure9_9,
        Diffraction,
        Scatter,
        Minimum,
        Maximum,
        TapDefault = Figure9_9
    }

    public interface IRoPropagationModelParameters : IPropagationModelParameters
    {
        RoLossMode LossMode { get; set; }
        double ObstacleResolution_m { get; set; }
    }
}
