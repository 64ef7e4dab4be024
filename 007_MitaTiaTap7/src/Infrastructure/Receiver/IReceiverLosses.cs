/*
 * Declares only a total loss; IItemizedReceiverLosses adds the separate items.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Receiver
{
    public interface IReceiverLosses
    {
        double TotalLosses_dB { get; }
    }    
}
