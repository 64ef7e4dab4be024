/*
 * A read-only gain total beside one settable optional gain item.
 */
namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IMobileReceiverGains
   {
      double RxTotalGains_dB { get; }
      double? RxGain1_dB { get; set; }
   }
}
