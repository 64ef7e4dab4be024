namespace MitaTia.Tap7.RF
{
    using System;
    using MitaTia.Tap7.Common.Utility;

    /// <summary>
    /// Physics/calculations for Fresnel zones
    /// </summary>
    public class FresnelZone
    {
        /// <summary>
        /// The wavelength is worked out once here, so the instance methods skip the frequency
        /// validation and conversion on each call.
        /// </summary>
        public FresnelZone(double fresnelNumber, double freq_MHz)
        {
            Validate.Require<ArgumentOutOfRangeException>(fresnelNumber > 0, "fresnelNumber must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(freq_MHz > 0, "freq_MHz must be > 0");

            FresnelNumber = fresnelNumber;
            Freq_MHz = freq_MHz;

            Wavelength_m = Wave.FrequencyToWavelength_m(freq_MHz);
        }

        public double FresnelNumber { get; private set; }
        public double Freq_MHz { get; private set; }
        public double Wavelength_m { get; private set; }

        public double RadiusByDistance(double distanceFromTx_m, double distanceFromRx_m)
        {
            return RadiusByDistanceAndWavelength_m(FresnelNumber, Wavelength_m, distanceFromTx_m, distanceFromRx_m);
        }

        public double RadiusByPath(double distanceFromPathStart_m, double pathDistance_m)
        {
            return RadiusByPathAndWavelength_m(FresnelNumber, Wavelength_m, distanceFromPathStart_m, pathDistance_m);
        }


        /// <summary>
        /// Calculates the Fresnel zone radius, in meters, at a point along the path,
        /// based on it's distance from a Tx or Rx point.
        /// </summary>
        /// <remarks>
        /// The distance from Tx and distance from Rx are usually the same
        /// because you typically want to calculate near the middle of
        /// the path where it is widest.
        /// </remarks>
        /// <param name="fresnelNumber">The fresnel number</param>
        /// <param name="wavelength_m">Wavelength in meters</param>
        /// <param name="distanceFromTx_m">The distance from tx to the point of interest.</param>
        /// <param name="distanceFromRx_m">The distance from rx to the point of interest.</param>
        /// <returns>Fresnel zone radius, in meters</returns>
        public static double RadiusByDistanceAndWavelength_m(double fresnelNumber, double wavelength_m, double distanceFromTx_m, double distanceFromRx_m)
        {
            Validate.Require<ArgumentOutOfRangeException>(fresnelNumber > 0, "fresnelNumber must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(wavelength_m > 0, "wavelength_m must be > 0");
            // Zero is allowed at either end, where the radius is 0. A negative distance throws.
            Validate.Require<ArgumentOutOfRangeException>(distanceFromTx_m >= 0, "distanceFromTx_m must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(distanceFromRx_m >= 0, "distanceFromRx_m must be > 0");

            // The total path length. If both distances are zero it would divide by zero, so that
            // case is rejected next.
            double d = distanceFromTx_m + distanceFromRx_m;

            if (Math.Abs(d - 0.0) < 1e-12)
                throw new ArgumentException();  // we didn't ThrowIfNull tx and rx because those are value types

            // r = sqrt(n·λ·d1·d2 / (d1+d2)). For example, n = 1, λ = 0.3 m and d1 = d2 = 5000 m
            // give sqrt(0.3·25e6/10000), which is about 27.4 m.
            double radius = Math.Sqrt(fresnelNumber * wavelength_m * distanceFromRx_m * distanceFromTx_m / d);
            return radius;
        }


        /// <summary>
        /// Calculates the Fresnel zone radius, in meters, at a point along the path,
        /// based on distance from path start.
        /// </summary>
        /// <param name="fresnelNumber">The fresnel number</param>
        /// <param name="wavelength_m">Wavelength in meters</param>
        /// <param name="distanceFromPathStart_m">The distance from path start to the point of interest over the entire path.</param>
        /// <param name="pathDistance_m">The length of the entire path.</param>
        /// <returns>Fresnel zone radius, in meters</returns>
        public static double RadiusByPathAndWavelength_m(double fresnelNumber, double wavelength_m, double distanceFromPathStart_m, double pathDistance_m)
        {
            Validate.Require<ArgumentOutOfRangeException>(fresnelNumber > 0, "fresnelNumber must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(wavelength_m > 0, "wavelength_m must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(distanceFromPathStart_m >= 0, "distanceFromPathStart_m must be > 0");
            // The path must be strictly positive, so the combined distance below can never be 0.
            Validate.Require<ArgumentOutOfRangeException>(pathDistance_m > 0, "pathDistance_m must be >= 0");
            Validate.Require<ArgumentOutOfRangeException>(pathDistance_m >= distanceFromPathStart_m, "pathDistance_m must be > distanceFromPathStart_m");

            // Changes to a start-and-remaining-distance split. The radius is symmetric about
            // mid-path and 0 at either end.
            double radius = RadiusByDistanceAndWavelength_m(fresnelNumber, wavelength_m, distanceFromPathStart_m, pathDistance_m - distanceFromPathStart_m);
            return radius;
        }


        /// <summary>
        /// Calculates the Fresnel zone radius, in meters, at a point along the path,
        /// based on it's distance from a Tx or Rx point.
        /// </summary>
        /// <remarks>
        /// The distance from Tx and distance from Rx should be the same
        /// because you want to calculate near the middle of the path where it is widest.
        /// </remarks>
        /// <param name="fresnelNumber">The fresnel number</param>
        /// <param name="freq_MHz">Frequency in megahertz</param>
        /// <param name="distanceFromTx_m">The distance from tx to the point of interest.</param>
        /// <param name="distanceFromRx_m">The distance from rx to the point of interest.</param>
        /// <returns>Fresnel zone radius, in meters</returns>
        public static double RadiusByDistanceAndFrequency_m(double fresnelNumber, double freq_MHz, double distanceFromTx_m, double distanceFromRx_m)
        {
            Validate.Require<ArgumentOutOfRangeException>(fresnelNumber > 0, "fresnelNumber must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(freq_MHz > 0, "freq_MHz must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(distanceFromTx_m >= 0, "distanceFromTx_m must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(distanceFromRx_m >= 0, "distanceFromRx_m must be > 0");

            // The conversion happens before the shared formula, which then validates wavelength_m
            // > 0 again.
            double wavelength_m = Wave.FrequencyToWavelength_m(freq_MHz);

            double radius = RadiusByDistanceAndWavelength_m(fresnelNumber, wavelength_m, distanceFromTx_m, distanceFromRx_m);
            return radius;
        }


        /// <summary>
        /// Calculates the Fresnel zone radius, in meters, at a point along the path,
        /// based on distance from path start.
        /// </summary>
        /// <param name="fresnelNumber">The fresnel number</param>
        /// <param name="freq_MHz">Frequency in megahertz</param>
        /// <param name="distanceFromPathStart_m">The distance from path start to the point of interest.</param>
        /// <param name="pathDistance_m">The length of the entire path.</param>
        /// <returns>Fresnel zone radius, in meters</returns>
        public static double RadiusByPathAndFrequency_m(double fresnelNumber, double freq_MHz, double distanceFromPathStart_m, double pathDistance_m)
        {
            Validate.Require<ArgumentOutOfRangeException>(fresnelNumber > 0, "fresnelNumber must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(freq_MHz > 0, "freq_MHz must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(distanceFromPathStart_m >= 0, "distanceFromPathStart_m must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(pathDistance_m > 0, "pathDistance_m must be > 0");
            Validate.Require<ArgumentOutOfRangeException>(pathDistance_m >= distanceFromPathStart_m, "pathDistance_m must be >= distanceFromPathStart_m");

            double wavelength_m = Wave.FrequencyToWavelength_m(freq_MHz);

            // Same split as RadiusByPathAndWavelength_m, with the wavelength taken from the
            // frequency.
            double radius = RadiusByDistanceAndWavelength_m(fresnelNumber, wavelength_m, distanceFromPathStart_m, pathDistance_m - distanceFromPathStart_m);
            return radius;
        }
    }
}
