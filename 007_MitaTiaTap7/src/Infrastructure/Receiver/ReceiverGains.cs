namespace MitaTia.Tap7.Infrastructure.Receiver
{
    /// <summary>
    /// This class provides a default implementation of IReceiverGains using a single total gains property.
    /// </summary>
    public class ReceiverGains : IReceiverGains
    {
        #region Constructors

        public ReceiverGains ( )
        {
            // The total gain defaults to 0 dB.
            this.TotalGains_dB = 0.0;
        }

        public ReceiverGains ( double totalGains_dB )
        {
            this.TotalGains_dB = totalGains_dB;
        }

        #endregion
        #region Properties

        public double TotalGains_dB
        {
            get;
            set;
        }

        #endregion
    }
}
