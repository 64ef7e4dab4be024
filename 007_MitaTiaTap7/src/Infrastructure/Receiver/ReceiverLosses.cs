namespace MitaTia.Tap7.Infrastructure.Receiver
{
    /// <summary>
    /// This class provides a default implementation of IReceiverLosses using a single total losses property.
    /// </summary>
    public class ReceiverLosses : IReceiverLosses
    {
        #region Constructors

        public ReceiverLosses ( )
        {
            // The total loss defaults to 0 dB.
            this.TotalLosses_dB = 0.0;
        }

        public ReceiverLosses ( double totalLosses_dB )
        {
            this.TotalLosses_dB = totalLosses_dB;
        }

        #endregion
        #region Properties

        public double TotalLosses_dB
        {
            get;
            set;
        }

        #endregion
    }
}
