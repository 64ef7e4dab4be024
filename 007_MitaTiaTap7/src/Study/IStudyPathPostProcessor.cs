/*
 * Declares a named step that turns a finished path result into an IStudyPathPostProcessorResult.
 */
#region using
using MitaTia.Tap7.Geo;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IStudyPathPostProcessor
    {
        string Name { get;  }

        IStudyPathPostProcessorResult Evaluate(IStudyPathResult studyPathResult);
    }
}
