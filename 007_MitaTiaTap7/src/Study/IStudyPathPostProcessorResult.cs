/*
 * Declares a post-processing result that holds a reference to an IStudyPathPostProcessor.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IStudyPathPostProcessorResult
    {
        IStudyPathPostProcessor Processor { get; }
    }
}
