/*
 * Checks the argument lines that Tap6MapGenerator and Tap6SwHdCovRun pass to the program in the
 * install folder, as that program records them in the fixture's CovRunArgs file. Each test deletes
 * that file first, so only its own lines are read back.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

namespace Tap6Accel.Tests
{
    /// <summary>Job 7: the maps and the older version's run, started from the install folder (SWHDCovRun stand-in).</summary>
    [Collection("Tap6")]
    public class MapTests
    {
        private readonly Tap6Install _fx;
        public MapTests(Tap6Install fx) { _fx = fx; }

        /// <summary>
        /// Inclusive range as a comma list, for example Ids(41, 45) gives "41,42,43,44,45".
        /// </summary>
        private static string Ids(int from, int to) => string.Join(",", Enumerable.Range(from, to - from + 1));

        [Fact]
        public void JustMapper_MapsTheBatchInRunsOf20_OnlyTheLastOpensItsMap()
        {
            File.Delete(_fx.CovRunArgs);
            var rep = new Reporter();
            var cmd = _fx.CmdLine("-TaskIdBatch", Ids(1, 45), "-JustMapper");
            var maps = new Tap6MapGenerator();
            // What Run does with -JustMapper: every batch id to the mapper, no study.
            foreach (var id in new TaskBatch(cmd, rep).TaskIdList) maps.AddTask(id);

            // GenerateMaps returns a started process, which is non-null here. The loop polls
            // IsMapGenDone with a 100 ms wait, for at most one minute.
            Assert.NotNull(maps.GenerateMaps(cmd, rep));
            Assert.True(maps.StartedSuccessfully, rep.All);
            var watch = Stopwatch.StartNew();
            while (!maps.IsMapGenDone(100)) Assert.True(watch.Elapsed < TimeSpan.FromMinutes(1));

            const string tail = " /USER=ann /LIC=L-1 /APPEND_SUMMARY=Powered by TAP6.2";
            // The 45 ids split into runs of 20, 20 and 5. Only the last run carries
            // /OPEN_ONLY_LAST_MAP, and the others carry /OPEN_NO_MAP.
            Assert.Equal(new[]
            {
                "/OPEN_NO_MAP=1 /GENERATE_MAP_ONLY=1 /TASKS=" + Ids(1, 20) + tail,
                "/OPEN_NO_MAP=1 /GENERATE_MAP_ONLY=1 /TASKS=" + Ids(21, 40) + tail,
                "/OPEN_ONLY_LAST_MAP=1 /GENERATE_MAP_ONLY=1 /TASKS=" + Ids(41, 45) + tail,
            }, File.ReadAllLines(_fx.CovRunArgs));
        }

        [Fact]
        public void UnsupportedTask_IsLeftToTheOlderVersion_AfterTheMapsOfTheRest()
        {
            File.Delete(_fx.CovRunArgs);
            _fx.WriteTask(301, "Threshold (Radial)");
            // The Bullington model section makes task 302 read as unsupported.
            _fx.WriteTask(302, "Threshold (Radial)", "[Propagation Model]\nmodel=Bullington\nmin_dist=0\nmindistun=m\nloss_mode=Figure 12");
            var rep = new Reporter();
            var cmd = _fx.CmdLine("-TaskIdBatch", "301,302");
            var batch = new TaskBatch(cmd, rep);
            var maps = new Tap6MapGenerator();

            // RunStudy and OnStudyComplete: a supported task is run and mapped, any other is pushed to the older version.
            var w = JobTests.Radial(_fx, batch, rep);
            Assert.True(w.Success, rep.All);
            maps.AddTask(batch.Model.TaskId);
            Assert.True(batch.GetNextTask(_fx.Geo));
            Assert.True(batch.Model.ReadTaskFile());
            Assert.False(batch.Model.Task.IsSupported);
            // The unsupported id is queued on the batch for Tap6SwHdCovRun instead of being
            // studied.
            batch.PushTap6Task(batch.Model.TaskId);

            // OnAllTasksComplete: maps, then the older version's run.
            maps.GenerateMaps(cmd, rep).WaitForExit();
            Assert.True(maps.IsMapGenDone(100));
            var covRun = new Tap6SwHdCovRun();
            covRun.Run(batch.Tap6TaskList, cmd, rep).WaitForExit();

            Assert.True(covRun.StartedSuccessfully, rep.All);
            // Task 301 gets a map-only line with the summary tail. Task 302 gets a full run line
            // without /GENERATE_MAP_ONLY or /APPEND_SUMMARY.
            Assert.Equal(new[] { "/GENERATE_MAP_ONLY=1 /TASKS=301 /USER=ann /LIC=L-1 /APPEND_SUMMARY=Powered by TAP6.2", "/TASKS=302 /USER=ann /LIC=L-1" },
                File.ReadAllLines(_fx.CovRunArgs));
        }

        [Fact]
        public void NoMapsToMake_StartsNothing_AndAFailedStartIsReported()
        {
            var rep = new Reporter();
            var maps = new Tap6MapGenerator();
            // With no tasks added, nothing starts, GenerateMaps returns null and map generation
            // counts as done at once.
            Assert.Null(maps.GenerateMaps(_fx.CmdLine("-TaskId", "1"), rep));
            Assert.True(maps.IsMapGenDone(0));

            maps.AddTask(7);
            var elsewhere = _fx.CmdLine("-TaskId", "1");
            // Pointing the install folder at the work folder makes the mapper launch fail. The
            // result is null, StartedSuccessfully is false, and the error goes to the reporter.
            elsewhere.Tap6InstallFolder = _fx.Work;
            Assert.Null(maps.GenerateMaps(elsewhere, rep));
            Assert.False(maps.StartedSuccessfully);
            Assert.True(maps.IsMapGenDone(0));
            Assert.Contains("Error: Failed to launch Mapper", rep.All);
        }
    }
}
