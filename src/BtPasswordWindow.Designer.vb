<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtPasswordWindow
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
        Me._labelPassword = New BtLabel()
        Me._textBoxInput = New BtTextBox()
        Me._labelTitle = New BtLabel()
        Me._wrapPanel = New System.Windows.Forms.Panel()
        Me._wrapPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_labelPassword
        '
        Me._labelPassword.TabIndex = 1
        Me._labelPassword.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._labelPassword.Text = "パスワード"
        Me._labelPassword.Size = New System.Drawing.Size(83, 37)
        Me._labelPassword.InitialText = "パスワード"
        Me._labelPassword.Location = New System.Drawing.Point(2, 154)
        Me._labelPassword.Alignment = System.Drawing.StringAlignment.Near
        Me._labelPassword.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._labelPassword.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me._labelPassword.ImageFileName = Nothing
        Me._labelPassword.Imaging = False
        Me._labelPassword.IsPartOfControl = False
        Me._labelPassword.Name = "_labelPassword"
        Me._labelPassword.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._labelPassword.TabStop = False
        Me._labelPassword.UseNumberGroupSeparator = False
        '
        '_textBoxInput
        '
        Me._textBoxInput.Font = New System.Drawing.Font("ＭＳ ゴシック", 16.0!, System.Drawing.FontStyle.Regular)
        Me._textBoxInput.Multiline = True
        Me._textBoxInput.TabIndex = 2
        Me._textBoxInput.Location = New System.Drawing.Point(84, 155)
        Me._textBoxInput.WordWrap = False
        Me._textBoxInput.Size = New System.Drawing.Size(154, 34)
        Me._textBoxInput.MaxLength = 8192
        Me._textBoxInput.Alignment = System.Drawing.StringAlignment.Near
        Me._textBoxInput.DecimalPlaces = 0
        Me._textBoxInput.EnableOcrFormatRegistrationNumbers = False
        Me._textBoxInput.EnableOcrSettingsFile = False
        Me._textBoxInput.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me._textBoxInput.FocusedForeColor = System.Drawing.Color.Black
        Me._textBoxInput.FullDetectionCount = 0
        Me._textBoxInput.InitialText = ""
        Me._textBoxInput.InputMode = App.Enums.InputMode.ScanAndKeyAlphanumeric
        Me._textBoxInput.IsCheckRepdigit = False
        Me._textBoxInput.IsEditOnF2 = False
        Me._textBoxInput.IsEmptyProhibited = True
        Me._textBoxInput.IsPartOfControl = False
        Me._textBoxInput.IsShared = False
        Me._textBoxInput.IsShowOutOfRangeError = False
        Me._textBoxInput.LightingEnabled = True
        Me._textBoxInput.Maximum = New Decimal(New Integer() {2000000, 0, 0, 0})
        Me._textBoxInput.Minimum = New Decimal(New Integer() {2000000, 0, 0, -2147483648})
        Me._textBoxInput.Name = "_textBoxInput"
        Me._textBoxInput.OcrEnableType = App.Enums.OcrEnableType.BothOcrAndCode
        Me._textBoxInput.OcrSettingsFileName = ""
        Me._textBoxInput.PreventDuplicateReading = False
        Me._textBoxInput.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All
        Me._textBoxInput.ScanInverseType = App.Enums.ScanInverseType.NegaPosi
        Me._textBoxInput.ScanMirrorType = App.Enums.ScanMirrorType.UnMirror
        Me._textBoxInput.ScanRangeType = App.Enums.ScanRangeType.First
        Me._textBoxInput.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me._textBoxInput.SharedParameterKey = ""
        Me._textBoxInput.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._textBoxInput.TriggerMode = App.Enums.TriggerMode.AutoOff
        '
        '_labelTitle
        '
        Me._labelTitle.Size = New System.Drawing.Size(240, 35)
        Me._labelTitle.Font = New System.Drawing.Font("MS UI Gothic", 18.0!, System.Drawing.FontStyle.Regular)
        Me._labelTitle.InitialText = "パスワード入力"
        Me._labelTitle.TabIndex = 3
        Me._labelTitle.Text = "パスワード入力"
        Me._labelTitle.Location = New System.Drawing.Point(0, 0)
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
        '_wrapPanel
        '
        Me._wrapPanel.Location = New System.Drawing.Point(0, 0)
        Me._wrapPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._wrapPanel.Size = New System.Drawing.Size(240, 320)
        Me._wrapPanel.BackColor = System.Drawing.Color.White
        Me._wrapPanel.Controls.Add(Me._textBoxInput)
        Me._wrapPanel.Controls.Add(Me._labelTitle)
        Me._wrapPanel.Controls.Add(Me._labelPassword)
        Me._wrapPanel.Name = "_wrapPanel"
        '
        'BtPasswordWindow
        '
        Me.Location = New System.Drawing.Point(-1, -1)
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me._wrapPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "BtPasswordWindow"
        Me._wrapPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _labelPassword As BtLabel
    Friend WithEvents _labelTitle As BtLabel
    Friend WithEvents _textBoxInput As BtTextBox
    Friend WithEvents _wrapPanel As System.Windows.Forms.Panel
End Class
