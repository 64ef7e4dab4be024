/*
 * A fixed receiver: optional frequency, impedance, and sensitivity with units. It then has two
 * parallel chains, primary and diversity, each with its own losses, antenna, installation and
 * gains, plus one set of digital specifications.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IReceiver : IEquatable<IReceiver>
   {
      double? Frequency_MHz { get; set; }
      double? Impedance_Ohms { get; set; }
      double? Sensitivity { get; set; }
      string SensitivityUnits { get; set; }
      IReceiverLosses PrimaryLosses { get; set; }
      IAntenna PrimaryAntenna { get; set; }
      IAntennaInstallation PrimaryAntennaInstallation { get; set; }
      IReceiverGains PrimaryGains { get; set; }
      IReceiverLosses DiversityLosses { get; set; }
      IAntenna DiversityAntenna { get; set; }
      IAntennaInstallation DiversityAntennaInstallation { get; set; }
      IReceiverGains DiversityGains { get; set; }
      IReceiverDigitialSpecifications DigitalSpecs { get; set; }
   }
}
