''' <summary>
''' Logs a shared parameter that is looked up by its key through
''' SharedParameterUtility.GetSharedLogParameter on every read of LogData, so the value reflects the
''' shared store at that moment. It is always a text column and never a time. It counts as a date
''' only when the constructor's flag says so, and neither the key nor that flag can change
''' afterwards. LogDataIndex is always 0, and LogItemTypeInfo takes the form
''' "LogItemSharedParameter:(key)(LogItemId)".
''' </summary>
Public Class LogItemSharedParameter
    Inherits LogItem

    Private Const FIELD_PREFIX As String = "LogItemSharedParameter"

    Private ReadOnly _sharedParameterType As String
    Private ReadOnly _isDate As Boolean

#Region " プロパティー "

    Public Overrides ReadOnly Property LogData() As String
        Get
            Return SharedParameterUtility.GetSharedLogParameter(_sharedParameterType)
        End Get
    End Property

    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' LogItemの型情報文字列表現を取得する。型情報文字列は下記の形式とする。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' 形式: "LogItemSharedParameter:(値)(LogItemId)
    ''' </remarks>
    Public Overrides ReadOnly Property LogItemTypeInfo() As String
        Get
            Return String.Format("{0}:({1})({2})", FIELD_PREFIX, _sharedParameterType, LogItemId)
        End Get
    End Property

    Public Overrides ReadOnly Property TableItemTypes() As String
        Get
            Return "text"
        End Get
    End Property

    Public Overrides ReadOnly Property IsDate() As Boolean
        Get
            Return _isDate
        End Get
    End Property

    Public Overrides ReadOnly Property IsTime() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region " コンストラクタ "

    ''' <summary>
    ''' LogItemSharedParameterのコンストラクタ
    ''' </summary>
    ''' <param name="displayName">表示名</param>
    ''' <param name="sharedParameterType">共有項目種別</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal displayName As String, ByVal sharedParameterType As String, ByVal isDate As Boolean)
        MyBase.New(displayName)
        _sharedParameterType = sharedParameterType
        _isDate = isDate
    End Sub

#End Region

End Class
