/*
 * Runs a named-pipe server and client in one process and checks that study messages cross the pipe
 * in both directions with their fields intact. Each side's receive event pushes into its own
 * BlockingCollection, and Next takes from it with a timeout, so the test thread waits for delivery
 * instead of polling. Connection is confirmed through two ManualResetEventSlim flags, set by the
 * connect events, before any message is sent. Both ends are stopped in a finally block even when
 * an assertion fails.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;
using MitaTia.Tap7.StudyEngine;
using MitaTia.Tap7.StudyEngine.Message;
using Xunit;

namespace MitaTia.Tap7.Core.Tests.Unit
{
    public class StudyEngineIpcTests
    {
        /// <summary>
        /// Blocks up to 10 s for the next queued message and fails with the expected type's name if
        /// nothing arrives, then fails again if the message has another type; because it takes in
        /// arrival order, callers must ask for types in the order they were sent.
        /// </summary>
        private static T Next<T>(BlockingCollection<IStudyEngineMessage> inbox) where T : class, IStudyEngineMessage
        {
            IStudyEngineMessage message;
            Assert.True(inbox.TryTake(out message, TimeSpan.FromSeconds(10)), "no " + typeof(T).Name + " arrived");
            return Assert.IsType<T>(message);
        }

        [Fact]
        public void ClientAndServerNamedPipes_ExchangeStudyMessagesBothWays()
        {
            var server = new StudyEngineServerNamedPipe();
            var client = new StudyEngineClientNamedPipe();
            var atServer = new BlockingCollection<IStudyEngineMessage>();
            var atClient = new BlockingCollection<IStudyEngineMessage>();
            var serverSawClient = new ManualResetEventSlim();
            var clientSawServer = new ManualResetEventSlim();
            // Handlers are attached before Start so that a connect or message raised right after
            // starting cannot be missed.
            server.ClientConnected += s => serverSawClient.Set();
            server.ClientMessageReceived += (s, m) => atServer.Add(m);
            client.ServerConnected += c => clientSawServer.Set();
            client.ServerMessageReceived += (c, m) => atClient.Add(m);
            try
            {
                server.Start();
                Assert.False(client.HasBeenStarted);
                client.Start();
                // Both flags must be set within the timeout; the && stops waiting on the client
                // flag once the server wait has failed.
                Assert.True(serverSawClient.Wait(TimeSpan.FromSeconds(10)) && clientSawServer.Wait(TimeSpan.FromSeconds(10)), "pipe did not connect");
                Assert.True(client.IsConnected);

                var id = Guid.NewGuid();
                client.Send(new RunStudyMessage { Id = id, Name = "tile", Filename = "/tmp/study.t7", ResultPath = "/tmp/out" });
                var run = Next<RunStudyMessage>(atServer);
                Assert.Equal(id, run.Id);
                Assert.Equal("/tmp/study.t7", run.Filename);

                // Three messages are sent before any is read, and the reads below expect them on
                // the client in the same order.
                server.Send(new StudyProgressMessage { Id = id, Step = 3, TotalSteps = 12 });
                server.Send(new ContourStudyCompleteMessage { Id = id, ResultCsvPath = "r.csv", RadialResultPath = "radials", ResultCalculationTime = TimeSpan.FromSeconds(2) });
                server.Send(new StudyFailedMessage { Id = id, ErrorId = 7 });
                Assert.Equal(3, Next<StudyProgressMessage>(atClient).Step);
                var complete = Next<ContourStudyCompleteMessage>(atClient);
                Assert.Equal("radials", complete.RadialResultPath);
                Assert.Equal(TimeSpan.FromSeconds(2), complete.ResultCalculationTime);
                Assert.Equal(7, Next<StudyFailedMessage>(atClient).ErrorId);
                Assert.Throws<ArgumentNullException>(() => server.Send(null));
            }
            finally
            {
                client.Stop();
                server.Stop();
            }
        }
    }
}
