/*
 * Optional dB figures for a digital receiver: adjacent-channel, dispersive and external
 * interference fade margins, plus carrier-to-interference and threshold-to-interference ratios.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IReceiverDigitialSpecifications : IEquatable<IReceiverDigitialSpecifications>
   {
      double? AdjacentChannelInterferenceFadeMargin_dB { get; set; }
      double? CarrierToInterferenceRatio_dB { get; set; }
      double? DispersiveFadeMargin_dB { get; set; }
      double? ExternalInterferenceFadeMargin_dB { get; set; }
      double? ThresholdToInterferenceRatio_dB { get; set; }
   }
}
