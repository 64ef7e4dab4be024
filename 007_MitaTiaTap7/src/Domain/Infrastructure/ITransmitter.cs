/*
 * Describes a transmitter's power output with its unit string, main and optional diversity
 * frequency, losses, antenna and antenna installation, all settable, with equality against other
 * transmitters.
 */
using System;
using System.Xml.Serialization;
using MitaTia.Tap7.Domain.Infrastructure;

namespace MitaTia.Tap7.Domain.Infrastructure
{
    public interface ITransmitter : IEquatable<ITransmitter>
    {
          double TotalPowerOutput { get; set; }
          string TotalPowerOutputUnits { get; set; }

          double Frequency_MHz { get; set; }
          /// <summary>
          /// Nullable, so it is null when no diversity frequency is set.
          /// </summary>
          double? DiversityFrequency_MHz { get; set; }

          ITransmitterLosses Losses { get; set; }

          IAntenna Antenna { get; set; }

          IAntennaInstallation AntennaInstallation { get; set; }
    }
}
