namespace MitaTia.Tap7.Study.Radial {
	using System.Collections.Generic;

	public class RadialStudyResult : IRadialStudyResult {

		public RadialStudyResult( IStudyJobParameters job, IRadialStudyJobParameters radParams, IList<IStudyPathResult> results ) {
			Job = job;
			RadialParameters = radParams;
			Results = results;
		}

		/// <summary>
		/// The job
		/// </summary>
		public IStudyJobParameters Job {
			get;
			private set;
		}

		/// <summary>
		/// The radial study parameters
		/// </summary>
		public IRadialStudyJobParameters RadialParameters {
			get;
			private set;
		}

		/// <summary>
		/// The study path results, one per radial
		/// </summary>
		public IList<IStudyPathResult> Results {
			get;
			private set;
		}
	}
}
