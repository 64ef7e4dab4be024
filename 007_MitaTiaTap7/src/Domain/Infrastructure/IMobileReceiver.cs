/*
 * Mobile receiver basics: frequency, impedance, and an optional sensitivity with its units.
 */
namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IMobileReceiver
   {
      double RxFrequency_MHz { get; set; }
      double RxImpedance_Ohms { get; set; }
      double? RxSensitivity { get; set; }
      string RxSensitivityUnits { get; set; }
   }
}
