/*
 * Declares three fade margins for digital receivers. Each one is nullable, so a receiver may leave
 * any of them unset.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Receiver
{
    public interface IReceiverDigitialSpecifications
    {
        double? DispersiveFadeMargin_dB { get; }

        double? AdjacentChannelInterferenceFadeMargin_dB { get; }

        double? ExternalInterferenceFadeMargin_dB { get; }
    }
}
