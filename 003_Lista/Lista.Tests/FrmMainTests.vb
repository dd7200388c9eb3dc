Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32
Imports NPOI.HSSF.UserModel

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Lista's frmMain as the program builds it, with its settings in Mono's registry.</summary>
Public Class FrmMainTests
    Implements IDisposable

    Private Const SettingsKey As String = "SOFTWARE\Lantevan\Lista"
    Private ReadOnly work As String = Path.Combine(Path.GetTempPath(), "lista-tests-" & Guid.NewGuid().ToString("N"))
    Private caliper As Process

    Public Sub New()
        ' The WMI stand-in lists only the ports that the test's own caliper registers.
        Directory.CreateDirectory(Path.Combine(work, "devices"))
        Environment.SetEnvironmentVariable("HCL_SERIAL_DEVICES", Path.Combine(work, "devices"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If caliper IsNot Nothing Then Process.Start("kill", caliper.Id.ToString()).WaitForExit()
        Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
    End Sub

    ''' <summary>
    ''' Same start-up as HclUI's tests: show the form, pump until it is visible, then pump once
    ''' more.
    ''' </summary>
    Private Shared Function Started() As Lista.frmMain
        Dim form As New Lista.frmMain()
        form.Show()
        Pump(Function() form.Visible, 10)
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>An .xls PTL list: a header row, then rows of use mark, code, type, short name and name.</summary>
    Private Function WriteList(name As String, ParamArray rows As String()()) As String
        ' Writes the file with NPOI's HSSF classes. The header is always row 0, so rows(i) lands
        ' on sheet row i + 1.
        Dim book As New HSSFWorkbook()
        Dim sheet = book.CreateSheet("Sheet1")
        Dim all = {New String() {"Käytössä", "PTL koodi", "Runkolaji", "Lyhenne (3)", "Ptl nimi (20)"}}.Concat(rows).ToArray()
        For r = 0 To all.Length - 1
            Dim row = sheet.CreateRow(r)
            For c = 0 To all(r).Length - 1
                row.CreateCell(c).SetCellValue(all(r)(c))
            Next
        Next
        Directory.CreateDirectory(work)
        Dim file = Path.Combine(work, name & ".xls")
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
        Return file
    End Function

    Private Function StandardList() As String
        ' The type column holds either a bare code or "NAME (code)". The fourth row has no name,
        ' and the fifth has an empty use mark.
        Return WriteList("metsä_1", {"x", "101", "11", "MT", "Mäntytukki"}, {"x", "102", "MÄNTYKUITU (12)", "MK", "Mäntykuitu"},
                         {"x", "201", "121", "KT", "Kuusitukki Öland"}, {"x", "301", "31", "KOT", ""}, {"", "401", "99", "LT", "Lehtitukki"})
    End Function

    Private Shared Function Row(sheet As FarPoint.Win.Spread.SheetView, r As Integer) As Object()
        ' Takes the values of the first five columns of row r.
        Return Enumerable.Range(0, 5).Select(Function(c) sheet.Cells(r, c).Value).ToArray()
    End Function

    ''' <summary>Runs action, closing the message box it shows; returns the box's texts.</summary>
    Private Shared Function Answered(action As Action) As String
        Dim texts As String = ""
        ' A Windows Forms timer ticks on the UI thread, so it still fires inside the message box's
        ' own modal loop. Each tick closes any open form whose type name contains MessageBox and
        ' keeps that box's string fields, joined with "|".
        Dim closer As New System.Windows.Forms.Timer() With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                        texts = String.Join("|", box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).
                                            Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(box))))
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        action()
        closer.Dispose()
        ' Stays "" when no message box appeared while the action ran.
        Return texts
    End Function

    Private Function StartCaliper(port As Integer) As String
        Return Harness.StartCaliper("ptl ", port, work, caliper)
    End Function

    <Fact>
    Public Sub AStartLoadsTheLastListAndKeepsTheWindowHeight()
        Dim list = StandardList()
        ' The height and last file are saved before the form is created, so the start reloads
        ' metsä_1 at height 700.
        Lista.moSettings.TallennaAsetukset(New Lista.moSettings.SettingsType With {.defaultSettings = "0", .lastFile = list, .list = "", .ht = "700"})
        Dim form = Started()
        Assert.Equal(("PTL-lista V1.0.0", 61, "metsä_1", 700), (form.Text, form.fpPtlLista.Sheets(0).RowCount, form.txtListanNimi.Text, form.Height))
        ' Sheet row 1 holds the first data row: the "x" mark reads as True, and the bare code 11
        ' is shown as "MÄNTYTUKKI (11)".
        Assert.Equal(New Object() {True, "101", "MÄNTYTUKKI (11)", "MT", "Mäntytukki"}, Row(form.fpPtlLista.Sheets(0), 1))
        form.Height = 650
        form.Close()
        ' Closing stores the current height as a string.
        Assert.Equal("650", Registry.CurrentUser.OpenSubKey(SettingsKey).GetValue("ht"))
    End Sub

    <Fact>
    Public Sub OpenShowsTheTypesByTheirCodes()
        Dim form = Started()
        form.luePtlLista(StandardList(), False)
        Dim sheet = form.fpPtlLista.Sheets(0)
        ' Each given type is shown as a name with a code. The row with type 99 shows an empty type
        ' and an unticked use cell.
        Assert.Equal({"MÄNTYTUKKI (11)", "MÄNTYKUITU (12)", "KUUSITUKKI (21)", "KOIVUTUKKI (31)", ""}, Enumerable.Range(1, 5).Select(Function(r) sheet.Cells(r, 2).Value))
        Assert.Equal({True, True, True, True, False}, Enumerable.Range(1, 5).Select(Function(r) sheet.Cells(r, 0).Value))
        form.Close()
    End Sub

    <Fact>
    Public Sub ASavedListOpensTheSame()
        Dim form = Started()
        form.luePtlLista(StandardList(), False)
        Dim before = Enumerable.Range(1, 5).Select(Function(r) Row(form.fpPtlLista.Sheets(0), r)).ToList()
        Dim saved = Path.Combine(work, "saved.xls")
        form.fpPtlLista.SaveExcel(saved, CType(32, FarPoint.Excel.ExcelSaveFlags))
        ' Reading back the saved file must give the same five rows, and the list name taken from
        ' the file name.
        form.luePtlLista(saved, False)
        Assert.Equal(before, Enumerable.Range(1, 5).Select(Function(r) Row(form.fpPtlLista.Sheets(0), r)))
        Assert.Equal("saved", form.txtListanNimi.Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub TheTransferSendsTheListToTheCaliper()
        ' Started in "ptl " mode on its own port, 71.
        Dim memory = StartCaliper(71)
        Dim form = Started()
        form.luePtlLista(StandardList(), False)
        Assert.Contains("PTL lista siirretty", Answered(Sub() form.tsbSiirto.PerformClick()))
        form.Close()

        ' The caliper stores the list under the list name with a .ptl extension.
        Dim sent = File.ReadAllBytes(Path.Combine(memory, "metsä_1.ptl"))
        Dim latin = Text.Encoding.GetEncoding("iso-8859-1")
        ' The header, then the three rows that have a name and a type, then blank records: 62 in all.
        Assert.Equal(62 * 29, sent.Length)
        ' Every record is 29 bytes in ISO-8859-1. The header is at 0, the first sent row at 29,
        ' the third sent row at 87 (3 × 29), and the blank records start at 116 (4 × 29).
        Assert.Equal("03 mets" & ChrW(&H84) & "_1" & Space(13) & Space(5) & "L", latin.GetString(sent, 0, 29))
        Assert.Equal("10111MT M" & ChrW(&H84) & "ntytukki" & Space(10) & " ", latin.GetString(sent, 29, 29))
        Assert.Equal("20121KT Kuusitukki " & ChrW(&H99) & "land" & Space(4) & " ", latin.GetString(sent, 87, 29))
        Assert.Equal(Space(58 * 29), latin.GetString(sent, 116, 58 * 29))
    End Sub

    <Fact>
    Public Sub ARefusedListAndASilentLineGiveTheirMessages()
        Dim form = Started()
        ' A row ticked before any list was opened has nothing to send.
        form.fpPtlLista.Sheets(0).Cells(1, 0).Value = True
        Assert.Equal("", Answered(Sub() form.tsbSiirto.PerformClick()))
        form.luePtlLista(StandardList(), False)
        ' No caliper is running yet, so this transfer gives the cable message.
        Assert.Contains("Tarkista onko kaapeli kytketty", Answered(Sub() form.tsbSiirto.PerformClick()))
        ' The caliper is registered only now, so the next transfer reaches it.
        StartCaliper(72)
        ' A name over 20 characters shifts the header, and the caliper refuses the list.
        form.txtListanNimi.Text = "a name far over twenty characters"
        Assert.Contains("PTL listan siirto epäonnistui", Answered(Sub() form.tsbSiirto.PerformClick()))
        form.Close()
    End Sub
End Class
