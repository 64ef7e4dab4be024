using System;
using MitaTia.Tap7.Common.Utility.Extensions;


namespace MitaTia.Tap7.RF
{
    /// <summary>
    /// Elevation angle and straight-line distance between two antenna heights.
    /// </summary>
    public static class SlantPath
    {
        /// <summary>
        /// Slant path angle between antennas in relation to the
        /// horizon.
        /// 
        /// Angle of elevation of the transmit antenna (θ) and the 
        /// magnitude of the slant path (d')
        /// </summary>
        /// <param name="txMsl">Tx antenna MSL</param>
        /// <param name="rxMsl">Rx antenna MSL</param>
        /// <param name="pathLength">Path length in metres</param>
        /// <returns>(antenna angle above the horizon, slant path length in metres)</returns>
        public static Tuple<double, double> Calculate(double txMsl, double rxMsl,
            double pathLength)
        {
            double angle_deg = 90;
            double d_prime;
            double level = txMsl - rxMsl;

            // With zero or negative path length the angle stays at 90 degrees, and the distance is
            // the height difference only.
            if (pathLength > 0)
            {
                // The sign is inverted, so a transmitter above the receiver gives a negative
                // angle.
                double angle = Math.Atan(level/pathLength);

                angle *= -1; // TC301B says to do this, but does not say why
                angle_deg = angle.RadToDeg();

                d_prime = Math.Sqrt(level*level + pathLength*pathLength);
            }
            else
            {
                d_prime = Math.Abs(level);
            }

            return new Tuple<double, double>(angle_deg, d_prime);
        }
    }
}
