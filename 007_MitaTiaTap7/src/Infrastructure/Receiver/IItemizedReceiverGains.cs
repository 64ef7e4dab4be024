/*
 * Extends IReceiverGains with two separate gain items, Gain1_dB and Gain2_dB, alongside the
 * inherited TotalGains_dB.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Receiver
{
    public interface IItemizedReceiverGains : IReceiverGains
    {
        double Gain1_dB { get; }

        double Gain2_dB { get; }        
    }
}
