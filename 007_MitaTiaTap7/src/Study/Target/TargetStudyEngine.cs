/*
 * Studies the path from the transmitter to each coverage target point and returns the results in
 * target order, leaving out null targets. Each path gets a study step equal to its full length.
 * The job's post-processor result is attached and the target's description is copied onto the
 * result. Progress reports thin out as the count grows, and the caller can stop the run by
 * returning false.
 */
namespace MitaTia.Tap7.Study.Target {

	using System;
	using System.Collections.Generic;
	using System.Linq;
	using NLog;
	using MitaTia.Tap7.Common.Utility;
	using MitaTia.Tap7.Common.Utility.Extensions;
	using MitaTia.Tap7.Domain.Project.CoverageArea;
	using MitaTia.Tap7.Geo;

	public class TargetStudyEngine {

		public static IStudyResult Execute( IEnumerable<ICoverageTargetPoint> targetList, IStudyJobParameters job, IStudyProgress progress ) {
			targetList.ThrowIfNull();
			job.ThrowIfNull();
			progress.ThrowIfNull();
			StudyJobParameters.ValidateJob( job );

			// Count() enumerates targetList here, and the foreach below enumerates it again.
			int total = targetList.Count();
			progress.ReportProgress( 0, total, TimeSpan.Zero );
			List<IStudyPathResult> resultList = new List<IStudyPathResult>( total );

			// loop points
			int step = 1;
			ProgressInterceptor pathProgress = new ProgressInterceptor();
			bool go = true;
			System.Diagnostics.Stopwatch timer = new System.Diagnostics.Stopwatch();
			timer.Start();
			int cur = 0;
			foreach ( ICoverageTargetPoint targetPoint in targetList ) {
				if ( go == false ) {
					break;
				}

				if ( targetPoint == null ) {
					LogManager.GetCurrentClassLogger().Error( "one of target points is null" );
					continue;
				}

				// X and Y fill the argument positions that the tile generator uses for longitude
				// and latitude in Wgs84Point(lon, lat). Height is 0.
				Wgs84Point point = new Wgs84Point( targetPoint.XCoordinate, targetPoint.YCoordinate, 0.0 );
				Wgs84ConstantAzimuthPath path = new Wgs84ConstantAzimuthPath( job.TransmitFacility.Location, point, job.TopographicParameters.ElevationSamplingStep_m );
				// The point step is set to the whole path distance.
				IStudyPathResult result = PathStudyEngine.Execute( job, path, path.Distance_m, pathProgress );
				IStudyPathPostProcessorResult postProcResult = job.PathPostProcessor.Evaluate( result );
				if ( postProcResult != null ) {
					result = new StudyPathResult( result.JobParameters, result.Results, result.Path, result.StudyPointStep_m, postProcResult, result.Timers );
				}
				result.Description = targetPoint.Description;
				resultList.Add( result );

				// a little throttle on the progress reporting
				if ( cur % step == 0 ) {
					go = progress.ReportProgress( cur, total, timer.Elapsed );
				}

				if ( cur >= 1000 ) {
					step = 100;
				} else if ( cur >= 100 ) {
					step = 10;
				}

				cur++;
			}

			timer.Stop();
			// After an abort the final report is skipped and the partial list is returned.
			if ( go ) {
				progress.ReportProgress( total, total, timer.Elapsed );
			}

			return new TargetStudyResult( job, resultList );
		}

		private class ProgressInterceptor : IStudyProgress {

			public bool ReportProgress( int i, int n, TimeSpan elapsed ) {
				return true;
			}
		}
	}
}
