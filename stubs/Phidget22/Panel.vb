' Stand-in for the person at the Phidgets boards.

''' <summary>
''' Each Shared call is one thing a person does at the boards; Channel reads back what an output of
''' a board holds.
''' </summary>
Public Class Panel
    Public Shared Sub Flip(serial As Integer, channel As Integer, state As Boolean)
        Dim board = Phidget22.Board.Find(serial)
        board.Inputs(channel) = state
        Dim input = CType(Opened(board, GetType(DigitalInput), channel), DigitalInput)
        If input IsNot Nothing Then input.Changed()
    End Sub

    ''' <summary>
    ''' Moves the slider on an analogue input to a voltage ratio between 0 and 1.
    ''' </summary>
    Public Shared Sub Move(serial As Integer, channel As Integer, ratio As Double)
        Dim board = Phidget22.Board.Find(serial)
        board.Ratios(channel) = ratio
        Dim slider = CType(Opened(board, GetType(VoltageRatioInput), channel), VoltageRatioInput)
        If slider IsNot Nothing Then slider.Moved()
    End Sub

    Public Shared Sub Unplug(serial As Integer)
        Dim board = Phidget22.Board.Find(serial)
        Phidget22.Board.Unplug(board)
        For Each owner In board.Owners.Values.ToArray()
            owner.Lose()
        Next
        Manager.Unplugged(board)
    End Sub

    ''' <summary>
    ''' The channel of that class and index that is open on the board now, Nothing when none is.
    ''' </summary>
    Public Shared Function Channel(serial As Integer, channelClass As Type, index As Integer) As Phidget
        Return Opened(Phidget22.Board.Find(serial), channelClass, index)
    End Function

    Private Shared Function Opened(board As Board, channelClass As Type, index As Integer) As Phidget
        Dim owner As Phidget = Nothing
        board.Owners.TryGetValue(channelClass.Name & index, owner)
        Return owner
    End Function
End Class
