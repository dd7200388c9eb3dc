using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;

namespace Lantevan.Tests
{
    public class CaliperMaintenanceTests
    {
        private readonly List<string> events = new List<string>();

        /// <summary>A small S-record file with the version and more lines after S9.</summary>
        private static string Hex(string folder, string name, string version, int records = 8)
        {
            var text = new StringBuilder("S00F000068656C6C6F202020202000003C\r\n");
            for (int i = 0; i < records; i++)
                text.Append("S1130000285F245F2212226A000424290008237C2A\r\n");
            text.Append("S9030000FC\r\n" + version + "\r\nbuilt 01.12.2026\r\n");
            string path = Path.Combine(folder, name);
            File.WriteAllText(path, text.ToString());
            return path;
        }

        [Fact]
        public void CaliperSoftwareIsLoadedWhole()
        {
            using (var caliper = new Caliper(51))
            {
                var hcl = caliper.Engine(out string folder, events);
                string hex = Hex(Path.Combine(folder, "hex"), "app.hex", "V2.15", 100);

                hcl.UpdateCaliperApplication("");

                Assert.Equal(File.ReadAllBytes(hex), File.ReadAllBytes(Path.Combine(caliper.Memory, "app.hex")));
                var percents = events.Where(e => e.StartsWith("Receiving ")).Select(e => int.Parse(e.Split(' ')[1])).ToList();
                Assert.True(percents.Count > 5);
                Assert.Equal(percents.OrderBy(p => p), percents);
                Assert.Equal("TransferReady 100", events.Last());
            }
        }

        [Fact]
        public void StopHexLoadingFromAProgressHandlerCancelsTheLoad()
        {
            using (var caliper = new Caliper(52))
            {
                var hcl = caliper.Engine(out string folder, events);
                hcl.TransferStatusChanged += (o, e) => { if (e.Percent > 10) hcl.stopHexLoading(); };

                hcl.UpdateCaliperApplication(Hex(folder, "app.hex", "V2.15", 100));

                Assert.DoesNotContain("TransferReady 100", events);
                Assert.True(events.Count(e => e.StartsWith("Receiving")) < 5);
                Caliper.Pump(() => !File.Exists(Path.Combine(caliper.Memory, "app.hex")), 5);
            }
        }

        [Fact]
        public void AHexThatCannotBeReadIsAnUpdateError()
        {
            var hcl = Caliper.Engine(59, out string folder, events);
            hcl.UpdateCaliperApplication(Path.Combine(folder, "missing.hex"));
            Assert.StartsWith("CaliperUpdateError", Assert.Single(events));
        }

        [Fact]
        public void WithNoCaliperAnsweringTheLoadWaitsUntilCancelled()
        {
            using (var caliper = new Caliper(53))
            {
                var hcl = caliper.Engine(out string folder, events);
                caliper.Unplug();
                hcl.TransferStatusChanged += (o, e) => { if (events.Count == 2) hcl.stopHexLoading(); };

                hcl.UpdateCaliperApplication(Hex(folder, "app.hex", "V2.15"));

                Assert.Equal(new[] { "WaitingConnect 0", "WaitingConnect 0" }, events);
            }
        }

        [Fact]
        public void VersionStatusComparesTheNewestHexWithTheCalipers()
        {
            using (var caliper = new Caliper(54))
            {
                var hcl = caliper.Engine(out string folder, events);
                string hexFolder = Path.Combine(folder, "hex");
                Assert.Equal(Hcl.ApplicationStatus.UnknownVersion, hcl.CaliperApplicationStatus);
                File.WriteAllText(Path.Combine(hexFolder, "broken.hex"), "S9030000FC\r\n");
                Assert.Equal(Hcl.ApplicationStatus.hexFileReadingError, hcl.CaliperApplicationStatus);
                File.Delete(Path.Combine(hexFolder, "broken.hex"));

                hcl.UpdateCaliperApplication(Hex(hexFolder, "app215.hex", "V2.15"));
                Assert.Equal(Hcl.ApplicationStatus.latestVersion, hcl.CaliperApplicationStatus);
                File.SetLastWriteTime(Hex(hexFolder, "app216.hex", "V2.16"), DateTime.Now.AddMinutes(1));
                Assert.Equal(Hcl.ApplicationStatus.OldVersion, hcl.CaliperApplicationStatus);
                File.SetLastWriteTime(Hex(hexFolder, "app29.hex", "V2.9"), DateTime.Now.AddMinutes(2));
                Assert.Equal(Hcl.ApplicationStatus.CaliperNewer, hcl.CaliperApplicationStatus);
                caliper.Unplug();
                Assert.Equal(Hcl.ApplicationStatus.FailedVersionCheck, hcl.CaliperApplicationStatus);
            }
        }

        [Fact]
        public void SettingsAreWrittenToTheCaliperAndReadBack()
        {
            using (var caliper = new Caliper(55))
            {
                var hcl = caliper.Engine(out _, events);
                Assert.False(hcl.ReadSettingsFromCaliper());
                hcl.Contrast = 7;
                hcl.CountryCode = Hcl.Countrycodes.Sweden;
                hcl.IsTopDiameterEnabled = true;
                hcl.MeasurementDirection = Hcl.Direction.FromTop;
                hcl.Measurer = "Matti";
                hcl.SaveSettingsToCaliper();

                var other = caliper.Engine(out _, events);
                Assert.True(other.ReadSettingsFromCaliper());
                Assert.Equal((7, Hcl.Countrycodes.Sweden, true, Hcl.Direction.FromTop, "Matti", false),
                    (other.Contrast, other.CountryCode, other.IsTopDiameterEnabled, other.MeasurementDirection, other.Measurer, other.IsSignalEnabled));
            }
        }

        [Fact]
        public void EraseDeletesTheMeasurementFilesButNotTheSoftware()
        {
            using (var caliper = new Caliper(56))
            {
                var hcl = caliper.Engine(out string folder, events);
                Hex(caliper.Memory, "app.hex", "V2.15");
                Hqc.Write(caliper.Memory, "1#01012026000000_a.010hqc", Hqc.Xml("M1", "Operator", 1));
                Hqc.Write(Path.Combine(folder, "tmp", "inCaliper"), "1#01012026000000_a.010hqc", Hqc.Xml("M1", "Operator", 1));

                hcl.EraseCaliperMemory();

                Assert.Equal(new[] { "app.hex" }, Directory.GetFiles(caliper.Memory).Select(Path.GetFileName));
                Assert.Equal("", hcl.HQCFilesInCaliper);
            }
        }
    }
}
