/*
 * Negative error codes naming the rejected input: height above average terrain or an antenna
 * height.
 */
namespace MitaTia.Tap7.PropagationModel.HataDavidson
{
    public enum HdErrorCode
    {
        HeightAboveAverageTerrain = -1,
        TxAntennaHeight = -2,
        RxAntennaHeight = -3
    }
}
