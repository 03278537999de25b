''' <summary>
''' フィールド名とフィールドのデータの組.
''' </summary>
Public Class FieldValuePair

    ' フィールド名
    Private ReadOnly _field As String

    ' フィールドの値
    Private ReadOnly _value As String

    ''' <summary>
    ''' Both strings are kept exactly as passed, Nothing included, and can't change afterwards
    ''' because the fields are ReadOnly and the properties have no setters.
    ''' </summary>
    Public Sub New(field As String, value As String)

        _field = field
        _value = value

    End Sub

    ''' <summary>
    ''' フィールド名.
    ''' </summary>
    Public ReadOnly Property [Field] As String
        Get
            Return _field
        End Get
    End Property

    ''' <summary>
    ''' バリュー.
    ''' </summary>
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property
End Class
