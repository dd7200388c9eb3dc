' Finds serial ports whose COM name is claimed both by a device in prolificSerialports and by
' another device, and moves the first one to a free port number. USBSerialPortCheck drives
' everything: it tests write access to the COM Name Arbiter key, gathers ports through
' getSerialPorts, logs them and the ComDB bitmap through frmMain.SetText, and for each clash picks
' the first unreserved number from startCom upward. It then finds the device instance with
' searchUSBSerial, rewrites its FriendlyName, its PortName and the ComDB bit, and cycles the
' device through SetDeviceEnabled. SetDeviceEnabled runs the SetupAPI helpers GetDeviceInfoData,
' GetIndexOfInstance and EnableDevice in that order on one device info set handle.
Imports System.ComponentModel
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

Public NotInheritable Class DeviceHelper

    ''' <summary>
    ''' Pairs a device's display name (nimi, the part of the WMI Name before " (COMn)") with its
    ''' port name (com, e.g. "COM3"). Being a Structure, it is copied on each Add and on each read
    ''' from a list, which is why getSerialPorts edits a local copy and adds that copy rather than
    ''' changing the list entry.
    ''' </summary>
    Private Structure defSerialPort
        Dim nimi As String
        Dim com As String
    End Structure

    Private Sub New()
        'Neuter this type.
    End Sub

    'Added to disable and enable COM ports
    Private Shared Sub SetDeviceEnabled(ByVal classGuid As Guid, ByVal instanceId As String, ByVal enable As Boolean)
        ' Opens a device info set for classGuid, finds the entry whose instance id equals
        ' instanceId, and applies the enable or disable change to it; the Finally block closes and
        ' disposes the handle even when EnableDevice throws.
        Dim safeHandle As SafeDeviceInfoSetHandle = Nothing

        Try
            ' The Present flag limits the set to devices currently attached, so an instance that
            ' is not present can't be matched.
            safeHandle = NativeMethods.SetupDiGetClassDevs(classGuid, Nothing, IntPtr.Zero, SetupDiGetClassDevsFlags.Present)
            Dim infoData As DeviceInfoData() = DeviceHelper.GetDeviceInfoData(safeHandle)
            Dim index As Integer = GetIndexOfInstance(safeHandle, infoData, instanceId)
            EnableDevice(safeHandle, infoData(index), enable)

        Finally
            If safeHandle IsNot Nothing Then
                If safeHandle.IsClosed <> True Then safeHandle.Close()
                safeHandle.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Enumerates the set by increasing index until SetupDiEnumDeviceInfo returns False, keeping
    ''' one DeviceInfoData per device in enumeration order, so a position in this array is the same
    ''' position GetIndexOfInstance returns.
    ''' </summary>
    Private Shared Function GetDeviceInfoData(ByVal handle As SafeDeviceInfoSetHandle) As DeviceInfoData()
        Dim data As DeviceInfoData = New DeviceInfoData()
        Dim size As Integer = Marshal.SizeOf(data)
        Dim devices As List(Of DeviceInfoData) = New List(Of DeviceInfoData)()
        Dim index As Integer = 0
        ' Size must hold the structure's marshalled size before each enumerate call, so every
        ' fresh DeviceInfoData made in the loop gets it set again.
        data.Size = size

        While NativeMethods.SetupDiEnumDeviceInfo(handle, index, data)
            devices.Add(data)
            index += 1
            data = New DeviceInfoData()
            data.Size = size
        End While

        Return devices.ToArray()
    End Function

    ''' <summary>
    ''' Returns the position in diData of the first device whose instance id equals instanceId
    ''' exactly (ordinal, case-sensitive), or -1 when none does.
    ''' </summary>
    Private Shared Function GetIndexOfInstance(ByVal handle As SafeDeviceInfoSetHandle,
                                               ByVal diData As DeviceInfoData(),
                                               ByVal instanceId As String) As Integer
        Dim status As Boolean

        For i As Integer = 0 To diData.Length - 1
            Try
                ' Starts with room for 260 characters; when the call fails with error 122, the
                ' builder is grown to the reqSize the call reported and the call is repeated once.
                Dim devInstanceId As StringBuilder = New StringBuilder(260)
                Dim reqSize As Integer = 0
                status = NativeMethods.SetupDiGetDeviceInstanceId(handle.DangerousGetHandle(), diData(i), devInstanceId, devInstanceId.Capacity, reqSize)

                If ((status = False) AndAlso (Marshal.GetLastWin32Error() = 122)) Then
                    devInstanceId.Capacity = reqSize
                    status = NativeMethods.SetupDiGetDeviceInstanceId(handle.DangerousGetHandle(), diData(i), devInstanceId, devInstanceId.Capacity, reqSize)
                End If

                If instanceId.Equals(devInstanceId.ToString()) Then
                    Return i
                End If

            Catch ex As Exception
                ' A failure for one device is shown to the user, and the search goes on with the
                ' next device.
                MsgBox(ex.Message)
            End Try
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Stores property-change parameters for this device in the set, then runs the class installer
    ''' for PropertyChange, which reads those parameters; the installer call depends on the
    ''' parameters being set first.
    ''' </summary>
    Private Shared Sub EnableDevice(ByVal handle As SafeDeviceInfoSetHandle, ByVal diData As DeviceInfoData, ByVal enable As Boolean)
        'NOTE:
        '    This can be customized to any type of propertychange for the device (including enable/disable).
        '    This is why the state is being accepted as a paremeter.

        Dim state As StateChangeAction
        Dim propchangeparams As PropertyChangeParameters = New PropertyChangeParameters()

        If enable Then
            state = StateChangeAction.Enable
        Else
            state = StateChangeAction.Disable
        End If

        propchangeparams.Size = 8
        propchangeparams.DiFunction = DiFunction.PropertyChange
        propchangeparams.Scope = Scopes.Global
        propchangeparams.StateChange = state

        If Not NativeMethods.SetupDiSetClassInstallParams(handle, diData, propchangeparams, Marshal.SizeOf(propchangeparams)) Then
            ' The parameterless Win32Exception takes its message from the last Win32 error of the
            ' failed call.
            Throw New Win32Exception()
        End If

        If Not NativeMethods.SetupDiCallClassInstaller(DiFunction.PropertyChange, handle, diData) Then
            ' Installer errors become exceptions: one code gets a message that the device can't be
            ' disabled, codes from E0000200 to E0000245 are named through the SetupApiError enum,
            ' code 5 gets a message about administrator rights, and any other code becomes a plain
            ' Win32Exception.
            Dim code As Integer = Marshal.GetLastWin32Error()

            If (code = &HE0000231) Then
                Throw New ArgumentException("Device can't be disabled (programmatically or in Device Manager).")
            ElseIf (code >= &HE0000200 AndAlso code <= &HE0000245) Then
                Throw New Win32Exception("SetupAPI error: " + CType(code, SetupApiError).ToString())
            ElseIf (code = 5) Then
                Throw New Win32Exception("needs admininstartor: " + CType(code, SetupApiError).ToString())
            Else
                Throw New Win32Exception()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every port name from GetPortNames becomes a candidate, and each WMI PnP entity whose Name
    ''' contains "(COM" is matched to a candidate by port name and sorted by a case-insensitive test
    ''' on its display name. A candidate with no matching entity ends up in neither list, while one
    ''' port name reported by two entities is added once per entity, which is how USBSerialPortCheck
    ''' later sees a clash.
    ''' </summary>
    Private Shared Sub getSerialPorts(ByRef prolificSerialports As List(Of defSerialPort), ByRef OtherSerialports As List(Of defSerialPort))
        Dim portNames() As String = System.IO.Ports.SerialPort.GetPortNames()
        Dim USBSerialports As List(Of defSerialPort) = New List(Of defSerialPort)
        Dim sarjaportti As defSerialPort

        ' The ByRef lists are cleared first, so after the call they hold only this call's results.
        prolificSerialports.Clear()
        OtherSerialports.Clear()
        USBSerialports.Clear()

        'Get com port names
        For Each portin As String In portNames
            ' Keeps only the letters and digits of each port name, so the stored value compares
            ' equal to the text cut from the WMI Name below.
            Dim chars() As Char = portin.ToCharArray()
            portin = ""
            For Each chr As Char In chars
                If Char.IsLetterOrDigit(chr) Then
                    portin += chr.ToString
                End If
            Next
            sarjaportti.com = portin
            sarjaportti.nimi = ""
            USBSerialports.Add(sarjaportti)
        Next

        'Get com port names and caption (friendly name) for those ports which have drivers installed
        Try
            Dim sarjaportinTiedot As New ManagementObjectSearcher("root\cimv2",
                                                                  "SELECT Name FROM Win32_PnPEntity WHERE Name Like '%(COM%'")
            Dim sp As String
            Dim sijaint As Integer

            Dim laitteet As ManagementObjectCollection = sarjaportinTiedot.Get
            For Each queryObj As ManagementObject In laitteet
                ' For a Name of "Foo (COM3)", sijaint is 5 (1-based), Mid gives "COM3)", dropping
                ' the last character leaves "COM3", and Substring(0, 3) keeps "Foo" without the
                ' space and parenthesis.
                sp = queryObj("Name").ToString  'DeviceName - Description & port name
                sijaint = InStr(sp, "(COM", CompareMethod.Binary) 'Port name locatoion
                If sijaint > 0 Then
                    Dim asd As String = Mid(sp, sijaint + 1)
                    asd = asd.Substring(0, Len(asd) - 1)
                    For i As Integer = 0 To USBSerialports.Count - 1
                        If asd = USBSerialports(i).com Then
                            sarjaportti = USBSerialports(i)
                            sarjaportti.nimi = sp.Substring(0, sijaint - 2)
                            ' An entry whose name contains BLUETOOTH leaves the search before it
                            ' is added, so it is in neither list.
                            If InStr(UCase(sarjaportti.nimi), "BLUETOOTH") <> 0 Then
                                Exit For
                            End If
                            If InStr(UCase(sarjaportti.nimi), "PROLIFIC") > 0 Then
                                prolificSerialports.Add(sarjaportti)
                            Else
                                OtherSerialports.Add((sarjaportti))
                            End If
                            Exit For
                        End If
                    Next
                End If
            Next
            laitteet.Dispose()
            sarjaportinTiedot.Dispose()
        Catch ex As Exception
            ' A WMI failure is shown, and the lists keep whatever was added before it.
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the registry access result, both port lists and the decoded ComDB bitmap. Then, for
    ''' each entry in prolificSerialports whose port name also appears in OtherSerialports, it
    ''' either reassigns that device to the first unreserved port from startCom to 255 or, without
    ''' write access, tells the user to fix it in Device Manager.
    ''' </summary>
    Public Shared Sub USBSerialPortCheck()
        Dim portClassGuid As New Guid("{4d36e978-e325-11ce-bfc1-08002be10318}")
        Dim id As String
        Dim prolificSerialports As List(Of defSerialPort) = New List(Of defSerialPort)
        Dim OtherSerialports As List(Of defSerialPort) = New List(Of defSerialPort)
        Dim makeChanges As Boolean = True  'Do I have the rights to modify regisrty
        Dim errortext As String = ""
        ' Lowest port number considered for a new port; with 20 the search covers COM20 to COM255.
        Dim startCom As Integer = 20 'Start number for id com changes

        'Does user have right to modify registry
        Try
            ' Opening the key for writing is the access test: an exception clears makeChanges and
            ' keeps its message for the later dialog, while a missing key returns Nothing, so ?.
            ' skips the Close and makeChanges stays True.
            My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\COM Name Arbiter", True)?.Close()
        Catch ex As Exception
            makeChanges = False
            errortext = ex.Message
        End Try

        'Get serial ports
        getSerialPorts(prolificSerialports, OtherSerialports)

        'Changelog
        frmMain.SetText("0;;********************************************************************")
        If makeChanges Then
            frmMain.SetText("0;;LocalMachine-rekisteriä voi muokata")
        Else
            frmMain.SetText("0;;LocalMachine-rekisteriä ei voi muokata")
        End If
        frmMain.SetText("0;; ")

        frmMain.SetText("0;;Prolific:")
        For i As Integer = 0 To prolificSerialports.Count - 1
            frmMain.SetText("0;;" + prolificSerialports(i).nimi + ", " + prolificSerialports(i).com)
        Next
        frmMain.SetText("0;; ")
        frmMain.SetText("0;;Muut:")
        For i As Integer = 0 To OtherSerialports.Count - 1
            frmMain.SetText("0;;" + OtherSerialports(i).nimi + ", " + OtherSerialports(i).com)
        Next
        frmMain.SetText("0;; ")

        'Get comports reserved by registry
        Dim lines As Byte() = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\COM Name Arbiter", "ComDB", Nothing)
        Dim startcounter = 1
        frmMain.SetText("0;;HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\COM Name Arbiter | ComDB")
        For Each line As Byte In lines
            ' Hex and a parse back from base 16 give the byte value itself, printed as 8 binary
            ' digits with the most significant bit first; e.g. &HA5 becomes "10100101".
            Dim binary_result As String = Convert.ToString(Convert.ToInt32(Hex(line).ToString(), 16), 2).PadLeft(8, "0"c)
            Dim portsVarattu As String = "Varatut portit: "
            Dim portsVapaat As String = "Vapaat portit: "

            For count = 0 To 7
                ' Character 0 is the top bit, so count 0 maps to the highest port of the byte: for
                ' the first byte (startcounter 1), count 0 is COM8 and count 7 is COM1, and
                ' startcounter grows by 8 per byte.
                Dim komrow As Integer = 8 - count + (startcounter - 1)
                If binary_result(count) = "1" Then
                    portsVarattu += "COM" & komrow & ", "
                Else
                    portsVapaat += "COM" & komrow & ", "
                End If

            Next

            startcounter += 8
            frmMain.SetText("0;;" + Hex(line).ToString() + ", " + binary_result + ", " + portsVarattu + ", " + portsVapaat)
        Next


        'Find doubles
        If prolificSerialports.Count Then
            ' Indexed by port number, filled from ComDB below, and read for each p from startCom
            ' to 255.
            Dim onVarattu(256) As Boolean 'Onko portti jo järjestelmän varaama
            ' When ohita is True, the edits below are copied to a key under CurrentUser and
            ' logged; when it is False, they change the device and ComDB under LocalMachine.
            Dim ohita As Boolean = False
            For i As Integer = 0 To prolificSerialports.Count - 1
                ' Reset for each port, so an empty id after searchUSBSerial means no device
                ' instance matched.
                id = ""
                For i2 As Integer = 0 To OtherSerialports.Count - 1
                    If prolificSerialports(i).com = OtherSerialports(i2).com Then
                        If makeChanges Then
                            frmMain.SetText("0;;tuplaportti löytyi")
                            frmMain.SetText("0;;prolific: " + prolificSerialports(i).nimi + ", " + prolificSerialports(i).com)
                            frmMain.SetText("0;;muu: " + OtherSerialports(i2).nimi + ", " + OtherSerialports(i2).com)

                            'Wich free port available
                            Dim comDb As Object = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\COM Name Arbiter", "ComDB", Nothing)
                            Dim tavuArray() As Byte = comDb
                            Dim startcounter2 As Integer = 1
                            frmMain.SetText("0;;HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\COM Name Arbiter | ComDB")
                            For Each line2 As Byte In tavuArray
                                Dim binary_result As String = Convert.ToString(Convert.ToInt32(Hex(line2).ToString(), 16), 2).PadLeft(8, "0"c)
                                Dim portsVarattu As String = "Varatut portit: "
                                Dim portsVapaat As String = "Vapaat portit: "

                                For count = 0 To 7
                                    Dim komrow As Integer = 8 - count + (startcounter2 - 1)
                                    If binary_result(count) = "1" Then
                                        portsVarattu += "COM" & komrow & ", "
                                        onVarattu(komrow) = True
                                    Else
                                        portsVapaat += "COM" & komrow & ", "
                                        onVarattu(komrow) = False
                                    End If
                                Next

                                startcounter2 += 8
                                frmMain.SetText("0;;" + Hex(line2).ToString() + ", " + binary_result + ", " + portsVarattu + ", " + portsVapaat)
                            Next
                            frmMain.SetText("0;;startCom=" & startCom)
                            ' Takes the first port whose bit is clear; every path inside ends the
                            ' loop, so at most one new number is tried per clash.
                            For p As Integer = startCom To 255  '256
                                frmMain.SetText("0;;p=" & p & " on " & onVarattu(p).ToString)
                                If Not (onVarattu(p)) Then
                                    ' Looks up the instance id of a working device whose caption
                                    ' contains the given text, whose DeviceID contains
                                    ' "VID_067B&PID" and whose Name contains the clashing port.
                                    searchUSBSerial("Prolific USB-to-Serial Comm Port", "VID_067B&PID", id, prolificSerialports(i).com)
                                    frmMain.SetText("0;;id=" & id)
                                    If id = "" Then
                                        Exit For
                                    End If

                                    Dim newCon As String = "(COM" & p & ")"

                                    If Not (ohita) Then
                                        'Change device COM port
                                        Try
                                            ' FriendlyName keeps everything before "(COM" and gets
                                            ' the new suffix, e.g. "Port (COM3)" becomes "Port
                                            ' (COM20)"; sijainti is 1-based, so Remove(sijainti -
                                            ' 1) cuts at the parenthesis and keeps the space.
                                            Dim sKey As String = "SYSTEM\CurrentControlSet\Enum\" & id
                                            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sKey, True)
                                                Dim nimi As String = regKey.GetValue("FriendlyName")
                                                Dim sijainti As Integer = InStr(nimi, "(COM", CompareMethod.Binary)
                                                Dim nimiMuutos As String = nimi.Remove(sijainti - 1)
                                                nimiMuutos += newCon
                                                regKey.SetValue("FriendlyName", nimiMuutos)
                                            End Using
                                        Catch ex As Exception
                                            MsgBox("1. Error changing seial port number" & vbCrLf & ex.Message)
                                        End Try
                                    Else
                                        'Debug mode!
                                        Try
                                            Dim sKey As String = "SYSTEM\CurrentControlSet\Enum\" & id
                                            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sKey, False)
                                                Dim nimi As String = regKey.GetValue("FriendlyName")
                                                Dim sijainti As Integer = InStr(nimi, "(COM", CompareMethod.Binary)
                                                Dim nimiMuutos As String = nimi.Remove(sijainti - 1)
                                                nimiMuutos += newCon
                                                Registry.CurrentUser.OpenSubKey("Software\Lantevan\Testi", True).SetValue("FriendlyName", nimiMuutos)
                                                frmMain.SetText("0;;" + nimi + " => " + nimiMuutos)
                                            End Using
                                        Catch ex As Exception
                                            MsgBox("DEBUG, 1. Error changing seial port number" & vbCrLf & ex.Message)
                                        End Try
                                    End If

                                    If Not (ohita) Then
                                        'Change device COM port
                                        Try
                                            ' PortName under Device Parameters gets the bare name,
                                            ' e.g. "COM20", while FriendlyName above carries it
                                            ' only in parentheses.
                                            Dim sKey2 As String = "SYSTEM\CurrentControlSet\Enum\" & id & "\Device Parameters"
                                            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sKey2, True)
                                                Dim newport As String = "COM" & p
                                                regKey.SetValue("PortName", newport)
                                            End Using
                                        Catch ex As Exception
                                            MsgBox("2. Error changing seial port number" & vbCrLf & ex.Message)
                                            ' The device keeps its port: no number is reserved and it isn't restarted.
                                            Exit For
                                        End Try
                                    Else
                                        'Debug mode!
                                        Try
                                            Dim sKey2 As String = "SYSTEM\CurrentControlSet\Enum\" & id & "\Device Parameters"
                                            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sKey2, False)
                                                Dim newport As String = "COM" & p
                                                Registry.CurrentUser.OpenSubKey("Software\Lantevan\Testi", True).SetValue("PortName", newport)
                                                frmMain.SetText("0;;" + regKey.GetValue("PortName").ToString() + " => " + newport)
                                            End Using
                                        Catch ex As Exception
                                            MsgBox("2. Error changing seial port number" & vbCrLf & ex.Message)
                                        End Try
                                    End If

                                    ' portit refers to the same array read from ComDB, so setting
                                    ' the bit changes that array before it is written back whole.
                                    Dim portit As Byte() = comDb

                                    'Make new binary key
                                    Dim port1 As Byte = CByte((p - 1) \ 8)
                                    ' With (p - 1) \ 8 as the byte index and this value as the bit
                                    ' mask, p = 20 gives byte 2 and mask 2^3 = 8, the same bit the
                                    ' decoding loop reads as COM20; the Or leaves every other
                                    ' reservation as it was.
                                    Dim port2 As Byte = CByte(2 ^ ((p - 1) Mod 8))
                                    Dim port3 As Byte = (portit(port1) Or port2)
                                    portit(CInt(port1)) = port3


                                    If Not (ohita) Then
                                        Try
                                            Dim skey As String = "SYSTEM\CurrentControlSet\Control\COM Name Arbiter"
                                            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(skey, True)
                                                ' Writing the whole bitmap back marks the new number
                                                ' as reserved, so a later assignment won't pick it
                                                ' again.
                                                regKey.SetValue("ComDB", portit, RegistryValueKind.Binary)
                                                frmMain.SetText("0;;ComDB päivitetty")
                                            End Using
                                        Catch ex As Exception
                                            MsgBox("3. Error changing seial port number" & vbCrLf & ex.Message)
                                        End Try
                                    Else
                                        'Debug mode!
                                        Registry.CurrentUser.OpenSubKey("Software\Lantevan\Testi", True).SetValue("ComDB", portit, RegistryValueKind.Binary)
                                        frmMain.SetText("0;;ComDB päivitetty")
                                    End If
                                    'End change


                                    'Disable-Enable device
                                    SetDeviceEnabled(portClassGuid, id, False)
                                    ' With the disable call just before it, re-enabling restarts
                                    ' the instance so it comes back with the PortName and
                                    ' FriendlyName just written; the id from searchUSBSerial is
                                    ' the string GetIndexOfInstance compares.
                                    SetDeviceEnabled(portClassGuid, id, True)

                                    Exit For
                                End If
                            Next

                        Else
                            ' Without write access the clash is only reported, and the inner loop
                            ' stops, so each entry in prolificSerialports is reported at most
                            ' once.
                            MsgBox("Double serial port detected. " + prolificSerialports(i).com + " defined twice or more. Check Device Manager." & vbCrLf &
                                   "HCL cannot change the port automatically because it does not have Administrator privileges." & vbCrLf &
                                   "Error:" & errortext, MsgBoxStyle.Information)
                            Exit For
                        End If 'makechanges
                    End If
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets id to the DeviceID of the first PnP entity with ConfigManagerErrorCode 0 that passes
    ''' all three text tests; if none matches or the query fails, id keeps the value the caller gave
    ''' it.
    ''' </summary>
    Private Shared Sub searchUSBSerial(ByVal friendlyName As String, ByVal deviceID As String, ByRef id As String, ByVal com As String)

        Dim searcher As ManagementObjectSearcher
        Dim collection As ManagementObjectCollection
        Dim obj As ManagementObject


        ' Wrapping the port in parentheses makes "COM1" match "(COM1)" but not "(COM10)".
        com = "(" & com & ")"
        Try
            searcher = New ManagementObjectSearcher("root\CIMV2",
                 "SELECT * FROM Win32_PnPEntity WHERE ConfigManagerErrorCode = 0")

            collection = searcher.Get
            For Each obj In collection

                Try
                    ' An entity lacking one of these properties throws inside the inner Try and is
                    ' skipped, so the search goes on with the next one.
                    If obj("Caption").ToString.Contains(friendlyName) AndAlso
                        obj("DeviceID").ToString.Contains(deviceID) AndAlso
                        obj("Name").ToString.Contains(com) Then
                        id = obj("DeviceID").ToString
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch err As ManagementException
        End Try

    End Sub

End Class
