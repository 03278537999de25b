''' <summary>
''' Master check job: a voucher and its item codes checked against drive 1's master
''' check.pkdat (see README), each checked quantity written to __data_MasterCheck.dat.
''' F1 resets the current voucher's data, F2 asks the restart question.
''' </summary>
Public Class MasterCheckScreen
    Inherits BtScreen

    Public WithEvents VoucherBox As BtTextBox
    Public ItemBox As BtTextBox
    Public WithEvents QuantityBox As BtTextBox
    Public RemainingLabel As BtLabel
    Public ProgressLabel As BtLabel
    Public WithEvents MasterCheck As BtMasterCheckControl
    ''' <summary>
    ''' Its items are added voucher, item, quantity, so columns 0, 1 and 2 are what MasterCheck's
    ''' log voucher, item and quantity column numbers point at.
    ''' </summary>
    Public DataFormat As BtDataFormatControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.VoucherBox = New BtTextBox()
        Me.ItemBox = New BtTextBox()
        Me.QuantityBox = New BtTextBox()
        Me.RemainingLabel = New BtLabel()
        Me.ProgressLabel = New BtLabel()
        Me.MasterCheck = New BtMasterCheckControl()
        Me.DataFormat = New BtDataFormatControl("MasterCheck", "mastercheck.csv", False, 0, 0)
        Me.SuspendLayout()
        Me.AddCaption("作業No.", 8)
        Me.VoucherBox.Name = "VoucherBox"
        Me.VoucherBox.Location = New Point(90, 8)
        Me.VoucherBox.Size = New Size(140, 24)
        Me.VoucherBox.TabIndex = 0
        Me.AddCaption("アイテムNo.", 40)
        Me.ItemBox.Name = "ItemBox"
        Me.ItemBox.Location = New Point(90, 40)
        Me.ItemBox.Size = New Size(140, 24)
        Me.ItemBox.TabIndex = 1
        Me.AddCaption("数量", 72)
        Me.QuantityBox.Name = "QuantityBox"
        Me.QuantityBox.InputMode = InputMode.KeyNumeric
        Me.QuantityBox.InitialText = "1"
        Me.QuantityBox.Location = New Point(90, 72)
        Me.QuantityBox.Size = New Size(140, 24)
        Me.QuantityBox.TabIndex = 2
        Me.AddCaption("残り", 104)
        Me.RemainingLabel.Name = "RemainingLabel"
        Me.RemainingLabel.Location = New Point(90, 104)
        Me.RemainingLabel.Size = New Size(140, 24)
        Me.AddCaption("済/全", 136)
        Me.ProgressLabel.Name = "ProgressLabel"
        Me.ProgressLabel.Location = New Point(90, 136)
        Me.ProgressLabel.Size = New Size(140, 24)
        Me.Controls.Add(Me.VoucherBox)
        Me.Controls.Add(Me.ItemBox)
        Me.Controls.Add(Me.QuantityBox)
        Me.Controls.Add(Me.RemainingLabel)
        Me.Controls.Add(Me.ProgressLabel)
        Me.DataFormat.AddLogItem(New LogItemScreenData("作業No.", "JobExample", "MasterCheckScreen", Me.VoucherBox, False, False, 0))
        Me.DataFormat.AddLogItem(New LogItemScreenData("アイテムNo.", "JobExample", "MasterCheckScreen", Me.ItemBox, False, False, 0))
        Me.DataFormat.AddLogItem(New LogItemScreenData("数量", "JobExample", "MasterCheckScreen", Me.QuantityBox, False, False, 0))
        Me.MasterCheck.Name = "MasterCheck"
        Me.MasterCheck.MasterFileName = "check.pkdat"
        Me.MasterCheck.StorageDestination = StorageDestination.Drive1
        Me.MasterCheck.InputVoucher = Me.VoucherBox
        Me.MasterCheck(0) = Me.ItemBox
        Me.MasterCheck.ItemKeysCount = 1
        Me.MasterCheck.InputQuantityTool = Me.QuantityBox
        Me.MasterCheck.RemainingLabelSettings = Me.RemainingLabel
        Me.MasterCheck.ProcessedItemLabelSettings = Me.ProgressLabel
        Me.MasterCheck.LogVoucherColumnNumber = 0
        Me.MasterCheck.LogItemKeysColumnNumbers(0) = 1
        Me.MasterCheck.LogQuantityColumnNumber = 2
        Me.MasterCheck.IsEnableReconciliation = True
        Me.MasterCheck.RestartMode = RestartMode.ClearItem
        Me.MasterCheck.RestartOperationsMessage = "前回の続きから入力しますか？"
        Me.MasterCheck.SetLogFormat(Me.DataFormat)
        Me.BtComponents.Add(Me.MasterCheck)
        Me.Name = "MasterCheckScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    Private Sub AddCaption(ByVal text As String, ByVal top As Integer)
        ' Captions sit at x 4 and are 84 wide, so the input boxes start at x 90, just to their
        ' right.
        Me.Controls.Add(New Label() With {.Text = text, .Location = New Point(4, top), .Size = New Size(84, 24)})
    End Sub

    Public Overrides Sub OnFormShown()
        ' The log format is built before the restart question and MasterCheck.OnFormShown, both of
        ' which work on the log the format describes.
        Me.DataFormat.CreateLogFormatInfo()
        ' Asked on every showing; F2 asks the same question again on demand.
        Me.MasterCheck.ConfirmRestart()
        Me.MasterCheck.OnFormShown()
    End Sub

    ''' <summary>The quantity completes a record: it is checked, written and counted.</summary>
    Private Sub QuantityBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles QuantityBox.DataInput
        ' When the check fails nothing is written; the voucher, item and order messages come from
        ' MasterCheck's events below.
        If Not Me.MasterCheck.CheckInputAllKeys() Then
            e.Result = False
            Return
        End If
        ' A record is written only after all keys have passed the check.
        If Not Me.DataFormat.WriteJobData().IsSuccess Then
            MessageUtility.ShowMessage(ErrorManager.GetError())
            e.Result = False
            Return
        End If
        ' Refreshes the log display after the write so the new record is counted.
        Me.UpdateLogData()
    End Sub

    ''' <summary>After a record, the next item code: the item and quantity are reset.</summary>
    Private Sub QuantityBox_FocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs) Handles QuantityBox.FocusTransitionRequested
        ' Goes from quantity straight to the item box, leaving the voucher as it is; Executed True
        ' marks the move as done here.
        Me.MoveFocus(Me.QuantityBox, Me.ItemBox)
        e.Executed = True
    End Sub

    Private Sub MasterCheck_NotExistVoucherInputed(ByVal sender As Object, ByVal e As EventArgs) Handles MasterCheck.NotExistVoucherInputed
        MessageUtility.ShowMessage("作業No.が作業リストに存在しません。")
    End Sub

    Private Sub MasterCheck_NotExistItemInputed(ByVal sender As Object, ByVal e As EventArgs) Handles MasterCheck.NotExistItemInputed
        MessageUtility.ShowMessage("入力されたデータが作業リストに存在しません。入力データを確認してください。")
    End Sub

    Private Sub MasterCheck_InvalidSequenceInputed(ByVal sender As Object, ByVal e As EventArgs) Handles MasterCheck.InvalidSequenceInputed
        MessageUtility.ShowMessage("入力順序が正しくありません。")
    End Sub

    Protected Overrides Sub F1KeyAction(ByVal eventArgs As EventArgs)
        ' Clears only the data for the voucher in progress.
        Me.MasterCheck.ResetCurrentVoucherData()
    End Sub

    Protected Overrides Sub F2KeyAction(ByVal eventArgs As EventArgs)
        Me.MasterCheck.ConfirmRestart()
    End Sub

End Class
