''' <summary>
''' Job data: code and quantity go to __data_JobData.dat with the terminal's date and
''' time; the count label and the log table follow each record (the table filtered by the code's
''' start); 出力 writes the records as CSV to the SD card drive. JobHistoryScreen pages through them.
''' </summary>
Public Class JobDataScreen
    Inherits BtScreen

    ''' <summary>
    ''' Shared, so each JobDataScreen constructor replaces it, and DataFormat returns the latest
    ''' one; until a JobDataScreen has been constructed it is Nothing, which JobHistoryScreen relies
    ''' on being past.
    ''' </summary>
    Private Shared _dataFormat As BtDataFormatControl

    Public Sub New()
        InitializeComponent()

        _dataFormat = New BtDataFormatControl("JobData", "jobdata.csv", True, 0, 0)
        ' The items are added in record column order: code is column 0, quantity 1, date 2 and
        ' time 3, and the log table below shows the first three.
        _dataFormat.AddLogItem(New LogItemScreenData("コード", "JobExample", Me.Name, Me.BtTextBox_Code, False, False, 0))
        _dataFormat.AddLogItem(New LogItemScreenData("数量", "JobExample", Me.Name, Me.BtTextBox_Quantity, False, False, 0))
        _dataFormat.AddLogItem(New LogItemSystemParameter("日付", SystemParameterType.SystemDate) With {.DateSeparatorType = DateSeparator.Slash})
        _dataFormat.AddLogItem(New LogItemSystemParameter("時刻", SystemParameterType.SystemTime))
        ' Runs after every AddLogItem and before the count label and table are given the format,
        ' so both receive the finished item list.
        _dataFormat.CreateLogFormatInfo()
        ' The returned message is discarded here; the handlers below read ErrorManager.GetError
        ' the same way right after their own calls.
        ErrorManager.GetError()
        Me.BtLogCountLabel_Count.SetLogFormat(_dataFormat)
        Me.BtTableView_Log.SetLogFormat(_dataFormat)
    End Sub

    ''' <summary>The job's record format, for JobHistoryScreen and the tests.</summary>
    Public Shared ReadOnly Property DataFormat As BtDataFormatControl
        Get
            Return _dataFormat
        End Get
    End Property

    Private Sub InitializeComponent()
        Me.BtLabel_Title = New BtLabel()
        Me.BtTextBox_Code = New BtTextBox()
        Me.BtTextBox_Quantity = New BtTextBox()
        Me.BtLogCountLabel_Count = New BtLogCountLabel()
        Me.BtTableView_Log = New BtTableView()
        Me.BtButton_Output = New BtButton()
        Me.BtLabel_Status = New BtLabel()
        Me.SuspendLayout()
        '
        'BtLabel_Title
        '
        Me.BtLabel_Title.Name = "BtLabel_Title"
        Me.BtLabel_Title.Location = New Point(0, 0)
        Me.BtLabel_Title.Size = New Size(240, 24)
        Me.BtLabel_Title.InitialText = "実績登録"
        Me.BtLabel_Title.Alignment = StringAlignment.Center
        Me.BtLabel_Title.ForeColor = Color.White
        Me.BtLabel_Title.BackColor = Color.FromArgb(0, 128, 192)
        Me.BtLabel_Title.Font = New Font("Droid Sans Fallback", 12.0!, FontStyle.Regular)
        '
        'BtTextBox_Code: a code already recorded is refused
        '
        Me.BtTextBox_Code.Name = "BtTextBox_Code"
        Me.BtTextBox_Code.Location = New Point(5, 30)
        Me.BtTextBox_Code.Size = New Size(150, 24)
        Me.BtTextBox_Code.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Code.IsEmptyProhibited = True
        Me.BtTextBox_Code.PreventDuplicateReading = True
        Me.BtTextBox_Code.TabIndex = 1
        '
        'BtTextBox_Quantity
        '
        Me.BtTextBox_Quantity.Name = "BtTextBox_Quantity"
        Me.BtTextBox_Quantity.Location = New Point(160, 30)
        Me.BtTextBox_Quantity.Size = New Size(75, 24)
        Me.BtTextBox_Quantity.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Quantity.InputMode = InputMode.KeyNumeric
        Me.BtTextBox_Quantity.Minimum = 1D
        Me.BtTextBox_Quantity.Maximum = 9999D
        Me.BtTextBox_Quantity.IsEmptyProhibited = True
        Me.BtTextBox_Quantity.TabIndex = 2
        '
        'BtLogCountLabel_Count
        '
        Me.BtLogCountLabel_Count.Name = "BtLogCountLabel_Count"
        Me.BtLogCountLabel_Count.Location = New Point(5, 58)
        Me.BtLogCountLabel_Count.Size = New Size(60, 24)
        Me.BtLogCountLabel_Count.BorderStyle = BorderStyle.FixedSingle
        Me.BtLogCountLabel_Count.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        '
        'BtTableView_Log: the stored records, narrowed by what the code box holds
        '
        Me.BtTableView_Log.Name = "BtTableView_Log"
        Me.BtTableView_Log.Location = New Point(5, 86)
        Me.BtTableView_Log.Size = New Size(230, 150)
        Me.BtTableView_Log.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        Me.BtTableView_Log.IsDisplayLog = True
        Me.BtTableView_Log.StorageDestination = StorageDestination.Drive1
        Me.BtTableView_Log.DisplayColumnCount = 3
        Me.BtTableView_Log.RowNumberColumnWidth = 24
        Me.BtTableView_Log(0) = 90
        Me.BtTableView_Log.ColumnName(0) = "コード"
        Me.BtTableView_Log(1) = 40
        Me.BtTableView_Log.ColumnName(1) = "数量"
        Me.BtTableView_Log(2) = 80
        Me.BtTableView_Log.ColumnName(2) = "日付"
        Me.BtTableView_Log.FilterControl1 = Me.BtTextBox_Code
        Me.BtTableView_Log.ColumnNoFilter1 = 1
        Me.BtTableView_Log.FilteringMatchType = FilteringMatchType.ForwardMatch
        Me.BtTableView_Log.TabIndex = 3
        '
        'BtButton_Output
        '
        Me.BtButton_Output.Name = "BtButton_Output"
        Me.BtButton_Output.Text = "出力"
        Me.BtButton_Output.Location = New Point(170, 58)
        Me.BtButton_Output.Size = New Size(65, 24)
        Me.BtButton_Output.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtButton_Output.TabIndex = 4
        '
        'BtLabel_Status
        '
        Me.BtLabel_Status.Name = "BtLabel_Status"
        Me.BtLabel_Status.Location = New Point(5, 240)
        Me.BtLabel_Status.Size = New Size(230, 50)
        Me.BtLabel_Status.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        '
        'JobDataScreen
        '
        Me.Controls.Add(Me.BtLabel_Title)
        Me.Controls.Add(Me.BtTextBox_Code)
        Me.Controls.Add(Me.BtTextBox_Quantity)
        Me.Controls.Add(Me.BtLogCountLabel_Count)
        Me.Controls.Add(Me.BtTableView_Log)
        Me.Controls.Add(Me.BtButton_Output)
        Me.Controls.Add(Me.BtLabel_Status)
        Me.Name = "JobDataScreen"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents BtLabel_Title As BtLabel
    Friend WithEvents BtTextBox_Code As BtTextBox
    Friend WithEvents BtTextBox_Quantity As BtTextBox
    Friend WithEvents BtLogCountLabel_Count As BtLogCountLabel
    Friend WithEvents BtTableView_Log As BtTableView
    Friend WithEvents BtButton_Output As BtButton
    Friend WithEvents BtLabel_Status As BtLabel

    ''' <summary>Edits and deletions made on the history screen show when this screen comes back.</summary>
    Public Overrides Sub OnShown()
        Me.UpdateLogData()
    End Sub

    ''' <summary>The quantity ends a record; a refusal is shown and keeps the input where it is.</summary>
    Private Sub BtTextBox_Quantity_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtTextBox_Quantity.DataInput
        ' WriteJobData takes the values from the bound text boxes, so it has to run before the
        ' Reset calls below empty them.
        If Not _dataFormat.WriteJobData().IsSuccess Then
            MessageUtility.ShowMessage(ErrorManager.GetError())
            e.Result = False
            Return
        End If
        ' Built from the boxes before they are reset; code "A12" with quantity "3" shows "記録: A12
        ' x3".
        Me.BtLabel_Status.Text = String.Format("記録: {0} x{1}", Me.BtTextBox_Code.Text, Me.BtTextBox_Quantity.Text)
        Me.BtTextBox_Code.Reset()
        Me.BtTextBox_Quantity.Reset()
        ' Refreshes the count label and filtered table from the file so the new record appears at
        ' once.
        Me.UpdateLogData()
        Me.BtTextBox_Code.Focus()
        ' False on success too, with focus already sent back to the code box for the next record.
        e.Result = False
    End Sub

    Private Sub BtButton_Output_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtButton_Output.Click
        ' Only this job's format is passed, so only its records are written; the returned list
        ' holds the written file names.
        Dim files As List(Of String) = LogFileOutput.WriteCsv(New List(Of BtDataFormatControl) From {_dataFormat})
        Dim errorMessage As String = ErrorManager.GetError()
        ' VB compares a String with Nothing as with "", so an empty message also counts as no
        ' error.
        If errorMessage <> Nothing Then
            MessageUtility.ShowMessage(errorMessage)
            Return
        End If
        ' Two files "a" and "b" show as "出力: a, b".
        Me.BtLabel_Status.Text = "出力: " & String.Join(", ", files.ToArray())
    End Sub

End Class
