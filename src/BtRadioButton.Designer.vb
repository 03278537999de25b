<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtRadioButton
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.BaseRadioButton = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'BaseRadioButton
        '
        Me.BaseRadioButton.BackColor = System.Drawing.Color.Silver
        Me.BaseRadioButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BaseRadioButton.Location = New System.Drawing.Point(0, 0)
        Me.BaseRadioButton.Name = "BaseRadioButton"
        Me.BaseRadioButton.Size = New System.Drawing.Size(104, 24)
        Me.BaseRadioButton.TabIndex = 0
        Me.BaseRadioButton.TabStop = False
        '
        'BtRadioButton
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.BaseRadioButton)
        Me.Name = "BtRadioButton"
        Me.Size = New System.Drawing.Size(104, 24)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BaseRadioButton As System.Windows.Forms.RadioButton

End Class
