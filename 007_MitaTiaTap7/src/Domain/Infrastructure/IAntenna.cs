/*
 * Describes an equatable antenna entry: nullable id, description, major lobe gain with units,
 * required field, Erp with units, and flags marking the required field and Erp as calculated.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IAntenna: IEquatable<IAntenna>
   {
      Guid? Id { get; set; }
      string Description { get; set; }
      double? MajorLobeGain { get; set; }
      string MajorLobeGainUnits { get; set; }
      double? RequiredField_dBu { get; set; }
      bool IsRequiredFieldCalculated { get; set; }
      double? Erp { get; set; }
      string ErpUnits { get; set; }
      bool IsErpCalculated { get; set; }
   }
}
