/*
 * Common descriptive record: nullable id, name, description text, engineer, created and modified
 * timestamps, and a tags string.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IDescription: IEquatable<IDescription>
   {
      Guid? Id { get; set; }
      string Name { get; set; }
      string Descr { get; set; }
      string Engineer { get; set; }
      DateTime Created { get; set; }
      DateTime LastModified { get; set; }
      string Tags { get; set; }
   }
}
