' Loads the backlight level, backlight time, auto power-off time, scan sound and operation sound
' from SystemParameterUtility into the form's controls when the form loads, and writes the edited
' values back when OK is pressed. Drop-down lists are filled from MessageResources selection
' tables whose rows hold a stored value string at index 0 and a display text at index 1. Loading
' matches the stored value to pick the display text, and saving matches the selected display text
' back to a stored value. After each load or save step the handler reads ErrorManager, shows any
' message and carries on with the next step. OK first validates both time text boxes and writes
' nothing if either check fails.
Imports System.Globalization

''' <summary>
''' 環境設定画面表示クラス
''' </summary>
Public Class BtEnvironmentSettingsForm
    Inherits BtForm

    ''' <summary>
    ''' Auto power-off time is kept in seconds by SystemParameterUtility but shown and edited in
    ''' minutes, so this value divides on load and multiplies on save.
    ''' </summary>
    Private Const SECONDS_PER_MINUTE As Integer = 60

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' 操作音設定一覧を表示する
    ''' </summary>
    Private Sub ShowOperationSoundSettings()
        ' Each Show and Set method returns without doing anything when its control is Nothing.
        If IsNothing(BtDropDownBoxKeyTouchSound) Then
            Return
        End If

        ' The stored setting is compared with each row's value column as an invariant-culture
        ' string, so a stored value with no matching row still lists every row but leaves the
        ' drop-down text unchanged.
        Dim operationSoundSettings As Integer = SystemParameterUtility.GetOperationSoundSettings()
        BtDropDownBoxKeyTouchSound.Items.Clear()

        For Each list As List(Of String) In MessageResources.OPERATION_SOUND_SELECTION_ITEM
            BtDropDownBoxKeyTouchSound.Items.Add(list(1))

            If list(0) = operationSoundSettings.ToString(CultureInfo.InvariantCulture) Then
                BtDropDownBoxKeyTouchSound.Text = list(1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 読取音設定一覧表示処理
    ''' </summary>
    Private Sub ShowScanningSettings()
        If IsNothing(BtDropDownBoxScanningSound) Then
            Return
        End If

        ' Works the same way as the operation sound list: every row's text is listed, and the row
        ' whose value equals the success buzzer level is shown.
        Dim scanEndBuzzer As Integer = SystemParameterUtility.GetBuzzerLevelWhenScanningSucceed()
        BtDropDownBoxScanningSound.Items.Clear()

        For Each list As List(Of String) In MessageResources.SCAN_SOUND_SELECTION_ITEM
            BtDropDownBoxScanningSound.Items.Add(list(1))

            If list(0) = scanEndBuzzer.ToString(CultureInfo.InvariantCulture) Then
                BtDropDownBoxScanningSound.Text = list(1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' オートオフ時間設定表示処理
    ''' </summary>
    Private Sub ShowAutoPowerOffTime()
        If IsNothing(_btTextBoxAutoPowerOffTime) Then
            Return
        End If

        Dim autoPowerOffTime As Integer = SystemParameterUtility.GetAutoPowerOffTime()
        ' VB's / yields a Double and CInt rounds half to even, so 90 seconds shows as 2 minutes,
        ' 150 seconds also shows as 2, and anything up to 30 seconds shows as 0.
        autoPowerOffTime = CInt(autoPowerOffTime / SECONDS_PER_MINUTE)

        _btTextBoxAutoPowerOffTime.InitialText = autoPowerOffTime.ToString( _
                     CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' バックライト時間設定一覧表示処理
    ''' </summary>
    Private Sub ShowBackLightTime()
        If IsNothing(_btTextBoxBackLighttime) Then
            Return
        End If

        ' Backlight time is shown as stored, with no unit conversion, unlike auto power-off time.
        Dim backLightTime As Integer = SystemParameterUtility.GetBackLightTime()

        _btTextBoxBackLighttime.InitialText = backLightTime.ToString( _
                    CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' バックライト設定一覧表示処理
    ''' </summary>
    Private Sub ShowBackLightSettings()
        If IsNothing(BtDropDownBoxBacklight) Then
            Return
        End If

        Dim backLightLevelWhenNormal As Integer
        Dim backLightLevelWhenStandby As Integer

        ' Both raw levels are snapped to a row's value through ConvertSettableValue, because the
        ' rows are compared by their value column below.
        backLightLevelWhenStandby = ConvertSettableValue( _
            SystemParameterUtility.GetBackLightLevelWhenStandby())

        backLightLevelWhenNormal = ConvertSettableValue( _
            SystemParameterUtility.GetBackLightLevelWhenNormal())

        BtDropDownBoxBacklight.Items.Clear()

        For Each list As List(Of String) In MessageResources.BACK_LIGHT_SELECTION_ITEM

            ' Only rows whose value is at least the standby level are offered, so the list never
            ' contains a normal level below standby.
            If Integer.Parse(list(0), CultureInfo.InvariantCulture) >= _
                backLightLevelWhenStandby Then

                BtDropDownBoxBacklight.Items.Add(list(1))

                ' If the normal level's row was filtered out by the standby check, this loop
                ' assigns no text.
                If list(0) = backLightLevelWhenNormal.ToString( _
                    CultureInfo.InvariantCulture) Then
                    BtDropDownBoxBacklight.Text = list(1)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' システムパラメータの値を設定可能値に変換する
    ''' 変換対象は以下の表を参考に
    ''' １～３    ：弱
    ''' ４～６    ：中
    ''' ７～９    ：強
    ''' </summary>
    ''' <param name = "backLightLevel">[IN]バックライトレベル</param>
    ''' <returns>変換後のバックライトレベル</returns>
    Private Function ConvertSettableValue(ByVal backLightLevel As Integer) As Integer
        Dim convertedValue As Integer

        Dim listValue As String
        ' Maps a raw level to the value column of one of the first three rows: 1–3 go to row 0,
        ' 4–6 to row 1, 7–9 to row 2, and anything else, including 0 or negatives, goes to row 0.
        ' For example, a stored level of 5 returns whatever number row 1 holds.
        Select Case backLightLevel
            Case 1 To 3 ' 弱
                listValue = MessageResources.BACK_LIGHT_SELECTION_ITEM(0)(0)
            Case 4 To 6 ' 中  
                listValue = MessageResources.BACK_LIGHT_SELECTION_ITEM(1)(0)
            Case 7 To 9 ' 強  
                listValue = MessageResources.BACK_LIGHT_SELECTION_ITEM(2)(0)
            Case Else
                listValue = MessageResources.BACK_LIGHT_SELECTION_ITEM(0)(0)
        End Select

        ' Any exception from this parse is swallowed and replaced by row 1's value; that second
        ' parse has no Try around it.
        Try
            convertedValue = Integer.Parse(listValue, CultureInfo.InvariantCulture)
        Catch ex As Exception
            ' 表示一覧から取得した値がInteger型に変換できない場合
            ' デフォルト値は"中"
            convertedValue = Integer.Parse( _
                MessageResources.BACK_LIGHT_SELECTION_ITEM(1)(0), CultureInfo.InvariantCulture)
        End Try

        Return convertedValue
    End Function

    ''' <summary>
    ''' バックライト設定更新
    ''' </summary>
    Private Sub SetBacklight()
        If IsNothing(BtDropDownBoxBacklight) Then
            Return
        End If

        For Each list As List(Of String) In MessageResources.BACK_LIGHT_SELECTION_ITEM

            ' The selected item is matched by its display text. CStr of Nothing gives Nothing,
            ' which VB string comparison treats as empty, so with no selection nothing is written
            ' unless a row has empty text.
            If list(1) <> CStr(BtDropDownBoxBacklight.SelectedItem) Then
                Continue For
            End If

            ' Only the first matching row is written, and only SetBackLightLevel is called here.
            SystemParameterUtility.SetBackLightLevel(Integer.Parse(list(0), CultureInfo.InvariantCulture))
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' バックライト時間の設定を行う
    ''' </summary>
    Private Sub SetBacklightTime()
        If IsNothing(_btTextBoxBackLighttime) Then
            Return
        End If

        ' Any non-empty ErrorManager message after parsing skips the write. VB treats Nothing and
        ' an empty string as equal, so both count as no error.
        Dim value As Decimal = MathUtility.ParseToDecimal(_btTextBoxBackLighttime.Text)

        If ErrorManager.GetError() <> Nothing Then
            Exit Sub
        End If

        ' Convert.ToInt32 on a Decimal rounds half to even, so 2.5 is stored as 2 and 3.5 as 4.
        SystemParameterUtility.SetBackLightTime(Convert.ToInt32(value))
    End Sub

    ''' <summary>
    ''' オートオフ時間の設定を行う関数
    ''' </summary>
    Private Sub SetAutoPowerOffTime()
        If IsNothing(_btTextBoxAutoPowerOffTime) Then
            Return
        End If

        Dim value As Decimal = MathUtility.ParseToDecimal(_btTextBoxAutoPowerOffTime.Text)

        If ErrorManager.GetError() <> Nothing Then
            Exit Sub
        End If

        ' Minutes are turned back into seconds before storing, e.g. 5 becomes 300 and 1.5 becomes
        ' exactly 90.
        value = value * SECONDS_PER_MINUTE

        SystemParameterUtility.SetAutoPowerOffTime(Convert.ToInt32(value))
    End Sub

    ''' <summary>
    ''' 読取音設定更新
    ''' </summary>
    Private Sub SetScanningSound()
        If IsNothing(BtDropDownBoxScanningSound) Then
            Return
        End If

        For Each list As List(Of String) In MessageResources.SCAN_SOUND_SELECTION_ITEM

            If list(1) <> CStr(BtDropDownBoxScanningSound.SelectedItem) Then
                Continue For
            End If

            ' The one selected level is written as both the success and the error sound level, so
            ' the two are equal after saving from this form.
            SystemParameterUtility.SetScanningSuccessSoundLevel(Integer.Parse(list(0), CultureInfo.InvariantCulture))
            SystemParameterUtility.SetScanningErrorSoundLevel(Integer.Parse(list(0), CultureInfo.InvariantCulture))
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' 操作音設定更新
    ''' </summary>
    Private Sub SetOperationSound()
        If IsNothing(BtDropDownBoxKeyTouchSound) Then
            Return
        End If

        ' Works like SetBacklight: the selected display text is looked up and only the first
        ' matching row's value is stored.
        For Each list As List(Of String) In MessageResources.OPERATION_SOUND_SELECTION_ITEM

            If list(1) <> CStr(BtDropDownBoxKeyTouchSound.SelectedItem) Then
                Continue For
            End If

            SystemParameterUtility.SetOperationSoundLevel(Integer.Parse(list(0), CultureInfo.InvariantCulture))
            Exit For
        Next
    End Sub

    ''' <summary>
    ''' F4キー割当て機能実行処理
    ''' </summary>
    ''' <param name="eventArgs">[IN]イベントデータ</param>
    Protected Overrides Sub F4KeyAction(ByVal eventArgs As EventArgs)
        '「OK」ボタンにフォーカスを設定
        _btButtonOK.Focus()

        '「OK」ボタンクリックイベントを発行します。
        _btButtonOK.PerformClick()
    End Sub

    ''' <summary>
    ''' 設定反映前のチェック
    ''' </summary>
    Private Function CheckValidInputBeforeFixing() As Boolean
        ' Auto power-off time is checked before backlight time, both with the same second argument
        ' 0, and the first failure returns False so that OK writes no setting at all.
        If Not _btTextBoxAutoPowerOffTime.CheckValidInput(_btTextBoxAutoPowerOffTime.Text, 0) Then
            Return False
        End If

        If Not _btTextBoxBackLighttime.CheckValidInput(_btTextBoxBackLighttime.Text, 0) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' F1キー割当て機能実行処理
    ''' </summary>
    ''' <param name="eventArgs">[IN]イベントデータ</param>
    Protected Overrides Sub F1KeyAction(ByVal eventArgs As EventArgs)
        '「キャンセル」ボタンにフォーカスを設定
        _btButtonCancel.Focus()

        '「キャンセル」ボタンクリックイベントを発行します。
        _btButtonCancel.PerformClick()
    End Sub

#Region "イベントハンドラ"
    ''' <summary>
    ''' フォームロード時のイベントハンドラ
    ''' </summary>
    ''' <param name="sender">オブジェクト(通常は指定しない)</param> 
    ''' <param name="e">EventArgs</param> 
    Private Sub BtEnvironmentSettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        Dim errorMessage As String

        ' Settings load in a fixed order and each step's ErrorManager message is shown before the
        ' next step runs, so one failing setting does not stop the rest from loading.
        ShowBackLightSettings()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        ShowBackLightTime()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        ShowAutoPowerOffTime()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        ShowScanningSettings()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        ShowOperationSoundSettings()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If
    End Sub

    Private Sub BtEnvironmentSettingsForm_KeyDown(ByVal sender As Object, _
                                                  ByVal e As System.Windows.Forms.KeyEventArgs) _
                                        Handles Me.KeyDown
        ' Every key press goes first through the inherited ConvertUnrecognizedKey and then through
        ' KeyAssignedAction, with the same event data.
        ConvertUnrecognizedKey(e)

        KeyAssignedAction(e)
    End Sub

    Private Sub DateAndTimeSettingButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles _btButtonDateTimeSetting.Click
        Using dateAndTimeSettingDialog As New DateAndTimeSettingDialog()
            ' The dialog is placed by LayoutUtility from its own size, shown modally, and disposed
            ' by Using once it closes.
            dateAndTimeSettingDialog.Location = LayoutUtility.CalculateDisplayLocation(dateAndTimeSettingDialog.Size)
            dateAndTimeSettingDialog.ShowDialog()
        End Using
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles _btButtonOK.Click
        Dim errorMessage As String

        '設定反映前のチェック
        If CheckValidInputBeforeFixing() = False Then
            ' A validation failure leaves the form open with nothing saved.
            Exit Sub
        End If

        ' Saving runs in the same order as loading, and an error from one step is shown without
        ' stopping the later steps.
        SetBacklight()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        SetBacklightTime()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        SetAutoPowerOffTime()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        SetScanningSound()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        SetOperationSound()

        ' エラーが発生していた場合
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
        End If

        ' The form closes even if a save step reported an error.
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles _btButtonCancel.Click
        ' Nothing edited on the form is written before it closes.
        Me.Close()
    End Sub
#End Region
End Class
