''' <summary>
''' Display job: the worker entered on the selection screen (shared parameter), the
''' terminal's date, time, id and name, a stopwatch with its Start/Clear buttons, and a picture
''' from drive 1 (sample.png).
''' </summary>
Public Class DisplayScreen
    Inherits BtScreen

    ''' <summary>
    ''' The constructor only builds and lays out the controls; shared values are loaded later in
    ''' OnShown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.BtLabel_Title = New BtLabel()
        Me.BtLabel_WorkerCaption = New BtLabel()
        Me.BtSharedParameterLabel_Worker = New BtSharedParameterLabel()
        Me.BtSystemParameterLabel_Date = New BtSystemParameterLabel()
        Me.BtSystemParameterLabel_Time = New BtSystemParameterLabel()
        Me.BtSystemParameterLabel_TerminalId = New BtSystemParameterLabel()
        Me.BtSystemParameterLabel_TerminalName = New BtSystemParameterLabel()
        Me.BtButton_Start = New BtButton()
        Me.BtButton_Clear = New BtButton()
        Me.BtLabel_StartCaption = New BtLabel()
        Me.BtLabel_Start = New BtLabel()
        Me.BtLabel_StopCaption = New BtLabel()
        Me.BtLabel_Stop = New BtLabel()
        Me.BtLabel_ElapsedCaption = New BtLabel()
        Me.BtLabel_Elapsed = New BtLabel()
        Me.BtStopWatch_Work = New BtStopWatch()
        Me.BtPictureView_Sample = New BtPictureView()
        Me.SuspendLayout()
        '
        'BtLabel_Title
        '
        SetLabel(Me.BtLabel_Title, "BtLabel_Title", "表示", 0, 0, 240, 24)
        Me.BtLabel_Title.Alignment = StringAlignment.Center
        Me.BtLabel_Title.ForeColor = Color.White
        Me.BtLabel_Title.BackColor = Color.FromArgb(0, 128, 192)
        '
        'BtLabel_WorkerCaption, BtSharedParameterLabel_Worker
        '
        SetLabel(Me.BtLabel_WorkerCaption, "BtLabel_WorkerCaption", "作業者", 5, 28, 50, 22)
        Me.BtSharedParameterLabel_Worker.Name = "BtSharedParameterLabel_Worker"
        Me.BtSharedParameterLabel_Worker.SharedParameterKey = "Worker"
        Me.BtSharedParameterLabel_Worker.Location = New Point(55, 28)
        Me.BtSharedParameterLabel_Worker.Size = New Size(180, 22)
        Me.BtSharedParameterLabel_Worker.BorderStyle = BorderStyle.FixedSingle
        Me.BtSharedParameterLabel_Worker.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        '
        'BtSystemParameterLabel_Date, _Time, _TerminalId, _TerminalName
        '
        SetSystemParameter(Me.BtSystemParameterLabel_Date, "BtSystemParameterLabel_Date", SystemParameterType.SystemDate, 5, 54)
        SetSystemParameter(Me.BtSystemParameterLabel_Time, "BtSystemParameterLabel_Time", SystemParameterType.SystemTime, 122, 54)
        SetSystemParameter(Me.BtSystemParameterLabel_TerminalId, "BtSystemParameterLabel_TerminalId", SystemParameterType.TerminalId, 5, 78)
        SetSystemParameter(Me.BtSystemParameterLabel_TerminalName, "BtSystemParameterLabel_TerminalName", SystemParameterType.TerminalName, 122, 78)
        '
        'BtButton_Start, BtButton_Clear and the stopwatch's labels
        '
        SetButton(Me.BtButton_Start, "BtButton_Start", "開始/停止", 106, 1)
        SetButton(Me.BtButton_Clear, "BtButton_Clear", "クリア", 140, 2)
        SetLabel(Me.BtLabel_StartCaption, "BtLabel_StartCaption", "開始", 5, 106, 40, 22)
        SetLabel(Me.BtLabel_Start, "BtLabel_Start", "00:00:00", 45, 106, 80, 22)
        SetLabel(Me.BtLabel_StopCaption, "BtLabel_StopCaption", "終了", 5, 130, 40, 22)
        SetLabel(Me.BtLabel_Stop, "BtLabel_Stop", "00:00:00", 45, 130, 80, 22)
        SetLabel(Me.BtLabel_ElapsedCaption, "BtLabel_ElapsedCaption", "経過", 5, 154, 40, 22)
        SetLabel(Me.BtLabel_Elapsed, "BtLabel_Elapsed", "00:00:00", 45, 154, 80, 22)
        '
        'BtStopWatch_Work
        '
        Me.BtStopWatch_Work.Name = "BtStopWatch_Work"
        Me.BtStopWatch_Work.BtButtonStopWatchStart = Me.BtButton_Start
        Me.BtStopWatch_Work.BtButtonStopWatchClear = Me.BtButton_Clear
        Me.BtStopWatch_Work.BtLabelStartTimeTitle = Me.BtLabel_StartCaption
        Me.BtStopWatch_Work.BtLabelStartTime = Me.BtLabel_Start
        Me.BtStopWatch_Work.BtLabelStopTimeTitle = Me.BtLabel_StopCaption
        Me.BtStopWatch_Work.BtLabelStopTime = Me.BtLabel_Stop
        Me.BtStopWatch_Work.BtLabelElapsedTimeTitle = Me.BtLabel_ElapsedCaption
        Me.BtStopWatch_Work.BtLabelElapsedTime = Me.BtLabel_Elapsed
        '
        'BtPictureView_Sample
        '
        Me.BtPictureView_Sample.Name = "BtPictureView_Sample"
        Me.BtPictureView_Sample.Location = New Point(5, 182)
        Me.BtPictureView_Sample.Size = New Size(230, 120)
        Me.BtPictureView_Sample.ImageDisplaySize = ImageDisplaySize.Uniform
        Me.BtPictureView_Sample.InitialStorageDestination = StorageDestination.Drive1
        Me.BtPictureView_Sample.InitialImageFileName = "sample.png"
        '
        'DisplayScreen
        '
        Me.Controls.Add(Me.BtLabel_Title)
        Me.Controls.Add(Me.BtLabel_WorkerCaption)
        Me.Controls.Add(Me.BtSharedParameterLabel_Worker)
        Me.Controls.Add(Me.BtSystemParameterLabel_Date)
        Me.Controls.Add(Me.BtSystemParameterLabel_Time)
        Me.Controls.Add(Me.BtSystemParameterLabel_TerminalId)
        Me.Controls.Add(Me.BtSystemParameterLabel_TerminalName)
        Me.Controls.Add(Me.BtButton_Start)
        Me.Controls.Add(Me.BtButton_Clear)
        Me.Controls.Add(Me.BtLabel_StartCaption)
        Me.Controls.Add(Me.BtLabel_Start)
        Me.Controls.Add(Me.BtLabel_StopCaption)
        Me.Controls.Add(Me.BtLabel_Stop)
        Me.Controls.Add(Me.BtLabel_ElapsedCaption)
        Me.Controls.Add(Me.BtLabel_Elapsed)
        Me.Controls.Add(Me.BtPictureView_Sample)
        Me.BtComponents.Add(Me.BtStopWatch_Work)
        Me.Name = "DisplayScreen"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' SetLabel gives every label the same 10-point font and takes the position and size per call,
    ''' for example a caption 40x22 at x=5 and its value 80x22 at x=45, directly to its right.
    ''' </summary>
    Private Shared Sub SetLabel(ByVal label As BtLabel, ByVal name As String, ByVal text As String, ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
        label.Name = name
        label.InitialText = text
        label.Location = New Point(left, top)
        label.Size = New Size(width, height)
        label.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Each system parameter label is 113x22, so two fit on a row, at x=5 and x=122 (5+113 leaves a
    ''' gap of 4).
    ''' </summary>
    Private Shared Sub SetSystemParameter(ByVal label As BtSystemParameterLabel, ByVal name As String, ByVal type As SystemParameterType, ByVal left As Integer, ByVal top As Integer)
        label.Name = name
        label.SystemParameterType = type
        label.Location = New Point(left, top)
        label.Size = New Size(113, 22)
        label.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Buttons sit at x=135 and are 100 wide, so their right edge is 235, the same as the picture's
    ''' (5+230); Start at top 106 and Clear at 140 leave a gap of 4 below the 30-high Start button.
    ''' </summary>
    Private Shared Sub SetButton(ByVal button As BtButton, ByVal name As String, ByVal text As String, ByVal top As Integer, ByVal tabIndex As Integer)
        button.Name = name
        button.Text = text
        button.Location = New Point(135, top)
        button.Size = New Size(100, 30)
        button.BorderStyle = BorderStyle.FixedSingle
        button.ShowFocusedBorder = True
        button.BackColor = Color.Gainsboro
        button.FocusedBackColor = Color.FromArgb(168, 255, 255)
        button.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        button.TabIndex = tabIndex
    End Sub

    ''' <summary>
    ''' The fields are Friend WithEvents so that the Start and Clear buttons' DataInput events can
    ''' be handled below.
    ''' </summary>
    Friend WithEvents BtLabel_Title As BtLabel
    Friend WithEvents BtLabel_WorkerCaption As BtLabel
    Friend WithEvents BtSharedParameterLabel_Worker As BtSharedParameterLabel
    Friend WithEvents BtSystemParameterLabel_Date As BtSystemParameterLabel
    Friend WithEvents BtSystemParameterLabel_Time As BtSystemParameterLabel
    Friend WithEvents BtSystemParameterLabel_TerminalId As BtSystemParameterLabel
    Friend WithEvents BtSystemParameterLabel_TerminalName As BtSystemParameterLabel
    Friend WithEvents BtButton_Start As BtButton
    Friend WithEvents BtButton_Clear As BtButton
    Friend WithEvents BtLabel_StartCaption As BtLabel
    Friend WithEvents BtLabel_Start As BtLabel
    Friend WithEvents BtLabel_StopCaption As BtLabel
    Friend WithEvents BtLabel_Stop As BtLabel
    Friend WithEvents BtLabel_ElapsedCaption As BtLabel
    Friend WithEvents BtLabel_Elapsed As BtLabel
    ''' <summary>
    ''' The stopwatch is registered in BtComponents, not Controls, and is given both buttons and all
    ''' six time labels.
    ''' </summary>
    Friend WithEvents BtStopWatch_Work As BtStopWatch
    Friend WithEvents BtPictureView_Sample As BtPictureView

    ''' <summary>Shared values come back whenever the screen is shown.</summary>
    Public Overrides Sub OnShown()
        ' The worker label reads its value under the key "Worker" when the shared parameters are
        ' updated here, so a worker entered on another screen appears on each showing.
        Me.UpdateSharedParameter()
    End Sub

    Private Sub BtButton_Start_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtButton_Start.DataInput
        ' Start on the stopwatch is called from the start button's DataInput event.
        Me.BtStopWatch_Work.Start()
    End Sub

    Private Sub BtButton_Clear_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtButton_Clear.DataInput
        ' Clear on the stopwatch is called from the clear button's DataInput event.
        Me.BtStopWatch_Work.Clear()
    End Sub

End Class
