/*
 * Starts a pyftpdlib server as a child process on the loopback address, with a fresh temporary
 * root folder, one user with write access and a port picked at run time. It waits until the port
 * accepts connections. xUnit shares one instance across a test class and disposes it at the end,
 * which kills the process and deletes the folder. Client builds FtpClient instances aimed at it.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using MELVALOR.Net;

namespace MELVALOR.Tests
{
    /// <summary>
    /// Debian's python3-pyftpdlib on 127.0.0.1, a free port, a temporary folder and one user.
    /// </summary>
    public sealed class FtpServer : IDisposable
    {
        public const string User = "melvalor";
        public const string Password = "secret";
        public readonly string Root;
        public readonly int Port;
        private readonly Process process;

        public FtpServer()
        {
            Root = Path.Combine(Path.GetTempPath(), "melvalor-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Root);
            Port = FreePort();
            process = Process.Start(new ProcessStartInfo("/usr/bin/python3",
                "-m pyftpdlib -i 127.0.0.1 -p " + Port + " -d " + Root + " -u " + User + " -P " + Password + " -w")
            { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true });
            // Standard error is read asynchronously with an empty handler.
            process.ErrorDataReceived += (s, e) => { };
            process.BeginErrorReadLine();
            // Tries a throwaway TCP connection up to 100 times, 100 ms apart, returning on the
            // first success. After about 10 s without an answer, construction fails.
            for (int i = 0; i < 100; i++)
            {
                try { using (new TcpClient("127.0.0.1", Port)) return; }
                catch (SocketException) { Thread.Sleep(100); }
            }
            throw new InvalidOperationException("pyftpdlib did not start");
        }

        /// <summary>
        /// Binding port 0 makes the operating system choose a free port, which is read back and
        /// released right away.
        /// </summary>
        public static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        public FtpClient Client(ConnectionModes mode, string password = Password)
        {
            // The port range is derived from the server port: port 45123 gives 5123 as the
            // remainder, so the range is 25123 to 45123.
            var client = new FtpClient(new BasicFtpLogon(User, password), IPAddress.Loopback, Port, new PortEntry(20000 + Port % 20000, 40000 + Port % 20000));
            client.ConnectionMode = mode;
            return client;
        }

        public void Dispose()
        {
            // Kill throws InvalidOperationException when the process has already exited, and that
            // is ignored so the folder is still removed.
            try { process.Kill(); process.WaitForExit(); } catch (InvalidOperationException) { }
            Directory.Delete(Root, true);
        }
    }
}
