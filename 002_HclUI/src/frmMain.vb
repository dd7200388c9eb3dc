' Drives a Lantevan.Hcl engine from a Windows form. Load applies settings, builds the menus,
' serial port table and layout, and then subscribes to the engine's error, engine, caliper and
' transfer events. InitializeEngine copies form and saved settings into the shared
' Hcl.InitializationSettings and checks the DLL before the Start button can start the engine. Each
' event handler packs its data into a "level;status;debug" string with makeSetText. SetText splits
' that string, writes the debug part to the debug window and passes the status token to
' changeStatusBarText for the status bar. setEnables switches the controls between the initial,
' running and stopped states.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Ports
Imports System.Management
Imports Lantevan.Hcl
Imports System.Security.Permissions
Imports Lantevan

Partial Public Class frmMain
    Inherits Form

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Receives the message already split by SetText: s(1) is the status token and s(2) is the
    ''' tab-separated debug part. Returns the text for ToolStripStatusLabel1 and falls back to the
    ''' raw token. The tests are not exclusive, so a later match overrides an earlier one. For
    ''' example, "TransferReady 100%" clears ToolStripStatusLabel2 at the first test and then takes
    ''' the Transfer_ready text at the last one.
    ''' </summary>
    Private Function changeStatusBarText(ByVal s() As String) As String
        Dim retText As String
        retText = s(1)

        ' "NotConnected" also contains "Connected", so both exact comparisons sit inside this
        ' branch. Any other token containing "Connected" keeps its raw text.
        If s(1).Contains("Connected") Then
            If s(1) = "Connected" Then
                retText = LoadResString("Caliper_connected")
            End If
            If s(1) = "NotConnected" Then
                ' The not-connected text appears only while the caliper tab is selected. On any
                ' other tab the status bar is cleared.
                If tcOffice.SelectedTab Is tcOffice_Caliper Then
                    retText = LoadResString("Caliper_not_connected")
                Else
                    retText = ""
                End If
            End If

        Else

            If s(1) = "ReadFailed" Then
                retText = LoadResString("Error_reading_hqc_file")
            End If
            If s(1) = "TransferReady 100%" Then
                ToolStripStatusLabel2.Text = ""
            End If
            If s(1) = "InitializationFailed" Then
                ToolStripStatusLabel2.Text = LoadResString("Initialization_failed")
                retText = ""
            End If
            If s(1) = "SerialPortConflict" Or s(1) = "SerialPortOpeningFailed" Then

                Dim d() As String
                ' Under the layout makeSetText builds for HclError, a tab split of s(2) gives the
                ' time, event text, error code and error text, so d(3) is the error text.
                d = Split(s(2), vbTab)
                ToolStripStatusLabel2.Text = LoadResString("Serialport_conflict") + "," + d(3)
            End If
            If s(1) = "Started" Or s(1) = "Stopped" Then
                retText = ""
            End If

            If s(1) = "CaliperUpdateError" Or s(1) = "SerialPortOpeningFailed" Then
                retText = ""
                ' While a load is running, cmdAsenna.Tag holds "Cancel". The click handler is then
                ' called the same way a user click would call it.
                If cmdAsenna.Tag Is "Cancel" Then
                    cmdAsenna_Click(Me, EventArgs.Empty)
                End If
            End If
            ' This matches only the 0% step of WaitingConnect. Later percentages keep their raw
            ' token.
            If s(1).Contains("WaitingConnect 0%") Then
                retText = LoadResString("Waiting")
            End If
            If s(1).Contains("ReceivingData") Then
                ' Replace keeps the percentage suffix, so "ReceivingData 40%" becomes the
                ' Receiving_data text followed by " 40%".
                retText = s(1).Replace("ReceivingData", LoadResString("Receiving_data"))
            End If
            If s(1).Contains("SendingData") Then
                retText = s(1).Replace("SendingData", LoadResString("Sending_data"))
            End If
            ' This test comes last, so it overrides any earlier text for these tokens.
            If s(1).Contains("TransferReady") Or s(1).Contains("HqcFileReady") Then
                retText = LoadResString("Transfer_ready")
            End If

        End If

        Return retText
    End Function

    Public Sub setWarningText(ByVal text As String)
        lblWarning.Text = text
    End Sub
    ''' <summary>
    ''' Expects at least three ';'-separated fields: level, status token and debug text. For
    ''' example, "0;;Simulator initialized" splits into "0", "" and "Simulator initialized", so it
    ''' only reaches the debug window. Level 1 never reaches the status bar, and any token
    ''' containing "Debug" is forced to level 1.
    ''' </summary>
    Public Sub SetText(ByVal text As String)
        Dim s() As String
        s = Split(text, ";")
        If chkShowDebugWindow.Checked = True And s(2) <> "" Then
            txtDebugWindow.AppendText(s(2) + vbNewLine)
        End If
        If s(1).Contains("Debug") Then
            s(0) = "1"
        End If
        ' Only levels 0 and 2 with a non-empty token update the status bar.
        If (s(0) = "0" Or s(0) = "2") And s(1) <> "" Then
            ToolStripStatusLabel1.Text = changeStatusBarText(s)
        End If

        ' DoEvents lets the form repaint while the engine calls that raise these messages are
        ' still running.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Formats the current time as hours, minutes, seconds and milliseconds. At 9:05:03 and 7 ms
    ''' the result is "09: 05:03.007", with a space after the first colon.
    ''' </summary>
    Private Function getTime() As String
        Dim Aika As Date
        Aika = Date.Now
        Return Format(Aika.Hour, "00") & ": " & Format(Aika.Minute, "00") & ":" & Format(Aika.Second, "00") & "." & Format(Aika.Millisecond, "000")
    End Function
    ''' <summary>
    ''' Builds the string SetText parses. For example, level 2 with status "Receiving 40%" gives
    ''' "2;Receiving 40%;[09: 05:03.007] " followed by a tab, the event text, a tab and the debug
    ''' text. A ';' inside any of the texts would shift the fields SetText reads.
    ''' </summary>
    Private Function makeSetText(ByVal eventText As String, ByVal statusBarText As String, ByVal debugText As String, Optional ByVal level As Integer = 0) As String
        Dim s As String = ""
        s = s & level & ";"
        s = s + statusBarText + ";"
        s = s + "[" & getTime() & "] " & vbTab & eventText & vbTab & debugText

        Return s
    End Function
    ''' <summary>
    ''' The status token is the CaliperState name and the debug text is the COM port. Only Connected
    ''' and NotConnected change the tray icon and the cable picture; other states leave them
    ''' unchanged.
    ''' </summary>
    Private Sub hclCaliperStatus(ByVal sender As Object, ByVal e As Lantevan.Hcl.CaliperConnectionEventArgs)
        Dim strText As String = ""

        strText = makeSetText(e.ToString, e.CaliperStatus.ToString, e.CaliperComPort, 0)
        SetText(strText)
        If e.CaliperStatus = CaliperState.Connected Then
            NotifyIcon1.Icon = My.Resources.icon_running
            PictureBox3.Image = My.Resources.cableGreen
        End If
        If e.CaliperStatus = CaliperState.NotConnected Then
            NotifyIcon1.Icon = My.Resources.icon_pause
            PictureBox3.Image = My.Resources.cableDisconnect
        End If
        If strText.Contains("TransferReady") Then
            strText = ""
        End If
    End Sub


    ''' <summary>
    ''' Sorts the caliper output folder's files by creation time, newest first, and returns the
    ''' first one as a string.
    ''' </summary>
    Private Function getNewestFile() As String
        Dim directory = New DirectoryInfo(moSettings.settings.caliperOutputFolder)
        Dim jobStepFiles = directory.GetFiles().OrderByDescending(Function(f) f.CreationTime)

        Return jobStepFiles.ElementAtOrDefault(0).ToString
    End Function
    ''' <summary>
    ''' Works in two modes. While a load is running (cmdAsenna.Tag is "Cancel"), it drives
    ''' ProgressBar1 and the status labels directly. Otherwise it forwards a "State N%" token to
    ''' SetText.
    ''' </summary>
    Private Sub hclTransferStatus(ByVal sender As Object, ByVal e As Lantevan.Hcl.TransferStatusChangedEventArgs)
        Dim strText As String = ""
        Dim debugLevel As Integer = 0

        If cmdAsenna.Tag Is "Cancel" Then
            updateProgressBar(ProgressBar1, CInt(e.Percent), True)

            ' The license check and license error texts are written directly to the status label.
            ' DoEvents repaints the label before the engine continues.
            If e.TransferStatus = TransferState.CheckingLicense Or e.TransferStatus = TransferState.LicenseError Then
                If e.TransferStatus = TransferState.CheckingLicense Then ToolStripStatusLabel1.Text = LoadResString("License_check")
                If e.TransferStatus = TransferState.LicenseError Then ToolStripStatusLabel1.Text = LoadResString("License_error")
                Application.DoEvents()
            ElseIf (e.Percent >= 0) And (e.TransferStatus = TransferState.Receiving) Then
                ToolStripStatusLabel1.Text = LoadResString("Updating_Caliper_Software")
            End If
            ' TransferReady and LicenseError both end the load and re-enable the buttons. Only
            ' TransferReady marks lblHexLataus as ready.
            If e.TransferStatus = TransferState.TransferReady Or e.TransferStatus = TransferState.LicenseError Then
                EnableButtons(True)
                If e.TransferStatus = TransferState.TransferReady Then
                    ToolStripStatusLabel1.Text = LoadResString("Loading_ready")
                    lblHexLataus.Text = LoadResString("Ready")
                Else
                    lblHexLataus.Text = ""
                    ToolStripStatusLabel1.Text = LoadResString("License_error")
                End If
            End If
        Else

            ' Level 2 is used once progress is above zero. Both level 0 and level 2 pass SetText's
            ' status bar filter.
            If e.Percent > 0 Then
                debugLevel = 2
            End If
            strText = makeSetText(e.ToString, e.TransferStatus.ToString & " " & e.Percent & "%", e.TransferStatus.ToString & " " & e.Percent & "%", debugLevel)
            SetText(strText)
        End If

    End Sub
    ''' <summary>
    ''' Uses the EngineStatus name as both the token and the debug text. "Started" and "Stopped" end
    ''' up clearing the status bar in changeStatusBarText.
    ''' </summary>
    Private Sub hclEngine(ByVal sender As Object, ByVal e As Lantevan.Hcl.EngineStatusEventArgs)
        Dim strText As String = ""
        strText = makeSetText(e.ToString, e.EngineStatus.ToString, e.EngineStatus.ToString, 0)
        SetText(strText)
    End Sub

    ''' <summary>
    ''' The two tests are independent. The message "erase textbox" hides and clears txtError and
    ''' btnReset. TemporaryFilesError appends the message and places btnReset directly below
    ''' btnSaveLogData with a 2-pixel gap.
    ''' </summary>
    Private Sub extraErrorMsg(ByVal errorCode As Lantevan.Hcl.ErrorCodes, msg As String)
        If msg = "erase textbox" Then
            txtError.Visible = False
            txtError.Text = ""
            btnReset.Visible = False

        End If
        If errorCode = ErrorCodes.TemporaryFilesError Then
            txtError.Visible = True
            txtError.ReadOnly = True
            txtError.AppendText(msg + vbNewLine)

            btnReset.Text = "Delete temporary files"
            btnReset.Visible = True
            btnReset.Enabled = True
            btnReset.Left = btnSaveLogData.Left
            btnReset.Top = btnSaveLogData.Top + btnSaveLogData.Height + 2
            btnReset.Height = 60

        End If

    End Sub
    ''' <summary>
    ''' VersionError goes only to lblWarning and never reaches the status bar. Other errors carry
    ''' "code, tab, text" as debug text, which is the field changeStatusBarText reads at d(3).
    ''' </summary>
    Private Sub HclError(ByVal sender As Object, ByVal e As Lantevan.Hcl.ErrorOccurredEventArgs)
        Dim strText As String = ""
        If e.ErrorCode = ErrorCodes.VersionError Then
            setWarningText(e.Text)
            Exit Sub
        End If
        strText = makeSetText(e.ToString, e.ErrorCode.ToString, e.ErrorCode.ToString & vbTab & e.Text, 0)
        Me.SetText(strText)

    End Sub

    ''' <summary>
    ''' Saves the settings, then fills the shared Hcl.InitializationSettings. This must happen
    ''' before Hcl.InitializeEngine, which InitializeEngine calls after this method.
    ''' </summary>
    Public Sub initDLL()
        saveSettings()
        ' Simulation is enabled when either simulator checkbox is ticked.
        If chkSimulatorM2.Checked = True Or chkSimulatorM3.Checked = True Then Hcl.InitializationSettings.IsCaliperSimulationEnabled = True Else Hcl.InitializationSettings.IsCaliperSimulationEnabled = False
        ' Formats the version as Major.Minor.Build, for example "2.1.15".
        Hcl.InitializationSettings.MeasurementDeviceVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
        Hcl.InitializationSettings.CaliperInputFolder = moSettings.settings.caliperInputFolder
        Hcl.InitializationSettings.CaliperOutputFolder = moSettings.settings.caliperOutputFolder
        ' The combo index is used directly as an index into serialports, so both must list the
        ' ports in the same order. With nothing selected, SerialPortNumber keeps whatever value it
        ' already had.
        If Me.cmbCaliperPort.SelectedIndex > -1 Then
            Hcl.InitializationSettings.SerialPortNumber = CInt(serialports(cmbCaliperPort.SelectedIndex).rekisteri)
        End If
        Hcl.InitializationSettings.LogFile = True
        Hcl.InitializationSettings.Debug = CheckBox5.Checked
        Hcl.InitializationSettings.TemporaryFolder = Application.StartupPath
        Hcl.InitializationSettings.CaliperApplicationFolder = Me.txtCaliperApplicationFolder.Text
        Hcl.InitializationSettings.MeasurementDeviceName = HarvesterModels.Hexagon
        Hcl.InitializationSettings.SchemaFolder = moSettings.settings.schemaFolder
        Hcl.InitializationSettings.AdaptiveMeasurement = False
        Hcl.InitializationSettings.CaliperControlInputFolder = moSettings.settings.caliperControl_InputFolder
        Hcl.InitializationSettings.CaliperControlOutputFolder = moSettings.settings.caliperControl_OutputFolder

    End Sub

    ''' <summary>
    ''' State 0 is set at Load, state 1 after a successful start, and state 2 after a stop or a
    ''' failed start. Any other value changes nothing.
    ''' </summary>
    Private Sub setEnables(ByVal status As Integer)

        Select Case status

            Case 0
                Button1.Enabled = False
                Button3.Enabled = False
                Button6.Enabled = False
                Button5.Enabled = False
                Button11.Enabled = True
                Button12.Enabled = True
                btnPtlLista.Enabled = True
                btnReset.Enabled = True
                ' In the initial state, the tray menu caption follows the autoStart setting.
                If moSettings.settings.autoStart = "0" Then
                    systemTrayMenuStartStop.Text = LoadResString("Start")
                Else
                    systemTrayMenuStartStop.Text = LoadResString("_Stop")
                End If
            Case 1
                'paths, ports & simulator should be disabled during start
                btnPtlLista.Enabled = False
                txtPathReadFrom.Enabled = False
                txtPathWriteTo.Enabled = False
                btnBrowseReadFolder.Enabled = False
                btnBrowseWriteFolder.Enabled = False
                txtPathReadFromAuditor.Enabled = False
                txtPathWriteToAuditor.Enabled = False
                btnBrowseReadFolderAuditor.Enabled = False
                btnBrowseWriteFolderAuditor.Enabled = False
                cmbCaliperPort.Enabled = False
                chkSimulatorM2.Enabled = False
                chkSimulatorM3.Enabled = False
                chkAutoStart.Enabled = False
                Button5.Enabled = True
                Button12.Enabled = True
                Button11.Enabled = True
                Me.Icon = My.Resources.icon_pause
                NotifyIcon1.Icon = My.Resources.icon_pause
                PictureBox3.Image = My.Resources.cableDisconnect
                systemTrayMenuStartStop.Text = LoadResString("_Stop")
                CheckBox5.Enabled = False
                gbDiameter.Enabled = False
                gbLength.Enabled = False
                GroupBox7.Enabled = False
                GroupBox8.Enabled = False
                checkBoxMenu.Enabled = False
                btnInitializeEngine.Enabled = False
                btnReset.Enabled = False
                btnSaveLogData.Enabled = False
            Case 2
                txtPathReadFrom.Enabled = True
                txtPathWriteTo.Enabled = True
                btnBrowseReadFolder.Enabled = True
                btnBrowseWriteFolder.Enabled = True
                btnPtlLista.Enabled = True
                cmbCaliperPort.Enabled = True
                txtPathReadFromAuditor.Enabled = True
                txtPathWriteToAuditor.Enabled = True
                btnBrowseReadFolderAuditor.Enabled = True
                btnBrowseWriteFolderAuditor.Enabled = True
                Button1.Enabled = False
                Button3.Enabled = False
                Button6.Enabled = False
                Button5.Enabled = False
                Button11.Enabled = True
                Button12.Enabled = True
                CheckBox5.Enabled = True
                gbDiameter.Enabled = True
                gbLength.Enabled = True
                GroupBox7.Enabled = True
                GroupBox8.Enabled = True
                checkBoxMenu.Enabled = True
                chkSimulatorM2.Enabled = True
                chkSimulatorM3.Enabled = True
                chkAutoStart.Enabled = True
                btnInitializeEngine.Enabled = True
                btnReset.Enabled = True
                btnSaveLogData.Enabled = True
                Me.Icon = My.Resources.icon_stop
                NotifyIcon1.Icon = My.Resources.icon_stop
                PictureBox3.Image = My.Resources.cableDisconnect
                systemTrayMenuStartStop.Text = LoadResString("Start")

            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Accepts LantevanHcl.dll only when its ProductVersion equals one of the two literal names.
    ''' Otherwise it shows a message box and logs the DLL's product version through SetText.
    ''' </summary>
    Private Function checkDLLVersion() As Boolean
        Dim retValue As Boolean = False
        Dim dllName As String = ""
        Dim versionInfo As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.StartupPath + "\LantevanHcl.dll")

        If versionInfo.ProductVersion = "Lantevan HCL Office" Then retValue = True
        dllName = "Lantevan HCL Office"
        If versionInfo.ProductVersion = "Lantevan HCL" Then retValue = True
        dllName = "Lantevan"

        If retValue = False Then
            MsgBox(LoadResString("Wrong_DLL"), MsgBoxStyle.Critical, Me.Text)
            SetText("0;;UI=" + dllName + " And DLL=" + versionInfo.ProductVersion)
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Steps in order: clear the status labels, save the simulator file, fill the settings, read
    ''' the DLL version info, log it, check the product name, and call Hcl.InitializeEngine. Any
    ''' failure returns False. Success enables btnStart.
    ''' </summary>
    Private Function InitializeEngine() As Boolean
        Dim success As Boolean = False

        ToolStripStatusLabel1.Text = ""
        ToolStripStatusLabel2.Text = ""
        SaveSimulatorFile()
        initDLL()
        ' If the engine library can't be read, initialization fails with the reason in the log.
        Dim versionInfo As FileVersionInfo = Nothing
        Try
            ' If the DLL's version info can't be read, the exception message goes to the debug log
            ' and initialization stops there.
            versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.StartupPath + "\LantevanHcl.dll")
        Catch ex As Exception
            SetText("0;;" & ex.Message)
            Return success
        End Try

        If Hcl.InitializationSettings.IsCaliperSimulationEnabled = True Then SetText("0;;Simulator initialized")
        SetText("0;;" & Application.StartupPath & ", " & Me.Text & ", " & Application.ProductVersion)
        SetText("0;;" & versionInfo.FileName + ", V" + versionInfo.FileVersion + ", " & versionInfo.ProductVersion)

        If checkDLLVersion() = True Then
            If Hcl.InitializeEngine = True Then
                SetText("0;;Initialize Files:  " & Hcl.HQCFilesInCaliper)
                SetText("0;;Caliper version " & Hcl.CaliperApplicationStatus.ToString)
                SetText("0;;InitializeEngine, Caliper " & Hcl.CaliperStatus.ToString)
                btnStart.Enabled = True
                success = True
            End If

        End If
        Return success
    End Function


    Private Sub btnInitializeEngine_Click(sender As Object, e As EventArgs) Handles btnInitializeEngine.Click
        ' Initialization is offered only while the engine is stopped, which the button caption
        ' shows.
        If btnStart.Text = "Start" Then
            InitializeEngine()
        End If
    End Sub

    ''' <summary>
    ''' The optional btnText lets callers force the caption before the toggle. If InitializeEngine
    ''' fails, the Else branch runs: it stops the engine and leaves the form in the stopped state.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As EventArgs, Optional ByVal btnText As String = "") Handles btnStart.Click
        Dim initializeOK As Boolean = True
        If btnText <> "" Then
            btnStart.Text = btnText
        End If

        If btnStart.Text = "Start" Then
            initializeOK = (InitializeEngine())

        End If

        Dim startfailed As Boolean = False

        If initializeOK = True And btnStart.Text = "Start" Then
            ' chkErase selects between StartEngine() and StartEngine(True). On success the caption
            ' becomes "Stop" and the controls enter the running state.
            If Not chkErase.Checked Then
                If Hcl.StartEngine = True Then

                    SetText("0;;Start, Files: " + Hcl.HQCFilesInCaliper)
                    btnStart.Text = "Stop"
                    setEnables(1)

                Else
                    startfailed = True
                End If
            End If
            If chkErase.Checked = True Then
                If Hcl.StartEngine(True) Then

                    SetText("0;;Start Files: " + Hcl.HQCFilesInCaliper)
                    btnStart.Text = "Stop"
                    setEnables(1)

                Else
                    startfailed = True
                End If
            End If

        Else
            Hcl.StopEngine()
            ' The erase option is cleared after every stop, so it applies to one start only.
            chkErase.Checked = False
            btnStart.Text = "Start"
            setEnables(2)
        End If

        ' A failed start returns the controls to the stopped state.
        If startfailed = True Then
            setEnables(2)
        End If

    End Sub

    ''' <summary>
    ''' Sets tab and menu captions from resource keys. It assumes at least three tab pages and is
    ''' called again after a language change.
    ''' </summary>
    Public Sub setLanguage()
        ' Page Language
        tcOffice.TabPages(0).Text = LoadResString("Transfer_from_caliper")
        tcOffice.TabPages(1).Text = LoadResString("Loader")
        tcOffice.TabPages(2).Text = LoadResString("Settings")
        GroupBox1.Text = LoadResString("Folders")
        btnPtlLista.Text = "PTL-lista"
        Label1.Text = LoadResString("Read_files_from_folder")
        Label2.Text = LoadResString("Write_files_to_folder")
        Label15.Text = LoadResString("Caliper_software")
        Frame3.Text = LoadResString("Serialport")
        cmdAsenna.Text = LoadResString("Load")
        systemTrayMenuShowReport.Text = LoadResString("Show_Reports")
        systemTrayMenuExit.Text = LoadResString("Close")
        systemTrayMenuOpen.Text = LoadResString("Open")
        ToolStripMenuItem1.Text = LoadResString("Documents")
        ToolStripMenuItem2.Text = LoadResString("Language")

    End Sub
    ''' <summary>
    ''' Hides some controls, then sizes the tab control to fit the form. tcOffice starts at 5 and
    ''' moves down to 25 when either menu has items, leaving room for the menu strip.
    ''' </summary>
    Public Sub setForm()

        cmbAdaptiiviset.Visible = False
        Label16.Visible = False
        TabControl1.Visible = False
        setLanguage()

        Me.Height = FORM_H_OFFICE
        Me.Width = 500
        tcOffice.Top = 5
        If ToolStripMenuItem1.DropDownItems.Count > 0 Or ToolStripMenuItem2.DropDownItems.Count > 0 Then
            tcOffice.Top = 25
        End If
        tcOffice.Left = 5
        tcOffice.Height = Me.Height - 70 - tcOffice.Top
        tcOffice.Width = Me.Width - MAXOHJE - tcOffice.Left

        PictureBox3.Image = My.Resources.cableDisconnect
        ToolStripStatusLabel1.Text = ""
        ToolStripStatusLabel2.Text = ""

        ' Each status label takes half the width of the strip.
        ToolStripStatusLabel1.Size = New Size(StatusStrip1.Size.Width * 0.5, ToolStripStatusLabel1.Size.Height)
        ToolStripStatusLabel2.Size = New Size(StatusStrip1.Size.Width * 0.5, ToolStripStatusLabel1.Size.Height)

        systemTrayMenuStartStop.Visible = False

        lblHexLataus.Text = ""

        ' Adding GroupBox1 and btnPtlLista to the third tab moves them there from their current
        ' container, so they are repositioned relative to that tab.
        tcOffice.TabPages(2).Controls.Add(GroupBox1)
        GroupBox1.Top = 10
        GroupBox1.Height = 135

        Label1.Top = 25
        txtPathReadFrom.Top = Label1.Top + MAXOHJE
        btnBrowseReadFolder.Top = Label1.Top + 15
        Label2.Top = Label1.Top + 50
        txtPathWriteTo.Top = Label2.Top + MAXOHJE
        btnBrowseWriteFolder.Top = Label2.Top + 15
        GroupBox1.Enabled = True


        tcOffice.TabPages(2).Controls.Add(btnPtlLista)
        btnPtlLista.Visible = True
        btnPtlLista.Left = 10
        btnPtlLista.Top = GroupBox1.Top + GroupBox1.Height + 5
        btnPtlLista.Height = 45

    End Sub

    ''' <summary>
    ''' Auto start runs after the form is shown, so the form is already visible while the engine
    ''' initializes.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If moSettings.settings.autoStart = "1" Then btnStart_Click(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Appends each line of hqcFiles to ListBox1 without clearing it first, so a second call
    ''' duplicates the entries. If the file is missing, nothing changes.
    ''' </summary>
    Public Sub readListBox()
        If File.Exists(hqcFiles) Then
            ' Read in all the lines.
            Using reader As StreamReader = New StreamReader(hqcFiles)
                ' Read in all the lines.

                ' If we have not reached the end of the file, read the next line from file.
                Do While reader.Peek >= 0

                    ' And add the line of text from file to the ListBox.
                    ListBox1.Items.Add(reader.ReadLine)

                Loop

            End Using
        End If

    End Sub

    ''' <summary>
    ''' The item's Tag holds the index string set by createLanguageMenu; CType converts, for
    ''' example, "2" into 2. The choice is stored and saved before the captions are refreshed.
    ''' </summary>
    Private Sub languageClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As New ToolStripMenuItem
        item = CType(sender, ToolStripMenuItem)
        Dim language As Integer = -1
        language = CType(item.Tag, Integer)
        gLanguage = language
        moSettings.settings.language = language
        moSettings.TallennaAsetukset(moSettings.settings, 2048)
        setLanguage()

    End Sub

    Private Sub createLanguageMenu()
        ' lastIndex is Count minus 2, so the final entry is left out. The four entries of sanastot
        ' give menu items for indexes 0 to 2.
        Dim lastIndex As Integer = sanastot.Count - 1 - 1
        Dim newItem As ToolStripMenuItem
        ToolStripMenuItem2.Text = LoadResString("Language")
        ToolStripMenuItem2.DropDownItems.Clear()
        For i = 0 To lastIndex
            newItem = New ToolStripMenuItem
            newItem.Text = LoadResString(sanastot(i))
            ToolStripMenuItem2.DropDownItems.Add(newItem)
            ToolStripMenuItem2.DropDownItems(i).Tag = CStr(i)
            AddHandler newItem.Click, AddressOf languageClick
        Next
        MenuStrip1.Visible = True
        ToolStripMenuItem2.Visible = True

    End Sub


    Public Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Dim v1 As Integer
        Dim v2 As Integer
        Dim v3 As Integer
        v1 = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileMajorPart
        v2 = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileMinorPart
        v3 = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileBuildPart
        Dim fileV As String = Application.ProductVersion
        Me.Visible = False


        Icon = My.Resources.icon_stop
        fileV = fileV + (" V" & v1 & "." & v2 & "." & v3)
        Me.Text = fileV
        applySettings(True)

        Try
            gLanguage = moSettings.settings.language
        Catch ex As Exception
            gLanguage = 0
        End Try

        updateTabs()


        ReadSimulatorFile()
        ToolStripMenuItem2.Visible = False
        MuodostaOhjeValikko()
        setForm()
        setEnables(0)
        readListBox()
        deletePdfFiles(Application.StartupPath + "\report")

        muodostaSarjaporttiTaulukko(1, True)
        muodostaSarjaporttiCombo(cmbSerialPort, moSettings.settings.serialPort, 0)

        Read_History()

        ' Engine handlers are attached only after the controls are set up, so events can't reach a
        ' half-built form.
        AddHandler Hcl.ErrorOccured, AddressOf HclError
        AddHandler Hcl.EngineStatusChanged, AddressOf hclEngine
        AddHandler Hcl.CaliperStatusChanged, AddressOf hclCaliperStatus
        AddHandler Hcl.TransferStatusChanged, AddressOf hclTransferStatus

        NotifyIcon1.Visible = True
        Me.Visible = True


    End Sub

    ''' <summary>
    ''' serialports runs parallel to cmbCaliperPort; initDLL reads it by the combo's selected index.
    ''' </summary>
    Dim serialports As New List(Of defSerialPort)
    Dim inData As String = ""
    Dim readBuffer As String = "" ' This is where characters will construct to form our "packet". This could be coming from
    ' multiple Data events as this connects to a live stream from the serial port
    Dim stopTransfer As Boolean = False
    Dim quitTransfer As Boolean = False

    Dim connected As Boolean = False

    Dim quitKermit As Boolean = False


    ''' <summary>
    ''' hqcFiles is the list file in the startup folder that readListBox loads into ListBox1.
    ''' </summary>
    Private hqcFiles As String = Application.StartupPath + "\hqcFiles.txt"
    Dim sanastot() As String = {"_FIN", "_ENG", "_RUS", "TEST"}
    Dim OhjeV(20) As Ohje_t
    Dim stmList As New List(Of STMdata)
    Dim polkyt As New List(Of defPolkky)
    Dim eventText As String = ""
    Dim ts As New TraceSource("HclUI")
    ''' <summary>
    ''' This single engine instance holds the initialization settings and raises all the events
    ''' handled above.
    ''' </summary>
    Dim Hcl As New Lantevan.Hcl
    Dim tsText As String = ""
    Private porttiLaskuri As Integer = 0
    Dim SimulatorSettings As SimulatorSettingsProperties


    ''' <summary>
    ''' Deletes every file in the three startup subfolders. When tapa is 1, it also deletes the
    ''' caliper input and output folders' files and reports the count. All listings are taken before
    ''' anything is deleted, so a missing folder shows its exception before any file goes.
    ''' </summary>
    Private Sub deleteFiles(tapa As Integer)
        Dim i As Integer = 0
        Try
            Dim toCaliperFiles As String() = System.IO.Directory.GetFiles(Application.StartupPath + "\toCaliper", "*.*")
            Dim inCaliperFiles As String() = System.IO.Directory.GetFiles(Application.StartupPath + "\inCaliper", "*.*")
            Dim fromCaliperFiles As String() = System.IO.Directory.GetFiles(Application.StartupPath + "\fromCaliper", "*.*")
            Dim caliperInputFiles As String() = System.IO.Directory.GetFiles(moSettings.settings.caliperInputFolder, "*.*")
            Dim caliperOutputFiles As String() = System.IO.Directory.GetFiles(moSettings.settings.caliperOutputFolder, "*.*")

            For Each foundFile As String In toCaliperFiles
                Dim file As New System.IO.FileInfo(foundFile)
                ' The counter is raised before Delete, so a file whose deletion throws is still
                ' counted. For example, 3 + 0 + 2 files reports "5 files deleted".
                i = i + 1
                file.Delete()
            Next

            For Each foundFile As String In inCaliperFiles
                Dim file As New System.IO.FileInfo(foundFile)
                i = i + 1
                file.Delete()
            Next

            For Each foundFile As String In fromCaliperFiles
                Dim file As New System.IO.FileInfo(foundFile)
                i = i + 1

                file.Delete()
            Next
            'Delete it also outside inputfiles -folder

            If tapa = 1 Then

                For Each foundFile As String In caliperInputFiles
                    Dim file As New System.IO.FileInfo(foundFile)
                    i = i + 1

                    file.Delete()
                Next
                For Each foundFile As String In caliperOutputFiles
                    Dim file As New System.IO.FileInfo(foundFile)
                    i = i + 1
                    file.Delete()
                Next

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        ' Only tapa 1 shows a summary; other values delete silently.
        If tapa = 1 Then
            If i = 0 Then
                MsgBox("Files Not found", MsgBoxStyle.Information, Me.Text)
            Else
                MsgBox(i & " files deleted", MsgBoxStyle.Information, Me.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the temporary folders and also the caliper input and output folders, then reports
    ''' the count.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        deleteFiles(1)
    End Sub

End Class
