/*
 * Declares only a total transmitter loss; IItemizedTransmitterLosses adds the separate items.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Transmitter
{
    public interface ITransmitterLosses
    {
        double TotalLosses_dB { get; }
    }
}
