''' <summary>
''' History of the job data: one record of __data_JobData.dat at a time, newest first.
''' F2/F3 or Left/Right page, Enter on a field edits it, F4 deletes one or all records.
''' Registered after JobDataScreen, whose record format it shows.
''' </summary>
Public Class JobHistoryScreen
    Inherits BtHistoryDataView

    ''' <summary>
    ''' The format is set once, on the first showing, because JobDataScreen.DataFormat only exists
    ''' after a JobDataScreen has been constructed.
    ''' </summary>
    Private _formatSet As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.BtLabel_Title = New BtLabel()
        Me.BtLabel_RecordNo = New BtLabel()
        Me.BtTableView_Record = New BtTableView()
        Me.BtButton_Previous = New BtButton()
        Me.BtButton_Next = New BtButton()
        Me.BtButton_Delete = New BtButton()
        Me.SuspendLayout()
        '
        'BtLabel_Title
        '
        Me.BtLabel_Title.Name = "BtLabel_Title"
        Me.BtLabel_Title.Location = New Point(0, 0)
        Me.BtLabel_Title.Size = New Size(170, 24)
        Me.BtLabel_Title.InitialText = "実績履歴"
        Me.BtLabel_Title.ForeColor = Color.White
        Me.BtLabel_Title.BackColor = Color.FromArgb(0, 128, 192)
        Me.BtLabel_Title.Font = New Font("Droid Sans Fallback", 12.0!, FontStyle.Regular)
        '
        'BtLabel_RecordNo
        '
        Me.BtLabel_RecordNo.Name = "BtLabel_RecordNo"
        Me.BtLabel_RecordNo.Location = New Point(170, 0)
        Me.BtLabel_RecordNo.Size = New Size(70, 24)
        Me.BtLabel_RecordNo.Alignment = StringAlignment.Far
        Me.BtLabel_RecordNo.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        '
        'BtTableView_Record
        '
        Me.BtTableView_Record.Name = "BtTableView_Record"
        Me.BtTableView_Record.Location = New Point(5, 30)
        Me.BtTableView_Record.Size = New Size(230, 200)
        Me.BtTableView_Record.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        Me.BtTableView_Record.IsPartOfControl = True
        Me.BtTableView_Record.TabIndex = 1
        '
        'BtButton_Previous, BtButton_Next, BtButton_Delete: F2, F3, F4
        '
        SetButton(Me.BtButton_Previous, "BtButton_Previous", "F2:前", 5)
        SetButton(Me.BtButton_Next, "BtButton_Next", "F3:次", 82)
        SetButton(Me.BtButton_Delete, "BtButton_Delete", "F4:削除", 159)
        Me.LogDisplayTableView = Me.BtTableView_Record
        Me.PageBackwardButton = Me.BtButton_Previous
        Me.PageForwardButton = Me.BtButton_Next
        Me.DeleteButton = Me.BtButton_Delete
        Me.RecordNoLabel = Me.BtLabel_RecordNo
        '
        'JobHistoryScreen
        '
        Me.Controls.Add(Me.BtLabel_Title)
        Me.Controls.Add(Me.BtLabel_RecordNo)
        Me.Controls.Add(Me.BtTableView_Record)
        Me.Controls.Add(Me.BtButton_Previous)
        Me.Controls.Add(Me.BtButton_Next)
        Me.Controls.Add(Me.BtButton_Delete)
        Me.Name = "JobHistoryScreen"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Every button sits on the row at y 240 and is 75 wide, so lefts 5, 82 and 159 leave a 2-pixel
    ''' gap; TabStop False keeps focus off them.
    ''' </summary>
    Private Shared Sub SetButton(ByVal button As BtButton, ByVal name As String, ByVal text As String, ByVal left As Integer)
        button.Name = name
        button.Text = text
        button.Location = New Point(left, 240)
        button.Size = New Size(75, 28)
        button.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        button.TabStop = False
    End Sub

    Friend WithEvents BtLabel_Title As BtLabel
    Friend WithEvents BtLabel_RecordNo As BtLabel
    Friend WithEvents BtTableView_Record As BtTableView
    Friend WithEvents BtButton_Previous As BtButton
    Friend WithEvents BtButton_Next As BtButton
    Friend WithEvents BtButton_Delete As BtButton

    ''' <summary>Shows the newest records each time the screen comes up.</summary>
    Public Overrides Sub OnShown()
        If Not _formatSet Then
            Me.SetLogFormat(JobDataScreen.DataFormat)
            _formatSet = True
        End If
        ' BeforeShow runs before SetCurrentLogData on every showing, not only the first.
        Me.BeforeShow()
        Me.SetCurrentLogData()
    End Sub

End Class
