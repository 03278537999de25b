''' <summary>
''' フラットファイルのLogItem構造に使用されるLogItemオブジェクト。文字列として出力する。
''' </summary>
''' <remarks></remarks>
Public Class LogItemFixedString
    Inherits LogItem

    ''' <summary>
    ''' Prefix placed at the start of the LogItemTypeInfo string.
    ''' </summary>
    Private Const FIELD_PREFIX As String = "LogItemFixedString"

    Private ReadOnly _id As String
    Private ReadOnly _logData As String

#Region " プロパティ "

    Public ReadOnly Property Id() As String
        Get
            Return _id
        End Get
    End Property

    Public Overrides ReadOnly Property LogData() As String
        Get
            ' Returns the string fixed at construction; it never changes during the item's
            ' lifetime.
            Return _logData
        End Get
    End Property

    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            ' Not tied to an indexed source, so this is always 0.
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property LogItemTypeInfo() As String
        Get
            ' Example: id "A" with LogItemId 2 gives "LogItemFixedString:(A)(2)".
            Return String.Format("{0}:({1})({2})", FIELD_PREFIX, _id, LogItemId)
        End Get
    End Property

    Public Overrides ReadOnly Property TableItemTypes() As String
        Get
            ' Always a text column, and IsDate and IsTime are always False, so formatting handles
            ' the value as a plain string.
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

#End Region

#Region " コンストラクタ "

    Public Sub New(ByVal displayName As String, ByVal id As String, ByVal logData As String)
        MyBase.New(displayName)
        _id = id
        _logData = logData
    End Sub

#End Region

End Class
