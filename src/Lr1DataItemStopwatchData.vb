''' <summary>
''' Selects which value of a stopwatch log record an item outputs. The constructor stores the chosen
''' StopwatchData kind, and LogDataIndex maps that kind to one of the three index constants. LogData
''' then reads the value at that index through the ILogItemControl handed to the base constructor.
''' </summary>
Public Class Lr1DataItemStopwatchData : Inherits Lr1DataItemScreenData

    ''' <summary>
    ''' 開始時間のインデックス
    ''' </summary>
    Public Const LOG_DATA_INDEX_STARTTIME As Integer = 0
    ''' <summary>
    ''' 停止時間のインデックス
    ''' </summary>
    Public Const LOG_DATA_INDEX_STOPTIME As Integer = 1

    ''' <summary>
    ''' 差分時間のインデックス
    ''' </summary>
    Public Const LOG_DATA_INDEX_TOTALTIME As Integer = 2

    ''' <summary>
    ''' 出力データの時間種別
    ''' </summary>
    Private ReadOnly _dataType As App.Enums.StopwatchData

    ''' <summary>
    ''' データ種別を取得する。
    ''' </summary>
    Public ReadOnly Property DataType() As App.Enums.StopwatchData
        Get
            Return _dataType
        End Get
    End Property

    ''' <summary>
    ''' ログデータを取得する。
    ''' </summary>
    Public Overrides ReadOnly Property LogData() As String
        Get
            Return LogItemControl.GetLogData(LogDataIndex)
        End Get
    End Property

    ''' <summary>
    ''' 出力データのインデックスを取得する。
    ''' </summary>
    Public Overrides ReadOnly Property LogDataIndex() As Integer
        Get
            ' DifferentialTime maps to 2 and EndTime maps to 1; every other StopwatchData value
            ' falls through to index 0, the start time.
            If _dataType = App.Enums.StopwatchData.DifferentialTime Then
                Return LOG_DATA_INDEX_TOTALTIME

            ElseIf _dataType = App.Enums.StopwatchData.EndTime Then
                Return LOG_DATA_INDEX_STOPTIME
            Else
                Return LOG_DATA_INDEX_STARTTIME

            End If
        End Get
    End Property

    ''' <summary>
    ''' 新しくLR1データ項目を作成する。
    ''' </summary>
    Public Sub New(ByVal jobName As String, ByVal screenName As String, ByVal dataType As App.Enums.StopwatchData, ByVal logItemControl As ILogItemControl)
        ' The kind is stored after the base constructor runs, and it is only read later through
        ' the property getters.
        MyBase.New(jobName, screenName, logItemControl, False, True, 0)
        _dataType = dataType
    End Sub
End Class
