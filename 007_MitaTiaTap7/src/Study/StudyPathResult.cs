/*
 * Bundles what one path study yields: the job, the per-point results, the path, the spacing
 * between study points, an optional post-processor result and the timers. The two shorter
 * constructors chain to the full one with a null post-processor result. TileStudyEngine rebuilds a
 * result through the full constructor to attach the post-processor output while keeping the other
 * parts.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Point results and timing for one study path; Timers is empty, never null, when no timers
    /// were kept.
    /// </summary>
    public class StudyPathResult : IStudyPathResult
    {
        /// <summary>
        /// Builds a result with no post-processor result and no timers; Timers then becomes an
        /// empty list.
        /// </summary>
        public StudyPathResult(IStudyJobParameters job, IList<IStudyPointResult> results, IWgs84ConstantAzimuthPath path, double studyPointStep_m)
            : this(job, results, path, studyPointStep_m, null, null)
        {
        }

        public StudyPathResult(IStudyJobParameters job, IList<IStudyPointResult> results, IWgs84ConstantAzimuthPath path, double studyPointStep_m, IList<IStatisticalDiagnosticTimer> timers)
            : this(job, results, path, studyPointStep_m, null, timers)
        {
        }

        public StudyPathResult(IStudyJobParameters job, IList<IStudyPointResult> results, IWgs84ConstantAzimuthPath path, double studyPointStep_m, IStudyPathPostProcessorResult postProcessorResults, IList<IStatisticalDiagnosticTimer> timers)
        {
            JobParameters = job;
            Results = results;
            Path = path;
            StudyPointStep_m = studyPointStep_m;
            PostProcessorResults = postProcessorResults;
            // A null timers list becomes an empty read-only list, so readers can enumerate Timers
            // without checking for null. A list that is passed in is stored as it is, so its owner
            // can still change it.
            Timers = timers ?? new List<IStatisticalDiagnosticTimer>().AsReadOnly();
        }

        public IWgs84ConstantAzimuthPath Path { get; private set; }

        public IList<IStudyPointResult> Results { get; private set; }

        public IList<IStatisticalDiagnosticTimer> Timers { get; private set; }

        public IStudyJobParameters JobParameters { get; private set; }

        public double StudyPointStep_m { get; private set; }

        public IStudyPathPostProcessorResult PostProcessorResults { get; private set; }

        /// <summary>
        /// The only property a caller can set. No constructor sets it, so it stays null until a
        /// caller assigns it.
        /// </summary>
        public string Description { get; set; }
    }
}
