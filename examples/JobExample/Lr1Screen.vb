''' <summary>
''' Bluetooth output unit: 検索 lists the units in reach, a row fills the address, 接続
''' connects (asking to save a changed address in BtLr1BdAddress.dat), 切断 disconnects. A text
''' entered in 出力 is sent to the saved unit as one record: size, "LR1" and the text, comma
''' separated, framed by STX and ETX. The units are BT_LR1_UNITS (see README).
''' </summary>
Public Class Lr1Screen
    Inherits BtLr1ConnectionConfirmScreen

    Public WithEvents DataBox As BtTextBox
    Public SentLabel As BtLabel
    Public OutputData As BtLr1OutputDataControl

    Public Sub New()
        InitializeComponent()
        ' Assigned before the handler is attached and the header and terminator are set, since
        ' both go through this controller.
        Me.BtLr1ConnectionController = New BtLr1ConnectionController(1, 5, False)
        AddHandler Me.BtLr1ConnectionController.Lr1ConnectingChanged, AddressOf Me.UpdateConnectionStateLabel
        BtLr1ConnectionController.SetLr1HeaderTerminator("02", "03")
        Me.OutputData = New BtLr1OutputDataControl(Lr1Output.TerminalOutputStatus1Ok)
        ' The items are added in the order they appear in the record: size, then the fixed "LR1",
        ' then the DataBox text.
        Me.OutputData.AddLogItem(New Lr1DataItemSendDataSize())
        Me.OutputData.AddLogItem(New Lr1DataItemFixedString("ID", "LR1"))
        ' DataBox is available here because InitializeComponent ran first; binding before it would
        ' pass Nothing.
        Me.OutputData.AddLogItem(New Lr1DataItemScreenData("JobExample", "Lr1Screen", Me.DataBox, False, False, 0))
    End Sub

    Private Sub InitializeComponent()
        Me.SearchButton = New BtButton() With {.Name = "SearchButton", .Text = "検索", .Location = New Point(4, 28), .Size = New Size(110, 26), .TabIndex = 0}
        Me.ConnectionResultLabel = New BtLabel() With {.Name = "ConnectionResultLabel", .Location = New Point(124, 28), .Size = New Size(112, 26)}
        Me.SearchResultTableView = New BtTableView() With {.Name = "SearchResultTableView", .Location = New Point(4, 58), .Size = New Size(232, 84), .DisplayColumnCount = 1, .RowNumberColumnWidth = 24, .TabIndex = 1}
        Me.SearchResultTableView(0) = 190
        Me.SearchResultTableView.ColumnName(0) = "アドレス"
        Me.BdAddressTextBox = New BtLr1BdAddressTextBox() With {.Name = "BdAddressTextBox", .Location = New Point(4, 148), .Size = New Size(232, 24), .TabIndex = 2}
        Me.ConnectButton = New BtButton() With {.Name = "ConnectButton", .Text = "接続", .Location = New Point(4, 178), .Size = New Size(110, 26), .TabIndex = 3}
        Me.DisconnectButton = New BtButton() With {.Name = "DisconnectButton", .Text = "切断", .Location = New Point(124, 178), .Size = New Size(112, 26), .TabIndex = 4}
        Me.DataBox = New BtTextBox() With {.Name = "DataBox", .Location = New Point(90, 212), .Size = New Size(146, 24), .TabIndex = 5}
        Me.SentLabel = New BtLabel() With {.Name = "SentLabel", .Location = New Point(4, 242), .Size = New Size(232, 48)}
        Me.SuspendLayout()
        Me.Controls.Add(New BtLabel() With {.Name = "BtLabel_Title", .InitialText = "LR1接続", .Location = New Point(0, 0), .Size = New Size(240, 24), .ForeColor = Color.White, .BackColor = Color.FromArgb(0, 128, 192)})
        Me.Controls.Add(New Label() With {.Text = "出力", .Location = New Point(4, 212), .Size = New Size(84, 24)})
        Me.Controls.AddRange(New Control() {Me.SearchButton, Me.ConnectionResultLabel, Me.SearchResultTableView, Me.BdAddressTextBox, Me.ConnectButton, Me.DisconnectButton, Me.DataBox, Me.SentLabel})
        Me.Name = "Lr1Screen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The text ends a record, sent to the saved unit.</summary>
    Private Sub DataBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles DataBox.DataInput
        ' Builds the bytes from DataBox's current text; any failure is reported through
        ' ErrorManager, read on the next line.
        Dim data As Byte() = Me.OutputData.GetOutputData()
        Dim message As String = ErrorManager.GetError()
        ' AndAlso means Send is attempted only when building the data left no message.
        If message = Nothing AndAlso Not Me.BtLr1ConnectionController.Send(data, Me.OutputData.OutputTerminalData) Then
            ' When ShowCommunicationError returns True the handler returns at once, leaving
            ' e.Result untouched.
            If CommScreen.ShowCommunicationError() Then Return
            message = ErrorManager.GetError()
            If message = Nothing Then Me.SentLabel.Text = "送信: " & System.Text.Encoding.GetEncoding("shift_jis").GetString(data)
        End If
        ' Messages from either building or sending end here; e.Result False keeps the text in
        ' DataBox.
        If message <> Nothing Then
            MessageUtility.ShowMessage(message)
            e.Result = False
        End If
    End Sub

End Class
