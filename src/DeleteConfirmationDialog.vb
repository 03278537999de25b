Public Class DeleteConfirmationDialog
    Inherits BtForm

    ''' <summary>
    ''' Starts as Cancel, so closing by any path other than the two delete buttons reports Cancel to
    ''' the caller.
    ''' </summary>
    Private _logDeleteType As LogDeleteType = LogDeleteType.Cancel

#Region " Methods "

    ''' <summary>
    ''' Obtains the value of _logDeleteType
    ''' </summary>
    Public Function GetLogDeleteType() As LogDeleteType
        ' Read this after the dialog has closed; each delete button sets the value before calling
        ' Close.
        Return _logDeleteType
    End Function

#End Region

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

#Region " Event Hundlers "

    ''' <summary>
    ''' Handles the event when the user clicks Delete One Record button.
    ''' </summary>
    Private Sub _deletionOneRecordButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _deletionOneRecordButton.Click

        _logDeleteType = LogDeleteType.OneRecord
        Me.Close()

    End Sub

    ''' <summary>
    ''' Handles the event when the user clicks Delete All Records button.
    ''' </summary>
    Private Sub _deletionAllRecordsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _deletionAllRecordsButton.Click

        _logDeleteType = LogDeleteType.AllRecords
        Me.Close()

    End Sub

    ''' <summary>
    ''' Handles the event when the user clicks 'Cancel' button.
    ''' </summary>
    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click

        ' Leaves _logDeleteType at its initial Cancel value.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Handles the event of the screen paint for drawing the screen and its related items.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Runs after the base paint so the border is drawn over the form's contents.
        DrawUtility.DrawFormBorder(Me)

    End Sub

#End Region

End Class
