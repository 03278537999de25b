''' <summary>
''' Initializes ExampleJobForm, runs it until it closes, then calls DbAccess.CloseAll.
''' </summary>
Module Program

    Sub Main()
        Dim form As New ExampleJobForm()
        form.Initialize()
        Application.Run(form)
        DbAccess.CloseAll()
    End Sub

End Module
