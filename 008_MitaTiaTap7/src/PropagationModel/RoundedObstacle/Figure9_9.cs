/*
 * Blends a diffraction loss and a scatter loss into one dB value using a tabulated correction
 * indexed by their difference. Interpolate_dB subtracts the scatter loss from the diffraction
 * loss. When that difference exceeds 15 dB either way, it returns the smaller loss. Otherwise it
 * linearly interpolates a correction from two parallel 21-entry tables, which the static
 * constructor fills, and subtracts that correction from the diffraction loss.
 */
namespace MitaTia.Tap7.PropagationModel.RoundedObstacle
{
    using System;

    /// <summary>
    /// Figure 9_9.
    /// </summary>
    internal static class Figure9_9
    {
        #region Public Methods and Operators

        public static double Interpolate_dB(double a_diffraction, double a_scatter)
        {
            double r05Interpolated = 0.0d;
            double aDifference = a_diffraction - a_scatter;

            if (Math.Abs(aDifference) > 15.0d)
            {
                r05Interpolated = Math.Min(a_diffraction, a_scatter);
                return r05Interpolated;
            }

            // The table steps by 2 dB from -20 to 20, so any difference within ±15 falls in
            // exactly one half-open bracket. Example: 50 and 47 give 3, which lands in bracket
            // 2..4, so the correction is 3.7 + 1.4 * 0.5 = 4.4 and the result is 45.6.
            for (int i = 0; i < 20; i++)
            {
                if ((aDifference >= Fig9_9_A_Diff[i]) && (aDifference < Fig9_9_A_Diff[i + 1]))
                {
                    double interpolation = Fig9_9_R05[i] + (((Fig9_9_R05[i + 1] - Fig9_9_R05[i]) * (aDifference - Fig9_9_A_Diff[i]))
                                            / (Fig9_9_A_Diff[i + 1] - Fig9_9_A_Diff[i]));
                    r05Interpolated = a_diffraction - interpolation;
                }
            }

            return r05Interpolated;
        }

        #endregion

        #region Implementation

        private static readonly double[] Fig9_9_A_Diff;

        private static readonly double[] Fig9_9_R05;

        /// <summary>
        /// Initializes <see cref="Figure9_9"/>.
        /// </summary>
        static Figure9_9()
        {
            Fig9_9_A_Diff = new[]
                                {
                                    -20.0d, -18.0d, -16.0d, -14.0d, -12.0d, -10.0d, -8.0d, -6.0d, -4.0d, -2.0d, 0.0d, 2.0d,
                                    4.0d, 6.0d, 8.0d, 10.0d, 12.0d, 14.0d, 16.0d, 18.0d, 20.0d
                                };

            Fig9_9_R05 = new[]
                             {
                                 0.0d, 0.0d, 0.01d, 0.05d, 0.2d, 0.3d, 0.4d, 0.75d, 1.15d, 1.7d, 2.6d, 3.7d, 5.1d, 6.65d,
                                 8.35d, 10.1d, 12.05d, 14.0d, 16.0d, 18.0d, 20.0d
                             };
        }
        #endregion
    }
}
