/*
 * Adds a settable total loss to the itemized receiver losses.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IReceiverLosses : IItemizedReceiverLosses, IEquatable<IItemizedReceiverLosses>, IEquatable<IReceiverLosses>
   {
      double TotalLosses_dB { get; set; }
   }
}
