' Stand-in for the terminal's script interpreter SimApp.exe. The program runs it as
' "SimApp.exe <script.sb3> -r <caller>"; this one shows (and prints) the script it was given and
' the caller, and ends when its window is closed (Close button, Esc or the window's close box).
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Public Module SimAppMain

    Public Sub Main(ByVal args As String())
        Dim script As String = If(args.Length > 0, args(0), String.Empty)
        Dim caller As String = If(args.Length > 2 AndAlso args(1) = "-r", args(2), String.Empty)
        Dim text As String = "SimApp: script " & script & Environment.NewLine & _
            "(" & If(File.Exists(script), New FileInfo(script).Length & " bytes", "not found") & ")" & _
            Environment.NewLine & "caller " & caller
        Console.WriteLine(text)

        Using form As New Form()
            form.Text = "SimApp"
            form.ClientSize = New Size(240, 160)
            Dim label As New Label()
            label.Text = text
            label.Dock = DockStyle.Fill
            Dim closeButton As New Button()
            closeButton.Text = "Close"
            closeButton.Dock = DockStyle.Bottom
            AddHandler closeButton.Click, Sub(sender, e) form.Close()
            form.CancelButton = closeButton
            form.Controls.Add(label)
            form.Controls.Add(closeButton)
            Application.Run(form)
        End Using
        Console.WriteLine("SimApp: closed")
    End Sub

End Module
