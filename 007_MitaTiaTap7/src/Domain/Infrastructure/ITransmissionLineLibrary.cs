/*
 * A named transmission line library with a fixed Guid id and change notification.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface ITransmissionLineLibrary : IEquatable<ITransmissionLineLibrary>, INotifyPropertyChanged
   {
      Guid Id { get; }
      string Name { get; set; }
   }
}
