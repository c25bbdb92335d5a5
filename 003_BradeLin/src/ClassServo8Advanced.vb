' Drives up to eight RC servos through Phidget22 RCServo channels and registers them with the host
' I/O layer. The constructor creates channels 0 to 7 and wires their events, then calls
' StartPlugin, which opens each channel against the stored serial number and remote flag and
' counts successes in servo_ct. If at least one servo opens, the count and its end index go to
' IO_Initialize_STDCALL, whose result is returned through UniqueID_Holder. SetDeviceParams then
' gives each attached servo a 0 to 180 range, targets 0 and engages it. SetServoPosition and
' SetServoAcceleration accept only values inside a channel's current limits.
Imports Phidget22
Imports Phidget22.Events

Public Class ClassServo8Advanced
  ''' <summary>
  ''' These are the counts and last indexes of switch, output, analog and servo points reported to
  ''' IO_Initialize_STDCALL; in this class only servo_ct and servo_end take nonzero values.
  ''' </summary>
  Dim sw_ct, output_ct, analog_ct, servo_ct As UInt16
  Dim sw_end, output_end, analog_end, servo_end As UInt16
  Shared PHServo() As ClassServo8Advanced
  Dim CurDevice As String = "None"
  ''' <summary>
  ''' This is the serial number every servo is opened against. -1 is Phidget22's any-serial value,
  ''' and RCServo_Attach replaces it with the serial of the first servo that attaches.
  ''' </summary>
  Dim This_PHServo_SerialNum = -1

  Dim ThisIsRemote As Boolean = False
  ' General declarations here
  Dim UniqueID_Enum As UInt16 = 0
  ''' <summary>
  ''' Every loop in this class covers indexes 0 to 7, and board channel i is Servo(i).
  ''' </summary>
  Dim Servo(8) As RCServo

  ''' <summary>
  ''' This constructor creates no RCServo objects; only the other constructor creates and opens
  ''' servos.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' The settings are stored first because StartPlugin reads CurDevice, the serial number and the
  ''' remote flag. If no servo opens, or registration throws, UniqueID_Holder keeps the caller's
  ''' value and SetDeviceParams is not run.
  ''' </summary>
  Sub New(ByVal DeviceName As String, ByRef UniqueID_Holder As Integer, ByVal DeviceEnum As Integer, ByVal DeviceSerNum As Integer, ByVal PH_IsRemote As Boolean)
    Try
      CurDevice = DeviceName
      This_PHServo_SerialNum = DeviceSerNum
      ThisIsRemote = PH_IsRemote
      UniqueID_Enum = DeviceEnum

      Phidget.InvokeEventCallbacks = True

      'Create Phidget device event handlers here
      For i = 0 To 7
        ' Handlers are added before StartPlugin calls Open, so an attach during opening is already
        ' logged and can fill in the serial number.
        Servo(i) = New Phidget22.RCServo
        AddHandler Servo(i).Attach, AddressOf RCServo_Attach
        AddHandler Servo(i).Detach, AddressOf RCServo_Detach
        AddHandler Servo(i).Error, AddressOf RCServo_Error_Event
        AddHandler Servo(i).PositionChange, AddressOf RCServoPositionChange_Event
        AddHandler Servo(i).TargetPositionReached, AddressOf RCServoTargetPositionReached_Event
        AddHandler Servo(i).VelocityChange, AddressOf RCServoVelocityChange_Event

      Next

      ' The counters start at zero because StartPlugin only adds to servo_ct.
      sw_ct = 0
      output_ct = 0
      analog_ct = 0
      servo_ct = 0
      Call Threading.Thread.Sleep(300)
      Logger.Log("", True)
      Logger.Log("Attempting to initialize plugin device: " & DeviceName & "...", True)
      Logger.Log("", True)

      ' servo_ct is raised by StartPlugin for each servo that opened. output_ct and analog_ct are
      ' never raised in this class, so they register as 0 with end index 0.
      If StartPlugin() Then 'if plugin starts successfully with no errors
        Try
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
          ' These guards keep the unsigned end indexes from going below zero. With eight opened
          ' servos the servo end index is 7.
          If servo_ct = 0 Then
            servo_end = 0
          Else
            servo_end = servo_ct - 1
          End If
          ' The return value becomes the caller's unique ID. With servos 0, 1 and 2 opened,
          ' servo_ct is 3 and servo_end is 2, while the output and analog pairs stay 0.
          UniqueID_Holder = IO_Initialize_STDCALL(DeviceName, "PHServo", DeviceSerNum, sw_ct, output_ct, analog_ct, servo_ct, 0, 1, sw_ct, 0, output_end, 0, analog_end, 0, servo_end)
          Logger.Log("PhidgetsIO device: " & DeviceName & " init successful!", True)
          IO_Log_STDCALL(IO_LOG_LEVEL.MSG_INFO, "PhidgetsIO INIT SUCCESSFUL")
          ' SetDeviceParams runs only after registration succeeded, so only the servos that opened
          ' are configured and engaged.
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
  ''' Each servo that opens adds one to both deviceCt and servo_ct, and a servo that throws adds to
  ''' neither. A non-Phidget exception inside the loop is not caught per channel, so it ends the
  ''' loop and makes the function return False even if earlier servos opened.
  ''' </summary>
  Private Function StartPlugin() As Boolean
    Dim ComponentName As String = "START"
    Dim deviceCt As Integer = 0
    Try
      StartPlugin = False

      Logger.Log(" ", True)
      Logger.Log("Attempting to open " & CurDevice & " Servos...", True)

      ' Open waits up to 500 ms for each channel. Each channel has its own Try, so a failing one is
      ' logged and the servos after it are still opened.
      For i As Integer = 0 To 7
        Try
          lineNo = 16 'standard line for adding serialnumber
          ComponentName = "RCServo" & i.ToString
          Servo(i).DeviceSerialNumber = This_PHServo_SerialNum
          Servo(i).Channel = i
          Servo(i).IsRemote = ThisIsRemote
          Servo(i).Open(500)
          deviceCt += 1
          servo_ct += Convert.ToUInt16(1)
        Catch ex As PhidgetException
          ' A timeout means no matching servo attached within the wait, so it is logged as not
          ' found; any other code logs the exception message with the lineNo marker.
          If ex.ErrorCode = ErrorCode.Timeout Then
            Logger.Log("Error opening " & ComponentName & " device not found", True)
          Else
            Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
          End If
        End Try
      Next

      Logger.Log(" ", True)

      lineNo = 38
      Logger.Log("Number of devices attached on  " & CurDevice & ": " & deviceCt.ToString, True)
      lineNo = 39
      ' This succeeds when at least one servo opened, even if others failed.
      If deviceCt > 0 Then
        lineNo = 40
        StartPlugin = True
      Else
        lineNo = 41
        StartPlugin = False
      End If
      lineNo = 42
    Catch ex As PhidgetException
      StartPlugin = False
      Logger.Log(CurDevice & " error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
      lineNo = 43
    Catch ex As Exception
      StartPlugin = False
      Logger.Log(ex.Message & " in StartPlugin", True)
    End Try
    lineNo = 44
  End Function

  '-----------------------------------------------   
  '-------- Phidget Event Handlers ---------

  Private Sub RCServo_Attach(ByVal sender As Object, ByVal e As Phidget22.Events.AttachEventArgs)
    Try
      ' The sender is the RCServo that attached. Only an attach seen while the serial is still -1
      ' changes it, so servos whose serial is assigned afterwards are bound to the same board.
      Dim AttachServo = DirectCast(sender, RCServo)
      Logger.Log("Phidget Servo Attached! Device ID: " & AttachServo.DeviceID.ToString & " Serial number: " & AttachServo.DeviceSerialNumber.ToString, True)
      If This_PHServo_SerialNum = -1 Then
        This_PHServo_SerialNum = AttachServo.DeviceSerialNumber
      End If
      Logger.Log("", True)

    Catch ex As Phidget22.PhidgetException
      Logger.Log("Error in Servo attach event: " & ex.Description, True)
    End Try
  End Sub

  Private Sub RCServo_Detach(ByVal sender As Object, ByVal e As Phidget22.Events.DetachEventArgs)
    ' Only the detached servo's serial is logged. While a servo is detached, the setters below
    ' skip it through their Attached checks.
    Dim DetachServo = DirectCast(sender, RCServo)
    Logger.Log("Servo Detached: " & DetachServo.DeviceSerialNumber.ToString, True)
  End Sub

  'Phidget servo position events
  Private Sub RCServoPositionChange_Event(ByVal sender As Object, ByVal e As Phidget22.Events.RCServoPositionChangeEventArgs)
  End Sub

  Private Sub RCServoTargetPositionReached_Event(ByVal sender As Object, ByVal e As Phidget22.Events.RCServoTargetPositionReachedEventArgs)
  End Sub

  Private Sub RCServoVelocityChange_Event(ByVal sender As Object, ByVal e As Phidget22.Events.RCServoVelocityChangeEventArgs)
  End Sub

  Private Sub RCServo_Error_Event(ByVal sender As Object, ByVal e As Phidget22.Events.ErrorEventArgs)
    Logger.Log("Servo Error " & e.Description, True)
  End Sub

  ''' <summary>
  ''' Calls for a servo that is not attached, and values outside its MinAcceleration to
  ''' MaxAcceleration range, are ignored without a log line. Phidget errors are logged together with
  ''' the requested value.
  ''' </summary>
  Public Sub SetServoAcceleration(ByVal Channel As UInt16, ByVal Acceleration As Double)
    Try
      If Servo(Channel).Attached Then
        If Acceleration >= Servo(Channel).MinAcceleration And Acceleration <= Servo(Channel).MaxAcceleration Then
          Servo(Channel).Acceleration = Acceleration
        End If
      End If
    Catch ex As Phidget22.PhidgetException
      Logger.Log("Error " & ex.Message & " in " & CurDevice & " SetServoAcceleration: " & Acceleration.ToString, True)
    End Try
  End Sub

  ''' <summary>
  ''' After SetDeviceParams the limits are 0 and 180, so a Position of 90 becomes the target while
  ''' 200 or -5 is dropped silently. Setting TargetPosition starts a move on an engaged servo; it
  ''' does not wait for the move to finish.
  ''' </summary>
  Public Sub SetServoPosition(ByVal Channel As UInt16, ByVal Position As Double)
    Try
      If Servo(Channel).Attached Then
        If Position >= Servo(Channel).MinPosition And Position <= Servo(Channel).MaxPosition Then
          Servo(Channel).TargetPosition = Position
        End If
      End If
    Catch ex As Phidget22.PhidgetException
      Logger.Log("Error " & ex.Message & " in " & CurDevice & " SetServoPosition: " & Position.ToString, True)
    End Try
  End Sub


  ''' <summary>
  ''' Only servos attached at this moment are configured. The range is set before TargetPosition so
  ''' the target of 0 is checked against the new limits, and Engaged comes after it so an engaged
  ''' servo already has a target. One Try wraps the whole loop, so a PhidgetException on one servo
  ''' leaves the servos after it unconfigured.
  ''' </summary>
  Private Sub SetDeviceParams()
    Dim LineNo As Short
    Try
      LineNo = 10
      Dim i As Integer
      For i = 0 To 7
        If Servo(i).Attached Then
          Servo(i).MinPosition = 0
          Servo(i).MaxPosition = 180
          Servo(i).TargetPosition = 0
          Servo(i).Engaged = True
        End If
      Next
    Catch ex As Phidget22.PhidgetException
      Logger.Log("Error in " & CurDevice & " SetDeviceParams: " & ex.Description & " at line: " & LineNo.ToString, True)
    End Try
  End Sub

  '*************************************************************************************************

  Public Sub CloseDevices()
    For i As Integer = 0 To 7
      ' Servos that never opened are not closed here.
      If Servo(i).IsOpen Then Servo(i).Close()
    Next
  End Sub


End Class
