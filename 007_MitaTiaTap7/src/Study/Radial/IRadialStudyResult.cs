/*
 * Extends IStudyResult with the radial parameters the study ran with.
 */
#region using
#endregion // using

namespace MitaTia.Tap7.Study.Radial
{
    public interface IRadialStudyResult : IStudyResult
    {
        IRadialStudyJobParameters RadialParameters { get; }
    }
}
