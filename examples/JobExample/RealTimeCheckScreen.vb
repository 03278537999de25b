''' <summary>
''' Master check in real-time mode: a voucher's items are fetched from the host table
''' pkmaster (voucher, item, order count, processed count) when the voucher is entered, then
''' checked item by item; each checked quantity goes to the host table rtcheck and is counted as
''' sent, or stays in __data_RealTimeCheck.dat when the host is out of reach and goes with the next
''' record. A communication error shows the error dialog. RealTimeReceiveScreen receives several
''' vouchers' lists at once.
''' </summary>
Public Class RealTimeCheckScreen
    Inherits BtScreen

    Private Shared _dataFormat As BtDataFormatControl
    Private Shared _masterInfo As UserMasterDataInformation

    Public WithEvents VoucherBox As BtTextBox
    Public WithEvents ItemBox As BtTextBox
    Public WithEvents QuantityBox As BtTextBox
    Public RemainingLabel As BtLabel
    Public WithEvents MasterCheck As BtMasterCheckControl

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>The record format and host master, for RealTimeReceiveScreen and the tests.</summary>
    Public Shared ReadOnly Property DataFormat As BtDataFormatControl
        Get
            Return _dataFormat
        End Get
    End Property

    Public Shared ReadOnly Property MasterInfo As UserMasterDataInformation
        Get
            Return _masterInfo
        End Get
    End Property

    Private Sub InitializeComponent()
        Me.VoucherBox = New BtTextBox()
        Me.ItemBox = New BtTextBox()
        Me.QuantityBox = New BtTextBox()
        Me.RemainingLabel = New BtLabel()
        Me.MasterCheck = New BtMasterCheckControl()
        _dataFormat = New BtDataFormatControl("RealTimeCheck", "rtcheck", False, 0, 0)
        _dataFormat.OutputDestination = DataLocation.Remote
        _dataFormat.OutputToLocalWhenError = True
        _masterInfo = New UserMasterDataInformation() With {.UserMasterTableName = "pkmaster", .VoucherFieldIndex = 0, .OrderNumFieldIndex = 2, .ProcessedNumFieldIndex = 3}
        _masterInfo(0) = 1
        Me.SuspendLayout()
        Me.Controls.Add(New BtLabel() With {.Name = "BtLabel_Title", .InitialText = "リアルタイム検品", .Location = New Point(0, 0), .Size = New Size(240, 24), .ForeColor = Color.White, .BackColor = Color.FromArgb(0, 128, 192)})
        Me.Place("作業No.", Me.VoucherBox, "VoucherBox", 30)
        Me.VoucherBox.TabIndex = 0
        Me.Place("アイテムNo.", Me.ItemBox, "ItemBox", 58)
        Me.ItemBox.TabIndex = 1
        Me.Place("数量", Me.QuantityBox, "QuantityBox", 86)
        Me.QuantityBox.InputMode = InputMode.KeyNumeric
        Me.QuantityBox.InitialText = "1"
        Me.QuantityBox.TabIndex = 2
        Me.Place("残り", Me.RemainingLabel, "RemainingLabel", 114)
        _dataFormat.AddLogItem(New LogItemScreenData("作業No.", "JobExample", "RealTimeCheckScreen", Me.VoucherBox, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("アイテムNo.", "JobExample", "RealTimeCheckScreen", Me.ItemBox, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("数量", "JobExample", "RealTimeCheckScreen", Me.QuantityBox, False, False, 0))
        Me.MasterCheck.Name = "MasterCheck"
        Me.MasterCheck.ReferenceSource = DataLocation.Remote
        Me.MasterCheck.UserMasterDataInfo = _masterInfo
        Me.MasterCheck.InputVoucher = Me.VoucherBox
        Me.MasterCheck(0) = Me.ItemBox
        Me.MasterCheck.ItemKeysCount = 1
        Me.MasterCheck.InputQuantityTool = Me.QuantityBox
        Me.MasterCheck.RemainingLabelSettings = Me.RemainingLabel
        Me.MasterCheck.LogVoucherColumnNumber = 0
        Me.MasterCheck.LogItemKeysColumnNumbers(0) = 1
        Me.MasterCheck.LogQuantityColumnNumber = 2
        Me.MasterCheck.SetLogFormat(_dataFormat)
        Me.BtComponents.Add(Me.MasterCheck)
        Me.Name = "RealTimeCheckScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    Private Sub Place(ByVal caption As String, ByVal control As Control, ByVal name As String, ByVal top As Integer)
        Me.Controls.Add(New Label() With {.Text = caption, .Location = New Point(4, top), .Size = New Size(84, 24)})
        control.Name = name
        control.Location = New Point(90, top)
        control.Size = New Size(140, 24)
        Me.Controls.Add(control)
    End Sub

    Public Overrides Sub OnFormShown()
        _dataFormat.CreateLogFormatInfo()
        ErrorManager.GetError()
        Me.MasterCheck.OnFormShown()
    End Sub

    ''' <summary>The quantity completes a record: it is checked, written to the host (or kept here) and counted.</summary>
    Private Sub QuantityBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles QuantityBox.DataInput
        If Not Me.MasterCheck.CheckInputAllKeys() Then
            ShowError(e)
            Return
        End If
        Dim result As WriteJobDataResult = _dataFormat.WriteJobData()
        ' Records kept here earlier that reached the host with this one are counted as sent and
        ' removed. Only this screen's master check counts them: the other screens keep their own logs.
        If 0 <= result.SentDataMaxRowId Then
            Me.ReflectMasterCheckSentNum(result.SentDataMaxRowId)
            _dataFormat.DeleteJobData(result.SentDataMaxRowId)
        End If
        If result.IsSuccess AndAlso result.WriteLocation = DataLocation.Remote Then
            Me.ReflectMasterCheckSentNumByRealTime()
        End If
        CommScreen.ShowCommunicationError()
        Me.UpdateLogData()
        If Not result.IsSuccess Then ShowError(e)
    End Sub

    Private Shared Sub ShowError(ByVal e As DataInputEventArgs)
        Dim message As String = ErrorManager.GetError()
        If message <> Nothing Then MessageUtility.ShowMessage(message)
        e.Result = False
    End Sub

    Private Sub QuantityBox_FocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs) Handles QuantityBox.FocusTransitionRequested
        Me.MoveFocus(Me.QuantityBox, Me.ItemBox)
        e.Executed = True
    End Sub

    Private Sub MasterCheck_CommunicationErrorOccurred(ByVal sender As Object, ByVal e As EventArgs) Handles MasterCheck.CommunicationErrorOccurred
        CommScreen.ShowCommunicationErrorDialog()
    End Sub

    Private Sub MasterCheck_NotExistVoucherInputed(ByVal sender As Object, ByVal e As EventArgs) Handles MasterCheck.NotExistVoucherInputed
        MessageUtility.ShowMessage("作業No.が作業リストに存在しません。")
    End Sub

    Private Sub MasterCheck_NotExistItemInputed(ByVal sender As Object, ByVal e As EventArgs) Handles MasterCheck.NotExistItemInputed
        MessageUtility.ShowMessage("入力されたデータが作業リストに存在しません。入力データを確認してください。")
    End Sub

End Class
