/*
 * Declares a transmitter's frequency and ERP; DiversityFrequency_MHz is nullable, so it may be
 * absent.
 */
#region using
#endregion // using

namespace MitaTia.Tap7.Infrastructure.Transmitter
{
    public interface ITransmitter
    {
        double TxFrequency_MHz { get; }
        
        double TxErp_dBm { get; }
        
        double? DiversityFrequency_MHz { get; }
    }
}
