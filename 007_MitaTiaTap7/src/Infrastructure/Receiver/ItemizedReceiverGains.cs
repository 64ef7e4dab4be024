/*
 * Keeps two separate receiver gains in dB and exposes their sum as the total gain.
 */
namespace MitaTia.Tap7.Infrastructure.Receiver
{
    /// <summary>
    /// This class is the default implementation of IReceiverGains
    /// </summary>
    public class ItemizedReceiverGains : IItemizedReceiverGains
    {
        #region Constructors

        public ItemizedReceiverGains ( )
        { }

        #endregion

        #region Properties

        public double Gain1_dB
        {
            get;
            set;
        }

        public double Gain2_dB
        {
            get;
            set;
        }

        public double TotalGains_dB
        {
            get
            {
                // The sum is computed on every read, so it follows later changes; gains of 3.0 and
                // 2.5 dB give 5.5 dB.
                var retVal = this.Gain1_dB + this.Gain2_dB;
                return retVal;
            }
        }

        #endregion
    }
}
