/*
 * Holds three optional fade margins in dB for a digital receiver. Each is nullable, so an unset
 * margin stays distinct from a margin of 0 dB.
 */
namespace MitaTia.Tap7.Infrastructure.Receiver
{
    /// <summary>
    /// This class is the default implementation of IReceiverDigitialSpecifications
    /// </summary>
    public class ReceiverDigitalSpecifications : IReceiverDigitialSpecifications
    {
        #region Constructors

        public ReceiverDigitalSpecifications ( )
        {
            // Null marks a margin as not given; these assignments only restate the default of
            // double?.
            this.DispersiveFadeMargin_dB                    = null;
            this.AdjacentChannelInterferenceFadeMargin_dB   = null;
            this.ExternalInterferenceFadeMargin_dB          = null;
        }

        #endregion

        #region Properties

        public double? DispersiveFadeMargin_dB
        {
            get;
            set;
        }

        public double? AdjacentChannelInterferenceFadeMargin_dB
        {
            get;
            set;
        }

        public double? ExternalInterferenceFadeMargin_dB
        {
            get;
            set;
        }      
    
        #endregion
    }
}
