/*
 * Optional connector loss and two misc transmitter losses, plus one line, with a read-only total.
 */
namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IMobileTransmitterLosses
   {
      double TxTotalLosses_dB { get; }
      double? TxConnectorLoss_dB { get; set; }
      double? TxMisc1Loss_dB { get; set; }
      double? TxMisc2Loss_dB { get; set; }
      ILine TxLine1 { get; set; }
   }
}
