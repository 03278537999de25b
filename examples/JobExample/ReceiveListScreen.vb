''' <summary>
''' The master check's receive list: voucher numbers to receive, up to 30; the clear
''' button empties the list.
''' </summary>
Public Class ReceiveListScreen
    Inherits BtMasterCheckReceiveListWindow

    ''' <summary>
    ''' Handed to the base window as InputVoucherTextBox. WithEvents lets the focus-transition
    ''' handler below attach to it.
    ''' </summary>
    Public WithEvents VoucherBox As BtTextBox
    ''' <summary>
    ''' Becomes the base window's VoucherListTableView. TabStop is off, so tabbing skips the list.
    ''' </summary>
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
        Me.VoucherTable.ColumnName(0) = "受信する作業No."
        Me.VoucherTable.RowNumberColumnWidth = 30
        Me.VoucherTable.Location = New Point(4, 40)
        Me.VoucherTable.Size = New Size(232, 200)
        Me.VoucherTable.TabStop = False
        Me.ClearListButton.Name = "ClearListButton"
        Me.ClearListButton.Text = "クリア"
        Me.ClearListButton.Location = New Point(4, 248)
        Me.ClearListButton.Size = New Size(100, 28)
        Me.ClearListButton.TabIndex = 1
        Me.Controls.Add(Me.VoucherBox)
        Me.Controls.Add(Me.VoucherTable)
        Me.Controls.Add(Me.ClearListButton)
        Me.VoucherListTableView = Me.VoucherTable
        Me.InputVoucherTextBox = Me.VoucherBox
        Me.ClearButton = Me.ClearListButton
        Me.MasterFileName = "check.pkdat"
        Me.StorageDestination = StorageDestination.Drive1
        Me.LogVoucherColumnNumber = 0
        Me.Name = "ReceiveListScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Each voucher number entered goes to the list; the box is then ready for the next.</summary>
    Private Sub VoucherBox_FocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs) Handles VoucherBox.FocusTransitionRequested
        Me.VoucherBox.Reset()
        e.Executed = True
    End Sub

End Class
