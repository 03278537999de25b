Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtExecuteApplicationForm
    Inherits CustomForm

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
        Me._executingInformationLabel = New System.Windows.Forms.Label
        Me._resetInformationLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        '_executingInformationLabel
        '
        Me._executingInformationLabel.Text = "外部アプリ実行中です。"
        Me._executingInformationLabel.Size = New System.Drawing.Size(171, 17)
        Me._executingInformationLabel.Location = New System.Drawing.Point(13, 9)
        Me._executingInformationLabel.Name = "_executingInformationLabel"
        '
        '_resetInformationLabel
        '
        Me._resetInformationLabel.Size = New System.Drawing.Size(171, 37)
        Me._resetInformationLabel.Text = "Fnキーを2秒以上押すと端末をリセットします。"
        Me._resetInformationLabel.Location = New System.Drawing.Point(14, 26)
        Me._resetInformationLabel.Name = "_resetInformationLabel"
        '
        'BtExecuteApplicationForm
        '
        Me.ClientSize = New System.Drawing.Size(198, 75)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.ControlBox = False
        Me.Controls.Add(Me._resetInformationLabel)
        Me.Controls.Add(Me._executingInformationLabel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BtExecuteApplicationForm"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _executingInformationLabel As System.Windows.Forms.Label
    Friend WithEvents _resetInformationLabel As System.Windows.Forms.Label

End Class
