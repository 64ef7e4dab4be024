/*
 * Mobile transmitter output power with its units, and the transmit frequency.
 */
namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IMobileTransmitter
   {
      double TxTotalPowerOutput { get; set; }
      string TxTotalPowerOutputUnits { get; set; }
      double TxFrequency_MHz { get; set; }
   }
}
