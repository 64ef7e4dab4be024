#region using
using System.Collections.Generic;
#endregion // using

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Declares a study result as the job parameters plus one IStudyPathResult per path.
    /// </summary>
    public interface IStudyResult
    {
        IStudyJobParameters Job { get; }

        IList<IStudyPathResult> Results { get; }
    }
}
