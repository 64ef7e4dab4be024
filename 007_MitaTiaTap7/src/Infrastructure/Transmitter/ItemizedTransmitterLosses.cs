/*
 * Keeps nine separate transmitter loss items in dB and reports their sum as the total loss. Unlike
 * the receiver version, it has a combiner item and no splitter item.
 */
namespace MitaTia.Tap7.Infrastructure.Transmitter
{
    /// <summary>
    /// This class is the default implementation of ITransmitterLosses using an itemized list of losses
    /// </summary>
    public class ItemizedTransmitterLosses : IItemizedTransmitterLosses
    {
        #region Constructors

        public ItemizedTransmitterLosses ( )
        { }

        #endregion

        #region Properties

        public double TotalLosses_dB
        {
            get
            {
                // The total is recomputed on each read from the current items, each 0.0 unless
                // set. For example, Combiner 3.0, Line1 1.5 and Jumper 0.25 give 4.75 dB. A new
                // loss property must be added to this sum to count.
                var retVal = this.Circulator_dB + this.Combiner_dB + this.Connector_dB + this.Jumper_dB + this.Line1_dB
                                                + this.Line2_dB + this.Misc1_dB + this.Misc2_dB + this.Radome_dB;
                return retVal;
            }
        }

        public double Circulator_dB
        {
            get;
            set;
        }

        public double Combiner_dB
        {
            get;
            set;
        }

        public double Connector_dB
        {
            get;
            set;
        }

        public double Jumper_dB
        {
            get;
            set;
        }

        public double Line1_dB
        {
            get;
            set;
        }

        public double Line2_dB
        {
            get;
            set;
        }

        public double Misc1_dB
        {
            get;
            set;
        }

        public double Misc2_dB
        {
            get;
            set;
        }

        public double Radome_dB
        {
            get;
            set;
        }
        #endregion
    }
}
