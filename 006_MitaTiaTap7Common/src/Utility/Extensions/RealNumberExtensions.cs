namespace MitaTia.Tap7.Common.Utility.Extensions
{
    /// <summary>
    /// Comparison and angle conversion helpers for doubles.
    /// </summary>
    public static class RealNumberExtensions
    {
        /// <summary>Tolerance used when a caller gives none.</summary>
        public const double DefaultTolerance = 1e-9;

        /// <summary>True when the two values differ by no more than <paramref name="tolerance"/>; NaN equals nothing.</summary>
        public static bool EqualsWithTolerance(this double lhs, double rhs, double tolerance = DefaultTolerance)
        {
            return System.Math.Abs(lhs - rhs) <= tolerance;
        }

        public static double DegToRad(this double deg)
        {
            return deg * System.Math.PI / 180.0;
        }

        public static double RadToDeg(this double rad)
        {
            return rad * 180.0 / System.Math.PI;
        }
    }
}
