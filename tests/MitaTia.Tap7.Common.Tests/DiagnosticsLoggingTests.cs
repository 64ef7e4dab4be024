/*
 * Exercises two diagnostics helpers. The first is an NLog target that passes each event a logging
 * rule routes to it on to a subscribed delegate. The second is a statistical timer that sums its
 * start–stop intervals into a total and keeps a count, minimum, maximum and average of them.
 */
using System.Collections.Generic;
using System.Threading;
using MitaTia.Tap7.Common.Diagnostics;
using MitaTia.Tap7.Common.Logging;
using NLog;
using NLog.Config;
using Xunit;

namespace MitaTia.Tap7.Common.Tests
{
    public class DiagnosticsLoggingTests
    {
        [Fact]
        public void NlogDelegateTargetHandsEventsToItsDelegate()
        {
            var target = new NlogDelegateTarget { Name = "delegate" };
            var got = new List<LogEventInfo>();
            target.LogEventReceived += got.Add;
            var config = new LoggingConfiguration();
            // The rule lets only Info through Fatal from the logger named GeoNodata reach the
            // target, so the Debug call and the Other logger's Error are dropped and exactly one
            // event arrives.
            config.AddRule(LogLevel.Info, LogLevel.Fatal, target, "GeoNodata");
            var factory = new LogFactory(config);

            factory.GetLogger("GeoNodata").Warn("nodata at {0}", 3);
            factory.GetLogger("GeoNodata").Debug("below the rule's level");
            factory.GetLogger("Other").Error("other logger");

            var e = Assert.Single(got);
            Assert.Equal("nodata at 3", e.FormattedMessage);
            Assert.Equal(LogLevel.Warn, e.Level);
        }

        [Fact]
        public void StatisticalDiagnosticTimerTotalsItsIntervals()
        {
            IStatisticalDiagnosticTimer timer = new StatisticalDiagnosticTimer { Name = "Propagation", Description = "Time propagation model" };
            // Times are in seconds: intervals of at least 30 and 60 ms put Total at 0.09 or more.
            timer.Start(); Thread.Sleep(30); timer.Stop();
            var first = timer.Split;
            timer.Start(); Thread.Sleep(60);
            // Stop returns the running total, while Split holds the length of the last interval.
            // The extra Stop while stopped adds no sample, so the count stays 2.
            var elapsed = timer.Stop();
            var second = timer.Split;
            timer.Stop();

            Assert.Equal(2, timer.NumSamples);
            Assert.True(timer.Total >= 0.09 && timer.Total < 5, "Total " + timer.Total + " sec");
            Assert.Equal(timer.Total, elapsed, 1e-9);
            Assert.Equal(first + second, timer.Total, 1e-9);
            Assert.Equal(System.Math.Min(first, second), timer.Min, 1e-9);
            Assert.Equal(System.Math.Max(first, second), timer.Max, 1e-9);
            // With two samples Ave is Total / 2; Elapsedms is Elapsed times 1000.
            Assert.Equal(timer.Total / 2, timer.Ave, 1e-9);
            Assert.Equal(timer.Elapsed * 1000, timer.Elapsedms, 1e-9);

            // Reset zeroes the elapsed time but keeps the samples; Clear drops them, after which
            // Ave is 0 and no division by zero occurs.
            timer.Reset();
            Assert.Equal(0.0, timer.Elapsed);
            Assert.Equal(2, timer.NumSamples);
            timer.Clear();
            Assert.Equal(0, timer.NumSamples);
            Assert.Equal(0.0, timer.Ave);
        }
    }
}
