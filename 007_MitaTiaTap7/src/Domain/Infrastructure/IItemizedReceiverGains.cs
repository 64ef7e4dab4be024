/*
 * Two optional receiver gain items in dB, compared by equality.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IItemizedReceiverGains: IEquatable<IItemizedReceiverGains>
   {
      double? Gain1_dB { get; set; }
      double? Gain2_dB { get; set; }
   }
}
