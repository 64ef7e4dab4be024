/*
 * A plain settable antenna library record that gets a fresh Guid when created.
 */
using System;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mvvm;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public class SimpleAntennaLibrary : SimplestInpcBase, IAntennaLibrary
   {
      public SimpleAntennaLibrary()
      {
         Id = Guid.NewGuid();
      }

      public Guid Id { get; set; }

      public string Name { get; set; }

      /// <summary>
      /// Equal when the other is non-null and both Id and Name match; static string.Equals compares
      /// names ordinally and treats two nulls as equal.
      /// </summary>
      public bool Equals( IAntennaLibrary other )
      {
         return other != null &&
             Id.Equals( other.Id ) &&
             string.Equals( Name, other.Name );
      }
   }
}
