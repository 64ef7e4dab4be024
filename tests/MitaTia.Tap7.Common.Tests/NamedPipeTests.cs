/*
 * Runs a named-pipe server and client in one process and checks that messages travel both ways,
 * that each side reports the other leaving, and that a client reconnects to a restarted server.
 * Each test uses a fresh Guid pipe name so runs cannot meet each other's pipes. The event handlers
 * run off the test thread, so they only feed BlockingCollections, events or a semaphore. The test
 * thread waits on these with a timeout, so a lost message fails an assertion instead of hanging
 * the run.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;
using MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper;
using Xunit;

namespace MitaTia.Tap7.Common.Tests
{
    [Serializable]
    public class PipeMessage
    {
        /// <summary>
        /// The only payload; the tests compare this text after each trip through the pipe.
        /// </summary>
        public string Text;
    }

    public class NamedPipeTests
    {
        /// <summary>
        /// Upper bound for every wait, in milliseconds; a normal run returns well before it.
        /// </summary>
        private const int Wait_ms = 10000;

        [Fact]
        public void ServerAndClientExchangeMessagesBothWaysThenDisconnect()
        {
            var name = "Tap7CommonTests_" + Guid.NewGuid().ToString("N");
            var server = new NamedPipeServer<PipeMessage>(name);
            var client = new NamedPipeClient<PipeMessage>(name);
            var atServer = new BlockingCollection<string>();
            var atClient = new BlockingCollection<string>();
            var connected = new ManualResetEventSlim();
            var serverSawDisconnect = new ManualResetEventSlim();
            var errors = new ConcurrentQueue<Exception>();

            // The server answers on the connection the message came in on, so "re: ping" reaching
            // the client shows both the receive and the reply path.
            server.ClientMessage += (c, m) => { atServer.Add(m.Text); c.PushMessage(new PipeMessage { Text = "re: " + m.Text }); };
            server.ClientDisconnected += c => serverSawDisconnect.Set();
            // Errors from either end are queued here and must be empty at the end, so a failure
            // inside a handler is not lost.
            server.Error += errors.Enqueue;
            client.ServerMessage += (c, m) => atClient.Add(m.Text);
            client.Connected += c => connected.Set();
            client.Error += errors.Enqueue;
            try
            {
                // Before Start the client must not report a connection.
                Assert.False(client.IsConnected);
                server.Start();
                client.Start();
                Assert.True(connected.Wait(Wait_ms), "client did not connect");
                Assert.True(client.IsConnected);

                string s;
                client.PushMessage(new PipeMessage { Text = "ping" });
                Assert.True(atServer.TryTake(out s, Wait_ms));
                Assert.Equal("ping", s);
                Assert.True(atClient.TryTake(out s, Wait_ms));
                Assert.Equal("re: ping", s);

                // The server-wide push carries no connection argument; with one client connected
                // it should arrive there.
                server.PushMessage(new PipeMessage { Text = "to all" });
                Assert.True(atClient.TryTake(out s, Wait_ms));
                Assert.Equal("to all", s);

                // Stopping the client must raise ClientDisconnected on the server and clear
                // IsConnected on the client.
                client.Stop();
                Assert.True(serverSawDisconnect.Wait(Wait_ms), "server did not see the client go");
                Assert.False(client.IsConnected);
                Assert.Empty(errors);
            }
            finally
            {
                // Runs even after a failed assertion, so the pipe threads of both ends are stopped
                // before the next test.
                client.Stop();
                server.Stop();
            }
        }

        [Fact]
        public void ClientReconnectsToARestartedServer()
        {
            var name = "Tap7CommonTests_" + Guid.NewGuid().ToString("N");
            var client = new NamedPipeClient<PipeMessage>(name);
            // Counts Connected events; the first Wait uses up the first connect, so the later Wait
            // only passes on a second one.
            var connects = new SemaphoreSlim(0);
            var disconnected = new ManualResetEventSlim();
            client.Connected += c => connects.Release();
            client.Disconnected += c => disconnected.Set();
            var server = new NamedPipeServer<PipeMessage>(name);
            var accepted = new ManualResetEventSlim();
            server.ClientConnected += c => accepted.Set();
            try
            {
                // The client starts before any server exists, so it must keep trying until the
                // server comes up.
                client.Start();
                server.Start();
                Assert.True(connects.Wait(Wait_ms), "first connect");
                Assert.True(accepted.Wait(Wait_ms), "server did not accept");
                // Stopping the server must reach the client as a Disconnected event.
                server.Stop();
                Assert.True(disconnected.Wait(Wait_ms), "client did not see the server go");

                // A new server under the same name; the client is never restarted, so the second
                // connect shows it reconnects by itself.
                server = new NamedPipeServer<PipeMessage>(name);
                var atServer = new BlockingCollection<string>();
                server.ClientMessage += (c, m) => atServer.Add(m.Text);
                server.Start();
                Assert.True(connects.Wait(Wait_ms), "no reconnect");
                client.PushMessage(new PipeMessage { Text = "again" });
                string s;
                Assert.True(atServer.TryTake(out s, Wait_ms));
                Assert.Equal("again", s);
            }
            finally
            {
                client.Stop();
                server.Stop();
            }
        }
    }
}
