using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Lantevan.Tests
{
    /// <summary>The caliper stand-in (stubs/caliper/caliper.sh) on port COM<n>, linked in the working folder.</summary>
    internal sealed class Caliper : IDisposable
    {
        public readonly string Memory = Hqc.NewFolder();
        public readonly int Port;
        private readonly Process process;

        static Caliper()
        {
            // The WMI stand-in lists the ports that these calipers register, and no others.
            Environment.SetEnvironmentVariable("HCL_SERIAL_DEVICES", Hqc.NewFolder());
        }

        public Caliper(int port)
        {
            Port = port;
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "stubs", "caliper", "caliper.sh")))
                dir = Path.GetDirectoryName(dir);
            process = Process.Start(new ProcessStartInfo("bash", $"\"{Path.Combine(dir, "stubs", "caliper", "caliper.sh")}\" {port} \"{Memory}\" \"{Environment.CurrentDirectory}\"") { UseShellExecute = false });
            Pump(() => File.Exists("COM" + port), 10);
            Thread.Sleep(500);
        }

        /// <summary>Stops the Kermit server: the line stays, nothing answers on it.</summary>
        public void Unplug()
        {
            Shell($"pkill -f 'kermit.*{Memory}'");
        }

        public void Dispose()
        {
            Shell("kill " + process.Id);
            process.WaitForExit(5000);
        }

        public static string Shell(string command)
        {
            var shell = Process.Start(new ProcessStartInfo("bash", "-c \"" + command + "\"") { UseShellExecute = false, RedirectStandardOutput = true });
            string output = shell.StandardOutput.ReadToEnd().Trim();
            shell.WaitForExit();
            return output;
        }

        /// <summary>Runs the thread's message loop, where the engine's poll runs, until done.</summary>
        public static void Pump(Func<bool> done, int seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!done())
            {
                Assert.True(DateTime.Now < end, "timed out");
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        /// <summary>An engine on this caliper's port, its folders under a fresh folder, its events in order.</summary>
        public Hcl Engine(out string folder, System.Collections.Generic.List<string> events)
        {
            return Engine(Port, out folder, events);
        }

        public static Hcl Engine(int port, out string folder, System.Collections.Generic.List<string> events)
        {
            folder = Hqc.NewFolder();
            var hcl = new Hcl();
            var s = hcl.InitializationSettings;
            s.TemporaryFolder = Path.Combine(folder, "tmp");
            s.CaliperInputFolder = s.CaliperControlInputFolder = Path.Combine(folder, "in");
            s.CaliperOutputFolder = s.CaliperControlOutputFolder = Path.Combine(folder, "out");
            s.CaliperApplicationFolder = Path.Combine(folder, "hex");
            s.SerialPortNumber = port;
            s.LogFile = true;
            hcl.ErrorOccured += (o, e) => events.Add(e.ErrorCode + " " + e.Text);
            hcl.EngineStatusChanged += (o, e) => events.Add(e.EngineStatus.ToString());
            hcl.CaliperStatusChanged += (o, e) => events.Add(e.CaliperStatus + " " + e.CaliperComPort);
            hcl.TransferStatusChanged += (o, e) => events.Add(e.TransferStatus + " " + e.Percent);
            Assert.True(hcl.InitializeEngine());
            Directory.CreateDirectory(s.CaliperApplicationFolder);
            return hcl;
        }
    }
}
