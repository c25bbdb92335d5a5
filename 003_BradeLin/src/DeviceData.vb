' Groups the identifying details of one channel and its device into a plain record: the
' constructor fills every field at once, and each property reads or overwrites its backing field
' directly, with no validation or change notification.
Imports Phidget22

Public Class DeviceData
    Private m_ChannelClassName As String
    Private m_Channel As Integer
    Private m_DeviceClassName As String
    Private m_DeviceID As DeviceID
    Private m_DeviceSerialNumber As Integer

    ''' <summary>
    ''' Values are stored exactly as passed, so Nothing strings and any integer, including negative
    ''' channel or serial numbers, are accepted unchanged.
    ''' </summary>
    Public Sub New(ChannelClassName As String, Channel As Integer, DeviceClassName As String, DeviceID As DeviceID, DeviceSerialNumber As Integer)
        m_ChannelClassName = ChannelClassName
        m_Channel = Channel
        m_DeviceClassName = DeviceClassName
        m_DeviceID = DeviceID
        m_DeviceSerialNumber = DeviceSerialNumber
    End Sub

    ''' <summary>
    ''' Every setter replaces the stored value without checks, so an instance can be made to
    ''' describe a different channel after construction.
    ''' </summary>
    Public Property ChannelClassName As String
        Get
            Return m_ChannelClassName
        End Get
        Set(value As String)
            m_ChannelClassName = value
        End Set
    End Property

    Public Property Channel As Integer
        Get
            Return m_Channel
        End Get
        Set(value As Integer)
            m_Channel = value
        End Set
    End Property

    Public Property DeviceClassName As String
        Get
            Return m_DeviceClassName
        End Get
        Set(value As String)
            m_DeviceClassName = value
        End Set
    End Property

    Public Property DeviceID As DeviceID
        Get
            Return m_DeviceID
        End Get
        Set(value As DeviceID)
            m_DeviceID = value
        End Set
    End Property

    Public Property DeviceSerialNumber As Integer
        Get
            Return m_DeviceSerialNumber
        End Get
        Set(value As Integer)
            m_DeviceSerialNumber = value
        End Set
    End Property
End Class
