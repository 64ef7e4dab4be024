/*
 * One transmission line run: optional id, description and loss, plus a length with units and a
 * read-only Length_m.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface ILine : IEquatable<ILine>
   {
      Guid? Id { get; set; }
      string Description { get; set; }
      double? Loss_dB { get; set; }
      double Length_m { get; }
      double? Length { get; set; }
      string LengthUnits { get; set; }
   }
}
