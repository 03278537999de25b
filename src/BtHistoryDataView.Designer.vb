<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BtHistoryDataView
    Inherits BtScreen

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        RemoveHandler _countRecordNoTimer.Tick, AddressOf StartPressAndHold
        RemoveHandler _pressAndHoldDetectionTimer.Tick, AddressOf CountUp
        RemoveHandler _pressAndHoldDetectionTimer.Tick, AddressOf CountDown
        _pressAndHoldDetectionTimer.Dispose()
        _countRecordNoTimer.Dispose()
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'BtHistoryDataView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.Name = "BtHistoryDataView"
        Me.ResumeLayout(False)

    End Sub

End Class
