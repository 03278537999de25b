<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeleteConfirmationDialog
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
        Me._cancelButton = New BtButton
        Me._deletionAllRecordsButton = New BtButton
        Me._deletionOneRecordButton = New BtButton
        Me._messageLabel = New BtLabel
        Me.SuspendLayout()
        '
        'BtLabel1
        '
        Me.BtLabel1.Alignment = System.Drawing.StringAlignment.Center
        Me.BtLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtLabel1.BackColor = System.Drawing.Color.FromArgb(51, 51, 51)
        Me.BtLabel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BtLabel1.Font = New System.Drawing.Font("MS UI Gothic", 16.0!, System.Drawing.FontStyle.Bold)
        Me.BtLabel1.ForeColor = System.Drawing.Color.White
        Me.BtLabel1.ImageFileName = Nothing
        Me.BtLabel1.Imaging = False
        Me.BtLabel1.InitialText = "警告"
        Me.BtLabel1.IsPartOfControl = False
        Me.BtLabel1.Location = New System.Drawing.Point(2, 2)
        Me.BtLabel1.Name = "BtLabel1"
        Me.BtLabel1.Size = New System.Drawing.Size(219, 28)
        Me.BtLabel1.StorageDestination = App.Enums.StorageDestination.Drive1
        Me.BtLabel1.TabIndex = 3
        Me.BtLabel1.TabStop = False
        Me.BtLabel1.Text = "警告"
        Me.BtLabel1.UseNumberGroupSeparator = False
        '
        '_cancelButton
        '
        Me._cancelButton.Alignment = System.Drawing.StringAlignment.Center
        Me._cancelButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._cancelButton.ButtonType = App.Enums.ButtonType.Text
        Me._cancelButton.DisabledImageFileName = Nothing
        Me._cancelButton.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._cancelButton.FocusedBackColor = System.Drawing.Color.White
        Me._cancelButton.FocusedForeColor = System.Drawing.Color.Black
        Me._cancelButton.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._cancelButton.ImageTransparentColor = System.Drawing.Color.White
        Me._cancelButton.IsImageTransparent = False
        Me._cancelButton.Location = New System.Drawing.Point(13, 147)
        Me._cancelButton.Name = "_cancelButton"
        Me._cancelButton.NormalImageFileName = Nothing
        Me._cancelButton.PressedImageFileName = Nothing
        Me._cancelButton.SelectedImageFileName = Nothing
        Me._cancelButton.ShowFocusedBorder = True
        Me._cancelButton.Size = New System.Drawing.Size(193, 30)
        Me._cancelButton.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._cancelButton.TabIndex = 0
        Me._cancelButton.Text = "キャンセル"
        '
        '_deletionAllRecordsButton
        '
        Me._deletionAllRecordsButton.Alignment = System.Drawing.StringAlignment.Center
        Me._deletionAllRecordsButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._deletionAllRecordsButton.ButtonType = App.Enums.ButtonType.Text
        Me._deletionAllRecordsButton.DisabledImageFileName = Nothing
        Me._deletionAllRecordsButton.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._deletionAllRecordsButton.FocusedBackColor = System.Drawing.Color.White
        Me._deletionAllRecordsButton.FocusedForeColor = System.Drawing.Color.Black
        Me._deletionAllRecordsButton.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._deletionAllRecordsButton.ImageTransparentColor = System.Drawing.Color.White
        Me._deletionAllRecordsButton.IsImageTransparent = False
        Me._deletionAllRecordsButton.Location = New System.Drawing.Point(13, 106)
        Me._deletionAllRecordsButton.Name = "_deletionAllRecordsButton"
        Me._deletionAllRecordsButton.NormalImageFileName = Nothing
        Me._deletionAllRecordsButton.PressedImageFileName = Nothing
        Me._deletionAllRecordsButton.SelectedImageFileName = Nothing
        Me._deletionAllRecordsButton.ShowFocusedBorder = True
        Me._deletionAllRecordsButton.Size = New System.Drawing.Size(193, 30)
        Me._deletionAllRecordsButton.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._deletionAllRecordsButton.TabIndex = 2
        Me._deletionAllRecordsButton.Text = "全件削除"
        '
        '_deletionOneRecordButton
        '
        Me._deletionOneRecordButton.Alignment = System.Drawing.StringAlignment.Center
        Me._deletionOneRecordButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._deletionOneRecordButton.ButtonType = App.Enums.ButtonType.Text
        Me._deletionOneRecordButton.DisabledImageFileName = Nothing
        Me._deletionOneRecordButton.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._deletionOneRecordButton.FocusedBackColor = System.Drawing.Color.White
        Me._deletionOneRecordButton.FocusedForeColor = System.Drawing.Color.Black
        Me._deletionOneRecordButton.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
        Me._deletionOneRecordButton.ImageTransparentColor = System.Drawing.Color.White
        Me._deletionOneRecordButton.IsImageTransparent = False
        Me._deletionOneRecordButton.Location = New System.Drawing.Point(13, 65)
        Me._deletionOneRecordButton.Name = "_deletionOneRecordButton"
        Me._deletionOneRecordButton.NormalImageFileName = Nothing
        Me._deletionOneRecordButton.PressedImageFileName = Nothing
        Me._deletionOneRecordButton.SelectedImageFileName = Nothing
        Me._deletionOneRecordButton.ShowFocusedBorder = True
        Me._deletionOneRecordButton.Size = New System.Drawing.Size(193, 30)
        Me._deletionOneRecordButton.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._deletionOneRecordButton.TabIndex = 1
        Me._deletionOneRecordButton.Text = "1件削除"
        '
        '_messageLabel
        '
        Me._messageLabel.Alignment = System.Drawing.StringAlignment.Near
        Me._messageLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._messageLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me._messageLabel.Font = New System.Drawing.Font("MS UI Gothic", 14.0!, System.Drawing.FontStyle.Bold)
        Me._messageLabel.ImageFileName = Nothing
        Me._messageLabel.Imaging = False
        Me._messageLabel.InitialText = "データを削除します。"
        Me._messageLabel.IsPartOfControl = False
        Me._messageLabel.Location = New System.Drawing.Point(5, 35)
        Me._messageLabel.Name = "_messageLabel"
        Me._messageLabel.Size = New System.Drawing.Size(215, 27)
        Me._messageLabel.StorageDestination = App.Enums.StorageDestination.Drive1
        Me._messageLabel.TabIndex = 0
        Me._messageLabel.TabStop = False
        Me._messageLabel.Text = "データを削除します。"
        Me._messageLabel.UseNumberGroupSeparator = False
        '
        'DeleteConfirmationDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(223, 188)
        Me.Controls.Add(Me.BtLabel1)
        Me.Controls.Add(Me._cancelButton)
        Me.Controls.Add(Me._deletionAllRecordsButton)
        Me.Controls.Add(Me._deletionOneRecordButton)
        Me.Controls.Add(Me._messageLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeleteConfirmationDialog"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _messageLabel As BtLabel
    Friend WithEvents _deletionOneRecordButton As BtButton
    Friend WithEvents _deletionAllRecordsButton As BtButton
    Friend WithEvents _cancelButton As BtButton
    Friend WithEvents BtLabel1 As BtLabel
End Class
