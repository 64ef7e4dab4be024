/*
 * Declares how an antenna is mounted: its height as both MSL and AGL values, its orientation, its
 * electrical and mechanical tilt and mechanical azimuth as _rad values, and an IsInverted flag.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Infrastructure.Antenna
{
    public interface IAntennaInstallation
    {
        double HeightMsl_m { get; }

        double HeightAgl_m { get; }

        double Orientation_rad { get; }
        
        double ElectricalTilt_rad { get; }
        
        double MechanicalTilt_rad { get; }
        
        double MechanicalAzimuth_rad { get; }

        bool IsInverted { get; }
    }        
}
