' Full-detection settings: a code type defaulting to Jan, a step count defaulting to 2, and four
' per-step settings created by the constructor. The list always holds four entries whatever
' StepCount says, and GetStepSetting hands out those same instances, so callers change them in
' place.
Imports App

Public Class FullDetectionSetting

    Private Const MIN_STEP_NUM As Integer = 2
    Private Const MAX_STEP_NUM As Integer = 4
    Private ReadOnly _fullDetectionStepSettings As List(Of FullDetectionStepSetting)


    Private _codeType As Enums.FullDetectionCodeType = Enums.FullDetectionCodeType.Jan
    Private _stepCount As Integer = MIN_STEP_NUM

    Public Property CodeType() As Enums.FullDetectionCodeType
        Get
            Return _codeType
        End Get
        Set(ByVal value As Enums.FullDetectionCodeType)
            _codeType = value
        End Set
    End Property

    Public Property StepCount() As Integer
        Get
            Return _stepCount
        End Get
        Set(ByVal value As Integer)
            _stepCount = value
        End Set
    End Property

    Public Sub New()
        _fullDetectionStepSettings = New List(Of FullDetectionStepSetting)
        For i As Integer = 0 To MAX_STEP_NUM - 1
            _fullDetectionStepSettings.Add(New FullDetectionStepSetting)
        Next
    End Sub

    ''' <summary>
    ''' 全選択時の段階毎の設定値を返します.
    ''' </summary>
    ''' <param name="index">段階の indexを指定してください.</param>
    ''' <returns>index番目の段階に設定されている FullDetectionStepSetting を返します.</returns>
    Public Function GetStepSetting(ByVal index As Integer) As FullDetectionStepSetting

        ' An index of 4 or above returns Nothing; a negative index is not checked here and makes
        ' the list indexer throw.
        If _fullDetectionStepSettings.Count <= index Then
            Return Nothing
        End If

        Return _fullDetectionStepSettings(index)

    End Function

End Class
