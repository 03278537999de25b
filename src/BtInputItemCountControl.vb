''' <summary>
''' Ties an item text box to up to three quantity text boxes: the quantity boxes stay disabled until
''' the item box has text, and each quantity is logged as its text times a per-box unit. Initialize
''' must run after the boxes, units and entry type are set, because it copies them into parallel
''' lists and wires handlers once. In SingleInput mode, entering or rescanning the same item counts
''' the first quantity up by one, while scanning a different item saves the current entry through
''' OutputLogEvent and then fixes the new item at quantity 1. In MultipleInput mode, quantity edits
''' recompute the weighted total on the sum label.
''' </summary>
Public Class BtInputItemCountControl
    Inherits System.ComponentModel.Component
    Implements ILogItemControl
    Private _name As String = String.Empty

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Item box whose text decides whether the quantity boxes are enabled and whose confirmed value
    ''' is compared with later entries and scans; its handlers are wired only if it is set before
    ''' Initialize.
    ''' </summary>
    Private WithEvents _inputItemTool As BtTextBox = Nothing

    Public Property InputItemTool() As BtTextBox
        Get
            Return _inputItemTool
        End Get
        Set(value As BtTextBox)
            _inputItemTool = value
        End Set
    End Property

    ' **********************
    ' ***** 数量入力項目 *****
    ' **********************
    Private ReadOnly _numberInputList As New List(Of BtTextBox)
    ''' <summary>
    ''' Parallel to _numberInputList and filled only by AddList, so entry i is the multiplier for
    ''' box i and both lists always grow together.
    ''' </summary>
    Private ReadOnly _unitList As New List(Of Integer)

    ''' <summary>
    ''' Up to three quantity boxes; a Nothing box is skipped when listing, logs an empty string,
    ''' passes validation and reports default types.
    ''' </summary>
    Private WithEvents _firstInputQuantity As BtTextBox = Nothing
    Private WithEvents _secondInputQuantity As BtTextBox = Nothing
    Private WithEvents _thirdInputQuantity As BtTextBox = Nothing

    ''' <summary>
    ''' Multipliers applied to each box's value when logging and totalling; they are copied into
    ''' _unitList at Initialize, so later changes reach GetLogData but not the sum label. For
    ''' example text 3 with unit 12 logs 36.
    ''' </summary>
    Private _firstInputQuantityUnit As Integer = 1
    Private _secondInputQuantityUnit As Integer = 1
    Private _thirdInputQuantityUnit As Integer = 1

    Public Property FirstInputQuantity() As BtTextBox
        Get
            Return _firstInputQuantity
        End Get
        Set(value As BtTextBox)
            _firstInputQuantity = value
        End Set
    End Property

    Public Property SecondInputQuantity() As BtTextBox
        Get
            Return _secondInputQuantity
        End Get
        Set(value As BtTextBox)
            _secondInputQuantity = value
        End Set
    End Property

    Public Property ThirdInputQuantity() As BtTextBox
        Get
            Return _thirdInputQuantity
        End Get
        Set(value As BtTextBox)
            _thirdInputQuantity = value
        End Set
    End Property

    Public Property FirstInputQuantityUnit() As Integer
        Get
            Return _firstInputQuantityUnit
        End Get
        Set(value As Integer)
            _firstInputQuantityUnit = value
        End Set
    End Property
    Public Property SecondInputQuantityUnit() As Integer
        Get
            Return _secondInputQuantityUnit
        End Get
        Set(value As Integer)
            _secondInputQuantityUnit = value
        End Set
    End Property
    Public Property ThirdInputQuantityUnit() As Integer
        Get
            Return _thirdInputQuantityUnit
        End Get
        Set(value As Integer)
            _thirdInputQuantityUnit = value
        End Set
    End Property

    Private _sumOfInputQuantityValueLabel As BtLabel = Nothing

    Public Property SumOfInputQuantityValueLabel() As BtLabel
        Get
            Return _sumOfInputQuantityValueLabel
        End Get
        Set(value As BtLabel)
            _sumOfInputQuantityValueLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Selects what SetEventHandler wires: SingleInput brings count-up and scan handling,
    ''' MultipleInput brings the live total. Changing it after Initialize rewires nothing.
    ''' </summary>
    Private _quantityEntryType As App.Enums.QuantityEntryType = App.Enums.QuantityEntryType.SingleInput
    Public Property QuantityEntryType() As App.Enums.QuantityEntryType
        Get
            Return _quantityEntryType
        End Get
        Set(value As App.Enums.QuantityEntryType)
            _quantityEntryType = value
        End Set
    End Property

    ''' <summary>
    ''' Quantity box that last raised AttachScanEvent; OnScannedInInputQuantity reads the scan from
    ''' this box.
    ''' </summary>
    Private _focusedInput As BtTextBox = Nothing

    Public Event OutputLogEvent(sender As Object, e As DataInputEventArgs)

    ''' <summary>
    ''' Records whether OnScannedInInputQuantity is subscribed to the dispatcher's ScannedEvent, so
    ''' a focus change can drop the old subscription before adding one.
    ''' </summary>
    Private _scannedEventAttatched As Boolean = False

    ''' <summary>
    ''' Item text last confirmed by a data input or a scan; the same item entered again counts up
    ''' instead of restarting at 1. Cleared when the item box resets.
    ''' </summary>
    Private _fixedItemData As String = String.Empty

    ''' <summary>
    ''' Indexes 0 to 2 map to the three quantity boxes; any other index, like a missing box, reports
    ''' RealTextBox.
    ''' </summary>
    Public ReadOnly Property LogEditType(index As Integer) As App.Enums.InputControl Implements ILogItemControl.LogEditType

        Get
            Select Case index
                Case 0
                    Return GetLogEditType(_firstInputQuantity)
                Case 1
                    Return GetLogEditType(_secondInputQuantity)
                Case 2
                    Return GetLogEditType(_thirdInputQuantity)
                Case Else
                    Return App.Enums.InputControl.RealTextBox
            End Select
        End Get
    End Property

    Public ReadOnly Property DecimalPlaces(index As Integer) As Integer Implements ILogItemControl.DecimalPlaces

        Get
            Select Case index
                Case 0
                    Return GetDecimalPlaces(_firstInputQuantity)
                Case 1
                    Return GetDecimalPlaces(_secondInputQuantity)
                Case 2
                    Return GetDecimalPlaces(_thirdInputQuantity)
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    Public ReadOnly Property CheckDuplicateReading(index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading

        Get
            ' Quantity readings are not checked for duplicates at any index.
            CheckDuplicateReading = False
        End Get
    End Property

    ''' <summary>
    ''' Compares by reference, so it is True only when the target is the very box at that index.
    ''' </summary>
    Public ReadOnly Property IsSameLogItem(index As Integer, targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem

        Get
            Select Case index
                Case 0
                    Return _firstInputQuantity Is targetLogItemControl
                Case 1
                    Return _secondInputQuantity Is targetLogItemControl
                Case 2
                    Return _thirdInputQuantity Is targetLogItemControl
                Case Else
                    Return False
            End Select
        End Get

    End Property

    ''' <summary>
    ''' Order matters: the list must exist before its boxes get handlers and before SetGrayout
    ''' enables them. A second call appends the boxes to the lists again and adds the handlers
    ''' again.
    ''' </summary>
    Public Sub Initialize()

        CreateNumberInputList()
        SetEventHandler()
        SetGrayout()

    End Sub

    Private Sub SetGrayout()

        ' Quantity boxes are enabled only while an item box exists and holds text; with no item
        ' box they stay disabled.
        Dim isEnabled As Boolean = False

        If Not IsNothing(_inputItemTool) AndAlso Not String.IsNullOrEmpty(_inputItemTool.Text) Then
            isEnabled = True
        End If

        For Each numInput As BtTextBox In _numberInputList
            numInput.Enabled = isEnabled
        Next

    End Sub

    Private Sub CreateNumberInputList()

        AddList(_firstInputQuantity, _firstInputQuantityUnit)
        AddList(_secondInputQuantity, _secondInputQuantityUnit)
        AddList(_thirdInputQuantity, _thirdInputQuantityUnit)

    End Sub

    Private Sub AddList(btTextBox As BtTextBox, unit As Integer)

        ' Missing boxes are not added, so list positions differ from the 0 to 2 interface indexes
        ' when an earlier box is Nothing.
        If IsNothing(btTextBox) Then
            Return
        End If

        _numberInputList.Add(btTextBox)
        _unitList.Add(unit)

    End Sub

    Private Function CanCountUp() As Boolean

        ' Count-up is allowed only in SingleInput mode with exactly one registered quantity box.
        If _quantityEntryType <> App.Enums.QuantityEntryType.SingleInput OrElse _numberInputList.Count <> 1 Then
            Return False
        End If

        Return True

    End Function

    Private Sub UpdateNumberInput(btTextBox As BtTextBox, newValue As String)

        ' Reformats with the box's own decimal places in invariant culture, e.g. 3 with two places
        ' shows 3.00. Decimal.Parse throws on non-numeric text, and the callers here pass CountUp
        ' output or the literal 1.
        btTextBox.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:f" + btTextBox.DecimalPlaces.ToString(System.Globalization.CultureInfo.InvariantCulture) + "}", Decimal.Parse(newValue, System.Globalization.CultureInfo.InvariantCulture))
        btTextBox.SelectAll()
    End Sub

    Private Function CountUp(number As String) As String

        Dim countedValue As Decimal
        Try
            ' Empty or unparsable text restarts the count, giving 1; otherwise one is added, e.g.
            ' 4 becomes 5 and 2.5 becomes 3.5.
            If String.IsNullOrEmpty(number) Then
                Return "1"
            End If
            countedValue = Decimal.Parse(number, Globalization.CultureInfo.InvariantCulture)
            Return (countedValue + 1).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return "1"
        End Try

    End Function

    Private Sub UpdateAmountLabel()

        If IsNothing(_sumOfInputQuantityValueLabel) Then
            Return
        End If

        ' Nothing is the Decimal default, so the sum starts at 0.
        Dim totalAmount As Decimal = Nothing

        For count As Integer = 0 To _numberInputList.Count - 1
            Try
                ' Empty boxes add nothing and text that fails to parse is left out of the sum;
                ' e.g. 2 with unit 6 plus 1 with unit 1 gives 13.
                If String.IsNullOrEmpty(_numberInputList(count).Text) Then
                    Continue For
                End If
                totalAmount += Decimal.Parse(_numberInputList(count).Text, System.Globalization.CultureInfo.InvariantCulture) * _unitList(count)
            Catch ex As Exception
                '' Do nothing
            End Try
        Next

        ' The total uses the largest decimal places of any box, so boxes with 0 and 2 places show
        ' 13 as 13.00.
        Dim decimalPlace As Integer = 0
        For Each numberInputBox As BtTextBox In _numberInputList
            If decimalPlace < numberInputBox.DecimalPlaces Then
                decimalPlace = numberInputBox.DecimalPlaces
            End If
        Next

        _sumOfInputQuantityValueLabel.Text = String.Format("{0:f" + decimalPlace.ToString(System.Globalization.CultureInfo.InvariantCulture) + "}", totalAmount)

    End Sub

    Private Sub OnInputtedItemBySingleInput(sender As Object, dataInputEventArgs As DataInputEventArgs)

        ' Acts only on a successful item entry, and only the first quantity box is counted however
        ' many boxes exist.
        If Not dataInputEventArgs.Result Then
            Return
        End If

        If IsNothing(_firstInputQuantity) Then
            Return
        End If

        ' Puts the first quantity box into EditMode before its value is rewritten.
        _firstInputQuantity.ChangeMode(App.Enums.KeyOperationType.EditMode, True, False)

        '' カウントアップ
        If CanCountUp() AndAlso _fixedItemData = _inputItemTool.Text Then
            ' Reached when count-up is allowed and the item equals the last confirmed one, so
            ' entering the same item twice takes the quantity from 1 to 2; any other item restarts
            ' at 1.
            UpdateNumberInput(_firstInputQuantity, CountUp(_firstInputQuantity.Text))
        Else
            UpdateNumberInput(_firstInputQuantity, "1")
        End If
        ' Remembers the item so the next identical entry counts up.
        _fixedItemData = _inputItemTool.Text

    End Sub

    Private Sub ProcessOnInputSameOrElseItem(inputData As String)

        ' A pending ErrorManager error stops scan handling before anything changes.
        If Not ErrorManager.GetError() = Nothing Then
            Return
        End If

        If IsNothing(_firstInputQuantity) Then
            Return
        End If

        ' Turned on up front; only the two paths that set a counted or reset quantity turn it off
        ' again, so each early return leaves it on.
        _firstInputQuantity.ControlledFocus = True

        '' 数量入力要素が一点のみのときのみ、左上からカウントアップする
        If _numberInputList.Count <> 1 Then
            ' With two or three quantity boxes a scan ends here.
            Return
        End If

        ' Same item scanned again: one is added to the shown quantity and no log entry is saved.
        If inputData = _inputItemTool.Text AndAlso CanCountUp() Then
            '' 点数を取得して画面に設定（表示値）
            UpdateNumberInput(_firstInputQuantity, CountUp(_firstInputQuantity.Text))
            '' 数量エンターをしない
            _firstInputQuantity.ControlledFocus = False
            Return
        End If

        '' 数量入力要素が有効でない場合は終了する
        If Not _firstInputQuantity.CheckAndFixDisplayText() Then
            ' Stops when the current quantity text cannot be fixed, so an invalid quantity is not
            ' logged on this path.
            Return
        End If

        '' 貯蔵数量入力項目を確定
        _firstInputQuantity.PreprocessEnterData()

        ' A different item was scanned: the pending item and quantity are saved through
        ' OutputLogEvent first, and the new item is taken only when Result is True afterwards.
        Dim ea As New DataInputEventArgs

        ' 貯蔵符号随伴登録テーブルに入力内容を保存したいので、基本的に確定処理を流用するために追加
        RaiseEvent OutputLogEvent(_firstInputQuantity, ea)
        '' 保存処理が失敗すれば中断
        If Not ea.Result Then
            '' エラーメッセージはログを保存しようとしたほうからでる
            Return
        End If

        ''要素を設定
        _inputItemTool.Text = inputData

        ''データをリセットする
        _firstInputQuantity.Reset()

        '' 内容を確定する
        If Not _inputItemTool.CheckAndFixDisplayText() Then
            ' If the new item fails its check or its entry, focus goes back to the item box while
            ' the quantity stays reset and _fixedItemData still holds the previous item.
            _inputItemTool.Focus()
            Return
        End If
        If Not _inputItemTool.EnterData() Then
            _inputItemTool.Focus()
            Return
        End If

        ' New item confirmed: it becomes the count-up reference and starts at quantity 1.
        _fixedItemData = inputData
        UpdateNumberInput(_firstInputQuantity, "1")
        '' 数量エンターをしない
        _firstInputQuantity.ControlledFocus = False

    End Sub

    ''' <summary>
    ''' 数量項目でスキャンした際の処理（主に減員や現品を変更したときの処理用）
    ''' </summary>
    ''' <param name="result"></param>
    Private Sub OnScannedInInputQuantity(result As Integer)

        ' Runs on the dispatcher's ScannedEvent while a quantity box has focus; the scan is read
        ' from that box, not from the item box.
        Dim inputData = _focusedInput.ReadScanData()

        '' 入力データ繰り返しチェック
        If Not _focusedInput.ValidateScanning(result, inputData) Then
            ' Scans the box's own validation rejects are dropped.
            Return
        End If

        ProcessOnInputSameOrElseItem(inputData)

    End Sub

    ''' <summary>
    ''' リセット後のイベント処理
    ''' </summary>
    ''' <param name="sender">リセットを呼んだオブジェクトが返る</param>
    ''' <param name="e">イベントデータ(使われません)</param>
    Private Sub AfterItemToolReset(sender As Object, e As EventArgs)

        ' Clearing the reference makes the next entry start at 1 even if it matches the previous
        ' item.
        _fixedItemData = String.Empty

    End Sub

    Private Sub AfterSumOfInputQuantityValueLabellReset(sender As Object, e As EventArgs)

        ' Recomputes the total from the current boxes, so the label does not keep its reset text.
        UpdateAmountLabel()

    End Sub

    Private Sub SetEventHandler()

        ' Without an item box nothing is wired, including the quantity box and sum label handlers.
        If IsNothing(_inputItemTool) Then
            Return
        End If

        AddHandler _inputItemTool.TextChanged, AddressOf InputItemTool_TextChanged
        AddHandler _inputItemTool.AfterReset, AddressOf AfterItemToolReset
        ' Count-up on item data input is wired only in SingleInput mode.
        If _quantityEntryType = App.Enums.QuantityEntryType.SingleInput Then
            AddHandler _inputItemTool.DataInput, AddressOf OnInputtedItemBySingleInput
        End If

        For Each inputBox As BtTextBox In _numberInputList
            ' MultipleInput boxes only refresh the total; otherwise each box's own scan attach and
            ' detach handlers are replaced with this control's, so scans in a quantity box reach
            ' OnScannedInInputQuantity.
            If _quantityEntryType = App.Enums.QuantityEntryType.MultipleInput Then
                AddHandler inputBox.TextChanged, AddressOf UpdateAmountLabel_TextChanged
            Else
                RemoveHandler inputBox.AttachScanEvent, AddressOf inputBox.AttachEvent
                RemoveHandler inputBox.DetachScanEvent, AddressOf inputBox.DetachEvent

                AddHandler inputBox.AttachScanEvent, AddressOf NumberInputOnTabTranslation_GotFocus
                AddHandler inputBox.DetachScanEvent, AddressOf NumberInput_LostFocus
            End If
        Next

        ' The sum label is refreshed after its reset in either mode when one is set.
        If Not IsNothing(_sumOfInputQuantityValueLabel) Then
            AddHandler _sumOfInputQuantityValueLabel.AfterReset, AddressOf AfterSumOfInputQuantityValueLabellReset
        End If

    End Sub
    ''' <summary>
    ''' 入力時のスキャン処理を削除する
    ''' </summary>
    Private Sub RemoveScanEvents()

        ' Pairs with the AddHandler in NumberInputOnTabTranslation_GotFocus, and the flag is
        ' cleared with it.
        RemoveHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, AddressOf OnScannedInInputQuantity
        _scannedEventAttatched = False

    End Sub

    ''' <summary>
    ''' Fixed names per index; an out-of-range index gets a separate name rather than an exception.
    ''' </summary>
    Public Function GetControlName(index As Integer) As String Implements ILogItemControl.GetControlName

        Select Case index
            Case 0
                Return "Quantity1"
            Case 1
                Return "Quantity2"
            Case 2
                Return "Quantity3"
            Case Else
                Return "InvalidQuantity"
        End Select

    End Function

    ''' <summary>
    ''' Unlike LogEditType, an out-of-range index falls back to the first box here.
    ''' </summary>
    Public Function GetLogTableFieldType(index As Integer) As App.Enums.SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType

        Select Case index
            Case 0
                Return GetQuantityLogTableFiledType(_firstInputQuantity)
            Case 1
                Return GetQuantityLogTableFiledType(_secondInputQuantity)
            Case 2
                Return GetQuantityLogTableFiledType(_thirdInputQuantity)
            Case Else
                Return GetQuantityLogTableFiledType(_firstInputQuantity)
        End Select

    End Function

    ''' <summary>
    ''' An out-of-range index reuses the first box and its unit; a missing box logs an empty string.
    ''' </summary>
    Public Function GetLogData(index As Integer) As String Implements ILogItemControl.GetLogData

        Select Case index
            Case 0
                Return GetQuantityLogData(_firstInputQuantity, _firstInputQuantityUnit)
            Case 1
                Return GetQuantityLogData(_secondInputQuantity, _secondInputQuantityUnit)
            Case 2
                Return GetQuantityLogData(_thirdInputQuantity, _thirdInputQuantityUnit)
            Case Else
                Return GetQuantityLogData(_firstInputQuantity, _firstInputQuantityUnit)
        End Select

    End Function

    ''' <summary>
    ''' Each box validates its own current text; a missing box counts as valid, while an
    ''' out-of-range index fails.
    ''' </summary>
    Public Function CheckValidInput(checkTarget As String, Optional index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput

        Select Case index
            Case 0
                Return GetCheckResult(_firstInputQuantity)
            Case 1
                Return GetCheckResult(_secondInputQuantity)
            Case 2
                Return GetCheckResult(_thirdInputQuantity)
            Case Else
                Return False
        End Select


    End Function

    Private Function GetCheckResult(btTextBox As BtTextBox) As Boolean

        If IsNothing(btTextBox) Then
            Return True
        End If

        Return btTextBox.CheckValidInput(btTextBox.Text, 0)

    End Function

    Private Function GetQuantityLogTableFiledType(btTextBox As BtTextBox) As App.Enums.SqLiteFieldType

        If IsNothing(btTextBox) Then
            Return App.Enums.SqLiteFieldType.RealNumber
        End If

        Return btTextBox.GetLogTableFieldType(0)

    End Function

    ''' <summary>
    ''' Parses through MathUtility and multiplies by the unit, e.g. 2.5 with unit 4 gives 10;
    ''' invariant culture keeps the logged number's format independent of locale.
    ''' </summary>
    Private Function GetQuantityLogData(btTextBox As BtTextBox, unit As Integer) As String

        If IsNothing(btTextBox) Then
            Return String.Empty
        End If

        '' 数量を取得する
        Dim number As Decimal = MathUtility.ParseToDecimal(btTextBox.Text)
        '' 入数を加算する
        Dim total As Decimal = MathUtility.CalculateByOperator(number, App.Enums.OperationKind.Multiplication, unit)

        '' エラー確認方法は、一旦エラー取得関数の戻り値にすることになった。
        ErrorManager.GetError()
        '' 出来上がった結果を返す
        Return total.ToString(System.Globalization.CultureInfo.InvariantCulture)

    End Function

    Private Function GetLogEditType(btTextBox As BtTextBox) As App.Enums.InputControl

        ' Missing boxes report RealTextBox and zero places, the same values LogEditType and
        ' DecimalPlaces give for out-of-range indexes.
        If IsNothing(btTextBox) Then
            Return App.Enums.InputControl.RealTextBox
        End If

        Return btTextBox.LogEditType(0)

    End Function

    Private Function GetDecimalPlaces(btTextBox As BtTextBox) As Integer

        If IsNothing(btTextBox) Then
            Return 0
        End If

        Return btTextBox.DecimalPlaces(0)

    End Function

    Private Sub NumberInputOnTabTranslation_GotFocus(sender As Object, e As EventArgs)
        ' DisableMessage is switched on during the rewiring and restored in Finally, so the
        ' caller's setting comes back even if this fails.
        Dim savedDisableMessage = MessageUtility.DisableMessage
        Try
            MessageUtility.DisableMessage = True
            _focusedInput = CType(sender, BtTextBox)

            ' Removing first keeps a single ScannedEvent subscription when focus moves between
            ' quantity boxes without a detach.
            If _scannedEventAttatched = True Then
                '' 二重にインスタンスが複数作られるのを防ぐため削除する
                RemoveScanEvents()
            End If
            ''丸まってフォーカスが変わった場合もスキャン処理が有効になるように
            ''構成を変更する
            AddHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, AddressOf OnScannedInInputQuantity
            _scannedEventAttatched = True
        Finally
            MessageUtility.DisableMessage = savedDisableMessage
        End Try
    End Sub

    Private Sub NumberInput_LostFocus(sender As Object, e As EventArgs)
        Dim savedDisableMessage = MessageUtility.DisableMessage
        Try
            MessageUtility.DisableMessage = True
        Finally
            ' Unsubscribing in Finally drops the scan handler even if setting DisableMessage
            ' throws.
            RemoveHandler Dispatcher.MESSAGE_LOOP_INSTANCE.ScannedEvent, AddressOf OnScannedInInputQuantity
            _scannedEventAttatched = False
            MessageUtility.DisableMessage = savedDisableMessage
        End Try
    End Sub

    Private Sub InputItemTool_TextChanged(sender As Object, e As System.EventArgs)

        ' Each item text edit re-evaluates whether the quantity boxes are enabled.
        SetGrayout()

    End Sub

    Private Sub UpdateAmountLabel_TextChanged(sender As Object, e As System.EventArgs)

        UpdateAmountLabel()

    End Sub

End Class
