Imports System.Threading
Imports Phidget22

''' <summary>
''' One instance drives one board. It opens eight DigitalInput, eight DigitalOutput and eight
''' VoltageRatioInput channels on one serial number. It forwards switch and analog events to the
''' host and lets the host set outputs and read inputs.
''' </summary>
Public Class ClassPH888
    ''' <summary>
    ''' The _ct fields count the opened channels of each kind. The _end fields hold the last
    ''' channel index derived from those counts.
    ''' </summary>
    Private sw_ct, output_ct, analog_ct, servo_ct As UInt16 'Locals for I/O count up
    ''' <summary>
    ''' These end indexes are set only after StartPlugin has finished counting. They are read once,
    ''' by the call that registers the board with the host. Nothing later in the class changes them,
    ''' so a channel that attaches after construction is not reflected in what the host was told.
    ''' </summary>
    Private sw_end, output_end, analog_end, servo_end As UInt16 'Locals for I/O count down
    Private Shared PH888() As ClassPH888
    ''' <summary>
    ''' CurDevice is the board name given to the constructor. It appears in nearly every log line,
    ''' so messages from several boards in one log can be told apart. The parameterless constructor
    ''' leaves it as "None".
    ''' </summary>
    Dim CurDevice As String = "None"
    ''' <summary>
    ''' A value of -1 means no serial number has been chosen yet. The attach handlers then fill it
    ''' in from the first channel that attaches.
    ''' </summary>
    Dim This_PH888_SerialNum = -1
    ''' <summary>
    ''' StartPlugin copies this flag into IsRemote on every channel before opening it. All 24
    ''' channels of one instance are therefore matched the same way: either all remote or all local.
    ''' </summary>
    Dim ThisIsRemote As Boolean = False

    ''' <summary>
    ''' StartPlugin binds each InputN object to channel N. CloseDevices closes these objects, but
    ''' the class never sets them back to Nothing or replaces them.
    ''' </summary>
    Private Input0, Input1, Input2, Input3, Input4, Input5, Input6, Input7 As Phidget22.DigitalInput
    ''' <summary>
    ''' Output channel N is the target of SetOutputState(N, ...). The class never reads an output
    ''' state back. It only writes State while the channel reports Attached.
    ''' </summary>
    Private Output0, Output1, Output2, Output3, Output4, Output5, Output6, Output7 As Phidget22.DigitalOutput
    ''' <summary>
    ''' These channels report values through SensorChange only after SetDeviceParams has given them
    ''' a sensor type. Until then they are open but send nothing to the host.
    ''' </summary>
    Private Analog0, Analog1, Analog2, Analog3, Analog4, Analog5, Analog6, Analog7 As Phidget22.VoltageRatioInput
    ''' <summary>
    ''' UniqueID_Enum is the position in Declarations.plugin_Unique_ID888 that both the switch
    ''' handler and the analog handler read to tag their reports for the host. The parameterless
    ''' constructor leaves it at its default of 0.
    ''' </summary>
    Private UniqueID_Enum As UInt16 = 0

    ''' <summary>
    ''' This constructor leaves every channel as Nothing. The other members depend on the channel
    ''' objects that the parameterized constructor creates.
    ''' </summary>
    Public Sub New()


    End Sub

    ''' <summary>
    ''' Errors are logged and never thrown. A caller learns of a failure only because
    ''' UniqueID_Holder keeps the value it was passed in with. DeviceEnum is kept as the index that
    ''' the event handlers use into plugin_Unique_ID888. A DeviceSerNum of -1 leaves the choice of
    ''' board to the library.
    ''' </summary>
    Public Sub New(ByVal DeviceName As String, ByRef UniqueID_Holder As Int32, ByVal DeviceEnum As Integer, ByVal DeviceSerNum As Integer, PH_IsRemote As Boolean)

        ' The outer Try covers channel creation, handler wiring and the whole open-and-register
        ' sequence. Any exception not handled further in ends construction with a local log entry
        ' and a host error message, and it never reaches the caller.
        Try
            CurDevice = DeviceName
            ' The serial number is stored here before any channel opens, because StartPlugin
            ' copies this field, not the parameter, into each channel. With -1, the attach
            ' handlers may overwrite the field while StartPlugin is still running.
            This_PH888_SerialNum = DeviceSerNum
            ThisIsRemote = PH_IsRemote
            UniqueID_Enum = DeviceEnum

            ' This is a shared setting on the Phidget class, so it applies to every Phidget
            ' channel in the process, not just this board's. It is set before any channel here is
            ' opened.
            Phidget.InvokeEventCallbacks = True
            ' All 24 channel objects are created and wired before any of them is opened. Opening
            ' happens only in StartPlugin, so each handler added here is already in place when the
            ' library raises Attach during Open.
            Input0 = New Phidget22.DigitalInput()
            Input1 = New Phidget22.DigitalInput()
            Input2 = New Phidget22.DigitalInput()
            Input3 = New Phidget22.DigitalInput()
            Input4 = New Phidget22.DigitalInput()
            Input5 = New Phidget22.DigitalInput()
            Input6 = New Phidget22.DigitalInput()
            Input7 = New Phidget22.DigitalInput()

            ' All eight inputs share the same four handlers. Each handler tells the channels apart
            ' by casting sender and reading its Channel, so no per-channel handler is needed.
            AddHandler Input0.Attach, AddressOf DigitalInput_Attach
            AddHandler Input1.Attach, AddressOf DigitalInput_Attach
            AddHandler Input2.Attach, AddressOf DigitalInput_Attach
            AddHandler Input3.Attach, AddressOf DigitalInput_Attach
            AddHandler Input4.Attach, AddressOf DigitalInput_Attach
            AddHandler Input5.Attach, AddressOf DigitalInput_Attach
            AddHandler Input6.Attach, AddressOf DigitalInput_Attach
            AddHandler Input7.Attach, AddressOf DigitalInput_Attach

            AddHandler Input0.Detach, AddressOf DigitalInput_Detach
            AddHandler Input1.Detach, AddressOf DigitalInput_Detach
            AddHandler Input2.Detach, AddressOf DigitalInput_Detach
            AddHandler Input3.Detach, AddressOf DigitalInput_Detach
            AddHandler Input4.Detach, AddressOf DigitalInput_Detach
            AddHandler Input5.Detach, AddressOf DigitalInput_Detach
            AddHandler Input6.Detach, AddressOf DigitalInput_Detach
            AddHandler Input7.Detach, AddressOf DigitalInput_Detach

            ' StateChange carries every switch transition to the host through DigitalInputChange.
            ' It is wired before Open, so the handler is in place from the moment the channel
            ' attaches.
            AddHandler Input0.StateChange, AddressOf DigitalInputChange
            AddHandler Input1.StateChange, AddressOf DigitalInputChange
            AddHandler Input2.StateChange, AddressOf DigitalInputChange
            AddHandler Input3.StateChange, AddressOf DigitalInputChange
            AddHandler Input4.StateChange, AddressOf DigitalInputChange
            AddHandler Input5.StateChange, AddressOf DigitalInputChange
            AddHandler Input6.StateChange, AddressOf DigitalInputChange
            AddHandler Input7.StateChange, AddressOf DigitalInputChange

            AddHandler Input0.Error, AddressOf DigitalInput_Error
            AddHandler Input1.Error, AddressOf DigitalInput_Error
            AddHandler Input2.Error, AddressOf DigitalInput_Error
            AddHandler Input3.Error, AddressOf DigitalInput_Error
            AddHandler Input4.Error, AddressOf DigitalInput_Error
            AddHandler Input5.Error, AddressOf DigitalInput_Error
            AddHandler Input6.Error, AddressOf DigitalInput_Error
            AddHandler Input7.Error, AddressOf DigitalInput_Error

            ' Outputs get Attach, Detach and Error handlers but no change handler. The class only
            ' ever writes their state, through SetOutputState.
            Output0 = New Phidget22.DigitalOutput()
            Output1 = New Phidget22.DigitalOutput()
            Output2 = New Phidget22.DigitalOutput()
            Output3 = New Phidget22.DigitalOutput()
            Output4 = New Phidget22.DigitalOutput()
            Output5 = New Phidget22.DigitalOutput()
            Output6 = New Phidget22.DigitalOutput()
            Output7 = New Phidget22.DigitalOutput()

            AddHandler Output0.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output1.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output2.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output3.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output4.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output5.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output6.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output7.Attach, AddressOf DigitalOutput_Attach

            AddHandler Output0.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output1.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output2.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output3.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output4.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output5.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output6.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output7.Detach, AddressOf DigitalOutput_Detach

            AddHandler Output0.Error, AddressOf Digitaloutput_Error
            AddHandler Output1.Error, AddressOf Digitaloutput_Error
            AddHandler Output2.Error, AddressOf Digitaloutput_Error
            AddHandler Output3.Error, AddressOf Digitaloutput_Error
            AddHandler Output4.Error, AddressOf Digitaloutput_Error
            AddHandler Output5.Error, AddressOf Digitaloutput_Error
            AddHandler Output6.Error, AddressOf Digitaloutput_Error
            AddHandler Output7.Error, AddressOf Digitaloutput_Error


            ' Each analog channel gets two change handlers. VoltageRatioChange is wired but empty.
            ' SensorChange is the one that forwards values to the host.
            Analog0 = New Phidget22.VoltageRatioInput()
            Analog1 = New Phidget22.VoltageRatioInput()
            Analog2 = New Phidget22.VoltageRatioInput()
            Analog3 = New Phidget22.VoltageRatioInput()
            Analog4 = New Phidget22.VoltageRatioInput()
            Analog5 = New Phidget22.VoltageRatioInput()
            Analog6 = New Phidget22.VoltageRatioInput()
            Analog7 = New Phidget22.VoltageRatioInput()

            AddHandler Analog0.Attach, AddressOf VoltageInput_Attach
            AddHandler Analog1.Attach, AddressOf VoltageInput_Attach
            AddHandler Analog2.Attach, AddressOf VoltageInput_Attach
            AddHandler Analog3.Attach, AddressOf VoltageInput_Attach
            AddHandler Analog4.Attach, AddressOf VoltageInput_Attach
            AddHandler Analog5.Attach, AddressOf VoltageInput_Attach
            AddHandler Analog6.Attach, AddressOf VoltageInput_Attach
            AddHandler Analog7.Attach, AddressOf VoltageInput_Attach

            AddHandler Analog0.Detach, AddressOf VoltageInput_Detach
            AddHandler Analog1.Detach, AddressOf VoltageInput_Detach
            AddHandler Analog2.Detach, AddressOf VoltageInput_Detach
            AddHandler Analog3.Detach, AddressOf VoltageInput_Detach
            AddHandler Analog4.Detach, AddressOf VoltageInput_Detach
            AddHandler Analog5.Detach, AddressOf VoltageInput_Detach
            AddHandler Analog6.Detach, AddressOf VoltageInput_Detach
            AddHandler Analog7.Detach, AddressOf VoltageInput_Detach

            AddHandler Analog0.Error, AddressOf VoltageInput_Error
            AddHandler Analog1.Error, AddressOf VoltageInput_Error
            AddHandler Analog2.Error, AddressOf VoltageInput_Error
            AddHandler Analog3.Error, AddressOf VoltageInput_Error
            AddHandler Analog4.Error, AddressOf VoltageInput_Error
            AddHandler Analog5.Error, AddressOf VoltageInput_Error
            AddHandler Analog6.Error, AddressOf VoltageInput_Error
            AddHandler Analog7.Error, AddressOf VoltageInput_Error

            AddHandler Analog0.VoltageRatioChange, AddressOf VoltageRatioChange
            AddHandler Analog1.VoltageRatioChange, AddressOf VoltageRatioChange
            AddHandler Analog2.VoltageRatioChange, AddressOf VoltageRatioChange
            AddHandler Analog3.VoltageRatioChange, AddressOf VoltageRatioChange
            AddHandler Analog4.VoltageRatioChange, AddressOf VoltageRatioChange
            AddHandler Analog5.VoltageRatioChange, AddressOf VoltageRatioChange
            AddHandler Analog6.VoltageRatioChange, AddressOf VoltageRatioChange
            AddHandler Analog7.VoltageRatioChange, AddressOf VoltageRatioChange


            ' SensorChange delivers the converted sensor value. VoltageInput_SensorChange scales
            ' that value into the host's integer range.
            AddHandler Analog0.SensorChange, AddressOf VoltageInput_SensorChange
            AddHandler Analog1.SensorChange, AddressOf VoltageInput_SensorChange
            AddHandler Analog2.SensorChange, AddressOf VoltageInput_SensorChange
            AddHandler Analog3.SensorChange, AddressOf VoltageInput_SensorChange
            AddHandler Analog4.SensorChange, AddressOf VoltageInput_SensorChange
            AddHandler Analog5.SensorChange, AddressOf VoltageInput_SensorChange
            AddHandler Analog6.SensorChange, AddressOf VoltageInput_SensorChange
            AddHandler Analog7.SensorChange, AddressOf VoltageInput_SensorChange


            ' The counters are zeroed before StartPlugin, which adds to them as each channel opens.
            sw_ct = 0
            output_ct = 0
            analog_ct = 0
            servo_ct = 0

            ' The calling thread is blocked for 300 ms between wiring the handlers and the first
            ' Open. The constructor therefore returns no sooner than this delay plus all the open
            ' waits.
            Thread.Sleep(300)

            ' The blank entries before and after set the initialization message apart in the log.
            Logger.Log("", True)
            Logger.Log("Attempting to initialize plugin device: " & DeviceName & "...", True)
            Logger.Log("", True)

            ' StartPlugin returns True when at least one of the 24 channels opened. Only then is
            ' the board registered with the host. If it returns False, the counters stay as they
            ' are and UniqueID_Holder keeps its incoming value.
            If StartPlugin() Then
                Try
                    ' The end index is the last zero-based channel. For example, 8 outputs give 0
                    ' to 7. The counters are UInt16, so 0 - 1 would overflow. A count of zero is
                    ' therefore clamped to an end of 0, which is the same end a count of one
                    ' gives, so only the count tells the two apart.
                    If output_ct = 0 Then
                        output_end = 0
                    Else
                        ' With 8 opened outputs, output_ct is 8 and output_end is 7. With 3 opened
                        ' outputs the end is 2, even when the three that opened are not channels 0
                        ' to 2, because the counters record only how many opened and not which.
                        output_end = output_ct - 1
                    End If

                    If analog_ct = 0 Then
                        analog_end = 0
                    Else
                        analog_end = analog_ct - 1
                    End If

                    ' No member of this class adds to servo_ct, so servo_ct and servo_end always
                    ' reach the host as 0.
                    If servo_ct = 0 Then
                        servo_end = 0
                    Else
                        servo_end = servo_ct - 1
                    End If

                    If sw_ct = 0 Then
                        sw_end = 0
                    Else
                        sw_end = sw_ct - 1
                    End If

                    ' The counts passed here are the channels of each kind that StartPlugin opened.
                    ' Every group is passed as 0 through its end index, the channel numbers that
                    ' the events report.
                    UniqueID_Holder = Declarations.IO_Initialize_STDCALL(DeviceName, "PH888", DeviceSerNum, sw_ct, output_ct, analog_ct, servo_ct, 0, 0, sw_end, 0, output_end, 0, analog_end, 0, servo_end)

                    ' Reaching this point means the registration call returned without an
                    ' exception and its result was written back through the ByRef UniqueID_Holder.
                    ' That call passes the DeviceSerNum argument, not This_PH888_SerialNum. With
                    ' -1, the host therefore receives -1 even when an attach handler has already
                    ' recorded the board's real serial number.
                    Logger.Log("PhidgetsIO device: " & DeviceName & " init successful!", True)
                    ' The success message goes both to the local Logger and to the host, through
                    ' IO_Log_STDCALL at info level.
                    Declarations.IO_Log_STDCALL(IO_LOG_LEVEL.MSG_INFO, "PhidgetsIO INIT SUCCESSFUL")

                    ' This runs only after the host registration call returns without an
                    ' exception. Until it sets SensorType, no SensorChange events are raised, so
                    ' no analog values are sent.
                    SetDeviceParams()
                Catch ex As Exception
                    ' An exception caught here comes from the registration call, the log calls, or
                    ' a non-Phidget exception in SetDeviceParams. It is logged only locally. The
                    ' channels stay open and the host receives no error message.
                    Logger.Log("PhidgetsIO ERROR INIT: " & ex.Message, True)
                End Try
            Else
                ' Nothing opened, so nothing is registered and no channel is left open. The host
                ' receives a warning level message rather than an error.
                Logger.Log("PhidgetsIO failed to load any devices.", True)
                Declarations.IO_Log_STDCALL(IO_LOG_LEVEL.MSG_WARNING, "PhidgetsIO LOAD: NO DEVICES")
            End If
        Catch ex As Exception
            ' StartPlugin catches its own exceptions, so this handler sees failures in channel
            ' creation, handler wiring, the sleep or the logging. Channels created before the
            ' failure keep their objects, and those after it remain Nothing.
            Logger.Log("PhidgetsIO ERROR: " & ex.Message, True)
            Declarations.IO_Log_STDCALL(IO_LOG_LEVEL.MSG_ERROR, "PhidgetsIO INIT: SEE LOG")
        End Try

    End Sub

    ''' <summary>
    ''' The channels open in a fixed order: eight inputs, then eight outputs, then eight analogs,
    ''' all on the stored serial number. Each Open that succeeds adds one to the matching _ct
    ''' counter and to devices. The result says whether any channel opened at all.
    ''' </summary>
    Private Function StartPlugin() As Boolean
        Dim res As Boolean
        ' AttemptCh names the channel being opened, so every error message names the failing
        ' channel, including the message from the outer catch. It stays "START" only if a failure
        ' happens before the first channel block.
        Dim AttemptCh As String = "START"
        ' devices counts across all three kinds. For example, 8 inputs, 0 outputs and 0 analogs
        ' give 8, and StartPlugin returns True.
        Dim devices As Integer = 0
        Try
            res = False
            ' Declarations.lineNo is a shared step marker. It is written into the error logs to
            ' show which open step was running when a failure occurred.
            Declarations.lineNo = 15
            Logger.Log("Attempting to open " & CurDevice & " DigitalInputs...", True)
            ' Each channel has its own Try, so a missing channel is logged and the remaining
            ' channels still open. Only PhidgetException is caught here. Any other exception jumps
            ' to the outer handler and skips every channel after it.
            Try
                Declarations.lineNo = 16
                AttemptCh = "Input0"
                ' DeviceSerialNumber is read from the field each time. Once a channel opened with
                ' -1 attaches and a handler records its board's serial, every later block in this
                ' method asks for that same board.
                Input0.DeviceSerialNumber = This_PH888_SerialNum
                Input0.Channel = 0
                Input0.IsRemote = ThisIsRemote
                ' Open with a timeout waits up to 500 ms for the channel to attach, and throws a
                ' PhidgetException if it does not. If all 24 channels are missing, the waits add
                ' up to about 12 seconds inside the constructor.
                Input0.Open(500)
                devices += 1
                ' The counter is incremented only after Open returns, so a channel that timed out
                ' is not counted. Convert.ToUInt16(1) keeps the addition in UInt16.
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                ' A timeout is logged as "not found" without the lineNo marker. Any other code
                ' logs the marker together with the library's message.
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    ' Markers 16 to 23 identify Input0 to Input7 in this message.
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 17
                AttemptCh = "Input1"
                Input1.DeviceSerialNumber = This_PH888_SerialNum
                ' Each InputN is bound to channel N, so the Channel that DigitalInputChange reads
                ' from the sender equals the digit in the field name.
                Input1.Channel = 1
                Input1.IsRemote = ThisIsRemote
                Input1.Open(500)
                devices += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 18
                AttemptCh = "Input2"
                Input2.DeviceSerialNumber = This_PH888_SerialNum
                Input2.Channel = 2
                Input2.IsRemote = ThisIsRemote
                Input2.Open(500)
                devices += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 19
                AttemptCh = "Input3"
                Input3.DeviceSerialNumber = This_PH888_SerialNum
                Input3.Channel = 3
                Input3.IsRemote = ThisIsRemote
                Input3.Open(500)
                devices += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 20
                AttemptCh = "Input4"
                Input4.DeviceSerialNumber = This_PH888_SerialNum
                Input4.Channel = 4
                Input4.IsRemote = ThisIsRemote
                Input4.Open(500)
                devices += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 21
                AttemptCh = "Input5"
                Input5.DeviceSerialNumber = This_PH888_SerialNum
                Input5.Channel = 5
                Input5.IsRemote = ThisIsRemote
                Input5.Open(500)
                devices += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 22
                AttemptCh = "Input6"
                Input6.DeviceSerialNumber = This_PH888_SerialNum
                Input6.Channel = 6
                Input6.IsRemote = ThisIsRemote
                Input6.Open(500)
                devices += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 23
                AttemptCh = "Input7"
                Input7.DeviceSerialNumber = This_PH888_SerialNum
                Input7.Channel = 7
                Input7.IsRemote = ThisIsRemote
                Input7.Open(500)
                devices += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            'Output module
            Logger.Log(" ", True)
            Logger.Log("Attempting to open " & CurDevice & " DigitalOutputs...", True)
            ' Outputs and analogs use channel numbers 0 to 7 on the same serial number as the
            ' inputs. Channel objects of different types can share a number.
            Try
                ' Output markers start at 24, continuing from the input markers.
                Declarations.lineNo = 24
                AttemptCh = "Output0"
                Output0.DeviceSerialNumber = This_PH888_SerialNum
                Output0.Channel = 0
                Output0.IsRemote = ThisIsRemote
                Output0.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 25
                AttemptCh = "Output1"
                Output1.DeviceSerialNumber = This_PH888_SerialNum
                Output1.Channel = 1
                Output1.IsRemote = ThisIsRemote
                Output1.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 26
                AttemptCh = "Output2"
                Output2.DeviceSerialNumber = This_PH888_SerialNum
                Output2.Channel = 2
                Output2.IsRemote = ThisIsRemote
                Output2.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 27
                AttemptCh = "Output3"
                Output3.DeviceSerialNumber = This_PH888_SerialNum
                Output3.Channel = 3
                Output3.IsRemote = ThisIsRemote
                Output3.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 28
                AttemptCh = "Output4"
                Output4.DeviceSerialNumber = This_PH888_SerialNum
                Output4.Channel = 4
                Output4.IsRemote = ThisIsRemote
                Output4.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                ' Output4 to Output7 all set the marker to 28. For these four channels, only the
                ' AttemptCh name in the message identifies which one failed.
                Declarations.lineNo = 28
                AttemptCh = "Output5"
                Output5.DeviceSerialNumber = This_PH888_SerialNum
                Output5.Channel = 5
                Output5.IsRemote = ThisIsRemote
                Output5.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 28
                AttemptCh = "Output6"
                Output6.DeviceSerialNumber = This_PH888_SerialNum
                Output6.Channel = 6
                Output6.IsRemote = ThisIsRemote
                Output6.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 28
                AttemptCh = "Output7"
                Output7.DeviceSerialNumber = This_PH888_SerialNum
                Output7.Channel = 7
                Output7.IsRemote = ThisIsRemote
                Output7.Open(500)
                devices += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Logger.Log(" ", True)
            Logger.Log("Attempting to open " & CurDevice & " Analogs...", True)
            Try
                Declarations.lineNo = 29
                AttemptCh = "Analog0"
                Analog0.DeviceSerialNumber = This_PH888_SerialNum
                Analog0.Channel = 0
                ' IsHubPortDevice = False is set on Analog0 and Analog1 only. Analog2 to Analog7
                ' open with the library's default for that property.
                Analog0.IsHubPortDevice = False
                Analog0.IsRemote = ThisIsRemote
                Analog0.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 30
                AttemptCh = "Analog1"
                Analog1.DeviceSerialNumber = This_PH888_SerialNum
                Analog1.Channel = 1
                Analog1.IsHubPortDevice = False
                Analog1.IsRemote = ThisIsRemote
                Analog1.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 31
                AttemptCh = "Analog2"
                Analog2.DeviceSerialNumber = This_PH888_SerialNum
                Analog2.Channel = 2
                Analog2.IsRemote = ThisIsRemote
                Analog2.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 32
                AttemptCh = "Analog3"
                Analog3.DeviceSerialNumber = This_PH888_SerialNum
                Analog3.Channel = 3
                Analog3.IsRemote = ThisIsRemote
                Analog3.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                ' Analog3 to Analog7 all set the marker to 32, so AttemptCh is what tells them
                ' apart in the log.
                Declarations.lineNo = 32
                AttemptCh = "Analog4"
                Analog4.DeviceSerialNumber = This_PH888_SerialNum
                Analog4.Channel = 4
                Analog4.IsRemote = ThisIsRemote
                Analog4.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 32
                AttemptCh = "Analog5"
                Analog5.DeviceSerialNumber = This_PH888_SerialNum
                Analog5.Channel = 5
                Analog5.IsRemote = ThisIsRemote
                Analog5.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 32
                AttemptCh = "Analog6"
                Analog6.DeviceSerialNumber = This_PH888_SerialNum
                Analog6.Channel = 6
                Analog6.IsRemote = ThisIsRemote
                Analog6.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Try
                Declarations.lineNo = 32
                AttemptCh = "Analog7"
                Analog7.DeviceSerialNumber = This_PH888_SerialNum
                Analog7.Channel = 7
                Analog7.IsRemote = ThisIsRemote
                Analog7.Open(500)
                devices += 1
                analog_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & AttemptCh & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
                End If
            End Try

            Logger.Log(" ", True)

            Declarations.lineNo = 38
            ' devices is logged whatever its value. A count of 0 still appears here before
            ' StartPlugin returns False.
            Logger.Log("Number of devices attached on  " & CurDevice & ": " & devices.ToString, True)
            Declarations.lineNo = 39
            ' devices counts the Open calls that returned without an exception, across all 24
            ' channels. One working channel is enough for the board to be registered with the
            ' host.
            If devices > 0 Then
                Declarations.lineNo = 40
                res = True
            Else
                Declarations.lineNo = 41
                res = False
            End If
            Declarations.lineNo = 42
        Catch ex As PhidgetException
            res = False
            Logger.Log(CurDevice & " error opening device at line: " & Declarations.lineNo.ToString & " " & AttemptCh & ": " & ex.Message, True)
            Declarations.lineNo = 43
        Catch ex As Exception
            res = False
            Logger.Log(ex.Message & " in StartPlugin", True)
        End Try
        ' Marker 44 is left in the shared field after every call, whichever path was taken.
        Declarations.lineNo = 44
        Return res
    End Function

    ''' <summary>
    ''' This runs each time an input channel attaches, including a later reattach. It only logs and,
    ''' while the field is still -1, records the serial number.
    ''' </summary>
    Private Sub DigitalInput_Attach(ByVal sender As Object, ByVal e As Events.AttachEventArgs)
        Dim attached As DigitalInput
        Try
            ' sender is one of Input0 to Input7, since this handler is wired only to those
            ' objects.
            attached = CType(sender, DigitalInput)
            Logger.Log(CurDevice & "  DigitalInput Attached! Device ID: " & attached.DeviceID.ToString, True)
            ' A serial number of -1 asks the library for any board. The first channel to attach
            ' records its board's serial here. Channels whose serial number is assigned after that
            ' ask for that same board.
            If This_PH888_SerialNum = -1 Then
                This_PH888_SerialNum = attached.DeviceSerialNumber
            End If
        Catch ex As PhidgetException
            Logger.Log("Error in Digital Input attach event: " & ex.Description, True)
        End Try
    End Sub

    ''' <summary>
    ''' A detach is only logged. The channel is not closed, and the counts and end indexes already
    ''' given to the host are not reduced.
    ''' </summary>
    Private Sub DigitalInput_Detach(ByVal sender As Object, ByVal e As Events.DetachEventArgs)
        Logger.Log(CurDevice & "  DigitalInput Detached...", True)
    End Sub

    ''' <summary>
    ''' Input errors are logged with False as the second Logger.Log argument. The output and analog
    ''' error handlers pass True.
    ''' </summary>
    Private Sub DigitalInput_Error(ByVal sender As Object, ByVal e As Events.ErrorEventArgs)
        Logger.Log(CurDevice & "  DigitalInput error: " & e.Description, False)
    End Sub

    ''' <summary>
    ''' One handler serves all eight inputs and forwards each transition to the host under the ID
    ''' that UniqueID_Enum selects.
    ''' </summary>
    Private Sub DigitalInputChange(ByVal sender As Object, ByVal e As Events.DigitalInputStateChangeEventArgs)
        Dim changed As DigitalInput
        Try
            changed = CType(sender, DigitalInput)
            If e.State = True Then
                ' The channel number comes from the sender, so this one handler serves all eight
                ' inputs. A True state is sent as 1 and a False state as 0.
                Declarations.IO_Process_Switch_STDCALL(Declarations.plugin_Unique_ID888(UniqueID_Enum), Convert.ToUInt16(changed.Channel), 1)
            Else
                Declarations.IO_Process_Switch_STDCALL(Declarations.plugin_Unique_ID888(UniqueID_Enum), Convert.ToUInt16(changed.Channel), 0)
            End If
        Catch ex As Exception
            Logger.Log("Error reading " & CurDevice & "  DigitalInput: " & ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' This works like the input attach handler. If every input timed out while the field was still
    ''' -1, an output that attaches may be the first to fix the serial number for the channels
    ''' opened after it.
    ''' </summary>
    Private Sub DigitalOutput_Attach(ByVal sender As Object, ByVal e As Events.AttachEventArgs)
        Dim attached As DigitalOutput
        Try
            attached = CType(sender, DigitalOutput)
            Logger.Log(CurDevice & "   Digital Output Attached Device ID: " & attached.DeviceID.ToString, True)
            If This_PH888_SerialNum = -1 Then
                This_PH888_SerialNum = attached.DeviceSerialNumber
            End If
        Catch ex As PhidgetException
            Logger.Log("Error in " & CurDevice & "  Digital Output attach event: " & ex.Description, True)
        End Try
    End Sub

    ''' <summary>
    ''' A detach is only logged. The output stays open, and SetOutputState skips it while Attached
    ''' is False.
    ''' </summary>
    Private Sub DigitalOutput_Detach(ByVal sender As Object, ByVal e As Events.DetachEventArgs)
        Logger.Log(CurDevice & "  Digital Output Detached...", True)
    End Sub

    ''' <summary>
    ''' Output errors are logged only locally and never reported to the host.
    ''' </summary>
    Private Sub Digitaloutput_Error(ByVal sender As Object, ByVal e As Events.ErrorEventArgs)
        Logger.Log("Error in " & CurDevice & " Digital Output: " & e.Description, True)
    End Sub


    ''' <summary>
    ''' Unlike the other two attach handlers, this one records the serial number before logging. The
    ''' serial is therefore set even if reading SensorType or DataInterval for the log line throws.
    ''' </summary>
    Private Sub VoltageInput_Attach(ByVal sender As Object, ByVal e As Events.AttachEventArgs)
        Dim attached As VoltageRatioInput
        Try
            attached = CType(sender, VoltageRatioInput)
            If This_PH888_SerialNum = -1 Then
                This_PH888_SerialNum = attached.DeviceSerialNumber
            End If
            ' DataInterval is logged in milliseconds as the library reports it. This class never
            ' changes it.
            Logger.Log(CurDevice & " Analog Attached, Device ID: " & attached.DeviceID.ToString() & " Sensor type: " & attached.SensorType.ToString() & " DataInterval: " & attached.DataInterval.ToString() & " ms", True)
        Catch ex As PhidgetException
            Logger.Log("Error in " & CurDevice & " analogs attach event: " & ex.Description, True)
        End Try
    End Sub

    Private Sub VoltageInput_Detach(ByVal sender As Object, ByVal e As Events.DetachEventArgs)
        Logger.Log(CurDevice & " VoltageRatioInput Detached...", True)
    End Sub

    ''' <summary>
    ''' Analog errors are logged only locally and never reported to the host.
    ''' </summary>
    Private Sub VoltageInput_Error(ByVal sender As Object, ByVal e As Events.ErrorEventArgs)
        Logger.Log(CurDevice & " VoltageRationInput error " & e.Description, True)
    End Sub

    ''' <summary>
    ''' This handler does nothing. Once SensorType is set, analog values reach the host through
    ''' VoltageInput_SensorChange instead.
    ''' </summary>
    Private Sub VoltageRatioChange(ByVal sender As Object, ByVal e As Events.VoltageRatioInputVoltageRatioChangeEventArgs)
    End Sub

    ''' <summary>
    ''' The library raises SensorChange only when SensorType is set to something other than the
    ''' plain voltage ratio type. Readings therefore reach the host only from channels that
    ''' SetDeviceParams has configured.
    ''' </summary>
    Private Sub VoltageInput_SensorChange(ByVal sender As Object, ByVal e As Events.VoltageRatioInputSensorChangeEventArgs)
        ' The cast sits outside the Try, so it is not covered by the catch below. sender is one of
        ' Analog0 to Analog7, since only those objects are wired to this handler.
        Dim changed As VoltageRatioInput
        changed = CType(sender, VoltageRatioInput)
        Try
            ' The flag is read on every event. Events fire only on change, past the trigger. A
            ' value that stays steady while the flag is False is therefore not resent when the
            ' flag becomes True; it waits for the next change.
            If Vars.PluginAlive Then
                ' When SensorValue is between 0 and 1, this maps it onto 0 to 16383. For example,
                ' 0.5 gives 8191.5, which Convert.ToInt32 rounds to the even value 8192. Readings
                ' are dropped while Vars.PluginAlive is False.
                Declarations.IO_Process_Analogue_STDCALL(Declarations.plugin_Unique_ID888(UniqueID_Enum), changed.Channel, Convert.ToInt32(changed.SensorValue * 16383))
            End If
        Catch ex As PhidgetException
            Logger.Log("Error reading " & CurDevice & " analog sensor value: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' This sets the sensor type and change trigger on each analog channel that is attached.
    ''' Channels that are not attached are skipped by the Attached checks. A single PhidgetException
    ''' ends the whole routine, so every channel after the failing one keeps its previous settings.
    ''' </summary>
    Private Sub SetDeviceParams()
        ' ErrCheck is a step marker that the catch at the end writes into its log message.
        Dim ErrCheck As Short
        Try
            'Checking for analogs
            ErrCheck = 10
            ' ErrCheck stays 70 for the rest of the routine, so the log reports 70 for any failure
            ' below.
            ErrCheck = 70
            ' Each channel is tested on its own. With only Analog2 attached, only Analog2 gets a
            ' sensor type.
            If Analog0.Attached Then
                ' Every attached channel gets the same PN_1112 sensor type. Setting a sensor type
                ' is what makes the library compute SensorValue and raise SensorChange for that
                ' channel.
                Analog0.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If
            If Analog1.Attached Then
                Analog1.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If
            If Analog2.Attached Then
                Analog2.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If
            If Analog3.Attached Then
                Analog3.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If
            If Analog4.Attached Then
                Analog4.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If
            If Analog5.Attached Then
                Analog5.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If
            If Analog6.Attached Then
                Analog6.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If
            If Analog7.Attached Then
                Analog7.SensorType = Phidget22.VoltageRatioSensorType.PN_1112
            End If

            ' SensorValueChangeTrigger is the smallest change in SensorValue that raises
            ' SensorChange. A trigger of 0.001 is about 16 counts after the 16383 scaling (0.001 ×
            ' 16383 = 16.4).
            If Analog0.Attached Then
                Analog0.SensorValueChangeTrigger = 0.001
            End If
            If Analog1.Attached Then
                Analog1.SensorValueChangeTrigger = 0.001
            End If
            If Analog2.Attached Then
                Analog2.SensorValueChangeTrigger = 0.001
            End If
            If Analog3.Attached Then
                Analog3.SensorValueChangeTrigger = 0.001
            End If
            If Analog4.Attached Then
                Analog4.SensorValueChangeTrigger = 0.001
            End If
            If Analog5.Attached Then
                Analog5.SensorValueChangeTrigger = 0.001
            End If
            If Analog6.Attached Then
                Analog6.SensorValueChangeTrigger = 0.001
            End If
            If Analog7.Attached Then
                Analog7.SensorValueChangeTrigger = 0.001
            End If

        Catch ex As PhidgetException
            Logger.Log("Error in " & CurDevice & " SetDeviceParams: " & ex.Description & " at line: " & ErrCheck.ToString, True)
        End Try
    End Sub

    ''' <summary>
    ''' Channels above 7, and channels that are not attached, are ignored without raising an error.
    ''' </summary>
    Public Sub SetOutputState(Channel As UInt16, state As Boolean)
        ' Channel is UInt16, so negative values cannot arrive. Values from 8 to 65535 match no
        ' Case and the call does nothing.
        Select Case Channel
            Case 0
                If Output0.Attached Then
                    ' The method returns nothing. A caller cannot tell whether the write took
                    ' place or was skipped because the channel was not attached.
                    Output0.State = state
                End If
                Exit Sub
            Case 1
                If Output1.Attached Then
                    Output1.State = state
                End If
                Exit Sub
            Case 2
                If Output2.Attached Then
                    Output2.State = state
                End If
                Exit Sub
            Case 3
                If Output3.Attached Then
                    Output3.State = state
                End If
                Exit Sub
            Case 4
                If Output4.Attached Then
                    Output4.State = state
                End If
                Exit Sub
            Case 5
                If Output5.Attached Then
                    Output5.State = state
                End If
                Exit Sub
            Case 6
                If Output6.Attached Then
                    Output6.State = state
                End If
                Exit Sub
            Case 7
                If Output7.Attached Then
                    Output7.State = state
                End If
                Exit Sub
        End Select
    End Sub


    ''' <summary>
    ''' Because this property is Default, instance(n) reads input n. Channels outside 0 to 7 read as
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property GetInputState(ByVal Channel As Integer) As Boolean
        Get
            ' Channel is Integer here, unlike SetOutputState's UInt16. A value such as -1 is
            ' accepted and falls through to Case Else.
            Select Case Channel
                Case 0
                    ' Input states are read with no Attached check. Whatever the library does for
                    ' a channel that is not attached reaches the caller unchanged.
                    Return Input0.State
                Case 1
                    Return Input1.State
                Case 2
                    Return Input2.State
                Case 3
                    Return Input3.State
                Case 4
                    Return Input4.State
                Case 5
                    Return Input5.State
                Case 6
                    Return Input6.State
                Case 7
                    Return Input7.State
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Every channel that is open is closed here, also one whose board has since detached.
    ''' </summary>
    Public Sub CloseDevices()
        ' Close is called only when IsOpen reports True. A second call to CloseDevices therefore
        ' finds nothing left to close.
        If Input0.IsOpen Then
            Input0.Close()
        End If
        If Input1.IsOpen Then
            Input1.Close()
        End If
        If Input2.IsOpen Then
            Input2.Close()
        End If
        If Input3.IsOpen Then
            Input3.Close()
        End If
        If Input4.IsOpen Then
            Input4.Close()
        End If
        If Input5.IsOpen Then
            Input5.Close()
        End If
        If Input6.IsOpen Then
            Input6.Close()
        End If
        If Input7.IsOpen Then
            Input7.Close()
        End If

        ' Outputs are closed after all inputs, in the same order in which StartPlugin opened them.
        If Output0.IsOpen Then
            Output0.Close()
        End If
        If Output1.IsOpen Then
            Output1.Close()
        End If
        If Output2.IsOpen Then
            Output2.Close()
        End If
        If Output3.IsOpen Then
            Output3.Close()
        End If
        If Output4.IsOpen Then
            Output4.Close()
        End If
        If Output5.IsOpen Then
            Output5.Close()
        End If
        If Output6.IsOpen Then
            Output6.Close()
        End If
        If Output7.IsOpen Then
            Output7.Close()
        End If

        ' Analogs are closed last. Nothing here touches the host registration or the shared
        ' plugin_Unique_ID888 entry.
        If Analog0.IsOpen Then
            Analog0.Close()
        End If
        If Analog1.IsOpen Then
            Analog1.Close()
        End If
        If Analog2.IsOpen Then
            Analog2.Close()
        End If
        If Analog3.IsOpen Then
            Analog3.Close()
        End If
        If Analog4.IsOpen Then
            Analog4.Close()
        End If
        If Analog5.IsOpen Then
            Analog5.Close()
        End If
        If Analog6.IsOpen Then
            Analog6.Close()
        End If
        If Analog7.IsOpen Then
            Analog7.Close()
        End If

    End Sub


End Class
