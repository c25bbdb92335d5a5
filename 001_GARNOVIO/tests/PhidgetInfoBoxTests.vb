Public Class PhidgetInfoBoxTests
    <Fact>
    Public Sub LogPhidgetInfo_WritesThePlainAndTheVintChannelsIdentity()
        Dim folder = IO.Path.Combine(My.Application.Info.DirectoryPath, "PhidgetsIO")
        Dim logFile = IO.Path.Combine(folder, "PhidgetsIO.log")
        Dim boardFile = IO.Path.Combine(My.Application.Info.DirectoryPath, "boards.txt")
        IO.Directory.CreateDirectory(folder)
        IO.File.Delete(logFile)
        IO.File.WriteAllText(boardFile, "PN_1012 31001" & vbLf & "RCC1000 52002 remote hub=3")
        Environment.SetEnvironmentVariable("PHIDGET22_BOARDS", boardFile)
        Net.EnableServerDiscovery(ServerType.DeviceRemote)
        Dim plain As New DigitalInput With {.Channel = 4}
        Dim onHub As New RCServo With {.Channel = 2, .IsRemote = True}
        plain.Open(500)
        onHub.Open(500)

        Dim infoBox As New PhidgetInfoBox
        infoBox.LogPhidgetInfo(plain)
        infoBox.LogPhidgetInfo(onHub)
        plain.Close()
        onHub.Close()

        ' Only the text after the first " : " of each line is compared, so whatever the log writes
        ' before it does not matter.
        Dim lines = IO.File.ReadAllLines(logFile).Select(Function(l) l.Substring(l.IndexOf(" : ") + 3)).ToArray()
        ' The hub board is reported by the hub's name and serial, with no SerialNumber line.
        Assert.Equal({" ", " ", "Channel: 4", "Version: 100", "AttachedDeviceName: InterfaceKit 0/16/16",
                      "SerialNumber: 31001", "HubPort: 0", "IsRemote: False",
                      " ", " ", "Channel: 2", "Version: 100", "AttachedDeviceName: VINT Hub",
                      "Hub Serial Number: 52002", "HubPort: 3", "IsRemote: True"}, lines)
    End Sub
End Class
