<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtTopMenuWindowForm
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
        Me.BtTopMenuWindow1 = New BtTopMenuWindow()
        Me.SuspendLayout()
        '
        'BtTopMenuWindow1
        '
        Me.BtTopMenuWindow1.Name = "BtTopMenuWindow1"
        Me.BtTopMenuWindow1.BackColor = System.Drawing.Color.White
        Me.BtTopMenuWindow1.Size = New System.Drawing.Size(240, 320)
        '
        'BtTopMenuWindowForm
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Size = New System.Drawing.Size(240, 320)
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(-1, -1)
        Me.TopMost = False
        Me.Controls.Add(Me.BtTopMenuWindow1)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents BtTopMenuWindow1 As BtTopMenuWindow
End Class
