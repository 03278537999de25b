''' <summary>
''' Immutable description of one field: a name and a type string, both set once in the constructor
''' and exposed through read-only properties.
''' </summary>
Public Class DbFieldInfo

    Private ReadOnly _fieldName As String

    Private ReadOnly _fieldType As String

    ''' <summary>
    ''' フィールド名を返します.
    ''' </summary>
    ''' <returns>フィールド名.</returns>
    Public ReadOnly Property FieldName As String
        Get
            Return _fieldName
        End Get
    End Property

    ''' <summary>
    ''' フィールド型を返します.
    ''' </summary>
    ''' <returns>フィールド型.</returns>
    Public ReadOnly Property FieldType As String
        Get
            Return _fieldType
        End Get
    End Property

    ''' <summary>
    ''' コンストラクタ.
    ''' 与えられた値でプロパティを初期化してインスタンスを生成します.
    ''' </summary>
    ''' <param name="fieldName">フィールド名.</param>
    ''' <param name="fieldType">フィールド型.</param>
    Public Sub New(ByVal fieldName As String, ByVal fieldType As String)
        ' Both strings are stored exactly as passed; Nothing or empty values are neither rejected
        ' nor replaced.
        _fieldName = fieldName
        _fieldType = fieldType
    End Sub
End Class
