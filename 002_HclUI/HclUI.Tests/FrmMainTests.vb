Imports System.Threading
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' HclUI's frmMain as the program builds it, run from the test folder (where HclUI.exe and
''' LantevanHcl.dll lie) with the program's settings in Mono's registry.
''' </summary>
Public Class FrmMainTests

    Private Const SettingsKey As String = "SOFTWARE\Lantevan\OfficeHcl"

    Private Shared Sub Pump(done As Func(Of Boolean), seconds As Integer)
        Dim ending As Date = Date.Now.AddSeconds(seconds)
        Do Until done()
            Assert.True(Date.Now < ending, "timed out")
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    Private Shared Function Started() As HclUI.frmMain
        Dim form As New HclUI.frmMain()
        form.Show()
        Pump(Function() form.Visible, 10)
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub AFirstStartWritesTheDefaultsAndShowsTheFinnishTabs()
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        Dim form = Started()
        Try
            Assert.Equal({"Mittasakset", "Lataus", "Asetukset"}, form.tcOffice.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
            Assert.StartsWith(FileVersionInfo.GetVersionInfo(GetType(HclUI.frmMain).Assembly.Location).ProductVersion & " V", form.Text)
            Dim key = Registry.CurrentUser.OpenSubKey(SettingsKey)
            Assert.Equal(Application.StartupPath & "\CaliperInput", key.GetValue("CaliperInputFolder"))
            Assert.Equal(Application.StartupPath & "\CaliperOutput", key.GetValue("CaliperOutputFolder"))
            ' No caliper port here: the status bar says so.
            Pump(Function() form.ToolStripStatusLabel2.Text <> "", 10)
            Assert.StartsWith("Sarjaporttia ei voi avata,", form.ToolStripStatusLabel2.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SetTextPutsTheEngineStatusesInTheStatusBar()
        Dim form = Started()
        Try
            Dim shown = Function(status As String) As String
                            form.SetText("0;" & status & ";[00: 00:00.000] " & vbTab & "event" & vbTab & status & vbTab & "COM9 gone")
                            Return form.ToolStripStatusLabel1.Text
                        End Function
            Assert.Equal("Mittasakset yhdistetty", shown("Connected"))
            Assert.Equal("Mittasakset eivät ole yhdistetty", shown("NotConnected"))
            Assert.Equal("Siirto valmis", shown("TransferReady 100%"))
            Assert.Equal("Siirto valmis", shown("HqcFileReady 100%"))
            Assert.Equal("Vastaanotetaan 40%", shown("ReceivingData 40%"))
            Assert.Equal("Lähetetään 5%", shown("SendingData 5%"))
            Assert.Equal("Odotetaan mittasaksia", shown("WaitingConnect 0%"))
            Assert.Equal("Virhe hqc-tiedoston lukemisessa", shown("ReadFailed"))
            Assert.Equal("", shown("Started"))
            Assert.Equal("", shown("SerialPortOpeningFailed"))
            Assert.Equal("Sarjaporttia ei voi avata,COM9 gone", form.ToolStripStatusLabel2.Text)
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
        Dim form As New HclUI.frmMain()
        Assert.Equal("Lataa", form.LoadResString("Load"))
        Assert.Equal("??", form.LoadResString("No_such_key"))
    End Sub

    <Fact>
    Public Sub SettingsAreKeptInTheRegistry()
        Dim saved = HclUI.moSettings.LueAsetukset()
        saved.caliperInputFolder = "/tmp/read here"
        saved.caliperOutputFolder = "/tmp/write here"
        saved.History = "a.hex;b.hex;"
        HclUI.moSettings.TallennaAsetukset(saved)
        Dim read = HclUI.moSettings.LueAsetukset()
        Assert.Equal(("/tmp/read here", "/tmp/write here", "a.hex;b.hex;"), (read.caliperInputFolder, read.caliperOutputFolder, read.History))
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
    End Sub

    <Fact>
    Public Sub ThePortListNamesTheCalipersAdapter()
        Dim devices = Path.Combine(Path.GetTempPath(), "hclui-tests-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("HCL_SERIAL_DEVICES", devices)
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(dir, "stubs", "caliper", "caliper.sh"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Dim caliper = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(dir, "stubs", "caliper", "caliper.sh") & """ 8 " & devices & "-memory") With {.UseShellExecute = False})
        Dim form As New HclUI.frmMain()
        Try
            Pump(Function() File.Exists(Path.Combine(devices, "COM8")) And File.Exists("/dev/ttyUSB8"), 10)
            form.muodostaSarjaporttiTaulukko(1, True)
            form.muodostaSarjaporttiCombo(form.cmbSerialPort, "8", 0)
            Assert.Equal("COM8 Lantevan Caliper", form.cmbSerialPort.Text)
        Finally
            Process.Start("kill", caliper.Id.ToString()).WaitForExit()
            Environment.SetEnvironmentVariable("HCL_SERIAL_DEVICES", Nothing)
        End Try
    End Sub
End Class
