''' <summary>
''' Real-time host: an item code is looked up in the host's items.db table htdat (name,
''' price); code and quantity then go straight to the host table rtdata, or stay in
''' __data_RealTime.dat when the host is out of reach and go with the next record. F1 opens the
''' WLAN. A communication error shows the error dialog. The host is BT_RQ_DB (see README).
''' </summary>
Public Class RealTimeScreen
    Inherits BtScreen

    Private Shared _dataFormat As BtDataFormatControl

    Public WithEvents CodeBox As BtTextBox
    Public WithEvents QuantityBox As BtTextBox
    Public NameLabel As BtLabel
    Public PriceLabel As BtLabel
    Public UnsentLabel As BtLogCountLabel
    Public StatusLabel As BtLabel
    Public MasterSearch As BtSearchViewMasterControl

    Public Sub New()
        InitializeComponent()
        _dataFormat = New BtDataFormatControl("RealTime", "rtdata", False, 0, 0)
        _dataFormat.OutputDestination = DataLocation.Remote
        _dataFormat.OutputToLocalWhenError = True
        _dataFormat.AddLogItem(New LogItemScreenData("コード", "JobExample", Me.Name, Me.CodeBox, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("数量", "JobExample", Me.Name, Me.QuantityBox, False, False, 0))
        _dataFormat.AddLogItem(New LogItemSystemParameter("日付", SystemParameterType.SystemDate) With {.DateSeparatorType = DateSeparator.Slash})
        _dataFormat.CreateLogFormatInfo()
        ErrorManager.GetError()
        Me.UnsentLabel.SetLogFormat(_dataFormat)
    End Sub

    ''' <summary>The record format, for RealTimeHistoryScreen and the tests.</summary>
    Public Shared ReadOnly Property DataFormat As BtDataFormatControl
        Get
            Return _dataFormat
        End Get
    End Property

    Private Sub InitializeComponent()
        Me.CodeBox = New BtTextBox()
        Me.QuantityBox = New BtTextBox()
        Me.NameLabel = New BtLabel()
        Me.PriceLabel = New BtLabel()
        Me.UnsentLabel = New BtLogCountLabel()
        Me.StatusLabel = New BtLabel()
        Me.MasterSearch = New BtSearchViewMasterControl()
        Me.SuspendLayout()
        Me.Controls.Add(New BtLabel() With {.Name = "BtLabel_Title", .InitialText = "リアルタイム", .Location = New Point(0, 0), .Size = New Size(240, 24), .ForeColor = Color.White, .BackColor = Color.FromArgb(0, 128, 192)})
        Me.Place("コード", Me.CodeBox, "CodeBox", 30)
        Me.CodeBox.IsEmptyProhibited = True
        Me.CodeBox.TabIndex = 0
        Me.Place("品名", Me.NameLabel, "NameLabel", 58)
        Me.Place("単価", Me.PriceLabel, "PriceLabel", 86)
        Me.Place("数量", Me.QuantityBox, "QuantityBox", 114)
        Me.QuantityBox.InputMode = InputMode.KeyNumeric
        Me.QuantityBox.Minimum = 1D
        Me.QuantityBox.Maximum = 9999D
        Me.QuantityBox.IsEmptyProhibited = True
        Me.QuantityBox.TabIndex = 1
        Me.Place("未送信", Me.UnsentLabel, "UnsentLabel", 142)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Location = New Point(4, 176)
        Me.StatusLabel.Size = New Size(232, 48)
        Me.Controls.Add(Me.StatusLabel)
        Me.MasterSearch.Initialize(New List(Of SearchViewConditionItem) From {New SearchViewConditionItem("field1", Me.CodeBox)},
                                   New List(Of SearchViewDisplayItem) From {New SearchViewDisplayItem("field2", Me.NameLabel, 0), New SearchViewDisplayItem("field3", Me.PriceLabel, 0)},
                                   StorageDestination.Drive1, "items.db", True, DataLocation.Remote)
        Me.BtComponents.Add(Me.MasterSearch)
        Me.Name = "RealTimeScreen"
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

    ''' <summary>F1 opens the WLAN.</summary>
    Protected Overrides Sub F1KeyAction(ByVal eventArgs As EventArgs)
        Dim connected As Boolean = New WLanConnectionController().Connect()
        CommScreen.ShowCommunicationError()
        Me.StatusLabel.Text = If(connected, "無線LAN: 接続", "無線LAN: 接続できません")
    End Sub

    ''' <summary>The code is looked up on the host; a code the host lacks is refused.</summary>
    Private Sub CodeBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles CodeBox.DataInput
        Me.MasterSearch.Execute()
        CommScreen.ShowCommunicationError()
        Dim message As String = ErrorManager.GetError()
        If message <> Nothing Then
            MessageUtility.ShowMessage(message)
            e.Result = False
        End If
    End Sub

    ''' <summary>The quantity ends a record, written to the host (or kept here when it is out of reach).</summary>
    Private Sub QuantityBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles QuantityBox.DataInput
        Dim result As WriteJobDataResult = _dataFormat.WriteJobData()
        ' Records kept here earlier that reached the host with this one are removed.
        If 0 <= result.SentDataMaxRowId Then
            _dataFormat.DeleteJobData(result.SentDataMaxRowId)
        End If
        CommScreen.ShowCommunicationError()
        Me.UpdateLogData()
        If Not result.IsSuccess Then
            MessageUtility.ShowMessage(ErrorManager.GetError())
            e.Result = False
            Return
        End If
        Me.StatusLabel.Text = String.Format("{0}: {1} x{2}", If(result.WriteLocation = DataLocation.Remote, "ホストに記録", "端末に保存"), Me.CodeBox.Text, Me.QuantityBox.Text)
        Me.CodeBox.Reset()
        Me.QuantityBox.Reset()
        Me.MasterSearch.ResetDisplayControls()
        Me.CodeBox.Focus()
        e.Result = False
    End Sub

End Class
