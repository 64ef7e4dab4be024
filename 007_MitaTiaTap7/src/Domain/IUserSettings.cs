using System;
using System.ComponentModel;
using MitaTia.Tap7.Common.Units;

namespace MitaTia.Tap7.Domain
{
   /// <summary>
   /// All best guess values.
   /// </summary>
   public interface IUserSettings : ISettings, INotifyPropertyChanged
   {
      // Elevation
      Guid? ElevationPortfolioId { get; set; }     // The default elevation portfolio id.
      /// <summary>
      /// Name of the elevation interpolator to use; DefaultElevationInterpolator holds the
      /// fallback.
      /// </summary>
      string ElevationInterpolator { get; set; }
      string DefaultElevationInterpolator { get; set; }
      double ElevationNodataValue_m { get; set; }


      // LandUse
      Guid? LandUsePortfolioId { get; set; }    // The default land use portfolio id.

      // Units
      string ShortLengthUnits { get; set; }
      /// <summary>
      /// Unit names are stored as strings and must match the names the unit converters accept.
      /// </summary>
      string LongLengthUnits { get; set; }
      string GainUnits { get; set; }
      string PowerUnits { get; set; }
      string SignalStrengthUnits { get; set; }
      AngleFormat AngleFormatting { get; set; }

      // Propagation
      string DefaultPropagationModelName { get; set; }

      /// <summary>
      /// Overload that merges only user settings.
      /// </summary>
      void MergeSettings( IUserSettings newSettings );
   }
}
