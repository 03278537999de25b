''' <summary>
''' The host's records of RealTimeScreen: one record of the host table rtdata at a time,
''' newest first; F2/F3 page. With records still kept on the terminal it first asks which to show.
''' A communication error shows the error dialog. Registered after RealTimeScreen.
''' </summary>
Public Class RealTimeHistoryScreen
    Inherits BtHistoryDataView

    Private _formatSet As Boolean = False

    Public RecordLabel As BtLabel
    Public RecordTable As BtTableView
    Public PreviousButton As BtButton
    Public NextButton As BtButton

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.RecordLabel = New BtLabel()
        Me.RecordTable = New BtTableView()
        Me.PreviousButton = New BtButton()
        Me.NextButton = New BtButton()
        Me.SuspendLayout()
        Me.Controls.Add(New BtLabel() With {.Name = "BtLabel_Title", .InitialText = "ホストの記録", .Location = New Point(0, 0), .Size = New Size(170, 24), .ForeColor = Color.White, .BackColor = Color.FromArgb(0, 128, 192)})
        Me.RecordLabel.Name = "RecordLabel"
        Me.RecordLabel.Location = New Point(170, 0)
        Me.RecordLabel.Size = New Size(70, 24)
        Me.RecordTable.Name = "RecordTable"
        Me.RecordTable.Location = New Point(5, 30)
        Me.RecordTable.Size = New Size(230, 200)
        Me.RecordTable.IsPartOfControl = True
        Me.RecordTable.TabIndex = 1
        Me.PreviousButton.Name = "PreviousButton"
        Me.PreviousButton.Text = "F2:前"
        Me.PreviousButton.Location = New Point(5, 240)
        Me.PreviousButton.Size = New Size(110, 28)
        Me.PreviousButton.TabStop = False
        Me.NextButton.Name = "NextButton"
        Me.NextButton.Text = "F3:次"
        Me.NextButton.Location = New Point(125, 240)
        Me.NextButton.Size = New Size(110, 28)
        Me.NextButton.TabStop = False
        Me.LogDisplayTableView = Me.RecordTable
        Me.PageBackwardButton = Me.PreviousButton
        Me.PageForwardButton = Me.NextButton
        Me.RecordNoLabel = Me.RecordLabel
        Me.Controls.Add(Me.RecordLabel)
        Me.Controls.Add(Me.RecordTable)
        Me.Controls.Add(Me.PreviousButton)
        Me.Controls.Add(Me.NextButton)
        Me.Name = "RealTimeHistoryScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    Public Overrides Sub OnShown()
        If Not _formatSet Then
            ' Set once on the first showing, because RealTimeScreen.DataFormat only exists after a
            ' RealTimeScreen has been constructed.
            Me.SetLogFormat(RealTimeScreen.DataFormat)
            _formatSet = True
        End If
        Me.BeforeShow()
        Me.SetCurrentLogData()
    End Sub

    Protected Overrides Sub OnCommunicationErrorOccurred()
        ' Shows the dialog instead of any default handling.
        CommScreen.ShowCommunicationErrorDialog()
    End Sub

End Class
