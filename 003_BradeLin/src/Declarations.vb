' Holds the module-wide declarations that the plugin classes share. It declares P/Invoke entry
' points into the native SYSBoard_Plugin.dll for registering a board, reporting switch and
' analogue changes, finalizing and logging, plus kernel32 wrappers for reading and writing INI
' files. Module-level arrays hold plugin IDs and serial numbers for each board type. lineNo is a
' single global checkpoint that every writer overwrites.
Imports System.IO.Ports
Imports System.Timers
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32
Imports Phidget22
Imports Phidget22.Events

Module Declarations
    Public MainIni As String

    ''' <summary>
    ''' Switch fields are Byte and position fields are Double; as a structure, the value is copied
    ''' whenever it is assigned or passed ByVal.
    ''' </summary>
    Public Structure _DataToSA
        Dim ParkingBrake_Switch As Byte
        Dim Fuel_Cutoff_1_Switch As Byte
        Dim Fuel_Cutoff_2_Switch As Byte
        Dim TOGA_Switch As Byte
        Dim AT_Disc_Switch As Byte
        Dim Horn_Cutout_Switch As Byte
        Dim Stab_Trim_Main_Elec_Cutout_Switch As Byte
        Dim Stab_Trim_Autopilot_Cutout_Switch As Byte
        Dim THR1_Position As Double
        Dim THR2_Position As Double
        Dim FLAP_position As Double
        Dim SpeedBrake_Position As Double
        Dim Trim_Motor_Encoder_Position As Double
        Dim Trim_Servo_Position As Double
    End Structure

    ''' <summary>
    ''' The three strings are marshalled as single-byte LPStr, because MarshalAs overrides
    ''' CharSet.Unicode for those parameters. Each start/end pair is an inclusive index range, and
    ''' the returned UInt16 is the board ID that ClassPH004 hands back to its caller.
    ''' </summary>
    <DllImport("SYSBoard_Plugin.dll", CharSet:=CharSet.Unicode, setlasterror:=True)>
    Public Function IO_Initialize_STDCALL(<MarshalAs(UnmanagedType.LPStr)> IO_board_id As String, <MarshalAs(UnmanagedType.LPStr)> IO_board_type As String, <MarshalAs(UnmanagedType.LPStr)> IO_board_desc As String, IO_switch_count As UInt16, IO_output_count As UInt16, IO_analogue_count As UInt16, IO_servo_count As UInt16, IO_7Seg_count As UInt16, IO_switch_start As UInt16, IO_switch_end As UInt16, IO_output_start As UInt16, IO_output_end As UInt16, IO_analogue_start As UInt16, IO_analogue_end As UInt16, IO_servo_start As UInt16, IO_servo_end As UInt16) As UInt16
    End Function

    <DllImport("SYSBoard_Plugin.dll", setlasterror:=True)>
    Public Function IO_Process_Switch_STDCALL(IO_unique_id As UInt16, IO_switch As UInt16, IO_direction As UInt16) As Int16
    End Function

    <DllImport("SYSBoard_Plugin.dll", setlasterror:=True)>
    Public Function IO_Finalize_STDCALL(IO_unique_id As UInt16) As Int16
    End Function

    ''' <summary>
    ''' Unlike the other calls, axis and value here are 32-bit Integer rather than UInt16.
    ''' </summary>
    <DllImport("SYSBoard_Plugin.dll", setlasterror:=True)>
    Public Function IO_Process_Analogue_STDCALL(IO_unique_id As UInt16, IO_axis As Integer, IO_value As Integer) As Int16
    End Function

    ''' <summary>
    ''' ClassPH004 passes IO_LOG_LEVEL.MSG_INFO on success, MSG_WARNING when no channel opened and
    ''' MSG_ERROR after an exception.
    ''' </summary>
    <DllImport("SYSBoard_Plugin.dll", CharSet:=CharSet.Unicode, setlasterror:=True)>
    Public Sub IO_Log_STDCALL(IO_level As Integer, <MarshalAs(UnmanagedType.LPStr)> IO_msg As String)
    End Sub

    <DllImport("SYSBoard_Plugin.dll", setlasterror:=True)>
    Public Sub IO_MSG_EVENT_STDCALL(IO_Msg As Integer, IO_Data As Double)
    End Sub

    ''' <summary>
    ''' These arrays are declared without a size and hold Nothing until they are sized with ReDim.
    ''' Indexing one before that throws.
    ''' </summary>
    Public plugin_Unique_ID888 As UInt16()
    Public plugin_Unique_ID1616 As UInt16()
    Public plugin_Unique_ID004 As UInt16()
    Public plugin_Unique_IDservo As UInt16()
    Public plugin_Unique_IDLED64 As UInt16()
    Public plugin_Unique_IDservoAdvanced8 As UInt16()

    Public PH888_SerialNum() As Integer
    Public PH1616_SerialNum() As Integer
    Public PH004_SerialNum() As Integer
    Public PHServo_SerialNum() As Integer
    Public PHLEd64_SerialNum() As Integer
    Public PHServoAdvanced8_SerialNum() As Integer

    Public tmrOutputLoop As System.Timers.Timer

    ''' <summary>
    ''' Phidget22 data intervals are in milliseconds, so 50 means 20 updates per second on any
    ''' channel this value is applied to.
    ''' </summary>
    Public Const VRI_DataInterval As Integer = 50
    Public Const VRI_SensorType As Phidget22.VoltageRatioSensorType = Phidget22.VoltageRatioSensorType.PN_1112

    ''' <summary>
    ''' A single checkpoint for all code. Whatever reads it gets the latest value written anywhere.
    ''' </summary>
    Public lineNo As Integer = 0

    ''' <summary>
    ''' Bound to the W entry point with ExactSpelling, so strings must cross as UTF-16. CharSet.Auto
    ''' gives Unicode on Windows NT-based systems.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="WritePrivateProfileStringW", ExactSpelling:=True, CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String,
        ByVal lpKeyName As String,
        ByVal lpString As String,
        ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' nSize is the size of lpReturnedString in characters, not bytes; the value is written into
    ''' that buffer.
    ''' </summary>
    <DllImport("kernel32", EntryPoint:="GetPrivateProfileStringW", ExactSpelling:=True, CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String,
        ByVal lpKeyName As String,
        ByVal lpDefault As String,
        ByVal lpReturnedString As System.Text.StringBuilder,
        ByVal nSize As Integer,
        ByVal lpFileName As String) As Integer
    End Function

End Module
