#region using
using System;
#endregion // using

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Receives progress as item i of n with the elapsed time, and returns a bool to its caller.
    /// </summary>
    public interface IStudyProgress
    {
        bool ReportProgress(int i, int n, TimeSpan elapsed);
    }
}
