''' <summary>
''' Data item with a constant value. It is always text, never a date or time, and always index 0.
''' </summary>
Public Class Lr1DataItemFixedString
    Inherits Lr1DataItem

    ''' <summary>
    ''' Set once by the constructor; no overridden member reads it, so it is visible only through
    ''' Id.
    ''' </summary>
    Private ReadOnly _id As String
    ''' <summary>
    ''' LogData returns this unchanged on every read, because it is assigned only in the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _logData As String

    Public ReadOnly Property Id() As String
        Get
            Return _id
        End Get
    End Property

    Public Overrides ReadOnly Property LogData() As String
        Get
            Return _logData
        End Get
    End Property

    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property TableItemTypes() As String
        Get
            Return "text"
        End Get
    End Property

    Public Overrides ReadOnly Property IsDate() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsTime() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Neither argument is checked, so passing Nothing makes Id or LogData return Nothing.
    ''' </summary>
    Public Sub New(ByVal id As String, ByVal logData As String)
        _id = id
        _logData = logData
    End Sub

End Class
