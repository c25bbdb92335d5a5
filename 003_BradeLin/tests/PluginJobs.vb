''' <summary>
''' One test for each job of the plug-in, called through ClassMain as the host calls it.
''' </summary>
Public Class PluginJobs
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the class after each test, so every test ends with Finalize, even one that
    ''' never called Start.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ClassMain.SYSBoardController_Finalize()
    End Sub

    <Fact>
    Public Sub InitializeWithDetectionOff_RegistersTheBoardsOfTheCfg_AndKeepsTheLastLog()
        IO.Directory.CreateDirectory(Folder)
        IO.File.WriteAllText(LogFile, "previous run" & vbLf)
        Start()
        Dim host = Rig.Host()
        ' Each board the host registers is one "init" record in host.log: the host's id, then the
        ' name and type, the serial as desc, then the counts of switches, outputs, analogues and
        ' servos.
        Assert.Matches("init id=\d+ name=PH888_1 type=PH888 desc=5000 switches=8 outputs=8 analogues=8 servos=0 ", host)
        Assert.Matches("name=PH1616_1 type=PH1616 desc=6000 switches=16 outputs=16 analogues=0 ", host)
        Assert.Matches("name=PH004_1 type=PH004 desc=7000 switches=0 outputs=4 ", host)
        Assert.Matches("name=PHLED64_1 type=PH_LED64 desc=8000 switches=0 outputs=64 ", host)
        Assert.Matches("name=PHServo_1 type=PHServo desc=9000 .* servos=1 ", host)
        Assert.Matches("name=PHServoAdvanced8_1 type=PHServo desc=9100 .* servos=8 ", host)
        ' Serial 4242 is listed in Rig.Cfg but is not in Boards, so it is never registered.
        Assert.DoesNotContain("desc=4242", host)
        Assert.Contains("previous run", IO.File.ReadAllText(IO.Path.Combine(Folder, "PhidgetsIO_Last_Run.log")))
        Assert.Contains("Enable_Detection_Next_Run=0", IO.File.ReadAllText(CfgFile))
    End Sub

    <Fact>
    Public Sub FirstRun_WritesTheDefaults_SavesTheAcceptedBoards_TheNextRunLoadsThem_AndARescanDropsTheUnplugged()
        ' With no cfg, this is a first run, with only three boards plugged in.
        Start("PN_1010_1013_1018_1019 5000
PN_1012 6000
PN_1066 9000", Nothing)
        Dim cfg = IO.File.ReadAllText(CfgFile)
        ' Carriage returns are removed, so the check holds for either line ending. The defaults
        ' come in this order, with the last key in mixed case.
        Assert.Contains("[SETTINGS]" & vbLf & "PERFORM_REMOTE_DISCOVERY=0" & vbLf & "IS_REMOTE_DEVICE=0" & vbLf & "LOGGING_ON_THIS_RUN=0" & vbLf & "Enable_Detection_Next_Run=0", cfg.Replace(vbCr, ""))
        Assert.Contains("[888_SERIAL_NUMBERS]" & vbLf & "1=5000", cfg.Replace(vbCr, ""))
        Assert.Contains("[1616_SERIAL_NUMBERS]" & vbLf & "1=6000", cfg.Replace(vbCr, ""))
        Assert.Contains("[SERVO_SERIAL_NUMBERS]" & vbLf & "1=9000", cfg.Replace(vbCr, ""))
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(Host(), "init ").Count)

        ClassMain.SYSBoardController_Finalize()
        ' The second run uses the saved cfg, so the boards are added from its sections and the
        ' file is written back unchanged.
        Start("PN_1010_1013_1018_1019 5000
PN_1012 6000
PN_1066 9000", cfg)
        Assert.Contains("Adding 888 SN: 5000", Log())
        Assert.Equal(cfg, IO.File.ReadAllText(CfgFile))
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(Host(), "init ").Count)

        ClassMain.SYSBoardController_Finalize()
        ' Board 9000 is unplugged and the flag is set to 1. The rescan keeps the 16/16 section and
        ' drops the servo one.
        Start("PN_1010_1013_1018_1019 5000
PN_1012 6000", cfg.Replace("Enable_Detection_Next_Run=0", "Enable_Detection_Next_Run=1"))
        Assert.Contains("[1616_SERIAL_NUMBERS]", IO.File.ReadAllText(CfgFile))
        Assert.DoesNotContain("[SERVO_SERIAL_NUMBERS]", IO.File.ReadAllText(CfgFile))
    End Sub

    <Fact>
    Public Sub Output_SetsTheOutputsOfEachBoardKind()
        Start()
        ' HostId finds the host's id by serial. A 1 means the output was set; index 63 is the last
        ' of the LED board's 64.
        Assert.Equal(1S, ClassMain.SYSBoardController_Output(HostId(5000), 2, 1))
        Assert.Equal(1S, ClassMain.SYSBoardController_Output(HostId(6000), 15, 1))
        Assert.Equal(1S, ClassMain.SYSBoardController_Output(HostId(7000), 3, 1))
        Assert.Equal(1S, ClassMain.SYSBoardController_Output(HostId(8000), 63, 1))
        Assert.True(Opened(Of DigitalOutput)(5000, 2).State)
        Assert.False(Opened(Of DigitalOutput)(5000, 1).State)
        Assert.True(Opened(Of DigitalOutput)(6000, 15).State)
        Assert.True(Opened(Of DigitalOutput)(7000, 3).State)
        Assert.Equal(1.0, Opened(Of DigitalOutput)(8000, 63).DutyCycle)

        ClassMain.SYSBoardController_Output(HostId(5000), 2, 0)
        Assert.False(Opened(Of DigitalOutput)(5000, 2).State)
        ' A duty cycle the LED board refuses, and an id that no board has.
        Assert.Equal(0S, ClassMain.SYSBoardController_Output(HostId(8000), 63, 2))
        Assert.Equal(1.0, Opened(Of DigitalOutput)(8000, 63).DutyCycle)
        Assert.Equal(0S, ClassMain.SYSBoardController_Output(999, 0, 1))
    End Sub

    <Fact>
    Public Sub ServoOutput_MovesOneAndEightServoBoards_AndDropsOutOfRange()
        Start()
        ' The arguments are the host id, the servo index, the position and the acceleration.
        Assert.Equal(1S, ClassMain.SYSBoardController_Servo_Output(HostId(9000), 0, 90, 100))
        Assert.Equal(1S, ClassMain.SYSBoardController_Servo_Output(HostId(9100), 5, 45, 200))
        Dim servo = Opened(Of RCServo)(9000, 0)
        Assert.Equal(90.0, servo.TargetPosition)
        Assert.Equal(100.0, servo.Acceleration)
        Assert.True(servo.Engaged)
        Assert.Equal(45.0, Opened(Of RCServo)(9100, 5).TargetPosition)
        Assert.Equal(200.0, Opened(Of RCServo)(9100, 5).Acceleration)

        Assert.Equal(1S, ClassMain.SYSBoardController_Servo_Output(HostId(9000), 0, 181, 100000))
        Assert.Equal(90.0, servo.TargetPosition)
        Assert.Equal(100.0, servo.Acceleration)
        ' A board that is not a servo board answers -1.
        Assert.Equal(-1S, ClassMain.SYSBoardController_Servo_Output(HostId(5000), 0, 90, 100))
        ' Servo 9 of an eight-servo board throws.
        Assert.Equal(0S, ClassMain.SYSBoardController_Servo_Output(HostId(9100), 9, 90, 100))
    End Sub

    <Fact>
    Public Sub InputState_ReadsTheInputs_And9999SetsTheRescanFlag()
        Start()
        Panel.Flip(5000, 3, True)
        Panel.Flip(6000, 12, True)
        Assert.Equal(1, ClassMain.SYSBoardController_Get_Input_State(HostId(5000), 3))
        Assert.Equal(0, ClassMain.SYSBoardController_Get_Input_State(HostId(5000), 4))
        Assert.Equal(1, ClassMain.SYSBoardController_Get_Input_State(HostId(6000), 12))
        ' The 0/0/4 card has no inputs, so reading one gives 0.
        Assert.Equal(0, ClassMain.SYSBoardController_Get_Input_State(HostId(7000), 0))

        Dim result As Integer
        ' Id 9999 raises a dialog, so the call runs inside Answering. It answers 0 and writes the
        ' rescan flag to the cfg.
        Answering(Sub() result = ClassMain.SYSBoardController_Get_Input_State(9999, 0))
        Assert.Equal(0, result)
        Assert.Contains("Enable_Detection_Next_Run=1", IO.File.ReadAllText(CfgFile))
    End Sub

    <Fact>
    Public Sub InputAndAnalogueChanges_ReachTheHostWithTheBoardsOwnId()
        Start()
        Panel.Flip(5000, 0, True)
        Panel.Flip(6000, 7, True)
        Panel.Flip(6000, 7, False)
        ' A slider at half its travel reaches the host as 8192.
        Panel.Move(5000, 2, 0.5)
        Dim host = Rig.Host()
        ' The switches are registered with the numbers that their changes report.
        Assert.Matches("desc=5000 .* switch=0-7 ", host)
        Assert.Matches("desc=6000 .* switch=0-15 ", host)
        ' The changes carry the host's id, not the board's serial.
        Assert.Contains("switch id=" & HostId(5000) & " switch=0 state=1", host)
        Assert.Contains("switch id=" & HostId(6000) & " switch=7 state=1", host)
        Assert.Contains("switch id=" & HostId(6000) & " switch=7 state=0", host)
        Assert.Contains("analogue id=" & HostId(5000) & " axis=2 value=8192", host)
    End Sub

    <Fact>
    Public Sub Finalize_SavesTheCfg_ClosesTheChannels_AndTheManager()
        Start()
        Panel.Unplug(9100)
        Assert.Contains("Serial Number: 9100 no longer available", Log())
        IO.File.Delete(CfgFile)

        ClassMain.SYSBoardController_Finalize()
        Assert.Contains("[1616_SERIAL_NUMBERS]", IO.File.ReadAllText(CfgFile))
        ' Panel.Channel gives Nothing once no open channel holds that channel.
        Assert.Null(Panel.Channel(5000, GetType(DigitalInput), 0))
        Assert.Null(Panel.Channel(8000, GetType(DigitalOutput), 63))
        Assert.Null(Panel.Channel(9000, GetType(RCServo), 0))
        ' After Finalize, an unplug is no longer logged.
        Panel.Unplug(6000)
        Assert.DoesNotContain("Serial Number: 6000 no longer available", Log())
    End Sub

    <Fact>
    Public Sub Loop_Returns_And7SegmentOutputAnswersMinusOne()
        ' Neither call needs Initialize first. The 7-segment output answers -1.
        ClassMain.SYSBoardController_Loop()
        Assert.Equal(-1S, ClassMain.SYSBoardController_7Seg_Output(1, 0, "8"))
    End Sub
End Class
