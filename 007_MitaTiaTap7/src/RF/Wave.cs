using System;

namespace MitaTia.Tap7.RF
{
    public static class Wave
    {
        /// <summary>
        /// Speed of light metres per second
        /// </summary>
        public static double SpeedOfLight_mps = 299792458;

        /// <summary>
        /// λ = c/f
        /// </summary>
        /// <param name="freq_MHz">frequency in MHz</param>
        /// <returns>wavelength in metres</returns>
        public static double FrequencyToWavelength_m(double freq_MHz)
        {
            // Frequencies within 1e-12 of zero are rejected, because the wavelength would be
            // infinite.
            if (Math.Abs(freq_MHz - 0) < 1E-12)
                throw new ArgumentException();

            // The 1E-6 scales MHz to Hz, e.g. 1000 MHz gives about 0.2998 m.
            double meters = SpeedOfLight_mps*1E-6/freq_MHz;

            return meters;
        }


    }
}
