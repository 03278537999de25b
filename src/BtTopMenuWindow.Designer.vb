<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtTopMenuWindow
    Inherits BtScreen

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.BtLabel_Version = New BtLabel()
        Me.BtSystemParameter_Version = New BtSystemParameterLabel()
        Me.BtExecuteApplicationButton_1 = New BtExecuteApplicationButton()
        Me.BtLabel_Title = New BtLabel()
        Me.BtMenuItem_Configuration = New BtButton()
        Me.BtButton_Exit = New BtButton()
        Me.SuspendLayout()
        '
        'BtLabel_Version
        '
        Me.BtLabel_Version.UseNumberGroupSeparator = False
        Me.BtLabel_Version.IsShared = False
        Me.BtLabel_Version.SharedParameterKey = ""
        Me.BtLabel_Version.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtLabel_Version.ForeColor = System.Drawing.Color.Black
        Me.BtLabel_Version.BackColor = System.Drawing.Color.White
        Me.BtLabel_Version.Name = "BtLabel_Version"
        Me.BtLabel_Version.Location = New System.Drawing.Point(125, 295)
        Me.BtLabel_Version.Size = New System.Drawing.Size(45, 25)
        Me.BtLabel_Version.InitialText = "ver."
        Me.BtLabel_Version.Alignment = System.Drawing.StringAlignment.Far
        Me.BtLabel_Version.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtLabel_Version.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 12.0!, System.Drawing.FontStyle.Regular)
        Me.BtLabel_Version.TabIndex = 4
        '
        'BtSystemParameter_Version
        '
        Me.BtSystemParameter_Version.SystemParameterType = App.Enums.SystemParameterType.ApplicationVersion
        Me.BtSystemParameter_Version.ForeColor = System.Drawing.Color.Black
        Me.BtSystemParameter_Version.BackColor = System.Drawing.Color.White
        Me.BtSystemParameter_Version.Name = "BtSystemParameter_Version"
        Me.BtSystemParameter_Version.Location = New System.Drawing.Point(170, 295)
        Me.BtSystemParameter_Version.Size = New System.Drawing.Size(65, 25)
        Me.BtSystemParameter_Version.Alignment = System.Drawing.StringAlignment.Far
        Me.BtSystemParameter_Version.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtSystemParameter_Version.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 12.0!, System.Drawing.FontStyle.Regular)
        Me.BtSystemParameter_Version.TabIndex = 5
        '
        'BtExecuteApplicationButton_1
        '
        Me.BtExecuteApplicationButton_1.ApplicationFileName = "BtTopMenuWindow_BtExecuteApplicationButton_1.sb3"
        Me.BtExecuteApplicationButton_1.ApplicationStorageDestination = App.Enums.StorageDestination.Drive1
        Me.BtExecuteApplicationButton_1.Name = "BtExecuteApplicationButton_1"
        Me.BtExecuteApplicationButton_1.Text = "開始"
        Me.BtExecuteApplicationButton_1.Location = New System.Drawing.Point(25, 91)
        Me.BtExecuteApplicationButton_1.Size = New System.Drawing.Size(191, 112)
        Me.BtExecuteApplicationButton_1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.BtExecuteApplicationButton_1.ShowFocusedBorder = True
        Me.BtExecuteApplicationButton_1.Alignment = System.Drawing.StringAlignment.Center
        Me.BtExecuteApplicationButton_1.ForeColor = System.Drawing.Color.Black
        Me.BtExecuteApplicationButton_1.BackColor = System.Drawing.Color.Gainsboro
        Me.BtExecuteApplicationButton_1.FocusedForeColor = System.Drawing.Color.Black
        Me.BtExecuteApplicationButton_1.FocusedBackColor = System.Drawing.Color.Gainsboro
        Me.BtExecuteApplicationButton_1.ButtonType = App.Enums.ButtonType.Text
        Me.BtExecuteApplicationButton_1.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me.BtExecuteApplicationButton_1.IsImageTransparent = False
        Me.BtExecuteApplicationButton_1.ImageTransparentColor = System.Drawing.Color.White
        Me.BtExecuteApplicationButton_1.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 26.0!, System.Drawing.FontStyle.Regular)
        Me.BtExecuteApplicationButton_1.TabIndex = 1
        '
        'BtLabel_Title
        '
        Me.BtLabel_Title.UseNumberGroupSeparator = False
        Me.BtLabel_Title.IsShared = False
        Me.BtLabel_Title.SharedParameterKey = ""
        Me.BtLabel_Title.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtLabel_Title.ForeColor = System.Drawing.Color.White
        Me.BtLabel_Title.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BtLabel_Title.Name = "BtLabel_Title"
        Me.BtLabel_Title.Location = New System.Drawing.Point(0, 0)
        Me.BtLabel_Title.Size = New System.Drawing.Size(240, 35)
        Me.BtLabel_Title.InitialText = "midato"
        Me.BtLabel_Title.Alignment = System.Drawing.StringAlignment.Center
        Me.BtLabel_Title.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtLabel_Title.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 18.0!, System.Drawing.FontStyle.Regular)
        Me.BtLabel_Title.TabIndex = 0
        '
        'BtMenuItem_Configuration
        '
        Me.BtMenuItem_Configuration.Name = "BtMenuItem_Configuration"
        Me.BtMenuItem_Configuration.Text = "環境設定"
        Me.BtMenuItem_Configuration.Location = New System.Drawing.Point(0, 288)
        Me.BtMenuItem_Configuration.Size = New System.Drawing.Size(82, 32)
        Me.BtMenuItem_Configuration.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BtMenuItem_Configuration.ShowFocusedBorder = True
        Me.BtMenuItem_Configuration.Alignment = System.Drawing.StringAlignment.Center
        Me.BtMenuItem_Configuration.ForeColor = System.Drawing.Color.Black
        Me.BtMenuItem_Configuration.BackColor = System.Drawing.Color.White
        Me.BtMenuItem_Configuration.FocusedForeColor = System.Drawing.Color.Black
        Me.BtMenuItem_Configuration.FocusedBackColor = System.Drawing.Color.FromArgb(CType(CType(168, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.BtMenuItem_Configuration.ButtonType = App.Enums.ButtonType.Text
        Me.BtMenuItem_Configuration.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me.BtMenuItem_Configuration.IsImageTransparent = False
        Me.BtMenuItem_Configuration.ImageTransparentColor = System.Drawing.Color.White
        Me.BtMenuItem_Configuration.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 14.0!, System.Drawing.FontStyle.Regular)
        Me.BtMenuItem_Configuration.TabIndex = 3
        '
        'BtButton_Exit
        '
        Me.BtButton_Exit.Name = "BtButton_Exit"
        Me.BtButton_Exit.Text = "終了"
        Me.BtButton_Exit.Location = New System.Drawing.Point(25, 227)
        Me.BtButton_Exit.Size = New System.Drawing.Size(191, 38)
        Me.BtButton_Exit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.BtButton_Exit.ShowFocusedBorder = True
        Me.BtButton_Exit.Alignment = System.Drawing.StringAlignment.Center
        Me.BtButton_Exit.ForeColor = System.Drawing.Color.Red
        Me.BtButton_Exit.BackColor = System.Drawing.Color.Gainsboro
        Me.BtButton_Exit.FocusedForeColor = System.Drawing.Color.Black
        Me.BtButton_Exit.FocusedBackColor = System.Drawing.Color.Gainsboro
        Me.BtButton_Exit.ButtonType = App.Enums.ButtonType.Text
        Me.BtButton_Exit.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me.BtButton_Exit.IsImageTransparent = False
        Me.BtButton_Exit.ImageTransparentColor = System.Drawing.Color.White
        Me.BtButton_Exit.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 12.0!, System.Drawing.FontStyle.Bold)
        Me.BtButton_Exit.TabIndex = 2
        '
        'BtTopMenuWindow
        '
        Me.Name = "BtTopMenuWindow1"
        Me.BackColor = System.Drawing.Color.White
        Me.Size = New System.Drawing.Size(240, 320)
        Me.Controls.Add(Me.BtButton_Exit)
        Me.Controls.Add(Me.BtMenuItem_Configuration)
        Me.Controls.Add(Me.BtLabel_Title)
        Me.Controls.Add(Me.BtExecuteApplicationButton_1)
        Me.Controls.Add(Me.BtSystemParameter_Version)
        Me.Controls.Add(Me.BtLabel_Version)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtLabel_Version As BtLabel
    Friend WithEvents BtSystemParameter_Version As BtSystemParameterLabel
    Friend WithEvents BtExecuteApplicationButton_1 As BtExecuteApplicationButton
    Friend WithEvents BtLabel_Title As BtLabel
    Friend WithEvents BtMenuItem_Configuration As BtButton
    Friend WithEvents BtButton_Exit As BtButton

End Class
