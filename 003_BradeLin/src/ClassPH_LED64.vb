' Drives a 64-channel LED board through Phidget22 DigitalOutput channels and registers it with the
' host I/O layer. The constructor creates the 64 channel objects and wires their attach, detach
' and error events. StartPlugin then opens each channel against the stored serial number and
' remote flag, counting successes in output_ct. Only when at least one channel opens does the
' constructor turn that count into an end index and pass both to IO_Initialize_STDCALL, whose
' result reaches the caller through UniqueID_Holder. Afterwards SetOutputState writes duty cycles
' to attached channels, and CloseDevices closes the open ones.
Imports Phidget22
Imports Phidget22.Events
Imports System.Math

Public Class ClassPH_LED64
  ''' <summary>
  ''' These are the counts and last indexes of switch, output, analog and servo points reported to
  ''' IO_Initialize_STDCALL; in this class only output_ct and output_end take nonzero values.
  ''' </summary>
  Dim sw_ct, output_ct, analog_ct, servo_ct As UInt16
  Dim sw_end, output_end, analog_end, servo_end As UInt16

  Shared PH_LED64() As ClassPH_LED64

  Dim CurDevice As String = "None"
  ''' <summary>
  ''' This is the serial number every channel is opened against. -1 is Phidget22's any-serial value,
  ''' and DigitalOutput_Attach replaces it with the serial of the first channel that attaches.
  ''' </summary>
  Dim This_PH_LED64_SerialNum = -1
  Dim ThisIsRemote As Boolean = False

  ' General declarations here

  Dim LED_Outputs(63) As DigitalOutput
  Dim UniqueID_Enum As UInt16 = 0

  ''' <summary>
  ''' This constructor leaves LED_Outputs empty; only the other constructor creates and opens
  ''' channels.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' The device settings are stored first because StartPlugin reads CurDevice, the serial number
  ''' and the remote flag when it opens the channels. If no channel opens, or registration throws,
  ''' UniqueID_Holder keeps whatever value the caller passed in.
  ''' </summary>
  Sub New(ByVal DeviceName As String, ByRef UniqueID_Holder As Integer, ByVal DeviceEnum As Integer, ByVal DeviceSerNum As Integer, ByVal PH_IsRemote As Boolean)
    Try
      CurDevice = DeviceName
      This_PH_LED64_SerialNum = DeviceSerNum
      ThisIsRemote = PH_IsRemote
      UniqueID_Enum = DeviceEnum

      Phidget.InvokeEventCallbacks = True

      'Create Phidget device event handlers here

      For i = 0 To 63
        ' Handlers are added before StartPlugin calls Open, so an attach that happens while a
        ' channel is opening is already logged and can fill in the serial number.
        LED_Outputs(i) = New Phidget22.DigitalOutput
        AddHandler LED_Outputs(i).Attach, AddressOf DigitalOutput_Attach
        AddHandler LED_Outputs(i).Detach, AddressOf DigitalOutput_Detach
        AddHandler LED_Outputs(i).Error, AddressOf Digitaloutput_Error
      Next


      ' The counters start at zero because StartPlugin only adds to output_ct.
      sw_ct = 0
      output_ct = 0
      analog_ct = 0
      servo_ct = 0
      Call Threading.Thread.Sleep(300)
      Logger.Log("", True)
      Logger.Log("Attempting to initialize plugin device: " & DeviceName & "...", True)
      Logger.Log("", True)

      ' output_ct is raised by StartPlugin for each channel that opened, so the count registered
      ' below covers every channel that opened.
      If StartPlugin() Then 'if plugin starts successfully with no errors
        Try
          ' This guard keeps the unsigned end index from going below zero. With 64 opened
          ' channels the end index is 63.
          If output_ct = 0 Then
            output_end = 0
          Else
            output_end = output_ct - 1
          End If
          analog_ct = 0
          analog_end = 0
          servo_ct = 0
          servo_end = 0

          ' The call receives the device name, a type tag, the serial number, the four counts and
          ' the end indexes. For 64 opened outputs, output_ct is 64 and output_end is 63. Its
          ' return value becomes the caller's unique ID.
          UniqueID_Holder = IO_Initialize_STDCALL(DeviceName, "PH_LED64", DeviceSerNum, sw_ct, output_ct, analog_ct, servo_ct, 0, 0, sw_ct, 0, output_end, 0, analog_end, 0, servo_end)
          Logger.Log("PhidgetsIO device: " & DeviceName & " init successful!", True)
          IO_Log_STDCALL(IO_LOG_LEVEL.MSG_INFO, "PhidgetsIO INIT SUCCESSFUL")
          SetDeviceParams()

        Catch ex As Exception
          Logger.Log("PhidgetsIO ERROR INIT: " & ex.Message, True)
        End Try

      Else
        Logger.Log("PhidgetsIO failed to load any devices.", True)
        IO_Log_STDCALL(IO_LOG_LEVEL.MSG_WARNING, "PhidgetsIO LOAD: NO DEVICES")
      End If
    Catch ex As Exception
      Logger.Log("PhidgetsIO ERROR: " & ex.Message, True)
      IO_Log_STDCALL(IO_LOG_LEVEL.MSG_ERROR, "PhidgetsIO INIT: SEE LOG")
    End Try
  End Sub

  ''' <summary>
  ''' Channel i of the board is opened as LED_Outputs(i), and each success adds one to both deviceCt
  ''' and output_ct. A non-Phidget exception inside the loop is not caught per channel, so it ends
  ''' the loop and makes the function return False even if earlier channels opened.
  ''' </summary>
  Private Function StartPlugin() As Boolean
    Dim ComponentName As String = "START"
    Dim deviceCt As Integer = 0
    Try
      StartPlugin = False

      Logger.Log(" ", True)
      Logger.Log("Attempting to open " & CurDevice & " DigitalOutputs...", True)

      ' Open waits up to 500 ms for each channel to attach. Each channel has its own Try, so a
      ' failing one is logged and the channels after it are still opened.
      For i As Integer = 0 To 63
        Try
          lineNo = 24 'standard line for adding serialnumber
          ComponentName = "Output" & i.ToString
          LED_Outputs(i).DeviceSerialNumber = This_PH_LED64_SerialNum
          LED_Outputs(i).Channel = i
          LED_Outputs(i).IsRemote = ThisIsRemote
          LED_Outputs(i).Open(500)
          deviceCt += 1
          output_ct += Convert.ToUInt16(1)
        Catch ex As PhidgetException
          ' A timeout means no matching channel attached within the wait, so it is logged as not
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
      ' This succeeds when at least one channel opened, even if others failed.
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

  '---------------------------------------
  '------- Output control functions ------
  '---------------------------------------

  Private Sub DigitalOutput_Attach(ByVal sender As Object, ByVal e As Phidget22.Events.AttachEventArgs)

    Try
      ' The sender is the DigitalOutput that attached. Only an attach seen while the serial is
      ' still -1 changes it, so channels whose serial is assigned after that are bound to the same
      ' board.
      Dim AttachOut = DirectCast(sender, DigitalOutput)
      Logger.Log(CurDevice & "   Digital Output Attached Device ID: " & AttachOut.DeviceID.ToString, True)
      If This_PH_LED64_SerialNum = -1 Then
        This_PH_LED64_SerialNum = AttachOut.DeviceSerialNumber
      End If

    Catch ex As Phidget22.PhidgetException
      Logger.Log("Error in " & CurDevice & "  Digital Output attach event: " & ex.Description, True)
    End Try
  End Sub

  Private Sub DigitalOutput_Detach(ByVal sender As Object, ByVal e As Phidget22.Events.DetachEventArgs)
    Logger.Log(CurDevice & "  Digital Output Detached...", True)
  End Sub

  Private Sub Digitaloutput_Error(ByVal sender As Object, ByVal e As Phidget22.Events.ErrorEventArgs)
    Logger.Log("Error in " & CurDevice & " Digital Output: " & e.Description, True)
  End Sub


  Private Sub SetDeviceParams()
    Dim LineNo As Short
    Try
      LineNo = 10
    Catch ex As Phidget22.PhidgetException
      Logger.Log("Error in " & CurDevice & " SetDeviceParams: " & ex.Description & " at line: " & LineNo.ToString, True)
    End Try
  End Sub

  Public Sub SetOutputState(Channel As UInt16, DutyCycle As Double)
    ' A write to a channel that is not attached is dropped without a log line. DutyCycle goes to
    ' Phidget22 unchanged, where 0 is off and 1 is fully on. Neither an out-of-range value nor a
    ' Channel above 63 is caught here.
    If LED_Outputs(Channel).Attached Then
      LED_Outputs(Channel).DutyCycle = DutyCycle
    End If
  End Sub

  Public Sub CloseDevices()
    For i As Integer = 0 To 63
      ' Channels that never opened are not closed here.
      If LED_Outputs(i).IsOpen Then LED_Outputs(i).Close()
    Next
  End Sub

End Class
