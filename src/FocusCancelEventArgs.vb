''' <summary>
''' Event arguments carrying one Boolean, Executed, which starts False and can be read and set by
''' any holder.
''' </summary>
Public Class FocusCancelEventArgs
    Inherits EventArgs

    Private _executed As Boolean = False

    ''' <summary>
    ''' 現在のイベントがキャンセル可能か
    ''' </summary>
    Public Property Executed() As Boolean
        Get
            Return _executed
        End Get
        Set(ByVal value As Boolean)
            _executed = value
        End Set
    End Property

End Class
