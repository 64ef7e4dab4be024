/*
 * Holds the mounting parameters of one antenna: two heights in metres, four angles in radians and
 * an inversion flag. Every property is a plain read-write value with no checks, so any caller can
 * change it after construction.
 */
namespace MitaTia.Tap7.Infrastructure.Antenna
{
    /// <summary>
    /// Provides a default implementation of IAntennaInstallation
    /// </summary>
    public class AntennaInstallation : IAntennaInstallation
    {
        #region Constructors

        /// <summary>
        /// Leaves every height and angle at 0.0 and IsInverted false, the default values of their
        /// types.
        /// </summary>
        public AntennaInstallation ( )
        {
        }

        /// <summary>
        /// All must be provided
        /// </summary>
        public AntennaInstallation
            (
                double                  heightAgl_m,
                double                  heightMsl_m,
                double                  orientation_rad,
                double                  electricalTilt_rad,
                double                  mechanicalTilt_rad,
                double                  mechanicalAzimuth_rad,
                bool                    isInverted
            )
        {
            // Values are stored as given, with no unit conversion or range check. Angles stay in
            // radians, so a 5 degree tilt must be passed as about 0.0873.
            this.HeightAgl_m = heightAgl_m;
            this.HeightMsl_m = heightMsl_m;
            this.Orientation_rad = orientation_rad;
            this.ElectricalTilt_rad = electricalTilt_rad;
            this.MechanicalTilt_rad = mechanicalTilt_rad;
            this.MechanicalAzimuth_rad = mechanicalAzimuth_rad;
            this.IsInverted = isInverted;
        }

        #endregion
        #region Properties

        public double Orientation_rad
        {
            get;
            set;
        }

        public double ElectricalTilt_rad
        {
            get;
            set;
        }

        public double MechanicalTilt_rad
        {
            get;
            set;
        }

        public double MechanicalAzimuth_rad
        {
            get;
            set;
        }

        public bool IsInverted
        {
            get;
            set;
        }

        public double HeightMsl_m
        {
            get;
            set;
        }

        public double HeightAgl_m
        {
            get;
            set;
        }

        #endregion
    }
}
