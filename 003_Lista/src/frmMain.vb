' Edits a list of up to 60 rows held in a five-column spreadsheet grid, loads and saves it as
' Excel files, and sends it as one fixed-width record over a serial port. Opening a file copies it
' through the hidden FpTemp grid into fpPtlLista, turning column 0 into a check box and column 2
' into a labelled two-digit code. The transfer reads those cells back, takes the code out with
' haeRunkolaji and builds the record. It then rebuilds serialports, probes each port with "#"
' until one answers "@", sends the record in 10-byte chunks and waits up to five seconds for "Y"
' or "N". The DataReceived handler and a one-shot timer reach the waiting loop only through
' TelineTavu and timerStop, while the last file and the window height are kept through moSettings
' between runs.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports FarPoint.Win.Spread

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the latest chunk read from the port; the DataReceived handler replaces it rather than
    ''' appending, and tsbSiirto_Click resets it to "" before each probe and before the wait for an
    ''' answer.
    ''' </summary>
    Private TelineTavu As String = ""
    ''' <summary>
    ''' Set to True on the timer's thread; the answer loop in tsbSiirto_Click turns it into an "N"
    ''' result.
    ''' </summary>
    Private timerStop As Boolean

    ''' <summary>
    ''' One candidate port: com is the name opened, rekisteri its digits as text for matching device
    ''' names, fName the device name, serialPortNumber the number used for sorting.
    ''' </summary>
    Public Structure defSerialPort
        Dim com As String
        Dim rekisteri As String
        Dim fName As String
        Dim serialPortNumber As Integer
    End Structure

    ''' <summary>
    ''' Data lives in rows 1 to MAXCOL; row 0 is not read or written by the list code, which is why
    ''' basicSheetSettings makes 61 rows.
    ''' </summary>
    Public Const MAXCOL = 60
    ''' <summary>
    ''' Ports probed in this order during a transfer.
    ''' </summary>
    Public serialports As New List(Of defSerialPort)

    Public Const VERSIO As String = "V1.0.0"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' With autoscan = 1 the system's port names are normalized into ports, and only when
    ''' getFriendlyNames is set are they matched against Plug and Play device names and copied into
    ''' serialports. Any other autoscan value appends COM1 to COM99 without clearing serialports
    ''' first.
    ''' </summary>
    Public Sub muodostaSarjaporttiTaulukko(autoscan As Integer, Optional getFriendlyNames As Boolean = False)
        Dim i As Integer = 0
        Dim sp As New defSerialPort
        Dim ports As New List(Of defSerialPort)

        If autoscan = 1 Then
            Dim s As String() = SerialPort.GetPortNames()

            serialports.Clear()
            ports.Clear()

            For Each element In s
                ' Keeps only the digits after the first three characters, so a reported "COM12x"
                ' becomes "COM12" with rekisteri "12", and serialPortNumber gets that text
                ' converted to 12.
                Dim c As Char() = element.Substring(3).ToCharArray
                element = "COM"
                For Each ch In c
                    If Char.IsDigit(ch) Then
                        element += ch.ToString
                    End If
                Next
                sp.com = element
                sp.rekisteri = Mid(element, 4)
                sp.fName = ""
                sp.serialPortNumber = sp.rekisteri
                ports.Add(sp)
            Next

            If getFriendlyNames Then
                Try
                    ' WMI query through System.Management for devices whose name contains "(COM".
                    Dim searcher As New Management.ManagementObjectSearcher("root\cimv2",
                    "SELECT Name FROM Win32_PnPEntity WHERE Name Like '%(COM%'")

                    Dim friend_name As String
                    Dim com_pos As Integer

                    For Each obj As Management.ManagementObject In searcher.Get()
                        friend_name = obj("Name").ToString()
                        ' Example: for "USB Serial Port (COM3)" com_pos is 17 (InStr counts from
                        ' 1), Mid from 21 gives "3)", and dropping the last character leaves "3"
                        ' to compare with rekisteri.
                        com_pos = InStr(friend_name, "(COM")
                        If com_pos > 0 Then
                            Dim portinNumero As String = Mid(friend_name, com_pos + 4)
                            portinNumero = portinNumero.Substring(0, Len(portinNumero) - 1)
                            For i = 0 To ports.Count - 1
                                If portinNumero = ports(i).rekisteri Then
                                    sp = ports(i)
                                    ' Substring counts from 0, so length com_pos - 2 stops before
                                    ' the space ahead of "("; the example gives "USB Serial Port".
                                    sp.fName = friend_name.Substring(0, com_pos - 2)
                                    'poistetaan bluetooth portit
                                    If InStr(UCase(sp.fName), "BLUETOOTH") <> 0 Then
                                        ' Leaving the inner loop before Add keeps a matched
                                        ' Bluetooth device out of serialports.
                                        Exit For
                                    End If
                                    serialports.Add(sp)
                                    Exit For
                                End If
                            Next i
                        End If
                    Next obj

                    If serialports.Count > 0 Then
                        ' Sorting by number puts COM3 before COM10, which a text sort would not.
                        serialports.Sort(Function(x, y) x.serialPortNumber.CompareTo(y.serialPortNumber))
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            End If
        Else
            ' This range gets no device names and leaves serialPortNumber at whatever sp already
            ' holds.
            For i = 1 To 99
                sp.com = "COM" & i
                sp.rekisteri = i
                sp.fName = ""
                serialports.Add(sp)
            Next
        End If
    End Sub

    'LUE - avaa excel tiedoston
    Private Sub tsbAvaa_Click(sender As Object, e As EventArgs) Handles tsbAvaa.Click
        Dim initDir As String = ""

        Try
            ' The status bar holds the current file's path, so its folder becomes the start
            ' folder; "" or a folder that no longer exists falls back to the program folder.
            If ToolStripStatusLabel1.Text <> "" Then
                initDir = Path.GetDirectoryName(ToolStripStatusLabel1.Text)
            Else
                initDir = Application.StartupPath
            End If

            If Directory.Exists(initDir) = False Then
                initDir = Application.StartupPath
            End If

            OpenFileDialog1.InitialDirectory = initDir
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Filter = "*.xls*|*.xls*|*.*|*.*"
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                ' False lets a missing file be reported; the chosen path is then stored as the
                ' file to reload at the next start.
                luePtlLista(OpenFileDialog1.FileName, False)
                'kirjoitetaan tiedosto muistiin
                moSettings.settings.lastFile = OpenFileDialog1.FileName
                moSettings.TallennaAsetukset(moSettings.settings, 2)
            End If
        Catch ex As Exception
            MsgBox("Tiedoston avaus ei onnistu." & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a serial port thread while attached in tsbSiirto_Click; it only stores the text and
    ''' leaves every check to the UI thread.
    ''' </summary>
    Friend Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs)
        TelineTavu = SerialPort1.ReadExisting
    End Sub

    ''' <summary>
    ''' Raised once on a timer thread, five seconds after the answer wait begins.
    ''' </summary>
    Private Sub lahetaTimerEvent(ByVal [source] As Object, ByVal e As System.Timers.ElapsedEventArgs)
        timerStop = True
    End Sub

    ''' <summary>
    ''' Returns the text between the first "(" and the next ")": "KUUSITUKKI (21)" splits into
    ''' "KUUSITUKKI ", "21" and "", giving "21"; text without "(" gives "", which makes
    ''' tsbSiirto_Click skip the row.
    ''' </summary>
    Private Function haeRunkolaji(str As String) As String
        Dim tunnus As String = ""

        If str.Contains("(") Then
            tunnus = str.Split("()".ToCharArray())(1)
        End If

        haeRunkolaji = tunnus
    End Function

    Private Sub tsbSiirto_Click(sender As Object, e As EventArgs) Handles tsbSiirto.Click
        Dim sheet As SheetView
        sheet = fpPtlLista.Sheets(0)
        Dim st As String = ""
        Dim ptlrivit As Integer = 0

        ' Only ports whose device name matched and is not Bluetooth end up probed.
        muodostaSarjaporttiTaulukko(1, True)


        'rakennetaan ensin oikeanmuotoinen string lista
        For row = 1 To sheet.RowCount - 1
            If sheet.Cells(row, 0).Value IsNot Nothing Then
                Dim s As String
                s = sheet.Cells(row, 0).Value.ToString
                ' Column 0 holds the check box set by luePtlLista; an unchecked box reads "False"
                ' and the row is skipped.
                If Trim(s) <> "" And UCase(Trim(s)) <> "FALSE" Then
                    Dim ptl As String
                    Dim ptltype As String
                    Dim ptl_RL As String
                    Dim ptlNimi As String
                    ' A cell never filled reads as "", so such a row is skipped.
                    ptl = Convert.ToString(sheet.Cells(row, 1).Value)
                    ptltype = Convert.ToString(sheet.Cells(row, 2).Value)
                    ptl_RL = Convert.ToString(sheet.Cells(row, 3).Value)
                    ptlNimi = Convert.ToString(sheet.Cells(row, 4).Value)
                    ' Fields are cut to 3, 3 and 20 characters so each entry is 29 characters: 3 +
                    ' 2 + 3 + 20 + one separating space.
                    ptl = Mid(ptl, 1, 3)
                    ptltype = haeRunkolaji(ptltype)
                    ptl_RL = Mid(ptl_RL, 1, 3)
                    ptlNimi = Mid(ptlNimi, 1, 20)
                    If ptlNimi <> "" And ptltype <> "" Then
                        st = st & ptl.PadRight(3, " ") & ptltype.PadRight(2, " ") & ptl_RL.PadRight(3, " ")
                        st = st & ptlNimi.PadRight(20, " ")
                        st = st & " "
                        ptlrivit += 1
                    End If
                End If
            End If
        Next row

        If st <> "" Then
            ' Header: row count zero-padded to two digits, a space, the list name padded to 20,
            ' five spaces and "L", also 29 characters when the name has at most 20. Example: 3
            ' rows named "Testi" start with "03 Testi".
            st = CStr(ptlrivit).PadLeft(2, "0") & " " & txtListanNimi.Text.PadRight(20, " ") & Space(5) & "L" & st

            'rivin loppuun ~ 295
            For n = ptlrivit To MAXCOL
                ' The loop runs MAXCOL - ptlrivit + 1 times, so entries and blank blocks together
                ' always number 61; 3 rows get 58 blocks, and with every field fitting the record
                ' is 62 × 29 + 1 = 1799 characters.
                st = st & Space(29)
            Next
            st = st & "!"
            'ääkkoset ascii 
            Dim aakkosetLatin1() As Integer = {&HC4, &HD6, &HC5, &HE4, &HF6, &HE5}
            Dim aakkosetCp437() As Integer = {&H8E, &H99, &H8F, &H84, &H94, &H86}
            Dim tavuja As Integer = 0
            ' Encoding.Unicode is UTF-16 little-endian, so each character gives its low byte then
            ' its high byte; for characters up to U+00FF the high byte is 0 and is dropped below,
            ' leaving one byte per character.
            Dim unicodeTavut() As Byte = System.Text.Encoding.Unicode.GetBytes(st)
            Dim lahetettavat(0) As Byte
            ' Sized for the largest possible count, then trimmed to tavuja after the loop.
            Array.Resize(Of Byte)(lahetettavat, unicodeTavut.Count)
            For ind = 0 To unicodeTavut.Count - 1
                If unicodeTavut(ind) > 0 Then
                    'MULTIBYTE markki C2/C3
                    If unicodeTavut(ind) > 195 Then
                        For n = 0 To aakkosetLatin1.Count - 1
                            If unicodeTavut(ind) = aakkosetLatin1(n) Then
                                lahetettavat(tavuja) = aakkosetCp437(n)
                            End If
                        Next
                    Else
                        lahetettavat(tavuja) = unicodeTavut(ind)
                    End If
                    tavuja += 1
                End If
            Next
            Array.Resize(Of Byte)(lahetettavat, tavuja)

            ' Attached before probing so the "@" answer reaches TelineTavu; it is removed after
            ' the answer wait and once more at the end.
            AddHandler SerialPort1.DataReceived, AddressOf SerialPort1_DataReceived

            'avataan ensimmäinen portti mihin saadaan yhteys
            Dim ptlportfound As Boolean = False
            ' A port that opens and answers exactly "@" within 100 ms stays open and ends the
            ' search; one that does not answer is closed, and an exception from a busy or missing
            ' port moves on to the next.
            For scount = 0 To serialports.Count - 1
                TelineTavu = ""
                SerialPort1.PortName = serialports(scount).com
                SerialPort1.Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")
                SerialPort1.BaudRate = 9600
                Try
                    SerialPort1.Open()
                    If SerialPort1.IsOpen Then
                        SerialPort1.Write("#")

                        Thread.Sleep(100)

                        ' Exact comparison: a reply that arrives split or with extra characters
                        ' does not count.
                        If TelineTavu = "@" Then
                            ptlportfound = True
                            Exit For
                        End If
                    End If
                    SerialPort1.Close()
                Catch ex As Exception
                End Try
            Next

            TelineTavu = ""
            ToolStripStatusLabel2.Text = "0%"
            Dim lncount As Integer = 0
            If ptlportfound Then
                Try
                    Thread.Sleep(100)
                    Do
                        Dim pala As Integer = 10
                        ' The last chunk is shortened to what remains; 1799 bytes go as 179 chunks
                        ' of 10 and one of 9.
                        If lncount + pala > lahetettavat.Length Then
                            pala = lahetettavat.Length - lncount
                        End If
                        SerialPort1.Write(lahetettavat, lncount, pala)
                        lncount = lncount + pala

                        ' Rounded share of bytes written so far; after the first 10 of 1799 it
                        ' shows 1%.
                        ToolStripStatusLabel2.Text = CInt(Math.Round(lncount / lahetettavat.Length * 100, MidpointRounding.AwayFromZero)) & "%"
                        ' Lets the status bar repaint between chunks while this handler still
                        ' holds the UI thread.
                        Application.DoEvents()
                    Loop Until lncount >= lahetettavat.Length
                Catch ex As Exception
                    ' The write failed: the reason is shown and no answer is waited for.
                    MsgBox(ex.Message, MsgBoxStyle.Critical, "Siirto")
                    TelineTavu = "N"
                End Try

                'odotetaan muutama sekunti vastausta ennen kun keskeytetään vastaus looppi
                timerStop = False

                Dim tmr As System.Timers.Timer

                tmr = New Timers.Timer()

                '// Hook up the Elapsed event for the timer.
                AddHandler tmr.Elapsed, AddressOf lahetaTimerEvent
                ' AutoReset False makes the timer fire only once per transfer.
                tmr.AutoReset = False
                tmr.Interval = 5000
                tmr.Start()

                'polling  
                Do
                    ' Keeps the form responsive while the DataReceived thread updates TelineTavu;
                    ' the loop ends on any reply containing "Y" or "N", or when the timer flag
                    ' turns the result into "N".
                    Application.DoEvents()
                    If timerStop = True Then
                        TelineTavu = "N"
                    End If
                    'odottaa 5 sekuntia mahdollista vastausta
                Loop Until TelineTavu.Contains("Y") Or TelineTavu.Contains("N")

                tmr.Stop()
                RemoveHandler SerialPort1.DataReceived, AddressOf SerialPort1_DataReceived

                ' Both checks run, so a reply holding both letters shows both messages.
                If TelineTavu.Contains("Y") Then
                    MsgBox("PTL lista siirretty", MsgBoxStyle.Information, "Siirto")
                End If

                If TelineTavu.Contains("N") Then
                    MsgBox("PTL listan siirto epäonnistui", MsgBoxStyle.Critical, "Siirto")
                End If
            Else
                ' Reached when no port answered "@", including when serialports is empty.
                Beep()
                MsgBox("Tarkista onko kaapeli kytketty ja ovatko sakset ptl siirto tilassa (ASETUKSET | PTL).", MsgBoxStyle.Information, "Siirto")
            End If
        End If

        ' Also reached when no row was selected and nothing was sent; closing a closed port and
        ' removing a handler that is not attached both do nothing.
        ToolStripStatusLabel2.Text = ""

        SerialPort1.Close()
        RemoveHandler SerialPort1.DataReceived, AddressOf SerialPort1_DataReceived
    End Sub

    'lukee ptl-listan
    Public Sub luePtlLista(ByVal filename As String, ekaKerta As Boolean)
        Dim sheetx As SheetView
        Dim sheet As SheetView
        sheetx = FpTemp.Sheets(0)
        sheet = fpPtlLista.Sheets(0)

        'luetaan listatiedosto
        If File.Exists(filename) Then
            Try
                ToolStripStatusLabel1.Text = "odota..."
                FpTemp.SuspendLayout()
                FpTemp.OpenExcel(filename)

                'Luetusta tmp tauluun
                For rivi = 1 To MAXCOL
                    For col = 0 To 4
                        ' Each target row is cleared first so rows empty in the new file keep
                        ' nothing from the previous list.
                        sheet.Cells(rivi, col).Value = ""
                    Next
                    For col = 0 To 4
                        If sheetx.Cells(rivi, col).Value IsNot Nothing Then
                            Dim tmp As String = ""
                            tmp = CType(sheetx.Cells(rivi, col).Value, String)
                            ' Any non-empty text in column 0 checks the box, and only checked rows
                            ' are sent.
                            If col = 0 Then
                                If tmp <> "" Then
                                    sheet.Cells(rivi, col).Value = True
                                Else
                                    sheet.Cells(rivi, col).Value = False
                                End If
                            End If
                            If col = 2 Then
                                ' Every test runs, so with several codes in the text the last
                                ' match wins: "1121" becomes "KUUSITUKKI (21)"; text with none of
                                ' the codes leaves the cell "", and the row is not sent.
                                If tmp.Contains("11") Then sheet.Cells(rivi, col).Value = "MÄNTYTUKKI (11)"
                                If tmp.Contains("12") Then sheet.Cells(rivi, col).Value = "MÄNTYKUITU (12)"
                                If tmp.Contains("21") Then sheet.Cells(rivi, col).Value = "KUUSITUKKI (21)"
                                If tmp.Contains("22") Then sheet.Cells(rivi, col).Value = "KUUSIKUITU (22)"
                                If tmp.Contains("31") Then sheet.Cells(rivi, col).Value = "KOIVUTUKKI (31)"
                                If tmp.Contains("32") Then sheet.Cells(rivi, col).Value = "KOIVUKUITU (32)"
                                If tmp.Contains("41") Then sheet.Cells(rivi, col).Value = "LEHTITUKKI (41)"
                                If tmp.Contains("42") Then sheet.Cells(rivi, col).Value = "LEHTIKUITU (42)"
                            End If
                            If col = 1 Or col = 3 Or col = 4 Then
                                ' Columns 1, 3 and 4 are written through fpPtlLista_Sheet1 as
                                ' plain text.
                                fpPtlLista_Sheet1.Cells(rivi, col).Value = tmp
                            End If
                        End If
                    Next col
                Next rivi

                FpTemp.TabStripPolicy = FarPoint.Win.Spread.TabStripPolicy.Never
                FpTemp.ResumeLayout()
                ' tsbAvaa_Click later reads this path to choose its start folder.
                ToolStripStatusLabel1.Text = filename
                ' Cut to 20 characters, the width the name has in the transfer header.
                txtListanNimi.Text = Mid(Path.GetFileNameWithoutExtension(filename), 1, 20)
            Catch ex As Exception
                MsgBox("Virhe ptl-listan avauksessa." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Virhe")
            End Try
        Else
            If Not ekaKerta Then
                MsgBox("Tiedostoa " & filename & " ei löydy!", MsgBoxStyle.Information)
            End If
        End If
    End Sub

    Public Sub basicFpSreadSettings(fp As FpSpread)

        fp.TabStripPolicy = FarPoint.Win.Spread.TabStripPolicy.Never
        fp.AllowUserZoom = False
        fp.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Always
        fp.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never

    End Sub

    Public Sub basicSheetSettings(sheet As SheetView)

        sheet.RowHeader.Visible = True
        sheet.ColumnHeader.Visible = False

        ' Row 0 plus rows 1 to MAXCOL used by the list.
        sheet.RowCount = 61

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Settings are read before anything uses them; ht holds text, so "" means no saved height
        ' and 800 is used.
        moSettings.settings = moSettings.LueAsetukset

        If moSettings.settings.ht <> "" Then
            Dim s As New Size(Me.Width, moSettings.settings.ht)
            Me.Size = s
        Else
            Dim s As New Size(Me.Width, 800)
            Me.Size = s
        End If

        ToolStripStatusLabel1.Text = ""
        ToolStripStatusLabel2.Text = ""
        ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft
        ToolStripStatusLabel2.TextAlign = ContentAlignment.MiddleRight
        ToolStripStatusLabel1.Width = Me.Width - 100
        ToolStripStatusLabel2.Width = 80

        basicFpSreadSettings(fpPtlLista)

        basicSheetSettings(fpPtlLista.Sheets(0))

        Text = "PTL-lista" & " V1.0.0"

        ' True keeps the start silent if the remembered file is gone.
        luePtlLista(moSettings.settings.lastFile, True)
    End Sub
    Private Sub tsbTallenna_Click(sender As Object, e As EventArgs) Handles tsbTallenna.Click
        Dim sheet As SheetView
        sheet = fpPtlLista.Sheets(0)

        ' Before saving, each row whose column 3 is empty is cleared in all five columns, so it is
        ' written as an empty row.
        For rivi = 1 To MAXCOL
            If sheet.Cells(rivi, 3).Value = "" Then
                For col = 0 To 4
                    sheet.Cells(rivi, col).Value = ""
                Next
            End If
        Next rivi

        SaveFileDialog1.InitialDirectory = Application.StartupPath
        ' The list name becomes the default file name; the dialog always starts in the program
        ' folder.
        SaveFileDialog1.FileName = txtListanNimi.Text & ".xls"
        SaveFileDialog1.Filter = "*.xls*|*.xls*|*.*|*.*"

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            fpPtlLista.SaveExcel(SaveFileDialog1.FileName, CType(32, FarPoint.Excel.ExcelSaveFlags))
            ToolStripStatusLabel1.Text = SaveFileDialog1.FileName
        End If
    End Sub

    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' frmMain_Load restores this height at the next start.
        moSettings.settings.ht = Me.Height
        moSettings.TallennaAsetukset(moSettings.settings, 8)
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
