/*
 * Maps each climate code to a space-separated display label for text output. Seven codes are
 * matched, and any other value, such as one cast from an unlisted integer, falls through the
 * switch and yields an empty string.
 */
namespace MitaTia.Tap7.PropagationModel.Itm
{
    internal static class LrClimateCodeExtensions
    {
        public static string EnumToString(this LrClimateCode cc)
        {
            // Starting from an empty string means an unmatched code returns "" rather than
            // throwing.
            var s = string.Empty;

            switch (cc)
            {
                case LrClimateCode.ContinentalSubtropical:
                    s = "Continental Subtropical";
                    break;
                case LrClimateCode.ContinentalTemperate:
                    s = "Continental Temperate";
                    break;
                case LrClimateCode.Desert:
                    s = "Desert";
                    break;
                case LrClimateCode.Equatorial:
                    s = "Equatorial";
                    break;
                case LrClimateCode.MaritimeSubtropical:
                    s = "Maritime Subtropical";
                    break;
                case LrClimateCode.MaritimeTemperateLand:
                    s = "Maritime Temperate Land";
                    break;
                case LrClimateCode.MaritimeTemperateSea:
                    s = "Maritime Temperate Sea";
                    break;
            }

            return s;
        }
    }
}
