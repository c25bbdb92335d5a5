' Stand-in for the Phidgets boards themselves, which are hardware.

''' <summary>
''' One board that is plugged in. The boards come from the text file that the environment variable
''' PHIDGET22_BOARDS names, one a line: its DeviceID, its serial number, then as needed "remote"
''' (reached over the network), "hub=N" (sits on port N of a VINT hub) and "version=N". Empty lines
''' and lines that start with # are skipped.
''' </summary>
Friend Class Board
    ''' <summary>
    ''' The channel classes, in the order of each kind's counts below.
    ''' </summary>
    Private Shared ReadOnly Classes As Type() = {GetType(DigitalInput), GetType(DigitalOutput), GetType(VoltageRatioInput), GetType(RCServo)}

    Private Class Kind
        Public Name As String
        Public DeviceClass As DeviceClass
        Public Counts As Integer()

        Public Sub New(name As String, deviceClass As DeviceClass, ParamArray counts As Integer())
            Me.Name = name
            Me.DeviceClass = deviceClass
            Me.Counts = counts
        End Sub
    End Class

    Private Shared ReadOnly Kinds As New Dictionary(Of DeviceID, Kind) From {
        {DeviceID.PN_1010_1013_1018_1019, New Kind("InterfaceKit 8/8/8", DeviceClass.InterfaceKit, 8, 8, 8, 0)},
        {DeviceID.PN_1012, New Kind("InterfaceKit 0/16/16", DeviceClass.InterfaceKit, 16, 16, 0, 0)},
        {DeviceID.PN_1014, New Kind("InterfaceKit 0/0/4", DeviceClass.InterfaceKit, 0, 4, 0, 0)},
        {DeviceID.PN_1030, New Kind("LED 64", DeviceClass.LED, 0, 64, 0, 0)},
        {DeviceID.PN_1031, New Kind("LED 64 Advanced", DeviceClass.LED, 0, 64, 0, 0)},
        {DeviceID.PN_1032, New Kind("LED 64 Advanced", DeviceClass.LED, 0, 64, 0, 0)},
        {DeviceID.PN_1066, New Kind("Advanced Servo 1-Motor", DeviceClass.AdvancedServo, 0, 0, 0, 1)},
        {DeviceID.PN_1061, New Kind("Advanced Servo 8-Motor", DeviceClass.AdvancedServo, 0, 0, 0, 8)},
        {DeviceID.RCC1000, New Kind("16x RC Servo Phidget", DeviceClass.VINT, 0, 0, 0, 16)},
        {DeviceID.HUB0000, New Kind("VINT Hub", DeviceClass.VINT, 0, 0, 0, 0)}}

    Private Shared s_boards As New List(Of Board)
    Private Shared s_source As String

    Public ReadOnly ID As DeviceID
    Public ReadOnly Serial As Integer
    Public Remote As Boolean
    Public Version As Integer = 100
    Public HubPort As Integer
    ''' <summary>
    ''' The hub that the board sits on, Nothing when it is not on a hub port.
    ''' </summary>
    Public Hub As Board
    ''' <summary>
    ''' The open channel that holds each channel of the board, by class and index.
    ''' </summary>
    Public ReadOnly Owners As New Dictionary(Of String, Phidget)
    ''' <summary>
    ''' What the person at the panel set: input states and slider positions (voltage ratios).
    ''' </summary>
    Public ReadOnly Inputs(15) As Boolean
    Public ReadOnly Ratios(7) As Double

    Public Sub New(id As DeviceID, serial As Integer)
        Me.ID = id
        Me.Serial = serial
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Kinds(ID).Name
        End Get
    End Property

    Public ReadOnly Property DeviceClass As DeviceClass
        Get
            Return If(Hub Is Nothing, Kinds(ID).DeviceClass, DeviceClass.VINT)
        End Get
    End Property

    Public Function Count(channelClass As Type) As Integer
        Return Kinds(ID).Counts(Array.IndexOf(Classes, channelClass))
    End Function

    ''' <summary>
    ''' One attached channel object for every channel of the board, as the manager reports them.
    ''' </summary>
    Public Iterator Function Channels() As IEnumerable(Of Phidget)
        For Each channelClass In Classes
            For index = 0 To Count(channelClass) - 1
                Dim channel = CType(Activator.CreateInstance(channelClass), Phidget)
                channel.Channel = index
                channel.Bind(Me)
                Yield channel
            Next
        Next
    End Function

    ''' <summary>
    ''' The boards plugged in now. The file is read again when forced, as when the library starts,
    ''' or when its name or text changed.
    ''' </summary>
    Public Shared Function All(Optional force As Boolean = False) As List(Of Board)
        Dim path = Environment.GetEnvironmentVariable("PHIDGET22_BOARDS")
        Dim text = If(IO.File.Exists(path), IO.File.ReadAllText(path), "")
        If force OrElse path & "|" & text <> s_source Then
            s_source = path & "|" & text
            s_boards = New List(Of Board)
            For Each line In text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim words = line.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If words.Length < 2 OrElse words(0).StartsWith("#") Then Continue For
                Dim plugged As New Board([Enum].Parse(GetType(DeviceID), words(0)), CInt(words(1)))
                For Each word In words.Skip(2)
                    Dim pair = word.Split("="c)
                    Select Case pair(0)
                        Case "remote" : plugged.Remote = True
                        Case "version" : plugged.Version = CInt(pair(1))
                        Case "hub"
                            plugged.HubPort = CInt(pair(1))
                            plugged.Hub = New Board(DeviceID.HUB0000, plugged.Serial)
                    End Select
                Next
                s_boards.Add(plugged)
            Next
        End If
        Return s_boards
    End Function

    ''' <summary>
    ''' The plugged-in board of that serial number; throws when there is none.
    ''' </summary>
    Public Shared Function Find(serial As Integer) As Board
        Dim found = All().Find(Function(b) b.Serial = serial)
        If found Is Nothing Then Throw New ArgumentException("No board with serial number " & serial & " is plugged in")
        Return found
    End Function

    Public Shared Sub Unplug(board As Board)
        s_boards.Remove(board)
    End Sub
End Class
