/*
 * A named antenna library with a fixed Guid id that raises property-change notifications.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IAntennaLibrary : IEquatable<IAntennaLibrary>, INotifyPropertyChanged
   {
      Guid Id { get; }
      string Name { get; set; }
   }
}
