/*
 * One frequency point of a line model's loss rate per 100 m, with optional max power and velocity;
 * TransmissionLineSpecificationTable interpolates between such points.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Infrastructure
{
public interface ITransmissionLineSpecification : IEquatable<ITransmissionLineSpecification>, INotifyPropertyChanged
   {
      int Id { get; }
      Guid ModelId { get; }
      double Frequency_MHz { get; set; }
      double LossRateDbPer100M { get; set; }
      double? MaxPower_kw { get; set; }
      double? PropagationVelocity_pct { get; set; }
   }
}
