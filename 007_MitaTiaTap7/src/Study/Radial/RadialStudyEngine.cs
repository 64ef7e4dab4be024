/*
 * Studies each radial of a radial job as a path from the transmitter and gathers one path result
 * per distinct azimuth. Execute checks both parameter sets and walks the radial list in order. For
 * each radial, EvaluateRadial decides whether it replaces an earlier result at the same azimuth.
 * The radial then becomes a constant-azimuth path, PathStudyEngine studies it, and the job's
 * post-processor result is attached. After each studied radial the caller's progress callback can
 * stop the loop. ExecuteParallel studies the radials on up to four threads, without the
 * replacement check or post-processing.
 */
namespace MitaTia.Tap7.Study.Radial {

	using System;
	using System.Collections.Concurrent;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.Linq;
	using System.Threading;
	using System.Threading.Tasks;
	using NLog;
	using MitaTia.Tap7.Common.Utility;
	using MitaTia.Tap7.Common.Utility.Extensions;
	using MitaTia.Tap7.Geo;

	/// <summary>
	/// uses the path study engine to study radials of a site
	/// </summary>
	/// <seealso cref="PathStudyEngine"/>
	public class RadialStudyEngine {

		/// <summary>
		/// performs a study at the given study parameters on each radial in the job parameters
		/// </summary>
		/// <param name="rsjob">The radial study parameters</param>
		/// <param name="job">The study parameters parameters</param>
		/// <param name="progress">callback to report progress</param>
		/// <returns>the study result.</returns>
		public static IRadialStudyResult Execute( IRadialStudyJobParameters rsjob, IStudyJobParameters job, IStudyProgress progress ) {
			rsjob.ThrowIfNull();
			job.ThrowIfNull();
			progress.ThrowIfNull();
			RadialStudyJobParameters.ValidateJob( rsjob );
			StudyJobParameters.ValidateJob( job );

			// Progress is counted in radials, starting at 0 of the radial count.
			progress.ReportProgress( 0, rsjob.Radials.Count, TimeSpan.Zero );

			// Keyed by azimuth, so at most one result per azimuth survives; the returned list
			// follows whatever order Dictionary.Values yields.
			Dictionary<double, IStudyPathResult> results = new Dictionary<double, IStudyPathResult>();
			ProgressInterceptor pathProgress = new ProgressInterceptor();
			// Becomes false when the caller's callback returns false, which ends the loop before
			// the next radial.
			bool go = true;
			Stopwatch timer = new Stopwatch();
			timer.Start();
			int i = 0;

			// singled			
			while ( go && i < rsjob.Radials.Count ) {
				IPolarVector vector = rsjob.Radials[i];
				// A null radial is logged and skipped with no progress report.
				if ( vector == null ) {
					LogManager.GetCurrentClassLogger().Error( "one of IRadialStudyJobParameters.Radials is null" );
					i++;
					continue;
				}

				// For example, radials (90°, 10 km) then (90°, 5 km): the second is skipped. In
				// the reverse order, the 5 km result is removed and the 10 km radial is studied in
				// its place.
				if ( EvaluateRadial( results, vector ) ) {
					// create path and radial
					Wgs84ConstantAzimuthPath path = new Wgs84ConstantAzimuthPath( job.TransmitFacility.Location, vector.Azimuth_deg, vector.Distance_m, job.TopographicParameters.ElevationSamplingStep_m );
					// Per-path progress goes to the interceptor, so the caller sees only
					// radial-level counts.
					IStudyPathResult result = PathStudyEngine.Execute( job, path, rsjob.StudyPointStep_m, pathProgress );
					IStudyPathPostProcessorResult postProcResult = job.PathPostProcessor.Evaluate( result );
					if ( postProcResult != null ) {
						// Rebuilds the result with the post-processor result attached and the
						// other fields copied over. A null post-processor result leaves the path
						// result unchanged.
						result = new StudyPathResult( result.JobParameters, result.Results, result.Path, result.StudyPointStep_m, postProcResult, result.Timers );
					}
					results.Add( vector.Azimuth_deg, result );

					// return false to abort
					go = progress.ReportProgress( i, rsjob.Radials.Count, timer.Elapsed );
					// The elevation samples of the path are written only when trace logging is on.
					if ( LogManager.GetCurrentClassLogger().IsTraceEnabled ) {
						Logger l = LogManager.GetCurrentClassLogger();
						l.Trace( "Elevations @ {0} deg:", vector.Azimuth_deg );
						for ( int j = 0; j < path.ElevationList.Count; j++ ) {
							l.Trace( "   {0}: {1}", j, path.ElevationList[j] );
						}
					}
				}

				i++;
			}
			timer.Stop();
			// After an abort the final full-count report is skipped, but the results gathered so
			// far are still returned.
			if ( go ) {
				progress.ReportProgress( rsjob.Radials.Count, rsjob.Radials.Count, timer.Elapsed );
			}
			return new RadialStudyResult( job, rsjob, results.Values.ToList() );
		}

		/// <summary>
		/// Returns true when the radial should be studied. A stored result at the same azimuth with
		/// a shorter distance is removed first, because Dictionary.Add in Execute throws on a
		/// duplicate key. At equal or greater stored distance the earlier result is kept.
		/// </summary>
		private static bool EvaluateRadial( IDictionary<double, IStudyPathResult> results, IPolarVector vector ) {
			bool result = true;
			IStudyPathResult candidate;
			if ( results.TryGetValue( vector.Azimuth_deg, out candidate ) ) {
				if ( candidate.Path.Distance_m < vector.Distance_m ) {
					results.Remove( vector.Azimuth_deg );
				} else {
					result = false;
				}
			}

			return result;
		}

		/// <summary>
		/// <para>Convenience method to run study on all radials in parallel</para>
		/// </summary>
		/// <param name="rsjob">The radial study parameters</param>
		/// <param name="job">The study parameters parameters</param>
		/// <param name="progress">callback to report progress</param>
		/// <returns>the study result.</returns>
		[Obsolete]
		public static IRadialStudyResult ExecuteParallel( IRadialStudyJobParameters rsjob, IStudyJobParameters job, IStudyProgress progress ) {
			rsjob.ThrowIfNull();
			job.ThrowIfNull();
			progress.ThrowIfNull();
			RadialStudyJobParameters.ValidateJob( rsjob );
			StudyJobParameters.ValidateJob( job );

			// Only this start report of 0 of 1 is made, so the caller's callback can't abort this
			// method.
			progress.ReportProgress( 0, 1, TimeSpan.Zero );

			ConcurrentDictionary<double, IStudyPathResult> results = new ConcurrentDictionary<double, IStudyPathResult>();
			ProgressInterceptor pathProgress = new ProgressInterceptor();

			var po = new ParallelOptions {
				MaxDegreeOfParallelism = 4,
			};

			// The thread-local start value and the final action do nothing. Each body stores its
			// result by azimuth through the indexer, so for a repeated azimuth the last write
			// wins.
			ParallelLoopResult pr = Parallel.ForEach(
				rsjob.Radials,
				po,
				() => { return (IStudyPathResult)null; },
				( vector, loopState, unused ) => {
					Trace.WriteLine( "Thread id " + Thread.CurrentThread.ManagedThreadId );
					Wgs84ConstantAzimuthPath path = new Wgs84ConstantAzimuthPath( job.TransmitFacility.Location, vector.Azimuth_deg, vector.Distance_m, job.TopographicParameters.ElevationSamplingStep_m );
					IStudyPathResult result = PathStudyEngine.Execute( job, path, rsjob.StudyPointStep_m, pathProgress );
					results[result.Path.Azimuth_deg] = result;
					return result;
				},
				( studyResult ) => { }
			);

			// Copies the concurrent map into a plain Dictionary before taking its values as the
			// result list.
			Dictionary<double, IStudyPathResult> dict = new Dictionary<double, IStudyPathResult>( results );
			return new RadialStudyResult( job, rsjob, dict.Values.ToList() );
		}

		/// <summary>
		/// Returns true for every report, so path-level progress never stops a path study.
		/// </summary>
		private class ProgressInterceptor : IStudyProgress {

			public bool ReportProgress( int i, int n, TimeSpan elapsed ) {
				return true;
			}
		}
	}
}
