''' <summary>
''' Exception that carries an integer error code, fixed at construction and read back through
''' ErrorCode.
''' </summary>
Public Class DbAccessException
    Inherits Exception

    Private ReadOnly _errorCode As Integer

    Public ReadOnly Property ErrorCode As Integer
        Get
            Return _errorCode
        End Get
    End Property

    Public Sub New(ByVal errorCode As Integer)
        _errorCode = errorCode
    End Sub
End Class
