/*
 * Holds a transmitter's frequency in MHz, ERP in dBm and an optional diversity frequency. The
 * three constructors differ only in which values they set, and a null DiversityFrequency_MHz marks
 * a transmitter without diversity.
 */
namespace MitaTia.Tap7.Infrastructure.Transmitter
{
    /// <summary>
    /// This class is the implementations of ITransmitter
    /// </summary>
    public class Transmitter : ITransmitter
    {
        #region Constructors

        public Transmitter ( )
        {
            // Frequency and ERP start at 0.0 and no diversity frequency is set.
            this.TxFrequency_MHz = 0.0;
            this.TxErp_dBm = 0.0;
            this.DiversityFrequency_MHz = null;
        }

        /// <summary>
        /// Constructor for a non-diversity transmitter
        /// </summary>
        public Transmitter ( double txFreq_MHz, double txErp_dBm )
        {
            this.TxFrequency_MHz = txFreq_MHz;
            this.TxErp_dBm = txErp_dBm;
            this.DiversityFrequency_MHz = null;
        }

        /// <summary>
        /// Full constructor
        /// </summary>
        public Transmitter ( double txFreq_MHz, double txErp_dBm, double diversityFrequency_MHz )
        {
            // Setting a diversity frequency here makes DiversityFrequency_MHz non-null, which is
            // what separates this case from the two-argument constructor.
            this.TxFrequency_MHz = txFreq_MHz;
            this.TxErp_dBm = txErp_dBm;
            this.DiversityFrequency_MHz = diversityFrequency_MHz;
        }
        #endregion

        #region Properties

        public double TxFrequency_MHz
        {
            get;
            set;
        }

        public double TxErp_dBm
        {
            get;
            set;
        }

        public double? DiversityFrequency_MHz
        {
            get;
            set;
        }

        #endregion
    }
}
