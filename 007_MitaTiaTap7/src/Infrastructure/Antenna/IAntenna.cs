/*
 * Declares an antenna gain model: a main lobe gain, unity-gain flags for azimuth and elevation,
 * and an optional required field. It also interpolates relative gain by azimuth, and by azimuth
 * with an elevation angle, using an IAntennaInstallation.
 */
#region using
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Infrastructure.Transmitter;
#endregion // using

namespace MitaTia.Tap7.Infrastructure.Antenna
{
    /// <summary>
    /// Chooses how elevation gain is interpolated; Default is first and is therefore the zero
    /// value.
    /// </summary>
    public enum ElevationGainInterpolationMode
    {
        Default,
        MajorLobe,
        HorizontalPlane
    }

    public interface IAntenna
    {        
        double MainLobeGain_dBd { get; }

        bool AzimuthUnityGain { get; }

        bool ElevationUnityGain { get; }

        /// <summary>
        /// RequiredField_dBu is nullable, so an antenna may carry no required field.
        /// </summary>
        double? RequiredField_dBu { get; }

        /// <summary>
        /// Both interpolation methods take a caller-supplied relGainOnError_dBd and set an out
        /// errorCode, so every call site must declare an int to receive that code.
        /// </summary>
        double InterpolateAzimuthGain_rel_dBd(double az_deg, IAntennaInstallation antennaInstallation, double relGainOnError_dBd, out int errorCode);

        /// <summary>
        /// Unlike the azimuth method, this one also takes a txRxElevAngle_deg and an
        /// ElevationGainInterpolationMode.
        /// </summary>
        double InterpolateElevationGainRelDbd(double az_deg, double txRxElevAngle_deg, IAntennaInstallation antennaInstallation, ElevationGainInterpolationMode mode, double relGainOnError_dBd, out int errorCode);
    }
}
