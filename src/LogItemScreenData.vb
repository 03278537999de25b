''' <summary>
''' Exposes one indexed entry of an ILogItemControl as a log column. The value, edit type, control
''' name, table field type and decimal places are read from the control at the stored index on every
''' access, so they follow the control's current state. Job name, screen name and the date/time
''' flags are fixed at construction. TableItemTypes maps IntegerNumber to "integer", RealNumber to
''' "real" and any other field type to "text". LogItemTypeInfo joins the prefix, job, screen,
''' control name and LogItemId, for example "LogItemScreenData:(job)(screen)(name)(3)".
''' </summary>
Public Class LogItemScreenData
    Inherits LogItem

    Private Const FIELD_PREFIX As String = "LogItemScreenData"

    Private ReadOnly _jobName As String
    Private ReadOnly _screenName As String
    Private ReadOnly _logItemControl As ILogItemControl
    Private ReadOnly _isDate As Boolean
    Private ReadOnly _isTime As Boolean
    Private ReadOnly _index As Integer

#Region " プロパティー "

    ''' <summary>
    ''' 作業名のプロパティー
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property JobName() As String
        Get
            Return _jobName
        End Get
    End Property

    ''' <summary>
    ''' スクリーン名のプロパティー
    ''' </summary>
    ''' <returns></returns>
    Protected ReadOnly Property ScreenName() As String
        Get
            Return _screenName
        End Get
    End Property

    Public ReadOnly Property LogItemControl() As ILogItemControl
        Get
            Return _logItemControl
        End Get
    End Property

    ''' <summary>
    ''' ログ編集タイプのプロパティー
    ''' </summary>
    ''' <value>ログ編集タイプ</value>
    ''' <returns>ログ編集タイプ</returns>
    Public ReadOnly Property LogEditType() As App.Enums.InputControl
        Get
            Return _logItemControl(_index)
        End Get
    End Property

    Public Overrides ReadOnly Property LogData() As String
        Get
            Return _logItemControl.GetLogData(_index)
        End Get
    End Property

    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            Return _index
        End Get
    End Property

    ''' <summary>
    ''' LogItemの型情報文字列表現を取得する。型情報文字列は下記の形式とする。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' 形式: "LogItemScreenData:(jobName)(screenName)(controlName)(LogItemId)
    ''' </remarks>
    Public Overrides ReadOnly Property LogItemTypeInfo() As String
        Get
            Dim format As String = "{0}:({1})({2})({3})({4})"
            Dim args(4) As Object
            args(0) = FIELD_PREFIX
            args(1) = _jobName
            args(2) = _screenName
            args(3) = _logItemControl.GetControlName(_index)
            args(4) = LogItemId
            Return String.Format(format, args)
        End Get
    End Property

    Public Overrides ReadOnly Property TableItemTypes() As String
        Get
            Select Case _logItemControl.GetLogTableFieldType(_index)
                Case App.Enums.SqLiteFieldType.IntegerNumber
                    Return "integer"
                Case App.Enums.SqLiteFieldType.RealNumber
                    Return "real"
                Case App.Enums.SqLiteFieldType.Text
                    Return "text"
                Case Else
                    Return "text"
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property IsDate() As Boolean
        Get
            Return _isDate
        End Get
    End Property

    Public Overrides ReadOnly Property IsTime() As Boolean
        Get
            Return _isTime
        End Get
    End Property

    Public Overrides ReadOnly Property DecimalPlaces() As Integer
        Get
            Return _logItemControl.DecimalPlaces(_index)
        End Get
    End Property

#End Region

#Region " コンストラクタ "

    Public Sub New(ByVal displayName As String, ByVal jobName As String, ByVal screenName As String, ByVal logItemControl As ILogItemControl, ByVal isDate As Boolean, ByVal isTime As Boolean, ByVal index As Integer)
        MyBase.New(displayName)
        _jobName = jobName
        _screenName = screenName
        _logItemControl = logItemControl
        _isDate = isDate
        _isTime = isTime
        _index = index
    End Sub

#End Region

End Class
