/*
 * Tap6 task kinds; Tap6TileStudyParameters reads only TileThreshold tasks.
 */
namespace MitaTia.Tap7.Tap6Compatibility
{
    public enum Tap6TaskType
    {
        RadialThreshold = 0,
        TileThreshold = 1,
        TargetThreshold = 2,
        Contour = 3,
    }
}
