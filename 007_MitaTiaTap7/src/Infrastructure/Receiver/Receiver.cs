/*
 * Holds a receiver's frequency in MHz, impedance in ohms and sensitivity in dBm as plain settable
 * values.
 */
namespace MitaTia.Tap7.Infrastructure.Receiver
{
    /// <summary>
    /// This class provides the default implementation of IReceiver
    /// </summary>
    public class Receiver : IReceiver
    {
        #region Constructors

        /// <summary>
        /// All three values start at 0.0. Neither this constructor nor the three-argument one
        /// checks or converts any value.
        /// </summary>
        public Receiver ( )
        {
            this.Frequency_MHz = 0.0;
            this.Impedance_Ohm = 0.0;
            this.Sensitivity_dBm = 0.0;
        }

        public Receiver ( double freq_MHz, double impedance_Ohm, double sensitivity_dBm )
        {
            this.Frequency_MHz = freq_MHz;
            this.Impedance_Ohm = impedance_Ohm;
            this.Sensitivity_dBm = sensitivity_dBm;
        }

        #endregion
        #region Properties

        public double Frequency_MHz
        {
            get;
            set;
        }

        public double Impedance_Ohm
        {
            get;
            set;
        }

        public double Sensitivity_dBm
        {
            get;
            set;
        }

        #endregion
    }
}
