' Stands in for the terminal SDK's INI file calls (Bt.FileLib.Ini): writes a real INI file on this
' machine. Windows-style paths such as \FlashDisk\Windows\ReadOutTransaction.ini become
' /FlashDisk/Windows/ReadOutTransaction.ini, so they work with or without MONO_IOMAP.
Imports System.IO

Namespace Bt.FileLib

    Public NotInheritable Class Ini

        Private Const ERROR_FILE As Integer = -1

        Private Sub New()
        End Sub

        ''' <summary>Creates or updates key=value in [section] of the file; folders are created as needed.</summary>
        Public Shared Function btIniWriteString(ByVal section As StringBuilder, ByVal key As StringBuilder,
                                                ByVal value As StringBuilder, ByVal file As StringBuilder) As Integer
            Try
                Dim path As String = SQLite.MapPath(file.ToString())
                Dim lines As New List(Of String)
                If IO.File.Exists(path) Then
                    lines.AddRange(IO.File.ReadAllLines(path, Encoding.UTF8))
                Else
                    Dim folder As String = IO.Path.GetDirectoryName(path)
                    If folder <> String.Empty Then Directory.CreateDirectory(folder)
                End If

                Dim entry As String = key.ToString() & "=" & value.ToString()
                Dim sectionName As String = section.ToString()
                Dim inSection As Boolean = False
                Dim insertAt As Integer = -1
                For i As Integer = 0 To lines.Count - 1
                    Dim line As String = lines(i).Trim()
                    If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                        If inSection Then Exit For
                        inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), sectionName, StringComparison.OrdinalIgnoreCase)
                        If inSection Then insertAt = i + 1
                    ElseIf inSection Then
                        Dim eq As Integer = line.IndexOf("="c)
                        If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), key.ToString(), StringComparison.OrdinalIgnoreCase) Then
                            lines(i) = entry
                            IO.File.WriteAllLines(path, lines.ToArray(), New UTF8Encoding(False))
                            Return LibDef.BT_ERROR_NONE
                        End If
                        If line <> String.Empty Then insertAt = i + 1
                    End If
                Next

                If insertAt < 0 Then
                    lines.Add("[" & sectionName & "]")
                    lines.Add(entry)
                Else
                    lines.Insert(insertAt, entry)
                End If
                IO.File.WriteAllLines(path, lines.ToArray(), New UTF8Encoding(False))
                Return LibDef.BT_ERROR_NONE
            Catch ex As Exception
                Return ERROR_FILE
            End Try
        End Function

        ''' <summary>Reads an INI file into section -> (key -> value), names case-insensitive; Nothing when the file is missing.</summary>
        Friend Shared Function ReadFile(ByVal file As String) As Dictionary(Of String, Dictionary(Of String, String))
            Dim path As String = SQLite.MapPath(file)
            If Not IO.File.Exists(path) Then Return Nothing
            Dim result As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            Dim current As Dictionary(Of String, String) = Nothing
            For Each raw As String In IO.File.ReadAllLines(path, Encoding.UTF8)
                Dim line As String = raw.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    Dim name As String = line.Substring(1, line.Length - 2).Trim()
                    If Not result.TryGetValue(name, current) Then
                        current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        result.Add(name, current)
                    End If
                ElseIf current IsNot Nothing AndAlso line.IndexOf("="c) > 0 AndAlso Not line.StartsWith(";") Then
                    Dim eq As Integer = line.IndexOf("="c)
                    current(line.Substring(0, eq).Trim()) = line.Substring(eq + 1).Trim()
                End If
            Next
            Return result
        End Function

    End Class

End Namespace
