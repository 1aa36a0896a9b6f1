/*
 * Exercises FtpClient's connection life cycle against the shared pyftpdlib fixture and against
 * hand-made TCP listeners. It covers connect and close events, refused logon, absent and silent
 * servers, a multi-line greeting, keep-alive, server facts and message logging. Most checks read
 * back the client's message log through Log and compare whole command lines including their CRLF.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using MELVALOR.Net;
using Xunit;

namespace MELVALOR.Tests
{
    /// <summary>
    /// M1 connect, log on, close; M9 server facts; M10 logs and counters; M11 keep-alive and time-outs.
    /// </summary>
    public class ConnectionTests : IClassFixture<FtpServer>
    {
        private readonly FtpServer server;

        public ConnectionTests(FtpServer server) { this.server = server; }

        /// <summary>
        /// Rewinds the client's message log with MoveFirst and dequeues entries until Eof,
        /// returning their text. Other test classes reuse it, and one test calls it twice on the
        /// same client, each time starting again from the first entry.
        /// </summary>
        internal static List<string> Log(FtpClient client)
        {
            var lines = new List<string>();
            client.MessageLog.MoveFirst();
            while (!client.MessageLog.Eof())
                lines.Add(client.MessageLog.Dequeue().Message);
            return lines;
        }

        /// <summary>
        /// A second Connect on an open connection returns false instead of reconnecting. The three
        /// events must arrive once each, in this exact order.
        /// </summary>
        [Fact]
        public void ConnectLogsOnAndCloseSendsQuit()
        {
            var client = server.Client(ConnectionModes.Passive);
            var events = new List<string>();
            client.ConnectionOpening += (s, e) => events.Add("opening");
            client.ConnectionOpened += (s, e) => events.Add("opened");
            client.ConnectionClosed += (s, e) => events.Add("closed");

            Assert.True(client.Connect());
            Assert.True(client.Connected);
            Assert.False(client.Connect());
            client.Close();

            Assert.False(client.Connected);
            Assert.Equal(new[] { "opening", "opened", "closed" }, events);
            Assert.Contains("QUIT\r\n", Log(client));
        }

        [Fact]
        public void WrongPasswordIsRefused()
        {
            // A bad password makes Connect return false rather than throw. Any later listing on
            // the unconnected client is expected to throw InvalidOperationException.
            var client = server.Client(ConnectionModes.Passive, "wrong");
            Assert.False(client.Connect());
            Assert.False(client.Connected);
            Assert.Throws<InvalidOperationException>(() => new MELVALOR.IO.DirectoryInfo(client, "/").GetFiles());
        }

        [Fact]
        public void NoServerThrowsServerConnectException()
        {
            // FreePort returns a port that was briefly bound and then released, so nothing should
            // be listening there.
            var client = new FtpClient(new BasicFtpLogon("u", "p"), IPAddress.Loopback, FtpServer.FreePort());
            Assert.Throws<ServerConnectException>(() => client.Connect());
            Assert.False(client.Connected);
        }

        [Fact]
        public void SilentServerTimesOut()
        {
            // The listener accepts TCP connections but never sends a greeting, so the client can
            // only give up through its time-out.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                var client = new FtpClient(new BasicFtpLogon("u", "p"), IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port);
                client.TimeOutInterval = 1;
                var started = DateTime.Now;
                Assert.Throws<ServerConnectException>(() => client.Connect());
                // With TimeOutInterval set to 1, the throw must come no sooner than 0.9 s and no
                // later than 10 s after Connect starts.
                Assert.InRange((DateTime.Now - started).TotalSeconds, 0.9, 10);
            }
            finally { listener.Stop(); }
        }

        [Fact]
        public void RepliesWithBlankLinesAndAQuotedFolderWithASpace()
        {
            // a server whose greeting holds an empty line and whose home folder's name holds a space
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            // Answers USER with 331, PASS with 230, PWD with a quoted path that contains a space,
            // and anything else with 250, until QUIT or end of stream. It then sends 221. The
            // greeting is a 220- continuation with an empty line before the final 220 line.
            var serverThread = new Thread(() =>
            {
                using (var connection = listener.AcceptTcpClient())
                {
                    var reader = new StreamReader(connection.GetStream());
                    var writer = new StreamWriter(connection.GetStream()) { AutoFlush = true };
                    writer.Write("220-Welcome\r\n\r\n220 ready\r\n");
                    for (string line; (line = reader.ReadLine()) != null && !line.StartsWith("QUIT");)
                        writer.Write(line.StartsWith("USER") ? "331 password\r\n" : line.StartsWith("PASS") ? "230 in\r\n"
                            : line.StartsWith("PWD") ? "257 \"/my dir\" is the current directory\r\n" : "250 ok\r\n");
                    writer.Write("221 bye\r\n");
                }
            }) { IsBackground = true };
            serverThread.Start();
            try
            {
                var client = new FtpClient(new BasicFtpLogon("u", "p"), IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port);
                Assert.True(client.Connect());
                // the client knows it is in "/my dir" already
                Assert.True(new MELVALOR.IO.DirectoryInfo(client, "/my dir").Exists);
                client.Close();
                // The existence check must be answered without changing directory, so no CWD may
                // appear in the log.
                Assert.DoesNotContain(Log(client), m => m.StartsWith("CWD"));
            }
            finally { listener.Stop(); serverThread.Join(5000); }
        }

        [Fact]
        public void KeepAliveSendsNoOpWhileIdle()
        {
            // With an interval of 1 and a 2500 ms idle sleep, at least one keep-alive period
            // passes, so both a NOOP and a 200 reply are expected in the log.
            var client = server.Client(ConnectionModes.Passive);
            client.KeepAlive = true;
            client.KeepAliveInterval = 1;
            Assert.True(client.Connect());
            Thread.Sleep(2500);
            var log = Log(client);
            client.Close();
            Assert.Contains("NOOP\r\n", log);
            Assert.Contains(log, line => line.StartsWith("200"));
        }

        [Fact]
        public void NoKeepAliveWithoutTheFlag()
        {
            // Only the interval is set and KeepAlive is left untouched, so 1500 ms of idling must
            // produce no NOOP.
            var client = server.Client(ConnectionModes.Passive);
            client.KeepAliveInterval = 1;
            Assert.True(client.Connect());
            Thread.Sleep(1500);
            var log = Log(client);
            client.Close();
            Assert.DoesNotContain("NOOP\r\n", log);
        }

        [Fact]
        public void SystemNameAndHelpAnswers()
        {
            // Before Connect, SystemName is null and CommandError is true. After Connect, the test
            // expects the SYST answer and HELP command lists, including SITE ones, without error
            // flags.
            var client = server.Client(ConnectionModes.Passive);
            Assert.Null(client.SystemName);
            Assert.True(client.CommandList.CommandError);
            Assert.True(client.Connect());
            try
            {
                Assert.Equal("UNIX Type: L8", client.SystemName);
                Assert.Contains("STOR", client.CommandList.Commands);
                Assert.Contains("SITE", client.CommandList.Commands);
                Assert.False(client.CommandList.CommandError);
                Assert.NotNull(client.CommandList.SiteCommands);
                Assert.False(client.CommandList.SiteCommandError);
            }
            finally { client.Close(); }
        }

        [Fact]
        public void MessagesAreLoggedRaisedAndCounted()
        {
            // Captures the sent and received events, and points DebugLogFileName at a randomly
            // named file beside the server root. That file is outside the served folder.
            var client = server.Client(ConnectionModes.Passive);
            var sent = new List<string>();
            var received = new List<string>();
            client.MessageSend += (s, e) => sent.Add(e.Message);
            client.MessageReceive += (s, e) => received.Add(e.Message);
            string logFile = Path.Combine(server.Root, "..", Guid.NewGuid().ToString("N") + ".log");
            client.DebugLogFileName = logFile;
            Assert.True(client.Connect());
            try
            {
                var file = new MELVALOR.IO.FileInfo(client, "/counted.bin");
                file.ReadFrom(new MemoryStream(new byte[3000]));
                file.WriteTo(new MemoryStream());
                // Exactly the 3000 uploaded bytes are counted as sent; for received data only a
                // lower bound is asserted.
                Assert.Equal(3000, client.SendDataLength);
                Assert.True(client.ReceiveDataLength >= 3000);
            }
            finally { client.Close(); }

            // The password is masked in the sent event text, while STOR carries only the file
            // name.
            Assert.Contains("PASS ********\r\n", sent);
            Assert.Contains("STOR counted.bin\r\n", sent);
            Assert.Contains(received, m => m.StartsWith("226"));
            var log = Log(client);
            Assert.Contains("STOR counted.bin\r\n", log);
            // Each raised send or receive event matches one message-log entry, so the counts add
            // up exactly.
            Assert.Equal(sent.Count + received.Count, log.Count);
            // Log has already read to the end. After Clear, Dequeue returns null.
            Assert.True(client.MessageLog.Eof());
            client.MessageLog.Clear();
            Assert.Null(client.MessageLog.Dequeue());
            // The debug file is read after Close and then deleted before its contents are checked,
            // so a failed assertion leaves no file behind.
            string text = File.ReadAllText(logFile);
            File.Delete(logFile);
            Assert.Contains("Logging Start", text);
            Assert.Contains("FileNameCharset  -> shift_jis", text);
            Assert.Contains("STOR counted.bin", text);
        }
    }
}
