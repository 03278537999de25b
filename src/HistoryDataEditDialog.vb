''' <summary>
''' Lets the user edit a single value, shown either in a text box or in a date box that occupy the
''' same spot on the form. The caller must call CreateTextEditArea or CreateEditArea before showing
''' the dialog. That call configures one editor, hides the other and records the choice in
''' _logEditType. OnShown uses that choice to focus the editor, and the OK handler uses it to copy
''' that editor's Text into _editValue, which GetNewValue returns. F1 clicks Cancel and F4 clicks
''' OK, and both close the dialog with the matching DialogResult.
''' </summary>
Public Class HistoryDataEditDialog
    Inherits BtForm

#Region "Property"
    ''' <summary>
    ''' フィールド名テキスト の設定処理です.
    ''' </summary>
    Public WriteOnly Property FieldNameText() As String
        Set(value As String)
            ' Wraps the given name in square brackets before showing it, so "Weight" appears as
            ' "[Weight]".
            _labelFieldName.Text = String.Format("[{0}]", value)
        End Set

    End Property

#End Region

#Region "Field"
    ''' <summary>
    ''' Set only by the two Create methods; OnShown and OKButton_Click both branch on it, so one of
    ''' those methods must run before the dialog is shown.
    ''' </summary>
    Private _logEditType As LogEditType
    ''' <summary>
    ''' Written only by OKButton_Click, so after Cancel, GetNewValue still returns String.Empty.
    ''' </summary>
    Private _editValue As String = String.Empty

#End Region

#Region "Constructor"
    ''' <summary>
    ''' コンストラクタです.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '-------------------------------------
        '基本情報の設定
        '-------------------------------------
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '-------------------------------------
        '値の設定
        '-------------------------------------
        ' 位置の調整
        _textBox.Size = _dateBox.Size
        ' Both editors are placed at the same position and size, so toggling Visible in the Show
        ' methods swaps one for the other in place.
        _textBox.Location = _dateBox.Location

    End Sub

#End Region

#Region "Initialize Method"
    ''' <summary>
    ''' 初期化処理です.
    ''' </summary>
    ''' <param name="value"></param>
    Public Sub CreateTextEditArea(value As String)

        '-------------------------------------
        'パーツの設定
        '-------------------------------------
        ' テキストボックス表示
        ShowTextBox(value, InputControl.StringTextBox, 0)

        '-------------------------------------
        '値の設定
        '-------------------------------------
        '基本情報
        _logEditType = LogEditType.TextBox

    End Sub

    ''' <summary>
    ''' 初期化処理です.
    ''' </summary>
    ''' <param name="value">エリアに表示する値</param>
    ''' <param name="screenData">ログアイテムの画面上の表現方法</param>
    Public Sub CreateEditArea(value As String, screenData As LogItemScreenData)

        '-------------------------------------
        'パーツの設定
        '-------------------------------------
        Select Case screenData.LogEditType

            ' Radio button and check box values are edited as numbers in the text box, with their
            ' ranges set in ShowTextBox. An InputControl value not listed in either case shows no
            ' editor and leaves _logEditType unchanged.
            Case InputControl.StringTextBox,
                 InputControl.IntegerTextBox,
                 InputControl.RealTextBox,
                 InputControl.RadioButton,
                 InputControl.CheckBox

                ' テキストボックス表示
                ShowTextBox(value, screenData.LogEditType, screenData.DecimalPlaces)

                ' 値の設定
                _logEditType = LogEditType.TextBox

            Case InputControl.DateBox

                ' 日付ボックスの表示
                ShowDateBox(value, screenData.DateFormatType, screenData.DateSeparatorType)

                ' 値の設定
                _logEditType = LogEditType.DateBox

        End Select

    End Sub

    ''' <summary>
    ''' 初期化処理(日付ボックス)です.
    ''' </summary>
    ''' <param name="value">値</param>
    ''' <param name="pattern">表示形式</param>
    ''' <param name="separator">区切り記号</param>
    Private Sub ShowDateBox(value As String, pattern As DatePattern, separator As DateSeparator)

        '-------------------------------------
        'パーツの設定
        '-------------------------------------
        _dateBox.OutputPattern = pattern
        _dateBox.OutputSeparator = separator
        ' The output pattern and separator are assigned before the value, so the date box already
        ' has its format when it receives the text.
        _dateBox.Text = value
        _dateBox.Visible = True

        ' Hides the text box so that only the date box is shown in the shared position.
        _textBox.Visible = False

    End Sub

    ''' <summary>
    ''' 初期化処理(テキストボックス)です.
    ''' </summary>
    ''' <param name="value">値</param>
    ''' <param name="inputControl">入力エリアタイプ</param>
    ''' <param name="decimalPlaces">小数点以下の桁数</param>
    Private Sub ShowTextBox(value As String, inputControl As InputControl, decimalPlaces As Integer)

        '-------------------------------------
        'パーツの設定
        '-------------------------------------
        ' 入力モードの設定
        Select Case inputControl

            Case InputControl.StringTextBox

                ' Free text input gets no decimal places or range settings.
                _textBox.InputMode = InputMode.ScanAndKeyAlphanumeric

            Case InputControl.IntegerTextBox

                _textBox.InputMode = InputMode.KeyNumeric

                ' 小数点以下の桁数の設定
                _textBox.DecimalPlaces = decimalPlaces

            Case InputControl.RealTextBox

                _textBox.InputMode = InputMode.KeyNumeric

                ' 小数点以下の桁数の設定
                _textBox.DecimalPlaces = decimalPlaces

            Case InputControl.RadioButton

                _textBox.InputMode = InputMode.KeyNumeric
                ' Radio buttons are entered as an option number from 1 to 8, with no decimals.
                _textBox.Minimum = 1
                _textBox.Maximum = 8
                _textBox.DecimalPlaces = 0

            Case InputControl.CheckBox

                _textBox.InputMode = InputMode.KeyNumeric
                ' A check box is entered as 0 or 1, with no decimals.
                _textBox.Minimum = 0
                _textBox.Maximum = 1
                _textBox.DecimalPlaces = 0

        End Select

        ' 初期文字列
        _textBox.InitialText = value

        ' 可視にする
        _textBox.Visible = True
        ' Hides the date box so that only the text box is shown in the shared position.
        _dateBox.Visible = False

    End Sub

#End Region

#Region "public Method"
    ''' <summary>
    ''' 入力情報の取得処理です.
    ''' </summary>
    ''' <returns>値</returns>
    Public Function GetNewValue() As String

        ' 値の設定
        Return _editValue

    End Function

#End Region

#Region "F1～F12キーの機能実装"
    ''' <summary>
    ''' F1キーの処理です.
    ''' </summary>
    Protected Overrides Sub F1KeyAction(eventArgs As EventArgs)

        ' 'キャンセル' ボタンをクリックする
        _cancelButton.Focus()
        ' Moving focus to the button first takes focus away from the editor before the click
        ' handler runs.
        _cancelButton.PerformClick()

    End Sub

    ''' <summary>
    ''' F4キーの処理です.
    ''' </summary>
    Protected Overrides Sub F4KeyAction(eventArgs As EventArgs)

        ' '確定' ボタンをクリックする
        _okButton.Focus()
        ' Same focus-then-click sequence as F1. The OK handler then reads the visible editor's
        ' Text and closes the dialog.
        _okButton.PerformClick()

    End Sub

#End Region

#Region "Event Handler"

    ''' <summary>
    ''' フォームが表示されたときの処理です
    ''' </summary>
    ''' <param name="e">イベント パラメータ</param>
    Protected Overrides Sub OnShown(e As EventArgs)
        ' After the base handling, focus goes to whichever editor the Create method made visible.
        Call MyBase.OnShown(e)

        ' フォーカス設定
        Select Case _logEditType
            Case LogEditType.DateBox

                _dateBox.Focus()

            Case LogEditType.TextBox

                _textBox.Focus()

        End Select

    End Sub

    ''' <summary>
    ''' キー押下処理です.
    ''' </summary>
    ''' <param name="sender">イベント発生元オブジェクト</param>
    ''' <param name="e"> イベント パラメータ</param>
    Private Sub LogEditDialog_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Forwards every key pressed on the form to the inherited KeyAssignedAction.
        KeyAssignedAction(e)
    End Sub

    ''' <summary>
    ''' Okボタンクリックイベントです.
    ''' </summary>
    ''' <param name="sender">イベント発生元オブジェクト</param>
    ''' <param name="e">イベント パラメータ</param>
    Private Sub OKButton_Click(sender As System.Object, e As System.EventArgs) Handles _okButton.Click

        ' 値の設定
        Select Case _logEditType

            Case LogEditType.DateBox

                ' The date box's Text is taken exactly as displayed, in the pattern and separator
                ' set by ShowDateBox.
                _editValue = _dateBox.Text

            Case LogEditType.TextBox

                ' Numeric, radio and check box entries are also returned as the text box's string,
                ' not converted to numbers.
                _editValue = _textBox.Text

        End Select

        ' ダイアログの閉じる時の結果として、Okを設定します
        Me.DialogResult = Windows.Forms.DialogResult.OK

        ' ダイアログを閉じる
        Me.Close()

    End Sub

    ''' <summary>
    ''' キャンセルボタンクリックイベントです.
    ''' </summary>
    ''' <param name="sender">イベント発生元オブジェクト</param>
    ''' <param name="e">イベント パラメータ</param>
    Private Sub CancelButton_Click(sender As System.Object, e As System.EventArgs) Handles _cancelButton.Click

        ' ダイアログの閉じる時の結果として、キャンセルを設定します
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' ダイアログを閉じる
        Me.Close()

    End Sub

#End Region

#Region "Override Method"
    ''' <summary>
    ''' 描画処理です
    ''' </summary>
    ''' <param name="e">イベント パラメータ</param>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        ' The base painting runs first, so the border drawn by DrawFormBorder appears over it.
        Call MyBase.OnPaint(e)

        '枠の描画
        DrawUtility.DrawFormBorder(Me)

    End Sub

#End Region

End Class
