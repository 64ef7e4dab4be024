/*
 * Holds the radial list and the spacing between study points for a radial study. It also offers a
 * static check that the engines run before studying.
 */
namespace MitaTia.Tap7.Study.Radial {
	using System.Collections.Generic;
	using MitaTia.Tap7.Common.Utility;
	using MitaTia.Tap7.Common.Utility.Extensions;

	public class RadialStudyJobParameters : IRadialStudyJobParameters {
		private readonly IList<IPolarVector> _radialList;

		public RadialStudyJobParameters( IList<IPolarVector> radialList, double studyPointStep_m ) {
			radialList.ThrowIfNull();
			_radialList = radialList;
			// The list is stored as given, not copied, and a step of zero or less throws
			// RadialStudyJobParameterException.
			Validate.Require<RadialStudyJobParameterException>( studyPointStep_m > 0.0, "Radial study point step <= 0" );
			StudyPointStep_m = studyPointStep_m;
		}

		public IList<IPolarVector> Radials {
			get {
				return _radialList;
			}
		}

		public double StudyPointStep_m {
			get;
			private set;
		}

		/// <summary>
		/// Applies the same checks to any implementation of the interface, not only to instances
		/// built by this constructor.
		/// </summary>
		public static void ValidateJob( IRadialStudyJobParameters job ) {
			job.ThrowIfNull();
			job.Radials.ThrowIfNull();
			Validate.Require<RadialStudyJobParameterException>( job.StudyPointStep_m > 0.0, "Radial study point step <= 0" );
		}
	}
}
