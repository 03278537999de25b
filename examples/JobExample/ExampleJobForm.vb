''' <summary>
''' The host's part of a job: the job form holds the job's screens, shows the first one and hands
''' the keys to the screen shown. PageDown and PageUp move between the screens.
''' </summary>
Public Class ExampleJobForm
    Inherits BtForm

    Public Sub New()
        Me.Text = "JobExample"
        Me.ClientSize = New Size(240, 320)
        Me.KeyPreview = True
        ' The job's screens, one line each.
        Me.AddScreen(New InputScreen())
        Me.AddScreen(New SelectionScreen())
        Me.AddScreen(New DisplayScreen())
        Me.AddScreen(New CheckScreen())
        Me.AddScreen(New MasterCheckScreen())
        Me.AddScreen(New ItemListScreen())
        Me.AddScreen(New ReceiveListScreen())
        Me.AddScreen(New SearchScreen())
        Me.AddScreen(New JobDataScreen())
        Me.AddScreen(New JobHistoryScreen())
        Me.AddScreen(New CommScreen())
        Me.AddScreen(New RealTimeScreen())
        Me.AddScreen(New RealTimeHistoryScreen())
        Me.AddScreen(New RealTimeCheckScreen())
        Me.AddScreen(New RealTimeReceiveScreen())
        Me.AddScreen(New Lr1Screen())
    End Sub

    Private Sub AddScreen(ByVal screen As BtScreen)
        Me.ScreenList.Add(screen)
        Me.Controls.Add(screen)
    End Sub

    ''' <summary>Screens of the job, for the tests.</summary>
    Public ReadOnly Property Screens As List(Of BtScreen)
        Get
            Return Me.ScreenList
        End Get
    End Property

    Public Sub Initialize()
        Me.InitializeChildren()
        For Each screen In Me.ScreenList
            screen.InitializeChildren()
        Next
        Me.ShowJobScreen(0)
    End Sub

    Public Sub ShowJobScreen(ByVal index As Integer)
        ScreenManager.ShowScreen(Me.ScreenList(index), Me.ScreenList)
        Me.ScreenList(index).SelectNextControl(Nothing, True, True, True, True)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Dim current As Integer = Me.ScreenList.IndexOf(DirectCast(ScreenManager.GetCurrentScreen(Me.ScreenList), BtScreen))
        Select Case e.KeyCode
            Case Keys.PageDown
                Me.ShowJobScreen((current + 1) Mod Me.ScreenList.Count)
            Case Keys.PageUp
                Me.ShowJobScreen((current + Me.ScreenList.Count - 1) Mod Me.ScreenList.Count)
            Case Else
                Me.ConvertUnrecognizedKey(e)
                Me.ScreenList(current).KeyAssignedAction(e)
        End Select
    End Sub

End Class
