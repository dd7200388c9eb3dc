' Holds main-form constants for tab identifiers, window sizes and the log folder, plus the status
' field and a Win32 foreground-window call.
Imports System.Xml.XPath
Imports Lantevan
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tab values 1, 2 and 4 are distinct powers of two, so they can be combined as bit flags.
    ''' </summary>
    Private Const TAB_COMMON As Int32 = 1
    Private Const TAB_LANTEVAN As Int32 = 2
    Private Const TAB_RAPORTTI As Int32 = 4

    Public Const FORM_W As Int32 = 500
    Public Const FORM_H As Int32 = 525
    Public Const FORM_W_OFFICE As Int32 = 500
    Public Const FORM_H_OFFICE As Int32 = 325
    ''' <summary>
    ''' The leading backslash lets this be appended directly to a directory path that has no
    ''' trailing separator.
    ''' </summary>
    Public Const LOGFILE_FOLDER As String = "\LogFiles"

    Public Const DEBUG_FORM_W As Int32 = 1250
    Public Const DEBUG_FORM_H As Int32 = 850

    Public Const MAXOHJE As Int32 = 20

    ' Kieliversio
    Private Const ENGLANTI As Int32 = 1

    ' Simulaattoriin

    ' defPolkky

    Public status As softwareStatus

    ' Lantevan

    ' Asetukset

    ' Kermit

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Boolean

End Class
