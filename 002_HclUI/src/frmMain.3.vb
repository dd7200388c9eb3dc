' Main-form code for loading a hex file onto the caliper over a serial port through the Hcl
' engine, plus a Documents help menu and a log-folder zip export. cmdAsenna.Tag ("Load" or
' "Cancel") is the shared state. EnableButtons sets it, and the load button and tab handlers read
' it to decide whether to start, stop or block a tab change. Settings in moSettings are changed
' and then saved with TallennaAsetukset at several points. The recent-file combo round-trips
' through the semicolon-separated History setting. Every user-visible text comes from
' LoadResString, which picks a resource set by gLanguage.
Imports System.IO.Compression

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only when the engine has a temporary folder. The throwaway TextBox is seeded with the
    ''' Desktop path, and its Text is read after askFolder returns as the destination folder.
    ''' </summary>
    Private Sub saveLogData()
        If Hcl.InitializationSettings.TemporaryFolder <> "" Then
            Dim c As New TextBox
            c.Text = My.Computer.FileSystem.SpecialDirectories.Desktop
            askFolder(c, 2)
            ' An existing hcl.zip is never replaced; the user gets an error message instead.
            If Not System.IO.File.Exists(c.Text & "\hcl.zip") Then
                Try
                    ZipFile.CreateFromDirectory(Hcl.InitializationSettings.TemporaryFolder, c.Text & "\hcl.zip")
                Catch ex As Exception
                    MsgBox("Error saving hcl.zip to " & c.Text & Chr(13) & Chr(10) & ex.Message)
                    ' Leaving here keeps the success message from appearing after a failed zip.
                    Exit Sub
                End Try
                MsgBox("Zip-file " & c.Text & "\hcl.zip created.", MsgBoxStyle.Information, Me.Text)
            Else
                MsgBox("Zip-file " & c.Text & "\hcl.zip already exists.", MsgBoxStyle.Critical, Me.Text)
            End If
        End If
    End Sub
    Private Sub btnSaveLogData_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveLogData.Click
        saveLogData()
    End Sub

    ''' <summary>
    ''' The clicked item's Tag holds its index into OhjeV as text, as set when the menu was built.
    ''' Nimi is the full path, which Process.Start opens with its associated program. A file deleted
    ''' since the menu was built is silently skipped.
    ''' </summary>
    Private Sub ManualClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim mnu As New ToolStripMenuItem
            mnu = CType(sender, ToolStripMenuItem)
            Dim tiedosto As String = OhjeV(mnu.Tag).Nimi
            If My.Computer.FileSystem.FileExists(tiedosto) Then
                Process.Start(tiedosto)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private gLanguage As Integer
    ''' <summary>
    ''' Builds the Documents menu from the .pdf and .txt files in the Documents subfolder of the
    ''' startup folder. The menu stays hidden unless at least one file is found, and any exception
    ''' is swallowed.
    ''' </summary>
    Private Sub MuodostaOhjeValikko()
        Dim i, junta As Integer
        junta = 0
        Dim odir As String = Application.StartupPath & "\Documents"
        ToolStripMenuItem1.Visible = False
        If System.IO.Directory.Exists(odir) Then
            Try
                For i = 1 To MAXOHJE
                    ' Earlier entries are blanked before the folder is rescanned.
                    OhjeV(i).Nimi = ""
                    OhjeV(i).Tiedosto = ""
                Next
                Dim ext As String = "*.pdf,*.txt"
                If Trim(ext) <> "" Then
                    Dim xA() As String = ext.Split(","c)
                    For Each xtt As String In xA
                        ' Each pattern is searched separately, so all PDFs get the lower indices.
                        ' For example, two PDFs and one text file fill indices 0 and 1 with the
                        ' PDFs and 2 with the text file, leaving junta at 3.
                        Dim xf() As String = System.IO.Directory.GetFiles(odir, xtt)
                        For Each oFilet As String In xf
                            OhjeV(junta).Nimi = oFilet
                            OhjeV(junta).Tiedosto = System.IO.Path.GetFileName(oFilet)
                            junta = junta + 1
                        Next
                    Next
                End If
                If junta > 0 Then
                    ToolStripMenuItem1.Text = LoadResString("Documents")
                    ToolStripMenuItem1.DropDownItems.Clear()
                    Dim oitems As ToolStripMenuItem
                    For i = 0 To junta - 1
                        oitems = New ToolStripMenuItem
                        oitems.Text = OhjeV(i).Tiedosto
                        ToolStripMenuItem1.DropDownItems.Add(oitems)
                        ' The dropdown was cleared above, so Item(i) is the item just added, and
                        ' its Tag matches its OhjeV index.
                        ToolStripMenuItem1.DropDownItems.Item(i).Tag = CType(i, String)
                        AddHandler oitems.Click, AddressOf ManualClick
                    Next
                    MenuStrip1.Visible = True
                    ToolStripMenuItem1.Visible = True
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only records max in transferMax and zeroes transferCur. The bar itself is always reset to a
    ''' 0–100 scale, and showPercent is not used.
    ''' </summary>
    Public Sub setProgressBar(ByVal b As ProgressBar, ByVal max As Long, ByVal showPercent As Boolean)
        transferMax = max
        transferCur = 0
        b.Maximum = 100
        b.Minimum = 0
        b.Value = 0
    End Sub
    Public Sub updateProgressBar(ByVal b As ProgressBar, ByVal percent As Integer, ByVal showPercent As Boolean)
        ' One is added and the result capped, so a reported 0 shows as 1%, and both 99 and 100
        ' show as 100%.
        percent = percent + 1
        If percent > 100 Then percent = 100
        b.Value = percent
        lblHexLataus.Text = CInt(percent).ToString & "%"
        ' Lets pending window messages such as repaints run, so the bar and label update when this
        ' is called from long-running work.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The port list is rebuilt every time the dropdown opens. The frame caption carries the Wait
    ''' text during the scan and is restored afterwards.
    ''' </summary>
    Private Sub cmbSerialPort_DropDown(sender As Object, e As EventArgs) Handles cmbSerialPort.DropDown
        Dim temp As String = Frame3.Text
        Frame3.Text = Frame3.Text & " " & LoadResString("Wait")
        muodostaSarjaporttiTaulukko(1, True)
        muodostaSarjaporttiCombo(cmbSerialPort, moSettings.settings.serialPort, 0)
        Frame3.Text = temp
    End Sub

    Private Sub btnHex_Click(sender As Object, e As EventArgs) Handles btnHex.Click
        Dim polku As String = moSettings.settings.LastPath
        ' If the remembered folder no longer exists, the dialog starts in the program folder.
        If Not System.IO.Directory.Exists(polku) Then
            polku = Application.StartupPath
        End If
        OpenFileDialog1.InitialDirectory = polku
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = LoadResString("Caliper_software_hex_files") & " (*.hex)|*.hex|(*.*)|*.*|(*.txt)|*.txt"
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
' Every copy of the chosen path is removed, and the scan restarts after each removal because
' removing shifts the indices. Then the path is inserted at the top, so the combo stays
' most-recent-first without duplicates.
searchAgain:
            For i As Integer = 0 To cmdPolku.Items.Count - 1
                If cmdPolku.Items.Item(i).ToString = OpenFileDialog1.FileName Then
                    cmdPolku.Items.Remove(OpenFileDialog1.FileName)
                    GoTo searchAgain
                End If
            Next
            cmdPolku.Items.Insert(0, OpenFileDialog1.FileName)
            cmdPolku.SelectedIndex = 0
            moSettings.settings.LastPath = System.IO.Path.GetDirectoryName(OpenFileDialog1.FileName)
            moSettings.TallennaAsetukset(moSettings.settings, 1)
            ' The port is saved only when one is selected in the combo.
            If cmbSerialPort.SelectedIndex <> -1 Then
                moSettings.settings.serialPort = serialports.Item(cmbSerialPort.SelectedIndex).rekisteri
                moSettings.TallennaAsetukset(moSettings.settings, 2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only acts once the engine has a temporary folder. Opening the Caliper tab with the engine
    ''' disabled and no load running starts the engine.
    ''' </summary>
    Private Sub tcOffice_Selected(sender As Object, e As TabControlEventArgs) Handles tcOffice.Selected
        If Hcl.InitializationSettings.TemporaryFolder <> "" Then
            If tcOffice.SelectedTab Is tcOffice_Caliper Then
                If Hcl.EngineStatus = Lantevan.Hcl.EngineState.disabled And cmdAsenna.Tag Is "Load" Then
                    btnStart_Click(Me, EventArgs.Empty, "Start")
                End If
            End If
            If tcOffice.SelectedTab Is tcOffice_Loader Or tcOffice.SelectedTab Is tcOffice_Settings Then
                ' Entering Loader or Settings while the engine is in reader or lantevan mode stops
                ' it, but only when no hex load is running, and clears the progress display.
                If Hcl.EngineStatus = Lantevan.Hcl.EngineState.readerEnabled Or Hcl.EngineStatus = Lantevan.Hcl.EngineState.lantevanEnabled Then
                    If cmdAsenna.Tag Is "Load" Then
                        btnStart_Click(Me, EventArgs.Empty, "Stop")
                        setProgressBar(Me.ProgressBar1, 0, False)
                        lblHexLataus.Text = ""
                    End If
                End If
                If e.TabPage Is tcOffice_Settings Then
                    If cmdAsenna.Tag Is "Load" Then
                        setProgressBar(Me.ProgressBar1, 0, False)
                        lblHexLataus.Text = ""
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Set by setProgressBar; public so code outside these handlers can read and update them.
    ''' </summary>
    Public transferMax As Long, transferCur As Long

    ''' <summary>
    ''' True gives the idle state: the button reads Load, its Tag is "Load", and file, port and hex
    ''' controls are enabled. False gives the busy state, where the same button becomes Cancel and
    ''' those inputs are locked.
    ''' </summary>
    Public Sub EnableButtons(ByVal s As Boolean)
        If s = True Then
            cmdAsenna.Text = LoadResString("Load")
            cmdAsenna.Tag = "Load"
            cmdPolku.Enabled = True
            Frame3.Enabled = True
            cmbSerialPort.Enabled = True
            lblHexLataus.Text = ""
            btnHex.Enabled = True
            ToolStripStatusLabel1.Text = ""
        Else
            cmdAsenna.Text = LoadResString("Cancel")
            cmdAsenna.Tag = "Cancel"
            cmdPolku.Enabled = False
            Frame3.Enabled = False
            cmbSerialPort.Enabled = False
            lblHexLataus.Text = ""
            btnHex.Enabled = False
            ToolStripStatusLabel1.Text = ""
            Me.Focus()
        End If
    End Sub
    Private Sub cmdAsenna_Click(sender As System.Object, e As System.EventArgs) Handles cmdAsenna.Click
        ' The Tag, not the caption, decides whether this click starts a load or cancels one.
        If cmdAsenna.Tag Is "Load" Then
            ToolStripStatusLabel2.Text = ""
            ' A load needs both an existing file and a selected port; the choices are saved before
            ' the engine starts.
            If (System.IO.File.Exists(cmdPolku.Text) And (cmbSerialPort.SelectedIndex <> -1)) Then
                moSettings.settings.LastHex = cmdPolku.Text
                moSettings.settings.serialPort = serialports.Item(cmbSerialPort.SelectedIndex).rekisteri
                moSettings.TallennaAsetukset(moSettings.settings, 6)

                ' initDLL must come before the port number is set and InitializeEngine is called.
                initDLL()
                Hcl.InitializationSettings.SerialPortNumber = serialports.Item(cmbSerialPort.SelectedIndex).serialPortNumber
                If Hcl.InitializeEngine() Then
                    setProgressBar(Me.ProgressBar1, 100, True)
                    ' The UI switches to its busy state before the update starts, so Cancel is
                    ' available during the load.
                    EnableButtons(False)
                    ToolStripStatusLabel1.Text = LoadResString("Waiting_for_Caliper")
                    If Hcl.EngineStatus = Lantevan.Hcl.EngineState.disabled Then
                        Application.DoEvents()
                        Hcl.UpdateCaliperApplication(cmdPolku.Text)
                    End If
                Else
                    MsgBox(LoadResString("Error_updating_caliper_software"), MsgBoxStyle.Critical, Me.Text)
                    Exit Sub
                End If
            ElseIf cmbSerialPort.SelectedIndex <> -1 Then
                MsgBox(LoadResString("File_XXX_not_found").Replace("XXX", cmdPolku.Text), MsgBoxStyle.OkOnly, Me.Text)
                cmdPolku.Items.Remove(cmdPolku.Text)
            End If
            Exit Sub
        Else
            ' The UI is reset and repainted before stopHexLoading is called.
            EnableButtons(True)
            setProgressBar(Me.ProgressBar1, 0, False)
            ToolStripStatusLabel1.Text = ""
            Application.DoEvents()
            Hcl.stopHexLoading()
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the first 10 combo entries, each followed by ";", so two paths a and b give
    ''' "a;b;". Only the in-memory settings change here.
    ''' </summary>
    Private Sub Write_History()
        Dim s As String = ""
        For i As Integer = 0 To cmdPolku.Items.Count - 1
            If i < 10 Then
                s = s & cmdPolku.Items.Item(i).ToString & ";"
            End If
        Next
        moSettings.settings.History = s
    End Sub

    ''' <summary>
    ''' Empty parts, such as the one after the trailing ";", are skipped, and so are duplicates. The
    ''' entry equal to LastHex is selected; otherwise the first one is.
    ''' </summary>
    Private Sub Read_History()
        Dim sp() As String
        sp = Split(moSettings.settings.History, ";")
        cmdPolku.Items.Clear()
        For i As Integer = 0 To sp.Length - 1
            If sp(i) <> "" Then
                If Not cmdPolku.Items.Contains(sp(i)) Then
                    cmdPolku.Items.Add(sp(i))
                End If
            End If
        Next
        If cmdPolku.Items.Count > 0 Then
            cmdPolku.SelectedIndex = 0
            For i As Integer = 0 To cmdPolku.Items.Count - 1
                If cmdPolku.Items.Item(i).ToString = moSettings.settings.LastHex Then
                    cmdPolku.SelectedIndex = i
                    Exit Sub
                End If
            Next
        End If
    End Sub

    Private Sub tcOffice_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles tcOffice.SelectedIndexChanged
        ' While a load is running, switching to Settings or Caliper is undone by selecting Loader
        ' again.
        If cmdAsenna.Tag Is "Cancel" Then
            If tcOffice.SelectedTab Is tcOffice_Settings Or tcOffice.SelectedTab Is tcOffice_Caliper Then
                tcOffice.SelectedTab = tcOffice_Loader
            End If
        End If

    End Sub

    Private Sub tcOffice_Deselecting(sender As Object, e As TabControlCancelEventArgs) Handles tcOffice.Deselecting
        ' The folder text boxes are saved as the Settings tab is left, before the new tab appears.
        If tcOffice.SelectedTab Is tcOffice_Settings Then
            moSettings.settings.caliperInputFolder = txtPathReadFrom.Text
            moSettings.settings.caliperOutputFolder = txtPathWriteTo.Text
            moSettings.TallennaAsetukset(moSettings.settings, 8264)
        End If
    End Sub

    ''' <summary>
    ''' Looks the key up in the HclUI.Sanasto resource set for gLanguage. A blank or missing text
    ''' falls back to the sanastot(1) set wrapped as "?text?", and "??" results if that set lacks it
    ''' too. Any exception or Nothing result yields "&lt;key&gt;".
    ''' </summary>
    Public Function LoadResString(ByVal str As String) As String
        Dim s As String = ""
        Try
            s = (New System.Resources.ResourceManager("HclUI.Sanasto" & sanastot(gLanguage), System.Reflection.Assembly.GetExecutingAssembly)).GetString(str)
            If Trim(s) = "" Then
                Dim mNewResManager As New System.Resources.ResourceManager("HclUI.Sanasto" & sanastot(1), System.Reflection.Assembly.GetExecutingAssembly)
                s = "?" & mNewResManager.GetString(str) & "?"
            End If
        Catch ex As Exception
            s = "<" & str & ">"
        End Try

        If s Is Nothing Then s = "<" & str & ">"
        LoadResString = s
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is disposed even if disposing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
