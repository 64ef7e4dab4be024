/*
 * Declares a receiver's frequency, impedance and sensitivity as plain, non-nullable doubles.
 */
#region using
#endregion // using

namespace MitaTia.Tap7.Infrastructure.Receiver
{
    public interface IReceiver
    {
        double Frequency_MHz { get; }
        
        double Impedance_Ohm { get; }

        double Sensitivity_dBm { get; }
    }
}
