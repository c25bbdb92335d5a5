Imports Phidget22
Imports Phidget22.Events
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' Entry points called by the host IO framework. All state is Shared, so there is one set of cards
''' per process, and Initialize resets the arrays and lists before reuse.
''' </summary>
Public Class ClassMain

    'Phidgets manager
    Private Shared WithEvents PH_Manager As Phidget22.Manager

    ''' <summary>
    ''' Card objects are indexed in step with the matching DevicesToUse list and the Declarations ID
    ''' arrays.
    ''' </summary>
    Private Shared PH888() As ClassPH888
    Private Shared PH1616() As ClassPH1616
    Private Shared PH004() As ClassPH004
    Private Shared PHServo() As ClassServo
    Private Shared PHLED64() As ClassPH_LED64
    Private Shared PHServoAdvanced8() As ClassServo8Advanced


    'Phidgets detected and connected - These devices need to be added to the SA IO system
    Private Shared DeviceList As New List(Of DeviceData)

    'Supported Devices from config file - Serial numbers listed in .cfg file will be attached
    Private Shared DevicesToUse888 As New List(Of Integer)
    Private Shared DevicesToUse1616 As New List(Of Integer)
    Private Shared DevicesToUse004 As New List(Of Integer)
    Private Shared DevicesToUseServo As New List(Of Integer)
    Private Shared DevicesToUseLED64 As New List(Of Integer)
    Private Shared DevicesToUseServoAdvanced8 As New List(Of Integer)
    ''' <summary>
    ''' Counts of cards accepted in the current discovery pass. Each count is also the next free
    ''' array index.
    ''' </summary>
    Private Shared NumOf888s As Short = 0
    Private Shared NumOf1616s As Short = 0
    Private Shared NumOf004s As Short = 0
    Private Shared NumOfServos As Short = 0
    Private Shared NumOfLED64s As Short = 0
    Private Shared NumOfServosAdvanced8 As Short = 0

    ''' <summary>
    ''' Names only. Used to test whether a section exists before reading it.
    ''' </summary>
    Private Shared IniSectionList As New List(Of String)     'List of [SECTIONS] in the .cfg, used to avoid duplicating

    ''' <summary>
    ''' The single in-memory copy of the cfg. Finalize and the rescan trigger save it back to the
    ''' same path.
    ''' </summary>
    Private Shared MainIni As New IniFile       'Holds the PhidgetsIO.cfg file in memory

    Private Shared OnceThrough As Boolean = False





    ''' <summary>
    ''' Called once by the host at start. The order is: reset state, read settings, create the
    ''' manager, enable discovery, open, wait, then discover.
    ''' </summary>
    Public Shared Sub SYSBoardController_Initialize()

        'This sub gets called once at the beginning and will setup the SA IO Plugin

        Dim DebugFile As String
        Dim CfgFile As String


        ' The numbers are reused inside the cfg block (1 to 7) with a different meaning from the
        ' outer steps, so a logged value of 5 can mean either place. The outer Catch reports
        ' whichever value was set last.
        Dim ErrorLocation As Integer = 0

        Try

            'Clear out any existing data from our previous run
            DevicesToUse888.Clear()
            DevicesToUse1616.Clear()
            DevicesToUse004.Clear()
            DevicesToUseServo.Clear()
            DevicesToUseLED64.Clear()
            DevicesToUseServoAdvanced8.Clear()
            DeviceList.Clear()
            IniSectionList.Clear()

            ' After this, every ID and serial array has one slot holding 0 and is never empty.
            ' With no cards of a type, an IO_unique_id of 0 still matches index 0 in the lookups
            ' below.
            ReDim Declarations.PH888_SerialNum(0)                       'Using arrays instead of lists for IDs. 0-based.
            ReDim Declarations.PH1616_SerialNum(0)
            ReDim Declarations.PH004_SerialNum(0)
            ReDim Declarations.PHServo_SerialNum(0)
            ReDim Declarations.PHLEd64_SerialNum(0)
            ReDim Declarations.PHServoAdvanced8_SerialNum(0)

            ReDim PH888(0)
            ReDim PH1616(0)
            ReDim PH004(0)
            ReDim PHServo(0)
            ReDim PHLED64(0)
            ReDim PHServoAdvanced8(0)

            ReDim Declarations.plugin_Unique_ID888(0)
            ReDim Declarations.plugin_Unique_ID1616(0)
            ReDim Declarations.plugin_Unique_ID004(0)
            ReDim Declarations.plugin_Unique_IDservo(0)
            ReDim Declarations.plugin_Unique_IDLED64(0)
            ReDim Declarations.plugin_Unique_IDservoAdvanced8(0)

            ErrorLocation = 1

            Dim PluginFolder As String = My.Application.Info.DirectoryPath & "\PhidgetsIO"
            DebugFile = PluginFolder & "\PhidgetsIO_Debug.log"
            CfgFile = PluginFolder & "\PhidgetsIO.cfg"

            Dim RemoteNetDiscovery As Boolean = False

            ErrorLocation = 2


            'Create a PhidgetsIO folder in the SA\plugins folder if one doesn't already exist.
            Try
                System.IO.Directory.CreateDirectory(PluginFolder)
            Catch ex1 As Exception
                ' Initialization carries on after this message, and the cfg load below then
                ' reports its own error.
                MsgBox("Error creating PhidgetsIO folder: " & ex1.Message & vbNewLine & " PhidgetsIO Plugin exiting")
            End Try


            ErrorLocation = 3

            'Get the INI file data loaded into memory
            ErrorLocation = 5


            Try
                ' This is set before any Phidget object is created in this run. Only
                ' PhidgetException is caught in these inner blocks; any other exception goes to
                ' the outer Catch and skips the remaining steps.
                Phidget.InvokeEventCallbacks = True
            Catch ex As PhidgetException
                Dim InnerEx As String = ""
                If Not IsNothing(ex.InnerException) Then InnerEx = ex.InnerException.Message
                MsgBox("Error while calling InvokeEventCallbacks=True: " & ex.Message & " InnerException: " & InnerEx)
            End Try

            ErrorLocation = 6

            Try
                ' Assigning the WithEvents field hooks manager_Attach and manager_Detach to this
                ' instance, so it must happen before Open().
                PH_Manager = New Phidget22.Manager
            Catch ex As PhidgetException
                Dim InnerEx As String = ""
                If Not IsNothing(ex.InnerException) Then InnerEx = ex.InnerException.Message
                MsgBox("Error in PH_Manager = New Phidget22.Manager(): " & ex.Message & " InnerException: " & InnerEx)
            End Try

            ErrorLocation = 7

            Try
                If System.IO.File.Exists(CfgFile) Then
                    'file exists, load it
                    ErrorLocation = 1
                    MainIni.Load(CfgFile)
                Else
                    'file doesn't exist, create one with # = "" for each line
                    ErrorLocation = 2
                    ' Defaults are written straight to disk, then the pause and DoEvents sit
                    ' between that write and reading the file back into MainIni.
                    Application.DoEvents()
                    writeINI(CfgFile, "Settings", "PERFORM_REMOTE_DISCOVERY", "0")
                    writeINI(CfgFile, "Settings", "IS_REMOTE_DEVICE", "0")
                    writeINI(CfgFile, "Settings", "LOGGING_ON_THIS_RUN", "0")
                    writeINI(CfgFile, "Settings", "Enable_Detection_Next_Run", "1")
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(250)
                    ErrorLocation = 3
                    MainIni.Load(CfgFile)
                End If
                ErrorLocation = 4

                'Save a list of all [SECTIONS] that exist in the CFG file 
                For Each section In MainIni.Sections
                    ' A section with an empty name, such as keys before any header, is not
                    ' recorded.
                    If section.Name <> String.Empty Then
                        IniSectionList.Add(section.Name)
                    End If
                Next


                'Load server discovery value
                If IniSectionList.Contains("SETTINGS") Then
                    ErrorLocation = 5
                    Dim strPERFORM_REMOTE_DISCOVERY As String = MainIni.GetKeyValue("SETTINGS", "PERFORM_REMOTE_DISCOVERY")
                    If String.IsNullOrEmpty(strPERFORM_REMOTE_DISCOVERY) Then
                        RemoteNetDiscovery = False
                        MainIni.AddSection("SETTINGS").AddKey("PERFORM_REMOTE_DISCOVERY").Value = "0"
                    Else
                        ' CBool accepts numeric text, so "0" gives False and any other number
                        ' gives True. Text that is neither a number nor True/False throws, and the
                        ' Catch below then skips the remaining settings and the save.
                        RemoteNetDiscovery = CBool(strPERFORM_REMOTE_DISCOVERY)
                    End If
                    'True = device will attach all discovered remote devices and net Phidgets.
                    'False = device will not attach to any remote network devices.
                    '(setting to true doesn't seem to cause problems when set to false, they aren't discovered)


                    ErrorLocation = 51
                    Dim strIS_REMOTE_DEVICE As String = MainIni.GetKeyValue("SETTINGS", "IS_REMOTE_DEVICE")
                    If String.IsNullOrEmpty(strIS_REMOTE_DEVICE) Then
                        Vars.IsRemote = False
                        MainIni.AddSection("SETTINGS").AddKey("IS_REMOTE_DEVICE").Value = "0"
                    Else
                        Vars.IsRemote = CBool(strIS_REMOTE_DEVICE)
                    End If

                    'Load logging setting
                    ErrorLocation = 52
                    Dim strLOGGING_ON_THIS_RUN As String = MainIni.GetKeyValue("SETTINGS", "LOGGING_ON_THIS_RUN")
                    If String.IsNullOrEmpty(strLOGGING_ON_THIS_RUN) Then
                        Utility.LoggingOn = False
                        MainIni.AddSection("SETTINGS").AddKey("LOGGING_ON_THIS_RUN").Value = "0"
                    Else
                        Utility.LoggingOn = CBool(strLOGGING_ON_THIS_RUN)
                    End If

                    'Load device detection setting
                    ErrorLocation = 53
                    Dim strEnable_Detection_Next_Run As String = MainIni.GetKeyValue("SETTINGS", "Enable_Detection_Next_Run")
                    If String.IsNullOrEmpty(strEnable_Detection_Next_Run) Then
                        Utility.AllowDetect888 = True
                        MainIni.AddSection("SETTINGS").AddKey("Enable_Detection_Next_Run").Value = "1"
                    Else
                        ' The string goes through the same implicit Boolean conversion as CBool
                        ' above, with the same rules for "0", other numbers and bad text.
                        Utility.AllowDetect888 = strEnable_Detection_Next_Run
                    End If
                    ' One cfg key controls detection for all six card types: the first flag is
                    ' copied down the chain to the rest.
                    Utility.AllowDetect1616 = Utility.AllowDetect888
                    Utility.AllowDetectServo = Utility.AllowDetect1616
                    Utility.AllowDetect004 = Utility.AllowDetectServo
                    Utility.AllowDetect_LED64 = Utility.AllowDetect004
                    Utility.AllowDetectServoAdvanced8 = Utility.AllowDetect_LED64


                Else    'Settings section isn't in the INI file, add it and provide a value = string.empty
                    ' A missing section gets the same defaults as a new file, with detection on
                    ' for every card type.
                    ErrorLocation = 6
                    MainIni.AddSection("SETTINGS").AddKey("PERFORM_REMOTE_DISCOVERY").Value = "0"
                    MainIni.AddSection("SETTINGS").AddKey("IS_REMOTE_DEVICE").Value = "0"
                    MainIni.AddSection("SETTINGS").AddKey("Enable_Detection_Next_Run").Value = "1"
                    MainIni.AddSection("SETTINGS").AddKey("LOGGING_ON_THIS_RUN").Value = "0"
                    RemoteNetDiscovery = False
                    Utility.LoggingOn = False
                    Vars.IsRemote = False
                    Utility.AllowDetect888 = True
                    Utility.AllowDetect1616 = True
                    Utility.AllowDetect004 = True
                    Utility.AllowDetectServo = True
                    Utility.AllowDetect_LED64 = True
                    Utility.AllowDetectServoAdvanced8 = True

                End If

                ErrorLocation = 7
                'save the cfg file now that we've added our sections
                MainIni.Save(My.Application.Info.DirectoryPath & "\PhidgetsIO\" & "PhidgetsIO.cfg")

            Catch ex As Exception
                ' Any cfg error is shown and then initialization continues with whatever settings
                ' were already assigned.
                MsgBox("Error loading CFG file at location " & ErrorLocation.ToString & ": " & ex.Message)
            End Try

            Logger.CopyAndDeleteCurrentLog()


            ErrorLocation = 8

            Try
                ' Discovery is turned on before PH_Manager.Open() below, so remote devices can be
                ' reported during the pause that follows.
                If RemoteNetDiscovery = True Then
                    'Check for the Bonjour print server service because 
                    'Discovery will not work without it installed.

                    'Detect remote network devices
                    Phidget22.Net.EnableServerDiscovery(ServerType.DeviceRemote)
                End If
            Catch ex As PhidgetException
                Dim InnerEx As String = ""
                If Not IsNothing(ex.InnerException) Then InnerEx = ex.InnerException.Message
                MsgBox("Error during Net.EnableServerDiscovery(ServerType.DeviceRemote): " & ex.Message & " InnerException: " & InnerEx & "  Suggestion: Please check that Bonjour is installed!")
            End Try


            ErrorLocation = 9

            ErrorLocation = 10

            Try
                ' The Attach handler is already wired through WithEvents, so opening the manager
                ' reports devices into DeviceList from here on.
                PH_Manager.Open()
            Catch ex As PhidgetException
                Dim InnerEx As String = ""
                If Not IsNothing(ex.InnerException) Then InnerEx = ex.InnerException.Message
                MsgBox("Error during PH_Manager.Open(): " & ex.Message & " InnerException: " & InnerEx)
            End Try


            ' Blocks the calling thread so the Attach handler has time to fill DeviceList before
            ' DeviceDiscovery reads it. Devices that report after this pause are not offered this
            ' run.
            Threading.Thread.Sleep(1500)  'Pause to allow it to detect remote devices

            ErrorLocation = 11

            'Check for Phidgets connected and add any serial numbers found
            'That aren't in the .cfg file
            Try
                ' Exceptions other than PhidgetException are caught inside DeviceDiscovery itself.
                DeviceDiscovery()
            Catch ex As PhidgetException
                Dim InnerEx As String = ""
                If Not IsNothing(ex.InnerException) Then InnerEx = ex.InnerException.Message
                MsgBox("Error during DeviceDiscovery(): " & ex.Message & " InnerException: " & InnerEx)
            End Try

            Logger.Log("")

            ' Reached only when every step above ran without an exception reaching the outer
            ' Catch.
            OnceThrough = True

        Catch ex As Exception
            Logger.Log("PhidgetsIO Initialization ERROR at number " & ErrorLocation.ToString & ": " & ex.Message, True)
            Call Declarations.IO_Log_STDCALL(IO_LOG_LEVEL.MSG_ERROR, "PhidgetsIO INIT: SEE LOG")
        End Try

    End Sub



    ''' <summary>
    ''' With detection on, the user confirms each new board and the cfg sections are rebuilt from
    ''' the answers. With it off, only the serials listed in the cfg are loaded. In both cases card
    ''' objects are then created from the DevicesToUse lists.
    ''' </summary>
    Public Shared Sub DeviceDiscovery()

        '****
        'Device Discovery: Triggered by the PH_Manager object finding a Phidget device using PH_Manager.Attach
        '1) Does a device detection from scratch, adds all from hardware to the cfg file
        '2) If Enable_Detection_next_run is set to "0" in the cfg file, then only the cards in the cfg are loaded and turned into IO objects.
        '3) Use MessageBox.Show() for now to allow user to override this and force a rescan. 
        '****

        Dim IOCardSerialNumbers888() As Integer
        Dim IOCardSerialNumbers1616() As Integer
        Dim IOCardSerialNumbers004() As Integer
        Dim IOCardSerialNumbersServo() As Integer
        Dim IOCardSerialNumbersLED64() As Integer
        Dim IOCardSerialNumbersServoAdvanced8() As Integer

        Try

            'Dimension the local serial number array that is used to hold the hardware objects
            ReDim IOCardSerialNumbers888(0)
            ReDim IOCardSerialNumbers1616(0)
            ReDim IOCardSerialNumbers004(0)
            ReDim IOCardSerialNumbersServo(0)
            ReDim IOCardSerialNumbersLED64(0)
            ReDim IOCardSerialNumbersServoAdvanced8(0)


            'Fresh rescan: Check for all connected Phidget devices, ask user if they want to 
            'add them, and if they answer yes, add the serial number to the .cfg file


            ' 888 Serial numbers
            If Utility.AllowDetect888 = True Then
                ' Setting the next-run flag to "0" here means later starts load from the cfg. The
                ' change is written to disk only by the MainIni.Save calls after the device loop.
                ReDim IOCardSerialNumbers888(0)
                NumOf888s = 0
                'Update detection enabled/disable key in the cfg file
                MainIni.SetKeyValue("SETTINGS", "Enable_Detection_Next_Run", "0")   'Set to 0 so on the next run we know we've done the intial scan.
                ' A rescan removes the whole section and re-adds only the boards accepted in this
                ' pass, so boards not attached now drop out of the cfg.
                MainIni.RemoveSection("888_SERIAL_NUMBERS")             'remove and recreate with all serial numbers/remotes
                DevicesToUse888.Clear()
            Else
                ' In this branch the local serial array stays at its single slot, because the
                ' prompting loop below is skipped when detection is off for this type.
                ReDim IOCardSerialNumbers888(0)
                NumOf888s = 0
                Load888sFromIni()
            End If


            ' 1616 Serial numbers
            If Utility.AllowDetect1616 = True Then
                ReDim IOCardSerialNumbers1616(0)
                NumOf1616s = 0
                MainIni.SetKeyValue("SETTINGS", "Enable_Detection_Next_Run", "0")   'Set to 0 so on the next run we know we've done the intial scan.
                MainIni.RemoveSection("1616_SERIAL_NUMBERS")
                DevicesToUse1616.Clear()
            Else
                ReDim IOCardSerialNumbers1616(0)
                NumOf1616s = 0
                Load1616sFromIni()
            End If


            ' 004 Serial numbers
            If Utility.AllowDetect004 = True Then
                ReDim IOCardSerialNumbers004(0)
                NumOf004s = 0
                MainIni.SetKeyValue("SETTINGS", "Enable_Detection_Next_Run", "0")   'Set to 0 so on the next run we know we've done the intial scan.
                MainIni.RemoveSection("0/0/4_SERIAL_NUMBERS")
                DevicesToUse004.Clear()
            Else
                ReDim IOCardSerialNumbers004(0)
                NumOf004s = 0
                Load004sFromIni()
            End If


            'Servo Serial numbers
            If Utility.AllowDetectServo = True Then
                ReDim IOCardSerialNumbersServo(0)
                NumOfServos = 0
                MainIni.SetKeyValue("SETTINGS", "Enable_Detection_Next_Run", "0")   'Set to 0 so on the next run we know we've done the intial scan.
                MainIni.RemoveSection("SERVO_SERIAL_NUMBERS")
                DevicesToUseServo.Clear()
            Else
                ReDim IOCardSerialNumbersServo(0)
                NumOfServos = 0
                LoadServosFromIni()
            End If

            'LED64 Serial numbers
            If Utility.AllowDetect_LED64 = True Then
                ReDim IOCardSerialNumbersLED64(0)
                NumOfLED64s = 0
                MainIni.SetKeyValue("SETTINGS", "Enable_Detection_Next_Run", "0")   'Set to 0 so on the next run we know we've done the intial scan.
                MainIni.RemoveSection("LED64_SERIAL_NUMBERS")
                DevicesToUseLED64.Clear()
            Else
                ReDim IOCardSerialNumbersLED64(0)
                NumOfLED64s = 0
                LoadLED64ssFromIni()
            End If

            'ServoAdvanced8 Serial numbers
            If Utility.AllowDetectServoAdvanced8 = True Then
                ReDim IOCardSerialNumbersServoAdvanced8(0)
                NumOfServosAdvanced8 = 0
                MainIni.SetKeyValue("SETTINGS", "Enable_Detection_Next_Run", "0")   'Set to 0 so on the next run we know we've done the intial scan.
                MainIni.RemoveSection("SERVOADVANCED8_SERIAL_NUMBERS")
                DevicesToUseServoAdvanced8.Clear()
            Else
                ReDim IOCardSerialNumbersServoAdvanced8(0)
                NumOfServosAdvanced8 = 0
                LoadServosAdvanced8FromIni()
            End If


            ' When detection is on, the lists were just cleared, so this depends on DeviceList.
            ' When it is off, it depends on what the Load...FromIni calls read.
            If DeviceList.Count > 0 Or DevicesToUse888.Count > 0 Or DevicesToUse1616.Count > 0 Or DevicesToUse004.Count > 0 Or DevicesToUseServo.Count > 0 Or DevicesToUseLED64.Count > 0 Or DevicesToUseServoAdvanced8.Count > 0 Then
                'For Each device found using the attach event above, make sure we add it to the .cfg file.
                ' A copy is walked, because channels that attach while a dialog is shown are added to
                ' DeviceList; they are not offered this run.
                For Each device In DeviceList.ToArray()

                    ' Each device entry is tested against every enabled card type in turn. A
                    ' device whose ID matches none of them is ignored.
                    If Utility.AllowDetect888 = True Then
                        Dim MsgBoxTitle888 As String = "PHIDGETS 8/8/8 CARD DETECTED!"
                        If device.DeviceID = DeviceID.PN_1010_1013_1018_1019 Then
                            ' The array starts with one spare 0 slot, so Contains only compares
                            ' against serials already accepted or parked in the spare slot during
                            ' this pass.
                            If Not IOCardSerialNumbers888.Contains(device.DeviceSerialNumber) Then
                                'Device is not in the ini file, and must be add
                                Dim result1 As DialogResult = MessageBox.Show("Would you like to add 8/8/8 serial number " & device.DeviceSerialNumber.ToString & " to PhidgetsIO plugin?", MsgBoxTitle888, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                                If (result1 = DialogResult.Yes) Then
                                    ' IOCardSerialNumbers888 always holds NumOf888s + 1 slots, and
                                    ' the last one is spare. The count is both the number accepted
                                    ' so far and the index the next serial goes to.
                                    ' Declarations.PH888_SerialNum is grown to that index just
                                    ' before writing to it.
                                    ReDim Preserve Declarations.PH888_SerialNum(NumOf888s)
                                    'Add the serial number to the IOcardserial array
                                    IOCardSerialNumbers888(NumOf888s) = device.DeviceSerialNumber
                                    'Add the serial number to our main list of detected devices
                                    DevicesToUse888.Add(device.DeviceSerialNumber)

                                    'Add the PH_IO 1.0 SerialNumber array
                                    Declarations.PH888_SerialNum(NumOf888s) = device.DeviceSerialNumber
                                    ' Keys in the cfg section are 1-based while the arrays are
                                    ' 0-based. For example, with NumOf888s = 2 the third accepted
                                    ' board is stored at index 2 under key "3", then the count
                                    ' becomes 3 and the local array grows to 4 slots.
                                    MainIni.AddSection("888_SERIAL_NUMBERS").AddKey((NumOf888s + 1).ToString).Value = device.DeviceSerialNumber.ToString
                                    Logger.Log((NumOf888s + 1).ToString & " 8/8/8 controllers found. Serial number: " & device.DeviceSerialNumber.ToString, True)
                                    NumOf888s += 1
                                    ReDim Preserve IOCardSerialNumbers888(NumOf888s)
                                Else
                                    ' A declined serial is written into the spare last slot
                                    ' without advancing the count. Further channels of that board
                                    ' then fail the Contains check and are not asked about again.
                                    ' The next accepted board overwrites this slot.
                                    IOCardSerialNumbers888(NumOf888s) = device.DeviceSerialNumber
                                End If
                            End If
                        End If
                    End If


                    If Utility.AllowDetect1616 = True Then
                        Dim MsgBoxTitle1616 As String = "PHIDGETS 0/16/16 CARD DETECTED!"
                        If device.DeviceID = DeviceID.PN_1012 Then
                            If Not IOCardSerialNumbers1616.Contains(device.DeviceSerialNumber) Then
                                'Device is not in the ini file, and must be add
                                Dim result1 As DialogResult = MessageBox.Show("Would you like to add 0/16/16 serial number " & device.DeviceSerialNumber.ToString & " to PhidgetsIO plugin?", MsgBoxTitle1616, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                                If (result1 = DialogResult.Yes) Then
                                    ReDim Preserve Declarations.PH1616_SerialNum(NumOf1616s)
                                    'Add the serial number to the IOcardserial array
                                    IOCardSerialNumbers1616(NumOf1616s) = device.DeviceSerialNumber
                                    'Add the serial number to our main list of detected devices
                                    DevicesToUse1616.Add(device.DeviceSerialNumber)

                                    'Add the PH_IO 1.0 SerialNumber array
                                    Declarations.PH1616_SerialNum(NumOf1616s) = device.DeviceSerialNumber
                                    MainIni.AddSection("1616_SERIAL_NUMBERS").AddKey((NumOf1616s + 1).ToString).Value = device.DeviceSerialNumber.ToString
                                    Logger.Log((NumOf1616s + 1).ToString & " 0/16/16 controllers found. Serial number: " & device.DeviceSerialNumber.ToString, True)
                                    NumOf1616s += 1
                                    ReDim Preserve IOCardSerialNumbers1616(NumOf1616s)
                                Else
                                    IOCardSerialNumbers1616(NumOf1616s) = device.DeviceSerialNumber
                                End If
                            End If
                        End If
                    End If


                    If Utility.AllowDetect004 = True Then
                        Dim MsgBoxTitle004 As String = "PHIDGETS 0/0/4 CARD DETECTED!"
                        If device.DeviceID = DeviceID.PN_1014 Then
                            If Not IOCardSerialNumbers004.Contains(device.DeviceSerialNumber) Then
                                'Device is not in the ini file, and must be add
                                Dim result1 As DialogResult = MessageBox.Show("Would you like to add 0/0/4 serial number " & device.DeviceSerialNumber.ToString & " to PhidgetsIO plugin?", MsgBoxTitle004, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                                If (result1 = DialogResult.Yes) Then
                                    ReDim Preserve Declarations.PH004_SerialNum(NumOf004s)
                                    'Add the serial number to the IOcardserial array
                                    IOCardSerialNumbers004(NumOf004s) = device.DeviceSerialNumber
                                    'Add the serial number to our main list of detected devices
                                    DevicesToUse004.Add(device.DeviceSerialNumber)

                                    'Add the PH_IO 1.0 SerialNumber array
                                    Declarations.PH004_SerialNum(NumOf004s) = device.DeviceSerialNumber
                                    MainIni.AddSection("0/0/4_SERIAL_NUMBERS").AddKey((NumOf004s + 1).ToString).Value = device.DeviceSerialNumber.ToString
                                    Logger.Log((NumOf004s + 1).ToString & " 0/0/4 controllers found. Serial number: " & device.DeviceSerialNumber.ToString, True)
                                    NumOf004s += 1
                                    ReDim Preserve IOCardSerialNumbers004(NumOf004s)
                                Else
                                    IOCardSerialNumbers004(NumOf004s) = device.DeviceSerialNumber
                                End If
                            End If
                        End If
                    End If


                    If Utility.AllowDetectServo = True Then
                        'Servo Card detect:
                        Dim MsgBoxTitleServo As String = "PHIDGETS SERVO CARD DETECTED!"
                        If device.DeviceID = DeviceID.PN_1066 Then
                            If Not IOCardSerialNumbersServo.Contains(device.DeviceSerialNumber) Then
                                'Device is not in the ini file, and must be add
                                Dim result1 As DialogResult = MessageBox.Show("Would you like to add servo card serial number " & device.DeviceSerialNumber.ToString & " to PhidgetsIO plugin?", MsgBoxTitleServo, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                                If (result1 = DialogResult.Yes) Then
                                    ReDim Preserve Declarations.PHServo_SerialNum(NumOfServos)
                                    'Add the serial number to the IOcardserial array
                                    IOCardSerialNumbersServo(NumOfServos) = device.DeviceSerialNumber
                                    'Add the serial number to our main list of detected devices
                                    DevicesToUseServo.Add(device.DeviceSerialNumber)

                                    'Add the PH_IO 1.0 SerialNumber array
                                    Declarations.PHServo_SerialNum(NumOfServos) = device.DeviceSerialNumber
                                    MainIni.AddSection("SERVO_SERIAL_NUMBERS").AddKey((NumOfServos + 1).ToString).Value = device.DeviceSerialNumber.ToString
                                    Logger.Log((NumOfServos + 1).ToString & " servo controllers found. Serial number: " & device.DeviceSerialNumber.ToString, True)
                                    NumOfServos += 1
                                    ReDim Preserve IOCardSerialNumbersServo(NumOfServos)
                                Else
                                    IOCardSerialNumbersServo(NumOfServos) = device.DeviceSerialNumber
                                End If
                            End If
                        End If
                    End If


                    If Utility.AllowDetect_LED64 = True Then
                        'LED64 Card detect:
                        Dim MsgBoxTitleLED64 As String = "PHIDGETS LED64 CARD DETECTED!"
                        ' Any of these three device IDs is handled as an LED64 card.
                        If device.DeviceID = DeviceID.PN_1030 Or device.DeviceID = DeviceID.PN_1031 Or device.DeviceID = DeviceID.PN_1032 Then
                            If Not IOCardSerialNumbersLED64.Contains(device.DeviceSerialNumber) Then
                                'Device is not in the ini file, and must be add
                                Dim result1 As DialogResult = MessageBox.Show("Would you like to add LED64 serial number " & device.DeviceSerialNumber.ToString & " to PhidgetsIO plugin?", MsgBoxTitleLED64, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                                If (result1 = DialogResult.Yes) Then
                                    ReDim Preserve Declarations.PHLEd64_SerialNum(NumOfLED64s)
                                    'Add the serial number to the IOcardserial array
                                    IOCardSerialNumbersLED64(NumOfLED64s) = device.DeviceSerialNumber
                                    'Add the serial number to our main list of detected devices
                                    DevicesToUseLED64.Add(device.DeviceSerialNumber)

                                    'Add the PH_IO 1.0 SerialNumber array
                                    Declarations.PHLEd64_SerialNum(NumOfLED64s) = device.DeviceSerialNumber
                                    MainIni.AddSection("LED64_SERIAL_NUMBERS").AddKey((NumOfLED64s + 1).ToString).Value = device.DeviceSerialNumber.ToString
                                    Logger.Log((NumOfLED64s + 1).ToString & " LED64 controllers found. Serial number: " & device.DeviceSerialNumber.ToString, True)
                                    NumOfLED64s += 1
                                    ReDim Preserve IOCardSerialNumbersLED64(NumOfLED64s)
                                Else
                                    IOCardSerialNumbersLED64(NumOfLED64s) = device.DeviceSerialNumber
                                End If
                            End If
                        End If
                    End If


                    If Utility.AllowDetectServoAdvanced8 = True Then
                        'Servo Card detect:
                        Dim MsgBoxTitleServoAdvanced8 As String = "PHIDGETS SERVOADVANCED8 CARD DETECTED!"
                        ' Either of these device IDs is handled as a ServoAdvanced8 card.
                        If device.DeviceID = DeviceID.PN_1061 Or device.DeviceID = DeviceID.RCC1000 Then
                            If Not IOCardSerialNumbersServoAdvanced8.Contains(device.DeviceSerialNumber) Then
                                'Device is not in the ini file, and must be add
                                Dim result1 As DialogResult = MessageBox.Show("Would you like to add servoAdvanced8 card serial number " & device.DeviceSerialNumber.ToString & " to PhidgetsIO plugin?", MsgBoxTitleServoAdvanced8, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                                If (result1 = DialogResult.Yes) Then
                                    ReDim Preserve Declarations.PHServoAdvanced8_SerialNum(NumOfServosAdvanced8)
                                    'Add the serial number to the IOcardserial array
                                    IOCardSerialNumbersServoAdvanced8(NumOfServosAdvanced8) = device.DeviceSerialNumber
                                    'Add the serial number to our main list of detected devices
                                    DevicesToUseServoAdvanced8.Add(device.DeviceSerialNumber)

                                    'Add the PH_IO 1.0 SerialNumber array
                                    Declarations.PHServoAdvanced8_SerialNum(NumOfServosAdvanced8) = device.DeviceSerialNumber
                                    MainIni.AddSection("SERVOADVANCED8_SERIAL_NUMBERS").AddKey((NumOfServosAdvanced8 + 1).ToString).Value = device.DeviceSerialNumber.ToString
                                    Logger.Log((NumOfServosAdvanced8 + 1).ToString & " servoAdvanced8 controllers found. Serial number: " & device.DeviceSerialNumber.ToString, True)
                                    NumOfServosAdvanced8 += 1
                                    ReDim Preserve IOCardSerialNumbersServoAdvanced8(NumOfServosAdvanced8)
                                Else
                                    IOCardSerialNumbersServoAdvanced8(NumOfServosAdvanced8) = device.DeviceSerialNumber
                                End If
                            End If
                        End If
                        'End of ServoAdvanced8 card detect
                    End If


                Next

                'Save our updates		
                MainIni.Save(My.Application.Info.DirectoryPath & "\PhidgetsIO\" & "PhidgetsIO.cfg")


                ' Add the hardware to the IO card array
                ' Add the PH_IO 1.01 serial number array
                ' Load both arrays with the correct serial numbers to map from one system to another


                'Create new PhidgetsIO card objects from our dynamically created serial number list or
                'from the pre-existing cfg list
                If DevicesToUse888.Count > 0 Then
                    ' Index f must line up across PH888, plugin_Unique_ID888 and DevicesToUse888,
                    ' because the Output and Input lookups find a card by the position of its ID.
                    ' Each ID slot is reset to 0 before it is handed to the card constructor.
                    For f As Integer = 0 To DevicesToUse888.Count - 1
                        ReDim Preserve PH888(f)
                        ReDim Preserve Declarations.plugin_Unique_ID888(f)
                        Declarations.plugin_Unique_ID888(f) = 0
                        ' No card object is created for -1, so PH888(f) stays Nothing while its ID
                        ' slot still exists.
                        If DevicesToUse888(f) <> -1 Then
                            'DevicesToUse(f) can equal -1 if it's a remote card (That has been manually added to the cfg file)
                            PH888(f) = New ClassPH888("PH888_" & (f + 1).ToString, Declarations.plugin_Unique_ID888(f), f, DevicesToUse888(f), IsRemote)
                        End If
                    Next
                    ' This is set as soon as the list has entries, even when every entry is -1 and
                    ' no card object was made.
                    PluginAlive = True
                End If

                If DevicesToUse1616.Count > 0 Then
                    For f As Integer = 0 To DevicesToUse1616.Count - 1
                        ReDim Preserve PH1616(f)
                        ReDim Preserve Declarations.plugin_Unique_ID1616(f)
                        Declarations.plugin_Unique_ID1616(f) = 0
                        If DevicesToUse1616(f) <> -1 Then
                            PH1616(f) = New ClassPH1616("PH1616_" & (f + 1).ToString, Declarations.plugin_Unique_ID1616(f), f, DevicesToUse1616(f), IsRemote)
                        End If
                    Next
                    PluginAlive = True
                End If

                If DevicesToUse004.Count > 0 Then
                    For f As Integer = 0 To DevicesToUse004.Count - 1
                        ReDim Preserve PH004(f)
                        ReDim Preserve Declarations.plugin_Unique_ID004(f)
                        Declarations.plugin_Unique_ID004(f) = 0
                        If DevicesToUse004(f) <> -1 Then
                            PH004(f) = New ClassPH004("PH004_" & (f + 1).ToString, Declarations.plugin_Unique_ID004(f), f, DevicesToUse004(f), IsRemote)
                        End If
                    Next
                    PluginAlive = True
                End If

                If DevicesToUseServo.Count > 0 Then
                    For f As Integer = 0 To DevicesToUseServo.Count - 1
                        ReDim Preserve PHServo(f)
                        ReDim Preserve Declarations.plugin_Unique_IDservo(f)
                        Declarations.plugin_Unique_IDservo(f) = 0
                        If DevicesToUseServo(f) <> -1 Then
                            PHServo(f) = New ClassServo("PHServo_" & (f + 1).ToString, Declarations.plugin_Unique_IDservo(f), f, DevicesToUseServo(f), IsRemote)
                        End If
                    Next
                    PluginAlive = True
                End If

                If DevicesToUseLED64.Count > 0 Then
                    For f As Integer = 0 To DevicesToUseLED64.Count - 1
                        ReDim Preserve PHLED64(f)
                        ReDim Preserve Declarations.plugin_Unique_IDLED64(f)
                        Declarations.plugin_Unique_IDLED64(f) = 0
                        If DevicesToUseLED64(f) <> -1 Then
                            PHLED64(f) = New ClassPH_LED64("PHLED64_" & (f + 1).ToString, Declarations.plugin_Unique_IDLED64(f), f, DevicesToUseLED64(f), IsRemote)
                        End If
                    Next
                    PluginAlive = True
                End If

                If DevicesToUseServoAdvanced8.Count > 0 Then
                    For f As Integer = 0 To DevicesToUseServoAdvanced8.Count - 1
                        ReDim Preserve PHServoAdvanced8(f)
                        ReDim Preserve Declarations.plugin_Unique_IDservoAdvanced8(f)
                        Declarations.plugin_Unique_IDservoAdvanced8(f) = 0
                        If DevicesToUseServoAdvanced8(f) <> -1 Then
                            PHServoAdvanced8(f) = New ClassServo8Advanced("PHServoAdvanced8_" & (f + 1).ToString, Declarations.plugin_Unique_IDservoAdvanced8(f), f, DevicesToUseServoAdvanced8(f), IsRemote)
                        End If
                    Next
                    PluginAlive = True
                End If
            Else
                Logger.Log("No PhidgetsIO cards found", True)
                'Save our updates		
                MainIni.Save(My.Application.Info.DirectoryPath & "\PhidgetsIO\" & "PhidgetsIO.cfg")
            End If

        Catch ex As Exception
            Logger.Log("PhidgetsIO DeviceDiscovery ERROR: " & ex.Message, True)
            Call Declarations.IO_Log_STDCALL(IO_LOG_LEVEL.MSG_ERROR, "PH_IO DevDisc: SEE LOG")
        End Try

    End Sub



    ''' <summary>
    ''' Only records the channel. The decision about which boards to use is made later, in
    ''' DeviceDiscovery.
    ''' </summary>
    Public Shared Sub manager_Attach(sender As Object, e As Phidget22.Events.ManagerAttachEventArgs) Handles PH_Manager.Attach
        '
        ' OK now we know the device serial number! This is all we need to know 
        ' to dimension the arrays correctly when the plugin is initializing
        '

        Try
            ' Attach fires once per channel, not once per board, so a board with many inputs and
            ' outputs puts its serial number here many times. The Contains checks in
            ' DeviceDiscovery are what stop the user being asked about the same board again.
            DeviceList.Add(New DeviceData(e.Channel.ChannelClassName, e.Channel.Channel, e.Channel.DeviceClassName, e.Channel.DeviceID, e.Channel.DeviceSerialNumber))

        Catch ex As PhidgetException
            'no known exceptions
        End Try


    End Sub

    ''' <summary>
    ''' Only logs the removal. The card arrays and IDs are left as they are.
    ''' </summary>
    Public Shared Sub manager_Detach(sender As Object, e As Phidget22.Events.ManagerDetachEventArgs) Handles PH_Manager.Detach
        Try
            Dim serialNumber As Integer = e.Channel.DeviceSerialNumber
            Dim name As String = e.Channel.DeviceName
            Logger.Log("Device " & name & " Serial Number: " & serialNumber.ToString & " no longer available", True)
        Catch ex As PhidgetException
            'Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Kept to a 1 ms sleep. All device work happens in the host calls and the Phidget callbacks.
    ''' </summary>
    Public Shared Sub SYSBoardController_Loop()

        'This sub is called on a regular loop by the IO plugin interface, it's
        'noted in the documentation that leaving this sub empty with a Threading.Sleep is ideal

        Try

            Threading.Thread.Sleep(1)

        Catch ex As Exception
            MsgBox(ex.Message & " SYSBoardController_Loop")
        End Try
    End Sub


    ''' <summary>
    ''' Returns 1 when an ID matches and the call succeeds, and 0 when no ID matches or the call
    ''' throws.
    ''' </summary>
    Public Shared Function SYSBoardController_Output(IO_unique_id As UShort, IO_Output As UShort, IO_State As Integer) As Short

        'the Unique ID reported from the Initialize function will be reported here, along with the output number that the
        'framework wants to send, and then state (0 = off, 1 = on)

        'This sub will return a 0 for an error or a 1 for success (no error checking done for this example)

        Try

            SYSBoardController_Output = 0

            '8/8/8 output and Unique ID comparison
            For f As Integer = 0 To Declarations.plugin_Unique_ID888.Length - 1
                ' The first match wins. The search order is 8/8/8, 0/16/16, 0/0/4, then LED64, and
                ' servo IDs are not searched here. A match on an index whose card is Nothing
                ' throws, and the Catch turns that into a return of 0.
                If IO_unique_id = Declarations.plugin_Unique_ID888(f) Then
                    PH888(f).SetOutputState(IO_Output, IO_State)
                    SYSBoardController_Output = 1
                    Exit Function
                End If
            Next

            '1616 output and Unique ID comparison
            For f As Integer = 0 To Declarations.plugin_Unique_ID1616.Length - 1
                If IO_unique_id = Declarations.plugin_Unique_ID1616(f) Then
                    PH1616(f).SetOutputState(IO_Output, IO_State)
                    SYSBoardController_Output = 1
                    Exit Function
                End If
            Next
            For f As Integer = 0 To Declarations.plugin_Unique_ID004.Length - 1
                If IO_unique_id = Declarations.plugin_Unique_ID004(f) Then
                    PH004(f).SetOutputState(IO_Output, IO_State)
                    SYSBoardController_Output = 1
                    Exit Function
                End If
            Next
            For f As Integer = 0 To Declarations.plugin_Unique_IDLED64.Length - 1
                If IO_unique_id = Declarations.plugin_Unique_IDLED64(f) Then
                    ' LED64 cards take the state as a Double, so 0 and 1 pass through as 0.0 and
                    ' 1.0.
                    PHLED64(f).SetOutputState(IO_Output, IO_State)
                    SYSBoardController_Output = 1
                    Exit Function
                End If
            Next
        Catch ex As Exception
            Logger.Log(ex.Message & " " & IO_Output & " in SYSBoardController_Output", True)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns 1 when the ID matches, 0 when setting the servo threw (the error is logged), and -1
    ''' when no servo ID matches.
    ''' </summary>
    Public Shared Function SYSBoardController_Servo_Output(IO_unique_id As UShort, IO_Output As UShort, IO_Value As Integer, IO_Acceleration As Integer) As Short

        'the Unique ID reported from the Initialize function will be reported here, along with the output number that the
        'framework wants to send, Value (position in degrees) and acceleration

        For f As Integer = 0 To Declarations.plugin_Unique_IDservo.Length - 1
            If IO_unique_id = Declarations.plugin_Unique_IDservo(f) Then
                Try
                    ' Acceleration goes first so it is in place when the position call is made.
                    ' This card type ignores IO_Output.
                    PHServo(f).SetServoAcceleration(IO_Acceleration)
                    PHServo(f).SetServoPosition(IO_Value)
                Catch ex As Exception
                    Logger.Log("Error setting servo position " & ex.Message)
                    Return 0
                End Try
                Return 1
            End If
        Next
        For g As Integer = 0 To Declarations.plugin_Unique_IDservoAdvanced8.Length - 1
            If IO_unique_id = Declarations.plugin_Unique_IDservoAdvanced8(g) Then
                Try
                    ' This card type has several channels, so IO_Output selects the channel for
                    ' both calls.
                    PHServoAdvanced8(g).SetServoAcceleration(IO_Output, IO_Acceleration)
                    PHServoAdvanced8(g).SetServoPosition(IO_Output, IO_Value)
                Catch ex As Exception
                    Logger.Log("Error setting servo position " & ex.Message)
                    Return 0
                End Try
                Return 1
            End If
        Next

        Return -1


    End Function


    Public Shared Function SYSBoardController_Get_Input_State(IO_unique_id As UShort, IO_Switch As UShort) As Integer

        Try

            'the Unique ID reported from the Initialize function will be reported here, along with the input number that the 
            'framework wants to query
            '[0 = off, 1 = on]


            'This sub will return a -1 for an error. 

            If IO_unique_id = 9999 Then
                'a use of this plugin without a plugin card will cause the scripts using it to throw errors as
                'it attempts to load the missing serial numbers.  For this reason, a "card" with id=9999 is added
                'to all lookups that it will exist.  It always returns integer state = 0

                'This returns a fake card hard coded to -1, so lets rescan for devices now that
                'We provided user with explanation of why.  
                'Reset Enable_Detection_next_run to 1
                MainIni.SetKeyValue("SETTINGS", "Enable_Detection_Next_Run", "1")
                ' This only sets the flag and saves it. The rescan itself happens in the next
                ' SYSBoardController_Initialize, after the host reloads its plugins.
                MainIni.Save(My.Application.Info.DirectoryPath & "\PhidgetsIO\" & "PhidgetsIO.cfg")
                Logger.Log("Initiating rescan...", True)
                MsgBox("Phidgets_IO plugin device rescan has been triggered" & vbNewLine & "Disable then " & """Enable Interface Plugins""" & " to rescan")
                Return 0
            End If


            ' Only 8/8/8 and 0/16/16 cards are searched. Any other ID, including one that matches
            ' no card, returns 0, the same as an input that is off.
            Dim LineState As Boolean = False
            'it will return the input state
            '8/8/8 output and Unique ID comparison
            For f As Integer = 0 To Declarations.plugin_Unique_ID888.Length - 1
                ' Exit For leaves only this loop, so the 0/16/16 loop below still runs. If the ID
                ' is also found there, that value replaces this one.
                If IO_unique_id = Declarations.plugin_Unique_ID888(f) Then
                    LineState = PH888(f).GetInputState(IO_Switch)
                    Exit For
                End If
            Next

            '1616 output and Unique ID comparison
            For f As Integer = 0 To Declarations.plugin_Unique_ID1616.Length - 1
                If IO_unique_id = Declarations.plugin_Unique_ID1616(f) Then
                    LineState = PH1616(f).GetInputState(IO_Switch)
                    Exit For
                End If
            Next

            If LineState = True Then
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            Logger.Log("GetInputState for switch " & IO_Switch.ToString & " failed. " & ex.Message, True)
            Logger.Log("")
            ' -1 is returned only when an exception was thrown, which callers can tell apart from
            ' 0 meaning off.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' LPStr marshals the host's string as a null-terminated ANSI string. This entry point always
    ''' returns -1.
    ''' </summary>
    Public Shared Function SYSBoardController_7Seg_Output(IO_unique_id As UShort, IO_Output As UShort, <MarshalAs(UnmanagedType.LPStr)> IO_Value As String) As Short

        'the Unique ID reported from the Initialize function will be reported here, along with the output number that the
        'framework wants to send, and then value - we have left the same enumeration values as the hardware for SevenSegmentDisplayAddress.

        'We have not implemented these commands

        Return -1

    End Function



    Public Shared Sub SYSBoardController_Finalize()

        'This sub is triggered if the framework is closed, so your plugin can "clean up" before the framework shuts it down.

        Try
            ' The cfg is saved before any card is closed. Because everything is in one Try, an
            ' exception while closing one card skips the remaining cards and the manager.
            PluginAlive = False
            MainIni.Save(My.Application.Info.DirectoryPath & "\PhidgetsIO\" & "PhidgetsIO.cfg")

            ' Each slot is cleared even when it was already Nothing, and cards are closed before
            ' the manager.
            If Not IsNothing(PH888) Then
                If PH888.Count > 0 Then
                    Logger.Log("Detaching any 8/8/8 Phidgets...", True)
                    For x As Integer = 0 To PH888.Length - 1
                        If Not IsNothing(PH888(x)) Then PH888(x).CloseDevices()
                        PH888(x) = Nothing
                    Next
                End If
            End If

            If Not IsNothing(PH1616) Then
                If PH1616.Count > 0 Then
                    Logger.Log("Detaching any 0/16/16 Phidgets...", True)
                    For x As Integer = 0 To PH1616.Length - 1
                        If Not IsNothing(PH1616(x)) Then PH1616(x).CloseDevices()
                        PH1616(x) = Nothing
                    Next
                End If
            End If

            If Not IsNothing(PH004) Then
                If PH004.Count > 0 Then
                    Logger.Log("Detaching any 0/0/4 Phidgets...", True)
                    For x As Integer = 0 To PH004.Length - 1
                        If Not IsNothing(PH004(x)) Then PH004(x).CloseDevices()
                        PH004(x) = Nothing
                    Next
                End If
            End If

            If Not IsNothing(PHServo) Then
                If PHServo.Count > 0 Then
                    Logger.Log("Detaching any RCServo Phidgets...", True)
                    For x As Integer = 0 To PHServo.Length - 1
                        If Not IsNothing(PHServo(x)) Then PHServo(x).CloseDevices()
                        PHServo(x) = Nothing
                    Next
                End If
            End If

            If Not IsNothing(PHLED64) Then
                If PHLED64.Count > 0 Then
                    Logger.Log("Detaching any LED64 Phidgets...", True)
                    For x As Integer = 0 To PHLED64.Length - 1
                        If Not IsNothing(PHLED64(x)) Then PHLED64(x).CloseDevices()
                        PHLED64(x) = Nothing
                    Next
                End If
            End If

            If Not IsNothing(PHServoAdvanced8) Then
                If PHServoAdvanced8.Count > 0 Then
                    Logger.Log("Detaching any ServoAdvanced8 Phidgets...", True)
                    For x As Integer = 0 To PHServoAdvanced8.Length - 1
                        If Not IsNothing(PHServoAdvanced8(x)) Then PHServoAdvanced8(x).CloseDevices()
                        PHServoAdvanced8(x) = Nothing
                    Next
                End If
            End If

            ' Closing the manager last means detach events for the cards above can still be
            ' logged.
            If Not IsNothing(PH_Manager) Then
                PH_Manager.Close()
                PH_Manager = Nothing
            End If

            Logger.Log("Plugin Closing...", True)
        Catch ex As Exception
            Logger.Log("Error Closing plugin: " & ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Keys with empty values are skipped. A value that CInt cannot convert throws, which stops
    ''' loading the rest of this section, and SN then holds the value that failed for the log below.
    ''' </summary>
    Public Shared Sub Load888sFromIni()
        'This sub loads the 888 serial numbers from the old-style PhidgetsIO.cfg file
        'It will return all serial numbers alread in it (SN3, SN2, SN1...) invoking the Manager_Attach event


        Dim SN As String = ""

        Try
            'Go through the .cfg file, when we reach a [SETTINGS] line, process the values under it
            'then continue until the end of the file
            Dim sect As IniFile.IniSection = MainIni.GetSection("888_SERIAL_NUMBERS")

            If Not IsNothing(sect) Then
                For Each key In sect.Keys
                    'Process our keys
                    If key.Value <> String.Empty Then
                        SN = key.Value
                        ' Serials are added in the order the section lists its keys, and that
                        ' order becomes the card index and the PH888_n name.
                        DevicesToUse888.Add(CInt(key.Value))
                        Logger.Log("Adding 888 SN: " & key.Value, True)
                        Logger.Log("Set Enable_Detection_Next_Run=1 in cfg file to force a rescan", True)
                    End If
                Next
            Else
                Logger.Log("No 888 serial numbers found in cfg file", True)
            End If

        Catch ex As Exception
            Logger.Log("Error loading 888 SN " & SN & " from cfg file: " & ex.Message, True)
        End Try


    End Sub

    Public Shared Sub Load1616sFromIni()
        'This sub loads the serial numbers from the old-style PhidgetsIO.cfg file
        'It will return all serial numbers alread in it (SN3, SN2, SN1...) invoking the Manager_Attach event

        Dim SN As String = ""

        Try
            'Go through the .cfg file, when we reach a [SETTINGS] line, process the values under it
            'then continue until the end of the file
            Dim sect As IniFile.IniSection = MainIni.GetSection("1616_SERIAL_NUMBERS")

            If Not IsNothing(sect) Then
                For Each key In sect.Keys
                    'Process our keys
                    If key.Value <> String.Empty Then
                        SN = key.Value
                        DevicesToUse1616.Add(CInt(key.Value))
                        Logger.Log("Adding 1616 SN: " & key.Value, True)
                        Logger.Log("Set Enable_Detection_Next_Run=1 in cfg file to force a rescan", True)
                    End If
                Next
            Else
                Logger.Log("No 1616 serial numbers found in cfg file", True)
            End If

        Catch ex As Exception
            Logger.Log("Error loading 1616 SN " & SN & " from cfg file: " & ex.Message, True)
        End Try


    End Sub

    Public Shared Sub Load004sFromIni()
        'This sub loads the serial numbers from the old-style PhidgetsIO.cfg file
        'It will return all serial numbers alread in it (SN3, SN2, SN1...) invoking the Manager_Attach event

        Dim SN As String = ""

        Try
            'Go through the .cfg file, when we reach a [SETTINGS] line, process the values under it
            'then continue until the end of the file
            Dim sect As IniFile.IniSection = MainIni.GetSection("0/0/4_SERIAL_NUMBERS")

            If Not IsNothing(sect) Then
                For Each key In sect.Keys
                    'Process our keys
                    If key.Value <> String.Empty Then
                        SN = key.Value
                        ' A non-numeric value stops this section at that key. Values already added
                        ' stay in the list.
                        DevicesToUse004.Add(CInt(key.Value))
                        Logger.Log("Adding 0/0/4 SN: " & key.Value, True)
                        Logger.Log("Set Enable_Detection_Next_Run=1 in cfg file to force a rescan", True)
                    End If
                Next
            Else
                Logger.Log("No 0/0/4 serial numbers found in cfg file", True)
            End If

        Catch ex As Exception
            Logger.Log("Error loading 0/0/4 SN " & SN & " from cfg file: " & ex.Message, True)
        End Try


    End Sub

    Public Shared Sub LoadServosFromIni()
        'This sub loads the serial numbers from the old-style PhidgetsIO.cfg file
        'It will return all serial numbers already in it (SN3, SN2, SN1...)

        Dim SN As String = ""

        Try
            'Go through the .cfg file, when we reach a [SETTINGS] line, process the values under it
            'then continue until the end of the file
            Dim sect As IniFile.IniSection = MainIni.GetSection("SERVO_SERIAL_NUMBERS")

            If Not IsNothing(sect) Then
                For Each key In sect.Keys
                    'Process our keys
                    If key.Value <> String.Empty Then
                        SN = key.Value
                        ' The same rule applies as for the other sections: empty values are
                        ' skipped and the first bad value ends the load.
                        DevicesToUseServo.Add(CInt(key.Value))
                        Logger.Log("Adding Servo SN: " & key.Value, True)
                    End If
                Next
            Else
                Logger.Log("No servo serial numbers found in cfg file", True)
                Logger.Log("Set Enable_Detection_Next_Run=1 in cfg file to force a rescan", True)
            End If

        Catch ex As Exception
            Logger.Log("Error loading Servo SN " & SN & " from cfg file: " & ex.Message, True)
        End Try
    End Sub


    Public Shared Sub LoadLED64ssFromIni()
        'This sub loads the serial numbers from the old-style PhidgetsIO.cfg file
        'It will return all serial numbers alread in it (SN3, SN2, SN1...)

        Dim SN As String = ""

        Try
            'Go through the .cfg file, when we reach a [SETTINGS] line, process the values under it
            'then continue until the end of the file
            Dim sect As IniFile.IniSection = MainIni.GetSection("LED64_SERIAL_NUMBERS")

            If Not IsNothing(sect) Then
                For Each key In sect.Keys
                    'Process our keys
                    If key.Value <> String.Empty Then
                        SN = key.Value
                        DevicesToUseLED64.Add(CInt(key.Value))
                        Logger.Log("Adding LED64 SN: " & key.Value, True)
                    End If
                Next
            Else
                Logger.Log("No LED64 serial numbers found in cfg file", True)
                Logger.Log("Set Enable_Detection_Next_Run=1 in cfg file to force a rescan", True)
            End If

        Catch ex As Exception
            Logger.Log("Error loading LED64 SN " & SN & " from cfg file: " & ex.Message, True)
        End Try
    End Sub


    Public Shared Sub LoadServosAdvanced8FromIni()
        'This sub loads the serial numbers from the old-style PhidgetsIO.cfg file
        'It will return all serial numbers already in it (SN3, SN2, SN1...)

        Dim SN As String = ""

        Try
            'Go through the .cfg file, when we reach a [SETTINGS] line, process the values under it
            'then continue until the end of the file
            Dim sect As IniFile.IniSection = MainIni.GetSection("SERVOADVANCED8_SERIAL_NUMBERS")

            If Not IsNothing(sect) Then
                For Each key In sect.Keys
                    'Process our keys
                    If key.Value <> String.Empty Then
                        SN = key.Value
                        DevicesToUseServoAdvanced8.Add(CInt(key.Value))
                        Logger.Log("Adding ServoAdvanced8 SN: " & key.Value, True)
                    End If
                Next
            Else
                Logger.Log("No servoAdvanced8 serial numbers found in cfg file", True)
                Logger.Log("Set Enable_Detection_Next_Run=1 in cfg file to force a rescan", True)
            End If

        Catch ex As Exception
            Logger.Log("Error loading ServoAdvanced8 SN " & SN & " from cfg file: " & ex.Message, True)
        End Try
    End Sub
End Class
