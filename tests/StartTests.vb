''' <summary>
''' Starts the top menu form and checks that its screen is visible and that its title, buttons,
''' labels and version text hold the expected values.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub TopMenuShowsItsScreenAfterStart()
        Using form As New BtTopMenuWindowForm()
            form.Initialize()
            form.Show()
            ' Handles pending window messages so the screen's visibility is read after the form
            ' has shown.
            Application.DoEvents()

            ' Find fails unless exactly one control has this name.
            Dim screen = Find(Of BtScreen)(form, "BtTopMenuWindow1")
            Assert.True(screen.Visible)
            Assert.Equal("midato", Find(Of BtLabel)(form, "BtLabel_Title").Text)
            Assert.Equal("開始", Find(Of BtButton)(form, "BtExecuteApplicationButton_1").Text)
            Assert.Equal("終了", Find(Of BtButton)(form, "BtButton_Exit").Text)
            Assert.Equal("環境設定", Find(Of BtButton)(form, "BtMenuItem_Configuration").Text)
            Assert.Equal("ver.", Find(Of BtLabel)(form, "BtLabel_Version").Text)
            ' Expected version comes from the assembly that holds the form class.
            Dim version = GetType(BtTopMenuWindowForm).Assembly.GetName().Version.ToString()
            Assert.Equal(version, Find(Of Control)(form, "BtSystemParameter_Version").Text)
        End Using
    End Sub

End Class
