''' <summary>
''' The cfg settings that Initialize reads.
''' </summary>
Public Class PluginRules
    Implements IDisposable

    ''' <summary>
    ''' Runs after each test, so each Start here begins from a finalized plug-in.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ClassMain.SYSBoardController_Finalize()
    End Sub

    <Fact>
    Public Sub Settings_TakeNumericText_RefillMissingKeys_AndABadSerialEndsItsSection()
        ' Both boards are remote and remote discovery is on. IS_REMOTE_DEVICE=5 is numeric text
        ' that is not 0 or 1.
        Start("PN_1010_1013_1018_1019 5000 remote
PN_1010_1013_1018_1019 5001 remote", "[SETTINGS]
PERFORM_REMOTE_DISCOVERY=1
IS_REMOTE_DEVICE=5
Enable_Detection_Next_Run=0
[888_SERIAL_NUMBERS]
1=5000
2=abc
3=5001
")
        Assert.Contains("desc=5000 ", Host())
        ' Key 2=abc ends the section, so serial 5001 under key 3 is never read, though it is
        ' plugged in.
        Assert.DoesNotContain("desc=5001 ", Host())
        Assert.Contains("Error loading 888 SN abc", Log())
        ' The missing logging key is written back as 0.
        Assert.Contains("LOGGING_ON_THIS_RUN=0", IO.File.ReadAllText(CfgFile))
    End Sub

    <Fact>
    Public Sub DetectionOff_MakesTheCardsOfACfgThatListsOnly004Cards()
        ' No board is plugged in, and the cfg has a 0/0/4 section only.
        Start("", "[SETTINGS]
Enable_Detection_Next_Run=0
[0/0/4_SERIAL_NUMBERS]
1=7000
")
        Assert.Contains("Attempting to initialize plugin device: PH004_1", Log())
        Assert.DoesNotContain("No PhidgetsIO cards found", Log())
    End Sub

    <Fact>
    Public Sub Logging_IsOnOrOffAsTheCfgSays()
        Start(cfgText:=Cfg.Replace("LOGGING_ON_THIS_RUN=0", "LOGGING_ON_THIS_RUN=1"))
        ' Servo 9 of an eight-servo board fails, which is logged only while logging is on.
        ClassMain.SYSBoardController_Servo_Output(HostId(9100), 9, 90, 100)
        Assert.Contains("Error setting servo position", Log())

        ClassMain.SYSBoardController_Finalize()
        ' The default Rig.Cfg has logging off.
        Start()
        ClassMain.SYSBoardController_Servo_Output(HostId(9100), 9, 90, 100)
        Assert.DoesNotContain("Error setting servo position", Log())
    End Sub
End Class
