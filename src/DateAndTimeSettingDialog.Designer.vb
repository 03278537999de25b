<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateAndTimeSettingDialog
    Inherits BtForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtLabel1 = New BtLabel
        Me._timeSeparatorLabel = New BtLabel
        Me._minuteTextBox = New BtTextBox
        Me._hourTextBox = New BtTextBox
        Me._inputDateBox = New BtInputDateBox
        Me._timeLabel = New BtLabel
        Me._dateLabel = New BtLabel
        Me._okButton = New BtButton
        Me._cancelButton = New BtButton
        Me._wrapPanel = New System.Windows.Forms.Panel
        Me._wrapPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtLabel1
        '
        Me.BtLabel1.Location = New System.Drawing.Point(2, 2)
        Me.BtLabel1.TabIndex = 8
        Me.BtLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtLabel1.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me.BtLabel1.Size = New System.Drawing.Size(201, 28)
        Me.BtLabel1.InitialText = "システム日時設定"
        Me.BtLabel1.Text = "システム日時設定"
        Me.BtLabel1.Alignment = System.Drawing.StringAlignment.Center
        Me.BtLabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.BtLabel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtLabel1.ForeColor = System.Drawing.Color.White
        Me.BtLabel1.ImageFileName = Nothing
        Me.BtLabel1.Imaging = False
        Me.BtLabel1.IsPartOfControl = False
        Me.BtLabel1.Name = "BtLabel1"
        Me.BtLabel1.StorageDestination = App.Enums.StorageDestination.Drive1
        Me.BtLabel1.TabStop = False
        Me.BtLabel1.UseNumberGroupSeparator = False
        '
        '_timeSeparatorLabel
        '
        Me._timeSeparatorLabel.TabIndex = 5
        Me._timeSeparatorLabel.Location = New System.Drawing.Point(124, 82)
        Me._timeSeparatorLabel.InitialText = ":"
        Me._timeSeparatorLabel.Size = New System.Drawing.Size(18, 23)
        Me._timeSeparatorLabel.Text = ":"
        Me._timeSeparatorLabel.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._timeSeparatorLabel.Alignment = System.Drawing.StringAlignment.Center
        Me._timeSeparatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._timeSeparatorLabel.ImageFileName = Nothing
        Me._timeSeparatorLabel.Imaging = False
        Me._timeSeparatorLabel.IsPartOfControl = False
        Me._timeSeparatorLabel.Name = "_timeSeparatorLabel"
        Me._timeSeparatorLabel.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._timeSeparatorLabel.TabStop = False
        Me._timeSeparatorLabel.UseNumberGroupSeparator = False
        '
        '_minuteTextBox
        '
        Me._minuteTextBox.Location = New System.Drawing.Point(151, 80)
        Me._minuteTextBox.WordWrap = False
        Me._minuteTextBox.TabIndex = 4
        Me._minuteTextBox.Multiline = True
        Me._minuteTextBox.MaxLength = 10
        Me._minuteTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me._minuteTextBox.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._minuteTextBox.Size = New System.Drawing.Size(39, 34)
        Me._minuteTextBox.Alignment = System.Drawing.StringAlignment.Center
        Me._minuteTextBox.DecimalPlaces = 0
        Me._minuteTextBox.EnableOcrFormatRegistrationNumbers = False
        Me._minuteTextBox.EnableOcrSettingsFile = False
        Me._minuteTextBox.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._minuteTextBox.FocusedForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._minuteTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._minuteTextBox.FullDetectionCount = 0
        Me._minuteTextBox.InitialText = ""
        Me._minuteTextBox.InputMode = App.Enums.InputMode.KeyNumeric
        Me._minuteTextBox.IsCheckRepdigit = False
        Me._minuteTextBox.IsEditOnF2 = True
        Me._minuteTextBox.IsEmptyProhibited = True
        Me._minuteTextBox.IsPartOfControl = False
        Me._minuteTextBox.IsShared = False
        Me._minuteTextBox.IsShowOutOfRangeError = True
        Me._minuteTextBox.LightingEnabled = True
        Me._minuteTextBox.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me._minuteTextBox.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me._minuteTextBox.Name = "_minuteTextBox"
        Me._minuteTextBox.OcrEnableType = App.Enums.OcrEnableType.Disable
        Me._minuteTextBox.OcrSettingsFileName = ""
        Me._minuteTextBox.PreventDuplicateReading = False
        Me._minuteTextBox.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All
        Me._minuteTextBox.ScanInverseType = App.Enums.ScanInverseType.NegaPosi
        Me._minuteTextBox.ScanMirrorType = App.Enums.ScanMirrorType.UnMirror
        Me._minuteTextBox.ScanRangeType = App.Enums.ScanRangeType.First
        Me._minuteTextBox.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._minuteTextBox.SharedParameterKey = ""
        Me._minuteTextBox.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._minuteTextBox.TriggerMode = App.Enums.TriggerMode.AutoOff
        '
        '_hourTextBox
        '
        Me._hourTextBox.TabIndex = 3
        Me._hourTextBox.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._hourTextBox.Multiline = True
        Me._hourTextBox.Size = New System.Drawing.Size(39, 34)
        Me._hourTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me._hourTextBox.MaxLength = 10
        Me._hourTextBox.Location = New System.Drawing.Point(72, 80)
        Me._hourTextBox.WordWrap = False
        Me._hourTextBox.Alignment = System.Drawing.StringAlignment.Center
        Me._hourTextBox.DecimalPlaces = 0
        Me._hourTextBox.EnableOcrFormatRegistrationNumbers = False
        Me._hourTextBox.EnableOcrSettingsFile = False
        Me._hourTextBox.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._hourTextBox.FocusedForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._hourTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._hourTextBox.FullDetectionCount = 0
        Me._hourTextBox.InitialText = ""
        Me._hourTextBox.InputMode = App.Enums.InputMode.KeyNumeric
        Me._hourTextBox.IsCheckRepdigit = False
        Me._hourTextBox.IsEditOnF2 = True
        Me._hourTextBox.IsEmptyProhibited = True
        Me._hourTextBox.IsPartOfControl = False
        Me._hourTextBox.IsShared = False
        Me._hourTextBox.IsShowOutOfRangeError = True
        Me._hourTextBox.LightingEnabled = True
        Me._hourTextBox.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me._hourTextBox.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me._hourTextBox.Name = "_hourTextBox"
        Me._hourTextBox.OcrEnableType = App.Enums.OcrEnableType.Disable
        Me._hourTextBox.OcrSettingsFileName = ""
        Me._hourTextBox.PreventDuplicateReading = False
        Me._hourTextBox.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All
        Me._hourTextBox.ScanInverseType = App.Enums.ScanInverseType.NegaPosi
        Me._hourTextBox.ScanMirrorType = App.Enums.ScanMirrorType.UnMirror
        Me._hourTextBox.ScanRangeType = App.Enums.ScanRangeType.First
        Me._hourTextBox.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._hourTextBox.SharedParameterKey = ""
        Me._hourTextBox.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._hourTextBox.TriggerMode = App.Enums.TriggerMode.AutoOff
        '
        '_inputDateBox
        '
        Me._inputDateBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me._inputDateBox.Multiline = True
        Me._inputDateBox.Size = New System.Drawing.Size(118, 34)
        Me._inputDateBox.TabIndex = 2
        Me._inputDateBox.Text = "20160209"
        Me._inputDateBox.WordWrap = False
        Me._inputDateBox.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._inputDateBox.Location = New System.Drawing.Point(72, 41)
        Me._inputDateBox.Alignment = System.Drawing.StringAlignment.Center
        Me._inputDateBox.AnnoDominiDigit = App.Enums.OcrDateScanAnnoDominiDigit.DoubleOrFourDigits
        Me._inputDateBox.DateInputType = App.Enums.DateInputType.NumericKeypad
        Me._inputDateBox.DateNotation = App.Enums.OcrDateScanNotation.DateExistOrNotExist
        Me._inputDateBox.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._inputDateBox.FocusedForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._inputDateBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._inputDateBox.IsEditOnF2 = True
        Me._inputDateBox.IsPartOfControl = False
        Me._inputDateBox.IsScanSingleDigitMonthAndDay = True
        Me._inputDateBox.IsShared = False
        Me._inputDateBox.Name = "_inputDateBox"
        Me._inputDateBox.OutputPattern = App.Enums.DatePattern.YYYYMMDD
        Me._inputDateBox.OutputSeparator = App.Enums.DateSeparator.None
        Me._inputDateBox.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._inputDateBox.SharedParameterKey = Nothing
        '
        '_timeLabel
        '
        Me._timeLabel.Location = New System.Drawing.Point(6, 82)
        Me._timeLabel.Size = New System.Drawing.Size(61, 25)
        Me._timeLabel.Text = "時刻"
        Me._timeLabel.InitialText = "時刻"
        Me._timeLabel.TabIndex = 1
        Me._timeLabel.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._timeLabel.Alignment = System.Drawing.StringAlignment.Near
        Me._timeLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._timeLabel.ImageFileName = Nothing
        Me._timeLabel.Imaging = False
        Me._timeLabel.IsPartOfControl = False
        Me._timeLabel.Name = "_timeLabel"
        Me._timeLabel.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._timeLabel.TabStop = False
        Me._timeLabel.UseNumberGroupSeparator = False
        '
        '_dateLabel
        '
        Me._dateLabel.TabIndex = 0
        Me._dateLabel.Text = "日付"
        Me._dateLabel.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._dateLabel.Location = New System.Drawing.Point(5, 46)
        Me._dateLabel.InitialText = "日付"
        Me._dateLabel.Size = New System.Drawing.Size(61, 25)
        Me._dateLabel.Alignment = System.Drawing.StringAlignment.Near
        Me._dateLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._dateLabel.ImageFileName = Nothing
        Me._dateLabel.Imaging = False
        Me._dateLabel.IsPartOfControl = False
        Me._dateLabel.Name = "_dateLabel"
        Me._dateLabel.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._dateLabel.TabStop = False
        Me._dateLabel.UseNumberGroupSeparator = False
        '
        '_okButton
        '
        Me._okButton.Location = New System.Drawing.Point(123, 123)
        Me._okButton.TabIndex = 7
        Me._okButton.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular)
        Me._okButton.Size = New System.Drawing.Size(80, 30)
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Text = "OK"
        Me._okButton.Alignment = System.Drawing.StringAlignment.Center
        Me._okButton.BackColor = System.Drawing.Color.Gold
        Me._okButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._okButton.ButtonType = App.Enums.ButtonType.Text
        Me._okButton.DisabledImageFileName = Nothing
        Me._okButton.FocusedBackColor = System.Drawing.Color.White
        Me._okButton.FocusedForeColor = System.Drawing.Color.Gold
        Me._okButton.ForeColor = System.Drawing.Color.White
        Me._okButton.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._okButton.ImageTransparentColor = System.Drawing.Color.White
        Me._okButton.IsImageTransparent = False
        Me._okButton.Name = "_okButton"
        Me._okButton.NormalImageFileName = Nothing
        Me._okButton.PressedImageFileName = Nothing
        Me._okButton.SelectedImageFileName = Nothing
        Me._okButton.ShowFocusedBorder = True
        Me._okButton.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        '_cancelButton
        '
        Me._cancelButton.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular)
        Me._cancelButton.Text = "キャンセル"
        Me._cancelButton.Location = New System.Drawing.Point(2, 123)
        Me._cancelButton.TabIndex = 6
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.Size = New System.Drawing.Size(80, 30)
        Me._cancelButton.Alignment = System.Drawing.StringAlignment.Center
        Me._cancelButton.BackColor = System.Drawing.Color.Red
        Me._cancelButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._cancelButton.ButtonType = App.Enums.ButtonType.Text
        Me._cancelButton.DisabledImageFileName = Nothing
        Me._cancelButton.FocusedBackColor = System.Drawing.Color.White
        Me._cancelButton.FocusedForeColor = System.Drawing.Color.Red
        Me._cancelButton.ForeColor = System.Drawing.Color.White
        Me._cancelButton.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._cancelButton.ImageTransparentColor = System.Drawing.Color.White
        Me._cancelButton.IsImageTransparent = False
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.NormalImageFileName = Nothing
        Me._cancelButton.PressedImageFileName = Nothing
        Me._cancelButton.SelectedImageFileName = Nothing
        Me._cancelButton.ShowFocusedBorder = True
        Me._cancelButton.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        '_wrapPanel
        '
        Me._wrapPanel.Location = New System.Drawing.Point(0, 0)
        Me._wrapPanel.Size = New System.Drawing.Size(205, 155)
        Me._wrapPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._wrapPanel.BackColor = System.Drawing.Color.White
        Me._wrapPanel.Controls.Add(Me.BtLabel1)
        Me._wrapPanel.Controls.Add(Me._okButton)
        Me._wrapPanel.Controls.Add(Me._cancelButton)
        Me._wrapPanel.Controls.Add(Me._dateLabel)
        Me._wrapPanel.Controls.Add(Me._timeLabel)
        Me._wrapPanel.Controls.Add(Me._minuteTextBox)
        Me._wrapPanel.Controls.Add(Me._hourTextBox)
        Me._wrapPanel.Controls.Add(Me._inputDateBox)
        Me._wrapPanel.Controls.Add(Me._timeSeparatorLabel)
        Me._wrapPanel.Name = "_wrapPanel"
        '
        'DateAndTimeSettingDialog
        '
        Me.ClientSize = New System.Drawing.Size(205, 155)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me._wrapPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DateAndTimeSettingDialog"
        Me._wrapPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _dateLabel As BtLabel
    Friend WithEvents _timeLabel As BtLabel
    Friend WithEvents _inputDateBox As BtInputDateBox
    Friend WithEvents _hourTextBox As BtTextBox
    Friend WithEvents _minuteTextBox As BtTextBox
    Friend WithEvents _timeSeparatorLabel As BtLabel
    Friend WithEvents _okButton As BtButton
    Friend WithEvents _cancelButton As BtButton
    Friend WithEvents BtLabel1 As BtLabel
    Friend WithEvents _wrapPanel As System.Windows.Forms.Panel

End Class
