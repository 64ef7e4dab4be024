namespace MitaTia.Tap7.Study.Contour {

	using System;
	using MitaTia.Tap7.Common.Utility;
	using MitaTia.Tap7.Common.Utility.Extensions;
	using MitaTia.Tap7.Geo;

	/// <summary>
	/// Processes a path study to contour field strength along that path.
	/// </summary>
	public class ContourStudyPathPostProcessor : IStudyPathPostProcessor {

		/// <summary>
		/// Constructs a processor to contour along a path at the given field
		/// strength and contour fraction.
		/// </summary>
		/// <param name="field_dBu">the field strength to contour</param>
		/// <param name="contourFraction">fraction of study points that must reach the field</param>
		public ContourStudyPathPostProcessor( double field_dBu, double contourFraction ) {
			// A fraction of 1.0 means every study point so far must reach the field.
			Validate.Require<ArgumentException>( contourFraction > 0.0 && contourFraction <= 1.0, "0 < contourFraction <= 1.0" );
			Field_dBu = field_dBu;
			ContourFraction = contourFraction;
		}

		/// <summary>
		/// fraction of the study points so far that must reach
		/// the Field_dBu.
		/// </summary>
		public double ContourFraction {
			get;
			private set;
		}

		/// <summary>
		/// The field to check.
		/// </summary>
		public double Field_dBu {
			get;
			private set;
		}

		public string Name {
			get {
				return "Contour";
			}
		}

		/// <summary>
		/// Cycles through each study point and keeps the last one at which
		/// the contour fraction is achieved.
		/// </summary>
		/// <param name="studyPathResult">the path study to process</param>
		/// <returns>the contour result</returns>
		public IStudyPathPostProcessorResult Evaluate( IStudyPathResult studyPathResult ) {
			int totalPoints = 0;
			int validPoints = 0;
			IStudyPointResult satisfier = null;
			foreach ( var study in studyPathResult.Results ) {
				totalPoints++;
				// When the value is a loss in dB, the field strength is read from Field_dBu;
				// otherwise Value itself is taken as the field.
				double f = study.Result.IsValueLoss_dB ? study.Field_dBu : study.Result.Value;
				if ( f >= Field_dBu ) {
					validPoints++;
				}

				// This is a running fraction over the points seen so far; for example, 3 good
				// points out of 4 gives 0.75. The last point that meets ContourFraction wins, even
				// when earlier points failed.
				double percentAchieved = validPoints / (double)totalPoints;
				if ( percentAchieved >= ContourFraction ) {
					satisfier = study;
				}
			}

			IWgs84PathPoint result = null;
			// When no point meets the fraction, a point 1.0 from the site along the path azimuth
			// is returned in its place, so the result always holds a point.
			if ( satisfier == null ) {
				IWgs84Point p = studyPathResult.JobParameters.TransmitFacility.Location.TranslateTo( studyPathResult.Path.Azimuth_deg, 1.0 );
				result = new Wgs84PathPoint( studyPathResult.Path, p, 1.0 );
			} else {
				result = satisfier.Point;
			}

			return new ContourStudyResult( this, result, Field_dBu );
		}
	}

	/// <summary>
	/// returned by a contour study path result
	/// </summary>
	public class ContourStudyResult : IStudyPathPostProcessorResult {
		private readonly ContourStudyPathPostProcessor _processor;
		private readonly IWgs84PathPoint _point;
		private readonly double _field_dBu;

		public ContourStudyResult( ContourStudyPathPostProcessor processor, IWgs84PathPoint point, double field_dBu ) {
			processor.ThrowIfNull();
			point.ThrowIfNull();
			_processor = processor;
			_point = point;
			_field_dBu = field_dBu;
		}

		/// <summary>
		/// The processor that created this result
		/// </summary>
		public IStudyPathPostProcessor Processor {
			get {
				return _processor;
			}
		}

		/// <summary>
		/// If the contour fraction was NOT achieved on the path this point lies
		/// at distance 1.0 from the transmit site along the path azimuth, otherwise
		/// the point is the last location where the contour fraction was achieved.
		/// </summary>
		public IWgs84PathPoint Point {
			get {
				return _point;
			}
		}

		/// <summary>
		/// The field searched for along point
		/// </summary>
		public double Field_dBu {
			get {
				return _field_dBu;
			}
		}

		public override string ToString() {
			string s = "Contour " + _field_dBu + " @ " + _point;
			return s;
		}
	}
}
