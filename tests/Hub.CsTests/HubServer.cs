/*
 * Starts a server project's built dll as a child process on a free loopback port, for the hub
 * tests. The constructor picks the port and calls Start. ServerDll walks up from the test's base
 * directory to find the built dll. Start launches it through dotnet and blocks until the port
 * accepts TCP connections. Stop kills the process but keeps Port, so Start can bring the same
 * server back at the same address, which the reconnect tests rely on. Dispose only calls Stop.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace Hub.CsTests
{
    /// <summary>Runs the replacement hub (stubs/PollHubServer), or another stand-in of stubs/, on 127.0.0.1 on a free port.</summary>
    public sealed class HubServer : IDisposable
    {
        private Process _process;
        private readonly string _name;
        private readonly Func<int, string> _args;
        public int Port { get; }
        public string Url => "http://127.0.0.1:" + Port + "/";

        /// <summary>
        /// The public constructor runs the PollHubServer project with "--port N". The internal one
        /// lets a test choose another project and its command line, given the port.
        /// </summary>
        public HubServer() : this("PollHubServer", port => $"--port {port}") { }

        internal HubServer(string name, Func<int, string> args)
        {
            _name = name;
            _args = args;
            // Binding to port 0 makes the OS pick a free port. The listener is stopped before
            // Start so the child process can bind that port itself.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Start();
        }

        private string ServerDll()
        {
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (dir != null && !Directory.Exists(Path.Combine(dir.FullName, "stubs", _name, "bin"))) dir = dir.Parent;
            if (dir == null) throw new FileNotFoundException("stubs/" + _name + " is not built.");
            var bin = Path.Combine(dir.FullName, "stubs", _name, "bin");
            // The build of the tests' own BUILD_SLOT (bin/<slot>/Debug beside bin/<slot>/Debug of the tests), else the newest.
            var testsBin = Path.Combine(dir.FullName, "tests", "Hub.CsTests", "bin") + Path.DirectorySeparatorChar;
            var baseDir = AppDomain.CurrentDomain.BaseDirectory;
            // With a base directory of tests/Hub.CsTests/bin/X/Debug/..., the part after bin/ is
            // reused under stubs/<name>/bin, giving stubs/<name>/bin/X/Debug/.../<name>.dll. When
            // the tests run from elsewhere, own is null.
            var own = baseDir.StartsWith(testsBin) ? Path.Combine(bin, baseDir.Substring(testsBin.Length), _name + ".dll") : null;
            if (own != null && File.Exists(own)) return own;
            // Falls back to the most recently written <name>.dll anywhere under bin; First throws
            // if none is there.
            return new DirectoryInfo(bin).GetFiles(_name + ".dll", SearchOption.AllDirectories).OrderByDescending(f => f.LastWriteTimeUtc).First().FullName;
        }

        public void Start()
        {
            var dll = ServerDll();
            // DOTNET_HOST_PATH is used as the host when set, else dotnet from PATH. The working
            // directory is the dll's folder.
            _process = Process.Start(new ProcessStartInfo(Environment.GetEnvironmentVariable("DOTNET_HOST_PATH") ?? "dotnet", $"\"{dll}\" {_args(Port)}")
            {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, WorkingDirectory = Path.GetDirectoryName(dll),
            });
            // Output and error are redirected, so they are read asynchronously; otherwise the
            // child could block once a pipe buffer fills.
            _process.BeginOutputReadLine();
            _process.BeginErrorReadLine();
            // Tries a TCP connect every 100 ms for up to 30 seconds. The first connection that
            // succeeds returns at once.
            for (var until = DateTime.UtcNow.AddSeconds(30); DateTime.UtcNow < until; Thread.Sleep(100))
            {
                try { using (new TcpClient("127.0.0.1", Port)) return; } catch (SocketException) { }
            }
            throw new TimeoutException("The replacement hub did not start.");
        }

        public void Stop()
        {
            if (_process == null) return;
            // Kill is skipped for a process that already exited; InvalidOperationException, which
            // these calls give when no process is associated, is swallowed.
            try { if (!_process.HasExited) { _process.Kill(); _process.WaitForExit(10000); } } catch (InvalidOperationException) { }
            _process.Dispose();
            // Clearing the field makes a second Stop, or Dispose after Stop, return early. It also
            // marks that Start may run again.
            _process = null;
        }

        public void Dispose() => Stop();
    }
}
