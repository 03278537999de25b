''' <summary>
''' The real-time master check's receive list: voucher numbers entered here are fetched
''' from the host table pkmaster in one request by F1 (an empty list fetches every voucher). A
''' communication error shows the error dialog. Registered after RealTimeCheckScreen.
''' </summary>
Public Class RealTimeReceiveScreen
    Inherits BtMasterCheckReceiveListWindow

    Public WithEvents VoucherBox As BtTextBox
    Public VoucherTable As BtTableView
    Public ClearListButton As BtButton

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.VoucherBox = New BtTextBox()
        Me.VoucherTable = New BtTableView()
        Me.ClearListButton = New BtButton()
        Me.SuspendLayout()
        Me.Controls.Add(New Label() With {.Text = "作業No.", .Location = New Point(4, 8), .Size = New Size(84, 24)})
        Me.VoucherBox.Name = "VoucherBox"
        Me.VoucherBox.Location = New Point(90, 8)
        Me.VoucherBox.Size = New Size(140, 24)
        Me.VoucherBox.TabIndex = 0
        Me.VoucherTable.Name = "VoucherTable"
        Me.VoucherTable.DisplayColumnCount = 1
        Me.VoucherTable(0) = 180
        Me.VoucherTable.ColumnName(0) = "F1:受信する作業No."
        Me.VoucherTable.RowNumberColumnWidth = 30
        Me.VoucherTable.Location = New Point(4, 40)
        Me.VoucherTable.Size = New Size(232, 200)
        Me.VoucherTable.TabIndex = 1
        Me.ClearListButton.Name = "ClearListButton"
        Me.ClearListButton.Text = "クリア"
        Me.ClearListButton.Location = New Point(4, 248)
        Me.ClearListButton.Size = New Size(100, 28)
        Me.ClearListButton.TabIndex = 2
        Me.Controls.Add(Me.VoucherBox)
        Me.Controls.Add(Me.VoucherTable)
        Me.Controls.Add(Me.ClearListButton)
        Me.VoucherListTableView = Me.VoucherTable
        Me.InputVoucherTextBox = Me.VoucherBox
        Me.ClearButton = Me.ClearListButton
        Me.UserMasterDataInfo = RealTimeCheckScreen.MasterInfo
        Me.LogVoucherColumnNumber = 0
        Me.SetLogFormat(RealTimeCheckScreen.DataFormat)
        Me.Name = "RealTimeReceiveScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Each accepted voucher number clears the box so the next one can be typed. Setting e.Executed
    ''' to True finishes the handler.
    ''' </summary>
    Private Sub VoucherBox_FocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs) Handles VoucherBox.FocusTransitionRequested
        Me.VoucherBox.Reset()
        e.Executed = True
    End Sub

    ''' <summary>F1 receives the listed vouchers from the host.</summary>
    Protected Overrides Sub F1KeyAction(ByVal eventArgs As EventArgs)
        ' A failed ReceiveCheck ends F1 before any request is made.
        If Not Me.ReceiveCheck() Then Return
        Me.ReceiveListByRealTime()
        ' When ShowCommunicationError returns True, nothing else is shown. Otherwise the pending
        ' error text is shown, or the success text when there is none.
        If CommScreen.ShowCommunicationError() Then Return
        Dim message As String = ErrorManager.GetError()
        MessageUtility.ShowMessage(If(message <> Nothing, message, "受信しました。"))
    End Sub

End Class
