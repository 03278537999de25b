''' <summary>
''' File transfer with the host PC: F1 sends JobDataScreen's data file and backs it up
''' once sent, F2 receives the master files the other screens read into drive 1. A failed transfer
''' shows the communication error dialog. The host is the folder BT_HOST_DIR (see README).
''' </summary>
Public Class CommScreen
    Inherits BtScreen

    Private Const ROUTE As TransmissionRouteType = TransmissionRouteType.UsbCom
    Private Const RETRY As Integer = 2
    Private Const TIMEOUT As Integer = 5000

    ''' <summary>Master files received by F2, under the same names on the host.</summary>
    Public Shared ReadOnly MasterFiles As String() = {"items.db", "check.pkdat"}

    Public WithEvents SendButton As BtButton
    Public WithEvents ReceiveButton As BtButton
    Public ResultLabel As BtLabel

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SendButton = New BtButton()
        Me.ReceiveButton = New BtButton()
        Me.ResultLabel = New BtLabel()
        Me.SuspendLayout()
        Me.Controls.Add(New BtLabel() With {.Name = "BtLabel_Title", .InitialText = "ファイル転送", .Location = New Point(0, 0), .Size = New Size(240, 24), .ForeColor = Color.White, .BackColor = Color.FromArgb(0, 128, 192)})
        Me.SendButton.Name = "SendButton"
        Me.SendButton.Text = "F1:データ送信"
        Me.SendButton.Location = New Point(10, 40)
        Me.SendButton.Size = New Size(220, 32)
        Me.SendButton.TabIndex = 0
        Me.ReceiveButton.Name = "ReceiveButton"
        Me.ReceiveButton.Text = "F2:マスター受信"
        Me.ReceiveButton.Location = New Point(10, 80)
        Me.ReceiveButton.Size = New Size(220, 32)
        Me.ReceiveButton.TabIndex = 1
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Location = New Point(10, 124)
        Me.ResultLabel.Size = New Size(220, 80)
        Me.Controls.Add(Me.SendButton)
        Me.Controls.Add(Me.ReceiveButton)
        Me.Controls.Add(Me.ResultLabel)
        Me.Name = "CommScreen"
        Me.Size = New Size(240, 320)
        Me.ResumeLayout(False)
    End Sub

    Protected Overrides Sub F1KeyAction(ByVal eventArgs As EventArgs)
        Me.SendDataFiles()
    End Sub

    Protected Overrides Sub F2KeyAction(ByVal eventArgs As EventArgs)
        Me.ReceiveMasterFiles()
    End Sub

    Private Sub SendButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SendButton.Click
        Me.SendDataFiles()
    End Sub

    Private Sub ReceiveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReceiveButton.Click
        Me.ReceiveMasterFiles()
    End Sub

    ''' <summary>Sends the job's data file when it holds records; a sent file is backed up and emptied.</summary>
    Public Sub SendDataFiles()
        Dim format As BtDataFormatControl = JobDataScreen.DataFormat
        Dim pairs As New List(Of TransferFileNamePair)
        If format.PrepareForSendLog() Then
            pairs.Add(New TransferFileNamePair(format.PathDriveLogDataBase, format.DataBaseName))
        End If
        Dim control As New BtSendDataFileControl(ROUTE, RETRY, TIMEOUT)
        Dim sent As List(Of String) = control.Execute(pairs, True)
        control.Close()
        If sent IsNot Nothing AndAlso sent.Contains(format.PathDriveLogDataBase) Then
            format.BackupLogData()
        End If
        Me.ShowResult("送信", sent)
    End Sub

    ''' <summary>Receives the master files from the host into drive 1.</summary>
    Public Sub ReceiveMasterFiles()
        Dim drive1 As String = PathUtility.StorageTypeToWindowsPath(StorageDestination.Drive1)
        Dim pairs As New List(Of TransferFileNamePair)
        For Each name As String In MasterFiles
            pairs.Add(New TransferFileNamePair(PathUtility.Combine(drive1, name), name))
        Next
        Dim control As New BtReceiveMasterFileControl(ROUTE, RETRY, TIMEOUT)
        Dim received As List(Of String) = control.Execute(pairs, True)
        control.Close()
        Me.ShowResult("受信", received)
    End Sub

    Private Sub ShowResult(ByVal action As String, ByVal files As List(Of String))
        ShowCommunicationError()
        Dim message As String = ErrorManager.GetError()
        If message <> Nothing Then
            MessageUtility.ShowMessage(message)
        End If
        Dim names As String = If(files Is Nothing, String.Empty, String.Join(vbCrLf, files.Select(Function(f) IO.Path.GetFileName(f.Replace("\"c, "/"c)))))
        Me.ResultLabel.Text = String.Format("{0}: {1}件{2}{3}", action, If(files Is Nothing, 0, files.Count), vbCrLf, names)
    End Sub

    ''' <summary>Shows the communication error dialog when a communication error was reported.</summary>
    Public Shared Function ShowCommunicationError() As Boolean
        If Not ErrorManager.GetCommunicationError() Then Return False
        ShowCommunicationErrorDialog()
        Return True
    End Function

    Public Shared Sub ShowCommunicationErrorDialog()
        Using dialog As New BtCommunicationErrorDialog_1()
            dialog.Initialize()
            dialog.ShowDialog()
        End Using
    End Sub

End Class
