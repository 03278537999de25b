''' <summary>
''' Supplies a system value as an item's output. The SystemParameterType chosen at construction
''' decides whether LogData formats the current system date, formats the current system time, or
''' fetches the named parameter from SystemParameterUtility. IsDate and IsTime report the first two
''' cases, so callers can treat those items as date or time fields.
''' </summary>
Public Class Lr1DataItemSystemParameter : Inherits Lr1DataItem
    ''' <summary>
    ''' 読込データ
    ''' </summary>
    Private ReadOnly _systemParameter As App.Enums.SystemParameterType

    ''' <summary>
    ''' 参照データを返す
    ''' </summary>
    ''' <returns>参照データ種別</returns>
    Public Function SystemParameter() As App.Enums.SystemParameterType
        Return _systemParameter
    End Function

    ''' <summary>
    ''' ログデータを取得する。
    ''' </summary>
    Public Overrides ReadOnly Property LogData() As String
        Get
            Dim result As String
            If _systemParameter = App.Enums.SystemParameterType.SystemDate Then
                ' Date and time both come from GetCurrentSystemDate and differ only in the
                ' formatter, so each read reflects the clock when LogData is evaluated, not at
                ' construction.
                result = DateUtility.FormatCommonDate(SystemParameterUtility.GetCurrentSystemDate)
            ElseIf _systemParameter = App.Enums.SystemParameterType.SystemTime Then
                result = TimeUtility.FormatCommonTime(SystemParameterUtility.GetCurrentSystemDate)
            Else
                ' Any type other than SystemDate and SystemTime is passed straight to
                ' GetSystemParameter, and its string is returned as is.
                result = SystemParameterUtility.GetSystemParameter(_systemParameter)
                ErrorManager.GetError()
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' 出力データのインデックスを取得する。
    ''' </summary>
    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            Return 0
        End Get
    End Property


    ''' <summary>
    ''' テーブルに追加するフィールドのデータ種別を返す。
    ''' </summary>
    Public Overrides ReadOnly Property TableItemTypes() As String
        Get
            ' Every parameter, date and time included, is declared as a text column.
            Return "text"
        End Get
    End Property

    ''' <summary>
    ''' 日付要素であるか？
    ''' </summary>
    Public Overrides ReadOnly Property IsDate() As Boolean
        Get
            Select Case _systemParameter
                Case App.Enums.SystemParameterType.SystemDate
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' 時間要素であるか？
    ''' </summary>
    Public Overrides ReadOnly Property IsTime() As Boolean
        Get
            Select Case _systemParameter
                Case App.Enums.SystemParameterType.SystemTime
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' システムパラメータの参照データを初期化する。
    ''' </summary>
    Public Sub New(ByVal systemParameter As App.Enums.SystemParameterType)
        _systemParameter = systemParameter
    End Sub
End Class
