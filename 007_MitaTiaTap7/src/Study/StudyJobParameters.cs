/*
 * Holds the nine inputs of a coverage study job as properties that are set once, and offers a
 * static check that any job is complete before an engine runs it. The constructor stores its
 * arguments without checking them, so a job built with nulls fails only when ValidateJob runs.
 * TileStudyEngine.Execute calls ValidateJob before it builds its grid. Each engine then reads the
 * terrain step, the facilities, the model and the path processors from the job.
 */
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Infrastructure.FixedFacility;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.PropagationModel;

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// All inputs of a coverage study job, as handed to the study engines.
    /// </summary>
    public class StudyJobParameters : IStudyJobParameters
    {
        /// <summary>
        /// Null arguments are accepted here and stored as they are; ValidateJob is where they are
        /// rejected.
        /// </summary>
        public StudyJobParameters(ITopographicParameters topographicParameters,
                                  ILulcParameters lulcParameters,
                                  IPropagationModel propagationModel,
                                  IPropagationModelParameters propagationModelParameters,
                                  IFixedFacility transmitFacility,
                                  IMobileFacility mobileFacility,
                                  IStudyPointFilter studyPointFilter,
                                  IStudyPathPreProcessor pathPreProcessor,
                                  IStudyPathPostProcessor pathPostProcessor)
        {
            TopographicParameters = topographicParameters;
            LulcParameters = lulcParameters;
            PropagationModel = propagationModel;
            PropagationModelParameters = propagationModelParameters;
            TransmitFacility = transmitFacility;
            MobileFacility = mobileFacility;
            StudyPointFilter = studyPointFilter;
            PathPreProcessor = pathPreProcessor;
            PathPostProcessor = pathPostProcessor;
        }

        public ITopographicParameters TopographicParameters { get; private set; }

        public ILulcParameters LulcParameters { get; private set; }

        public IPropagationModel PropagationModel { get; private set; }

        public IPropagationModelParameters PropagationModelParameters { get; private set; }

        public IFixedFacility TransmitFacility { get; private set; }

        public IMobileFacility MobileFacility { get; private set; }

        public IStudyPointFilter StudyPointFilter { get; private set; }

        public IStudyPathPreProcessor PathPreProcessor { get; private set; }

        public IStudyPathPostProcessor PathPostProcessor { get; private set; }

        /// <summary>
        /// Checks any IStudyJobParameters before a study runs: every part the engines read is
        /// set, and the elevation sampling step is above 0.
        /// </summary>
        public static void ValidateJob(IStudyJobParameters job)
        {
            // The job is checked first, so the member reads below never dereference a null job.
            job.ThrowIfNull();
            job.TopographicParameters.ThrowIfNull();
            job.LulcParameters.ThrowIfNull();
            job.PropagationModel.ThrowIfNull();
            job.PropagationModelParameters.ThrowIfNull();
            job.TransmitFacility.ThrowIfNull();
            job.MobileFacility.ThrowIfNull();
            job.StudyPointFilter.ThrowIfNull();
            job.PathPreProcessor.ThrowIfNull();
            job.PathPostProcessor.ThrowIfNull();
            // This check comes after the null checks because it reads TopographicParameters. A
            // step of 0 or less is rejected with StudyJobException. TileStudyEngine uses this step
            // both as the path sampling step and as the smallest study distance, so a step of 0
            // would give a study of zero length for a grid point at the site.
            Validate.Require<StudyJobException>(job.TopographicParameters.ElevationSamplingStep_m > 0.0, "Elevation sampling step <= 0");
        }
    }
}
