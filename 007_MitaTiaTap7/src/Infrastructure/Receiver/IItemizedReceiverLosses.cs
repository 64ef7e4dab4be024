/*
 * Extends IReceiverLosses with nine named loss items, from circulator through splitter, next to
 * the inherited TotalLosses_dB. The interface does not tie the total to the items, so each
 * implementation decides how they relate.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Receiver
{
    public interface IItemizedReceiverLosses : IReceiverLosses
    {
        double Circulator_dB { get; }

        double Connector_dB { get; }
        
        double Jumper_dB { get; }

        double Line1_dB { get; }

        double Line2_dB { get; }

        double Misc1_dB { get; }

        double Misc2_dB { get; }
        
        double Radome_dB { get; }

        double Splitter_dB { get; }
    }
}
