''' <summary>
''' 通信ログ出力クラス
''' </summary>
Public Class TransmissionLogUtility

	''' <summary>
	''' ログを100件まで保持するログを出力する
	''' </summary>
	Public Shared Sub WriteLog(ByVal fileName As String, ByVal log As String)
		Dim logText As New System.Text.StringBuilder

		' ログを作る
		Dim currentDateTime As Date = Now
		' The new entry is built first: short date, long time and message separated by tabs, so it
		' ends up on the top line.
		logText.AppendLine(currentDateTime.ToShortDateString() & vbTab & currentDateTime.ToLongTimeString() & vbTab & log)

		' ログのファイル名を作る
		Dim fname As String = PathUtility.Combine(PathUtility.GetApplicationDirectory(), fileName)

		'既存のログを2件目以降として100件目まで展開
		Try
			Using sr As New System.IO.StreamReader(fname, System.Text.Encoding.Default)
				' At most 99 old lines are copied after the new one, so the file keeps the 100
				' newest lines, newest first. A missing or unreadable file leaves only the new
				' line.
				For i As Integer = 2 To 100
					If sr.EndOfStream Then
						Exit For
					End If

					logText.AppendLine(sr.ReadLine)

				Next
			End Using
		Catch

		End Try


		Try
			'前のログファイルに上書き
			Using sw As New System.IO.StreamWriter(fname, False, System.Text.Encoding.Default)
				sw.Write(logText.ToString)
			End Using
		Catch
		End Try

	End Sub

End Class
