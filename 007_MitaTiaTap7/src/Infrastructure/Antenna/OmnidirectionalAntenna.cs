/*
 * Treats every direction alike: both gain lookups return 0 relative gain and error code 0 whatever
 * the angles, installation or mode, and unityGain sets both axis flags.
 */
namespace MitaTia.Tap7.Infrastructure.Antenna
{
    public class OmnidirectionalAntenna : IAntenna
    {
        /// <summary>
        /// Leaves RequiredField_dBu null; only the other constructor sets it.
        /// </summary>
        public OmnidirectionalAntenna( double gain, bool unityGain)
        {
            MainLobeGain_dBd = gain;
            AzimuthUnityGain = ElevationUnityGain = unityGain;
            RequiredField_dBu = null;
        }

        public OmnidirectionalAntenna(double requiredField_dBu, double gain, bool unityGain )
        {
            MainLobeGain_dBd = gain;
            AzimuthUnityGain = ElevationUnityGain = unityGain;
            RequiredField_dBu = requiredField_dBu;
        }


        /// <summary>
        /// Stores the given gain as is; the lookups below never read it.
        /// </summary>
        public double MainLobeGain_dBd { get; private set; }
        public bool AzimuthUnityGain { get; private set; }
        public bool ElevationUnityGain { get; private set; }
        public double? RequiredField_dBu { get; private set; }



        /// <summary>
        /// relGainOnError_dBd is never used, since no error path exists.
        /// </summary>
        public double InterpolateAzimuthGain_rel_dBd(double az_deg, IAntennaInstallation antennaInstallation, double relGainOnError_dBd, out int errorCode)
        {
            errorCode = 0;
            return 0.0;
        }

        public double InterpolateElevationGainRelDbd(double az_deg, double txRxElevAngle_deg, IAntennaInstallation antennaInstallation, ElevationGainInterpolationMode mode, double relGainOnError_dBd, out int errorCode)
        {
            errorCode = 0;
            return 0.0;
        }

    }
}
