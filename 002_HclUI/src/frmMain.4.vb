' Declares the main form's controls and the nested types its other code uses. These include
' caliper settings marked for serialization, simulator settings that hold two value sets plus a
' caliper type, fixed-width record layouts, a serial port descriptor, status flags and several
' integer-backed enums. The types are value-type structures, so assigning one copies all its
' fields. Array and string fields start as Nothing until they are set.
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents SerialPort2 As System.IO.Ports.SerialPort
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStripStatusLabel3 As ToolStripStatusLabel
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents cmbAdaptiiviset As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents chkEnableAdaptiivinen As CheckBox
    Friend WithEvents Button7 As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents Button8 As Button
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Label12 As Label

    ''' <summary>
    ''' Only this structure carries Serializable, so only it can be handled by the runtime's binary
    ''' serialization. The fields using Lantevan.Hcl enums are stored as their integer values.
    ''' </summary>
    <Serializable()>
    Public Structure CaliperSettingsStruct
        Public IsSignalEnabled As Boolean
        Public IsBacklightEnabled As Boolean
        Public AutomaticPowerOff As Integer
        Public Contrast As Integer
        Public Oversize As Integer
        Public MenuSelectionMethod As Lantevan.Hcl.SelectionMethod
        Public MaxLengthDifference As Integer
        Public MaxDiameterDifference As Integer
        Public IsResultDisplayEnabled As Boolean
        Public IsAutomaticMemoryResetEnabled As Boolean
        Public IsDiameterControlEnabled As Boolean
        Public MeasurementDirection As Lantevan.Hcl.Direction
        Public IsTopDiameterEnabled As Boolean
        Public CountryCode As Lantevan.Hcl.Countrycodes
        Public Language As Lantevan.Hcl.Languages
        ''' <summary>
        ''' A default instance leaves Measurer as Nothing, not an empty string.
        ''' </summary>
        Public Measurer As String
    End Structure

    Public Structure Ohje_t
        Public Nimi As String
        Public Tiedosto As String
    End Structure

    Public Structure STMdata
        Public muuttuja As Integer
        Public tyyppi As Integer
        Public dataTyyppi As Integer
        ''' <summary>
        ''' The data array is Nothing in a new instance and must be allocated before it is indexed.
        ''' </summary>
        Public data As String()
    End Structure

    ''' <summary>
    ''' Its signature is a Sub taking one String, so an instance can be passed to Control.Invoke
    ''' with the text as its argument.
    ''' </summary>
    Public Delegate Sub SetTextCallback(text As String)

    ''' <summary>
    ''' The explicit values fix the stored numbers: Harvester is 0 and Random is 1. Zero is also the
    ''' default, so an unset method reads as Harvester.
    ''' </summary>
    Public Enum SimulationMethods As Integer
        Harvester = 0
        Random = 1
    End Enum

    ''' <summary>
    ''' M2 and M3 are separate copies of the same value layout. Changing one never changes the
    ''' other.
    ''' </summary>
    Public Structure SimulatorSettingsProperties
        Public M2 As frmMain.SimulatorSettingsValues
        Public M3 As frmMain.SimulatorSettingsValues
        Public simulatorType As Lantevan.Hcl.caliperTypes
    End Structure

    ''' <summary>
    ''' Diameter and length each have their own method and their own positive and negative integers,
    ''' so they can be set independently.
    ''' </summary>
    Public Structure SimulatorSettingsValues
        Public diameterMethod As frmMain.SimulationMethods
        Public diameterPositiveValue As Integer
        Public diameterNegativeValue As Integer
        Public lengthMethod As frmMain.SimulationMethods
        Public lengthPositiveValue As Integer
        Public lengthNegativeValue As Integer
    End Structure

    ''' <summary>
    ''' Byte fields hold 0 to 255 and Short fields hold -32768 to 32767. The three arrays are
    ''' Nothing until assigned.
    ''' </summary>
    Public Structure defPolkky
        Public iTyyppi As Byte
        Public iRunko As Byte
        Public iPolkky As Byte
        Public sPtl As Char()
        Public wPituus_cm As Short
        Public wTilavuus_dm3 As Short
        Public wLpm As Short
        Public wLpm_mm As Short()
        Public wMittauskohdat As Short()
        Public iTyvi As Byte
    End Structure

    Public Structure defSerialPort
        Public com As String
        Public rekisteri As String
        Public fName As String
        Public serialPortNumber As Integer
    End Structure

    ''' <summary>
    ''' Private, so only code inside frmMain can use these levels.
    ''' </summary>
    Private Enum logLevels As Integer
        info = 0
        warning = 1
        critical = 2
        unknown = 3
        debug = 4
        test = 5
    End Enum

    Public Enum serialPortType As Integer
        EnumPhysical = 0
        EnumVirtual = 1
    End Enum

    ''' <summary>
    ''' A default instance has virtualPortStatus none (0) and virtualPortAttach False.
    ''' </summary>
    Public Structure softwareStatus
        Public virtualPortStatus As frmMain.virtualPortStatus
        Public virtualPortAttach As Boolean
    End Structure

    Public Enum virtualPortStatus As Integer
        none = 0
        enabled = 1
        disabled = 2
    End Enum
End Class
