/*
 * Holds what a single study path produced: the path, a list of per-point results, diagnostic
 * timers, the job parameters used, the point step, and the post-processor result. Description is
 * the only settable member.
 */
#region using
using System.Collections.Generic;
using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.FixedFacility;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.PropagationModel;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IStudyPathResult
    {
        IWgs84ConstantAzimuthPath Path { get; }

        IList<IStudyPointResult> Results { get; }

        IList<IStatisticalDiagnosticTimer> Timers { get; }

        IStudyJobParameters JobParameters { get; }

        /// <summary>
        /// Kept with each path result, although IRadialStudyJobParameters also carries a
        /// StudyPointStep_m.
        /// </summary>
        double StudyPointStep_m { get; }

        IStudyPathPostProcessorResult PostProcessorResults { get; }

        string Description { get; set; }        
    }
}
