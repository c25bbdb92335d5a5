' Stand-in for the Phidget22 library: the exception that its calls throw.

Public Class PhidgetException
    Inherits Exception

    Public ReadOnly Property ErrorCode As ErrorCode
    Public ReadOnly Property Description As String

    Public Sub New(code As ErrorCode, description As String)
        MyBase.New(description)
        ErrorCode = code
        Me.Description = description
    End Sub
End Class
