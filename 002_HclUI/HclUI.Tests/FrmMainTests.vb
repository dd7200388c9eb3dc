Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' HclUI's frmMain as the program builds it, run from the test folder (where HclUI.exe and
''' LantevanHcl.dll lie) with the program's settings in Mono's registry.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' The settings key under HKEY_CURRENT_USER. Dispose deletes it after every test, so each test
    ''' starts with no settings and gets the program's defaults.
    ''' </summary>
    Private Const SettingsKey As String = "SOFTWARE\Lantevan\OfficeHcl"
    ''' <summary>
    ''' xUnit builds a new instance for each test, so the GUID gives every test its own input,
    ''' output, memory and devices folders.
    ''' </summary>
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "hclui-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' StartCaliper sets this through its ByRef argument. It stays Nothing in tests that start no
    ''' caliper, and Dispose kills a process only when it is set.
    ''' </summary>
    Private caliper As Process

    Public Sub New()
        ' The WMI stand-in lists only the ports that the test's own caliper registers.
        Directory.CreateDirectory(Path.Combine(work, "devices"))
        ' The variable is process-wide, so each new instance replaces the previous test's folder.
        ' The assembly attribute turns off parallel tests, so no two tests ever read each other's
        ' value.
        Environment.SetEnvironmentVariable("HCL_SERIAL_DEVICES", Path.Combine(work, "devices"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the system kill command on the caliper's process id and waits for that command to
        ' finish before the registry key is removed.
        If caliper IsNot Nothing Then Process.Start("kill", caliper.Id.ToString()).WaitForExit()
        ' Passing False means a test that never wrote settings can still clean up without an
        ' exception.
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
    End Sub

    ''' <summary>
    ''' Shows a new form and pumps messages until it is visible, for at most 10 seconds. The extra
    ''' DoEvents handles messages posted while the form appeared, before the test inspects it.
    ''' </summary>
    Private Shared Function Started() As HclUI.frmMain
        Dim form As New HclUI.frmMain()
        form.Show()
        Pump(Function() form.Visible, 10)
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Plain mode passes "" as the mode, where the Lista tests pass "ptl ". The process goes into
    ''' the caliper field for Dispose, and the caliper's memory folder is returned.
    ''' </summary>
    Private Function StartCaliper(port As Integer) As String
        Return Harness.StartCaliper("", port, work, caliper)
    End Function

    <Fact>
    Public Sub AFirstStartWritesTheDefaultsAndShowsTheFinnishTabs()
        ' Deleting the key first makes the program see a first start, whatever earlier tests left
        ' behind.
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        Dim form = Started()
        Try
            ' The tab captions are compared in order.
            Assert.Equal({"Mittasakset", "Lataus", "Asetukset"}, form.tcOffice.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
            Assert.StartsWith(FileVersionInfo.GetVersionInfo(GetType(HclUI.frmMain).Assembly.Location).ProductVersion & " V", form.Text)
            Dim key = Registry.CurrentUser.OpenSubKey(SettingsKey)
            ' The expected path is joined with a literal backslash, so the assertion expects that
            ' separator even under Mono.
            Assert.Equal(Application.StartupPath & "\CaliperInput", key.GetValue("CaliperInputFolder"))
            Assert.Equal(Application.StartupPath & "\CaliperOutput", key.GetValue("CaliperOutputFolder"))
        Finally
            ' Closing in Finally keeps a failed assertion from leaving the form open for later
            ' tests.
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheEngineStartsOnShownAndTakesAnHqcThroughTheCaliper()
        Dim memory = StartCaliper(61)
        ' The caliper folders are pointed into this test's work folder and saved before the form
        ' is created, so the form built afterwards finds them.
        Dim settings = HclUI.moSettings.LueAsetukset()
        settings.caliperInputFolder = Path.Combine(work, "in")
        settings.caliperOutputFolder = Path.Combine(work, "out")
        HclUI.moSettings.TallennaAsetukset(settings)
        Dim form = Started()
        Try
            ' The hqc file is dropped only after the engine reports the caliper connected.
            Pump(Function() form.ToolStripStatusLabel1.Text = "Mittasakset yhdistetty", 10)
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "stand.hqc"), Path.Combine(work, "in", "stand_3.hqc"))
            ' Exactly one hqc file must reach the caliper's memory within 30 seconds.
            Pump(Function() Directory.GetFiles(memory, "*hqc").Length = 1, 30)
            Dim sent = Directory.GetFiles(memory, "*hqc")(0)
            ' Simulates a measurement: the quoted "Machine" becomes "Operator" in a temporary
            ' file. The file is then deleted and moved back under the sent name, so the changed
            ' content appears under that name in one step.
            File.WriteAllText(Path.Combine(memory, "measuring"), File.ReadAllText(sent).Replace("""Machine""", """Operator"""))
            File.Delete(sent)
            File.Move(Path.Combine(memory, "measuring"), sent)
            ' The engine must bring the changed file back into the output folder under its input
            ' name, stand_3.hqc, and then report the transfer as ready.
            Pump(Function() File.Exists(Path.Combine(work, "out", "stand_3.hqc")), 30)
            Pump(Function() form.ToolStripStatusLabel1.Text = "Siirto valmis", 10)

            ' Leaving the caliper tab stops the engine.
            form.tcOffice.SelectedTab = form.tcOffice_Loader
            ' The button caption going back to "Start" is how the test sees that the engine
            ' stopped.
            Assert.Equal("Start", form.btnStart.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WithNoCaliperPortSelectingTheCaliperTabAgainRetries()
        Dim form = Started()
        Try
            ' No caliper is started here, so the devices folder is empty. Within 10 seconds the
            ' second status label must show the serial-port error.
            Pump(Function() form.ToolStripStatusLabel2.Text <> "", 10)
            Assert.StartsWith("Sarjaporttia ei voi avata,", form.ToolStripStatusLabel2.Text)
            form.tcOffice.SelectedTab = form.tcOffice_Settings
            ' Clearing the label before going back to the caliper tab proves that the second
            ' message comes from a new attempt.
            form.ToolStripStatusLabel2.Text = ""
            form.tcOffice.SelectedTab = form.tcOffice_Caliper
            Assert.StartsWith("Sarjaporttia ei voi avata,", form.ToolStripStatusLabel2.Text)
            Assert.Equal("Start", form.btnStart.Text)

            ' An engine library that can't be read stops the start with the reason in the log.
            form.chkShowDebugWindow.Checked = True
            ' The engine library is moved aside only while the tabs are switched. Finally puts it
            ' back even if switching throws, so later tests still load it.
            Dim dll = Path.Combine(Application.StartupPath, "LantevanHcl.dll")
            File.Move(dll, dll & ".away")
            Try
                form.tcOffice.SelectedTab = form.tcOffice_Settings
                form.tcOffice.SelectedTab = form.tcOffice_Caliper
            Finally
                File.Move(dll & ".away", dll)
            End Try
            ' The debug window was ticked above, so the load failure naming the library shows in
            ' its text box.
            Assert.Contains("LantevanHcl.dll", form.txtDebugWindow.Text)
            Assert.Equal("Start", form.btnStart.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LoadSendsTheHexToTheCaliper()
        Dim memory = StartCaliper(62)
        Dim hex = Path.Combine(work, "app.hex")
        ' Three text lines. The test only checks that the caliper's memory ends up with the same
        ' text, byte for byte.
        File.WriteAllText(hex, "S1130000285F245F2212226A000424290008237C2A" & vbCrLf & "S9030000FC" & vbCrLf & "V2.15" & vbCrLf)
        Dim form = Started()
        Try
            form.tcOffice.SelectedTab = form.tcOffice_Loader
            ' Puts the file at the top of the path list and selects it, as a user's choice would.
            form.cmdPolku.Items.Insert(0, hex)
            form.cmdPolku.SelectedIndex = 0
            ' Port entries read COM, the number, then the adapter name. If the caliper was not
            ' listed, IndexOf gives -1 and no port is selected.
            form.cmbSerialPort.SelectedIndex = form.cmbSerialPort.Items.IndexOf("COM62 Lantevan Caliper")
            ' The assertions follow at once with no pumping, so the whole load must finish inside
            ' the click.
            form.cmdAsenna.PerformClick()
            Assert.Equal(("Valmis", 100, "Lataus valmis"), (form.lblHexLataus.Text, form.ProgressBar1.Value, form.ToolStripStatusLabel1.Text))
            Assert.Equal(File.ReadAllText(hex), File.ReadAllText(Path.Combine(memory, "app.hex")))
            ' A successful load stores the file's path under LastHex.
            Assert.Equal(hex, Registry.CurrentUser.OpenSubKey(SettingsKey).GetValue("LastHex"))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FoldersAreSavedWhenTheSettingsTabIsLeftAndTheHistoryOnClose()
        ' There is no Finally here, because Close is part of what is tested: closing writes the
        ' path history and the remaining folders.
        Dim form = Started()
        form.tcOffice.SelectedTab = form.tcOffice_Settings
        ' Typing alone writes nothing; the input folder is saved when the settings tab is left.
        form.txtPathReadFrom.Text = "/tmp/typed in"
        form.tcOffice.SelectedTab = form.tcOffice_Loader
        Assert.Equal("/tmp/typed in", Registry.CurrentUser.OpenSubKey(SettingsKey).GetValue("CaliperInputFolder"))

        ' History is saved as entries that each end in a semicolon, so the single entry
        ' "/tmp/b.hex" is stored as "/tmp/b.hex;".
        form.cmdPolku.Items.Insert(0, "/tmp/b.hex")
        form.txtPathWriteTo.Text = "/tmp/written"
        form.txtPathReadFromAuditor.Text = "/tmp/auditor in"
        form.txtPathWriteToAuditor.Text = "/tmp/auditor out"
        form.Close()
        Dim key = Registry.CurrentUser.OpenSubKey(SettingsKey)
        Assert.Equal(("/tmp/b.hex;", "/tmp/written"), (key.GetValue("History"), key.GetValue("CaliperOutputFolder")))
        Assert.Equal(("/tmp/auditor in", "/tmp/auditor out"), (key.GetValue("CaliperControl_InputFolder"), key.GetValue("CaliperControl_OutputFolder")))
    End Sub

    <Fact>
    Public Sub TheTrayMenuListsTodaysReportsAndTheDocumentsMenuTheDocuments()
        ' These folders sit in the shared startup folder beside the program, so the Finally block
        ' deletes them even when an assertion fails.
        Dim report = Path.Combine(Application.StartupPath, "report")
        Dim documents = Path.Combine(Application.StartupPath, "Documents")
        Directory.CreateDirectory(report)
        Directory.CreateDirectory(documents)
        ' Reports are matched on today's date written as ddMMyyyy inside the file name.
        Dim today = Date.Now.ToString("ddMMyyyy")
        File.WriteAllText(Path.Combine(report, "Report_A_" & today & ".pdf"), "")
        File.WriteAllText(Path.Combine(documents, "manual.pdf"), "")
        File.WriteAllText(Path.Combine(documents, "notes.txt"), "")
        Dim form = Started()
        Try
            ' Both files become menu items, the .txt as well as the .pdf, named by file name in
            ' this order.
            Assert.Equal({"manual.pdf", "notes.txt"}, form.ToolStripMenuItem1.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text))
            form.systemTrayMenu.Show(form, 0, 0)
            ' The item reads the ddMMyyyy date regrouped as dd.MM.yyyy in brackets, then a space
            ' and the full file name.
            Assert.Equal("[" & today.Substring(0, 2) & "." & today.Substring(2, 2) & "." & today.Substring(4) & "] Report_A_" & today & ".pdf",
                         form.systemTrayMenuShowReport.DropDownItems(0).Text)
            form.systemTrayMenu.Close()
            ' Closing the menu must hide it at once.
            Assert.False(form.systemTrayMenu.Visible)
        Finally
            form.Close()
            Directory.Delete(report, True)
            Directory.Delete(documents, True)
        End Try
    End Sub

    <Fact>
    Public Sub ThePtlListButtonStartsLista()
        ' Lista's build puts it in HclUI's build folder under report; here it is put beside the tests' HclUI.
        Dim built = Path.Combine(Application.StartupPath, "..", "..", "..", "..", "src", "bin",
                                 Path.GetFileName(Path.GetDirectoryName(Application.StartupPath)), "net48", "report")
        ' Copies Lista's build output into a report folder beside the tested HclUI, overwriting
        ' copies left by earlier runs.
        Dim report = Path.Combine(Application.StartupPath, "report")
        Directory.CreateDirectory(report)
        For Each file In Directory.GetFiles(built)
            IO.File.Copy(file, Path.Combine(report, Path.GetFileName(file)), True)
        Next
        Dim form = Started()
        Try
            form.tcOffice.SelectedTab = form.tcOffice_Settings
            ' Comparing the count of open forms before and after the click shows that the button
            ' opened no message box or other form in this process.
            Dim boxes = Application.OpenForms.Count
            form.btnPtlLista.PerformClick()
            Assert.Equal(boxes, Application.OpenForms.Count)
            ' pgrep -f matches any command line that contains Lista.exe's path and prints one
            ' process id per line. An empty result means Lista is not running yet.
            Dim running = Function() Process.Start(New ProcessStartInfo("pgrep", "-f " & Path.Combine(report, "Lista.exe")) With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd().Trim()
            Pump(Function() running() <> "", 10)
            ' Split with no arguments splits on whitespace, so every matching process is killed
            ' and Lista does not outlive the test.
            For Each id In running().Split()
                Process.GetProcessById(CInt(id)).Kill()
            Next
        Finally
            form.Close()
            Directory.Delete(report, True)
        End Try
    End Sub

    <Fact>
    Public Sub SetTextPutsTheEngineStatusesInTheStatusBar()
        Dim form = Started()
        Try
            ' Builds a message of level 0, then the status, then a tab-separated log line whose
            ' last field is the detail. SetText runs synchronously, and the first status label is
            ' read straight after.
            Dim shown = Function(status As String) As String
                            form.SetText("0;" & status & ";[00: 00:00.000] " & vbTab & "event" & vbTab & status & vbTab & "COM9 gone")
                            Return form.ToolStripStatusLabel1.Text
                        End Function
            Assert.Equal("Mittasakset yhdistetty", shown("Connected"))
            Assert.Equal("Mittasakset eivät ole yhdistetty", shown("NotConnected"))
            ' Statuses that carry a percentage are matched on their leading word. TransferReady
            ' and HqcFileReady both read as ready, while ReceivingData and SendingData keep the
            ' percentage.
            Assert.Equal("Siirto valmis", shown("TransferReady 100%"))
            Assert.Equal("Siirto valmis", shown("HqcFileReady 100%"))
            Assert.Equal("Vastaanotetaan 40%", shown("ReceivingData 40%"))
            Assert.Equal("Lähetetään 5%", shown("SendingData 5%"))
            Assert.Equal("Odotetaan mittasaksia", shown("WaitingConnect 0%"))
            Assert.Equal("Virhe hqc-tiedoston lukemisessa", shown("ReadFailed"))
            ' Started and SerialPortOpeningFailed leave the first label empty. The port failure
            ' goes to the second label instead, with the last tab field "COM9 gone" appended.
            Assert.Equal("", shown("Started"))
            Assert.Equal("", shown("SerialPortOpeningFailed"))
            Assert.Equal("Sarjaporttia ei voi avata,COM9 gone", form.ToolStripStatusLabel2.Text)
            ' Away from the caliper tab, even a status that would otherwise show leaves the first
            ' label empty.
            form.tcOffice.SelectedTab = form.tcOffice_Settings
            Assert.Equal("", shown("NotConnected"))
            ' Level 1 reaches the log only.
            form.SetText("1;Connected;x")
            Assert.Equal("", form.ToolStripStatusLabel1.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LoadResStringFallsBackToTheEnglishListAndMarksAMissingKey()
        ' The form is never shown, so LoadResString needs no visible window.
        Dim form As New HclUI.frmMain()
        Assert.Equal("Lataa", form.LoadResString("Load"))
        ' An unknown key gives "??" instead of throwing.
        Assert.Equal("??", form.LoadResString("No_such_key"))
    End Sub

    <Fact>
    Public Sub SettingsAreKeptInTheRegistry()
        ' Saving and then reading back must return all three values unchanged, including the
        ' semicolon at the end of History.
        Dim saved = HclUI.moSettings.LueAsetukset()
        saved.caliperInputFolder = "/tmp/read here"
        saved.caliperOutputFolder = "/tmp/write here"
        saved.History = "a.hex;b.hex;"
        HclUI.moSettings.TallennaAsetukset(saved)
        Dim read = HclUI.moSettings.LueAsetukset()
        Assert.Equal(("/tmp/read here", "/tmp/write here", "a.hex;b.hex;"), (read.caliperInputFolder, read.caliperOutputFolder, read.History))
    End Sub

    <Fact>
    Public Sub ThePortListNamesTheCalipersAdapter()
        ' The returned memory folder is not needed; this call is here so that COM8 is registered
        ' in the devices folder.
        StartCaliper(8)
        Dim form As New HclUI.frmMain()
        ' The port table is built first, and the combo is then filled from it with "8" as the port
        ' to select.
        form.muodostaSarjaporttiTaulukko(1, True)
        form.muodostaSarjaporttiCombo(form.cmbSerialPort, "8", 0)
        Assert.Equal("COM8 Lantevan Caliper", form.cmbSerialPort.Text)
    End Sub
End Class
