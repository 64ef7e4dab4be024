/*
 * Runs single tasks end to end against the Tap6Install fixture. Each test writes a task file,
 * builds a TaskBatch from a command line, steps it to load the task's model, and constructs a
 * study worker. The test then waits for the worker's completion callback, so the study starts from
 * the constructor alone. The "Tap6" collection shares one install and runs the tests one at a
 * time. Each test uses its own task id so the written task files stay apart. The Reporter gathers
 * messages, and its All text doubles as the failure message.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Study.Contour;
using MitaTia.Tap7.Tap6Compatibility;
using Xunit;

namespace Tap6Accel.Tests
{
    /// <summary>Jobs 2-5: a task from the command line through the batch, the model and its study worker, as the view model's RunStudy joins them.</summary>
    [Collection("Tap6")]
    public class JobTests
    {
        private readonly Tap6Install _fx;
        public JobTests(Tap6Install fx) { _fx = fx; }

        /// <summary>
        /// Matches the constructors of the study workers, so RunNext can build any worker type.
        /// </summary>
        internal delegate T NewWorker<T>(Tap6AccelModel m, Func<int, int, TimeSpan, bool> progress, Action complete, IAccelModelStatusReporter r);

        /// <summary>Takes the batch's next task, reads it and runs the worker made for it to its completion callback.</summary>
        internal static T RunNext<T>(Tap6Install fx, TaskBatch batch, Reporter rep, NewWorker<T> create) where T : StudyBackgroundWorkerBase
        {
            // The task must be both readable and supported before a worker is made. For each
            // failed assertion, the reporter's text is the message.
            Assert.True(batch.GetNextTask(fx.Geo));
            Assert.True(batch.Model.ReadTaskFile() && batch.Model.Task.IsSupported, rep.All);
            using (var done = new ManualResetEventSlim())
            {
                // The progress callback always returns true, and done.Set is the completion
                // callback the worker calls when it finishes.
                var worker = create(batch.Model, (i, n, e) => true, done.Set, rep);
                // Waits up to two minutes, then returns the finished worker so that callers can
                // read Success and the results.
                Assert.True(done.Wait(TimeSpan.FromMinutes(2)), rep.All);
                return worker;
            }
        }

        internal static RadialStudyBackgroundWorker Radial(Tap6Install fx, TaskBatch batch, Reporter rep) =>
            RunNext(fx, batch, rep, (m, p, c, r) => new RadialStudyBackgroundWorker(m, p, c, r));

        [Fact]
        public void RadialTask_GivesOnePathResultPerRadialOverTheIndexedTerrain()
        {
            _fx.WriteTask(201, "Threshold (Radial)");
            var rep = new Reporter();
            var batch = new TaskBatch(_fx.CmdLine("-TaskId", "201"), rep);

            var w = Radial(_fx, batch, rep);

            Assert.True(w.Success, rep.All);
            Assert.Equal(Tap6TaskType.RadialThreshold, batch.Model.Task.TaskType);
            Assert.Equal(new[] { Path.Combine(_fx.Folder, "DEM", "hills.flt") }, batch.Model.TopoFileList);
            var paths = w.RadialStudyResult.Results;
            // Azimuths are rounded to 6 places so that floating-point noise does not break the
            // exact comparison with 0 and 90.
            Assert.Equal(new[] { 0.0, 90.0 }, paths.Select(p => Math.Round(p.Path.Azimuth_deg, 6)));
            // Every radial is expected to carry points at 500 m intervals, out to 2000 m.
            Assert.All(paths, p => Assert.Equal(new[] { 500.0, 1000.0, 1500.0, 2000.0 }, p.Results.Select(r => Math.Round(r.Point.Distance_m, 3))));
            // The grid rises to the east: the facility's looked-up ground and the 90 degree radial's far end show it.
            Assert.InRange(batch.Model.Task.Fac.Location.Elevation_m, 214.0, 216.0);
            Assert.InRange(paths[1].Results.Last().Point.Point.Elevation_m, 216.0, 218.0);
            Assert.All(paths.SelectMany(p => p.Results), r => Assert.InRange(r.Field_dBu, 40.0, 140.0));
            // A single -TaskId leaves nothing more in the batch.
            Assert.False(batch.MoreTasks);
        }

        [Fact]
        public void TargetTask_GivesOnePathResultEndingAtEachTarget()
        {
            // The added [Field Dis] section (0.5 km step, end only) makes the task read as
            // TargetThreshold, as the assertion below expects.
            _fx.WriteTask(202, "Threshold (Radial)", "[Field Dis]\nStep=0.5\nStep Units=km\nEnd Only=1");
            var rep = new Reporter();
            var batch = new TaskBatch(_fx.CmdLine("-TaskIdBatch", "202"), rep);

            var w = RunNext(_fx, batch, rep, (m, p, c, r) => new TargetStudyBackgroundWorker(m, p, c, r));

            Assert.True(w.Success, rep.All);
            Assert.Equal(Tap6TaskType.TargetThreshold, batch.Model.Task.TaskType);
            // One path per target. The end coordinates are compared to 4 decimal places.
            Assert.Equal(2, w.StudyResult.Count);
            var ends = w.StudyResult.Select(p => p.Results.Last().Point.Point).ToList();
            Assert.Equal(34.51801, ends[0].Latitude_deg, 4);
            Assert.Equal(-85.47819, ends[1].Longitude_deg, 4);
        }

        [Fact]
        public void TileTask_GivesTheTileEngineResultOverTheTile()
        {
            // The tile spans 34.51..34.52 by -85.49..-85.48, with a 0.5 km grid step in each
            // direction.
            _fx.WriteTask(203, "Threshold (Tile)", "[Elevation Data]\nELX_INT=FCC\nelt_nlat=34.52\nelt_slat=34.51\nelt_wlon=-85.49\n"
                + "elt_elon=-85.48\nelt_nss=0.5\nelt_nssun=km\nelt_ews=0.5\nelt_ewsun=km\nelt_els=100\nelt_elsun=m");
            var rep = new Reporter();
            var batch = new TaskBatch(_fx.CmdLine("-TaskId", "203"), rep);

            var w = RunNext(_fx, batch, rep, (m, p, c, r) => new TileStudyBackgroundWorker(m, p, c, r));

            Assert.True(w.Success, rep.All);
            Assert.Equal(Tap6TaskType.TileThreshold, batch.Model.Task.TaskType);
            // The study extent is the same rectangle object as the tile parameters, not a copy.
            Assert.Same(batch.Model.TileParams.Rectangle, batch.Model.StudyExtent);
            var points = w.TileStudyResult.Results.SelectMany(p => p.Results.Select(r => r.Point.Point)).ToList();
            Assert.NotEmpty(points);
            // Every point must lie within the tile, allowing 0.0001 degrees of slack on each side.
            Assert.All(points, p => Assert.True(p.Latitude_deg >= 34.5099 && p.Latitude_deg <= 34.5201 && p.Longitude_deg >= -85.4901 && p.Longitude_deg <= -85.4799, p.ToString()));
        }

        [Fact]
        public void ContourTask_RunsTheRadialWorkerWithContourResults()
        {
            _fx.WriteTask(204, "Contour", "[Mobile Data]\nTX_A1AGL=2\nTX_A1AGLUN=m\nMOB_RXREF=AGL\nRX_A1FLD=80\nRX_A1FLDUN=dBu", "[Quick Coverage]\npercent=50");
            var rep = new Reporter();
            var batch = new TaskBatch(_fx.CmdLine("-TaskId", "204"), rep);

            var w = Radial(_fx, batch, rep);

            Assert.True(w.Success, rep.All);
            Assert.Equal(Tap6TaskType.Contour, batch.Model.Task.TaskType);
            Assert.Contains("- Execute contour study", rep.Messages);
            var contours = w.RadialStudyResult.Results.Select(p => p.PostProcessorResults).ToList();
            // Each of the two radials carries a ContourStudyResult as its post-processor result.
            Assert.Equal(2, contours.Count);
            Assert.All(contours, c => Assert.IsType<ContourStudyResult>(c));
        }
    
        [Fact]
        public void Cancel_StopsTheRadialStudyAfterThePathInHand_WhichStillCompletes()
        {
            _fx.WriteTask(206, "Threshold (Radial)");
            var rep = new Reporter();
            var batch = new TaskBatch(_fx.CmdLine("-TaskId", "206"), rep);
            Assert.True(batch.GetNextTask(_fx.Geo) && batch.Model.ReadTaskFile());
            using (var done = new ManualResetEventSlim())
            {
                var w = new RadialStudyBackgroundWorker(batch.Model, (i, n, e) => true, done.Set, rep);
                // CancelStudy is set just after construction, while the study runs. The worker
                // still completes, counts as a success and keeps exactly one path.
                w.CancelStudy = true;
                Assert.True(done.Wait(TimeSpan.FromMinutes(2)), rep.All);

                Assert.True(w.Success, rep.All);
                Assert.Single(w.RadialStudyResult.Results);
            }
        }

        [Fact]
        public void NoElevationIndex_FailsTheStudyWithItsReason_AndStillCompletes()
        {
            _fx.WriteTask(207, "Threshold (Radial)");
            var rep = new Reporter();
            var batch = new TaskBatch(_fx.CmdLine("-TaskId", "207"), rep);
            // The finally block moves the index back, so the later tests in the shared install
            // still find it.
            File.Move(_fx.ElevationIndex, _fx.ElevationIndex + ".away");
            try
            {
                var w = Radial(_fx, batch, rep);

                Assert.False(w.Success);
                // Without elevation sources there is no result object, and the reason goes to the
                // reporter.
                Assert.Null(w.RadialStudyResult);
                Assert.Contains("Error: No elevation sources were found", rep.Messages);
            }
            finally
            {
                File.Move(_fx.ElevationIndex + ".away", _fx.ElevationIndex);
            }
        }

        [Fact]
        public void TaskThatDoesNotRead_IsReportedAndNotStudied()
        {
            _fx.WriteTask(208, "Threshold (Radial)");
            // Removing T0000209.ini makes task 209 unreadable.
            File.Delete(Path.Combine(_fx.Work, "T0000209.ini"));
            var rep = new Reporter();
            // For ids 0, 209 and 208, GetNextTask succeeds each time; the failures show only in
            // ReadTaskFile. Id 0 is reported as invalid, 209 leaves Task null, and 208 reads.
            var batch = new TaskBatch(_fx.CmdLine("-TaskIdBatch", "0,209,208"), rep);

            Assert.True(batch.GetNextTask(_fx.Geo));
            Assert.False(batch.Model.ReadTaskFile());
            Assert.Contains("Error: Invalid task id 0.", rep.Messages);
            Assert.True(batch.GetNextTask(_fx.Geo));
            Assert.False(batch.Model.ReadTaskFile());
            Assert.Null(batch.Model.Task);
            Assert.True(batch.GetNextTask(_fx.Geo));
            Assert.True(batch.Model.ReadTaskFile());
        }
    }
}
