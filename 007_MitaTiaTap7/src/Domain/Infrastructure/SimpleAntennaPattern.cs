/*
 * A plain settable antenna pattern that holds horizontal and vertical tuple lists and one gain
 * units string.
 */
using System;
using System.Collections.Generic;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mvvm;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public class SimpleAntennaPattern : SimplestInpcBase, IAntennaPattern
   {
      /// <summary>
      /// Keeps the given lists by reference, so later edits to them show up here;
      /// PatternBasedAntenna turns a null list into an empty table.
      /// </summary>
      public SimpleAntennaPattern( IList<Tuple<double,double>> horizontalPattern, IList<Tuple<double, double>> verticalPattern, string gainUnits )
      {
         HorizontalPattern = horizontalPattern;
         VerticalPattern = verticalPattern;
         GainUnits = gainUnits;
      }

      public IList<Tuple<double, double>> HorizontalPattern { get; set; }

      public IList<Tuple<double, double>> VerticalPattern { get; set; }

      public string GainUnits { get; set; }
   }
}
