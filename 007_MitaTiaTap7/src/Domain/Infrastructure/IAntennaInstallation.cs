/*
 * Describes how an antenna is mounted: height with units and a reference flag, orientation,
 * optional tilts and azimuth, inversion and polarization.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IAntennaInstallation: IEquatable<IAntennaInstallation>
   {
      double Height_m { get; }
      double Height { get; set; }
      string HeightUnits { get; set; }
      bool IsAglReferencedHeight { get; set; }
      /// <summary>
      /// Both height methods take an elevation_m argument, so the stored height can be expressed
      /// against either reference.
      /// </summary>
      double CalcHeightMsl_m( double elevation_m );
      double CalcHeightAgl_m( double elevation_m );
      double Orientation_deg { get; set; }
      double? MechanicalTilt_deg { get; set; }
      double? ElectricalTilt_deg { get; set; }
      double? MechanicalAzimuth_deg { get; set; }
      bool IsInverted { get; set; }
      string Polarization { get; set; }
   }
}
