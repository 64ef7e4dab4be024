/*
 * Itemized optional mobile receiver losses (connector, body, building, vehicle, two misc) and one
 * line, with a read-only total.
 */
namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IMobileReceiverLosses
   {
      double RxTotalLosses_dB { get; }
      double? RxConnectorLoss_dB { get; set; }
      double? RxBodyLoss_dB { get; set; }
      double? RxBuildingLoss_dB { get; set; }
      double? RxVehicleLoss_dB { get; set; }
      double? RxMisc1Loss_dB { get; set; }
      double? RxMisc2Loss_dB { get; set; }
      ILine RxLine1 { get; set; }
   }
}
