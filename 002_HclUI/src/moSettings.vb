''' <summary>
''' Holds the application's settings as strings, read from and written to a fixed HKEY_CURRENT_USER
''' registry key. LueAsetukset returns a filled SettingsType. When the stored defaultSettings value
''' is "1" or empty, it instead builds defaults from the startup folder and any hex files found
''' there, then writes them all back through TallennaAsetukset. Because those defaults set
''' defaultSettings to "0", later calls read the stored values. TallennaAsetukset writes the fields
''' selected by a bit mask. A separate pair of routines stores and reads one checkBox string.
''' </summary>
Module moSettings

    Const INCALIPER_5G = "C:\ProgramData\Renvalia\Opti5G\TemporaryData\inCaliper"

    ''' <summary>
    ''' Every field is a string, including on/off flags such as autoStart and defaultSettings, which
    ''' hold "0" or "1".
    ''' </summary>
    Public Structure SettingsType
        Dim language As String
        Dim autoStart As String
        Dim caliperApplicationFileFolder As String
        Dim caliperControl_InputFolder As String
        Dim caliperControl_OutputFolder As String
        Dim caliperInputFolder As String
        Dim caliperOutputFolder As String
        Dim defaultSettings As String
        Dim schemaFolder As String
        Dim serialPort As String
        Dim TemporaryFolder As String
        Dim LastPath As String
        Dim History As String
        Dim LastHex As String
        Dim caliperMeasurementType As String
    End Structure

    ''' <summary>
    ''' LueAsetukset returns a new structure by value and does not fill this field itself.
    ''' </summary>
    Public settings As SettingsType

    ''' <summary>
    ''' Joined with subkey into one full path, which Registry.GetValue and SetValue parse into a
    ''' root and a subkey.
    ''' </summary>
    Const userRoot As String = "HKEY_CURRENT_USER" 'Registry root key
    Const subkey As String = "SOFTWARE\Lantevan\OfficeHcl" 'Registry path

    Public Function LueAsetukset(Optional iTapa As Integer = 0) As SettingsType
        Dim keyName As String 'Full registry path
        Dim x As SettingsType

        x = New SettingsType
        keyName = userRoot & "\" & subkey
        ' A missing value yields the default "1". A missing key yields Nothing, and VB compares
        ' Nothing = "" as True, so a first run also takes the defaults branch.
        x.defaultSettings = Microsoft.Win32.Registry.GetValue(keyName, "defaultSettings", "1")
        If x.defaultSettings = "1" Or x.defaultSettings = "" Then 'Default settings?

            x.language = "0"
            x.History = ""
            x.LastPath = ""
            x.LastHex = ""

            x.serialPort = ""
            x.caliperInputFolder = ""
            x.caliperOutputFolder = ""
            x.autoStart = "1"
            x.autoStart = "0"
            ' Saved as "0" so that the next call takes the Else branch and reads the stored
            ' values.
            x.defaultSettings = "0"
            x.schemaFolder = Application.StartupPath & "\Schemas"
            x.caliperApplicationFileFolder = ""
            x.caliperControl_InputFolder = Application.StartupPath & "\CaliperInput"
            x.caliperControl_OutputFolder = Application.StartupPath & "\CaliperOutput"
            x.caliperInputFolder = Application.StartupPath & "\CaliperInput"
            x.caliperOutputFolder = Application.StartupPath & "\CaliperOutput"
            Dim sPathHexFolder = Application.StartupPath & "\hex"
            If System.IO.Directory.Exists(sPathHexFolder) Then
                x.LastPath = sPathHexFolder
                Dim init() As String
                ' GetFiles returns full paths. If the folder has no .hex files, LastHex and
                ' History stay "".
                init = System.IO.Directory.GetFiles(sPathHexFolder, "*.hex")
                Dim sHistory = ""
                ' The first file becomes LastHex, and at most the first ten are joined with a
                ' trailing ";". For example, files a.hex and b.hex give "…\a.hex;…\b.hex;".
                For I = 0 To init.Count - 1
                    If I = 0 Then
                        x.LastHex = init(I)
                    End If
                    If I < 10 Then
                        sHistory += init(I) & ";"
                    End If

                Next
                x.History = sHistory
            End If


            ' Called with iTapa 0, so every field, including defaultSettings "0", is written.
            TallennaAsetukset(x)
        Else
            ' Each value falls back to the given default when it is missing. If the whole key is
            ' missing, each read returns Nothing.
            x.LastHex = Microsoft.Win32.Registry.GetValue(keyName, "LastHex", "")
            x.History = Microsoft.Win32.Registry.GetValue(keyName, "History", "")
            x.LastPath = Microsoft.Win32.Registry.GetValue(keyName, "LastPath", "")
            x.serialPort = Microsoft.Win32.Registry.GetValue(keyName, "SerialPort", "")
            x.caliperInputFolder = Microsoft.Win32.Registry.GetValue(keyName, "CaliperInputFolder", "")
            x.caliperOutputFolder = Microsoft.Win32.Registry.GetValue(keyName, "CaliperOutputFolder", "")
            x.autoStart = Microsoft.Win32.Registry.GetValue(keyName, "AutoStart", "0")
            x.language = Microsoft.Win32.Registry.GetValue(keyName, "Language", "0")
            x.schemaFolder = Microsoft.Win32.Registry.GetValue(keyName, "SchemaFolder", "")
            x.caliperApplicationFileFolder = Microsoft.Win32.Registry.GetValue(keyName, "CaliperApplicationFileFolder", "")
            x.caliperControl_InputFolder = Microsoft.Win32.Registry.GetValue(keyName, "CaliperControl_InputFolder", "")
            x.caliperControl_OutputFolder = Microsoft.Win32.Registry.GetValue(keyName, "CaliperControl_OutputFolder", "")

        End If

        Return x

    End Function 'LueAsetukset

    ''' <summary>
    ''' iTapa 0 writes everything. Otherwise each set bit selects fields: 1 LastPath, 2 SerialPort,
    ''' 4 History and LastHex, 8 CaliperInputFolder, 64 CaliperOutputFolder, 128 AutoStart, 256
    ''' defaultSettings, 512 SchemaFolder, 1024 CaliperApplicationFileFolder, 2048 Language. For
    ''' example, 5 writes LastPath, History and LastHex. Bits 16 and 32 select nothing.
    ''' </summary>
    Public Sub TallennaAsetukset(ByVal a As SettingsType, Optional iTapa As Integer = 0)
        Dim keyName As String 'Full registry path

        keyName = userRoot & "\" & subkey
        If iTapa = 0 Or (iTapa And 1) = 1 Then Microsoft.Win32.Registry.SetValue(keyName, "LastPath", a.LastPath)
        If iTapa = 0 Or (iTapa And 2) = 2 Then Microsoft.Win32.Registry.SetValue(keyName, "SerialPort", a.serialPort)
        If iTapa = 0 Or (iTapa And 4) = 4 Then
            Microsoft.Win32.Registry.SetValue(keyName, "History", a.History)
            Microsoft.Win32.Registry.SetValue(keyName, "LastHex", a.LastHex)
        End If
        If iTapa = 0 Or (iTapa And 8) = 8 Then Microsoft.Win32.Registry.SetValue(keyName, "CaliperInputFolder", a.caliperInputFolder)
        If iTapa = 0 Or (iTapa And 64) = 64 Then Microsoft.Win32.Registry.SetValue(keyName, "CaliperOutputFolder", a.caliperOutputFolder)
        If iTapa = 0 Or (iTapa And 128) = 128 Then Microsoft.Win32.Registry.SetValue(keyName, "AutoStart", a.autoStart)
        If iTapa = 0 Or (iTapa And 256) = 256 Then Microsoft.Win32.Registry.SetValue(keyName, "defaultSettings", a.defaultSettings)
        If iTapa = 0 Or (iTapa And 512) = 512 Then Microsoft.Win32.Registry.SetValue(keyName, "SchemaFolder", a.schemaFolder)
        If iTapa = 0 Or (iTapa And 1024) = 1024 Then Microsoft.Win32.Registry.SetValue(keyName, "CaliperApplicationFileFolder", a.caliperApplicationFileFolder)
        If iTapa = 0 Or (iTapa And 2048) = 2048 Then Microsoft.Win32.Registry.SetValue(keyName, "Language", a.language)
        ' These two folders are written on every call, whatever iTapa is.
        Microsoft.Win32.Registry.SetValue(keyName, "CaliperControl_InputFolder", a.caliperControl_InputFolder)
        Microsoft.Win32.Registry.SetValue(keyName, "CaliperControl_OutputFolder", a.caliperControl_OutputFolder)
    End Sub

    ''' <summary>
    ''' Stores the caller's string unchanged. Its format is decided by the caller and by
    ''' readCheckBoxsToRegistry's users.
    ''' </summary>
    Public Sub saveCheckBoxsToRegistry(s As String)
        Dim keyName As String 'Full registry path
        keyName = userRoot & "\" & subkey
        Microsoft.Win32.Registry.SetValue(keyName, "checkBox", s)
    End Sub

    Public Function readCheckBoxsToRegistry() As String
        Dim keyName As String 'Full registry path
        keyName = userRoot & "\" & subkey
        ' Returns "" when the value is missing, or Nothing when the key does not exist.
        Return Microsoft.Win32.Registry.GetValue(keyName, "checkBox", "")
    End Function

End Module
