''' <summary>
''' Opens an input on a plain board and a servo on a board that sits on a VINT hub port (boards of
''' the Phidget22 stand-in), has PhidgetInfoBox log each channel's identity and prints the log.
''' </summary>
Module Program
    Sub Main()
        Dim logFile = IO.Path.Combine(My.Application.Info.DirectoryPath, "PhidgetsIO", "PhidgetsIO.log")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(logFile))
        IO.File.Delete(logFile)
        Dim infoBox As New PhidgetInfoBox
        For Each channel As Phidget In {New DigitalInput, New RCServo}
            channel.Open(500)
            infoBox.LogPhidgetInfo(channel)
            channel.Close()
        Next
        Console.Write(IO.File.ReadAllText(logFile))
    End Sub
End Module
