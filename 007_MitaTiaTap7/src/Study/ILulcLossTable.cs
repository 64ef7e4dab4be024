/*
 * Looks up a loss for one byte land-use code passed as nlcdLulcCode.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface ILulcLossTable
    {
        double LookupLoss_dB(byte nlcdLulcCode);
    }
}
