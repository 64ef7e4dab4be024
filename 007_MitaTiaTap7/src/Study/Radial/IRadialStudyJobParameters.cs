/*
 * Declares a radial study as a list of IPolarVector radials and the step between study points
 * along them.
 */
#region using
using System.Collections.Generic;
#endregion // using

namespace MitaTia.Tap7.Study.Radial
{
    public interface IRadialStudyJobParameters
    {
        IList<IPolarVector> Radials { get; }

        double StudyPointStep_m { get; }
    }
}
