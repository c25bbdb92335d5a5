Imports Phidget22
Imports Phidget22.Events
''' <summary>
''' One instance drives one 16-input, 16-output board as 32 separate Phidget22 channels. Build it
''' with the five-argument constructor, which opens the channels and registers the board with the
''' host. Call CloseDevices to release the channels.
''' </summary>
Public Class ClassPH1616

    'Create a "Phidget" object for each device
    Private Input0 As DigitalInput, Input1 As DigitalInput, Input2 As DigitalInput, Input3 As DigitalInput, Input4 As DigitalInput, Input5 As DigitalInput, Input6 As DigitalInput, Input7 As DigitalInput
    ''' <summary>
    ''' Input0 to Input15 map one-to-one to board input channels 0 to 15: StartPlugin sets
    ''' InputN.Channel to N, and GetInputState case N reads InputN. They are separate fields rather
    ''' than an array, so adding or removing a channel means editing the constructor, StartPlugin,
    ''' GetInputState and CloseDevices together.
    ''' </summary>
    Private Input8 As DigitalInput, Input9 As DigitalInput, Input10 As DigitalInput, Input11 As DigitalInput, Input12 As DigitalInput, Input13 As DigitalInput, Input14 As DigitalInput, Input15 As DigitalInput
    ''' <summary>
    ''' Output0 to Output15 follow the same pattern: OutputN is opened on channel N, and
    ''' SetOutputState case N writes OutputN. All 32 fields stay Nothing until the five-argument
    ''' constructor assigns them, so any public member used after the parameterless constructor
    ''' dereferences Nothing.
    ''' </summary>
    Private Output0 As DigitalOutput, Output1 As DigitalOutput, Output2 As DigitalOutput, Output3 As DigitalOutput, Output4 As DigitalOutput, Output5 As DigitalOutput, Output6 As DigitalOutput, Output7 As DigitalOutput
    Private Output8 As DigitalOutput, Output9 As DigitalOutput, Output10 As DigitalOutput, Output11 As DigitalOutput, Output12 As DigitalOutput, Output13 As DigitalOutput, Output14 As DigitalOutput, Output15 As DigitalOutput
    'Do not create analog objects if the board is a digital only model

    'Variables
    Private sw_ct As UShort
    ''' <summary>
    ''' output_ct and sw_ct are raised by StartPlugin as it opens channels. They hold meaningful
    ''' values only after StartPlugin returns.
    ''' </summary>
    Private output_ct As UShort
    ''' <summary>
    ''' analog_ct and servo_ct are only ever set to 0 in this class. They are passed to
    ''' IO_Initialize_STDCALL as 0, with analog_end and servo_end as 0.
    ''' </summary>
    Private analog_ct As UShort
    Private servo_ct As UShort

    ''' <summary>
    ''' Each _end value is the last 0-based index for its count, or 0 when the count is 0. For
    ''' example, 16 attached outputs give output_end = 15.
    ''' </summary>
    Private sw_end As UShort
    ''' <summary>
    ''' The _end values are computed only on the constructor path where StartPlugin returned True.
    ''' On every other path they keep the default of 0.
    ''' </summary>
    Private output_end As UShort
    Private analog_end As UShort
    Private servo_end As UShort

    Private Shared PH1616 As ClassPH1616()

    ''' <summary>
    ''' This constructor leaves every channel Nothing. SetOutputState, GetInputState and
    ''' CloseDevices all need the five-argument constructor.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The order of steps matters. Handlers are added before any Open so that attach events raised
    ''' during opening are counted. The counts are zeroed just before StartPlugin and are read only
    ''' after it. Registration with the host happens only if at least one channel opened.
    ''' UniqueID_Holder receives the host ID only on that path. On any failure it keeps the caller's
    ''' value, and nothing is thrown to the caller.
    ''' </summary>
    Public Sub New(DeviceName As String, ByRef UniqueID_Holder As Integer, DeviceEnum As Integer, DeviceSerNum As Integer, PH_IsRemote As Boolean)
        ' This Try wraps every step, so the caller cannot detect failure from an exception. A
        ' caller that needs to know whether registration happened can compare UniqueID_Holder with
        ' the value it passed in.
        Try
            ' CurDevice is set first because it prefixes the log messages written by StartPlugin
            ' and by every event handler. Before this assignment those messages would read "None".
            CurDevice = DeviceName
            ' A serial number of -1 lets each channel match any board. The attach handlers then
            ' replace it with the serial of the first channel that attaches.
            This_PH1616_SerialNum = DeviceSerNum
            ' ThisIsRemote is copied onto IsRemote for each of the 32 channels in StartPlugin
            ' before Open. This single flag therefore decides for all of them together whether
            ' they are matched through a network server or locally.
            ThisIsRemote = PH_IsRemote
            ' UniqueID_Enum is a UShort, so a negative DeviceEnum or one above 65535 throws here.
            ' The outer Catch logs it, and the board is not opened or registered.
            UniqueID_Enum = DeviceEnum

            ' This is a shared setting, so it applies to every Phidget object in the process, not
            ' only to this board.
            Phidget.InvokeEventCallbacks = True

            ' Creating a DigitalInput only builds a library handle and does not contact the
            ' hardware. Channel, serial and remote settings are applied in StartPlugin, and
            ' nothing is matched to a board until Open is called.
            Input0 = New DigitalInput
            Input1 = New DigitalInput
            Input2 = New DigitalInput
            Input3 = New DigitalInput
            Input4 = New DigitalInput
            Input5 = New DigitalInput
            Input6 = New DigitalInput
            Input7 = New DigitalInput
            Input8 = New DigitalInput
            Input9 = New DigitalInput
            Input10 = New DigitalInput
            Input11 = New DigitalInput
            Input12 = New DigitalInput
            Input13 = New DigitalInput
            Input14 = New DigitalInput
            Input15 = New DigitalInput

            'Do not create analog objects if the board is a digital only model

            AddHandler Input0.Attach, AddressOf DigitalInput_Attach
            AddHandler Input1.Attach, AddressOf DigitalInput_Attach
            AddHandler Input2.Attach, AddressOf DigitalInput_Attach
            AddHandler Input3.Attach, AddressOf DigitalInput_Attach
            AddHandler Input4.Attach, AddressOf DigitalInput_Attach
            AddHandler Input5.Attach, AddressOf DigitalInput_Attach
            AddHandler Input6.Attach, AddressOf DigitalInput_Attach
            AddHandler Input7.Attach, AddressOf DigitalInput_Attach
            AddHandler Input8.Attach, AddressOf DigitalInput_Attach
            AddHandler Input9.Attach, AddressOf DigitalInput_Attach
            AddHandler Input10.Attach, AddressOf DigitalInput_Attach
            AddHandler Input11.Attach, AddressOf DigitalInput_Attach
            AddHandler Input12.Attach, AddressOf DigitalInput_Attach
            AddHandler Input13.Attach, AddressOf DigitalInput_Attach
            AddHandler Input14.Attach, AddressOf DigitalInput_Attach
            AddHandler Input15.Attach, AddressOf DigitalInput_Attach

            ' The handler wiring is done in passes, one per event type. Their order among
            ' themselves does not matter. What matters is that all of them finish before
            ' StartPlugin opens the first channel.
            AddHandler Input0.Detach, AddressOf DigitalInput_Detach
            AddHandler Input1.Detach, AddressOf DigitalInput_Detach
            AddHandler Input2.Detach, AddressOf DigitalInput_Detach
            AddHandler Input3.Detach, AddressOf DigitalInput_Detach
            AddHandler Input4.Detach, AddressOf DigitalInput_Detach
            AddHandler Input5.Detach, AddressOf DigitalInput_Detach
            AddHandler Input6.Detach, AddressOf DigitalInput_Detach
            AddHandler Input7.Detach, AddressOf DigitalInput_Detach
            AddHandler Input8.Detach, AddressOf DigitalInput_Detach
            AddHandler Input9.Detach, AddressOf DigitalInput_Detach
            AddHandler Input10.Detach, AddressOf DigitalInput_Detach
            AddHandler Input11.Detach, AddressOf DigitalInput_Detach
            AddHandler Input12.Detach, AddressOf DigitalInput_Detach
            AddHandler Input13.Detach, AddressOf DigitalInput_Detach
            AddHandler Input14.Detach, AddressOf DigitalInput_Detach
            AddHandler Input15.Detach, AddressOf DigitalInput_Detach

            ' StateChange is the only input event that sends data to the host. The attach, detach
            ' and error handlers only log or record the serial, so without this wiring the board
            ' would be registered but would report no switch changes.
            AddHandler Input0.StateChange, AddressOf DigitalInputChange
            AddHandler Input1.StateChange, AddressOf DigitalInputChange
            AddHandler Input2.StateChange, AddressOf DigitalInputChange
            AddHandler Input3.StateChange, AddressOf DigitalInputChange
            AddHandler Input4.StateChange, AddressOf DigitalInputChange
            AddHandler Input5.StateChange, AddressOf DigitalInputChange
            AddHandler Input6.StateChange, AddressOf DigitalInputChange
            AddHandler Input7.StateChange, AddressOf DigitalInputChange
            AddHandler Input8.StateChange, AddressOf DigitalInputChange
            AddHandler Input9.StateChange, AddressOf DigitalInputChange
            AddHandler Input10.StateChange, AddressOf DigitalInputChange
            AddHandler Input11.StateChange, AddressOf DigitalInputChange
            AddHandler Input12.StateChange, AddressOf DigitalInputChange
            AddHandler Input13.StateChange, AddressOf DigitalInputChange
            AddHandler Input14.StateChange, AddressOf DigitalInputChange
            AddHandler Input15.StateChange, AddressOf DigitalInputChange

            ' Errors reported by an open channel arrive here as events, not as exceptions. They
            ' are logged and not rethrown, so none of them reaches the caller of a public member.
            AddHandler Input0.Error, AddressOf DigitalInput_Error
            AddHandler Input1.Error, AddressOf DigitalInput_Error
            AddHandler Input2.Error, AddressOf DigitalInput_Error
            AddHandler Input3.Error, AddressOf DigitalInput_Error
            AddHandler Input4.Error, AddressOf DigitalInput_Error
            AddHandler Input5.Error, AddressOf DigitalInput_Error
            AddHandler Input6.Error, AddressOf DigitalInput_Error
            AddHandler Input7.Error, AddressOf DigitalInput_Error
            AddHandler Input8.Error, AddressOf DigitalInput_Error
            AddHandler Input9.Error, AddressOf DigitalInput_Error
            AddHandler Input10.Error, AddressOf DigitalInput_Error
            AddHandler Input11.Error, AddressOf DigitalInput_Error
            AddHandler Input12.Error, AddressOf DigitalInput_Error
            AddHandler Input13.Error, AddressOf DigitalInput_Error
            AddHandler Input14.Error, AddressOf DigitalInput_Error
            AddHandler Input15.Error, AddressOf DigitalInput_Error

            ' Outputs are created and wired only after all input handlers are in place.
            ' StartPlugin opens them after the inputs, so if an input attach has already replaced
            ' -1, every output is opened with that captured serial.
            Output0 = New DigitalOutput
            Output1 = New DigitalOutput
            Output2 = New DigitalOutput
            Output3 = New DigitalOutput
            Output4 = New DigitalOutput
            Output5 = New DigitalOutput
            Output6 = New DigitalOutput
            Output7 = New DigitalOutput
            Output8 = New DigitalOutput
            Output9 = New DigitalOutput
            Output10 = New DigitalOutput
            Output11 = New DigitalOutput
            Output12 = New DigitalOutput
            Output13 = New DigitalOutput
            Output14 = New DigitalOutput
            Output15 = New DigitalOutput

            ' Outputs get Attach, Detach and Error handlers but no state handler. Output state
            ' flows only from callers of SetOutputState to the board, never from the board back to
            ' the host.
            AddHandler Output0.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output1.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output2.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output3.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output4.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output5.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output6.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output7.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output8.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output9.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output10.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output11.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output12.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output13.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output14.Attach, AddressOf DigitalOutput_Attach
            AddHandler Output15.Attach, AddressOf DigitalOutput_Attach

            AddHandler Output0.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output1.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output2.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output3.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output4.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output5.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output6.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output7.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output8.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output9.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output10.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output11.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output12.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output13.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output14.Detach, AddressOf DigitalOutput_Detach
            AddHandler Output15.Detach, AddressOf DigitalOutput_Detach

            AddHandler Output0.Error, AddressOf Digitaloutput_Error
            AddHandler Output1.Error, AddressOf Digitaloutput_Error
            AddHandler Output2.Error, AddressOf Digitaloutput_Error
            AddHandler Output3.Error, AddressOf Digitaloutput_Error
            AddHandler Output4.Error, AddressOf Digitaloutput_Error
            AddHandler Output5.Error, AddressOf Digitaloutput_Error
            AddHandler Output6.Error, AddressOf Digitaloutput_Error
            AddHandler Output7.Error, AddressOf Digitaloutput_Error
            AddHandler Output8.Error, AddressOf Digitaloutput_Error
            AddHandler Output9.Error, AddressOf Digitaloutput_Error
            AddHandler Output10.Error, AddressOf Digitaloutput_Error
            AddHandler Output11.Error, AddressOf Digitaloutput_Error
            AddHandler Output12.Error, AddressOf Digitaloutput_Error
            AddHandler Output13.Error, AddressOf Digitaloutput_Error
            AddHandler Output14.Error, AddressOf Digitaloutput_Error
            AddHandler Output15.Error, AddressOf Digitaloutput_Error

            ' The counts are reset before StartPlugin. Moving this below StartPlugin would wipe the
            ' counts that registration depends on.
            sw_ct = 0
            output_ct = 0
            analog_ct = 0
            servo_ct = 0
            ' The pause adds a fixed 300 ms to construction before any channel is opened, on every
            ' call that gets this far.
            Threading.Thread.Sleep(300)
            Logger.Log("", True)

            ' These messages go only to the local log. The host log is written only once the
            ' outcome is known: success, no devices, or an error in the outer Catch.
            Logger.Log("Attempting to initialize plugin device: " & DeviceName & "...", True)
            Logger.Log("", True)
            ' StartPlugin returns True when at least one of the 32 Open calls returned, so the
            ' branch below also runs for a partly attached board. Its counts then describe only
            ' the channels that actually opened.
            If StartPlugin() Then
                Try
                    ' UShort cannot hold 0 - 1, and VB checks integer overflow by default. Without
                    ' this branch an empty count would throw, and the board would not be
                    ' registered.
                    If output_ct = 0 Then
                        ' Example: 3 opened outputs give output_end = 2. 0 outputs give output_end
                        ' = 0, the same end value as a single output, so only the count tells an
                        ' empty range from a one-channel range.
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
                    If sw_ct = 0 Then
                        sw_end = 0
                    Else
                        sw_end = sw_ct - 1
                    End If
                    ' Example: with all 32 channels opened, this passes sw_ct 16, output_ct 16
                    ' and output_end 15. Analog and servo stay at count 0 and end 0. The switch
                    ' range is passed as 0 to sw_end, the channel numbers that the events report.
                    UniqueID_Holder = IO_Initialize_STDCALL(DeviceName, "PH1616", DeviceSerNum, sw_ct, output_ct, analog_ct, servo_ct, 0, 0, sw_end, 0, output_end, 0, analog_end, 0, servo_end)
                    ' These calls run only if IO_Initialize_STDCALL returned without throwing. A
                    ' throw skips them and SetDeviceParams and goes to the inner Catch.
                    Logger.Log("PhidgetsIO device: " & DeviceName & " init successful!", True)
                    IO_Log_STDCALL(IO_LOG_LEVEL.MSG_INFO, "PhidgetsIO INIT SUCCESSFUL")
                    SetDeviceParams()
                Catch ex As Exception
                    ' A failure here happens after the channels are already open. It is only
                    ' logged, so the channels stay open while UniqueID_Holder is left unchanged.
                    Logger.Log("PhidgetsIO ERROR INIT: " & ex.Message, True)
                End Try
            Else
                ' UniqueID_Holder is not written on this path.
                Logger.Log("PhidgetsIO failed to load any devices.", True)
                ' StartPlugin can also return False from its own outer Catch after some channels
                ' have already opened. Channels may therefore still be open on this path, and only
                ' CloseDevices releases them.
                IO_Log_STDCALL(IO_LOG_LEVEL.MSG_WARNING, "PhidgetsIO LOAD: NO DEVICES")
            End If
        Catch ex As Exception
            ' Registration failures are caught by the inner Try, and StartPlugin catches its own
            ' exceptions. This Catch therefore sees errors from the setup steps before
            ' StartPlugin, such as the UniqueID_Enum conversion, and from the logging calls.
            Logger.Log("PhidgetsIO ERROR: " & ex.Message, True)
            IO_Log_STDCALL(IO_LOG_LEVEL.MSG_ERROR, "PhidgetsIO INIT: SEE LOG")
        End Try
    End Sub

    ''' <summary>
    ''' CurDevice only labels log messages. It does not affect which board or channels are opened.
    ''' </summary>
    Private CurDevice As String = "None"
    ''' <summary>
    ''' The field is an Object and is compared with -1 in the attach handlers. The constructor
    ''' overwrites it with DeviceSerNum.
    ''' </summary>
    Private This_PH1616_SerialNum As Object = -1
    ''' <summary>
    ''' The default of False means local matching unless the constructor passes True. StartPlugin
    ''' copies the value onto each channel.
    ''' </summary>
    Private ThisIsRemote As Boolean = False
    ''' <summary>
    ''' UniqueID_Enum is the index DigitalInputChange uses into plugin_Unique_ID1616 when it reports
    ''' a switch. It stays 0 until the constructor assigns it.
    ''' </summary>
    Private UniqueID_Enum As UShort = 0

    ''' <summary>
    ''' Opens all 16 inputs and then all 16 outputs, each in its own Try, so one missing channel
    ''' does not stop the rest. dev_ct counts the Open calls that returned, and the result is True
    ''' when at least one did. Each Open waits up to 500 ms. With no board present, the 32 timeouts
    ''' add about 16 seconds to construction.
    ''' </summary>
    Private Function StartPlugin() As Boolean
        ' ComponentName and lineNo are set at the top of each block. The Catch, which runs after
        ' the failing Open, can then name the channel that failed.
        Dim ComponentName As String = "START"
        ' Every block that succeeds raises dev_ct and exactly one of sw_ct or output_ct. For a
        ' single call, dev_ct therefore equals the combined rise of those two counts.
        Dim dev_ct As Integer = 0

        Try

            StartPlugin = False
            ' lineNo only labels the step in log messages. It has no effect on control flow.
            lineNo = 15

            Logger.Log("Attempting to open " & CurDevice & " DigitalInputs...", True)

            ' Each inner block catches only PhidgetException. Any other exception, such as a
            ' failed conversion of the Object serial to the property's type, skips all remaining
            ' blocks and goes to the outer Catch Exception.
            Try
                lineNo = 16
                ComponentName = "Input0"
                ' The serial is read from the field in every block. Once an attach handler has
                ' replaced -1 with a real serial, later channels open only on that same board.
                Input0.DeviceSerialNumber = This_PH1616_SerialNum
                Input0.Channel = 0
                Input0.IsRemote = ThisIsRemote
                ' Open waits up to 500 ms for the channel to attach. It throws a PhidgetException
                ' on timeout, so dev_ct is not raised for that channel.
                Input0.Open(500)
                dev_ct += 1
                ' Convert.ToUInt16 keeps the right-hand side a UShort, so the compound addition
                ' needs no narrowing conversion. With at most 16 inputs, sw_ct cannot exceed 16.
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                ' A timeout means no matching channel attached in time, and it is logged as "not
                ' found". Other Phidget error codes are logged with their message.
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 17
                ComponentName = "Input1"
                Input1.DeviceSerialNumber = This_PH1616_SerialNum
                ' Input1's channel number is the value that DigitalInputChange sends to the host
                ' as switch 1 and that GetInputState(1) reads.
                Input1.Channel = 1
                Input1.IsRemote = ThisIsRemote
                Input1.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 18
                ComponentName = "Input2"
                Input2.DeviceSerialNumber = This_PH1616_SerialNum
                Input2.Channel = 2
                Input2.IsRemote = ThisIsRemote
                Input2.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 19
                ComponentName = "Input3"
                Input3.DeviceSerialNumber = This_PH1616_SerialNum
                Input3.Channel = 3
                Input3.IsRemote = ThisIsRemote
                Input3.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 20
                ComponentName = "Input4"
                Input4.DeviceSerialNumber = This_PH1616_SerialNum
                Input4.Channel = 4
                Input4.IsRemote = ThisIsRemote
                Input4.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 21
                ComponentName = "Input5"
                Input5.DeviceSerialNumber = This_PH1616_SerialNum
                Input5.Channel = 5
                Input5.IsRemote = ThisIsRemote
                Input5.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 22
                ComponentName = "Input6"
                Input6.DeviceSerialNumber = This_PH1616_SerialNum
                Input6.Channel = 6
                Input6.IsRemote = ThisIsRemote
                Input6.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 23
                ComponentName = "Input7"
                Input7.DeviceSerialNumber = This_PH1616_SerialNum
                Input7.Channel = 7
                Input7.IsRemote = ThisIsRemote
                Input7.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                ' lineNo restarts at 16 for Input8, so each label from 16 to 23 is used by two
                ' inputs. ComponentName in the same log message tells, for example, Input0 from
                ' Input8.
                lineNo = 16
                ComponentName = "Input8"
                Input8.DeviceSerialNumber = This_PH1616_SerialNum
                Input8.Channel = 8
                Input8.IsRemote = ThisIsRemote
                Input8.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 17
                ComponentName = "Input9"
                Input9.DeviceSerialNumber = This_PH1616_SerialNum
                Input9.Channel = 9
                Input9.IsRemote = ThisIsRemote
                Input9.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 18
                ComponentName = "Input10"
                Input10.DeviceSerialNumber = This_PH1616_SerialNum
                Input10.Channel = 10
                Input10.IsRemote = ThisIsRemote
                Input10.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 19
                ComponentName = "Input11"
                Input11.DeviceSerialNumber = This_PH1616_SerialNum
                Input11.Channel = 11
                Input11.IsRemote = ThisIsRemote
                Input11.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 20
                ComponentName = "Input12"
                Input12.DeviceSerialNumber = This_PH1616_SerialNum
                Input12.Channel = 12
                Input12.IsRemote = ThisIsRemote
                Input12.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 21
                ComponentName = "Input13"
                Input13.DeviceSerialNumber = This_PH1616_SerialNum
                Input13.Channel = 13
                Input13.IsRemote = ThisIsRemote
                Input13.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 22
                ComponentName = "Input14"
                Input14.DeviceSerialNumber = This_PH1616_SerialNum
                Input14.Channel = 14
                Input14.IsRemote = ThisIsRemote
                Input14.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 23
                ComponentName = "Input15"
                Input15.DeviceSerialNumber = This_PH1616_SerialNum
                Input15.Channel = 15
                Input15.IsRemote = ThisIsRemote
                Input15.Open(500)
                dev_ct += 1
                sw_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Logger.Log(" ", True)
            ' Output channels reuse the numbers 0 to 15. They are a different channel class from
            ' the inputs, so the same number addresses a different channel.
            Logger.Log("Attempting to open " & CurDevice & " DigitalOutputs...", True)
            Try
                lineNo = 24
                ComponentName = "Output0"
                ' The outputs read the same serial field as the inputs. Example: if -1 was passed
                ' in and Input0 attached from a board with serial S, and its handler has already
                ' run, then Output0 is opened with S and cannot match another board.
                Output0.DeviceSerialNumber = This_PH1616_SerialNum
                Output0.Channel = 0
                Output0.IsRemote = ThisIsRemote
                Output0.Open(500)
                dev_ct += 1
                ' output_ct is kept apart from sw_ct so that the host receives the number of
                ' opened outputs. SetOutputState does not read it and checks Attached on each
                ' channel instead.
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 25
                ComponentName = "Output1"
                Output1.DeviceSerialNumber = This_PH1616_SerialNum
                Output1.Channel = 1
                Output1.IsRemote = ThisIsRemote
                Output1.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 26
                ComponentName = "Output2"
                Output2.DeviceSerialNumber = This_PH1616_SerialNum
                Output2.Channel = 2
                Output2.IsRemote = ThisIsRemote
                Output2.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 27
                ComponentName = "Output3"
                Output3.DeviceSerialNumber = This_PH1616_SerialNum
                Output3.Channel = 3
                Output3.IsRemote = ThisIsRemote
                Output3.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 28
                ComponentName = "Output4"
                Output4.DeviceSerialNumber = This_PH1616_SerialNum
                Output4.Channel = 4
                Output4.IsRemote = ThisIsRemote
                Output4.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                ' Output5, Output6 and Output7 reuse label 28 from Output4, as do Output12 to
                ' Output15. For these blocks only ComponentName identifies the channel in a logged
                ' error.
                lineNo = 28
                ComponentName = "Output5"
                Output5.DeviceSerialNumber = This_PH1616_SerialNum
                Output5.Channel = 5
                Output5.IsRemote = ThisIsRemote
                Output5.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 28
                ComponentName = "Output6"
                Output6.DeviceSerialNumber = This_PH1616_SerialNum
                Output6.Channel = 6
                Output6.IsRemote = ThisIsRemote
                Output6.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 28
                ComponentName = "Output7"
                Output7.DeviceSerialNumber = This_PH1616_SerialNum
                Output7.Channel = 7
                Output7.IsRemote = ThisIsRemote
                Output7.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                ' lineNo restarts at 24 for Output8, so labels 24 to 27 are each shared by two
                ' outputs.
                lineNo = 24
                ComponentName = "Output8"
                Output8.DeviceSerialNumber = This_PH1616_SerialNum
                Output8.Channel = 8
                Output8.IsRemote = ThisIsRemote
                Output8.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 25
                ComponentName = "Output9"
                Output9.DeviceSerialNumber = This_PH1616_SerialNum
                Output9.Channel = 9
                Output9.IsRemote = ThisIsRemote
                Output9.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 26
                ComponentName = "Output10"
                Output10.DeviceSerialNumber = This_PH1616_SerialNum
                Output10.Channel = 10
                Output10.IsRemote = ThisIsRemote
                Output10.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 27
                ComponentName = "Output11"
                Output11.DeviceSerialNumber = This_PH1616_SerialNum
                Output11.Channel = 11
                Output11.IsRemote = ThisIsRemote
                Output11.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 28
                ComponentName = "Output12"
                Output12.DeviceSerialNumber = This_PH1616_SerialNum
                Output12.Channel = 12
                Output12.IsRemote = ThisIsRemote
                Output12.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 28
                ComponentName = "Output13"
                Output13.DeviceSerialNumber = This_PH1616_SerialNum
                Output13.Channel = 13
                Output13.IsRemote = ThisIsRemote
                Output13.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 28
                ComponentName = "Output14"
                Output14.DeviceSerialNumber = This_PH1616_SerialNum
                Output14.Channel = 14
                Output14.IsRemote = ThisIsRemote
                Output14.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Try
                lineNo = 28
                ComponentName = "Output15"
                Output15.DeviceSerialNumber = This_PH1616_SerialNum
                Output15.Channel = 15
                Output15.IsRemote = ThisIsRemote
                Output15.Open(500)
                dev_ct += 1
                output_ct += Convert.ToUInt16(1)
            Catch ex As PhidgetException
                If ex.ErrorCode = ErrorCode.Timeout Then
                    Logger.Log("Error opening " & ComponentName & " device not found", True)
                Else
                    Logger.Log("Error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
                End If
            End Try
            Logger.Log(" ", True)

            lineNo = 38
            ' The count is logged before the result is chosen, so the log shows it even when it is
            ' 0.
            Logger.Log("Number of devices attached on  " & CurDevice & ": " & dev_ct.ToString, True)
            lineNo = 39
            ' One open channel out of 32 is enough to count the plugin as started.
            If dev_ct > 0 Then
                lineNo = 40
                StartPlugin = True
            Else
                lineNo = 41
                StartPlugin = False
            End If
            lineNo = 42
        Catch ex As PhidgetException
            ' Each inner block handles its own PhidgetException. This Catch only sees one raised
            ' outside those 32 blocks, and ComponentName then still names the last channel tried.
            StartPlugin = False
            Logger.Log(CurDevice & " error opening device at line: " & lineNo.ToString & " " & ComponentName & ": " & ex.Message, True)
            lineNo = 43
        Catch ex As Exception
            ' A non-Phidget exception that escapes an inner block lands here. Channels opened
            ' before it stay open and remain counted in sw_ct and output_ct, while the constructor
            ' takes the False result as "no devices".
            StartPlugin = False
            Logger.Log(ex.Message & " in StartPlugin", True)
        End Try
        lineNo = 44
    End Function
    ''' <summary>
    ''' Shared by all 16 inputs. The sender identifies which input attached.
    ''' </summary>
    Private Sub DigitalInput_Attach(sender As Object, e As AttachEventArgs)
        Dim attachedDigitalInput As DigitalInput = Nothing

        Try
            ' Only the 16 inputs have this handler wired, so the cast holds for every event it
            ' receives. The Catch covers only PhidgetException, for example from reading DeviceID
            ' or DeviceSerialNumber.
            attachedDigitalInput = CType(sender, DigitalInput)

            Logger.Log(CurDevice & "  DigitalInput Attached! Device ID: " & attachedDigitalInput.DeviceID.ToString(), True)
            ' The serial is captured once, from whichever channel attaches first. Input and output
            ' handlers share this field.
            If This_PH1616_SerialNum = -1 Then
                ' The field is an Object, so the comparison above is late-bound. It matches only
                ' while the field still holds -1, so later attaches, including a re-attach after a
                ' detach, leave the captured serial unchanged.
                This_PH1616_SerialNum = attachedDigitalInput.DeviceSerialNumber
            End If
        Catch ex As PhidgetException
            Logger.Log("Error in Digital Input attach event: " & ex.Description, True)
        End Try
    End Sub
    ''' <summary>
    ''' Only logs. The counts are not lowered, and the host is not told.
    ''' </summary>
    Private Sub DigitalInput_Detach(sender As Object, e As DetachEventArgs)
        ' The sender is not read, so the message does not say which input detached.
        Logger.Log(CurDevice & "  DigitalInput Detached...", True)
    End Sub
    Private Sub DigitalInput_Error(sender As Object, e As ErrorEventArgs)
        Logger.Log(CurDevice & "  DigitalInput error: " & e.Description, False)
    End Sub
    ''' <summary>
    ''' One handler serves all 16 inputs. The channel number comes from the sender, and the state is
    ''' sent to the host as 1 or 0.
    ''' </summary>
    Private Sub DigitalInputChange(sender As Object, e As DigitalInputStateChangeEventArgs)
        Dim inputoutputdevice As DigitalInput
        Try
            ' The Catch covers every Exception. A failure in the host call is therefore logged
            ' here and not passed back into the library's event dispatch.
            inputoutputdevice = CType(sender, DigitalInput)
            'Perform some action based on the input state
            If e.State Then
                ' Channel is 0 to 15 here, and it is sent as a UShort together with the host ID
                ' for UniqueID_Enum.
                IO_Process_Switch_STDCALL(plugin_Unique_ID1616(UniqueID_Enum), Convert.ToUInt16(inputoutputdevice.Channel), 1)
            Else
                IO_Process_Switch_STDCALL(plugin_Unique_ID1616(UniqueID_Enum), Convert.ToUInt16(inputoutputdevice.Channel), 0)
            End If
        Catch ex As Exception
            Logger.Log("Error reading " & CurDevice & "  DigitalInput: " & ex.Message, False)
        End Try
    End Sub

    Private Sub DigitalOutput_Attach(ByVal sender As Object, ByVal e As AttachEventArgs)
        Dim attachedDigitalOutput As DigitalOutput = Nothing
        Try
            ' This mirrors DigitalInput_Attach and uses the same field. Whichever of the 32
            ' channels attaches first, input or output, fixes the serial used by the channels
            ' opened after it.
            attachedDigitalOutput = CType(sender, DigitalOutput)
            Logger.Log(CurDevice & "   Digital Output Attached Device ID: " & attachedDigitalOutput.DeviceID.ToString(), True)
            If This_PH1616_SerialNum = -1 Then
                This_PH1616_SerialNum = attachedDigitalOutput.DeviceSerialNumber
            End If
        Catch ex As PhidgetException
            Logger.Log("Error in " & CurDevice & "  Digital Output attach event: " & ex.Description, True)
        End Try
    End Sub
    Private Sub DigitalOutput_Detach(ByVal sender As Object, ByVal e As DetachEventArgs)
        Logger.Log(CurDevice & "  Digital Output Detached...", True)
    End Sub
    Private Sub Digitaloutput_Error(sender As Object, e As ErrorEventArgs)
        Logger.Log("Error in " & CurDevice & " Digital Output: " & e.Description, True)
    End Sub

    Private Sub SetDeviceParams()
        Dim lineNo As Short
        Try
            lineNo = 10

        Catch ex As PhidgetException
            Logger.Log("Error in " & CurDevice & " SetDeviceParams: " & ex.Description & " at line: " & lineNo.ToString, True)
        End Try
    End Sub

    ''' <summary>
    ''' A channel outside 0 to 15 does nothing. So does a request for an output that is not attached
    ''' at the time, and the caller gets no signal either way. There is no Try here, so an error
    ''' from setting State reaches the caller.
    ''' </summary>
    Public Sub SetOutputState(ByVal Channel As UShort, state As Boolean)
        ' Channel is a UShort, so a negative argument fails in the caller's conversion before this
        ' Select runs. Values of 16 and above match no Case.
        Select Case Channel
            Case 0
                ' Example: SetOutputState(4, True) reaches Case 4 and sets Output4, which
                ' StartPlugin opened on channel 4. Attached is checked rather than IsOpen, so an
                ' output that opened but whose board later detached is skipped.
                If Output0.Attached Then
                    Output0.State = state
                End If
            Case 1
                If Output1.Attached Then
                    Output1.State = state
                End If
            Case 2
                If Output2.Attached Then
                    Output2.State = state
                End If
            Case 3
                If Output3.Attached Then
                    Output3.State = state
                End If
            Case 4
                If Output4.Attached Then
                    Output4.State = state
                End If
            Case 5
                If Output5.Attached Then
                    Output5.State = state
                End If
            Case 6
                If Output6.Attached Then
                    Output6.State = state
                End If
            Case 7
                If Output7.Attached Then
                    Output7.State = state
                End If
            Case 8
                If Output8.Attached Then
                    Output8.State = state
                End If
            Case 9
                If Output9.Attached Then
                    Output9.State = state
                End If
            Case 10
                If Output10.Attached Then
                    Output10.State = state
                End If
            Case 11
                If Output11.Attached Then
                    Output11.State = state
                End If
            Case 12
                If Output12.Attached Then
                    Output12.State = state
                End If
            Case 13
                If Output13.Attached Then
                    Output13.State = state
                End If
            Case 14
                If Output14.Attached Then
                    Output14.State = state
                End If
            Case 15
                If Output15.Attached Then
                    Output15.State = state
                End If
        End Select
    End Sub

    ''' <summary>
    ''' This is the default property, so an instance can be read as board(channel). A channel
    ''' outside 0 to 15 returns False.
    ''' </summary>
    Default Public ReadOnly Property GetInputState(ByVal Channel As Integer) As Boolean
        Get
            Dim state As Boolean
            ' Channel is an Integer here, unlike the UShort in SetOutputState. Negative values are
            ' therefore accepted and go to Case Else.
            Select Case Channel
                ' Unlike SetOutputState, this does not check Attached first. Whatever reading
                ' State does on a channel that is not open reaches the caller.
                Case 0
                    ' The value is read from the library object each time. The class caches no
                    ' input state, so StateChange events and this property are independent paths
                    ' to the same channel.
                    state = Input0.State
                Case 1
                    state = Input1.State
                Case 2
                    state = Input2.State
                Case 3
                    state = Input3.State
                Case 4
                    state = Input4.State
                Case 5
                    state = Input5.State
                Case 6
                    state = Input6.State
                Case 7
                    state = Input7.State
                Case 8
                    state = Input8.State
                Case 9
                    state = Input9.State
                Case 10
                    state = Input10.State
                Case 11
                    state = Input11.State
                Case 12
                    state = Input12.State
                Case 13
                    state = Input13.State
                Case 14
                    state = Input14.State
                Case 15
                    state = Input15.State
                Case Else
                    ' An out-of-range channel returns False, the same value as an input that is
                    ' off, so the result alone cannot tell the two apart.
                    state = False
            End Select
            Return state
        End Get
    End Property
    ''' <summary>
    ''' Closes inputs first, then outputs, each channel that is open, also one whose board has since
    ''' detached. There is no Try, so a Close that throws stops the sequence, and the channels after
    ''' it are not closed.
    ''' </summary>
    Public Sub CloseDevices()
        ' The IsOpen check skips channels that never opened.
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
        If Input8.IsOpen Then
            Input8.Close()
        End If
        If Input9.IsOpen Then
            Input9.Close()
        End If
        If Input10.IsOpen Then
            Input10.Close()
        End If
        If Input11.IsOpen Then
            Input11.Close()
        End If
        If Input12.IsOpen Then
            Input12.Close()
        End If
        If Input13.IsOpen Then
            Input13.Close()
        End If
        If Input14.IsOpen Then
            Input14.Close()
        End If
        If Input15.IsOpen Then
            Input15.Close()
        End If
        ' Outputs are closed only after all 16 inputs. The handlers added in the constructor are
        ' not removed, and the 32 objects stay assigned, so the instance keeps its channel objects
        ' after closing.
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
        If Output8.IsOpen Then
            Output8.Close()
        End If
        If Output9.IsOpen Then
            Output9.Close()
        End If
        If Output10.IsOpen Then
            Output10.Close()
        End If
        If Output11.IsOpen Then
            Output11.Close()
        End If
        If Output12.IsOpen Then
            Output12.Close()
        End If
        If Output13.IsOpen Then
            Output13.Close()
        End If
        If Output14.IsOpen Then
            Output14.Close()
        End If
        If Output15.IsOpen Then
            Output15.Close()
        End If
    End Sub
End Class
