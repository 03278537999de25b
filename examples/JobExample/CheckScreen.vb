''' <summary>
''' Collation and conditions: the entered code is collated with the reference code up to
''' three times (1:N), each result written as OK/NG to __data_Check.dat; F1 (all) and F2 (any)
''' judge the conditions: reference equals entry, checked, due date not past, before 18:00.
''' </summary>
Public Class CheckScreen
    Inherits BtScreen

    ''' <summary>
    ''' RefBox and InputBox are the reference and entry sides of the single collation item (index
    ''' 0); only InputBox's DataInput event is handled, and that handler drives each judgment.
    ''' </summary>
    Public WithEvents RefBox As BtTextBox
    Public WithEvents InputBox As BtTextBox
    Public ResultLabel As BtLabel
    Public CountLabel As BtLabel
    Public CheckedBox As BtCheckBox
    Public DueDateBox As BtInputDateBox
    Public ConditionLabel As BtLabel
    ''' <summary>
    ''' Collation is set to 1:N with a limit of three collations, and it reports its count in
    ''' CountLabel.
    ''' </summary>
    Public Collation As BtCollationControl
    ''' <summary>
    ''' DataFormat logs three items per entry: the reference text, the entry text and the Collation
    ''' result.
    ''' </summary>
    Public DataFormat As BtDataFormatControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.RefBox = New BtTextBox()
        Me.InputBox = New BtTextBox()
        Me.ResultLabel = New BtLabel()
        Me.CountLabel = New BtLabel()
        Me.CheckedBox = New BtCheckBox()
        Me.DueDateBox = New BtInputDateBox()
        Me.ConditionLabel = New BtLabel()
        Me.Collation = New BtCollationControl()
        Me.DataFormat = New BtDataFormatControl("Check", "check.csv", False, 0, 0)
        Me.SuspendLayout()
        Me.Place("参照", Me.RefBox, "RefBox", 8)
        Me.RefBox.TabIndex = 0
        Me.Place("入力", Me.InputBox, "InputBox", 36)
        Me.InputBox.TabIndex = 1
        Me.Place("結果", Me.ResultLabel, "ResultLabel", 64)
        Me.Place("照合数", Me.CountLabel, "CountLabel", 92)
        Me.Place("検品済", Me.CheckedBox, "CheckedBox", 132)
        Me.CheckedBox.TabIndex = 2
        Me.Place("期限", Me.DueDateBox, "DueDateBox", 160)
        Me.DueDateBox.TabIndex = 3
        Me.Place("条件", Me.ConditionLabel, "ConditionLabel", 188)
        Me.Collation.Name = "Collation"
        Me.Collation.CollationPattern = CollationPattern.OneToN
        Me.Collation.IsEnableCollationCount = True
        Me.Collation.CollationCount = 3
        Me.Collation.CollationCountLabel = Me.CountLabel
        Me.Collation.AddItem(Me.RefBox, 0, Me.InputBox, New CollationConditionSetting(JudgeKind.Match),
                             ExclusionCharacters.None, ExclusionCharacters.None, New RangeSettings(), New RangeSettings())
        Me.Collation.Initialize()
        Me.DataFormat.AddLogItem(New LogItemScreenData("参照", "JobExample", "CheckScreen", Me.RefBox, False, False, 0))
        Me.DataFormat.AddLogItem(New LogItemScreenData("入力", "JobExample", "CheckScreen", Me.InputBox, False, False, 0))
        Me.DataFormat.AddLogItem(New LogItemScreenData("結果", "JobExample", "CheckScreen", Me.Collation, False, False, 0))
        Me.BtComponents.Add(Me.Collation)
        Me.Name = "CheckScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Place puts a caption Label at x=4 (84 wide, ending at 88) and the control at x=90, both at
    ''' the given top, so the captions and controls form two columns 24 high.
    ''' </summary>
    Private Sub Place(ByVal caption As String, ByVal control As Control, ByVal name As String, ByVal top As Integer)
        Me.Controls.Add(New Label() With {.Text = caption, .Location = New Point(4, top), .Size = New Size(84, 24)})
        control.Name = name
        control.Location = New Point(90, top)
        control.Size = New Size(140, 24)
        Me.Controls.Add(control)
    End Sub

    Public Overrides Sub OnFormShown()
        ' The log format info is built from the three log items when the screen is shown, before
        ' any entry can be written.
        Me.DataFormat.CreateLogFormatInfo()
    End Sub

    ''' <summary>Each entry is collated and its OK/NG written; after NG the entry is asked again
    ''' (selected, so the next entry replaces it).</summary>
    Private Sub InputBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles InputBox.DataInput
        ' Judge runs first, so GetLogData(0) and the following write both carry this entry's
        ' result.
        Dim ok As Boolean = Me.Collation.Judge()
        Me.ResultLabel.Text = Me.Collation.GetLogData(0)
        ' A failed write only shows the error; the entry's OK/NG result is still returned.
        If Not Me.DataFormat.WriteJobData().IsSuccess Then
            MessageUtility.ShowMessage(ErrorManager.GetError())
        End If
        If Not ok Then Me.InputBox.SelectAll()
        e.Result = ok
    End Sub

    ''' <summary>
    ''' A new manager is built on each call, so today's date and the current time are read at the
    ''' moment the key is pressed; evaluation decides whether all or any of the four conditions must
    ''' hold.
    ''' </summary>
    Private Function Conditions(ByVal evaluation As ConditionsEvaluation) As ComparisonManager
        Dim manager As New ComparisonManager(evaluation)
        manager.AddCondition(Me.InputBox, Me.RefBox, 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
        ' The check box side is compared with the text "1".
        manager.AddCondition(Me.CheckedBox, "1", 0, JudgeKind.Match, OperationKind.None, OperationUnit.Day, 0)
        ' The destination side is the one that is greater or less: the due date is today or later,
        ' 18:00 is later than now.
        manager.AddCondition(Me.DueDateBox, SystemParameterUtility.GetCurrentSystemDate().Date, 0, JudgeKind.LessOrEqual, OperationKind.None, OperationUnit.Day, 0)
        ' The current time is passed as text in hh:mm form and compared with a TimeSpan of 18:00.
        manager.AddCondition(SystemParameterUtility.GetCurrentSystemTime().ToString("hh\:mm"), New TimeSpan(18, 0, 0), 0, JudgeKind.Greater, OperationKind.None, OperationUnit.Day, 0)
        Return manager
    End Function

    Protected Overrides Sub F1KeyAction(ByVal eventArgs As EventArgs)
        Me.ConditionLabel.Text = If(Me.Conditions(ConditionsEvaluation.All).DoJudge(), "成立(すべて)", "不成立(すべて)")
    End Sub

    Protected Overrides Sub F2KeyAction(ByVal eventArgs As EventArgs)
        Me.ConditionLabel.Text = If(Me.Conditions(ConditionsEvaluation.Any).DoJudge(), "成立(いずれか)", "不成立(いずれか)")
    End Sub

End Class
