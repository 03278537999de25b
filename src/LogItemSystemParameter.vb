''' <summary>
''' Logs a system value chosen by a SystemParameterType that is fixed at construction. SystemDate
''' and SystemTime both read the current system date from SystemParameterUtility, formatted with
''' DateUtility.FormatCommonDate or TimeUtility.FormatCommonTime. Any other type is fetched through
''' GetSystemParameter, and any error it leaves is read from ErrorManager and dropped, so no dialog
''' appears during display and the value is returned as obtained. IsDate is True only for SystemDate
''' and IsTime only for SystemTime, on a text column. LogItemTypeInfo uses the integer value of the
''' type: "LogItemSystemParameter:(n)(LogItemId)".
''' </summary>
Public Class LogItemSystemParameter
    Inherits LogItem

    Private Const FIELD_PREFIX As String = "LogItemSystemParameter"

    Private ReadOnly _systemParameter As App.Enums.SystemParameterType

    ''' <summary>
    ''' システムデータ種別を取得する。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SystemParameter() As App.Enums.SystemParameterType
        Return _systemParameter
    End Function

#Region " プロパティー "

    Public Overrides ReadOnly Property LogData() As String
        Get
            If (_systemParameter = App.Enums.SystemParameterType.SystemDate) Then
                Return DateUtility.FormatCommonDate(SystemParameterUtility.GetCurrentSystemDate())
            Else
                If (_systemParameter = App.Enums.SystemParameterType.SystemTime) Then
                    Return TimeUtility.FormatCommonTime(SystemParameterUtility.GetCurrentSystemDate())
                Else
                    Dim value As String = SystemParameterUtility.GetSystemParameter(_systemParameter)
                    'ここでエラーをメッセージダイアログ等でユーザーに通知すると、画面表示をしているタイミングで
                    'ダイアログを表示させてしまい見苦しくなる。
                    'そのため、エラーは取得するのみとする。
                    ErrorManager.GetError()
                    Return value
                End If
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property LogItemTypeInfo() As String
        Get
            Return String.Format("{0}:({1})({2})", FIELD_PREFIX, CInt(_systemParameter), LogItemId)
        End Get
    End Property

    Public Overrides ReadOnly Property TableItemTypes() As String
        Get
            Return "text"
        End Get
    End Property

    Public Overrides ReadOnly Property IsDate() As Boolean
        Get
            Select Case _systemParameter
                Case App.Enums.SystemParameterType.SystemDate
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property IsTime() As Boolean
        Get
            Select Case _systemParameter
                Case App.Enums.SystemParameterType.SystemTime
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region " コンストラクタ "

    Public Sub New(ByVal displayName As String, ByVal systemParameter As App.Enums.SystemParameterType)
        MyBase.New(displayName)
        _systemParameter = systemParameter
    End Sub

#End Region

End Class
