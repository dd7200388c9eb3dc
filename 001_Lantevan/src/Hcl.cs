/*
 * Drives a serial-attached caliper through the Kermit client. StartEngine opens the port and
 * starts a one-second timer whose Poll pings the caliper and, while it answers, runs MoveFiles.
 * Files pass through three working folders under TemporaryFolder: input *.hqc files are renamed
 * into toCaliper, sent, then parked in inCaliper; measured files are received into fromCaliper,
 * renamed, erased on the caliper, merged per original name into an output folder, and their parts
 * removed. InitializeEngine should run first so those folders exist. Software loading, version
 * checks and settings go through WithCaliper, which shares the engine's port or opens one only for
 * the job.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Text.RegularExpressions;
using Hcl;

namespace Lantevan
{
    /// <summary>
    /// The engine: keeps the caliper connection, takes HQC files from the input folders to the
    /// caliper and the measured ones back, merged, to the output folders, loads the caliper's
    /// software and keeps its settings. Events are raised on the thread that created the engine.
    /// </summary>
    public class Hcl : IDisposable
    {
        public enum EngineState { disabled, readerEnabled, lantevanEnabled }

        public enum EngineEvents { Started, Stopped }

        public enum CaliperState { NotConnected, Connected }

        public enum TransferState { WaitingConnect, SendingData, ReceivingData, Receiving, TransferReady, HqcFileReady, CheckingLicense, LicenseError }

        public enum ErrorCodes { InitializationFailed, TemporaryFilesError, VersionError, ReadFailed, SerialPortConflict, SerialPortOpeningFailed, CaliperUpdateError }

        public enum HarvesterModels { Hexagon }

        public enum ApplicationStatus { UnknownVersion, latestVersion, OldVersion, FailedVersionCheck, CaliperNewer, hexFileReadingError }

        public enum SelectionMethod { Buttons, Jaws }

        public enum Direction { FromButt, FromTop }

        public enum Countrycodes { Finland, Sweden, UnitedKingdom, Germany, France, Spain, Russia, UnitedStates, Poland, Brazil, Estonia, Latvia, Lithuania, CzechRepublic }

        public enum Languages { Finnish, English, Russian }

        public enum caliperTypes { Operator, Auditor }

        public class CaliperConnectionEventArgs : EventArgs
        {
            public CaliperState CaliperStatus { get; internal set; }
            public string CaliperComPort { get; internal set; }
        }

        public class TransferStatusChangedEventArgs : EventArgs
        {
            public TransferState TransferStatus { get; internal set; }
            public int Percent { get; internal set; }
        }

        public class EngineStatusEventArgs : EventArgs
        {
            public EngineEvents EngineStatus { get; internal set; }
        }

        public class ErrorOccurredEventArgs : EventArgs
        {
            public ErrorCodes ErrorCode { get; internal set; }
            public string Text { get; internal set; }
        }

        public class Settings
        {
            public bool IsCaliperSimulationEnabled { get; set; }
            public string MeasurementDeviceVersion { get; set; }
            public string CaliperInputFolder { get; set; }
            public string CaliperOutputFolder { get; set; }
            public int SerialPortNumber { get; set; }
            public bool LogFile { get; set; }
            public bool Debug { get; set; }
            public string TemporaryFolder { get; set; } = "";
            public string CaliperApplicationFolder { get; set; }
            public HarvesterModels MeasurementDeviceName { get; set; }
            public string SchemaFolder { get; set; }
            public bool AdaptiveMeasurement { get; set; }
            public string CaliperControlInputFolder { get; set; }
            public string CaliperControlOutputFolder { get; set; }
        }

        /// <summary>The name of the settings file in the caliper's memory.</summary>
        private const string SettingsFile = "settings.txt";

        /// <summary>
        /// The public properties that SaveSettingsToCaliper and ReadSettingsFromCaliper copy by
        /// reflection; each entry must be the exact name of a property of this class, because
        /// GetProperty is given this string.
        /// </summary>
        private static readonly string[] CaliperSettingNames = { "AutomaticPowerOff", "Contrast", "CountryCode", "IsAutomaticMemoryResetEnabled", "IsBacklightEnabled", "IsDiameterControlEnabled", "IsResultDisplayEnabled", "IsSignalEnabled", "IsTopDiameterEnabled", "Language", "MaxLengthDifference", "MaxDiameterDifference", "MeasurementDirection", "Measurer", "MenuSelectionMethod", "Oversize" };

        private readonly lantevanLib_HqcHandling hqc = new lantevanLib_HqcHandling();
        private readonly lantevanLib_DirectoryAndFileHandling files = new lantevanLib_DirectoryAndFileHandling();
        private readonly lantevanLib_CaliperFilesHandling caliperFiles = new lantevanLib_CaliperFilesHandling();
        private readonly masserlib_logfiles log = new masserlib_logfiles("hcl.log", 2000);
        /// <summary>
        /// Null means no port is open; WithCaliper uses this to decide whether it must open and
        /// close a port of its own.
        /// </summary>
        private SerialPort port;
        /// <summary>
        /// Made together with the port and cleared with it; Poll and MoveFiles compare a captured
        /// copy with this field to notice that the port went away.
        /// </summary>
        private lantevanLib_Kermit kermit;
        private string comPort = "";
        /// <summary>
        /// A WinForms timer, so Tick and therefore Poll run on the thread whose message loop
        /// created it.
        /// </summary>
        private System.Windows.Forms.Timer pollTimer;
        /// <summary>
        /// Set while Poll runs, so a tick that arrives during a running Poll returns at once
        /// instead of starting a second exchange on the same line.
        /// </summary>
        private bool polling;
        /// <summary>
        /// Set by stopHexLoading; read by UpdateCaliperApplication's waiting loop and by its send's
        /// cancel callback.
        /// </summary>
        private bool hexStop;

        public event EventHandler<ErrorOccurredEventArgs> ErrorOccured;
        public event EventHandler<EngineStatusEventArgs> EngineStatusChanged;
        public event EventHandler<CaliperConnectionEventArgs> CaliperStatusChanged;
        public event EventHandler<TransferStatusChangedEventArgs> TransferStatusChanged;

        public Settings InitializationSettings { get; } = new Settings();
        public EngineState EngineStatus { get; private set; } = EngineState.disabled;
        public CaliperState CaliperStatus { get; private set; } = CaliperState.NotConnected;

        public int AutomaticPowerOff { get; set; }
        public int Contrast { get; set; }
        public Countrycodes CountryCode { get; set; }
        public bool IsAutomaticMemoryResetEnabled { get; set; }
        public bool IsBacklightEnabled { get; set; }
        public bool IsDiameterControlEnabled { get; set; }
        public bool IsResultDisplayEnabled { get; set; }
        public bool IsSignalEnabled { get; set; }
        public bool IsTopDiameterEnabled { get; set; }
        public Languages Language { get; set; }
        public int MaxLengthDifference { get; set; }
        public int MaxDiameterDifference { get; set; }
        public Direction MeasurementDirection { get; set; }
        public string Measurer { get; set; } = "";
        public SelectionMethod MenuSelectionMethod { get; set; }
        public int Oversize { get; set; }

        /// <summary>
        /// Every working folder of the engine lies under TemporaryFolder.
        /// </summary>
        private string Folder(string name) { return Path.Combine(InitializationSettings.TemporaryFolder, name); }

        /// <summary>The names of the files that lie in the caliper, as the engine sent them.</summary>
        public string HQCFilesInCaliper
        {
            // Gives only file names without paths, and an empty string when inCaliper has not been
            // made yet.
            get { return Directory.Exists(Folder("inCaliper")) ? string.Join(", ", Directory.GetFiles(Folder("inCaliper")).Select(Path.GetFileName)) : ""; }
        }

        private void Log(string text)
        {
            // Nothing is logged unless LogFile is set; the log goes to LogFiles under the
            // temporary folder.
            if (InitializationSettings.LogFile)
                log.WriteLogFile_V001(Folder("LogFiles"), text);
        }

        private void Error(ErrorCodes code, string text)
        {
            // Errors are logged before listeners hear of them.
            Log(code + ": " + text);
            ErrorOccured?.Invoke(this, new ErrorOccurredEventArgs { ErrorCode = code, Text = text });
        }

        private void Transfer(TransferState state, int percent)
        {
            TransferStatusChanged?.Invoke(this, new TransferStatusChangedEventArgs { TransferStatus = state, Percent = percent });
        }

        private void Engine(EngineEvents status)
        {
            Log("Engine " + status);
            EngineStatusChanged?.Invoke(this, new EngineStatusEventArgs { EngineStatus = status });
        }

        /// <summary>Makes the engine's working folders and the input and output folders.</summary>
        public bool InitializeEngine()
        {
            var s = InitializationSettings;
            try
            {
                // The four user folders are optional and skipped when null or empty;
                // CreateDirectory leaves an existing folder as it is.
                foreach (string folder in new[] { Folder("toCaliper"), Folder("inCaliper"), Folder("fromCaliper"), Folder("LogFiles"), s.CaliperInputFolder, s.CaliperOutputFolder, s.CaliperControlInputFolder, s.CaliperControlOutputFolder })
                {
                    if (!string.IsNullOrEmpty(folder))
                        Directory.CreateDirectory(folder);
                }
            }
            catch (Exception ex)
            {
                // A failure stops at that folder, so the folders after it in the list are not
                // made.
                Error(ErrorCodes.TemporaryFilesError, ex.Message);
                return false;
            }
            Log("Engine initialized, " + s.TemporaryFolder);
            return true;
        }

        /// <summary>
        /// Opens the caliper's port: "COM" and SerialPortNumber, or the Prolific adapter's port
        /// when the number is 0. A failure is raised as SerialPortOpeningFailed when report is on.
        /// </summary>
        private bool OpenPort(bool report)
        {
            int number = InitializationSettings.SerialPortNumber;
            // Number 0 asks for a search by friendly name; when its result does not parse,
            // TryParse leaves number at 0.
            if (number == 0)
                int.TryParse(new lantevanLib_RegisteryHandling().SearchSerialPortWithFriendlyName_V001("Prolific USB-to-Serial Comm Port"), out number);
            comPort = "COM" + number;
            try
            {
                // A missing port is thrown here so it takes the same failure path and report as a
                // port that won't open.
                if (number == 0)
                    throw new IOException("No caliper port found");
                // The Kermit client works on BaseStream and sets the stream's read timeout itself
                // for each exchange, so 2000 ms is only the starting value.
                port = new SerialPort(comPort, 9600, Parity.None, 8, StopBits.One) { ReadTimeout = 2000, WriteTimeout = 2000 };
                port.Open();
                kermit = new lantevanLib_Kermit(port.BaseStream);
                Log("Port " + comPort + " opened");
                return true;
            }
            catch (Exception ex)
            {
                // Leaving port null lets the next StartEngine or WithCaliper try again.
                port = null;
                if (report)
                    Error(ErrorCodes.SerialPortOpeningFailed, comPort + " " + ex.Message);
                return false;
            }
        }

        private void ClosePort()
        {
            try
            {
                // An IOException while closing is ignored so that both fields are still cleared.
                port?.Close();
            }
            catch (IOException)
            {
            }
            port = null;
            // Clearing kermit is what a running MoveFiles sees as line != kermit, and it then
            // cancels its transfers.
            kermit = null;
        }

        /// <summary>
        /// Runs job on the caliper, opening the port for it when the engine has not. A failure of
        /// the job is raised as error when one is given, else only logged; report raises a port
        /// that can't be opened.
        /// </summary>
        private T WithCaliper<T>(Func<T> job, T failed, bool report = false, ErrorCodes? error = null)
        {
            // True when this call owns the port; when the engine already holds one, the job shares
            // it and it stays open afterwards.
            bool opened = port == null;
            if (opened && !OpenPort(report))
                return failed;
            try
            {
                return job();
            }
            catch (Exception ex)
            {
                if (error.HasValue)
                    Error(error.Value, ex.Message);
                else
                    Log(ex.Message);
                // The same failed value is returned for a port that won't open and for a job that
                // throws, so callers can't tell the two apart.
                return failed;
            }
            finally
            {
                // Only a port opened by this call is closed, also after an exception.
                if (opened)
                    ClosePort();
            }
        }

        public bool StartEngine(bool erase = false)
        {
            // A port that is already open is reused.
            if (port == null && !OpenPort(true))
                return false;
            // With erase, the caliper's *hqc files and inCaliper are cleared before polling
            // starts.
            if (erase)
                EraseCaliperMemory();
            EngineStatus = EngineState.lantevanEnabled;
            Engine(EngineEvents.Started);
            // An earlier timer is disposed so that a second StartEngine does not leave two timers
            // polling.
            pollTimer?.Dispose();
            pollTimer = new System.Windows.Forms.Timer { Interval = 1000 };
            pollTimer.Tick += (sender, e) => Poll();
            pollTimer.Start();
            return true;
        }

        public void StopEngine()
        {
            // The timer goes first so that no further Poll starts on a port that is being closed.
            pollTimer?.Dispose();
            pollTimer = null;
            ClosePort();
            EngineStatus = EngineState.disabled;
            CaliperStatus = CaliperState.NotConnected;
            Engine(EngineEvents.Stopped);
        }

        public void Dispose()
        {
            // Stopping also raises Stopped; a disabled engine only has a port that may have been
            // left open to close.
            if (EngineStatus != EngineState.disabled)
                StopEngine();
            ClosePort();
        }

        /// <summary>Asks whether the caliper is there and, while it is, moves the files.</summary>
        private void Poll()
        {
            // Ticks do nothing while the engine has no port.
            if (polling || port == null)
                return;
            polling = true;
            // The client is captured once for the whole tick, so a kermit that is cleared or
            // replaced meanwhile shows as line != kermit.
            lantevanLib_Kermit line = kermit;
            try
            {
                bool connected = CaliperStatus == CaliperState.Connected;
                // Exchange tries retries + 1 times: a connected caliper gets two tries of 700 ms,
                // an absent one a single 300 ms try per tick. The state and event change only when
                // the answer differs from the stored state.
                if (line.Ping(connected ? 700 : 300, connected ? 1 : 0) != connected)
                {
                    CaliperStatus = connected ? CaliperState.NotConnected : CaliperState.Connected;
                    Log("Caliper " + CaliperStatus + ", " + comPort);
                    CaliperStatusChanged?.Invoke(this, new CaliperConnectionEventArgs { CaliperStatus = CaliperStatus, CaliperComPort = comPort });
                }
                // Files move only while connected and only on the client this tick started with.
                if (CaliperStatus == CaliperState.Connected && line == kermit)
                    MoveFiles(line);
            }
            catch (Exception ex)
            {
                // Failures, including those in MoveFiles, are only logged; files left in toCaliper
                // or fromCaliper are handled again on a later tick.
                Log("Poll: " + ex.Message);
            }
            finally
            {
                polling = false;
            }
        }

        /// <summary>
        /// Three steps run in order: rename the input files into toCaliper, send everything in
        /// toCaliper, then receive, rename, merge and deliver the measured files.
        /// </summary>
        private void MoveFiles(lantevanLib_Kermit line)
        {
            var s = InitializationSettings;
            // Directory.Exists drops unset or missing folders, and Distinct keeps one folder set
            // as both input folders from being read twice.
            foreach (string folder in new[] { s.CaliperInputFolder, s.CaliperControlInputFolder }.Where(Directory.Exists).Distinct())
            {
                foreach (string file in Directory.GetFiles(folder, "*.hqc"))
                {
                    string waitLog = "";
                    // A file for which WaitForFile_V001 returns false is left where it is and
                    // tried again on a later tick.
                    if (!files.WaitForFile_V001(file, ref waitLog))
                        continue;
                    var keys = new List<string>();
                    var categories = new deflogMeasurementCategories();
                    hqc.readStemKeysFromFile(file, ref keys, ref categories, 1);
                    // The new name comes from the checked file name, the stem keys and the
                    // categories read from the file.
                    string name = hqc.muodostaHQCTiedostonnimi(hqc.checkFileName(Path.GetFileName(file), 0), keys, categories, Folder("toCaliper"));
                    File.Move(file, Path.Combine(Folder("toCaliper"), name));
                    Log(file + " -> toCaliper " + name);
                }
            }

            // Everything in toCaliper is sent, including files an earlier failed tick left there;
            // a file reaches inCaliper only after SendFile returns.
            foreach (string file in Directory.GetFiles(Folder("toCaliper")))
            {
                line.SendFile(Path.GetFileName(file), File.ReadAllBytes(file), p => Transfer(TransferState.SendingData, p), () => line != kermit);
                string sent = Path.Combine(Folder("inCaliper"), Path.GetFileName(file));
                // File.Delete does not throw for a missing file, so this only replaces an older
                // copy with the same name.
                File.Delete(sent);
                File.Move(file, sent);
                Log("Sent " + Path.GetFileName(file));
            }

            // The measured files, by the original name behind the first '_', and whether an
            // auditor measured them.
            var measured = new Dictionary<string, bool>();
            // The names returned are those of files received whole; the cancel callback stops the
            // batch once kermit changes.
            foreach (string name in line.ReceiveFiles("*hqc", Folder("fromCaliper"), p => Transfer(TransferState.ReceivingData, p), () => line != kermit))
            {
                string file = Path.Combine(Folder("fromCaliper"), name);
                var categories = new deflogMeasurementCategories();
                hqc.getM2M3(file, ref categories);
                // A file without M2 or M3 measurements, or without '_' in its name, is deleted
                // here and, as no erase command is sent for it, stays on the caliper.
                if (!categories.M2 && !categories.M3 || name.IndexOf('_') < 0)
                {
                    File.Delete(file);
                    continue;
                }
                var keys = new List<string>();
                hqc.readStemKeysFromFile(file, ref keys, ref categories, 1);
                // Example: "3_stand.hqc" gives the original "stand.hqc" and, below, the key
                // "stand".
                string original = name.Substring(name.IndexOf('_') + 1);
                File.Move(file, Path.Combine(Folder("fromCaliper"), hqc.muodostaHQCTiedostonnimi(original, keys, categories, Folder("fromCaliper"))));
                // The server reads the name as a pattern: its pattern characters are quoted.
                line.Generic('E', Regex.Replace(name, @"[\\\[\]{}*?]", @"\$0"));
                Log("Received measured " + name);
                string key = Path.GetFileNameWithoutExtension(original);
                // An original counts as auditor-measured once any of its parts has M3: parts with
                // false, then true, then false give true.
                measured[key] = measured.ContainsKey(key) && measured[key] || categories.M3;
            }

            foreach (var original in measured)
            {
                // For the key "stand" the pattern is "*_stand.*", which matches every part of that
                // original in fromCaliper and inCaliper.
                string pattern = "*_" + original.Key + ".*";
                string errors = "";
                string merged = hqc.mergeHQC_V001(Folder("fromCaliper"), ref errors, pattern);
                // Merge errors are raised as ReadFailed, and the merged file is moved all the
                // same.
                if (errors != "")
                    Error(ErrorCodes.ReadFailed, errors);
                // The control output folder is used only when a part was auditor-measured and that
                // folder is set; otherwise the normal output folder is used.
                string outFolder = original.Value && !string.IsNullOrEmpty(s.CaliperControlOutputFolder) ? s.CaliperControlOutputFolder : s.CaliperOutputFolder;
                // Backslashes in the merged path are turned into the platform separator before the
                // file name is taken.
                string target = Path.Combine(outFolder, hqc.checkFileName(Path.GetFileName(merged.Replace('\\', Path.DirectorySeparatorChar)), 1));
                File.Delete(target);
                File.Move(merged, target);
                // The received parts and the copies of what was sent are removed, so
                // HQCFilesInCaliper no longer lists them.
                foreach (string part in Directory.GetFiles(Folder("fromCaliper"), pattern).Concat(Directory.GetFiles(Folder("inCaliper"), pattern)))
                    File.Delete(part);
                Log("Merged " + target);
                // Each merged original raises HqcFileReady and then TransferReady.
                Transfer(TransferState.HqcFileReady, 100);
                Transfer(TransferState.TransferReady, 100);
            }
        }

        /// <summary>Deletes the caliper's measurement files and empties inCaliper.</summary>
        public void EraseCaliperMemory()
        {
            // No port failure is reported, so with no caliper only the remote erase is skipped,
            // and inCaliper is emptied anyway.
            WithCaliper(() => { kermit.Generic('E', "*hqc"); return true; }, false);
            if (Directory.Exists(Folder("inCaliper")))
            {
                foreach (string file in Directory.GetFiles(Folder("inCaliper")))
                    File.Delete(file);
            }
            Log("Caliper memory erased");
        }

        /// <summary>Tells the software load running to stop at its next packet.</summary>
        public void stopHexLoading()
        {
            hexStop = true;
        }

        private string NewestHex()
        {
            string folder = InitializationSettings.CaliperApplicationFolder;
            // Picks the hex with the latest write time; null when the folder is unset, missing or
            // holds no hex file.
            return string.IsNullOrEmpty(folder) || !Directory.Exists(folder) ? null : new DirectoryInfo(folder).GetFiles("*.hex").OrderByDescending(f => f.LastWriteTime).Select(f => f.FullName).FirstOrDefault();
        }

        /// <summary>
        /// Loads caliper software, the newest *.hex in CaliperApplicationFolder when path is empty,
        /// into the caliper in place of the one it holds.
        /// </summary>
        public void UpdateCaliperApplication(string path)
        {
            if (string.IsNullOrEmpty(path))
                path = NewestHex() ?? "";
            var lines = new List<string>();
            if (!caliperFiles.ReadExtraLinesFromHex_V001(path, lines))
            {
                Error(ErrorCodes.CaliperUpdateError, "Cannot read " + path);
                return;
            }
            // Cleared before each load so that an earlier stop does not cancel this one.
            hexStop = false;
            WithCaliper(() =>
            {
                // Waits without limit, one 1000 ms ping per try, until the caliper answers or
                // stopHexLoading is called; each failed try raises WaitingConnect with 0 percent.
                while (!kermit.Ping(1000, 0))
                {
                    if (hexStop)
                        return false;
                    Transfer(TransferState.WaitingConnect, 0);
                }
                try
                {
                    // The software files the caliper holds are erased before the new one is sent.
                    kermit.Generic('E', "*.hex");
                }
                catch (IOException ex)
                {
                    // The caliper answers so when it holds no software file.
                    Log(ex.Message);
                }
                // A stop during the send makes SendFile return false, and no TransferReady is
                // raised.
                if (!kermit.SendFile(Path.GetFileName(path), File.ReadAllBytes(path), p => Transfer(TransferState.Receiving, p), () => hexStop))
                    return false;
                Log("Caliper software loaded: " + path);
                Transfer(TransferState.TransferReady, 100);
                return true;
            }, false, true, ErrorCodes.CaliperUpdateError);
        }

        private static Version VersionOf(List<string> lines)
        {
            // Only the first extra line is read. "v1.2.3 rc" gives 1.2.3, "Rev 7" gives 7.0
            // because Version needs at least two parts, and a line with no digits gives 0.0.
            Match number = Regex.Match(lines.FirstOrDefault() ?? "", @"\d+(\.\d+)+|\d+");
            return number.Success ? new Version(number.Value.Contains(".") ? number.Value : number.Value + ".0") : new Version(0, 0);
        }

        /// <summary>The newest hex in CaliperApplicationFolder compared with the one the caliper holds.</summary>
        public ApplicationStatus CaliperApplicationStatus
        {
            get
            {
                string newest = NewestHex();
                var lines = new List<string>();
                // Without a local hex, UnknownVersion is returned before the caliper is asked.
                if (newest == null)
                    return ApplicationStatus.UnknownVersion;
                // A hex without extra lines after S9 has no version to compare.
                if (!caliperFiles.ReadExtraLinesFromHex_V001(newest, lines) || lines.Count == 0)
                    return ApplicationStatus.hexFileReadingError;
                return WithCaliper(() =>
                {
                    string folder = Folder("fromCaliper");
                    // The caliper's hex files are fetched into fromCaliper; only the first one is
                    // read, and all of them are deleted afterwards.
                    List<string> held = kermit.ReceiveFiles("*.hex", folder, p => { }, () => false);
                    var heldLines = new List<string>();
                    bool read = held.Count > 0 && caliperFiles.ReadExtraLinesFromHex_V001(Path.Combine(folder, held[0]), heldLines);
                    held.ForEach(f => File.Delete(Path.Combine(folder, f)));
                    if (!read)
                        return ApplicationStatus.OldVersion;
                    int compared = VersionOf(lines).CompareTo(VersionOf(heldLines));
                    // Example: folder 1.3 and caliper 1.2 compare above 0, which gives OldVersion;
                    // equal versions give latestVersion; a newer caliper gives CaliperNewer. A
                    // port failure or an exception gives FailedVersionCheck.
                    return compared == 0 ? ApplicationStatus.latestVersion : compared > 0 ? ApplicationStatus.OldVersion : ApplicationStatus.CaliperNewer;
                }, ApplicationStatus.FailedVersionCheck);
            }
        }

        /// <summary>Writes the caliper settings to the caliper as one file, a line "name=value" each.</summary>
        public void SaveSettingsToCaliper()
        {
            // Values are written with ToString, so enums appear by name and bools as True or
            // False, for example "Language=English"; lines are joined with CRLF.
            string text = string.Join("\r\n", CaliperSettingNames.Select(n => n + "=" + GetType().GetProperty(n).GetValue(this)));
            // False comes from a port that won't open or from a failed send; the cancel callback
            // never stops this send.
            if (!WithCaliper(() => kermit.SendFile(SettingsFile, System.Text.Encoding.UTF8.GetBytes(text), p => { }, () => false), false))
                Error(ErrorCodes.ReadFailed, "Caliper settings not saved");
        }

        /// <summary>Reads the caliper's settings file back into the settings; false when there is none or no answer.</summary>
        public bool ReadSettingsFromCaliper()
        {
            string folder = Folder("fromCaliper");
            return WithCaliper(() =>
            {
                // When the caliper has no settings file, nothing is changed and false is returned.
                if (kermit.ReceiveFiles(SettingsFile, folder, p => { }, () => false).Count == 0)
                    return false;
                string file = Path.Combine(folder, SettingsFile);
                // Lines are split at the first '=' only, so a value may hold '='; lines whose name
                // is not in the list are skipped.
                foreach (string[] setting in File.ReadAllLines(file).Select(l => l.Split(new[] { '=' }, 2)).Where(l => CaliperSettingNames.Contains(l[0])))
                {
                    var property = GetType().GetProperty(setting[0]);
                    // Enums are parsed by name and the rest by Convert.ChangeType. A bad value
                    // throws; WithCaliper then logs it and returns false, and the settings applied
                    // before it keep their new values.
                    property.SetValue(this, property.PropertyType.IsEnum ? Enum.Parse(property.PropertyType, setting[1]) : Convert.ChangeType(setting[1], property.PropertyType));
                }
                File.Delete(file);
                return true;
            }, false);
        }
    }
}
