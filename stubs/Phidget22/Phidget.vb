' Stand-in for the Phidget22 library: the channel base class, the manager and network discovery.

''' <summary>
''' A channel. Open attaches it to a free channel of its class and index on a plugged-in board (see
''' Board) whose serial number, locality and, for remote boards, discovery fit what was asked.
''' </summary>
Public Class Phidget
    Public Shared Property InvokeEventCallbacks As Boolean

    Public Event Attach(sender As Object, e As Events.AttachEventArgs)
    Public Event Detach(sender As Object, e As Events.DetachEventArgs)
    Public Event [Error](sender As Object, e As Events.ErrorEventArgs)

    Private m_board As Board
    Private m_attached As Boolean
    Private m_open As Boolean
    Private m_serial As Integer = -1
    Private m_remote As Boolean
    Private m_hubPortDevice As Boolean

    Public Property Channel As Integer

    Public Property DeviceSerialNumber As Integer
        Get
            Return If(m_board Is Nothing, m_serial, m_board.Serial)
        End Get
        Set(value As Integer)
            m_serial = value
        End Set
    End Property

    Public Property IsRemote As Boolean
        Get
            Return If(m_board Is Nothing, m_remote, m_board.Remote)
        End Get
        Set(value As Boolean)
            m_remote = value
        End Set
    End Property

    Public Property IsHubPortDevice As Boolean
        Get
            Return If(m_board Is Nothing, m_hubPortDevice, m_board.Hub IsNot Nothing)
        End Get
        Set(value As Boolean)
            m_hubPortDevice = value
        End Set
    End Property

    Public ReadOnly Property Attached As Boolean
        Get
            Return m_attached
        End Get
    End Property

    ''' <summary>
    ''' Open was called and Close not yet, whether or not the board is still plugged in.
    ''' </summary>
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return m_open
        End Get
    End Property

    Public ReadOnly Property DeviceID As DeviceID
        Get
            Return Known().ID
        End Get
    End Property

    Public ReadOnly Property DeviceVersion As Integer
        Get
            Return Known().Version
        End Get
    End Property

    Public ReadOnly Property DeviceClass As DeviceClass
        Get
            Return Known().DeviceClass
        End Get
    End Property

    Public ReadOnly Property DeviceClassName As String
        Get
            Return Known().DeviceClass.ToString()
        End Get
    End Property

    Public ReadOnly Property DeviceName As String
        Get
            Return Known().Name
        End Get
    End Property

    Public ReadOnly Property ChannelClassName As String
        Get
            Return Me.GetType().Name
        End Get
    End Property

    Public ReadOnly Property HubPort As Integer
        Get
            Return Known().HubPort
        End Get
    End Property

    Public ReadOnly Property Hub As Phidget
        Get
            Dim hubChannel As New Phidget
            hubChannel.Bind(Known().Hub)
            Return hubChannel
        End Get
    End Property

    ''' <summary>
    ''' The board of a channel that attached; throws, as the library does, for one that never did.
    ''' </summary>
    Private Function Known() As Board
        If m_board Is Nothing Then Throw New PhidgetException(ErrorCode.NotAttached, "The channel is not attached")
        Return m_board
    End Function

    ''' <summary>
    ''' The board of a channel that is attached now; throws for a channel that is not.
    ''' </summary>
    Friend Function Live() As Board
        If Not m_attached Then Throw New PhidgetException(ErrorCode.NotAttached, "The channel is not attached")
        Return m_board
    End Function

    Friend Sub Bind(board As Board)
        m_board = board
        m_attached = board IsNot Nothing
    End Sub

    Public Sub Open(timeout As Integer)
        Dim key = ChannelClassName & Channel
        For Each candidate In Board.All()
            If (m_serial = -1 OrElse candidate.Serial = m_serial) AndAlso candidate.Remote = m_remote AndAlso
               (Net.Discovering OrElse Not candidate.Remote) AndAlso Channel < candidate.Count(Me.GetType()) AndAlso
               Not candidate.Owners.ContainsKey(key) Then
                candidate.Owners(key) = Me
                m_open = True
                Bind(candidate)
                RaiseEvent Attach(Me, New Events.AttachEventArgs)
                OnAttached()
                Return
            End If
        Next
        Throw New PhidgetException(ErrorCode.Timeout, "Timed out waiting for channel " & key & " to attach")
    End Sub

    ''' <summary>
    ''' Lets a channel class report its first state once it has attached.
    ''' </summary>
    Protected Overridable Sub OnAttached()
    End Sub

    Public Sub Close()
        If m_open Then
            m_open = False
            m_board.Owners.Remove(ChannelClassName & Channel)
            If m_attached Then Lose()
        End If
    End Sub

    ''' <summary>
    ''' Detaches the channel, when it is closed or its board is unplugged.
    ''' </summary>
    Friend Sub Lose()
        m_attached = False
        RaiseEvent Detach(Me, New Events.DetachEventArgs)
    End Sub
End Class

''' <summary>
''' Reports every channel of every plugged-in board when opened, and each channel of a board that is
''' unplugged while it is open.
''' </summary>
Public Class Manager
    Private Shared s_open As New List(Of Manager)

    Public Event Attach(sender As Object, e As Events.ManagerAttachEventArgs)
    Public Event Detach(sender As Object, e As Events.ManagerDetachEventArgs)

    Public Sub Open()
        s_open.Add(Me)
        For Each plugged In Board.All(force:=True)
            If plugged.Remote AndAlso Not Net.Discovering Then Continue For
            For Each channel In plugged.Channels()
                RaiseEvent Attach(Me, New Events.ManagerAttachEventArgs With {.Channel = channel})
            Next
        Next
    End Sub

    Public Sub Close()
        s_open.Remove(Me)
    End Sub

    Friend Shared Sub Unplugged(board As Board)
        For Each opened In s_open.ToArray()
            opened.Report(board)
        Next
    End Sub

    Private Sub Report(board As Board)
        For Each channel In board.Channels()
            RaiseEvent Detach(Me, New Events.ManagerDetachEventArgs With {.Channel = channel})
        Next
    End Sub
End Class

Public Class Net
    Friend Shared Discovering As Boolean

    Public Shared Sub EnableServerDiscovery(serverType As ServerType)
        Discovering = True
    End Sub
End Class
