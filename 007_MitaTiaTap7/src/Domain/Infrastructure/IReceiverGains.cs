/*
 * Adds a settable total gain to the itemized receiver gains.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IReceiverGains : IItemizedReceiverGains, IEquatable<IItemizedReceiverGains>, IEquatable<IReceiverGains>
   {
      double TotalGains_dB { get; set; }
   }
}
