/*
 * Compile-time physical constants, in metres or metres per second as each name's suffix shows.
 */
namespace MitaTia.Tap7.Common {
    public static class Constants {
        public const double EarthMeanRadius_m = 6.371009e6;
        public const double EarthEquitorialCircumference_m = 4.0075017e7;
        public const double EarthMeridionalCircumference_m = 4.000786e7;
        public const double SpeedOfLight_mps = 299792458;
    }
}
