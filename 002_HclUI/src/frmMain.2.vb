' Runs the main window: folder and file pickers bound to text boxes, copying paths between the
' shared settings object and those boxes, hiding to and restoring from the tray icon, building the
' serialports list and the port combo from it, sending caliper settings through Hcl, keeping a
' file list saved to hqcFiles, and listing report PDFs in the tray menu.
' muodostaSarjaporttiTaulukko must fill serialports before muodostaSarjaporttiCombo reads it, and
' saveSettings maps the combo index back into serialports, so the two must stay in the same order.
' Closing the form writes history, disposes Hcl, then saves settings and the file list.
Imports System.IO.Ports
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Timers
Imports System.Management

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents TabAdaptiivinen As System.Windows.Forms.TabPage

    ''' <summary>
    ''' Raised by one for every warning or error that booksSettingsValidationEventHandler receives.
    ''' </summary>
    Private schemaErrors As Integer
    ''' <summary>
    ''' Filled from CaliperSettings.xml by Button1_Click and then copied field by field into Hcl.
    ''' </summary>
    Public CaliperSettings As CaliperSettingsStruct 'TEMP---------------------------------------------
    ''' <summary>
    ''' Holds only the text read by the latest DataReceived event; each event overwrites it rather
    ''' than appending.
    ''' </summary>
    Private TelineTavu As String
    ''' <summary>
    ''' Set to True by lahetaTimerEvent when its timer elapses; nothing in this class sets it back.
    ''' </summary>
    Private timerStop As Boolean
    Private Sub ShowErrorMessage(f As String, o As String, Optional ex As Exception = Nothing, Optional MessageIcon As System.Windows.Forms.MessageBoxIcon = System.Windows.Forms.MessageBoxIcon.Error)
        Dim messageString As String
        If ex Is Nothing Then
            messageString = f
        Else
            messageString = "1  " & ex.Message & vbCrLf & "2: " & ex.ToString() & vbCrLf & "3: " & ex.Source & vbCrLf & "4: " & ex.TargetSite.ToString & vbCrLf
            messageString &= "5 " & f
        End If
        MessageBox.Show(messageString, o, MessageBoxButtons.OK, MessageIcon)
    End Sub

#Region " Init "
    ''' <summary>
    ''' Every listed page is removed first, so calling this again cannot add tabHCL twice.
    ''' Afterwards only tabHCL is put back, which leaves tabSettings and the listed TabControl2
    ''' pages hidden. TabControl2 itself is hidden once it has no pages left.
    ''' </summary>
    Private Sub updateTabs()
        TabControl1.TabPages.Remove(tabHCL)
        TabControl1.TabPages.Remove(tabSettings)
        TabControl2.TabPages.Remove(TabSimulator)
        TabControl2.TabPages.Remove(tabFiles)
        TabControl2.TabPages.Remove(TabCaliper)
        TabControl2.TabPages.Remove(TabAdaptiivinen)
        TabControl1.TabPages.Add(tabHCL)

        If TabControl2.TabPages.Count = 0 Then
            TabControl2.Visible = False
        End If
    End Sub


    Private Sub initEngine() 'koko filesystemin init poistettu (liikutettu hcl.dll:ään)

    End Sub
    Private Sub setEngine()
    End Sub
#End Region

    Private Sub btnBrowseWriteFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseWriteFolder.Click
        askFolder(txtPathWriteTo)
    End Sub

    Private Sub btnBrowseReadFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseReadFolder.Click
        askFolder(txtPathReadFrom)
    End Sub
    ''' <summary>
    ''' Writes one line per list item to hqcFiles and overwrites the file, because append is False.
    ''' An empty list deletes the file instead of leaving an empty or outdated one.
    ''' </summary>
    Private Sub saveListBox()

        If ListBox1.Items.Count > 0 Then
            Using sw As New IO.StreamWriter(hqcFiles, False)
                For Each item As String In ListBox1.Items
                    sw.WriteLine(item)
                Next
            End Using

        Else
            If IO.File.Exists(hqcFiles) Then
                IO.File.Delete(hqcFiles)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Write_History runs before Hcl is disposed. Settings are then taken from the text boxes, and
    ''' the file list is saved. Hiding NotifyIcon1 removes the tray icon as the program exits.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Write_History()
        Hcl.Dispose()

        saveSettings()
        SaveSimulatorFile()
        saveListBox()
        NotifyIcon1.Visible = False
    End Sub
    ''' <summary>
    ''' tapa 0 opens a folder dialog; tapa 2 does the same but clears the box when the dialog is
    ''' cancelled; tapa 1 opens a file dialog; any other value does nothing. If the current text is
    ''' not an existing path, the dialog starts from Application.StartupPath. For example, tapa 0
    ''' cancelled leaves the text as it was, while tapa 2 cancelled sets it to "".
    ''' </summary>
    Public Sub askFolder(txt As TextBox, Optional tapa As Integer = 0)
        Dim path As String
        If tapa = 0 Or tapa = 2 Then
            path = txt.Text
            If Not IO.Directory.Exists(path) Then
                path = Application.StartupPath
            End If
            FolderBrowserDialog1.SelectedPath = path
            If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
                txt.Text = FolderBrowserDialog1.SelectedPath
            Else
                If tapa = 2 Then txt.Text = ""
            End If
        End If
        If tapa = 1 Then
            path = txt.Text
            If Not IO.File.Exists(path) Then
                path = Application.StartupPath
            End If

            ' In file mode a missing file leaves the startup folder path itself as the proposed
            ' file name.
            OpenFileDialog1.FileName = path
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                txt.Text = OpenFileDialog1.FileName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reloads settings through LueAsetukset(0) only when asked. autoStart is forced to "1"
    ''' whatever was stored, and five folder paths are then shown in their text boxes, the reverse
    ''' of saveSettings.
    ''' </summary>
    Private Sub applySettings(Optional readSettings As Boolean = False)
        If readSettings Then
            settings = LueAsetukset(0)
        End If

        settings.autoStart = "1"
        settings.autoStart = "1"

        txtPathReadFrom.Text = settings.caliperInputFolder
        txtPathWriteTo.Text = settings.caliperOutputFolder
        txtPathReadFromAuditor.Text = settings.caliperControl_InputFolder
        txtPathWriteToAuditor.Text = settings.caliperControl_OutputFolder
        txtCaliperApplicationFolder.Text = settings.caliperApplicationFileFolder
    End Sub
    ''' <summary>
    ''' The stored port is the rekisteri of the serialports entry at the combo's index, so combo
    ''' items must be in serialports order. With no selection (-1), the previously stored port is
    ''' kept. TallennaAsetukset(settings, 0) writes the result.
    ''' </summary>
    Private Sub saveSettings()
        If cmbSerialPort.SelectedIndex > -1 Then settings.serialPort = serialports(cmbSerialPort.SelectedIndex).rekisteri
        settings.caliperControl_InputFolder = txtPathReadFromAuditor.Text
        settings.caliperControl_OutputFolder = txtPathWriteToAuditor.Text
        settings.caliperInputFolder = txtPathReadFrom.Text
        settings.caliperOutputFolder = txtPathWriteTo.Text
        settings.caliperApplicationFileFolder = txtCaliperApplicationFolder.Text
        TallennaAsetukset(settings, 0)
    End Sub

    Private Sub showForm()
        Show()
        WindowState = FormWindowState.Normal

    End Sub

    ''' <summary>
    ''' Minimizing hides the form, so from then on it is reached through the tray icon, where
    ''' showForm calls Show and sets the state back to Normal.
    ''' </summary>
    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If FormWindowState.Minimized = WindowState Then
            Hide()
            Exit Sub
        End If
        If FormWindowState.Normal = WindowState Then
            Exit Sub
        End If
    End Sub
    Private Sub systemTrayMenuOpen_Click(sender As Object, e As EventArgs) Handles systemTrayMenuOpen.Click
        showForm()
    End Sub

    ''' <summary>
    ''' Forwards the tray Start/Stop item to btnStart_Click with an empty third argument.
    ''' </summary>
    Private Sub StopToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles systemTrayMenuStartStop.Click
        btnStart_Click(sender, e, "")
    End Sub

    Private Sub systemTrayMenuExit_Click(sender As Object, e As EventArgs) Handles systemTrayMenuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Normal goes to minimized, which fires Resize and hides the form; minimized is restored
    ''' through showForm. A maximized window is left as it is.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick

        Select Case Me.WindowState
            Case FormWindowState.Normal
                Me.WindowState = FormWindowState.Minimized
                Exit Select
            Case FormWindowState.Minimized
                Me.showForm()
        End Select
    End Sub

    ''' <summary>
    ''' Deserializes CaliperSettings.xml from the startup folder with an XmlSerializer for the
    ''' struct's type, copies each field into Hcl and then calls SaveSettingsToCaliper.
    ''' FileMode.Open throws when the file is missing. Measurer is set to a fixed string instead of
    ''' a value from the file.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'TEMP------------------------------------------------------------------------------------------
        Dim SettingsSaver As New XmlSerializer(CaliperSettings.GetType) 'First declare a Serializer

        Using TextReader As New System.IO.FileStream(Application.StartupPath & "\" & "CaliperSettings.xml", System.IO.FileMode.Open)
            CaliperSettings = SettingsSaver.Deserialize(TextReader) 'Read the Xml saved file containing our settings
        End Using 'Closes the reading stream, also when the file can't be read
        With CaliperSettings
            Hcl.AutomaticPowerOff = .AutomaticPowerOff
            Hcl.Contrast = .Contrast
            Hcl.CountryCode = .CountryCode
            Hcl.IsAutomaticMemoryResetEnabled = .IsAutomaticMemoryResetEnabled
            Hcl.IsBacklightEnabled = .IsBacklightEnabled
            Hcl.IsDiameterControlEnabled = .IsDiameterControlEnabled
            Hcl.IsResultDisplayEnabled = .IsResultDisplayEnabled
            Hcl.IsSignalEnabled = .IsSignalEnabled
            Hcl.IsTopDiameterEnabled = .IsTopDiameterEnabled
            Hcl.Language = .Language
            Hcl.MaxLengthDifference = .MaxLengthDifference
            Hcl.MaxDiameterDifference = .MaxDiameterDifference
            Hcl.MeasurementDirection = .MeasurementDirection
            Hcl.Measurer = "Matti"
            Hcl.MenuSelectionMethod = .MenuSelectionMethod
            Hcl.Oversize = .Oversize
            Hcl.SaveSettingsToCaliper()
        End With
        'end TEMP------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' The five values are written to the debug window only when ReadSettingsFromCaliper returns
    ''' True; on False nothing appears.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        'TEMP------------------------------------------------------------------------------------------
        If Hcl.ReadSettingsFromCaliper() Then
            txtDebugWindow.AppendText("Contrast = " & Hcl.Contrast & vbCrLf)
            txtDebugWindow.AppendText("MaxDiameterDifference = " & Hcl.MaxDiameterDifference & vbCrLf)
            txtDebugWindow.AppendText("Memory = " & Hcl.IsAutomaticMemoryResetEnabled & vbCrLf)
            txtDebugWindow.AppendText("TopDiameter = " & Hcl.IsTopDiameterEnabled & vbCrLf)
            txtDebugWindow.AppendText("CountryCode = " & Hcl.CountryCode & vbCrLf)
        End If

        'end TEMP------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' CaliperApplicationStatus is used directly as an index, so the array order must match its
    ''' numbering, which runs from 0 to 5. A status of 2, for example, shows "OldVersion".
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim statusArray() As String = New String() {"UnknownVersion", "latestVersion", "OldVersion", "FailedVersionCheck", "CaliperNewer", "hexFileReadingError"}
        Label6.Text = statusArray(Hcl.CaliperApplicationStatus)
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        ' Passes an empty string as the argument to UpdateCaliperApplication.
        Hcl.UpdateCaliperApplication("")
    End Sub

    ''' <summary>
    ''' When checked, the debug box gets fixed bounds of 750 by 760 at (480, 16) and the form grows
    ''' to DEBUG_FORM_W by DEBUG_FORM_H. When unchecked, the form returns to a width of 500 and a
    ''' height of FORM_H, and the box is hidden.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowDebugWindow.CheckedChanged
        If chkShowDebugWindow.Checked Then
            txtDebugWindow.Visible = True
            txtDebugWindow.Width = 750
            txtDebugWindow.Height = 760
            txtDebugWindow.Top = 16
            txtDebugWindow.Left = 480
            Me.Width = DEBUG_FORM_W
            Me.Height = DEBUG_FORM_H
        End If
        If chkShowDebugWindow.Checked = False Then
            Me.Width = 500
            Me.Height = FORM_H
            txtDebugWindow.Visible = False
        End If
    End Sub

    'Tällä tapaa voidaan muodostaa comboboxi COM porteille 
    '0=comnimi ja omistajan nimi, 1=vain comnimi, 2=vain 1-99 ei onnistu
    Public Sub muodostaSarjaporttiCombo(sender As System.Windows.Forms.ComboBox, sarjaPortti As String, Optional iTapa As Integer = 0)
        ' Mode 2 lists COM1 to COM99 and selects the item whose text equals sarjaPortti, such as
        ' "COM5", falling back to the first item. Modes 0 and 1 add one item per serialports
        ' entry, its com name, plus the friendly name in mode 0. There sarjaPortti is compared
        ' with rekisteri, the number string such as "5", not with the item text.
        sender.Items.Clear()
        If iTapa = 2 Then
            For aa As Integer = 1 To 99
                sender.Items.Add("COM" & aa)
                If sender.Items(aa - 1).ToString = sarjaPortti Then
                    sender.SelectedIndex = aa - 1
                End If
            Next
            If sender.SelectedIndex = -1 Then
                sender.SelectedIndex = 0
            End If

        End If
        If iTapa = 0 Or iTapa = 1 Then
            For i As Integer = 0 To serialports.Count - 1
                Dim teksti As String = serialports(i).com
                If iTapa = 0 Then teksti &= " " & serialports(i).fName
                Dim sizeF As SizeF
                ' Cuts one character from the end each pass until the text measured in the combo's
                ' font fits its width. "COM3 USB Serial Port" in a narrow combo might end up as
                ' "COM3 USB Ser".
                Do
                    Using g As Graphics = sender.CreateGraphics()
                        sizeF = g.MeasureString(teksti, sender.Font)
                    End Using

                    If sizeF.Width > sender.Width Then
                        teksti = teksti.Substring(0, Len(teksti) - 1)
                    Else
                        Exit Do
                    End If
                Loop While 1 = 1
                sender.Items.Add(teksti)
                ' Items are added in serialports order after Clear, so i is also the combo index.
                ' The -1 test keeps the first match.
                If sender.SelectedIndex = -1 And serialports(i).rekisteri = sarjaPortti Then
                    sender.SelectedIndex = i

                End If
            Next
            ' With no match the first port is selected. An empty list leaves -1, and saveSettings
            ' then keeps the stored port.
            If sender.SelectedIndex < 0 And serialports.Count > 0 Then
                sender.SelectedIndex = 0
            End If
        End If
    End Sub
    'AutoScan=1 =systeemin porttien nimet ja numerit
    'muuten 1-99
    Public Sub muodostaSarjaporttiTaulukko(autoscan As Integer, Optional getFriendlyNames As Boolean = False)
        ' With autoscan 1, each system port name is reduced to "COM" plus its digits; rekisteri
        ' takes the digits and serialPortNumber their value. "COM12" gives rekisteri "12" and
        ' number 12. serialports is cleared here and receives entries only in the friendly-name
        ' branch. Any other autoscan value appends COM1 to COM99 to whatever serialports already
        ' holds.
        Dim curSerialPort As defSerialPort
        Dim newSerialports As New List(Of defSerialPort)
        Dim portToFind As Integer = 0
        If autoscan = 1 Then
            Dim comLista As String() = IO.Ports.SerialPort.GetPortNames
            serialports.Clear()
            newSerialports.Clear()

            For Each vali As String In comLista
                ' Drops the first three characters, then keeps only digits, so "COM7x" becomes
                ' "COM7".
                Dim merkit As String = vali.Substring(3).ToCharArray
                vali = "COM"
                For Each c As Char In merkit
                    If Char.IsDigit(c) Then vali &= c.ToString
                Next
                curSerialPort.com = vali
                curSerialPort.rekisteri = Mid(vali, 4)
                curSerialPort.fName = ""
                curSerialPort.serialPortNumber = CInt(curSerialPort.rekisteri)
                newSerialports.Add(curSerialPort)
            Next
            If getFriendlyNames Then

                Try
                    ' Uses WMI to find Plug and Play devices whose name contains "(COM", the form
                    ' in which Windows names serial devices.
                    Dim deviceEnumerator = New ManagementObjectSearcher(
                                                         "root\cimv2", "SELECT Name FROM Win32_PnPEntity WHERE Name Like '%(COM%'")

                    For Each device As ManagementObject In deviceEnumerator.Get()
                        Dim s As String = device("Name").ToString
                        ' For "USB Serial Port (COM4)", pos is 17 (1-based). Mid from pos + 4
                        ' gives "4)", and dropping the last character leaves "4". Substring(0, pos
                        ' - 2) keeps the 15 characters before the space, "USB Serial Port".
                        Dim pos As Integer = InStr(s, "(COM", CompareMethod.Binary)
                        If pos > 0 Then
                            Dim port As String = Mid(s, pos + 4)
                            port = port.Substring(0, Len(port) - 1)
                            With Me
                                For portToFind = 0 To newSerialports.Count - 1
                                    If port = newSerialports(portToFind).rekisteri Then
                                        curSerialPort = newSerialports(portToFind)
                                        curSerialPort.fName = s.Substring(0, pos - 2)
                                        ' A name containing one particular vendor string gets a
                                        ' fixed display name instead.
                                        If InStr(UCase(s), "PROLIFIC") > 0 Then curSerialPort.fName = "Lantevan Caliper"
                                        ' Devices whose display name contains "BLUETOOTH" leave
                                        ' the search before Add, so they never reach serialports.
                                        If InStr(UCase(curSerialPort.fName), "BLUETOOTH") > 0 Then
                                            Exit For
                                        End If
                                        serialports.Add(curSerialPort) 'ei vaan Bluetooth-liitännät
                                        Exit For
                                    End If
                                Next
                            End With

                        End If
                    Next
                    If serialports.Count > 0 Then
                        ' Sorts by the numeric port number, so COM10 comes after COM9 and not
                        ' after COM1.
                        serialports.Sort(Function(x, y) x.serialPortNumber.CompareTo(y.serialPortNumber)) 'sortataan.

                    End If
                Catch ex As Exception
                    ' A WMI failure is shown in a message box; entries added before the failure
                    ' stay in serialports.
                    MessageBox.Show(ex.Message)
                End Try
            End If
        Else
            For i As Integer = 1 To 99
                curSerialPort.com = "COM" & i
                curSerialPort.rekisteri = i
                curSerialPort.fName = ""
                serialports.Add(curSerialPort)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Every drop-down rescans the ports with friendly names and rebuilds the combo, preselecting
    ''' settings.serialPort. The group box caption shows the "Wait" resource text during the scan,
    ''' and the original caption is put back afterwards.
    ''' </summary>
    Private Sub cmbCaliperPort_DropDown(sender As Object, e As EventArgs) Handles cmbCaliperPort.DropDown
        Dim pohjasarja As String = GroupBox3.Text
        GroupBox3.Text &= " " & LoadResString("Wait")
        muodostaSarjaporttiTaulukko(1, True)
        muodostaSarjaporttiCombo(cmbCaliperPort, settings.serialPort)
        GroupBox3.Text = pohjasarja
    End Sub


    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        askFolder(txtCaliperApplicationFolder)

    End Sub

    ''' <summary>
    ''' Both warnings and errors are written through SetText with the "0;;" prefix and counted in
    ''' schemaErrors. These are the only two XmlSeverityType values.
    ''' </summary>
    Private Sub booksSettingsValidationEventHandler(sender As Object, e As ValidationEventArgs)
        If e.Severity = XmlSeverityType.Warning Then
            SetText("0;;WARNING: ")
            SetText("0;;" & e.Message & vbCrLf)
            schemaErrors += 1
        ElseIf e.Severity = XmlSeverityType.Error Then
            SetText("0;;ERROR: ")
            SetText("0;;" & e.Message & vbCrLf)
            schemaErrors += 1
        End If

    End Sub

    Private Sub btnBrowseReadFolderAuditor_Click(sender As Object, e As EventArgs) Handles btnBrowseReadFolderAuditor.Click
        askFolder(txtPathReadFromAuditor)
    End Sub

    Private Sub btnBrowseWriteFolderAuditor_Click(sender As Object, e As EventArgs) Handles btnBrowseWriteFolderAuditor.Click
        askFolder(txtPathWriteToAuditor)
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        getFilesFromDirectories()
    End Sub
    ''' <summary>
    ''' Lists three subfolders of Hcl's temporary folder plus the input and output folders. The
    ''' latter come from settings, so edits in the text boxes that have not been saved are not
    ''' reflected. A folder's name is written only after GetFiles succeeds, so a missing or
    ''' unreadable folder is skipped silently.
    ''' </summary>
    Private Sub getFilesFromDirectories()
        Dim files(4) As String
        files(0) = Hcl.InitializationSettings.TemporaryFolder & "\" & "toCaliper"
        files(1) = Hcl.InitializationSettings.TemporaryFolder & "\" & "inCaliper"
        files(2) = Hcl.InitializationSettings.TemporaryFolder & "\" & "fromCaliper"
        files(3) = settings.caliperInputFolder
        files(4) = settings.caliperOutputFolder
        For hi As Integer = 0 To files.Count - 1
            Try
                Dim astr() As String = IO.Directory.GetFiles(files(hi), "*.*")
                SetText("0;;" & files(hi))
                For Each file As String In astr
                    Dim fi As New IO.FileInfo(file)
                    SetText("0;;- " & fi.Name)

                Next
            Catch

            End Try
        Next

    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs)
        Me.TopMost = CheckBox2.Checked
    End Sub

    Private Sub btnPlus_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub btnMiinus_Click(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' The tooltip carries the full item text only when it is wider than the list. Otherwise it is
    ''' cleared, so text from an earlier item does not linger.
    ''' </summary>
    Private Sub ListBox1_Click(sender As Object, e As EventArgs) Handles ListBox1.Click
        If ListBox1.SelectedIndex = -1 Then Exit Sub
        Dim s As String = ListBox1.Items(ListBox1.SelectedIndex).ToString
        Dim oGraphics As Graphics = ListBox1.CreateGraphics
        Dim nStringSize As SizeF
        nStringSize = oGraphics.MeasureString(s, ListBox1.Font)
        If nStringSize.Width > ListBox1.ClientRectangle.Width Then
            ToolTip1.SetToolTip(ListBox1, s)
        Else
            ToolTip1.SetToolTip(ListBox1, "")
        End If
        oGraphics.Dispose()
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        Try
            If ListBox1.SelectedIndex = -1 Then Exit Sub
            ' Only the file name is kept, so an item "C:\a\b.xml" is copied to the read folder as
            ' "b.xml".
            Dim fi As String = System.IO.Path.GetFileName(ListBox1.Items(ListBox1.SelectedIndex).ToString)
            ' Copies into the read folder under the same name, overwriting any earlier copy. A
            ' failure is shown.
            IO.File.Copy(ListBox1.Items(ListBox1.SelectedIndex).ToString, txtPathReadFrom.Text & "\" & fi, True)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private Sub eraseCaliperMemory()


    End Sub

    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        Hcl.EraseCaliperMemory()
    End Sub

    Private Sub ReadSimulatorFile()

    End Sub
    Private Sub SaveSimulatorFile()

    End Sub

    Private Sub systemoTrayMenuRestart_Click(sender As Object, e As EventArgs) Handles systemTrayMenuRestart.Click

    End Sub

    ''' <summary>
    ''' The dialog starts in the folder of the selected item, else of the first item, else in the
    ''' startup folder. The chosen file is added only if no item matches it exactly; the comparison
    ''' is case-sensitive, so "C:\A.txt" and "c:\a.txt" both get in.
    ''' </summary>
    Private Sub AddMenuItem_Click(sender As Object, e As EventArgs) Handles AddMenuItem.Click
        Dim pohja As String = Application.StartupPath
        If ListBox1.Items.Count > 0 Then
            If ListBox1.SelectedIndex <> -1 Then
                pohja = IO.Path.GetDirectoryName(ListBox1.Items(ListBox1.SelectedIndex).ToString)
            Else
                pohja = IO.Path.GetDirectoryName(ListBox1.Items(0).ToString)
            End If
        End If
        OpenFileDialog1.InitialDirectory = pohja
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim lisataan As Boolean = True
            For i As Integer = 0 To ListBox1.Items.Count - 1
                If OpenFileDialog1.FileName = ListBox1.Items(i).ToString Then
                    lisataan = False
                    Exit For
                End If
            Next
            If lisataan Then ListBox1.Items.Add(OpenFileDialog1.FileName)
        End If
    End Sub

    Private Sub DeleteMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteMenuItem.Click
        If ListBox1.SelectedIndex >= 0 Then
            ' Remove by value takes out the first item equal to the selected one.
            ListBox1.Items.Remove(ListBox1.Items(ListBox1.SelectedIndex))

        End If
    End Sub

    Private Sub openDefaultProgram_Click(sender As Object, e As EventArgs) Handles openDefaultProgram.Click
        If ListBox1.SelectedIndex <> -1 Then
            ' Starting a document path opens it in the program associated with its file type.
            Process.Start(ListBox1.Items(ListBox1.SelectedIndex).ToString)

        End If
    End Sub

    Private Sub checkBoxMenuSave_Click(sender As Object, e As EventArgs) Handles checkBoxMenuSave.Click
        ' Six flags, one character each: chkShowDebugWindow, CheckBox2, fixed "1", fixed "0", CheckBox5,
        ' fixed "0". Convert.ToInt32 turns True into 1.
        saveCheckBoxsToRegistry("" & Convert.ToInt32(chkShowDebugWindow.Checked) & Convert.ToInt32(CheckBox2.Checked) &
                                "1" & "0" &
                                Convert.ToInt32(CheckBox5.Checked) & "0")
    End Sub

    Private Sub checkBoxMenuRead_Click(sender As Object, e As EventArgs) Handles checkBoxMenuRead.Click
        ' Only positions 0, 1 and 4 are applied, and the string needs at least six characters.
        ' CBool turns "1" into True and "0" into False, so "101010" sets the debug window on,
        ' CheckBox2 off and CheckBox5 on.
        Dim s As String = readCheckBoxsToRegistry()
        If s.Length > 5 Then
            chkShowDebugWindow.Checked = CBool(s(0).ToString)
            CheckBox2.Checked = CBool(s(1).ToString)
            CheckBox5.Checked = CBool(s(4).ToString)
        End If
    End Sub
    Friend Sub SerialPort1_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        ' DataReceived runs on a secondary thread of the serial port, not the UI thread.
        TelineTavu = SerialPort1.ReadExisting
    End Sub

    Private Sub lahetaTimerEvent(ByVal source As Object, ByVal e As ElapsedEventArgs)
        ' System.Timers raises Elapsed on a thread-pool thread unless a synchronizing object is
        ' set.
        timerStop = True
    End Sub

    ''' <summary>
    ''' Returns i as a percentage of max, rounded by CInt, which rounds halves to even. For example,
    ''' 1 of 3 gives 33 and 5 of 8 (62.5) gives 62. A max of zero or less returns 0 instead of
    ''' dividing, and i above max gives more than 100.
    ''' </summary>
    Private Function laskePros(i As Long, max As Long) As Integer
        If max > 0 Then
            Return CInt((i / max) * 100)
        Else : Return 0
        End If
    End Function

    Private Sub systemTrayMenuShowReport_Click(sender As Object, e As EventArgs) Handles systemTrayMenuShowReport.Click
        ' sender.ToString is the menu item's text, which createReportList builds as a prefix plus
        ' the file name.
        Dim filename As String = Application.StartupPath & "\report\" & sender.ToString
        Dim fullpath As String = IO.Path.GetDirectoryName(filename)
        Dim simpleFileName As String = IO.Path.GetFileName(filename)
        If Mid(simpleFileName, 1, 1) = "[" Then
            ' The prefix that createReportList adds, "[xx.xx.xxxx] ", is exactly 13 characters.
            ' Removing them recovers the real file name, which is opened in its associated program
            ' if it exists.
            simpleFileName = simpleFileName.Remove(0, 13)
            filename = fullpath & "\" & simpleFileName
        End If

        If IO.File.Exists(filename) Then
            Dim pInfo As New System.Diagnostics.ProcessStartInfo()
            pInfo.FileName = filename
            Diagnostics.Process.Start(pInfo)
        End If
    End Sub

    ''' <summary>
    ''' Lists Report_*.pdf oldest first by creation time. Each label takes characters 1-2, 3-4 and
    ''' 5-8 of the third "_" part, so "Report_A_12345678.pdf" becomes "[12.34.5678]
    ''' Report_A_12345678.pdf". Items are cleared and recreated on every call, so their Click
    ''' handlers are attached again each time.
    ''' </summary>
    Private Sub createReportList(folder As String)
        If IO.Directory.Exists(folder) Then
            Dim dir As New IO.DirectoryInfo(folder)
            Dim myFiles As IOrderedEnumerable(Of IO.FileInfo) = From f As IO.FileInfo In dir.GetFiles("Report_*.pdf") Order By f.CreationTime
            systemTrayMenuShowReport.DropDownItems.Clear()
            If myFiles.Count > 0 Then
                systemTrayMenuShowReport.Visible = True
                For Each fi As IO.FileInfo In myFiles
                    Dim fname As String = fi.Name
                    Dim p() As String = fname.Split("_"c)
                    Dim paivays As String = "[" & Mid(p(2), 1, 2) & "." & Mid(p(2), 3, 2) & "." & Mid(p(2), 5, 4) & "]" & " "
                    systemTrayMenuShowReport.DropDownItems.Add(paivays & fname)
                Next
                For Each MenuItem As ToolStripItem In systemTrayMenuShowReport.DropDownItems
                    AddHandler CType(MenuItem, ToolStripMenuItem).Click, AddressOf systemTrayMenuShowReport_Click
                Next MenuItem
            Else
                systemTrayMenuShowReport.Visible = False
            End If
        Else
            systemTrayMenuShowReport.Visible = False
        End If

    End Sub
    Private Sub deletePdfFiles(folder As String)
        If IO.Directory.Exists(folder) Then
            ' Truncating the OLE Automation date keeps only the whole-day count; 45000.75, for
            ' example, becomes 45000.
            Dim current As Double = Math.Truncate(Now.ToOADate)
            Dim dir As New IO.DirectoryInfo(folder)
            Dim myFiles As IOrderedEnumerable(Of IO.FileInfo) = From f As IO.FileInfo In dir.GetFiles("Report_*.pdf") Order By f.CreationTime
            For Each fi As IO.FileInfo In myFiles
                ' Deletes every report created on a local calendar day other than today; failed
                ' deletions are ignored.
                If Math.Truncate(fi.CreationTime.ToOADate) <> current Then
                    Try
                        fi.Delete()
                    Catch
                    End Try
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the report list each time the tray menu opens, so it matches the folder as it is at
    ''' that moment.
    ''' </summary>
    Private Sub systemTrayMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles systemTrayMenu.Opening
        createReportList(Application.StartupPath & "\report")
    End Sub


    ''' <summary>
    ''' If exactly one process named Lista is running, it is brought forward and sent "~", which
    ''' SendKeys treats as Enter. When none or several are running, a new copy is started from the
    ''' report folder. Any failure is shown with the expected path.
    ''' </summary>
    Private Sub btnPtlLista_Click(sender As Object, e As EventArgs) Handles btnPtlLista.Click
        Dim oInfo As New System.Diagnostics.ProcessStartInfo()
        Try
            oInfo.FileName = IO.Path.Combine(Application.StartupPath, "report", "Lista.exe")
            Dim proc() As Process
            proc = Process.GetProcessesByName("Lista")
            If proc.Count = 1 Then
                For Each myProcess In proc
                    AppActivate(myProcess.Id)
                    SendKeys.SendWait("~")
                Next
            Else
                System.Diagnostics.Process.Start(oInfo)
            End If
        Catch ex As Exception
            MsgBox("Virhe ptl-listan avauksessa" & vbCrLf & Application.StartupPath & "\report\lista.exe" & vbCrLf & ex.Message, MsgBoxStyle.Information, Me.Text)
        End Try
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click

    End Sub

End Class
