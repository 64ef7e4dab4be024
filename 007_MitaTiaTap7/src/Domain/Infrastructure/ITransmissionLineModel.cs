/*
 * A named transmission line model, identified by Guid and tied to its library by both id and
 * reference.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface ITransmissionLineModel : IEquatable<ITransmissionLineModel>, INotifyPropertyChanged
   {
      Guid Id { get; }
      Guid LibraryId { get; }
      ITransmissionLineLibrary Library { get; }
      string Name { get; set; }
   }
}
