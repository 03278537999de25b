Public Class DataInputEventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' Starts True; a handler must set it to False to report otherwise.
    ''' </summary>
    Private _result As Boolean = True

    Public Sub New()

    End Sub

    Public Property Result As Boolean
        Get
            Return _result
        End Get
        Set(value As Boolean)
            _result = value
        End Set
    End Property

End Class
