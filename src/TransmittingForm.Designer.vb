<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TransmittingForm
    Inherits CustomForm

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
        Me._infomationLabel = New System.Windows.Forms.Label()
        Me._cancelInfomationLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        '_infomationLabel
        '
        Me._infomationLabel.Location = New System.Drawing.Point(13, 9)
        Me._infomationLabel.Size = New System.Drawing.Size(100, 20)
        Me._infomationLabel.Name = "_infomationLabel"
        '
        '_cancelInfomationLabel
        '
        Me._cancelInfomationLabel.Text = "C: キャンセル"
        Me._cancelInfomationLabel.Location = New System.Drawing.Point(13, 34)
        Me._cancelInfomationLabel.Size = New System.Drawing.Size(100, 20)
        Me._cancelInfomationLabel.Name = "_cancelInfomationLabel"
        '
        'TransmittingForm
        '
        Me.ClientSize = New System.Drawing.Size(180, 61)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.ControlBox = False
        Me.Controls.Add(Me._cancelInfomationLabel)
        Me.Controls.Add(Me._infomationLabel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TransmittingForm"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _infomationLabel As System.Windows.Forms.Label
    Friend WithEvents _cancelInfomationLabel As System.Windows.Forms.Label

End Class
