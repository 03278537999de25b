''' <summary>
''' OnLoad queues OnShown with BeginInvoke, so it runs after OnLoad returns, once the message queue
''' reaches it; subclasses override OnShown for that work.
''' </summary>
Public Class CustomForm

    Public Sub New()
        MyBase.new()

        InitializeComponent()

    End Sub
#Region "Private Delegates"

    Private Delegate Sub ShownDelegate(ByVal e As EventArgs)
#End Region

#Region "Protected Methods"
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        BeginInvoke(New ShownDelegate(AddressOf OnShown), New Object() {New EventArgs})

    End Sub

    Protected Overridable Sub OnShown(ByVal e As EventArgs)

    End Sub
#End Region


End Class
