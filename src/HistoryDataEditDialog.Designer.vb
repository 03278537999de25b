<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HistoryDataEditDialog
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
        Me._labelTitle = New BtLabel()
        Me._dateBox = New BtInputDateBox()
        Me._textBox = New BtTextBox()
        Me._cancelButton = New BtButton()
        Me._okButton = New BtButton()
        Me._labelFieldName = New BtLabel()
        Me._dataStringLabel = New BtLabel()
        Me._fieldStringLabel = New BtLabel()
        Me._wrapPanel = New System.Windows.Forms.Panel()
        Me._wrapPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_labelTitle
        '
        Me._labelTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._labelTitle.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._labelTitle.InitialText = "データ編集"
        Me._labelTitle.Location = New System.Drawing.Point(2, 2)
        Me._labelTitle.Size = New System.Drawing.Size(209, 28)
        Me._labelTitle.TabIndex = 4
        Me._labelTitle.Text = "データ編集"
        Me._labelTitle.Alignment = System.Drawing.StringAlignment.Center
        Me._labelTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me._labelTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._labelTitle.ForeColor = System.Drawing.Color.White
        Me._labelTitle.ImageFileName = Nothing
        Me._labelTitle.Imaging = False
        Me._labelTitle.IsPartOfControl = False
        Me._labelTitle.Name = "_labelTitle"
        Me._labelTitle.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._labelTitle.TabStop = False
        Me._labelTitle.UseNumberGroupSeparator = False
        '
        '_dateBox
        '
        Me._dateBox.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._dateBox.Location = New System.Drawing.Point(5, 120)
        Me._dateBox.Multiline = True
        Me._dateBox.Size = New System.Drawing.Size(202, 35)
        Me._dateBox.TabIndex = 0
        Me._dateBox.Text = "2016-06-15"
        Me._dateBox.Visible = False
        Me._dateBox.WordWrap = False
        Me._dateBox.Alignment = System.Drawing.StringAlignment.Near
        Me._dateBox.AnnoDominiDigit = App.Enums.OcrDateScanAnnoDominiDigit.DoubleOrFourDigits
        Me._dateBox.DateInputType = App.Enums.DateInputType.NumericKeypad
        Me._dateBox.DateNotation = App.Enums.OcrDateScanNotation.DateExistOrNotExist
        Me._dateBox.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._dateBox.FocusedForeColor = System.Drawing.Color.Black
        Me._dateBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._dateBox.IsEditOnF2 = True
        Me._dateBox.IsPartOfControl = False
        Me._dateBox.IsScanSingleDigitMonthAndDay = True
        Me._dateBox.IsShared = False
        Me._dateBox.Name = "_dateBox"
        Me._dateBox.OutputPattern = App.Enums.DatePattern.YYYYMMDD
        Me._dateBox.OutputSeparator = App.Enums.DateSeparator.Hyphen
        Me._dateBox.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._dateBox.SharedParameterKey = Nothing
        '
        '_textBox
        '
        Me._textBox.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._textBox.Location = New System.Drawing.Point(5, 124)
        Me._textBox.MaxLength = 8192
        Me._textBox.Multiline = True
        Me._textBox.Size = New System.Drawing.Size(203, 35)
        Me._textBox.TabIndex = 1
        Me._textBox.Visible = False
        Me._textBox.WordWrap = False
        Me._textBox.Alignment = System.Drawing.StringAlignment.Near
        Me._textBox.DecimalPlaces = 0
        Me._textBox.EnableOcrFormatRegistrationNumbers = False
        Me._textBox.EnableOcrSettingsFile = False
        Me._textBox.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._textBox.FocusedForeColor = System.Drawing.Color.Black
        Me._textBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._textBox.FullDetectionCount = 0
        Me._textBox.InitialText = ""
        Me._textBox.InputMode = App.Enums.InputMode.ScanAndKeyAlphanumeric
        Me._textBox.IsCheckRepdigit = False
        Me._textBox.IsEditOnF2 = True
        Me._textBox.IsEmptyProhibited = False
        Me._textBox.IsPartOfControl = False
        Me._textBox.IsShared = False
        Me._textBox.IsShowOutOfRangeError = False
        Me._textBox.LightingEnabled = True
        Me._textBox.Maximum = New Decimal(New Integer() {2000000, 0, 0, 0})
        Me._textBox.Minimum = New Decimal(New Integer() {2000000, 0, 0, -2147483648})
        Me._textBox.Name = "_textBox"
        Me._textBox.OcrEnableType = App.Enums.OcrEnableType.Disable
        Me._textBox.OcrSettingsFileName = ""
        Me._textBox.PreventDuplicateReading = False
        Me._textBox.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All
        Me._textBox.ScanInverseType = App.Enums.ScanInverseType.NegaPosi
        Me._textBox.ScanMirrorType = App.Enums.ScanMirrorType.UnMirror
        Me._textBox.ScanRangeType = App.Enums.ScanRangeType.First
        Me._textBox.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._textBox.SharedParameterKey = ""
        Me._textBox.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._textBox.TriggerMode = App.Enums.TriggerMode.AutoOff
        '
        '_cancelButton
        '
        Me._cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._cancelButton.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular)
        Me._cancelButton.Location = New System.Drawing.Point(2, 162)
        Me._cancelButton.Size = New System.Drawing.Size(80, 30)
        Me._cancelButton.TabIndex = 2
        Me._cancelButton.Text = "キャンセル"
        Me._cancelButton.Alignment = System.Drawing.StringAlignment.Center
        Me._cancelButton.BackColor = System.Drawing.Color.Red
        Me._cancelButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        '_okButton
        '
        Me._okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._okButton.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular)
        Me._okButton.Location = New System.Drawing.Point(131, 162)
        Me._okButton.Size = New System.Drawing.Size(80, 30)
        Me._okButton.TabIndex = 3
        Me._okButton.Text = "OK"
        Me._okButton.Alignment = System.Drawing.StringAlignment.Center
        Me._okButton.BackColor = System.Drawing.Color.Gold
        Me._okButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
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
        '_labelFieldName
        '
        Me._labelFieldName.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._labelFieldName.InitialText = ""
        Me._labelFieldName.Location = New System.Drawing.Point(5, 61)
        Me._labelFieldName.Size = New System.Drawing.Size(197, 25)
        Me._labelFieldName.TabIndex = 2
        Me._labelFieldName.Alignment = System.Drawing.StringAlignment.Near
        Me._labelFieldName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._labelFieldName.ImageFileName = Nothing
        Me._labelFieldName.Imaging = False
        Me._labelFieldName.IsPartOfControl = False
        Me._labelFieldName.Name = "_labelFieldName"
        Me._labelFieldName.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._labelFieldName.TabStop = False
        Me._labelFieldName.UseNumberGroupSeparator = False
        '
        '_dataStringLabel
        '
        Me._dataStringLabel.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._dataStringLabel.InitialText = "データ"
        Me._dataStringLabel.Location = New System.Drawing.Point(5, 93)
        Me._dataStringLabel.Size = New System.Drawing.Size(100, 22)
        Me._dataStringLabel.TabIndex = 1
        Me._dataStringLabel.Text = "データ"
        Me._dataStringLabel.Alignment = System.Drawing.StringAlignment.Near
        Me._dataStringLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._dataStringLabel.ImageFileName = Nothing
        Me._dataStringLabel.Imaging = False
        Me._dataStringLabel.IsPartOfControl = False
        Me._dataStringLabel.Name = "_dataStringLabel"
        Me._dataStringLabel.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._dataStringLabel.TabStop = False
        Me._dataStringLabel.UseNumberGroupSeparator = False
        '
        '_fieldStringLabel
        '
        Me._fieldStringLabel.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._fieldStringLabel.InitialText = "フィールド"
        Me._fieldStringLabel.Location = New System.Drawing.Point(5, 34)
        Me._fieldStringLabel.Size = New System.Drawing.Size(100, 22)
        Me._fieldStringLabel.TabIndex = 0
        Me._fieldStringLabel.Text = "フィールド"
        Me._fieldStringLabel.Alignment = System.Drawing.StringAlignment.Near
        Me._fieldStringLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._fieldStringLabel.ImageFileName = Nothing
        Me._fieldStringLabel.Imaging = False
        Me._fieldStringLabel.IsPartOfControl = False
        Me._fieldStringLabel.Name = "_fieldStringLabel"
        Me._fieldStringLabel.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._fieldStringLabel.TabStop = False
        Me._fieldStringLabel.UseNumberGroupSeparator = False
        '
        '_wrapPanel
        '
        Me._wrapPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._wrapPanel.Location = New System.Drawing.Point(0, 0)
        Me._wrapPanel.Size = New System.Drawing.Size(213, 194)
        Me._wrapPanel.BackColor = System.Drawing.Color.White
        Me._wrapPanel.Controls.Add(Me._labelTitle)
        Me._wrapPanel.Controls.Add(Me._textBox)
        Me._wrapPanel.Controls.Add(Me._cancelButton)
        Me._wrapPanel.Controls.Add(Me._okButton)
        Me._wrapPanel.Controls.Add(Me._labelFieldName)
        Me._wrapPanel.Controls.Add(Me._fieldStringLabel)
        Me._wrapPanel.Controls.Add(Me._dataStringLabel)
        Me._wrapPanel.Controls.Add(Me._dateBox)
        Me._wrapPanel.Name = "_wrapPanel"
        '
        'HistoryDataEditDialog
        '
        Me.ClientSize = New System.Drawing.Size(213, 194)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me._wrapPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HistoryDataEditDialog"
        Me._wrapPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _fieldStringLabel As BtLabel
    Friend WithEvents _dataStringLabel As BtLabel
    Friend WithEvents _labelFieldName As BtLabel
    Friend WithEvents _okButton As BtButton
    Friend WithEvents _cancelButton As BtButton
    Friend WithEvents _textBox As BtTextBox
    Friend WithEvents _dateBox As BtInputDateBox
    Friend WithEvents _labelTitle As BtLabel
    Friend WithEvents _wrapPanel As System.Windows.Forms.Panel
End Class
