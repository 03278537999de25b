''' <summary>
''' The master check's item list: the current voucher's items with their ordered and
''' remaining counts, and the progress over items and vouchers.
''' </summary>
Public Class ItemListScreen
    Inherits BtMasterCheckItemListView

    ''' <summary>
    ''' These controls are handed to the base view as its table and progress labels at the end of
    ''' InitializeComponent.
    ''' </summary>
    Public ItemTable As BtTableView
    Public ItemProgressLabel As BtLabel
    Public VoucherProgressLabel As BtLabel

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.ItemTable = New BtTableView()
        Me.ItemProgressLabel = New BtLabel()
        Me.VoucherProgressLabel = New BtLabel()
        Me.SuspendLayout()
        ' Result columns: voucher, item, additional info 1-3, ordered, remaining.
        Me.ItemTable.Name = "ItemTable"
        Me.ItemTable.DisplayColumnCount = 7
        Me.ItemTable.RowNumberVisible = False
        Me.ItemTable(1) = 110
        Me.ItemTable.ColumnName(1) = "アイテムNo."
        Me.ItemTable(5) = 50
        Me.ItemTable.ColumnName(5) = "指示"
        Me.ItemTable(6) = 50
        Me.ItemTable.ColumnName(6) = "残り"
        Me.ItemTable.Location = New Point(4, 4)
        Me.ItemTable.Size = New Size(232, 220)
        Me.ItemTable.TabIndex = 0
        Me.Controls.Add(New Label() With {.Text = "アイテム済/全", .Location = New Point(4, 232), .Size = New Size(110, 24)})
        Me.ItemProgressLabel.Name = "ItemProgressLabel"
        Me.ItemProgressLabel.Location = New Point(120, 232)
        Me.ItemProgressLabel.Size = New Size(110, 24)
        Me.Controls.Add(New Label() With {.Text = "作業No.済/全", .Location = New Point(4, 260), .Size = New Size(110, 24)})
        Me.VoucherProgressLabel.Name = "VoucherProgressLabel"
        Me.VoucherProgressLabel.Location = New Point(120, 260)
        Me.VoucherProgressLabel.Size = New Size(110, 24)
        Me.Controls.Add(Me.ItemTable)
        Me.Controls.Add(Me.ItemProgressLabel)
        Me.Controls.Add(Me.VoucherProgressLabel)
        Me.ItemListTableView = Me.ItemTable
        Me.ProgressOfItemLabel = Me.ItemProgressLabel
        Me.ProgressOfVoucherLabel = Me.VoucherProgressLabel
        Me.DisplayMode = MasterCheckItemListDisplayMode.ItemsInVoucher
        Me.Name = "ItemListScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Shows the items of the voucher the master check screen is on.</summary>
    Public Overrides Sub OnShown()
        ' The master check screen is looked up among the parent's controls; without one the list
        ' stays as it was.
        Dim masterCheckScreen As MasterCheckScreen = Me.Parent.Controls.OfType(Of MasterCheckScreen)().FirstOrDefault()
        If masterCheckScreen Is Nothing Then Return
        ' The data format and master check are set before the list, and the list then shows the
        ' current voucher.
        Me.SetMasterCheckInfo(masterCheckScreen.DataFormat, masterCheckScreen.MasterCheck)
        Me.SetCurrentItemList(masterCheckScreen.MasterCheck.CurrentVoucher)
    End Sub

End Class
