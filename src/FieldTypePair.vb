''' <summary>
''' Immutable pair of a field name and a type string, both set in the constructor and exposed
''' read-only.
''' </summary>
Public Class FieldTypePair
    Private ReadOnly _field As String
    Private ReadOnly _type As String

    Public Sub New(field As String, type As String)
        _field = field
        _type = type
    End Sub
    Public ReadOnly Property [Field] As String
        Get
            Return _field
        End Get
    End Property

    Public ReadOnly Property Type As String
        Get
            Return _type
        End Get
    End Property
End Class
