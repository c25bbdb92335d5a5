''' <summary>
''' Does the host's part for the PhidgetsIO plug-in: Initialize, then one host call per line of
''' standard input, then Finalize at the end of input. Each result is printed. Lines:
'''   output ID OUTPUT STATE | servo ID OUTPUT VALUE ACCELERATION | input ID SWITCH
'''   7seg ID OUTPUT VALUE | loop
''' and, for what a person does at the boards (the Phidget22 stand-in's panel):
'''   flip SERIAL CHANNEL 0|1 | move SERIAL CHANNEL RATIO | unplug SERIAL
''' and read SERIAL output|servo INDEX for what an output of a board holds now.
''' </summary>
Module Program
    Sub Main()
        ClassMain.SYSBoardController_Initialize()
        Console.WriteLine("initialized")
        Dim line = Console.ReadLine()
        While line IsNot Nothing
            Dim words = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Try
                If words.Length > 0 Then Console.WriteLine(line & " -> " & Run(words))
            Catch ex As Exception
                Console.WriteLine(line & " -> error: " & ex.Message)
            End Try
            line = Console.ReadLine()
        End While
        ClassMain.SYSBoardController_Finalize()
        Console.WriteLine("finalized")
    End Sub

    Private Function Run(words As String()) As String
        Select Case words(0)
            Case "output" : Return ClassMain.SYSBoardController_Output(words(1), words(2), words(3))
            Case "servo" : Return ClassMain.SYSBoardController_Servo_Output(words(1), words(2), words(3), words(4))
            Case "input" : Return ClassMain.SYSBoardController_Get_Input_State(words(1), words(2))
            Case "7seg" : Return ClassMain.SYSBoardController_7Seg_Output(words(1), words(2), words(3))
            Case "loop"
                ClassMain.SYSBoardController_Loop()
                Return "done"
            Case "flip" : Panel.Flip(words(1), words(2), words(3) = "1")
            Case "move" : Panel.Move(words(1), words(2), Double.Parse(words(3), Globalization.CultureInfo.InvariantCulture))
            Case "unplug" : Panel.Unplug(words(1))
            Case "read"
                If words(2) = "servo" Then Return CType(Panel.Channel(words(1), GetType(RCServo), words(3)), RCServo).TargetPosition
                Return CType(Panel.Channel(words(1), GetType(DigitalOutput), words(3)), DigitalOutput).DutyCycle
            Case Else : Return "unknown command"
        End Select
        Return "done"
    End Function
End Module
