' Shows the current system date and time and lets the user change them. The constructor fixes the
' date box's output pattern and separator, and Load then uses them to fill in today's date and the
' current hour and minute. OK, or F4, reads the date and passes it through DateUtility.RoundDate
' with the 1980–2079 bounds. It then joins that date with the hour and minute, sets seconds to
' zero, and writes the result to the system clock. Cancel, or F1, closes the dialog with no
' change, and OK closes it even when setting the clock fails.
Partial Public Class DateAndTimeSettingDialog
    Inherits BtForm


    ' The years DateUtility reads from two digits (up to 2079), so every date the terminal keeps
    ' reads back the same.
    Private Shared ReadOnly MIN_SYSTEM_DATE_TIME As DateTime = New DateTime(1980, 1, 1)   ' システム時刻に設定可能な最小値
    Private Shared ReadOnly MAX_SYSTEM_DATE_TIME As DateTime = New DateTime(2079, 12, 31, 23, 59, 59)   ' システム時刻に設定可能な最大値

    Public Sub New()
        InitializeComponent()
        ' Load reads these two settings back to format its initial text, so they must be set
        ' before the form loads.
        Me._inputDateBox.OutputPattern = App.Enums.DatePattern.YYYYMMDD
        Me._inputDateBox.OutputSeparator = App.Enums.DateSeparator.Slash
    End Sub


    ' ''' <summary>
    ' ''' F1キー押下処理
    ' ''' </summary>
    Protected Overrides Sub F1KeyAction(ByVal eventArgs As System.EventArgs)
        Me._cancelButton.Focus()
        Me._cancelButton.PerformClick()
    End Sub


    Protected Overrides Sub F4KeyAction(ByVal eventArgs As System.EventArgs)
        Me._okButton.Focus()
        Me._okButton.PerformClick()
    End Sub


#Region "イベントハンドラ"

    Private Sub EditDateAndTimeDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' 現在のシステム日付を取得・初期表示
        Dim currentDateTime As DateTime = Now

        ' 日付を設定
        Me._inputDateBox.Text = DateUtility.FormatDate(currentDateTime, Me._inputDateBox.OutputPattern, Me._inputDateBox.OutputSeparator)
        ErrorManager.GetError()

        ' 時刻を設定
        Me._hourTextBox.InitialText = currentDateTime.Hour.ToString(System.Globalization.CultureInfo.InvariantCulture)
        ' The values are not zero-padded, so 09:05 shows as "9" and "5".
        Me._minuteTextBox.InitialText = currentDateTime.Minute.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' キー押下時処理
    ''' </summary>
    Private Sub EditDateAndTimeDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Every key goes to the base form's KeyAssignedAction.
        Me.KeyAssignedAction(e)
    End Sub

    ''' <summary>
    ''' OKボタンクリック時処理
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _okButton.Click
        Try
            ' 日付を取得する
            Dim selectedDate As DateTime = Me._inputDateBox.DisplayDate

            selectedDate = DateUtility.RoundDate(selectedDate, MIN_SYSTEM_DATE_TIME, MAX_SYSTEM_DATE_TIME)

            ' 時刻を取得する
            Dim selectedDateTime As New DateTime(selectedDate.Year, selectedDate.Month, selectedDate.Day, Integer.Parse(Me._hourTextBox.Text, System.Globalization.CultureInfo.InvariantCulture), Integer.Parse(Me._minuteTextBox.Text, System.Globalization.CultureInfo.InvariantCulture), 0)

            ' 日付・時刻をシステムに設定する
            Today = selectedDate
            ' The date is set first and then the time. TimeOfDay uses only the time part, so
            ' 2024/03/05 with "14" and "30" sets 14:30:00.
            TimeOfDay = selectedDateTime
        Catch ex As Exception
            ' A non-numeric or out-of-range hour or minute, such as "25", lands here, as does a
            ' refused clock change. The message is shown and the dialog still closes.
            MessageUtility.ShowMessage("日付・時刻の設定に失敗しました。")
        End Try
        ' ダイアログを閉じる
        Me.Close()
    End Sub

    ''' <summary>
    ''' キャンセルボタンクリック時処理
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _cancelButton.Click
        ' ダイアログを閉じる
        Me.Close()
    End Sub

#End Region
    Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The border is drawn after the base paint so that it appears on top.
        DrawUtility.DrawFormBorder(Me)
    End Sub

End Class
