/*
 * Covers the start-up inputs: how the shared Ookii CommandLineParser fills Tap6AccelCmdLine and
 * writes its usage text, how TaskBatch picks and steps through task ids, and whether the
 * NLog.config copied beside the tests accepts the elevation delegate target. Each Parse call
 * returns a new Tap6AccelCmdLine, so one static parser serves every test.
 */
using System;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Common.Logging;
using MitaTia.Tap7.Geo;
using NLog;
using NLog.Config;
using Ookii.CommandLine;
using Xunit;

namespace Tap6Accel.Tests
{
    /// <summary>Job 1: the command line as the view model parses it and as TaskBatch takes its ids; the NLog.config the start needs.</summary>
    public class CommandLineTests
    {
        private static readonly CommandLineParser Parser = new CommandLineParser(typeof(Tap6AccelCmdLine));

        [Fact]
        public void CommandLine_TakesEverySwitchAndWritesUsage()
        {
            // Both "/" and "-" prefixes are accepted, and "-Name:value" takes a value that
            // contains spaces, because it arrives as a single argument.
            var c = (Tap6AccelCmdLine)Parser.Parse(new[] { "/taskidbatch", "3,7,12", "-Tap6InstallFolder:C:\\Program Files\\TAP6", "-GenerateCsv",
                "-SafeOutput", "-Development", "-ManualStart", "-JustMapper", "-Tap6User", "ann", "-Tap6License", "L-1" });

            // When -TaskId is not given, TaskId stays at -1.
            Assert.Equal(-1, c.TaskId);
            // The comma list becomes an int array in its written order.
            Assert.Equal(new[] { 3, 7, 12 }, c.TaskIdBatch);
            Assert.Equal("C:\\Program Files\\TAP6", c.Tap6InstallFolder);
            Assert.True(c.GenerateCsv && c.SafeOutput && c.Development && c.ManualStart && c.JustMapper);
            Assert.Equal("ann", c.Tap6User);
            Assert.Equal("L-1", c.Tap6License);
            Assert.False(c.Help);
            Assert.True(((Tap6AccelCmdLine)Parser.Parse(new[] { "-Help" })).Help);

            var usage = new StringWriter();
            Parser.WriteUsage(usage, 120);
            Assert.Contains("-TaskId <Int32>", usage.ToString());
            Assert.Contains("TAP6 task id (int)", usage.ToString());
            Assert.Contains("Flag to copy existing T6 files before overwriting them", usage.ToString());

            // A value that does not parse as Int32 throws CommandLineArgumentException, and so
            // does an unknown switch.
            Assert.Throws<CommandLineArgumentException>(() => Parser.Parse(new[] { "-TaskId", "three" }));
            Assert.Throws<CommandLineArgumentException>(() => Parser.Parse(new[] { "-Tasks", "3" }));
        }

        [Fact]
        public void TaskBatch_SingleIdBeforeBatch_ThenBatchInOrder_NeitherIsReported()
        {
            var rep = new Reporter();
            // When -TaskId is present, it is the whole list and -TaskIdBatch is ignored.
            var single = new TaskBatch((Tap6AccelCmdLine)Parser.Parse(new[] { "-TaskId", "5", "-TaskIdBatch", "1,2" }), rep);
            Assert.Equal(new[] { 5 }, single.TaskIdList);

            var batch = new TaskBatch((Tap6AccelCmdLine)Parser.Parse(new[] { "-TaskIdBatch", "9,4" }), rep);
            // Before the first GetNextTask, CurrentTaskId already shows the first id. A null geo
            // module is enough for stepping through ids.
            Assert.Equal(9, batch.CurrentTaskId);
            Assert.True(batch.GetNextTask(null));
            Assert.Equal(9, batch.Model.TaskId);
            Assert.True(batch.GetNextTask(null));
            var last = batch.Model;
            Assert.Equal(4, last.TaskId);
            // After the last id, MoreTasks is false and CurrentTaskId returns to -1. Further calls
            // return false and leave the last Model in place.
            Assert.False(batch.MoreTasks);
            Assert.Equal(-1, batch.CurrentTaskId);
            Assert.False(batch.GetNextTask(null));
            Assert.Same(last, batch.Model);

            // With neither switch, the constructor throws ArgumentException, and its message names
            // -TaskIdBatch.
            var none = Assert.Throws<ArgumentException>(() => new TaskBatch((Tap6AccelCmdLine)Parser.Parse(new[] { "-Tap6User", "ann" }), rep));
            Assert.Contains("-TaskIdBatch", none.Message);
        }

        [Fact]
        public void NLogConfig_BesideTheProgram_TakesTheViewModelsElevationHook()
        {
            // A private LogFactory loads the config, so the global LogManager is left unchanged.
            var config = new XmlLoggingConfiguration(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NLog.config"));
            using (var factory = new LogFactory(config))
            {
                // What HookNLog adds to LogManager.Configuration at start.
                var target = new NlogDelegateTarget { Name = "ElevationMultisourceDelegateTarget" };
                var seen = 0;
                // Each event adds the number of RasterInterpolationStatus values among its
                // parameters, so the single Debug call below must add 1.
                target.LogEventReceived += e => seen += e.Parameters.OfType<RasterInterpolationStatus>().Count();
                factory.Configuration.AddTarget(target.Name, target);
                factory.Configuration.LoggingRules.Add(new LoggingRule("GeoNodata", LogLevel.Debug, target));
                // Without ReconfigExistingLoggers, the newly added rule would not reach loggers
                // that already exist.
                factory.ReconfigExistingLoggers();

                factory.GetLogger("GeoNodata").Debug("{0} elevation for {1}", RasterInterpolationStatus.Degraded, "pt");
                Assert.Equal(1, seen);
                // The file itself must define a target named "logfile".
                Assert.NotEmpty(factory.Configuration.AllTargets.Where(t => t.Name == "logfile"));
            }
        }
    }
}
