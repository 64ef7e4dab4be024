/*
 * Horizontal and vertical gain patterns as tuple lists that share one GainUnits;
 * PatternBasedAntenna keys on Item1 and converts Item2.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IAntennaPattern
   {
      IList<Tuple<double, double>> HorizontalPattern { get; set; }
      IList<Tuple<double, double>> VerticalPattern { get; set; }
      string GainUnits { get; set; }
   }
}
