' Wraps one Phidget22 RC servo channel so the host program can register it as an I/O device and
' drive it. The constructor stores the device identity and hooks the event handlers, then calls
' StartPlugin to open channel 0. Only if that open succeeds does it compute index ranges, register
' the device through IO_Initialize_STDCALL (which returns the ID through UniqueID_Holder) and
' apply the default limits in SetDeviceParams. SetServoAcceleration and SetServoPosition then act
' on the shared Servo object and ignore values outside the channel's limits. CloseDevices releases
' the channel.
Imports Phidget22
Imports Phidget22.Events
Imports System.Threading
Public Class ClassServo
    ''' <summary>
    ''' These counts are passed to registration. Only servo_ct is ever raised here, to 1 after a
    ''' successful open, so the switch, output and analog counts stay 0.
    ''' </summary>
    Dim sw_ct As UShort
    Dim output_ct As UShort
    Dim analog_ct As UShort
    Dim servo_ct As UShort
    Dim sw_end As UShort
    Dim output_end As UShort
    Dim analog_end As UShort
    Dim servo_end As UShort
    Private Shared PHServo() As ClassServo
    Dim CurDevice As String = "None"
    ''' <summary>
    ''' A value of -1 is left in place until attach, when RCServo_Attach replaces it with the
    ''' attached board's serial number.
    ''' </summary>
    Dim This_PHServo_SerialNum = -1
    Dim ThisIsRemote As Boolean = False
    Dim UniqueID_Enum As UShort = 0

    Dim Servo As RCServo

    Public Sub New()

    End Sub

    Public Sub New(ByVal DeviceName As String, ByRef UniqueID_Holder As Integer, ByVal DeviceEnum As Integer, ByVal DeviceSerNum As Integer, ByVal PH_IsRemote As Boolean)
        Try
            CurDevice = DeviceName
            This_PHServo_SerialNum = DeviceSerNum
            ThisIsRemote = PH_IsRemote
            UniqueID_Enum = DeviceEnum
            Phidget.InvokeEventCallbacks = True
            Servo = New RCServo()
            AddHandler Servo.Attach, AddressOf RCServo_Attach
            AddHandler Servo.Detach, AddressOf RCServo_Detach
            AddHandler Servo.Error, AddressOf RCServo_Error_Event
            AddHandler Servo.PositionChange, AddressOf RCServoPositionChange_Event
            AddHandler Servo.TargetPositionReached, AddressOf RCServoTargetPositionReached_Event
            AddHandler Servo.VelocityChange, AddressOf RCServoVelocityChange_Event
            sw_ct = 0
            output_ct = 0
            analog_ct = 0
            servo_ct = 0
            System.Threading.Thread.Sleep(300)
            Logger.Log("", True)
            Logger.Log("Attempting to initialize plugin device: " & DeviceName & "...", True)
            Logger.Log("", True)
            ' Registration and parameter setup run only when StartPlugin reports an opened
            ' channel. Otherwise UniqueID_Holder keeps whatever value the caller passed in.
            If StartPlugin() Then                 'run StartPlugin function to check if Servo is attached
                Try
                    ' Each end index is count minus one, clamped to 0. Without the clamp, a count
                    ' of 0 would give -1, which does not fit in a UShort.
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
                    ' servo_ct is raised only when StartPlugin opened the servo, so otherwise the
                    ' range registered is 0 to 0.
                    If servo_ct = 0 Then
                        servo_end = 0
                    Else
                        servo_end = servo_ct - 1
                    End If
                    ' With the servo opened, the counts are 0, 0, 0 and 1. The switch range is 1
                    ' to sw_ct, and the output, analog and servo ranges all run 0 to 0.
                    UniqueID_Holder = IO_Initialize_STDCALL(DeviceName, "PHServo", DeviceSerNum, sw_ct, output_ct, analog_ct, servo_ct, 0, 1, sw_ct, 0, output_end, 0, analog_end, 0, servo_end)
                    Logger.Log("PhidgetsIO device: " & DeviceName & " init successful!", True)
                    IO_Log_STDCALL(IO_LOG_LEVEL.MSG_INFO, "PhidgetsIO INIT SUCCESSFUL")
                    SetDeviceParams()
                Catch ex As Exception
                    Logger.Log("PhidgetsIO ERROR INIT: " & ex.Message, True)
                End Try
            Else
                Logger.Log("PhidgetsIO failed to load any servo devices.", True)
                IO_Log_STDCALL(IO_LOG_LEVEL.MSG_WARNING, "PhidgetsIO LOAD: NO SERVO DEVICES")
            End If
        Catch ex As Exception
            Logger.Log("PhidgetsIO ERROR: " & ex.Message, True)
            IO_Log_STDCALL(IO_LOG_LEVEL.MSG_ERROR, "PhidgetsIO INIT: SEE LOG")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when Open succeeds. devNum counts opened channels, so any failed open
    ''' leaves it at 0 and the result False.
    ''' </summary>
    Private Function StartPlugin() As Boolean
        Dim strProgress As String = "START"
        Dim devNum = 0
        Try
            StartPlugin = False
            Try
                ' lineNo marks progress so the error logs can report which step failed.
                lineNo = 16
                strProgress = "RCServo"
                Servo.DeviceSerialNumber = This_PHServo_SerialNum
                Servo.Channel = 0
                Servo.IsRemote = ThisIsRemote
                ' Open waits up to 500 ms for a matching channel. If it throws, the two increments
                ' below are skipped, so neither devNum nor servo_ct changes.
                Servo.Open(500)
                devNum = devNum + 1
                servo_ct += 1

            Catch ex As Phidget22.PhidgetException
                ' A timeout means no matching device attached within the wait, so it is logged as
                ' not found rather than with the exception text.
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & strProgress & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString() & " " & strProgress & ": " & ex.Message, True)
                End If
            End Try

            Logger.Log(" ", True)
            lineNo = 38
            Logger.Log("Number of devices attached on  " & CurDevice & ": " & devNum.ToString(), True)
            lineNo = 39
            If (devNum > 0) Then 'Check in case RCServo is not in there
                lineNo = 40
                StartPlugin = True
            Else
                lineNo = 41
                StartPlugin = False
            End If
            lineNo = 42
        Catch ex As Phidget22.PhidgetException
            StartPlugin = False
            Logger.Log(CurDevice & " error opening device at line: " & lineNo.ToString() & " " & strProgress & ": " & ex.Message, True)
            lineNo = 43
        Catch ex As Exception
            StartPlugin = False
            Logger.Log(ex.Message & " in StartPlugin", True)
        End Try
        lineNo = 44
    End Function

    Private Sub RCServo_Attach(sender As Object, e As AttachEventArgs)
        Try
            Dim attached = CType(sender, RCServo)
            Logger.Log("Phidget Servo Attached! Device ID: " & attached.DeviceID.ToString() & " Serial number: " & attached.DeviceSerialNumber.ToString, True)
            ' When the object was created for any serial, the field now takes the concrete serial
            ' of the board that attached.
            If This_PHServo_SerialNum = -1 Then 'Check for Automation of commands
                This_PHServo_SerialNum = attached.DeviceSerialNumber
            End If
            Logger.Log("", True)
        Catch ex As PhidgetException
            Logger.Log("Error in Servo attach event: " & ex.Description, True)
        End Try
    End Sub

    ''' <summary>
    ''' Detach only logs. Servo.Attached then reads False, so the setters below do nothing until the
    ''' board reattaches.
    ''' </summary>
    Private Sub RCServo_Detach(sender As Object, e As DetachEventArgs)
        Dim detached = CType(sender, RCServo)
        Logger.Log("Servo Detached: " & detached.DeviceSerialNumber.ToString, True)
    End Sub
    ''' <summary>
    ''' The position, target-reached and velocity handlers are subscribed but have empty bodies.
    ''' </summary>
    Private Sub RCServoPositionChange_Event(sender As Object, e As RCServoPositionChangeEventArgs)
    End Sub
    Private Sub RCServoTargetPositionReached_Event(sender As Object, e As RCServoTargetPositionReachedEventArgs)

    End Sub
    Private Sub RCServoVelocityChange_Event(sender As Object, e As RCServoVelocityChangeEventArgs)
    End Sub
    Private Sub RCServo_Error_Event(sender As Object, e As Phidget22.Events.ErrorEventArgs)
        Logger.Log("Servo Error " & e.Description, True)
    End Sub
    ''' <summary>
    ''' When the servo is detached, or the value lies outside MinAcceleration to MaxAcceleration,
    ''' the request is dropped silently without logging.
    ''' </summary>
    Public Sub SetServoAcceleration(ByVal Acceleration As Double)
        Try
            If Servo.Attached Then
                If Acceleration >= Servo.MinAcceleration And Acceleration <= Servo.MaxAcceleration Then
                    Servo.Acceleration = Acceleration
                End If
            End If
        Catch ex As Phidget22.PhidgetException
            Logger.Log("Error " & ex.Message & " in " & CurDevice & " SetServoAcceleration: " & Acceleration.ToString, True)
        End Try
    End Sub
    ''' <summary>
    ''' The bounds come from SetDeviceParams, which sets them to 0 and 180. For example, 90 becomes
    ''' the target, while 200 or -5 is ignored.
    ''' </summary>
    Public Sub SetServoPosition(ByVal Position As Double)
        Try
            If Servo.Attached Then
                If Position >= Servo.MinPosition And Position <= Servo.MaxPosition Then
                    Servo.TargetPosition = Position
                End If
            End If
        Catch ex As Phidget22.PhidgetException
            Logger.Log("Error " & ex.Message & " in " & CurDevice & " SetServoPosition: " & Position.ToString, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the position scale to 0 to 180, sets the target to 0 and then engages the servo. If the
    ''' channel is not attached yet, nothing is set.
    ''' </summary>
    Private Sub SetDeviceParams()
        Dim tempLineNo As Short
        Try
            tempLineNo = 10
            If Servo.Attached Then
                Servo.MinPosition = 0
                Servo.MaxPosition = 180
                Servo.TargetPosition = 0
                Servo.Engaged = True
            End If
        Catch ex As Phidget22.PhidgetException
            Logger.Log("Error in " & CurDevice & " SetDeviceParams: " & ex.Description & " at line: " & tempLineNo.ToString(), True)
        End Try
    End Sub
    ''' <summary>
    ''' The close happens only if the channel is open, so calling this after a failed StartPlugin
    ''' does nothing.
    ''' </summary>
    Public Sub CloseDevices()
        If Servo.IsOpen Then
            Servo.Close()
        End If
    End Sub
End Class
