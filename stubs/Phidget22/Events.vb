' Stand-in for the Phidget22 library: the event arguments of Phidget22.Events.

Namespace Events
    Public Class AttachEventArgs
        Inherits EventArgs
    End Class

    Public Class DetachEventArgs
        Inherits EventArgs
    End Class

    Public Class ErrorEventArgs
        Inherits EventArgs
        Public Property Description As String
    End Class

    Public Class DigitalInputStateChangeEventArgs
        Inherits EventArgs
        Public Property State As Boolean
    End Class

    ''' <summary>
    ''' Carries no VoltageRatio value in this stub, unlike Phidget22, whose arguments report the new
    ''' ratio.
    ''' </summary>
    Public Class VoltageRatioInputVoltageRatioChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class VoltageRatioInputSensorChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class RCServoPositionChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class RCServoTargetPositionReachedEventArgs
        Inherits EventArgs
    End Class

    Public Class RCServoVelocityChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class ManagerAttachEventArgs
        Inherits EventArgs
        Public Property Channel As Phidget
    End Class

    Public Class ManagerDetachEventArgs
        Inherits EventArgs
        Public Property Channel As Phidget
    End Class
End Namespace
