/*
 * Plain settable antenna model record: its own id and its library's id, name, pattern file Uri,
 * polarization, main lobe gain with units, frequency range and gain pattern. The constructor
 * assigns a new Guid, which stays settable.
 */
using System;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mvvm;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public class SimplestAntennaModel : SimplestInpcBase, IAntennaModel
   {
      public SimplestAntennaModel()
      {
         Id = Guid.NewGuid();
      }

      public Guid Id { get; set; }

      public Guid LibraryId { get; set; }
      public IAntennaLibrary Library { get; set; }

      public string Name { get; set; }

      public Uri PatternFileUri { get; set; }

      public string Polarization { get; set; }

      public double MainLobeGain { get; set; }

      public string MainLobeGainUnits { get; set; }

      public double LoFrequency_MHz { get; set; }

      public double HiFrequency_MHz { get; set; }

      public IAntennaPattern GainPattern { get; set; }

      /// <summary>
      /// Equality needs a non-null other with matching Id, Name, LibraryId and MainLobeGainUnits,
      /// PatternFileUri equal through AreEqualOrBothNull, and the gain and both frequencies
      /// compared through EqualsWithTolerance. Library, Polarization and GainPattern are not
      /// compared.
      /// </summary>
      public bool Equals( IAntennaModel other )
      {
         return other != null &&
             Id.Equals( other.Id ) &&
             string.Equals( Name, other.Name ) &&
             LibraryId.Equals( other.LibraryId ) &&
             PatternFileUri.AreEqualOrBothNull( other.PatternFileUri, (x,y) => x.Equals( y ) ) &&
             MainLobeGain.EqualsWithTolerance( other.MainLobeGain, 4.94e-322 ) &&
             string.Equals( MainLobeGainUnits, other.MainLobeGainUnits ) &&
             LoFrequency_MHz.EqualsWithTolerance( other.LoFrequency_MHz, 4.94e-322 ) &&
             HiFrequency_MHz.EqualsWithTolerance( other.HiFrequency_MHz, 4.94e-322 );
      }
   }
}
