' Declares the structures and enumerations used to pass device data and state-change requests to
' the Windows SetupAPI device calls. The layouts and numeric values here must match what those
' native calls expect.
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices

Structure DeviceInfoData
    ''' <summary>
    ''' Size must be set to this structure's marshalled byte size before the structure is passed to
    ''' a native call.
    ''' </summary>
    Dim Size As Integer
    Dim ClassGuid As System.Guid
    Dim DevInst As Integer
    Dim Reserved As IntPtr
End Structure

Structure PropertyChangeParameters
    Dim Size As Integer
    Dim DiFunction As DiFunction
    Dim StateChange As StateChangeAction
    Dim Scope As Scopes
    Dim HwProfile As Integer
End Structure

Enum StateChangeAction As Integer
    Enable = 1
    Disable = 2
    PropChange = 3
    Start = 4
    [Stop] = 5
End Enum

''' <summary>
''' Marked as flags so that values can be combined, e.g. Present Or AllClasses = 6.
''' </summary>
<Flags()>
Enum SetupDiGetClassDevsFlags As Integer
    [Default] = 1
    Present = 2
    AllClasses = 4
    Profile = 8
    DeviceInterface = 16
End Enum

<Flags()>
Enum Scopes As Integer
    [Global] = 1
    ConfigSpecific = 2
    ConfigGeneral = 4
End Enum
