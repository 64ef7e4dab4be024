/*
 * Looks up a transmission line loss rate for any frequency from a set of specifications. The set
 * is copied and sorted by frequency once, and each lookup either clamps to the end entries or
 * linearly interpolates between the two neighbouring entries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public sealed class TransmissionLineSpecificationTable
   {
      private readonly IList<ITransmissionLineSpecification> _specs;
      private readonly TransmissionLineSpecificationFrequencyComparer _comparer = new TransmissionLineSpecificationFrequencyComparer();

      public TransmissionLineSpecificationTable( IEnumerable<ITransmissionLineSpecification> specs )
      {
         specs.ThrowIfNull();
         // ToList copies the input, so sorting never reorders the caller's collection; List.Sort
         // is unstable, so entries with equal frequencies keep no fixed order.
         var speclist = specs.ToList();
         speclist.Sort( _comparer );
         _specs = speclist;
      }

      /// <summary>
      /// At or below the lowest frequency, this returns that entry's rate, and at or above the
      /// highest it returns the last entry's rate; an empty table throws on the first index.
      /// </summary>
      public double GetLineLossRateDbPer100M( double freq_MHz )
      {
         if ( freq_MHz <= _specs[0].Frequency_MHz )
            return _specs[0].LossRateDbPer100M;

         var lastIndex = _specs.Count - 1;
         if ( freq_MHz >= _specs[lastIndex].Frequency_MHz )
            return _specs[lastIndex].LossRateDbPer100M;

         // find the index where freq lies between 
         int index = 0;
         for ( ; index < _specs.Count; index++ )
         {
            if ( freq_MHz < _specs[index].Frequency_MHz )
            {
               break;
            }
         }
         if ( index == 0 )
            return _specs[0].LossRateDbPer100M;

         // Interpolate
         var i1 = index - 1;
         var delta_freq = _specs[index].Frequency_MHz - _specs[i1].Frequency_MHz;
         if ( Math.Abs( delta_freq ) < 4.94e-322 )
            return _specs[index].LossRateDbPer100M;
         var delta_loss = _specs[index].LossRateDbPer100M - _specs[i1].LossRateDbPer100M;
         // Example: with entries of 100 MHz at 2.0 and 200 MHz at 4.0, a freq of 150 gives index
         // 1, delta_freq 100 and delta_loss 2.0, so 2.0 + 50 * 2.0 / 100 = 3.0.
         var loss_dbPer100M = _specs[i1].LossRateDbPer100M + ( ( freq_MHz - _specs[i1].Frequency_MHz ) * delta_loss / delta_freq );
         return loss_dbPer100M;
      }

      private class TransmissionLineSpecificationFrequencyComparer : IComparer<ITransmissionLineSpecification>
      {
         public int Compare( ITransmissionLineSpecification x, ITransmissionLineSpecification y )
         {
            return x.Frequency_MHz.CompareTo( y.Frequency_MHz );
         }
      }
   }
}
