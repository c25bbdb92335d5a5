''' <summary>
''' Starts the plug-in as the host does, on boards of the Phidget22 stand-in, and reads what the
''' SYSBoard_Plugin stand-in received and what the plug-in keeps in its PhidgetsIO folder.
''' </summary>
Module Rig
    Public ReadOnly Folder As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "PhidgetsIO")
    Public ReadOnly CfgFile As String = IO.Path.Combine(Folder, "PhidgetsIO.cfg")
    Public ReadOnly LogFile As String = IO.Path.Combine(Folder, "PhidgetsIO.log")
    Private ReadOnly HostFile As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "host.log")
    Private ReadOnly BoardFile As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "boards.txt")

    Public Const Boards = "PN_1010_1013_1018_1019 5000
PN_1012 6000
PN_1014 7000
PN_1031 8000
PN_1066 9000
PN_1061 9100"

    ''' <summary>
    ''' Detection off, with every board of Boards listed, and one 8/8/8 serial that is not plugged in.
    ''' </summary>
    Public Const Cfg = "[SETTINGS]
PERFORM_REMOTE_DISCOVERY=0
IS_REMOTE_DEVICE=0
LOGGING_ON_THIS_RUN=0
Enable_Detection_Next_Run=0
[888_SERIAL_NUMBERS]
1=5000
2=4242
[1616_SERIAL_NUMBERS]
1=6000
[0/0/4_SERIAL_NUMBERS]
1=7000
[LED64_SERIAL_NUMBERS]
1=8000
[SERVO_SERIAL_NUMBERS]
1=9000
[SERVOADVANCED8_SERIAL_NUMBERS]
1=9100
"

    ''' <summary>
    ''' Plugs in the boards, writes the cfg (Nothing for a first run) and calls Initialize, answering
    ''' each dialog.
    ''' </summary>
    Public Sub Start(Optional plugged As String = Boards, Optional cfgText As String = Cfg)
        IO.Directory.CreateDirectory(Folder)
        IO.File.WriteAllText(BoardFile, plugged)
        If cfgText Is Nothing Then IO.File.Delete(CfgFile) Else IO.File.WriteAllText(CfgFile, cfgText)
        IO.File.Delete(HostFile)
        Environment.SetEnvironmentVariable("PHIDGET22_BOARDS", BoardFile)
        Environment.SetEnvironmentVariable("SYSBOARD_PLUGIN_LOG", HostFile)
        Answering(AddressOf ClassMain.SYSBoardController_Initialize)
    End Sub

    ''' <summary>
    ''' Runs the action while Return is pressed every 300 ms, which answers Yes to a dialog.
    ''' </summary>
    Public Sub Answering(action As Action)
        Dim done = False
        Dim presser As New Threading.Thread(
            Sub()
                While Not done
                    Threading.Thread.Sleep(300)
                    Process.Start("xdotool", "key Return").WaitForExit()
                End While
            End Sub)
        presser.Start()
        Try
            action()
        Finally
            done = True
            presser.Join()
        End Try
    End Sub

    Public Function Host() As String
        Return If(IO.File.Exists(HostFile), IO.File.ReadAllText(HostFile), "")
    End Function

    Public Function Log() As String
        Return If(IO.File.Exists(LogFile), IO.File.ReadAllText(LogFile), "")
    End Function

    ''' <summary>
    ''' The id that the host gave the board of that serial number.
    ''' </summary>
    Public Function HostId(serial As Integer) As UShort
        Return CUShort(Text.RegularExpressions.Regex.Match(Host(), "init id=(\d+) .* desc=" & serial & " ").Groups(1).Value)
    End Function

    Public Function Opened(Of T As Phidget)(serial As Integer, index As Integer) As T
        Return CType(Panel.Channel(serial, GetType(T), index), T)
    End Function
End Module
