using System.Globalization;
using System.Text;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel
{
    /// <summary>
    /// This class provides the Freespace Field component of Signal Level Prediction
    /// </summary>
    public class FreespaceResult : IFreespaceResult, ICsv
    {
        #region Constructors

            /// <summary>
            /// No properties are set, so every value starts at 0.0 until the calculation fills it
            /// in.
            /// </summary>
            public FreespaceResult ( ) { }

        #endregion

        #region Properties

            /// <summary>
            /// Antenna gain in the azimuth plane used to calculate the Freespace Field
            /// </summary>
            public double AzimuthAntennaGain_dBd
            {
                get;
                set;
            }

            /// <summary>
            /// Azimuth ERP used to calculate the Freespace Field
            /// </summary>
            public double AzimuthErp_dBm
            {
                get;
                set;
            }

            /// <summary>
            /// Antenna gain in the azimuth and elevation plane used to calculate the Freespace Field
            /// </summary>
            public double AzElAntennGain_dBd
            {
                get;
                set;
            }

            /// <summary>
            /// Azimuth and elevation ERP used to calculate the Freespace Field
            /// </summary>
            public double AzElErp_dBm
            {
                get;
                set;
            }

            /// <summary>
            /// Calculated Freespace Field
            /// </summary>
            public double FreespaceField_dBu
            {
                get;
                set;
            }

        #endregion

        #region IFreespaceResult Members

        /// <summary>
        /// The column order here must match the argument order in GetCsv, or exported values land
        /// under the wrong heading.
        /// </summary>
        private const string CsvHeader = "Az Ant Gain (dBd), Az ERP (dBm), Az/El Ant Gain (dBd), Az/El ERP (dBm), Freespace Field (dBu)";

        #endregion

        #region ICsv Members

        /// <summary>
        /// Generate comma-separated-value string representation of this object
        /// </summary>
        /// <remarks>
        /// Does not have a trailing comma, but one is implied before the next line of the export
        /// </remarks>
        public string GetCsv ( )
        {
            // InvariantCulture keeps the decimal point as '.', so a comma-decimal locale cannot
            // split one number into two CSV columns. For example, 3.5 stays "3.5" and never
            // becomes "3,5".
            var sb = new StringBuilder ( );
            sb.AppendFormat (
                System.Globalization.CultureInfo.InvariantCulture,
                "{0}, {1}, {2}, {3}, {4}",
                AzimuthAntennaGain_dBd,
                AzimuthErp_dBm,
                AzElAntennGain_dBd,
                AzElErp_dBm,
                FreespaceField_dBu
            );

            return sb.ToString ( );
        }

        /// <summary>
        /// Get the comma-separated-value header of the columns written by GetCsv
        /// </summary>
        public string GetCsvHeader ( )
        {
            return CsvHeader;
        }

        #endregion


        /// <summary>
        /// This also uses InvariantCulture, so log and debug text reads the same on every machine
        /// locale.
        /// </summary>
        public override string ToString()
        {
            var sb = new StringBuilder();
            sb.AppendFormat( 
                System.Globalization.CultureInfo.InvariantCulture,
                "FreespaceResult: AzGain={0}, AzErp={1}, AzElGain={2}, AzElErp={3}, Field={4}",
                this.AzimuthAntennaGain_dBd,
                this.AzimuthErp_dBm,
                this.AzElAntennGain_dBd,
                this.AzElErp_dBm,
                this.FreespaceField_dBu );
            return sb.ToString();
        }       
    }
}
