/*
 * Extends IStudyResult with a tile definition, its steps in both _m and _deg form, and integer row
 * and column counts.
 */
#region using
#endregion // using

namespace MitaTia.Tap7.Study.Tile
{
    public interface ITileStudyResult : IStudyResult
    {
        ITileDefinition Tile { get; }

        double HorizontalStep_m { get; }

        double VerticalStep_m { get; }

        double HorizontalStep_deg { get; }

        double VerticalStep_deg { get; }

        int NumRows { get; }

        int NumColumns { get; }
    }
}
