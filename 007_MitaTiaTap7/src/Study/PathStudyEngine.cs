/*
 * Computes field results along one constant-azimuth path from a transmit facility. Execute checks
 * its arguments and the job, then either builds a single result at the path's first point or hands
 * off to Iterate2. Iterate2 first writes terrain elevations into the path's samples
 * (LookupTopoData), then runs the job's path preprocessor. It then walks the samples, picking the
 * one nearest each multiple of the study step, filtering it, and computing the free-space field,
 * an optional land-use loss and the propagation model result. Timers for each phase go into the
 * StudyPathResult, and progress is reported through the supplied IStudyProgress.
 */
#region

using System;
using System.Collections.Generic;
using System.Diagnostics;
using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.PropagationModel;

#endregion

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Every member is static and keeps no state between calls; it works on the job, path and
    /// progress passed in, and writes elevations into the path's points.
    /// </summary>
    public class PathStudyEngine
    {
        /// <summary>
        /// Executes a study for a given path.
        /// </summary>
        /// <param name="job">Contains the parameters to the study job.</param>
        /// <param name="path">Path relative to transmit facility.</param>
        /// <param name="studyPointStep_m">Iterate or skip strictly smaller intervals between study points in meters. Specify 0 to study each interval across the step.</param>
        /// <param name="progress">Study progress interface</param>
        /// <returns>An instance of <see cref="StudyPathResult"/>.</returns>
        public static IStudyPathResult Execute (IStudyJobParameters job, IWgs84ConstantAzimuthPath path, double studyPointStep_m, IStudyProgress progress)
        {
            // A null job, path or progress fails here, before any work or progress report.
            job.ThrowIfNull();
            path.ThrowIfNull();
            progress.ThrowIfNull();

            // A step of zero or less is refused with ArgumentOutOfRangeException.
            Validate.Require<ArgumentOutOfRangeException>(studyPointStep_m > 0, "Study point step must be > 0");

            StudyJobParameters.ValidateJob(job); // yuck! Mutable dependency!

            // Progress is reported as 0 of Path.Count before the work and Path.Count of Path.Count
            // after it, whichever branch runs; Iterate2 reports its own ticks in between, on a
            // different scale.
            progress.ReportProgress(0, path.Path.Count, TimeSpan.Zero);

            IStudyPathResult result;

            // In this branch only the first point gets a result, and no terrain lookup, filter or
            // preprocessor runs.
            if (path.Path.Count <= 1 || Math.Abs(studyPointStep_m - 0) < 4.94e-321)
            {
                // Uses the stored elevation of the first point; nothing is looked up here.
                var studyPointElevation_m = path.Path[0].Point.Elevation_m;
                var mslReceiverAntenna = job.MobileFacility.CalcHeightMsl_m(studyPointElevation_m);
                // The distance passed is the step clamped to at least 1 m: a step of 0.5 gives
                // 1.0, and a step of 250 gives 250.
                var fs = Freespace.CalculateField(
                    job.TransmitFacility.Transmitter,
                    job.TransmitFacility.Antenna,
                    job.TransmitFacility.AntennaInstallation,
                    studyPointElevation_m,
                    path.Azimuth_deg,
                    Math.Max(studyPointStep_m, 1.0),
                    mslReceiverAntenna,
                    Infrastructure.Antenna.ElevationGainInterpolationMode.Default);

                // The propagation model is not evaluated; its factory builds a result from zeros,
                // false and an empty comment.
                var pmResult = job.PropagationModel.CreatePropagationModelResult(0, false, string.Empty, 0);

                // No land-use loss is computed in this branch, so the loss passed is null.
                var studyPointResultsVeryShortPath = new List<IStudyPointResult>()
                    {
                        new StudyPointResult(path.Path[0], pmResult, fs, null)
                    };

                result = new StudyPathResult(job, studyPointResultsVeryShortPath.AsReadOnly(), path, studyPointStep_m);
            }
            else
            {
                // Paths with more than one sample go through Iterate2, not the obsolete Iterate.
                result = Iterate2(job, path, studyPointStep_m, progress);
            }
            progress.ReportProgress(path.Path.Count, path.Path.Count, TimeSpan.Zero);

            return result;
        }

        /// <summary>
        /// Single-pass variant: for each sample it applies the filter, looks up the elevation and
        /// then decides on a study point, all in one loop. Samples the filter excludes are skipped
        /// before their elevation lookup, so their stored elevation stays as it was. It runs no
        /// path preprocessor and reports progress as sample index over sample count.
        /// </summary>
        [Obsolete]
        public static IStudyPathResult Iterate (IStudyJobParameters job, IWgs84ConstantAzimuthPath path, double studyPointStep_m, IStudyProgress progress)
        {
            var rxElevationStartPt = job.TransmitFacility.Location.Elevation_m;

            IRasterInterpolator<double, float> interpolator = null;
            if (job.TopographicParameters.LookupTopoData)
            {
                interpolator = job.TopographicParameters.ElevationInterpolator.Clone();
                // With topo lookup on, the first sample's elevation is overwritten with the
                // transmit site elevation, because the loop starts at index 1 and never looks that
                // sample up.
                path.Path[0].Point.Elevation_m = rxElevationStartPt;
            }

            // Target distance of the next study point. It starts one step out, so index 0 is never
            // a study point here.
            var nextStudyDistance_m = studyPointStep_m;
            var finalIndex = path.ElevationList.Count - 1;

            var swAll = new StatisticalDiagnosticTimer
            {
                Name = "ProcessAll",
                Description = "Time entire path"
            };

            var swLookupElevation = new StatisticalDiagnosticTimer
            {
                Name = "LookupElevation",
                Description = "Time elevation lookups"
            };

            var swLookupLulc = new StatisticalDiagnosticTimer
            {
                Name = "LookupLulc",
                Description = "Time LULC lookups"
            };

            var swPropagation = CreatePropagationModelTimer();

            var studyPointResults = new List<IStudyPointResult>();
            var iStudy = -1;

            job.PropagationModel.InitializeForPath(job.PropagationModelParameters, job.TransmitFacility.Transmitter, job.TransmitFacility.AntennaInstallation, path, job.TopographicParameters.ElevationSamplingStep_m);

            var swGlobal = new Stopwatch();
            swGlobal.Start();

            swAll.Start();

            for (int iPath = 1; iPath < path.ElevationList.Count; iPath++)
            {
                if (!job.StudyPointFilter.Include(path.Path[iPath].Point))
                {
                    continue;
                }

                if (job.TopographicParameters.LookupTopoData)
                {
                    interpolator.ResetState();
                    var pt = path.Path[iPath].Point;
                    swLookupElevation.Start();
                    job.TopographicParameters.ElevationSource.Lookup_m(pt, interpolator);
                    swLookupElevation.Stop();

                    // A missing elevation source, or a value the source marks as no-data, is
                    // replaced by the job's no-data policy and logged at Debug level through
                    // Core.GeoNodataLog.
                    if (pt.ElevationDescriptor.Source == null || pt.ElevationDescriptor.Source.IsNoData(pt.Elevation_m))
                    {
                        pt.Elevation_m = job.TopographicParameters.NoDataPolicy.ValueForNoData(pt.Elevation_m, pt, pt.ElevationDescriptor.Source);
                        Core.GeoNodataLog.Debug("Applying 'NoData' policy {0} to point: {1}", job.TopographicParameters.NoDataPolicy.GetType().Name, pt);
                    }
                }

                // A sample within 0.0001 m of the target, or the last sample, is taken as it is;
                // otherwise, once a sample passes the target, the nearer of it and its predecessor
                // is taken. Example with step 100 and samples every 30 m: at 120 m, d = 20 and the
                // 90 m sample has d2 = -10, so index 3 (90 m) is studied and the target moves to
                // 200.
                var d = path.Path[iPath].Distance_m - nextStudyDistance_m;
                var add = Math.Abs(d) < 0.0001 || iPath == finalIndex;
                if (add)
                {
                    iStudy = iPath;
                }
                else
                {
                    if (d > 0)
                    {
                        var d2 = path.Path[iPath - 1].Distance_m - nextStudyDistance_m;
                        // On a tie the later sample, iPath, wins.
                        iStudy = Math.Abs(d2) < Math.Abs(d) ? iPath - 1 : iPath;
                        add = true;
                    }
                }

                if (add)
                {
                    var rxTerrainElevation_m = path.Path[iStudy].Point.Elevation_m;
                    var mslReceiverAntenna = job.MobileFacility.CalcHeightMsl_m(rxTerrainElevation_m);

                    var fs = Freespace.CalculateField(
                        job.TransmitFacility.Transmitter,
                        job.TransmitFacility.Antenna,
                        job.TransmitFacility.AntennaInstallation,
                        rxElevationStartPt,
                        path.Azimuth_deg,
                        path.Path[iStudy].Distance_m,
                        mslReceiverAntenna,
                        Infrastructure.Antenna.ElevationGainInterpolationMode.Default);

                    double? lulcLoss_dB = null;
                    if (job.LulcParameters.UseLulc)
                    {
                        byte nlcdLulcCode = path.Path[iStudy].Point.LandUseDescriptor.LandUse;

                        if (job.LulcParameters.LookupLulc)
                        {
                            swLookupLulc.Start();
                            nlcdLulcCode = job.LulcParameters.LulcSource.Lookup(path.Path[iStudy].Point);
                            swLookupLulc.Stop();
                        }

                        // The code is converted to NLCD 2011 with the encoding of the point's own
                        // land-use source, even when the code came from LulcSource.
                        byte nlcd2011 = path.Path[iStudy].Point.LandUseDescriptor.Source.Encoding.ToNlcd2011(nlcdLulcCode);

                        lulcLoss_dB = job.LulcParameters.LossTable.LookupLoss_dB(nlcd2011);
                    }

                    swPropagation.Start();
                    var rxAglHeight_m = job.MobileFacility.CalcHeightAgl_m(rxTerrainElevation_m);
                    // iStudy + 1 is the count of samples from index 0 through the study point.
                    var pmResult = job.PropagationModel.Evaluate(
                        job.PropagationModelParameters, fs, job.TransmitFacility.Transmitter, job.TransmitFacility.AntennaInstallation, rxAglHeight_m, path, iStudy + 1, job.TopographicParameters.ElevationSamplingStep_m, path.Path[iStudy].Distance_m);
                    swPropagation.Stop();

                    studyPointResults.Add(new StudyPointResult(path.Path[iStudy], pmResult, fs, lulcLoss_dB));

                    // The target moves forward by exactly one step per study point, whatever
                    // distance the chosen sample had.
                    nextStudyDistance_m += studyPointStep_m;
                    progress.ReportProgress(iPath, path.ElevationList.Count, swGlobal.Elapsed);
                }
            }

            swAll.Stop();
            swGlobal.Stop();

            var timers = new List<IStatisticalDiagnosticTimer>
                {
                    swAll,
                    swPropagation,
                    swLookupElevation,
                    swLookupLulc
                };

            // The result carries a new path built from the input's start point, azimuth and
            // distance, not the input path object.
            var newPath = new Wgs84ConstantAzimuthPath(path.StartPt.Point, path.Azimuth_deg, path.Distance_m, path.Distance_m);

            var result = new StudyPathResult(job, studyPointResults.AsReadOnly(), newPath, studyPointStep_m, timers.AsReadOnly());

            return result;
        }

        /// <summary>
        /// Execute calls this only for paths with more than one sample. With topo lookup on, it
        /// writes the looked-up elevations into the path's points before any study point is
        /// computed.
        /// </summary>
        public static IStudyPathResult Iterate2 (IStudyJobParameters job, IWgs84ConstantAzimuthPath path, double studyPointStep_m, IStudyProgress progress)
        {
            /*
            * Initialize Progress Counters
            */
            var progressTicksPerPoint = path.Path.Count * 10;
            // Progress scale: the total is Path.Count * 10 ticks, with 9 per sample for terrain
            // lookup and 1 per study point; with land use on, the total is Path.Count * 2, with 1
            // and 1. Example with 100 samples and no land use: the total is 1000, topo lookup
            // reaches 99 * 9 = 891, and study points then count up from 900.
            int propTick = 9;
            int studyTick = 1;
            if (job.LulcParameters.UseLulc)
            {
                progressTicksPerPoint = path.Path.Count * 2;
                propTick = 1;
                studyTick = 1;
            }

            /*
             * The list holding the timer results.  Split out from the tuples retun by individual timing functions.
             */
            var timers = new List<IStatisticalDiagnosticTimer>();

            /*
             * Do computations on all points
             */
            if (job.TopographicParameters.LookupTopoData)
            {
                // propTick goes into the parameter LookupTopoData names progressTicksPerPoint and
                // the total into the one it names nProgressTicks, so that method adds propTick per
                // sample out of the total.
                var tupleTimers = LookupTopoData(job, path, progress, propTick, progressTicksPerPoint);
                timers.Add(tupleTimers.Item1);
                timers.Add(tupleTimers.Item2);
            }

            /*
             * Apply path Preprocessing
             */
            var swPathPreProcessing = new StatisticalDiagnosticTimer
            {
                Name = "PathPreProcess",
                Description = string.Format("Time path processing ({0})", job.PathPreProcessor.Name)
            };
            swPathPreProcessing.Start();
            // Runs after the elevations are filled, so the preprocessor sees the looked-up
            // terrain.
            job.PathPreProcessor.Evaluate(path);
            swPathPreProcessing.Stop();
            timers.Add(swPathPreProcessing);

            /*
             * Create timers for propagation model, land use lookup and filtering
             */
            int nProgressTicks = path.Path.Count * propTick;
            var nextStudyDistance_m = studyPointStep_m;
            var finalIndex = path.ElevationList.Count - 1;

            var swAll = new StatisticalDiagnosticTimer
            {
                Name = "PropagateAll",
                Description = "Time all propagation"
            };
            var swLookupLulc = new StatisticalDiagnosticTimer
            {
                Name = "LookupLulc",
                Description = "Time LULC lookups"
            };
            var swInclude = new StatisticalDiagnosticTimer
            {
                Name = "FilterStudyPoints",
                Description = "Filter each study point"
            };
            var swPropagation = CreatePropagationModelTimer();

            var studyPointResults = new List<IStudyPointResult>();
            // For every study point the free-space field gets the transmit site's elevation as its
            // elevation argument, not the study point's terrain.
            var rxElevationStartPt = job.TransmitFacility.Location.Elevation_m;
            // The model is initialized after elevation lookup and preprocessing, so it gets the
            // updated path.
            job.PropagationModel.InitializeForPath(job.PropagationModelParameters, job.TransmitFacility.Transmitter, job.TransmitFacility.AntennaInstallation, path, job.TopographicParameters.ElevationSamplingStep_m);
            var iStudy = -1;
            var swGlobal = new Stopwatch();
            swGlobal.Start();
            swAll.Start();

            for (int iPath = 1; iPath < path.ElevationList.Count; iPath++)
            {

                // Same nearest-sample rule as in Iterate: an exact or last sample is taken as it
                // is, otherwise the nearer of the first sample past the target and its
                // predecessor.
                var d = path.Path[iPath].Distance_m - nextStudyDistance_m;
                var add = Math.Abs(d) < 0.0001 || iPath == finalIndex;
                if (add)
                {
                    iStudy = iPath;
                }
                else
                {
                    if (d > 0)
                    {
                        var d2 = path.Path[iPath - 1].Distance_m - nextStudyDistance_m;
                        iStudy = Math.Abs(d2) < Math.Abs(d) ? iPath - 1 : iPath;
                        add = true;
                    }
                }

                if (add)
                {
                    swInclude.Start();
                    // The filter is given the point to be studied. An excluded
                    // point does not move the target distance forward.
                    var include = job.StudyPointFilter.Include(path.Path[iStudy].Point);
                    swInclude.Stop();

                    // Excluded samples add no progress tick and no result.
                    if (!include)
                    {
                        continue;
                    }

                    // This is the elevation LookupTopoData wrote, or the stored value when topo
                    // lookup is off.
                    var rxTerrainElevation_m = path.Path[iStudy].Point.Elevation_m;
                    var mslReceiverAntenna = job.MobileFacility.CalcHeightMsl_m(rxTerrainElevation_m);

                    var fs = Freespace.CalculateField(
                        job.TransmitFacility.Transmitter,
                        job.TransmitFacility.Antenna,
                        job.TransmitFacility.AntennaInstallation,
                        rxElevationStartPt,
                        path.Azimuth_deg,
                        path.Path[iStudy].Distance_m,
                        mslReceiverAntenna,
                        Infrastructure.Antenna.ElevationGainInterpolationMode.Default);

                    // Null when land use is off or the point's source or encoding is null.
                    double? lulcLoss_dB = CalculateLandUseLoss_dB(job, path, iStudy, swLookupLulc);

                    var pmResult = CalculatePropagationModelResult(job, path, swPropagation, rxTerrainElevation_m, fs, iStudy);

                    studyPointResults.Add(new StudyPointResult(path.Path[iStudy], pmResult, fs, lulcLoss_dB));

                    nextStudyDistance_m += studyPointStep_m;
                    // One studyTick for each study point that gets a result.
                    nProgressTicks += studyTick;
                    progress.ReportProgress(nProgressTicks, progressTicksPerPoint, swGlobal.Elapsed);
                }
            }

            swAll.Stop();
            swGlobal.Stop();

            // Timer order in the result: the two topo timers (when lookup ran), preprocessing,
            // then these four.
            timers.Add(swAll);
            timers.Add(swPropagation);
            timers.Add(swLookupLulc);
            timers.Add(swInclude);

            // As in Iterate, the result carries a new path made from the input's start point,
            // azimuth and distance.
            var newPath = new Wgs84ConstantAzimuthPath(path.StartPt.Point, path.Azimuth_deg, path.Distance_m, path.Distance_m);

            var result = new StudyPathResult(job, studyPointResults.AsReadOnly(), newPath, studyPointStep_m, timers.AsReadOnly());

            return result;
        }


        /// <summary>
        /// Times the whole call, including the height check. When the mobile height is
        /// MSL-referenced and the terrain elevation is above Height_m, the model is not evaluated;
        /// its factory builds a result with -8888 for both numbers, the flag set to true and a
        /// message giving both heights. Example: Height_m of 300 MSL over terrain at 320 m takes
        /// that branch; AGL-referenced heights never do.
        /// </summary>
        private static IPropagationModelResult CalculatePropagationModelResult (IStudyJobParameters job,
                                                                                IWgs84ConstantAzimuthPath path,
                                                                                StatisticalDiagnosticTimer swPropagation,
                                                                                double rxElevation_m, IFreespaceResult fs, int iStudy)
        {
            swPropagation.Start();

            IPropagationModelResult pmResult;
            if (!job.MobileFacility.IsAglReferencedHeight && rxElevation_m > job.MobileFacility.Height_m)
            {
                string commentElevationBelowExceedsMslHeight = string.Format(
                    "Receiver antenna height {0} m MSL is below the terrain {1} m MSL",
                    job.MobileFacility.Height_m, rxElevation_m);

                pmResult = job.PropagationModel.CreatePropagationModelResult(
                    -8888d, true, commentElevationBelowExceedsMslHeight,
                    -8888);
            }
            else
            {
                // The height above ground comes from the mobile facility for this terrain
                // elevation.
                var rxAglHeight_m = job.MobileFacility.CalcHeightAgl_m(rxElevation_m);

                pmResult = job.PropagationModel.Evaluate(job.PropagationModelParameters, fs,
                                                         job.TransmitFacility.Transmitter,
                                                         job.TransmitFacility.AntennaInstallation,
                                                         rxAglHeight_m, path, iStudy + 1,
                                                         job.TopographicParameters.ElevationSamplingStep_m,
                                                         path.Path[iStudy].Distance_m);
            }


            swPropagation.Stop();
            return pmResult;
        }

        /// <summary>
        /// Returns null when UseLulc is off or the study point has no land-use source or encoding.
        /// The code starts as the point's stored land use, is replaced by LulcSource's answer when
        /// LookupLulc is set, and is then converted to NLCD 2011 through the point's own source
        /// encoding before the loss table is indexed.
        /// </summary>
        private static double? CalculateLandUseLoss_dB (IStudyJobParameters job, IWgs84ConstantAzimuthPath path, int iStudy, StatisticalDiagnosticTimer swLookupLulc)
        {
            double? lulcLoss_dB = null;
            if (job.LulcParameters.UseLulc)
            {
                byte nlcdLulcCode = path.Path[iStudy].Point.LandUseDescriptor.LandUse;

                if (job.LulcParameters.LookupLulc)
                {
                    swLookupLulc.Start();
                    nlcdLulcCode = job.LulcParameters.LulcSource.Lookup(path.Path[iStudy].Point);
                    swLookupLulc.Stop();
                }

                if (path.Path[iStudy].Point.LandUseDescriptor.Source != null && path.Path[iStudy].Point.LandUseDescriptor.Source.Encoding != null)
                {
                    byte nlcd2011 = path.Path[iStudy].Point.LandUseDescriptor.Source.Encoding.ToNlcd2011(nlcdLulcCode);
                    lulcLoss_dB = job.LulcParameters.LossTable.LookupLoss_dB(nlcd2011); 
                }
            }

            return lulcLoss_dB;
        }

        /// <summary>
        /// Writes elevations in place for every sample after the first and sets the first to the
        /// transmit site's elevation. The interpolator is cloned from the job's and reset before
        /// each lookup. Each sample adds progressTicksPerPoint out of nProgressTicks, counting from
        /// 0. Returns the all-lookups timer first and the per-lookup timer second.
        /// </summary>
        private static Tuple<StatisticalDiagnosticTimer, StatisticalDiagnosticTimer> LookupTopoData (IStudyJobParameters job, IWgs84ConstantAzimuthPath path, IStudyProgress progress, int progressTicksPerPoint, int nProgressTicks)
        {
            var rxElevationStartPt = job.TransmitFacility.Location.Elevation_m;

            var interpolator = job.TopographicParameters.ElevationInterpolator.Clone();
            path.Path[0].Point.Elevation_m = rxElevationStartPt;
            var swTopoIndividual = new StatisticalDiagnosticTimer
            {
                Name = "LookupElevation",
                Description = "Time individual elevation lookups"
            };

            var swTopoAll = new StatisticalDiagnosticTimer
            {
                Name = "LookupAllTopo",
                Description = "Time all elevation lookups"
            };

            var progressTick = 0;
            var swGlobal = new Stopwatch();
            swGlobal.Start();
            swTopoAll.Start();
            for (int iPath = 1; iPath < path.ElevationList.Count; iPath++)
            {
                interpolator.ResetState();
                var pt = path.Path[iPath].Point;
                swTopoIndividual.Start();
                job.TopographicParameters.ElevationSource.Lookup_m(pt, interpolator);
                swTopoIndividual.Stop();

                // Same no-data handling as Iterate: the policy's value replaces the elevation and
                // a Debug message is logged.
                if (pt.ElevationDescriptor.Source == null || pt.ElevationDescriptor.Source.IsNoData(pt.Elevation_m))
                {
                    pt.Elevation_m = job.TopographicParameters.NoDataPolicy.ValueForNoData(pt.Elevation_m, pt, pt.ElevationDescriptor.Source);
                    Core.GeoNodataLog.Debug("Applying 'NoData' policy {0} to point: {1}", job.TopographicParameters.NoDataPolicy.GetType().Name, pt);
                }

                progressTick += progressTicksPerPoint;
                progress.ReportProgress(progressTick, nProgressTicks, swGlobal.Elapsed);
            }
            swTopoAll.Stop();
            swGlobal.Stop();
            return new Tuple<StatisticalDiagnosticTimer, StatisticalDiagnosticTimer>(swTopoAll, swTopoIndividual);
        }

        /// <summary>
        /// Each call makes a new timer, so every study run gets its own propagation timing.
        /// </summary>
        private static StatisticalDiagnosticTimer CreatePropagationModelTimer ()
        {
            var timer = new StatisticalDiagnosticTimer()
                {
                    Name = "Propagation",
                    Description = "Time propagation model"
                };
            return timer;
        }
    }
}
