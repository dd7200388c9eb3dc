using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace Lantevan.Tests
{
    public class EngineTests
    {
        private static readonly XNamespace Ns = "urn:skogforsk:stanford2010";
        private readonly List<string> events = new List<string>();

        private static int[] StemKeysOf(string file)
        {
            return XDocument.Load(file).Descendants(Ns + "Stem").Select(s => (int)s.Element(Ns + "StemKey")).ToArray();
        }

        private static string[] HqcIn(string folder)
        {
            return Directory.GetFiles(folder, "*hqc").Select(Path.GetFileName).ToArray();
        }

        private Hcl Started(Caliper caliper, out string folder)
        {
            var hcl = caliper.Engine(out folder, events);
            Assert.True(hcl.StartEngine());
            Caliper.Pump(() => hcl.CaliperStatus == Hcl.CaliperState.Connected, 10);
            return hcl;
        }

        [Fact]
        public void AnHqcGoesToTheCaliperAndComesBackMeasuredAndMerged()
        {
            using (var caliper = new Caliper(41))
            {
                var hcl = Started(caliper, out string folder);
                Hqc.Write(Path.Combine(folder, "in"), "stand_1.hqc", Hqc.Xml("M1", "Machine", 1, 2));

                Caliper.Pump(() => HqcIn(caliper.Memory).Length == 1, 30);
                string name = HqcIn(caliper.Memory)[0];
                Assert.Matches(@"^1#2#\d{14}_stand\[1\.100hqc$", name);
                Assert.Equal(name, hcl.HQCFilesInCaliper);

                string measured = Hqc.Write(caliper.Memory, "measuring", Hqc.Xml("M1", "Operator", 1, 2));
                File.Delete(Path.Combine(caliper.Memory, name));
                File.Move(measured, Path.Combine(caliper.Memory, name));
                string output = Path.Combine(folder, "out", "stand_1.hqc");
                Caliper.Pump(() => File.Exists(output), 30);

                Assert.Equal(new[] { 1, 2 }, StemKeysOf(output));
                Assert.Empty(HqcIn(caliper.Memory));
                Assert.Equal("", hcl.HQCFilesInCaliper);
                hcl.StopEngine();
                Assert.Equal(new[] { "Started", "Connected COM41", "SendingData 100", "ReceivingData 100", "HqcFileReady 100", "TransferReady 100", "Stopped" },
                    events.Where(e => !e.Contains("Data") || e.EndsWith(" 100")).Distinct());
            }
        }

        [Fact]
        public void ACaliperThatStopsAnsweringIsNotConnected()
        {
            using (var caliper = new Caliper(42))
            {
                var hcl = Started(caliper, out _);
                caliper.Unplug();
                Caliper.Pump(() => hcl.CaliperStatus == Hcl.CaliperState.NotConnected, 10);
                Assert.Equal(new[] { "Started", "Connected COM42", "NotConnected COM42" }, events);
                hcl.StopEngine();
            }
        }

        [Fact]
        public void WithNoPortNumberTheProlificAdaptersPortIsUsed()
        {
            using (var caliper = new Caliper(46))
            {
                // A device with no name, listed before the adapter, is passed over.
                File.WriteAllText(Path.Combine(Environment.GetEnvironmentVariable("HCL_SERIAL_DEVICES"), "COM1"), "");
                var hcl = Caliper.Engine(0, out _, events);
                Assert.True(hcl.StartEngine());
                Caliper.Pump(() => hcl.CaliperStatus == Hcl.CaliperState.Connected, 10);
                hcl.StopEngine();
                Assert.Contains("Connected COM46", events);
                string[] ports = null;
                new lantevanLib_RegisteryHandling().GetSerialPorts_V001(ref ports);
                Assert.Contains(ports, p => p.EndsWith("ttyUSB46"));
            }
        }

        [Fact]
        public void APortThatDoesNotExistIsNotStarted()
        {
            var hcl = Caliper.Engine(49, out _, events);
            Assert.False(hcl.StartEngine());
            Assert.StartsWith("SerialPortOpeningFailed COM49", Assert.Single(events));
            Assert.Equal(Hcl.EngineState.disabled, hcl.EngineStatus);
        }

        [Fact]
        public void AnUnmeasuredFileIsLeftInTheCaliper()
        {
            using (var caliper = new Caliper(43))
            {
                var hcl = Started(caliper, out string folder);
                Hqc.Write(Path.Combine(folder, "in"), "stand.hqc", Hqc.Xml("M1", "Machine", 4));
                Caliper.Pump(() => HqcIn(caliper.Memory).Length == 1, 30);
                int polls = events.Count(e => e == "ReceivingData 100");
                Caliper.Pump(() => events.Count(e => e == "ReceivingData 100") >= polls + 2, 10);
                hcl.StopEngine();

                Assert.Single(HqcIn(caliper.Memory));
                Assert.Equal(HqcIn(caliper.Memory)[0], hcl.HQCFilesInCaliper);
                Assert.Empty(Directory.GetFiles(Path.Combine(folder, "tmp", "fromCaliper")));
                Assert.Empty(Directory.GetFiles(Path.Combine(folder, "out")));
            }
        }

        [Fact]
        public void TwoMeasuredPartsOfOneHqcAreMergedIntoOneOutput()
        {
            using (var caliper = new Caliper(44))
            {
                var hcl = Started(caliper, out string folder);
                Hqc.Write(caliper.Memory, "1#2#01012026000000_stand[2.010hqc", Hqc.Xml("M1", "Operator", 1, 2));
                Hqc.Write(caliper.Memory, "3#01012026000001_stand[2.001hqc", Hqc.Xml("M1", "Auditor", 3));
                string output = Path.Combine(folder, "out", "stand_2.hqc");
                Caliper.Pump(() => File.Exists(output), 30);
                hcl.StopEngine();

                Assert.Equal(new[] { 1, 2, 3 }, StemKeysOf(output).OrderBy(k => k));
                Assert.Empty(HqcIn(caliper.Memory));
                Assert.Empty(Directory.GetFiles(Path.Combine(folder, "tmp", "fromCaliper")));
                Assert.DoesNotContain(events, e => e.StartsWith("ReadFailed"));
            }
        }

        [Fact]
        public void StopEngineClosesThePortAndEndsThePoll()
        {
            using (var caliper = new Caliper(45))
            {
                var hcl = Started(caliper, out string folder);
                string device = Caliper.Shell("readlink -f COM45");
                string openFiles = "readlink -f /proc/" + System.Diagnostics.Process.GetCurrentProcess().Id + "/fd/*";
                Assert.Contains(device, Caliper.Shell(openFiles));
                hcl.StopEngine();

                Assert.DoesNotContain(device, Caliper.Shell(openFiles));
                Assert.Equal((Hcl.EngineState.disabled, Hcl.CaliperState.NotConnected), (hcl.EngineStatus, hcl.CaliperStatus));
                Assert.Equal("Stopped", events.Last());
                string waiting = Hqc.Write(Path.Combine(folder, "in"), "late.hqc", Hqc.Xml("M1", "Machine", 1));
                var end = System.DateTime.Now.AddSeconds(2.5);
                Caliper.Pump(() => System.DateTime.Now > end, 5);
                Assert.True(File.Exists(waiting));
            }
        }
    }
}
