/*
 * Marks a space diversity result as Primary or Diversity; Primary is the zero default.
 */
namespace MitaTia.Tap7.RF
{
    public enum DiversityMode
    {
        Primary,
        Diversity
    }
}
