/*
 * Negative error codes naming the rejected input: path length or either antenna height.
 */
namespace MitaTia.Tap7.PropagationModel.Egli
{
    public enum EgErrorCode
    {
        PathLength = -1,
        TxAntennaHeight = -2,
        RxAntennaHeight = -3
    }
}
