/*
 * Turns a propagation mode into a readable label, which the result type uses in its CSV rows and
 * ToString text. Undefined has its own label, and any unmatched value returns an empty string.
 */
namespace MitaTia.Tap7.PropagationModel.Itm
{
    internal static class LrPropagationModeExtensions
    {
        public static string EnumToString(this LrPropagationMode mode)
        {
            var description = string.Empty;
            // There is no default branch, so a mode built from an arbitrary integer by
            // Enum.ToObject in Evaluate that matches none of these six cases leaves the
            // description empty.
            switch (mode)
            {
                case LrPropagationMode.SingleHorizonDiffraction:
                    description = "Single Horizon Diffraction";
                    break;
                case LrPropagationMode.SingleHorizonTroposcatter:
                    description = "Single Horizon Troposcatter";
                    break;
                case LrPropagationMode.DoubleHorizonDiffraction:
                    description = "Double Horizon Diffraction";
                    break;
                case LrPropagationMode.DoubleHorizonTroposcatter:
                    description = "Double Horizon Troposcatter";
                    break;
                case LrPropagationMode.LineOfSight:
                    description = "Line Of Sight";
                    break;
                case LrPropagationMode.Undefined:
                    description = "Undefined";
                    break;
            }

            return description;
        }
    }
}
