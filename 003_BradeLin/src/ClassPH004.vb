' Wraps one four-channel Phidget22 digital-output board as a plugin device. The constructor
' records the board's serial number and remote flag, creates four DigitalOutput channels that
' share attach, detach and error handlers, then calls StartPlugin to open them. The number of
' channels that opened becomes output_ct. That count is turned into an index range and registered
' with the native plugin through IO_Initialize_STDCALL, and the returned ID goes back to the
' caller through UniqueID_Holder. Opening has to come before registration, because the counts sent
' to the plugin come from StartPlugin; after that, SetOutputState drives single channels and
' CloseDevices releases them.
Imports System.IO.Ports
Imports System.Timers
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32
Imports Phidget22
Imports Phidget22.Events
Imports System.ComponentModel

Public Class ClassPH004

    Shared PH004() As ClassPH004
    Dim sw_ct As UInt16
    Dim output_ct As UInt16
    Dim analog_ct As UInt16
    Dim servo_ct As UInt16

    Dim sw_end As UInt16
    Dim output_end As UInt16
    Dim analog_end As UInt16
    Dim servo_end As UInt16

    Dim CurDevice As String = "None"
    ''' <summary>
    ''' Serial number that all four channels open against. The value -1 is the Phidget22 setting for
    ''' any serial number, and the attach handler replaces it with the serial of the board that
    ''' actually attached.
    ''' </summary>
    Dim This_PH004_SerialNum = -1
    Dim ThisIsRemote As Boolean = False

    Dim Output0 As Phidget22.DigitalOutput
    Dim Output1 As Phidget22.DigitalOutput
    Dim Output2 As Phidget22.DigitalOutput
    Dim Output3 As Phidget22.DigitalOutput

    Dim UniqueID_Enum As UInt16 = 0

    Public Sub New()
    End Sub

    ''' <summary>
    ''' UniqueID_Holder is ByRef so the ID returned by the native registration reaches the caller.
    ''' It keeps its old value if no channel opens or if the registration call throws.
    ''' </summary>
    Public Sub New(DeviceName As String, ByRef UniqueID_Holder As Integer, DeviceEnum As Integer, DeviceSerNum As Integer, PH_IsRemote As Boolean)
        Try
            CurDevice = DeviceName
            This_PH004_SerialNum = DeviceSerNum
            ThisIsRemote = PH_IsRemote
            UniqueID_Enum = DeviceEnum

            Phidget.InvokeEventCallbacks = True
            Output0 = New Phidget22.DigitalOutput
            Output1 = New Phidget22.DigitalOutput
            Output2 = New Phidget22.DigitalOutput
            Output3 = New Phidget22.DigitalOutput

            ' The same three handlers serve all four channels. Only the attach handler looks at
            ' the sender, so detach and error log lines do not say which channel raised them.
            AddHandler Output0.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output1.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output2.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output3.Attach, AddressOf DigitalOutput_Attach

            AddHandler Output0.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output1.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output2.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output3.Detach, AddressOf DigitalOutput_Detach

            AddHandler Output0.Error, AddressOf Digitaloutput_Error
            AddHandler Output1.Error, AddressOf Digitaloutput_Error
            AddHandler Output2.Error, AddressOf Digitaloutput_Error
            AddHandler Output3.Error, AddressOf Digitaloutput_Error

            ' output_ct must start at 0 because StartPlugin adds to it. The other counts stay 0,
            ' so the host sees this board as outputs only.
            sw_ct = 0
            output_ct = 0
            analog_ct = 0
            servo_ct = 0

            Thread.Sleep(300)
            Logger.Log("", True)
            Logger.Log("Attempting to initialize plugin device: " + DeviceName + "...", True)
            Logger.Log("", True)

            ' The board is registered with the plugin only when at least one channel opened.
            ' Otherwise it is reported as having no devices, and no ID is issued.
            If StartPlugin() Then
                Try
                    'call IO_Initialize_STDCALL in dll sending number of sws devices,   number of LEDs,  number of analogs
                    'and number of servos

                    If output_ct = 0 Then
                        output_end = 0
                    Else
                        output_end = output_ct - 1
                    End If

                    If analog_ct = 0 Then
                        analog_end = 0
                    Else
                        analog_end = analog_ct - 1
                    End If

                    If servo_ct = 0 Then
                        servo_end = 0
                    Else
                        servo_end = servo_ct - 1
                    End If

                    ' Argument eight is the seven-segment count, always 0. The switch range is
                    ' sent as 1 to sw_ct, while the output, analogue and servo ranges start at 0.
                    ' Channels that open after this call are not reported.
                    UniqueID_Holder = IO_Initialize_STDCALL(DeviceName, "PH004", CStr(DeviceSerNum), sw_ct, output_ct, analog_ct, servo_ct,
                                                            0, 1, sw_ct, 0, output_end, 0, analog_end, 0, servo_end)
                    Logger.Log("PhidgetsIO device: " + DeviceName + " init successful!", True)
                    IO_Log_STDCALL(IO_LOG_LEVEL.MSG_INFO, "PhidgetsIO INIT SUCCESSFUL")
                    SetDeviceParams()

                Catch ex As Exception
                    Logger.Log("PhidgetsIO ERROR INIT: " + ex.Message, True)
                End Try
            Else
                Logger.Log("PhidgetsIO failed to load any devices.", True)
                IO_Log_STDCALL(IO_LOG_LEVEL.MSG_WARNING, "PhidgetsIO LOAD: NO DEVICES")
            End If

        Catch ex As Exception
            Logger.Log("PhidgetsIO ERROR: " + ex.Message, True)
            IO_Log_STDCALL(IO_LOG_LEVEL.MSG_ERROR, "PhidgetsIO INIT: SEE LOG")
        End Try
    End Sub

    ''' <summary>
    ''' Tries each channel in turn with a 500 ms open timeout. A PhidgetException on one channel is
    ''' logged and the next channel is still tried, so each channel keeps its fixed number 0 to 3
    ''' whether or not the others opened. Returns True when any of the four opened; for example, if
    ''' only channels 0 and 2 open, devCount and output_ct both become 2 and the result is True.
    ''' </summary>
    Private Function StartPlugin() As Boolean
        Dim ComponentName As String = "START"
        Dim devCount As Integer = 0
        Try
            StartPlugin = False
            Logger.Log(" ", True)
            Logger.Log("Attempting to open " + CurDevice + " DigitalOutputs...", True)

            Try
                ' lineNo is the module-wide field from Declarations, not a local. The value logged
                ' after a failure is therefore the last checkpoint written anywhere.
                lineNo = 24
                ComponentName = "Output0"
                Output0.DeviceSerialNumber = This_PH004_SerialNum
                Output0.Channel = 0
                Output0.IsRemote = ThisIsRemote
                ' Open waits up to 500 ms for a matching channel. The two counters below are
                ' reached only if it returns without throwing.
                Output0.Open(500)
                devCount += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException

                ' A timeout means no matching board or channel answered in time, and it is logged
                ' as not found. Any other error code is logged with its message.
                If ex.ErrorCode = Phidget22.ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " + ex.Message, True)
                End If
            End Try

            Try
                lineNo = 25
                ComponentName = "Output1"
                Output1.DeviceSerialNumber = This_PH004_SerialNum
                Output1.Channel = 1
                Output1.IsRemote = ThisIsRemote
                Output1.Open(500)
                devCount += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = Phidget22.ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " + ex.Message, True)
                End If
            End Try

            Try
                lineNo = 26
                ComponentName = "Output2"
                Output2.DeviceSerialNumber = This_PH004_SerialNum
                Output2.Channel = 2
                Output2.IsRemote = ThisIsRemote
                Output2.Open(500)
                devCount += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = Phidget22.ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " + ex.Message, True)
                End If
            End Try

            Try
                lineNo = 27
                ComponentName = "Output3"
                Output3.DeviceSerialNumber = This_PH004_SerialNum
                Output3.Channel = 3
                Output3.IsRemote = ThisIsRemote
                Output3.Open(500)
                devCount += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = Phidget22.ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " + ex.Message, True)
                End If
            End Try

            Logger.Log(" ", True)

            lineNo = 38
            Logger.Log("Number of devices attached on  " + CurDevice + ": " + devCount.ToString(), True)

            lineNo = 39
            ' devCount counts successful Open calls, and output_ct those of the outputs.
            If devCount > 0 Then
                lineNo = 40
                StartPlugin = True
            Else
                lineNo = 41
                StartPlugin = False
            End If

            lineNo = 42

        Catch ex As PhidgetException

            StartPlugin = False
            Logger.Log(CurDevice + " error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " + ex.Message, True)
            lineNo = 43
        Catch ex As Exception
            StartPlugin = False
            Logger.Log(ex.Message + " in StartPlugin", True)
        End Try

        lineNo = 44

    End Function

    ''' <summary>
    ''' Runs each time a channel attaches. When the board was opened for any serial (-1), the first
    ''' attach stores the real serial; after that the -1 check no longer matches, so later attaches
    ''' leave the field alone.
    ''' </summary>
    Private Sub DigitalOutput_Attach(sender As Object, e As AttachEventArgs)

        Try
            Dim attached As DigitalOutput = DirectCast(sender, DigitalOutput)
            Logger.Log(CurDevice + "   Digital Output Attached Device ID: " + attached.DeviceID.ToString(), True)

            If This_PH004_SerialNum = -1 Then This_PH004_SerialNum = attached.DeviceSerialNumber

        Catch ex As PhidgetException
            Logger.Log("Error in " + CurDevice + "  Digital Output attach event: " + ex.Description, True)
        End Try

    End Sub

    Private Sub DigitalOutput_Detach(sender As Object, e As DetachEventArgs)
        Logger.Log(CurDevice + "  Digital Output Detached...", True)

    End Sub

    Private Sub Digitaloutput_Error(sender As Object, e As ErrorEventArgs)
        Logger.Log("Error in " + CurDevice + " Digital Output: " + e.Description, True)
    End Sub

    Private Sub SetDeviceParams()
        Dim lineNo As Int16
        Try

            lineNo = 10

        Catch ex As PhidgetException
            Logger.Log("Error in " + CurDevice + " SetDeviceParams: " + ex.Description + " at line: " + lineNo.ToString(), True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the state only to a channel that is currently attached. A detached channel, or a
    ''' channel number above 3, is ignored without an error.
    ''' </summary>
    Public Sub SetOutputState(Channel As UInt16, state As Boolean)

        Select Case Channel
            Case 0
                If Output0.Attached Then Output0.State = state
            Case 1
                If Output1.Attached Then Output1.State = state
            Case 2
                If Output2.Attached Then Output2.State = state
            Case 3
                If Output3.Attached Then Output3.State = state
        End Select

    End Sub

    ''' <summary>
    ''' Closes every channel that is open, also one whose board has since detached.
    ''' </summary>
    Public Sub CloseDevices()
        If Output0.IsOpen Then Output0.Close()
        If Output1.IsOpen Then Output1.Close()
        If Output2.IsOpen Then Output2.Close()
        If Output3.IsOpen Then Output3.Close()
    End Sub
End Class
