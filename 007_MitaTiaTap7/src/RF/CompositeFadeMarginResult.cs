/*
 * Holds the outputs of a composite fade margin calculation as values fixed after construction:
 * free-space loss, total gains and losses, received signal level, and the thermal and composite
 * fade margins.
 */
namespace MitaTia.Tap7.RF
{
    internal class CompositeFadeMarginResult : ICompositeFadeMarginResult
    {
        /// <summary>
        /// Used when no required field strength applies; it leaves RequiredField_dBu null, so
        /// readers must check HasValue before using it.
        /// </summary>
        public CompositeFadeMarginResult(double freespaceLoss_dB, double totalGains_dBm, double totalLoss_dB, double rsl_dBm, double tfm_dB, double cfm_dB)
        {
            this.FreespaceLoss_dB = freespaceLoss_dB;
            this.TotalGains_dBm = totalGains_dBm;
            this.TotalLoss_dB = totalLoss_dB;
            this.ReceivedSignalLevel_dBm = rsl_dBm;
            this.ThermalFadeMargin_dB = tfm_dB;
            this.CompositeFadeMargin_dB = cfm_dB;
            this.RequiredField_dBu = null;
        }


        /// <summary>
        /// Same as the other constructor, but it also records a required field strength, which may
        /// itself be passed as null.
        /// </summary>
        public CompositeFadeMarginResult(double? requiredField_dBu, double freespaceLoss_dB, double totalGains_dBm, double totalLoss_dB, double rsl_dBm, double tfm_dB, double cfm_dB)
        {
            this.FreespaceLoss_dB = freespaceLoss_dB;
            this.TotalGains_dBm = totalGains_dBm;
            this.TotalLoss_dB = totalLoss_dB;
            this.ReceivedSignalLevel_dBm = rsl_dBm;
            this.ThermalFadeMargin_dB = tfm_dB;
            this.CompositeFadeMargin_dB = cfm_dB;
            this.RequiredField_dBu = requiredField_dBu;
        }

        public double FreespaceLoss_dB { get; private set; }
        public double TotalGains_dBm { get; private set; }
        public double TotalLoss_dB { get; private set; }
        public double ReceivedSignalLevel_dBm { get; private set; }
        public double ThermalFadeMargin_dB { get; private set; }
        public double CompositeFadeMargin_dB { get; private set; }
        /// <summary>
        /// Nullable, unlike the other values; null means no required field strength was supplied.
        /// </summary>
        public double? RequiredField_dBu { get; private set; }
    }
}
