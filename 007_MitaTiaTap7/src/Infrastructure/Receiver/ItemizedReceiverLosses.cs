/*
 * Keeps nine separate receiver loss items in dB and reports their sum as the total loss. The total
 * is not stored; each read of TotalLosses_dB adds up the current items.
 */
namespace MitaTia.Tap7.Infrastructure.Receiver

{
    /// <summary>
    /// This class is the default implementation of IReceiverLosses using an itemized list of losses
    /// </summary>
    public class ItemizedReceiverLosses : IItemizedReceiverLosses
    {
        #region Constructors

        public ItemizedReceiverLosses ( )
        { }

        #endregion

        #region Properties

        public double TotalLosses_dB
        {
            get
            {
                // Plain dB addition of all nine items, each 0.0 unless set. For example, Line1
                // 2.0, Connector 0.5 and Radome 1.0 give 3.5 dB. A new loss property must also be
                // added here, or it is left out of the total.
                var retVal = this.Circulator_dB + this.Connector_dB + this.Jumper_dB + this.Line1_dB
                                                + this.Line2_dB + this.Misc1_dB + this.Misc2_dB + this.Radome_dB + this.Splitter_dB;
                return retVal;
            }
        }

        public double Circulator_dB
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

        public double Splitter_dB
        {
            get;
            set;
        }
        
        #endregion
    }
}
