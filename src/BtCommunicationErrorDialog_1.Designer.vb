<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtCommunicationErrorDialog_1
    Inherits BtForm

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtLabel_Title = New BtLabel()
        Me.BtLabel_Message1 = New BtLabel()
        Me.BtLabel_Message2 = New BtLabel()
        Me.BtButton_Exit = New BtButton()
        Me.SuspendLayout()
        '
        'BtLabel_Title
        '
        Me.BtLabel_Title.UseNumberGroupSeparator = False
        Me.BtLabel_Title.IsShared = False
        Me.BtLabel_Title.SharedParameterKey = ""
        Me.BtLabel_Title.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtLabel_Title.ForeColor = System.Drawing.Color.White
        Me.BtLabel_Title.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.BtLabel_Title.Name = "BtLabel_Title"
        Me.BtLabel_Title.Location = New System.Drawing.Point(0, 0)
        Me.BtLabel_Title.Size = New System.Drawing.Size(240, 35)
        Me.BtLabel_Title.InitialText = "通信結果"
        Me.BtLabel_Title.Alignment = System.Drawing.StringAlignment.Center
        Me.BtLabel_Title.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtLabel_Title.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 18.0!, System.Drawing.FontStyle.Regular)
        Me.BtLabel_Title.TabIndex = 0
        '
        'BtLabel_Message1
        '
        Me.BtLabel_Message1.UseNumberGroupSeparator = False
        Me.BtLabel_Message1.IsShared = False
        Me.BtLabel_Message1.SharedParameterKey = ""
        Me.BtLabel_Message1.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtLabel_Message1.ForeColor = System.Drawing.Color.White
        Me.BtLabel_Message1.BackColor = System.Drawing.Color.Red
        Me.BtLabel_Message1.Name = "BtLabel_Message1"
        Me.BtLabel_Message1.Location = New System.Drawing.Point(0, 35)
        Me.BtLabel_Message1.Size = New System.Drawing.Size(240, 125)
        Me.BtLabel_Message1.InitialText = "通信"
        Me.BtLabel_Message1.Alignment = System.Drawing.StringAlignment.Center
        Me.BtLabel_Message1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtLabel_Message1.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 72.0!, System.Drawing.FontStyle.Regular)
        Me.BtLabel_Message1.TabIndex = 1
        '
        'BtLabel_Message2
        '
        Me.BtLabel_Message2.UseNumberGroupSeparator = False
        Me.BtLabel_Message2.IsShared = False
        Me.BtLabel_Message2.SharedParameterKey = ""
        Me.BtLabel_Message2.SharedParameterClearTiming = App.Enums.SharedParameterClearTiming.None
        Me.BtLabel_Message2.ForeColor = System.Drawing.Color.White
        Me.BtLabel_Message2.BackColor = System.Drawing.Color.Red
        Me.BtLabel_Message2.Name = "BtLabel_Message2"
        Me.BtLabel_Message2.Location = New System.Drawing.Point(0, 160)
        Me.BtLabel_Message2.Size = New System.Drawing.Size(240, 125)
        Me.BtLabel_Message2.InitialText = "ＮＧ"
        Me.BtLabel_Message2.Alignment = System.Drawing.StringAlignment.Center
        Me.BtLabel_Message2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtLabel_Message2.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 72.0!, System.Drawing.FontStyle.Regular)
        Me.BtLabel_Message2.TabIndex = 2
        '
        'BtButton_Exit
        '
        Me.BtButton_Exit.Name = "BtButton_Exit"
        Me.BtButton_Exit.Text = "OK"
        Me.BtButton_Exit.Location = New System.Drawing.Point(75, 285)
        Me.BtButton_Exit.Size = New System.Drawing.Size(90, 35)
        Me.BtButton_Exit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.BtButton_Exit.ShowFocusedBorder = True
        Me.BtButton_Exit.Alignment = System.Drawing.StringAlignment.Center
        Me.BtButton_Exit.ForeColor = System.Drawing.Color.Black
        Me.BtButton_Exit.BackColor = System.Drawing.Color.White
        Me.BtButton_Exit.FocusedForeColor = System.Drawing.Color.Black
        Me.BtButton_Exit.FocusedBackColor = System.Drawing.Color.White
        Me.BtButton_Exit.ButtonType = App.Enums.ButtonType.Text
        Me.BtButton_Exit.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me.BtButton_Exit.IsImageTransparent = False
        Me.BtButton_Exit.ImageTransparentColor = System.Drawing.Color.White
        Me.BtButton_Exit.Font = New System.Drawing.Font("TTヒラギノUD丸ゴ Mono StdN W4", 18.0!, System.Drawing.FontStyle.Regular)
        Me.BtButton_Exit.TabIndex = 3
        '
        'BtCommunicationErrorDialog_1
        '
        Me.BackColor = System.Drawing.Color.Red
        Me.Size = New System.Drawing.Size(240, 320)
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(-1, -1)
        Me.TopMost = False

        Me.Controls.Add(Me.BtButton_Exit)
        Me.Controls.Add(Me.BtLabel_Message2)
        Me.Controls.Add(Me.BtLabel_Message1)
        Me.Controls.Add(Me.BtLabel_Title)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtLabel_Title As BtLabel
    Friend WithEvents BtLabel_Message1 As BtLabel
    Friend WithEvents BtLabel_Message2 As BtLabel
    Friend WithEvents BtButton_Exit As BtButton

End Class
