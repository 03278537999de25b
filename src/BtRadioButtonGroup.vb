''' <summary>
''' Binds up to eight BtRadioButton controls, assigned through RadioButtonItem1 to RadioButtonItem8,
''' into one group that handles focus, selection and logging. Initialize must run after those
''' properties and InitialCheckedItemNumber are set: it lists the buttons in slot order, attaches
''' key, focus, click and check handlers, finds the buttons with the lowest and highest TabIndex,
''' and calls Reset. The group tracks a focused button, moved by arrow keys or focus, apart from a
''' selected one, which is the checked button. Enter or a click selects the focused button and
''' raises DataInput; a true result then raises FocusTransitionRequested. For the log, the group
''' reports the slot number of the selected button as an integer.
''' </summary>
Public Class BtRadioButtonGroup
    Inherits System.ComponentModel.Component
    Implements IBtInputComponent
    Implements ILogItemControl
    Implements IFocusTransitionTarget

    ''' <summary>
    ''' Parallel to _logDataList: index i of both lists describes the same button, and the log list
    ''' keeps the slot number, so empty slots keep the numbers unchanged. With only Item1 and Item3
    ''' set, the lists are [b1, b3] and [1, 3], and selecting b3 logs "3".
    ''' </summary>
    Private ReadOnly _btRadioButtonList As New List(Of BtRadioButton)
    Private ReadOnly _logDataList As New List(Of Integer)
    ''' <summary>
    ''' _focusedRadioButton is where the arrow keys are; _selectedRadioButton is the checked button.
    ''' They differ until Enter or a click makes the focused one selected.
    ''' </summary>
    Private _focusedRadioButton As BtRadioButton = Nothing
    Private _selectedRadioButton As BtRadioButton = Nothing
    ''' <summary>
    ''' The buttons with the highest and lowest TabIndex; they mark where focus leaves the group,
    ''' whatever their slot order.
    ''' </summary>
    Private _lastFocus As BtRadioButton = Nothing
    Private _firstFocus As BtRadioButton = Nothing
    ''' <summary>
    ''' Stays Nothing when InitialCheckedItemNumber matches no assigned slot; Reset then checks the
    ''' first listed button.
    ''' </summary>
    Private _initailCheckedItem As BtRadioButton = Nothing

    Public Event DataInput As EventHandler(Of DataInputEventArgs)

    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements IFocusTransitionTarget.FocusTransitionRequested

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Windows フォーム デザイナのサポートに必要です
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'この呼び出しは、コンポーネント デザイナで必要です。
        InitializeComponent()

    End Sub

    'Component は dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'コンポーネント デザイナで必要です
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャはコンポーネント デザイナで必要です
    'コンポーネント デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' Compared with slot numbers only while Initialize builds the list, so a later change has no
    ''' effect.
    ''' </summary>
    Public Property InitialCheckedItemNumber() As Integer = 1
    Public Property Name() As String = String.Empty
    Public Property RadioButtonItem1() As BtRadioButton = Nothing
    Public Property RadioButtonItem2() As BtRadioButton = Nothing
    Public Property RadioButtonItem3() As BtRadioButton = Nothing
    Public Property RadioButtonItem4() As BtRadioButton = Nothing
    Public Property RadioButtonItem5() As BtRadioButton = Nothing
    Public Property RadioButtonItem6() As BtRadioButton = Nothing
    Public Property RadioButtonItem7() As BtRadioButton = Nothing
    Public Property RadioButtonItem8() As BtRadioButton = Nothing
    ''' <summary>
    ''' Reads _firstFocus, so it needs Initialize to have found at least one button.
    ''' </summary>
    Public ReadOnly Property TabIndex() As Integer Implements IBtInputComponent.TabIndex
        Get
            Return _firstFocus.TabIndex
        End Get
    End Property

    Public ReadOnly Property LogEditType(index As Integer) As App.Enums.InputControl Implements ILogItemControl.LogEditType
        Get
            Return App.Enums.InputControl.RadioButton
        End Get
    End Property

    Public ReadOnly Property DecimalPlaces(index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property CheckDuplicateReading(index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Identity comparison; the index is not used, so every index counts as the same log item.
    ''' </summary>
    Public ReadOnly Property IsSameLogItem(index As Integer, targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            Return Me Is targetLogItemControl
        End Get
    End Property

    ''' <summary>
    ''' Visibility follows the first listed button alone.
    ''' </summary>
    Public ReadOnly Property Visible() As Boolean Implements IBtInputComponent.Visible
        Get
            If _btRadioButtonList.Count = 0 Then
                Return False
            End If

            Return _btRadioButtonList(0).Visible
        End Get
    End Property
    ''' <summary>
    ''' Each call appends to both lists and attaches the handlers again, so running it a second time
    ''' would double every entry and handler.
    ''' </summary>
    Public Sub Initialize()
        CreateRadioButtonList()

        ' An empty group stops here because Reset indexes _btRadioButtonList(0).
        If _btRadioButtonList.Count = 0 Then
            Return
        End If

        For Each targetButton As BtRadioButton In _btRadioButtonList
            ' BtRadioButton forwards its inner button's KeyDown and GotFocus as its own, so these
            ' handlers also see keys and focus that reach the inner control.
            AddHandler targetButton.KeyDown, AddressOf OnKeyDown
            AddHandler targetButton.GotFocus, AddressOf RadioButton_GotFocus
            AddHandler targetButton.LostFocus, AddressOf RadioButton_LostFocus
            ' Click and CheckedChanged are taken from the inner RadioButton; their handlers find
            ' the wrapper again through Parent.
            AddHandler targetButton.BaseRadioButton.Click, AddressOf BtRadioButton_Click
            AddHandler targetButton.BaseRadioButton.CheckedChanged, AddressOf BtRadioButton_CheckedChanged

        Next targetButton

        ' Both searches must run before Reset, which reads _firstFocus.
        Me.SearchFirstFocus()
        Me.SearchLastFocus()

        Me.Reset()
    End Sub

    ''' <summary>
    ''' Runs in two phases: it checks the initial item, or else the first listed button, then moves
    ''' the focus marker to the lowest-TabIndex button without giving it focus. With slots 1–3,
    ''' initial item 2 and TabIndex 5, 7, 3, slot 2 ends up checked while slot 3 is marked as
    ''' focused.
    ''' </summary>
    Public Sub Reset() Implements IBtInputComponent.Reset
        If IsNothing(_initailCheckedItem) = True Then
            _focusedRadioButton = _btRadioButtonList(0)
        Else
            _focusedRadioButton = _initailCheckedItem
        End If
        SelectFocusedRadioButton()

        If IsNothing(_firstFocus) = True Then
            _focusedRadioButton = _btRadioButtonList(0)
        Else
            _focusedRadioButton = _firstFocus
        End If
        _focusedRadioButton.BaseRadioButton.TabStop = False
    End Sub

    ''' <summary>
    ''' Unchecks the old selection only if it is still checked, then checks the focused button. As
    ''' elsewhere in this class, the inner button's TabStop is cleared after every check, focus or
    ''' click change, which keeps the inner buttons out of the tab order.
    ''' </summary>
    Private Sub SelectFocusedRadioButton()

        If Not IsNothing(_selectedRadioButton) AndAlso _selectedRadioButton.Checked = True Then
            _selectedRadioButton.Checked = False
        End If

        _selectedRadioButton = _focusedRadioButton
        _selectedRadioButton.Checked = True
        _selectedRadioButton.BaseRadioButton.TabStop = False

    End Sub

    Private Sub CreateRadioButtonList()
        AddList(Me.RadioButtonItem1, 1)
        AddList(Me.RadioButtonItem2, 2)
        AddList(Me.RadioButtonItem3, 3)
        AddList(Me.RadioButtonItem4, 4)
        AddList(Me.RadioButtonItem5, 5)
        AddList(Me.RadioButtonItem6, 6)
        AddList(Me.RadioButtonItem7, 7)
        AddList(Me.RadioButtonItem8, 8)
    End Sub

    ''' <summary>
    ''' Empty slots are skipped. Slot numbers are unique, so at most one button matches
    ''' InitialCheckedItemNumber.
    ''' </summary>
    Private Sub AddList(targetButton As BtRadioButton, radioButtonNumber As Integer)
        If IsNothing(targetButton) = True Then
            Return
        End If

        _btRadioButtonList.Add(targetButton)
        _logDataList.Add(radioButtonNumber)

        If radioButtonNumber <> Me.InitialCheckedItemNumber Then
            Return
        End If

        _initailCheckedItem = targetButton


    End Sub

    ''' <summary>
    ''' Movement inside the group follows list order, but at the first list position focus leaves
    ''' the group through FocusTransitionUtility from the lowest-TabIndex button.
    ''' </summary>
    Private Sub MovePrevious()
        '現在のフォカースコントロールの前のコントロールを返す
        Dim i As Integer = _btRadioButtonList.IndexOf(_focusedRadioButton)

        If i = 0 Then
            FocusTransitionUtility.MovePreviousControl(_firstFocus)

            Return
        End If

        ' Focus raises RadioButton_GotFocus, which updates _focusedRadioButton; the selection does
        ' not change.
        _btRadioButtonList(i - 1).Focus()
    End Sub

    Private Sub MoveNext()
        '現在のフォカースコントロールの次のコントロールを返す
        Dim i As Integer = _btRadioButtonList.IndexOf(_focusedRadioButton)

        ' At the last list position focus leaves the group from the highest-TabIndex button.
        If i = _btRadioButtonList.Count - 1 Then
            FocusTransitionUtility.MoveNextControl(_lastFocus)
            Return
        End If
        _btRadioButtonList(i + 1).Focus()
    End Sub

    ''' <summary>
    ''' The strict comparison keeps the earlier listed button when TabIndex values tie;
    ''' SearchLastFocus works the same way.
    ''' </summary>
    Private Sub SearchFirstFocus()
        Dim firstRadioButton As BtRadioButton = _btRadioButtonList(0)

        For Each targetButton As BtRadioButton In _btRadioButtonList
            '先頭コントロールよりtabIndexが若い
            If targetButton.TabIndex < firstRadioButton.TabIndex Then
                firstRadioButton = targetButton
            End If
        Next

        _firstFocus = firstRadioButton
    End Sub

    Private Sub SearchLastFocus()
        Dim lastRadioButton As BtRadioButton = _btRadioButtonList(0)

        For Each targetButton As BtRadioButton In _btRadioButtonList
            '末尾尾コントロールよりtabIndexが大きい
            If lastRadioButton.TabIndex < targetButton.TabIndex Then
                lastRadioButton = targetButton
            End If
        Next

        _lastFocus = lastRadioButton
    End Sub

    Private Function FocusedInGroup() As Boolean
        For Each targetButton As BtRadioButton In _btRadioButtonList
            If targetButton.Focused Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' The result comes from whatever DataInput handlers set on the args.
    ''' </summary>
    Public Function EnterData() As Boolean
        Dim args = New DataInputEventArgs()
        RaiseEvent DataInput(Me, args)

        Return args.Result
    End Function
    Public Function GetControlName(index As Integer) As String Implements ILogItemControl.GetControlName
        Return Me.Name
    End Function

    Public Function GetLogTableFieldType(index As Integer) As App.Enums.SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        Return App.Enums.SqLiteFieldType.IntegerNumber
    End Function

    ''' <summary>
    ''' Returns an empty string when nothing is selected; otherwise the slot number in invariant
    ''' culture, for example "3".
    ''' </summary>
    Public Function GetLogData(index As Integer) As String Implements ILogItemControl.GetLogData

        Dim selectedRadioButtonindex = Me._btRadioButtonList.IndexOf(_selectedRadioButton)
        If selectedRadioButtonindex = -1 Then
            Return String.Empty
        End If

        Return Me._logDataList(selectedRadioButtonindex).ToString(Globalization.CultureInfo.InvariantCulture)

    End Function
    Public Function CheckValidInput(checkTarget As String, Optional index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput
        Return True
    End Function

    Private Sub ExecuteIrregularFocusTransition()
        Dim args = New FocusCancelEventArgs()

        RaiseEvent FocusTransitionRequested(Me, args)
    End Sub

    ''' <summary>
    ''' Enter, the arrow keys, F14 and F15 drive the group. Only Enter and the arrow keys are marked
    ''' handled; F14 and F15 move focus but leave the key unhandled.
    ''' </summary>
    Public Sub OnKeyDown(sender As Object, e As KeyEventArgs)

        Select Case (e.KeyCode)
            Case Keys.Enter
                e.Handled = True
                Me.SelectFocusedRadioButton()
                If Me.EnterData() = True Then
                    Me.ExecuteIrregularFocusTransition()
                End If
            Case Keys.Up, Keys.Left
                e.Handled = True
                Me.MovePrevious()
            Case Keys.Down, Keys.Right
                e.Handled = True
                Me.MoveNext()

            Case Keys.F14
                Me.MoveNext()
            Case Keys.F15

                Me.MovePrevious()
        End Select

    End Sub

    ''' <summary>
    ''' The sender is the wrapper, because BtRadioButton raises its inner button's focus as its own.
    ''' DisableMessage is saved and restored in Finally, so the flag is true only while the focused
    ''' button is recorded and the focus frame is shown.
    ''' </summary>
    Public Sub RadioButton_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim orgDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            MessageUtility.DisableMessage = True
            Bt.ScanLib.Control.btScanDisable()
            Dim focusedButton As BtRadioButton = CType(sender, BtRadioButton)
            _focusedRadioButton = focusedButton
            _focusedRadioButton.BaseRadioButton.TabStop = False
        Finally
            FocusFrameUtility.ShowFocusFrame(_focusedRadioButton)
            MessageUtility.DisableMessage = orgDisableMessage
        End Try

    End Sub
    ''' <summary>
    ''' When focus has left the group, the early return skips the TabStop change, but Finally still
    ''' hides the frame on the button last recorded as focused.
    ''' </summary>
    Public Sub RadioButton_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim orgDisableMessage As Boolean = MessageUtility.DisableMessage
        Try
            MessageUtility.DisableMessage = True
            If Me.FocusedInGroup() = False Then
                Return
            End If

            _focusedRadioButton.BaseRadioButton.TabStop = False
        Finally
            FocusFrameUtility.HideFocusFrame(_focusedRadioButton)
            MessageUtility.DisableMessage = orgDisableMessage
        End Try

    End Sub

    ''' <summary>
    ''' Behaves like Enter on a clicked button: it makes the button focused and selected, raises
    ''' DataInput and, on a true result, requests the focus transition.
    ''' </summary>
    Private Sub BtRadioButton_Click(sender As Object, e As EventArgs)
        Dim baseRadioButton As RadioButton = CType(sender, RadioButton)
        Dim parentButton = CType(baseRadioButton.Parent, BtRadioButton)

        For Each button As BtRadioButton In _btRadioButtonList
            button.BaseRadioButton.TabStop = False
        Next

        _focusedRadioButton = parentButton
        _focusedRadioButton.Focus()
        SelectFocusedRadioButton()

        If Me.EnterData() = True Then
            Me.ExecuteIrregularFocusTransition()
        End If
    End Sub
    ''' <summary>
    ''' Fires for the button being unchecked as well as for the one being checked, so both inner
    ''' buttons lose TabStop.
    ''' </summary>
    Private Sub BtRadioButton_CheckedChanged(sender As Object, e As EventArgs)
        Dim baseRadioButton As RadioButton = CType(sender, RadioButton)
        Dim parentButton = CType(baseRadioButton.Parent, BtRadioButton)

        parentButton.BaseRadioButton.TabStop = False

    End Sub

End Class
