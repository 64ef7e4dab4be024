/*
 * Holds the job parameters and the per-target path result list that TargetStudyEngine returns,
 * stored as given.
 */
namespace MitaTia.Tap7.Study.Target {

	using System.Collections.Generic;

	public class TargetStudyResult : IStudyResult {

		public TargetStudyResult( IStudyJobParameters job, IList<IStudyPathResult> results ) {
			Job = job;
			Results = results;
		}

		public IStudyJobParameters Job {
			get;
			private set;
		}

		public IList<IStudyPathResult> Results {
			get;
			private set;
		}
	}
}
