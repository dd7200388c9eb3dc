Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Windows' SetupAPI (setupapi.dll), which DeviceHelper calls to enable and disable a port. It
''' exists only on Windows.
''' </summary>
Friend NotInheritable Class NativeMethods

    ''' <summary>
    ''' The class holds only shared declarations, so the private constructor keeps it from being
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' SetLastError lets callers read the Win32 error through Marshal.GetLastWin32Error. The set
    ''' comes back wrapped in SafeDeviceInfoSetHandle, so it is destroyed when the handle is
    ''' released.
    ''' </summary>
    <DllImport("setupapi.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Friend Shared Function SetupDiGetClassDevs(ByRef classGuid As Guid, ByVal enumerator As String, ByVal hwndParent As IntPtr, ByVal flags As SetupDiGetClassDevsFlags) As SafeDeviceInfoSetHandle
    End Function

    ''' <summary>
    ''' Returns False once memberIndex passes the last device, which ends an enumeration loop.
    ''' </summary>
    <DllImport("setupapi.dll", SetLastError:=True)>
    Friend Shared Function SetupDiEnumDeviceInfo(ByVal deviceInfoSet As SafeDeviceInfoSetHandle, ByVal memberIndex As Integer, ByRef deviceInfoData As DeviceInfoData) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    ''' <summary>
    ''' This takes a raw IntPtr rather than the safe handle, so the caller must keep that handle
    ''' alive for the call. requiredSize reports the length needed when the buffer is too small.
    ''' </summary>
    <DllImport("setupapi.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Friend Shared Function SetupDiGetDeviceInstanceId(ByVal deviceInfoSet As IntPtr, ByRef deviceInfoData As DeviceInfoData, ByVal deviceInstanceId As StringBuilder, ByVal deviceInstanceIdSize As Integer, ByRef requiredSize As Integer) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Friend Shared Function SetupDiSetClassInstallParams(ByVal deviceInfoSet As SafeDeviceInfoSetHandle, ByRef deviceInfoData As DeviceInfoData, ByRef classInstallParams As PropertyChangeParameters, ByVal classInstallParamsSize As Integer) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    ''' <summary>
    ''' Called with PropertyChange, it applies the parameters stored by
    ''' SetupDiSetClassInstallParams, so it has to come after that call.
    ''' </summary>
    <DllImport("setupapi.dll", SetLastError:=True)>
    Friend Shared Function SetupDiCallClassInstaller(ByVal installFunction As DiFunction, ByVal deviceInfoSet As SafeDeviceInfoSetHandle, ByRef deviceInfoData As DeviceInfoData) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    <DllImport("setupapi.dll", SetLastError:=True)>
    Friend Shared Function SetupDiDestroyDeviceInfoList(ByVal deviceInfoSet As IntPtr) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function
End Class

''' <summary>A device information set from SetupDiGetClassDevs, destroyed when released.</summary>
Friend NotInheritable Class SafeDeviceInfoSetHandle
    Inherits SafeHandleZeroOrMinusOneIsInvalid

    Public Sub New()
        ' Passing True marks the handle as owned, so ReleaseHandle runs when it is released.
        MyBase.New(True)
    End Sub

    Protected Overrides Function ReleaseHandle() As Boolean
        ' If this returns False, the runtime treats the release as failed.
        Return NativeMethods.SetupDiDestroyDeviceInfoList(handle)
    End Function
End Class

Enum DiFunction As Integer
    PropertyChange = &H12
End Enum

Enum SetupApiError As Integer
    NotDisableable = &HE0000231
End Enum
