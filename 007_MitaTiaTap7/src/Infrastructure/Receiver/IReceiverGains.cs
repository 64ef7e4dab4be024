/*
 * Declares only a total gain; IItemizedReceiverGains adds the separate items.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Receiver
{
    public interface IReceiverGains
    {
        double TotalGains_dB { get; }
    }
}
