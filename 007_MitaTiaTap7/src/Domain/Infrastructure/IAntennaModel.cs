using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   /// <summary>
   /// Catalogue entry for an antenna model, giving its pattern source and frequency range.
   /// </summary>
   public interface IAntennaModel : IEquatable<IAntennaModel>, INotifyPropertyChanged
   {
      Guid Id { get; }
      Guid LibraryId { get; }
      IAntennaLibrary Library { get; }
      string Name { get; set; }
      Uri PatternFileUri { get; set; }
      string Polarization { get; set; }

      // the MajorLobeGain of the antenna which can be used when building the pattern
      double MainLobeGain { get; set; }
      string MainLobeGainUnits { get; set; }

      // operating frequency range
      double LoFrequency_MHz { get; set; }
      /// <summary>
      /// Expected to be no lower than LoFrequency_MHz.
      /// </summary>
      double HiFrequency_MHz { get; set; }

      IAntennaPattern GainPattern { get; set; }
   }
}
