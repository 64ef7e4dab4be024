namespace MitaTia.Tap7.Common.Units {
    /// <summary>
    /// Selects how an angle is written out; DecDeg is a single decimal value.
    /// </summary>
    public enum AngleFormat {
        /// <summary>Degrees, minutes, seconds</summary>
        DegMinSec,

        /// <summary>Degrees, minutes</summary>
        DegMin,

        /// <summary>Decimal degrees</summary>
        DecDeg
    }
}
