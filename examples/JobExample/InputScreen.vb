''' <summary>
''' Input job: quantity (numeric, 1 to 500, repeated digits asked), lot (at most 10
''' bytes, not empty), shelf (pattern A[0-9][0-9]), a GS1-128 label read as two codes at once
''' (ordered by full detection: 01 first, then 10) whose lot (AI 10) is shown, and a date by keypad
''' or scan. Each box hands on to the next; every input is shown on the status line.
''' </summary>
Public Class InputScreen
    Inherits BtScreen

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.BtLabel_Title = New BtLabel()
        Me.BtLabel_QuantityCaption = New BtLabel()
        Me.BtTextBox_Quantity = New BtTextBox()
        Me.BtLabel_LotCaption = New BtLabel()
        Me.BtTextBox_Lot = New BtTextBox()
        Me.BtLabel_ShelfCaption = New BtLabel()
        Me.BtTextBox_Shelf = New BtTextBox()
        Me.BtLabel_LabelCaption = New BtLabel()
        Me.BtTextBox_Label = New BtTextBox()
        Me.BtLabel_LabelLot = New BtLabel()
        Me.BtLabel_DateCaption = New BtLabel()
        Me.BtInputDateBox_Date = New BtInputDateBox()
        Me.BtLabel_Status = New BtLabel()
        Me.SuspendLayout()
        '
        'BtLabel_Title
        '
        Me.BtLabel_Title.Name = "BtLabel_Title"
        Me.BtLabel_Title.Location = New Point(0, 0)
        Me.BtLabel_Title.Size = New Size(240, 24)
        Me.BtLabel_Title.InitialText = "入力"
        Me.BtLabel_Title.Alignment = StringAlignment.Center
        Me.BtLabel_Title.ForeColor = Color.White
        Me.BtLabel_Title.BackColor = Color.FromArgb(0, 128, 192)
        Me.BtLabel_Title.Font = New Font("Droid Sans Fallback", 12.0!, FontStyle.Regular)
        Me.BtLabel_Title.TabIndex = 0
        '
        'BtTextBox_Quantity: keys only, 1 to 500, out of range and repeated digits are told
        '
        SetCaption(Me.BtLabel_QuantityCaption, "BtLabel_QuantityCaption", "数量", 30)
        Me.BtTextBox_Quantity.Name = "BtTextBox_Quantity"
        Me.BtTextBox_Quantity.Location = New Point(55, 30)
        Me.BtTextBox_Quantity.Size = New Size(80, 24)
        Me.BtTextBox_Quantity.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Quantity.InputMode = InputMode.KeyNumeric
        Me.BtTextBox_Quantity.Minimum = 1D
        Me.BtTextBox_Quantity.Maximum = 500D
        Me.BtTextBox_Quantity.DecimalPlaces = 0
        Me.BtTextBox_Quantity.IsShowOutOfRangeError = True
        Me.BtTextBox_Quantity.IsCheckRepdigit = True
        Me.BtTextBox_Quantity.TabIndex = 1
        '
        'BtTextBox_Lot: scan or keys, at most 10 bytes, empty refused
        '
        SetCaption(Me.BtLabel_LotCaption, "BtLabel_LotCaption", "ロット", 58)
        Me.BtTextBox_Lot.Name = "BtTextBox_Lot"
        Me.BtTextBox_Lot.Location = New Point(55, 58)
        Me.BtTextBox_Lot.Size = New Size(180, 24)
        Me.BtTextBox_Lot.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Lot.InputMode = InputMode.ScanAndKeyAlphanumeric
        Me.BtTextBox_Lot.MaxLength = 10
        Me.BtTextBox_Lot.IsEmptyProhibited = True
        Me.BtTextBox_Lot.TabIndex = 2
        '
        'BtTextBox_Shelf: must match A[0-9][0-9]
        '
        SetCaption(Me.BtLabel_ShelfCaption, "BtLabel_ShelfCaption", "棚", 86)
        Me.BtTextBox_Shelf.Name = "BtTextBox_Shelf"
        Me.BtTextBox_Shelf.Location = New Point(55, 86)
        Me.BtTextBox_Shelf.Size = New Size(80, 24)
        Me.BtTextBox_Shelf.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtTextBox_Shelf.InputMode = InputMode.ScanAndKeyAlphanumeric
        Me.BtTextBox_Shelf.InputRestriction = "A[0-9][0-9]"
        Me.BtTextBox_Shelf.TabIndex = 3
        '
        'BtTextBox_Label: scan only, GS1-128 read whole (two codes: 01 + 14 digits, then 10 + lot)
        '
        SetCaption(Me.BtLabel_LabelCaption, "BtLabel_LabelCaption", "ラベル", 114)
        Me.BtTextBox_Label.Name = "BtTextBox_Label"
        Me.BtTextBox_Label.Location = New Point(55, 114)
        Me.BtTextBox_Label.Size = New Size(180, 24)
        Me.BtTextBox_Label.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        Me.BtTextBox_Label.InputMode = InputMode.ScanAlphanumeric
        Me.BtTextBox_Label.ScanEnableCodeType = ScanEnableCodeType.Gs128
        Me.BtTextBox_Label.ScanRangeType = ScanRangeType.Full
        Me.BtTextBox_Label.FullDetectionCount = 1
        Me.BtTextBox_Label.FullDetectionSettings(0).CodeType = FullDetectionCodeType.Gs128
        Me.BtTextBox_Label.FullDetectionSettings(0).StepCount = 2
        Me.BtTextBox_Label.FullDetectionSettings(0).GetStepSetting(0).MinDigit = 16
        Me.BtTextBox_Label.FullDetectionSettings(0).GetStepSetting(0).MaxDigit = 16
        Me.BtTextBox_Label.FullDetectionSettings(0).GetStepSetting(0).Restriction = "01!"
        Me.BtTextBox_Label.FullDetectionSettings(0).GetStepSetting(1).Restriction = "10!"
        Me.BtTextBox_Label.TabIndex = 4
        Me.BtLabel_LabelLot.Name = "BtLabel_LabelLot"
        Me.BtLabel_LabelLot.Location = New Point(55, 140)
        Me.BtLabel_LabelLot.Size = New Size(180, 24)
        Me.BtLabel_LabelLot.BorderStyle = BorderStyle.FixedSingle
        Me.BtLabel_LabelLot.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtLabel_LabelLot.TabIndex = 5
        '
        'BtInputDateBox_Date: YYYYMMDD by keypad (or a scanned date), shown as yyyy/MM/dd
        '
        SetCaption(Me.BtLabel_DateCaption, "BtLabel_DateCaption", "日付", 168)
        Me.BtInputDateBox_Date.Name = "BtInputDateBox_Date"
        Me.BtInputDateBox_Date.Location = New Point(55, 168)
        Me.BtInputDateBox_Date.Size = New Size(120, 24)
        Me.BtInputDateBox_Date.Font = New Font("Droid Sans Fallback", 11.0!, FontStyle.Regular)
        Me.BtInputDateBox_Date.DateInputType = DateInputType.NumericKeypadAndRead
        Me.BtInputDateBox_Date.OutputPattern = DatePattern.YYYYMMDD
        Me.BtInputDateBox_Date.OutputSeparator = DateSeparator.Slash
        Me.BtInputDateBox_Date.TabIndex = 6
        '
        'BtLabel_Status
        '
        Me.BtLabel_Status.Name = "BtLabel_Status"
        Me.BtLabel_Status.Location = New Point(5, 200)
        Me.BtLabel_Status.Size = New Size(230, 50)
        Me.BtLabel_Status.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
        Me.BtLabel_Status.TabIndex = 7
        '
        'InputScreen
        '
        Me.Controls.Add(Me.BtLabel_Title)
        Me.Controls.Add(Me.BtLabel_QuantityCaption)
        Me.Controls.Add(Me.BtTextBox_Quantity)
        Me.Controls.Add(Me.BtLabel_LotCaption)
        Me.Controls.Add(Me.BtTextBox_Lot)
        Me.Controls.Add(Me.BtLabel_ShelfCaption)
        Me.Controls.Add(Me.BtTextBox_Shelf)
        Me.Controls.Add(Me.BtLabel_LabelCaption)
        Me.Controls.Add(Me.BtTextBox_Label)
        Me.Controls.Add(Me.BtLabel_LabelLot)
        Me.Controls.Add(Me.BtLabel_DateCaption)
        Me.Controls.Add(Me.BtInputDateBox_Date)
        Me.Controls.Add(Me.BtLabel_Status)
        Me.Name = "InputScreen"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' SetCaption places each caption at x=5 and 48 wide, so the input boxes at x=55 sit 2 pixels
    ''' to the right of it.
    ''' </summary>
    Private Shared Sub SetCaption(ByVal label As BtLabel, ByVal name As String, ByVal text As String, ByVal top As Integer)
        label.Name = name
        label.Location = New Point(5, top)
        label.Size = New Size(48, 24)
        label.InitialText = text
        label.Font = New Font("Droid Sans Fallback", 10.0!, FontStyle.Regular)
    End Sub

    Friend WithEvents BtLabel_Title As BtLabel
    Friend WithEvents BtLabel_QuantityCaption As BtLabel
    Friend WithEvents BtTextBox_Quantity As BtTextBox
    Friend WithEvents BtLabel_LotCaption As BtLabel
    Friend WithEvents BtTextBox_Lot As BtTextBox
    Friend WithEvents BtLabel_ShelfCaption As BtLabel
    Friend WithEvents BtTextBox_Shelf As BtTextBox
    Friend WithEvents BtLabel_LabelCaption As BtLabel
    Friend WithEvents BtTextBox_Label As BtTextBox
    Friend WithEvents BtLabel_LabelLot As BtLabel
    Friend WithEvents BtLabel_DateCaption As BtLabel
    Friend WithEvents BtInputDateBox_Date As BtInputDateBox
    Friend WithEvents BtLabel_Status As BtLabel

    ''' <summary>
    ''' One handler serves the quantity, lot, shelf and date boxes; the label box has its own
    ''' handler below.
    ''' </summary>
    Private Sub BtTextBox_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtTextBox_Quantity.DataInput, BtTextBox_Lot.DataInput, BtTextBox_Shelf.DataInput, BtInputDateBox_Date.DataInput
        ' The prefix is the part of the control name after its first underscore, for example
        ' "BtTextBox_Quantity" gives "Quantity: " and "BtInputDateBox_Date" gives "Date: ".
        Me.BtLabel_Status.Text = DirectCast(sender, Control).Name.Split("_"c)(1) & ": " & DirectCast(sender, Control).Text
    End Sub

    ''' <summary>The label's lot is AI 10 of the two codes read together.</summary>
    Private Sub BtTextBox_Label_DataInput(ByVal sender As Object, ByVal e As DataInputEventArgs) Handles BtTextBox_Label.DataInput
        ' The box is scanned in Full range, so its text holds both codes and the AI 10 part is
        ' extracted from that combined text.
        Me.BtLabel_LabelLot.Text = StringUtility.GetRangeExtractedString(Me.BtTextBox_Label.Text, ExclusionCharacters.None, OutputRangeType.Ai, 0, 0, "10")
        Me.BtLabel_Status.Text = "Label: " & Me.BtTextBox_Label.Text
    End Sub

End Class
