<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtEnvironmentSettingsForm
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
        Me._btLabelTitle = New BtLabel
        Me._btLabelBacklight = New BtLabel
        Me._btLabelScanningSound = New BtLabel
        Me._btLabelKeyTouchSound = New BtLabel
        Me.BtDropDownBoxBacklight = New BtDropDownBox
        Me.BtDropDownBoxScanningSound = New BtDropDownBox
        Me.BtDropDownBoxKeyTouchSound = New BtDropDownBox
        Me._btButtonDateTimeSetting = New BtButton
        Me._btButtonOK = New BtButton
        Me._btButtonCancel = New BtButton
        Me._adjustButtonPanel = New System.Windows.Forms.Panel
        Me._btTextBoxBackLighttime = New BtTextBox
        Me._btLabelBackLighttimeUnit = New BtLabel
        Me._btLabelAutoPowerOffTimeUnit = New BtLabel
        Me._btTextBoxAutoPowerOffTime = New BtTextBox
        Me._btLabelAutoPowerOffTime = New BtLabel
        Me._wrapPanel = New System.Windows.Forms.Panel
        Me._adjustButtonPanel.SuspendLayout()
        Me._wrapPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_btLabelTitle
        '
        Me._btLabelTitle.Text = "環境設定"
        Me._btLabelTitle.Location = New System.Drawing.Point(0, 0)
        Me._btLabelTitle.TabIndex = 0
        Me._btLabelTitle.Size = New System.Drawing.Size(240, 35)
        Me._btLabelTitle.InitialText = "環境設定"
        Me._btLabelTitle.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular)
        Me._btLabelTitle.Alignment = System.Drawing.StringAlignment.Center
        Me._btLabelTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me._btLabelTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._btLabelTitle.ForeColor = System.Drawing.Color.White
        Me._btLabelTitle.ImageFileName = Nothing
        Me._btLabelTitle.Imaging = False
        Me._btLabelTitle.IsPartOfControl = False
        Me._btLabelTitle.Name = "_btLabelTitle"
        Me._btLabelTitle.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btLabelTitle.TabStop = False
        Me._btLabelTitle.UseNumberGroupSeparator = False
        '
        '_btLabelBacklight
        '
        Me._btLabelBacklight.Text = "バックライト"
        Me._btLabelBacklight.Location = New System.Drawing.Point(2, 41)
        Me._btLabelBacklight.Size = New System.Drawing.Size(108, 30)
        Me._btLabelBacklight.TabIndex = 1
        Me._btLabelBacklight.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._btLabelBacklight.InitialText = "バックライト"
        Me._btLabelBacklight.Alignment = System.Drawing.StringAlignment.Near
        Me._btLabelBacklight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._btLabelBacklight.ImageFileName = Nothing
        Me._btLabelBacklight.Imaging = False
        Me._btLabelBacklight.IsPartOfControl = False
        Me._btLabelBacklight.Name = "_btLabelBacklight"
        Me._btLabelBacklight.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btLabelBacklight.TabStop = False
        Me._btLabelBacklight.UseNumberGroupSeparator = False
        '
        '_btLabelScanningSound
        '
        Me._btLabelScanningSound.Text = "読取音"
        Me._btLabelScanningSound.TabIndex = 9
        Me._btLabelScanningSound.Location = New System.Drawing.Point(2, 151)
        Me._btLabelScanningSound.Size = New System.Drawing.Size(108, 29)
        Me._btLabelScanningSound.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._btLabelScanningSound.InitialText = "読取音"
        Me._btLabelScanningSound.Alignment = System.Drawing.StringAlignment.Near
        Me._btLabelScanningSound.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._btLabelScanningSound.ImageFileName = Nothing
        Me._btLabelScanningSound.Imaging = False
        Me._btLabelScanningSound.IsPartOfControl = False
        Me._btLabelScanningSound.Name = "_btLabelScanningSound"
        Me._btLabelScanningSound.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btLabelScanningSound.TabStop = False
        Me._btLabelScanningSound.UseNumberGroupSeparator = False
        '
        '_btLabelKeyTouchSound
        '
        Me._btLabelKeyTouchSound.Text = "操作音"
        Me._btLabelKeyTouchSound.InitialText = "操作音"
        Me._btLabelKeyTouchSound.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._btLabelKeyTouchSound.TabIndex = 14
        Me._btLabelKeyTouchSound.Location = New System.Drawing.Point(2, 185)
        Me._btLabelKeyTouchSound.Size = New System.Drawing.Size(108, 30)
        Me._btLabelKeyTouchSound.Alignment = System.Drawing.StringAlignment.Near
        Me._btLabelKeyTouchSound.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._btLabelKeyTouchSound.ImageFileName = Nothing
        Me._btLabelKeyTouchSound.Imaging = False
        Me._btLabelKeyTouchSound.IsPartOfControl = False
        Me._btLabelKeyTouchSound.Name = "_btLabelKeyTouchSound"
        Me._btLabelKeyTouchSound.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btLabelKeyTouchSound.TabStop = False
        Me._btLabelKeyTouchSound.UseNumberGroupSeparator = False
        '
        'BtDropDownBoxBacklight
        '
        Me.BtDropDownBoxBacklight.TabIndex = 2
        Me.BtDropDownBoxBacklight.Size = New System.Drawing.Size(125, 28)
        Me.BtDropDownBoxBacklight.Location = New System.Drawing.Point(110, 41)
        Me.BtDropDownBoxBacklight.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me.BtDropDownBoxBacklight.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BtDropDownBoxBacklight.FocusedForeColor = System.Drawing.Color.Black
        Me.BtDropDownBoxBacklight.ForeColor = System.Drawing.Color.Black
        Me.BtDropDownBoxBacklight.InitialValueIndex = 1
        Me.BtDropDownBoxBacklight.IsPartOfControl = False
        Me.BtDropDownBoxBacklight.IsShared = False
        Me.BtDropDownBoxBacklight.MasterFileName = ""
        Me.BtDropDownBoxBacklight.Name = "BtDropDownBoxBacklight"
        Me.BtDropDownBoxBacklight.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtDropDownBoxBacklight.SharedParameterKey = ""
        Me.BtDropDownBoxBacklight.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        'BtDropDownBoxScanningSound
        '
        Me.BtDropDownBoxScanningSound.Size = New System.Drawing.Size(125, 28)
        Me.BtDropDownBoxScanningSound.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me.BtDropDownBoxScanningSound.TabIndex = 11
        Me.BtDropDownBoxScanningSound.Location = New System.Drawing.Point(110, 153)
        Me.BtDropDownBoxScanningSound.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BtDropDownBoxScanningSound.FocusedForeColor = System.Drawing.Color.Black
        Me.BtDropDownBoxScanningSound.ForeColor = System.Drawing.Color.Black
        Me.BtDropDownBoxScanningSound.InitialValueIndex = 1
        Me.BtDropDownBoxScanningSound.IsPartOfControl = False
        Me.BtDropDownBoxScanningSound.IsShared = False
        Me.BtDropDownBoxScanningSound.MasterFileName = ""
        Me.BtDropDownBoxScanningSound.Name = "BtDropDownBoxScanningSound"
        Me.BtDropDownBoxScanningSound.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtDropDownBoxScanningSound.SharedParameterKey = ""
        Me.BtDropDownBoxScanningSound.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        'BtDropDownBoxKeyTouchSound
        '
        Me.BtDropDownBoxKeyTouchSound.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me.BtDropDownBoxKeyTouchSound.TabIndex = 15
        Me.BtDropDownBoxKeyTouchSound.Location = New System.Drawing.Point(110, 186)
        Me.BtDropDownBoxKeyTouchSound.Size = New System.Drawing.Size(125, 28)
        Me.BtDropDownBoxKeyTouchSound.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BtDropDownBoxKeyTouchSound.FocusedForeColor = System.Drawing.Color.Black
        Me.BtDropDownBoxKeyTouchSound.ForeColor = System.Drawing.Color.Black
        Me.BtDropDownBoxKeyTouchSound.InitialValueIndex = 1
        Me.BtDropDownBoxKeyTouchSound.IsPartOfControl = False
        Me.BtDropDownBoxKeyTouchSound.IsShared = False
        Me.BtDropDownBoxKeyTouchSound.MasterFileName = ""
        Me.BtDropDownBoxKeyTouchSound.Name = "BtDropDownBoxKeyTouchSound"
        Me.BtDropDownBoxKeyTouchSound.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtDropDownBoxKeyTouchSound.SharedParameterKey = ""
        Me.BtDropDownBoxKeyTouchSound.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        '_btButtonDateTimeSetting
        '
        Me._btButtonDateTimeSetting.TabIndex = 16
        Me._btButtonDateTimeSetting.Size = New System.Drawing.Size(220, 35)
        Me._btButtonDateTimeSetting.Location = New System.Drawing.Point(10, 221)
        Me._btButtonDateTimeSetting.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular)
        Me._btButtonDateTimeSetting.Text = "システム日時設定"
        Me._btButtonDateTimeSetting.Alignment = System.Drawing.StringAlignment.Center
        Me._btButtonDateTimeSetting.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._btButtonDateTimeSetting.ButtonType = App.Enums.ButtonType.Text
        Me._btButtonDateTimeSetting.DisabledImageFileName = Nothing
        Me._btButtonDateTimeSetting.FocusedBackColor = System.Drawing.Color.White
        Me._btButtonDateTimeSetting.FocusedForeColor = System.Drawing.Color.Black
        Me._btButtonDateTimeSetting.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._btButtonDateTimeSetting.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._btButtonDateTimeSetting.IsImageTransparent = False
        Me._btButtonDateTimeSetting.Name = "_btButtonDateTimeSetting"
        Me._btButtonDateTimeSetting.NormalImageFileName = Nothing
        Me._btButtonDateTimeSetting.PressedImageFileName = Nothing
        Me._btButtonDateTimeSetting.SelectedImageFileName = Nothing
        Me._btButtonDateTimeSetting.ShowFocusedBorder = True
        Me._btButtonDateTimeSetting.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        '_btButtonOK
        '
        Me._btButtonOK.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular)
        Me._btButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._btButtonOK.Text = "OK"
        Me._btButtonOK.TabIndex = 1
        Me._btButtonOK.Location = New System.Drawing.Point(160, 5)
        Me._btButtonOK.Size = New System.Drawing.Size(80, 30)
        Me._btButtonOK.Alignment = System.Drawing.StringAlignment.Center
        Me._btButtonOK.BackColor = System.Drawing.Color.Gold
        Me._btButtonOK.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._btButtonOK.ButtonType = App.Enums.ButtonType.Text
        Me._btButtonOK.DisabledImageFileName = Nothing
        Me._btButtonOK.FocusedBackColor = System.Drawing.Color.White
        Me._btButtonOK.FocusedForeColor = System.Drawing.Color.Gold
        Me._btButtonOK.ForeColor = System.Drawing.Color.White
        Me._btButtonOK.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._btButtonOK.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._btButtonOK.IsImageTransparent = False
        Me._btButtonOK.Name = "_btButtonOK"
        Me._btButtonOK.NormalImageFileName = Nothing
        Me._btButtonOK.PressedImageFileName = Nothing
        Me._btButtonOK.SelectedImageFileName = Nothing
        Me._btButtonOK.ShowFocusedBorder = True
        Me._btButtonOK.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        '_btButtonCancel
        '
        Me._btButtonCancel.Location = New System.Drawing.Point(0, 5)
        Me._btButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._btButtonCancel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular)
        Me._btButtonCancel.Size = New System.Drawing.Size(80, 30)
        Me._btButtonCancel.TabIndex = 0
        Me._btButtonCancel.Text = "キャンセル"
        Me._btButtonCancel.Alignment = System.Drawing.StringAlignment.Center
        Me._btButtonCancel.BackColor = System.Drawing.Color.Red
        Me._btButtonCancel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._btButtonCancel.ButtonType = App.Enums.ButtonType.Text
        Me._btButtonCancel.DisabledImageFileName = Nothing
        Me._btButtonCancel.FocusedBackColor = System.Drawing.Color.White
        Me._btButtonCancel.FocusedForeColor = System.Drawing.Color.Red
        Me._btButtonCancel.ForeColor = System.Drawing.Color.White
        Me._btButtonCancel.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._btButtonCancel.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._btButtonCancel.IsImageTransparent = False
        Me._btButtonCancel.Name = "_btButtonCancel"
        Me._btButtonCancel.NormalImageFileName = Nothing
        Me._btButtonCancel.PressedImageFileName = Nothing
        Me._btButtonCancel.SelectedImageFileName = Nothing
        Me._btButtonCancel.ShowFocusedBorder = True
        Me._btButtonCancel.StorageDestination = App.Enums.StorageDestination.Drive1
        '
        '_adjustButtonPanel
        '
        Me._adjustButtonPanel.Size = New System.Drawing.Size(240, 37)
        Me._adjustButtonPanel.Location = New System.Drawing.Point(0, 283)
        Me._adjustButtonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._adjustButtonPanel.BackColor = System.Drawing.Color.White
        Me._adjustButtonPanel.Controls.Add(Me._btButtonOK)
        Me._adjustButtonPanel.Controls.Add(Me._btButtonCancel)
        Me._adjustButtonPanel.Name = "_adjustButtonPanel"
        '
        '_btTextBoxBackLighttime
        '
        Me._btTextBoxBackLighttime.Location = New System.Drawing.Point(110, 73)
        Me._btTextBoxBackLighttime.TabIndex = 4
        Me._btTextBoxBackLighttime.MaxLength = 10
        Me._btTextBoxBackLighttime.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._btTextBoxBackLighttime.Multiline = True
        Me._btTextBoxBackLighttime.Size = New System.Drawing.Size(70, 34)
        Me._btTextBoxBackLighttime.WordWrap = False
        Me._btTextBoxBackLighttime.Alignment = System.Drawing.StringAlignment.Near
        Me._btTextBoxBackLighttime.DecimalPlaces = 0
        Me._btTextBoxBackLighttime.EnableOcrFormatRegistrationNumbers = False
        Me._btTextBoxBackLighttime.EnableOcrSettingsFile = False
        Me._btTextBoxBackLighttime.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._btTextBoxBackLighttime.FocusedForeColor = System.Drawing.Color.Black
        Me._btTextBoxBackLighttime.FullDetectionCount = 0
        Me._btTextBoxBackLighttime.InitialText = ""
        Me._btTextBoxBackLighttime.InputMode = App.Enums.InputMode.KeyNumeric
        Me._btTextBoxBackLighttime.IsCheckRepdigit = False
        Me._btTextBoxBackLighttime.IsEditOnF2 = False
        Me._btTextBoxBackLighttime.IsEmptyProhibited = True
        Me._btTextBoxBackLighttime.IsPartOfControl = False
        Me._btTextBoxBackLighttime.IsShared = False
        Me._btTextBoxBackLighttime.IsShowOutOfRangeError = True
        Me._btTextBoxBackLighttime.LightingEnabled = True
        Me._btTextBoxBackLighttime.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me._btTextBoxBackLighttime.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me._btTextBoxBackLighttime.Name = "_btTextBoxBackLighttime"
        Me._btTextBoxBackLighttime.OcrEnableType = App.Enums.OcrEnableType.BothOcrAndCode
        Me._btTextBoxBackLighttime.OcrSettingsFileName = ""
        Me._btTextBoxBackLighttime.PreventDuplicateReading = False
        Me._btTextBoxBackLighttime.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All
        Me._btTextBoxBackLighttime.ScanInverseType = App.Enums.ScanInverseType.NegaPosi
        Me._btTextBoxBackLighttime.ScanMirrorType = App.Enums.ScanMirrorType.UnMirror
        Me._btTextBoxBackLighttime.ScanRangeType = App.Enums.ScanRangeType.First
        Me._btTextBoxBackLighttime.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._btTextBoxBackLighttime.SharedParameterKey = ""
        Me._btTextBoxBackLighttime.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btTextBoxBackLighttime.TriggerMode = App.Enums.TriggerMode.AutoOff
        '
        '_btLabelBackLighttimeUnit
        '
        Me._btLabelBackLighttimeUnit.TabIndex = 5
        Me._btLabelBackLighttimeUnit.Location = New System.Drawing.Point(181, 84)
        Me._btLabelBackLighttimeUnit.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._btLabelBackLighttimeUnit.Text = "(秒)"
        Me._btLabelBackLighttimeUnit.Size = New System.Drawing.Size(46, 25)
        Me._btLabelBackLighttimeUnit.InitialText = "(秒)"
        Me._btLabelBackLighttimeUnit.Alignment = System.Drawing.StringAlignment.Near
        Me._btLabelBackLighttimeUnit.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._btLabelBackLighttimeUnit.ImageFileName = Nothing
        Me._btLabelBackLighttimeUnit.Imaging = False
        Me._btLabelBackLighttimeUnit.IsPartOfControl = False
        Me._btLabelBackLighttimeUnit.Name = "_btLabelBackLighttimeUnit"
        Me._btLabelBackLighttimeUnit.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btLabelBackLighttimeUnit.TabStop = False
        Me._btLabelBackLighttimeUnit.UseNumberGroupSeparator = False
        '
        '_btLabelAutoPowerOffTimeUnit
        '
        Me._btLabelAutoPowerOffTimeUnit.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._btLabelAutoPowerOffTimeUnit.Text = "(分)"
        Me._btLabelAutoPowerOffTimeUnit.InitialText = "(分)"
        Me._btLabelAutoPowerOffTimeUnit.TabIndex = 8
        Me._btLabelAutoPowerOffTimeUnit.Location = New System.Drawing.Point(181, 123)
        Me._btLabelAutoPowerOffTimeUnit.Size = New System.Drawing.Size(46, 25)
        Me._btLabelAutoPowerOffTimeUnit.Alignment = System.Drawing.StringAlignment.Near
        Me._btLabelAutoPowerOffTimeUnit.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._btLabelAutoPowerOffTimeUnit.ImageFileName = Nothing
        Me._btLabelAutoPowerOffTimeUnit.Imaging = False
        Me._btLabelAutoPowerOffTimeUnit.IsPartOfControl = False
        Me._btLabelAutoPowerOffTimeUnit.Name = "_btLabelAutoPowerOffTimeUnit"
        Me._btLabelAutoPowerOffTimeUnit.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btLabelAutoPowerOffTimeUnit.TabStop = False
        Me._btLabelAutoPowerOffTimeUnit.UseNumberGroupSeparator = False
        '
        '_btTextBoxAutoPowerOffTime
        '
        Me._btTextBoxAutoPowerOffTime.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Regular)
        Me._btTextBoxAutoPowerOffTime.Multiline = True
        Me._btTextBoxAutoPowerOffTime.Size = New System.Drawing.Size(70, 34)
        Me._btTextBoxAutoPowerOffTime.WordWrap = False
        Me._btTextBoxAutoPowerOffTime.TabIndex = 7
        Me._btTextBoxAutoPowerOffTime.Location = New System.Drawing.Point(110, 113)
        Me._btTextBoxAutoPowerOffTime.MaxLength = 10
        Me._btTextBoxAutoPowerOffTime.Alignment = System.Drawing.StringAlignment.Near
        Me._btTextBoxAutoPowerOffTime.DecimalPlaces = 0
        Me._btTextBoxAutoPowerOffTime.EnableOcrFormatRegistrationNumbers = False
        Me._btTextBoxAutoPowerOffTime.EnableOcrSettingsFile = False
        Me._btTextBoxAutoPowerOffTime.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._btTextBoxAutoPowerOffTime.FocusedForeColor = System.Drawing.Color.Black
        Me._btTextBoxAutoPowerOffTime.FullDetectionCount = 0
        Me._btTextBoxAutoPowerOffTime.InitialText = ""
        Me._btTextBoxAutoPowerOffTime.InputMode = App.Enums.InputMode.KeyNumeric
        Me._btTextBoxAutoPowerOffTime.IsCheckRepdigit = False
        Me._btTextBoxAutoPowerOffTime.IsEditOnF2 = False
        Me._btTextBoxAutoPowerOffTime.IsEmptyProhibited = True
        Me._btTextBoxAutoPowerOffTime.IsPartOfControl = False
        Me._btTextBoxAutoPowerOffTime.IsShared = False
        Me._btTextBoxAutoPowerOffTime.IsShowOutOfRangeError = True
        Me._btTextBoxAutoPowerOffTime.LightingEnabled = True
        Me._btTextBoxAutoPowerOffTime.Maximum = New Decimal(New Integer() {SECONDS_PER_MINUTE, 0, 0, 0})
        Me._btTextBoxAutoPowerOffTime.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me._btTextBoxAutoPowerOffTime.Name = "_btTextBoxAutoPowerOffTime"
        Me._btTextBoxAutoPowerOffTime.OcrEnableType = App.Enums.OcrEnableType.BothOcrAndCode
        Me._btTextBoxAutoPowerOffTime.OcrSettingsFileName = ""
        Me._btTextBoxAutoPowerOffTime.PreventDuplicateReading = False
        Me._btTextBoxAutoPowerOffTime.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All
        Me._btTextBoxAutoPowerOffTime.ScanInverseType = App.Enums.ScanInverseType.NegaPosi
        Me._btTextBoxAutoPowerOffTime.ScanMirrorType = App.Enums.ScanMirrorType.UnMirror
        Me._btTextBoxAutoPowerOffTime.ScanRangeType = App.Enums.ScanRangeType.First
        Me._btTextBoxAutoPowerOffTime.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._btTextBoxAutoPowerOffTime.SharedParameterKey = ""
        Me._btTextBoxAutoPowerOffTime.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btTextBoxAutoPowerOffTime.TriggerMode = App.Enums.TriggerMode.AutoOff
        '
        '_btLabelAutoPowerOffTime
        '
        Me._btLabelAutoPowerOffTime.Text = "オートオフ"
        Me._btLabelAutoPowerOffTime.Size = New System.Drawing.Size(108, 31)
        Me._btLabelAutoPowerOffTime.TabIndex = 6
        Me._btLabelAutoPowerOffTimeUnit.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._btLabelAutoPowerOffTime.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me._btLabelAutoPowerOffTimeUnit.Text = "(分)"
        Me._btLabelAutoPowerOffTimeUnit.InitialText = "(分)"
        Me._btLabelAutoPowerOffTime.InitialText = "オートオフ"
        Me._btLabelAutoPowerOffTimeUnit.TabIndex = 8
        Me._btLabelAutoPowerOffTimeUnit.Location = New System.Drawing.Point(181, 123)
        Me._btLabelAutoPowerOffTimeUnit.Size = New System.Drawing.Size(46, 25)
        Me._btLabelAutoPowerOffTime.Location = New System.Drawing.Point(2, 113)
        Me._btLabelAutoPowerOffTime.Alignment = System.Drawing.StringAlignment.Near
        Me._btLabelAutoPowerOffTime.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._btLabelAutoPowerOffTime.ImageFileName = Nothing
        Me._btLabelAutoPowerOffTime.Imaging = False
        Me._btLabelAutoPowerOffTime.IsPartOfControl = False
        Me._btLabelAutoPowerOffTime.Name = "_btLabelAutoPowerOffTime"
        Me._btLabelAutoPowerOffTime.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._btLabelAutoPowerOffTime.TabStop = False
        Me._btLabelAutoPowerOffTime.UseNumberGroupSeparator = False
        '
        '_wrapPanel
        '
        Me._wrapPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._wrapPanel.Size = New System.Drawing.Size(240, 283)
        Me._wrapPanel.Location = New System.Drawing.Point(0, 0)
        Me._wrapPanel.BackColor = System.Drawing.Color.White
        Me._wrapPanel.Controls.Add(Me._btTextBoxAutoPowerOffTime)
        Me._wrapPanel.Controls.Add(Me._btTextBoxBackLighttime)
        Me._wrapPanel.Controls.Add(Me._btLabelAutoPowerOffTime)
        Me._wrapPanel.Controls.Add(Me._btLabelBackLighttimeUnit)
        Me._wrapPanel.Controls.Add(Me._btLabelAutoPowerOffTimeUnit)
        Me._wrapPanel.Controls.Add(Me._btButtonDateTimeSetting)
        Me._wrapPanel.Controls.Add(Me.BtDropDownBoxKeyTouchSound)
        Me._wrapPanel.Controls.Add(Me.BtDropDownBoxScanningSound)
        Me._wrapPanel.Controls.Add(Me.BtDropDownBoxBacklight)
        Me._wrapPanel.Controls.Add(Me._btLabelKeyTouchSound)
        Me._wrapPanel.Controls.Add(Me._btLabelScanningSound)
        Me._wrapPanel.Controls.Add(Me._btLabelBacklight)
        Me._wrapPanel.Controls.Add(Me._btLabelTitle)
        Me._wrapPanel.Name = "_wrapPanel"
        '
        'BtEnvironmentSettingsForm
        '
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.Text = "BtEnvironmentSettingsForm"
        Me.Location = New System.Drawing.Point(-1, -1)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me._wrapPanel)
        Me.Controls.Add(Me._adjustButtonPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "BtEnvironmentSettingsForm"
        Me._adjustButtonPanel.ResumeLayout(False)
        Me._wrapPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _btLabelTitle As BtLabel
    Friend WithEvents _btLabelBacklight As BtLabel
    Friend WithEvents _btLabelScanningSound As BtLabel
    Friend WithEvents _btLabelKeyTouchSound As BtLabel
    Friend WithEvents BtDropDownBoxBacklight As BtDropDownBox
    Friend WithEvents BtDropDownBoxScanningSound As BtDropDownBox
    Friend WithEvents BtDropDownBoxKeyTouchSound As BtDropDownBox
    Friend WithEvents _btButtonDateTimeSetting As BtButton
    Friend WithEvents _btButtonOK As BtButton
    Friend WithEvents _btButtonCancel As BtButton
    Friend WithEvents _adjustButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents _btTextBoxBackLighttime As BtTextBox
    Friend WithEvents _btLabelBackLighttimeUnit As BtLabel
    Friend WithEvents _btLabelAutoPowerOffTimeUnit As BtLabel
    Friend WithEvents _btTextBoxAutoPowerOffTime As BtTextBox
    Friend WithEvents _btLabelAutoPowerOffTime As BtLabel
    Friend WithEvents _wrapPanel As System.Windows.Forms.Panel
End Class
