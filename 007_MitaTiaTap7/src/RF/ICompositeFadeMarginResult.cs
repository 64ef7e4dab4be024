#region using

#endregion // using

namespace MitaTia.Tap7.RF
{
    /// <summary>
    /// Declares the link budget produced by IMicrowaveReliabilityEngine.CalculateCfm: the
    /// free-space loss, the total gains and total loss, the received signal level, and the thermal
    /// and composite fade margins. It also holds an optional required field.
    /// </summary>
    public interface ICompositeFadeMarginResult
    {
        double FreespaceLoss_dB { get; }
        
        double TotalGains_dBm { get; }
        
        double TotalLoss_dB { get; }
        
        double ReceivedSignalLevel_dBm { get; }
        
        double ThermalFadeMargin_dB { get; }
        
        double CompositeFadeMargin_dB { get; }
        
        /// <summary>
        /// Nullable, matching the nullable requiredField_dBu argument of CalculateCfm.
        /// </summary>
        double? RequiredField_dBu { get; }
    }
}
