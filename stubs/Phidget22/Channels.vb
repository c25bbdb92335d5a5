' Stand-in for the Phidget22 library: the channel classes that the plug-in opens.

Public Class DigitalInput
    Inherits Phidget

    Public Event StateChange(sender As Object, e As Events.DigitalInputStateChangeEventArgs)

    Public ReadOnly Property State As Boolean
        Get
            Return Live().Inputs(Channel)
        End Get
    End Property

    Protected Overrides Sub OnAttached()
        Changed()
    End Sub

    Friend Sub Changed()
        RaiseEvent StateChange(Me, New Events.DigitalInputStateChangeEventArgs With {.State = State})
    End Sub
End Class

Public Class DigitalOutput
    Inherits Phidget

    Private m_dutyCycle As Double

    Public Property State As Boolean
        Get
            Return DutyCycle > 0
        End Get
        Set(value As Boolean)
            DutyCycle = If(value, 1, 0)
        End Set
    End Property

    Public Property DutyCycle As Double
        Get
            Live()
            Return m_dutyCycle
        End Get
        Set(value As Double)
            Live()
            If value < 0 OrElse value > 1 Then Throw New PhidgetException(ErrorCode.InvalidArgument, "Duty cycle " & value & " is outside 0 to 1")
            m_dutyCycle = value
        End Set
    End Property
End Class

''' <summary>
''' Reads a slider's voltage ratio. SensorChange is raised only once SensorType is other than the
''' plain voltage ratio, and only when the value moved by at least SensorValueChangeTrigger.
''' </summary>
Public Class VoltageRatioInput
    Inherits Phidget

    Public Event VoltageRatioChange(sender As Object, e As Events.VoltageRatioInputVoltageRatioChangeEventArgs)
    Public Event SensorChange(sender As Object, e As Events.VoltageRatioInputSensorChangeEventArgs)

    Private m_sensorType As VoltageRatioSensorType
    Private m_dataInterval As Integer = 250
    Private m_trigger As Double
    Private m_reported As Double

    Public Property SensorType As VoltageRatioSensorType
        Get
            Live()
            Return m_sensorType
        End Get
        Set(value As VoltageRatioSensorType)
            ' Unlike the library, which throws on an unattached channel, this setter never calls
            ' Live, so it does not check that the channel is open.
            m_reported = SensorValue
            m_sensorType = value
        End Set
    End Property

    Public Property DataInterval As Integer
        Get
            Live()
            Return m_dataInterval
        End Get
        Set(value As Integer)
            Live()
            m_dataInterval = value
        End Set
    End Property

    Public Property SensorValueChangeTrigger As Double
        Get
            Live()
            Return m_trigger
        End Get
        Set(value As Double)
            Live()
            m_trigger = value
        End Set
    End Property

    Public ReadOnly Property SensorValue As Double
        Get
            Return Live().Ratios(Channel)
        End Get
    End Property

    Friend Sub Moved()
        RaiseEvent VoltageRatioChange(Me, New Events.VoltageRatioInputVoltageRatioChangeEventArgs)
        If m_sensorType <> VoltageRatioSensorType.VoltageRatio AndAlso Math.Abs(SensorValue - m_reported) >= m_trigger Then
            m_reported = SensorValue
            RaiseEvent SensorChange(Me, New Events.VoltageRatioInputSensorChangeEventArgs)
        End If
    End Sub
End Class

''' <summary>
''' One servo output. A target position or acceleration outside the channel's limits is refused.
''' </summary>
Public Class RCServo
    Inherits Phidget

    Public Event PositionChange(sender As Object, e As Events.RCServoPositionChangeEventArgs)
    Public Event TargetPositionReached(sender As Object, e As Events.RCServoTargetPositionReachedEventArgs)
    Public Event VelocityChange(sender As Object, e As Events.RCServoVelocityChangeEventArgs)

    Private m_minPosition As Double = 0
    Private m_maxPosition As Double = 180
    Private m_targetPosition As Double
    Private m_acceleration As Double = 50
    Private m_engaged As Boolean

    ''' <summary>
    ''' These limits are fixed here and can be read while the channel is closed. In the library they
    ''' come from the attached device, and reading them unattached throws.
    ''' </summary>
    Public ReadOnly Property MinAcceleration As Double = 1
    Public ReadOnly Property MaxAcceleration As Double = 3000

    Public Property MinPosition As Double
        Get
            Live()
            Return m_minPosition
        End Get
        Set(value As Double)
            Live()
            m_minPosition = value
        End Set
    End Property

    Public Property MaxPosition As Double
        Get
            Live()
            Return m_maxPosition
        End Get
        Set(value As Double)
            Live()
            m_maxPosition = value
        End Set
    End Property

    Public Property TargetPosition As Double
        Get
            Live()
            Return m_targetPosition
        End Get
        Set(value As Double)
            Live()
            If value < m_minPosition OrElse value > m_maxPosition Then Throw New PhidgetException(ErrorCode.InvalidArgument, "Target position " & value & " is outside the limits")
            m_targetPosition = value
        End Set
    End Property

    Public Property Acceleration As Double
        Get
            Live()
            Return m_acceleration
        End Get
        Set(value As Double)
            Live()
            If value < MinAcceleration OrElse value > MaxAcceleration Then Throw New PhidgetException(ErrorCode.InvalidArgument, "Acceleration " & value & " is outside the limits")
            m_acceleration = value
        End Set
    End Property

    Public Property Engaged As Boolean
        Get
            Live()
            Return m_engaged
        End Get
        Set(value As Boolean)
            Live()
            m_engaged = value
        End Set
    End Property
End Class
