/*
 * Optional mobile receive antenna gain and required field strength.
 */
namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IMobileReceiverAntenna
   {
      double? RxAntennaGain_dBd { get; set; }
      double? RxRequiredField_dBu { get; set; }
   }
}
