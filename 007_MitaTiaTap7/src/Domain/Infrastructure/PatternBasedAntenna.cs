using System;
using System.Collections.Generic;
using NLog;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Mvvm;

namespace MitaTia.Tap7.Domain.Infrastructure
{
/// <summary>
/// Wraps a single gain pattern as an IAntenna by converting it once to dBd and delegating every
/// query to a Tap6TableBasedAntenna built in the constructor.
/// </summary>
public class PatternBasedAntenna : SimplestInpcBase, MitaTia.Tap7.Infrastructure.Antenna.IAntenna
   {
      private readonly double _majorLobeGain;
      private readonly string _majorLobeGainUnits;
      private readonly IAntennaPattern _pattern;
      private readonly Tap6TableBasedAntenna _tap6TableBasedAntenna;

      /// <summary>
      /// Throws when pattern is null or the major lobe gain cannot be converted to dBd; a pattern
      /// point whose gain cannot be converted is logged and left out of the table.
      /// </summary>
      public PatternBasedAntenna( double requiredField_dBu, double majorLobeGain, string majorLobeGainUnits, IAntennaPattern pattern )
      {
         pattern.ThrowIfNull();
         _majorLobeGain = majorLobeGain;
         _majorLobeGainUnits = majorLobeGainUnits;
         _pattern = pattern;

         // since we are given a single pattern, just convert it to dBd for use in the Tap6 style antenna

         // gain
         var conversionResult = AntennaGain.ConvertGain( majorLobeGain, majorLobeGainUnits, "dBd" );
         // Item2 is the success flag and Item3 the error text; Item1 is used below only when Item2
         // is true.
         if ( !conversionResult.Item2 )
         {
            var message = string.Format( "Error converting antenna pattern major lobe gain to dBd. Gain = {0} {1}, error '{2}'", majorLobeGain, majorLobeGainUnits, conversionResult.Item3 );
            LogManager.GetCurrentClassLogger().Error( message );
            throw new ArgumentException( message, "majorLobeGainUnits" );
         }

         // patterns
         var azPattern = ConvertPattern( pattern.HorizontalPattern, pattern.GainUnits );
         // Both planes are converted with the pattern's single GainUnits value, so mixed units
         // within one pattern are not supported.
         var elPattern = ConvertPattern( pattern.VerticalPattern, pattern.GainUnits );

         // The Tap6 antenna receives only dBd values; the original gain and units are kept in
         // fields but not used by any shown member.
         _tap6TableBasedAntenna = new Tap6TableBasedAntenna( requiredField_dBu, conversionResult.Item1, azPattern, elPattern );

      }

      /// <summary>
      /// Builds a table keyed by the angle in Item1 and sorted by it, with each Item2 gain
      /// converted to dBd; points that fail conversion are skipped, and a null pattern yields an
      /// empty table.
      /// </summary>
      private Table<double, double> ConvertPattern( IList<Tuple<double, double>> pattern, string gainUnits )
      {
         Logger logger = LogManager.GetCurrentClassLogger();

         // Antenna needs to be modeled as dBd, make a new table of dBd values
         var sortedDictionary = new SortedDictionary<double, double>();
         if ( pattern != null )
         {
            foreach ( var tuple in pattern )
            {
               var gainConversionResult = AntennaGain.ConvertGain( tuple.Item2, gainUnits, "dBd" );
               if ( !gainConversionResult.Item2 )
               {
                  logger.Error( "Error converting antenna pattern gain to dBd. Az = {0}, Gain = {1} {2}, error '{3}'", tuple.Item1, tuple.Item2, gainUnits, gainConversionResult.Item3 );
                  continue;
               }
               // SortedDictionary.Add throws ArgumentException on a repeated angle, so duplicate
               // angles in a pattern make construction fail.
               sortedDictionary.Add( tuple.Item1, gainConversionResult.Item1 );
            }
         }
         var table = new Table<double, double>( sortedDictionary );
         return table;
      }

      public bool AzimuthUnityGain { get { return _tap6TableBasedAntenna.AzimuthUnityGain; } }

      public bool ElevationUnityGain { get { return _tap6TableBasedAntenna.ElevationUnityGain; } }

      public double MainLobeGain_dBd { get { return _tap6TableBasedAntenna.MainLobeGain_dBd; } }

      public double? RequiredField_dBu { get { return _tap6TableBasedAntenna.RequiredField_dBu; } }

      public double InterpolateAzimuthGain_rel_dBd( double az_deg, MitaTia.Tap7.Infrastructure.Antenna.IAntennaInstallation antennaInstallation, double relGainOnError_dBd, out int errorCode )
      {
         return _tap6TableBasedAntenna.InterpolateAzimuthGain_rel_dBd( az_deg, antennaInstallation, relGainOnError_dBd, out errorCode );
      }

      public double InterpolateElevationGainRelDbd( double az_deg, double txRxElevAngle_deg, MitaTia.Tap7.Infrastructure.Antenna.IAntennaInstallation antennaInstallation,
                                                    ElevationGainInterpolationMode mode, double relGainOnError_dBd, out int errorCode )
      {
         return _tap6TableBasedAntenna.InterpolateElevationGainRelDbd( az_deg, txRxElevAngle_deg, antennaInstallation, mode, relGainOnError_dBd, out errorCode );
      }
   }
}
