/*
 * Extends the Bullington parameters in two directions: one interface adds a minimum distance, the
 * other a minimum height, both in metres.
 */
namespace MitaTia.Tap7.PropagationModel.Bullington
{
    public interface IBuMinDistancePropagationModelParameters : IBuPropagationModelParameters
    {
        double MinimumDistance_m { get; }
    }
    public interface IBuObstaclePeaksPropagationModelParameters : IBuPropagationModelParameters
    {
        double MinimumHeight_m { get; }
    }
}
