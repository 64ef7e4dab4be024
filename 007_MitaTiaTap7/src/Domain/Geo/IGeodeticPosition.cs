/*
 * Describes an equatable position: EPSG code, X and Y coordinates, a geographic flag, and an
 * elevation with its units, a read-only Elevation_m form and a manual flag.
 */
using System;

namespace MitaTia.Tap7.Domain.Geo
{
   public interface IGeodeticPosition : IEquatable<IGeodeticPosition>
   {
      int Epsg { get; set; }

      double XCoordinate { get; set; }
      double YCoordinate { get; set; }
      bool IsGeographic { get; set; }

      double? Elevation_m { get; }
      double? Elevation { get; set; }
      string ElevationUnits { get; set; }
      bool IsManualElevation { get; set; }
   }
}
