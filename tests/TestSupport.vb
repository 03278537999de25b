Imports System.IO
Imports System.Reflection
Imports JobExample

''' <summary>What the tests share: finding controls, pressing keys, feeding scans, answering message boxes.</summary>
Friend Module TestSupport

    Private ReadOnly OnKeyDownMethod As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic)

    Friend Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return DirectCast(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>A key pressed on a control, as its window would get it.</summary>
    Friend Sub Press(ByVal target As Control, ByVal key As Keys)
        OnKeyDownMethod.Invoke(target, New Object() {New KeyEventArgs(key)})
        Application.DoEvents()
    End Sub

    ''' <summary>A line fed to the scanner stand-in; waits until taken() holds.</summary>
    Friend Sub Scan(ByVal line As String, ByVal taken As Func(Of Boolean))
        Dim feed As String = If(Environment.GetEnvironmentVariable("BT_SCAN_FEED"), "/tmp/bt_scan_feed.txt")
        File.AppendAllText(feed, line & vbLf)
        Dim limit As Date = Date.Now.AddSeconds(5)
        Do Until taken() OrElse limit < Date.Now
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(taken(), "scan " & line)
    End Sub

    ''' <summary>The example's job form, initialized and shown; a message its screens show on start is answered.</summary>
    Friend Function ShowForm() As ExampleJobForm
        Dim form As New ExampleJobForm()
        Using New MessageCatcher()
            form.Initialize()
            form.Show()
            Application.DoEvents()
        End Using
        Return form
    End Function

    ''' <summary>
    ''' Shows message boxes for real and answers each one as it opens, keeping its text, so a modal
    ''' box never holds a test up.
    ''' </summary>
    Friend NotInheritable Class MessageCatcher
        Implements IDisposable

        Public ReadOnly Messages As New List(Of String)
        Public Answer As DialogResult
        Private ReadOnly _timer As New Timer With {.Interval = 50}
        Private ReadOnly _disableMessage As Boolean = MessageUtility.DisableMessage

        Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK)
            Me.Answer = answer
            MessageUtility.DisableMessage = False
            AddHandler _timer.Tick, AddressOf AnswerMessageBoxes
            _timer.Start()
        End Sub

        Private Sub AnswerMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
            For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                Dim field As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                Messages.Add(If(field Is Nothing, box.Text, CStr(field.GetValue(box))))
                box.DialogResult = Answer
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Dispose()
            MessageUtility.DisableMessage = _disableMessage
        End Sub
    End Class

End Module
