' Declares the main form's controls (toolbar buttons, file dialogs, two spreadsheet grids with
' their sheets, a serial port, status labels and a list-name box) and a module that keeps user
' settings in the current user's registry. LueAsetukset reads the stored values, or writes
' defaults on first use. TallennaAsetukset writes all values or a chosen subset, selected by bit
' flags.
Imports System
Imports System.Data
Imports FarPoint.Win.Spread
Imports FarPoint.Win
Imports FarPoint.Win.Spread.CellType
Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbAvaa As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTallenna As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tsbSiirto As System.Windows.Forms.ToolStripButton
    Friend WithEvents SerialPort1 As WatchedSerialPort
    Friend WithEvents fpPtlLista As FarPoint.Win.Spread.FpSpread
    Friend WithEvents fpPtlLista_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents FpTemp As FarPoint.Win.Spread.FpSpread
    Friend WithEvents FpTemp_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblListanNimi As Label
    Friend WithEvents txtListanNimi As TextBox


End Class

Module moSettings
    Private Const userRoot As String = "HKEY_CURRENT_USER"
    ''' <summary>
    ''' Joined with userRoot into one full key path, so the static Registry.GetValue and SetValue
    ''' calls can be used without opening a key.
    ''' </summary>
    Private Const subkey As String = "SOFTWARE\Lantevan\Lista"

    Public Structure SettingsType
        Public defaultSettings As String
        Public lastFile As String
        Public list As String
        Public ht As String
    End Structure

    ''' <summary>
    ''' Module-level settings copy that any caller can share; nothing shown here assigns it.
    ''' </summary>
    Public settings As SettingsType

    Public Function LueAsetukset() As SettingsType
        Dim asetukset As SettingsType
        Dim regKey As String

        regKey = userRoot & "\" & subkey

        ' The default "1" is returned only when the key exists but the value is missing. If the
        ' key is absent, GetValue returns Nothing, which VB's string "=" treats as equal to "", so
        ' the defaults branch also runs on a first start.
        asetukset.defaultSettings = Registry.GetValue(regKey, "defaultSettings", "1")

        If asetukset.defaultSettings = "1" Or asetukset.defaultSettings = "" Then
            ' Asetukset puuttuu -> asetetaan oletusasetukset ja tallennetaan
            asetukset.defaultSettings = "0"
            asetukset.lastFile = Application.StartupPath & "\ptlYleinen.xls"
            asetukset.list = ""
            asetukset.ht = ""
            ' With iTapa omitted it is 0, so all four values are written.
            TallennaAsetukset(asetukset)
        Else
            ' Asetukset on -> luetaan muut
            asetukset.lastFile = Registry.GetValue(regKey, "lastFile", "")
            asetukset.list = Registry.GetValue(regKey, "list", "")
            asetukset.ht = Registry.GetValue(regKey, "ht", "")

        End If
        LueAsetukset = asetukset

    End Function

    Sub TallennaAsetukset(a As SettingsType, Optional iTapa As Integer = 0)
        Dim regKey As String

        regKey = userRoot & "\" & subkey
        ' Jos iTapa on 0, tallennetaan kaikki, muuten bittien mukaan
        If iTapa = 0 Or (iTapa And &H1) = &H1 Then
            Registry.SetValue(regKey, "defaultSettings", a.defaultSettings)
        End If
        If iTapa = 0 Or (iTapa And &H2) = &H2 Then
            Registry.SetValue(regKey, "lastFile", a.lastFile)
        End If

        If iTapa = 0 Or (iTapa And &H4) = &H4 Then
            Registry.SetValue(regKey, "list", a.list)
        End If
        If iTapa = 0 Or (iTapa And &H8) = &H8 Then
            Registry.SetValue(regKey, "ht", a.ht)
        End If


    End Sub

End Module
