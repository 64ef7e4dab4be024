namespace MitaTia.Tap7.Infrastructure.Transmitter
{
    /// <summary>
    /// This class provides a default implementation of ITransmitterLosses using a single total losses property.
    /// </summary>
    public class TransmitterLosses : ITransmitterLosses
    {
        #region Constructors

        public TransmitterLosses ( )
        {
            // Unlike the itemized form, this total is stored directly rather than summed from
            // items.
            this.TotalLosses_dB = 0.0;
        }

        public TransmitterLosses ( double totalLosses )
        {
            this.TotalLosses_dB = totalLosses;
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
