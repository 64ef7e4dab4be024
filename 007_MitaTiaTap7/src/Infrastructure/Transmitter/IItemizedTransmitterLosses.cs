/*
 * Extends ITransmitterLosses with nine named loss items, including a combiner term where the
 * receive side has a splitter. The inherited TotalLosses_dB is not tied to these items by the
 * interface.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Transmitter
{
    public interface IItemizedTransmitterLosses : ITransmitterLosses
    {
        double Circulator_dB { get; }

        double Combiner_dB { get; }

        double Connector_dB { get; }
        
        double Jumper_dB { get; }

        double Line1_dB { get; }

        double Line2_dB { get; }

        double Misc1_dB { get; }

        double Misc2_dB { get; }
        
        double Radome_dB { get; }
    }
}
