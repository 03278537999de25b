' Converts between time text and Date or TimeSpan values, and compares times, using "HH:mm:ss" as
' the internal common format. Parsing always uses the invariant culture and exact patterns.
' Failures are reported through ErrorManager and come back as Date.MinValue, String.Empty or a
' zero time rather than as exceptions. Formatting a Date first renders it as "HH:mm:ss", then
' sends that text through the same parse-and-reformat helper used for strings. ToTimeForJudge
' parses text in several patterns and tells the caller whether seconds matter; Compare and Judge
' then use that flag.
Imports App

''' <summary>
''' 時間に関する処理クラス
''' </summary>
Public Class TimeUtility
	''' <summary>
	''' デフォルトの時間フォーマット文字列
	''' </summary>
	Private Const TIME_FORMAT_HOURS_COLON_MINUTES_COLON_SECONDS As String = "HH:mm:ss"

	''' <summary>
	''' 時間フォーマット文字列
	''' </summary>
	Private Const TIME_FORMAT_HOURS_MINUTES_SECONDS As String = "HHmmss"

	''' <summary>
	''' 内部処理における時刻情報の共通フォーマット
	''' </summary>
	Private Const COMMON_TIME_FORMAT As Enums.TimeFormat = Enums.TimeFormat.HoursColonMinutesColonSeconds

#Region "時刻への変換"

	''' <summary>
	''' 共通フォーマットの時間を日付に変換する
	''' </summary>
	''' <param name="dateText">変換対象の時間</param>
	''' <returns>変換後の時間</returns>
	Public Shared Function ToTimeFromCommonFormat(ByVal dateText As String) As Date
		' COMMON_TIME_FORMAT maps to "HH:mm:ss". Because the text holds no date, ParseExact fills
		' in the current date, so "13:05:09" becomes today at 13:05:09.
		Return ToTime(dateText, COMMON_TIME_FORMAT)
	End Function

	''' <summary>
	''' 指定された時間を時刻オブジェクトに変換する
	''' </summary>
	''' <param name="timeText">変換対象の時間</param>
	''' <param name="timeFormat">文字列のフォーマット</param>
	''' <returns>生成された時刻オブジェクト</returns>
	Private Shared Function ToTime(ByVal timeText As String, ByVal timeFormat As Enums.TimeFormat) As Date
		' GetTimeFormatString returns String.Empty for an unlisted format, and ParseExact then
		' throws FormatException, which the catch below takes.
		Try
			Dim format As String = GetTimeFormatString(timeFormat)
			Return Date.ParseExact(timeText, format, System.Globalization.CultureInfo.InvariantCulture)
		Catch ex As ArgumentNullException
			'timeTextがnullの場合
		Catch ex As FormatException
			'timeTextがそれぞれのCultureInfo 形式に従っている日時を含んでいない場合
		Catch ex As Exception
			'その他、引数に問題がある場合
		End Try

		'上記エラー時の処理
		ErrorManager.SetError("時間への変換に失敗しました。")
		' Callers can tell failure from success only by this Date.MinValue sentinel or by the
		' ErrorManager state.
		Return Date.MinValue

	End Function

#End Region

#Region "フォーマット"

	''' <summary>
	''' 共通コードによる時間情報のフォーマット
	''' </summary>
	''' <param name="formatTarget">変換対象時間</param>
	''' <returns>変換した時間</returns>
	Public Shared Function FormatCommonTime(ByVal formatTarget As Date) As String
		' Renders a Date in the common "HH:mm:ss" form, for example 13:05:09 becomes "13:05:09".
		Return FormatTime(formatTarget, COMMON_TIME_FORMAT)
	End Function

	''' <summary>
	''' 時間API互換データ（Date）を時間フォーマット変換（デフォルトはHH:mm:ss）する
	''' </summary>
	''' <param name="formatTarget">変換対象時間</param>
	''' <returns>変換した時間</returns>
	Public Shared Function FormatTime(ByVal formatTarget As Date, ByVal timeFormat As Enums.TimeFormat) As String
		' The Date is rendered as "HH:mm:ss" and parsed back with the same pattern, so it always
		' matches. Only the final output format varies: 13:05:09 with HoursMinutesSeconds gives
		' "130509".
		Return FormatTime(formatTarget.ToString(TIME_FORMAT_HOURS_COLON_MINUTES_COLON_SECONDS, System.Globalization.CultureInfo.InvariantCulture), TIME_FORMAT_HOURS_COLON_MINUTES_COLON_SECONDS, timeFormat)
	End Function

	''' <summary>
	''' 文字列を時間フォーマットに変換する
	''' </summary>
	''' <param name="formatTarget">変換対象文字列</param>
	''' <param name="timeFormat">変換後のフォーマット</param>
	''' <returns>変換した時間</returns>
	Public Shared Function FormatTime(ByVal formatTarget As String, ByVal timeFormat As Enums.TimeFormat) As String
		' The input is parsed with the pattern of the target format itself, so this call only
		' checks and normalizes it. For example, "130509" with HoursMinutesSeconds stays "130509",
		' while "13:05:09" fails and yields String.Empty.
		Return FormatTime(formatTarget, GetTimeFormatString(timeFormat), timeFormat)
	End Function

	''' <summary>
	''' 時間フォーマットに応じたフォーマット文字列を取得する
	''' </summary>
	''' <param name="timeFormat">時間フォーマット</param>
	''' <returns>時間フォーマットに応じたフォーマット文字列</returns>
	Private Shared Function GetTimeFormatString(ByVal timeFormat As Enums.TimeFormat) As String
		' Any TimeFormat other than the two listed leaves this empty.
		Dim strTimeFormat As String = String.Empty
		Select Case timeFormat
			Case Enums.TimeFormat.HoursColonMinutesColonSeconds
				strTimeFormat = TIME_FORMAT_HOURS_COLON_MINUTES_COLON_SECONDS
			Case Enums.TimeFormat.HoursMinutesSeconds
				strTimeFormat = TIME_FORMAT_HOURS_MINUTES_SECONDS
		End Select
		Return strTimeFormat
	End Function

	''' <summary>
	''' 文字列を時間にフォーマットする
	''' </summary>
	''' <param name="formatTarget">変換対象文字列</param>
	''' <param name="format">形式化対象文字列の書式フォーマット</param>
	''' <param name="timeFormat">変換後のフォーマット</param>
	''' <returns>変換した時間</returns>
	Private Shared Function FormatTime(ByVal formatTarget As String, ByVal format As String, ByVal timeFormat As Enums.TimeFormat) As String
		' Any parse or format failure, including an empty pattern, is reported once and returns
		' String.Empty instead of throwing.
		Dim dt As Date
		Dim strTime As String
		Try
			dt = Date.ParseExact(formatTarget, format, System.Globalization.CultureInfo.InvariantCulture)
			' フォーマットに変換
			Dim strTimeFormat As String = GetTimeFormatString(timeFormat)
			strTime = dt.ToString(strTimeFormat, System.Globalization.CultureInfo.InvariantCulture)
		Catch ex As Exception
			ErrorManager.SetError("時間フォーマットへの変換に失敗しました。")
			strTime = String.Empty
		End Try
		Return strTime
	End Function

	''' <summary>
	''' 文字列情報から判定用時間に変換する
	''' </summary>
	''' <param name="timeText">変換対象文字列</param>
	''' <param name="isCompareIncludeSeconds">秒を含めた比較かどうか</param>
	''' <returns>変換後の時間</returns>
	Public Shared Function ToTimeForJudge(ByVal timeText As String, ByRef isCompareIncludeSeconds As Boolean) As TimeSpan
		' Date.MinValue marks "not parsed yet". A successful time-only parse gets the current
		' date, so it never equals MinValue. Patterns are tried from most to least specific.
		Dim dt As Date = Date.MinValue
		Try
			Try
				dt = Date.ParseExact(timeText, TIME_FORMAT_HOURS_MINUTES_SECONDS, System.Globalization.CultureInfo.InvariantCulture)
				' The flag is ByRef and is written only when a pattern succeeds. On total failure
				' it keeps the caller's value.
				isCompareIncludeSeconds = True
			Catch ex As Exception
			End Try
			If dt = Date.MinValue Then
				Try
					dt = Date.ParseExact(timeText, TIME_FORMAT_HOURS_COLON_MINUTES_COLON_SECONDS, System.Globalization.CultureInfo.InvariantCulture)
					isCompareIncludeSeconds = True
				Catch ex As Exception
				End Try
			End If
			If dt = Date.MinValue Then
				Try
					' Example: "0930" fails both six-digit and colon patterns, then parses here as
					' 09:30 with seconds excluded.
					dt = Date.ParseExact(timeText, "HHmm", System.Globalization.CultureInfo.InvariantCulture)
					isCompareIncludeSeconds = False
				Catch ex As Exception
				End Try
			End If
			If dt = Date.MinValue Then
				Try
					dt = Date.ParseExact(timeText, "HH:mm", System.Globalization.CultureInfo.InvariantCulture)
					isCompareIncludeSeconds = False
				Catch ex As Exception
				End Try
			End If
		Catch ex As Exception
			' 時間への変換に失敗しました。
			ErrorManager.SetError("時間への変換に失敗しました。")
		End Try
		' When nothing parsed, the result is MinValue.TimeOfDay, which is zero (midnight). Only
		' the ErrorManager state then separates it from a genuine "0000".
		If dt = Date.MinValue Then
			' 時間への変換に失敗しました。
			ErrorManager.SetError("時間への変換に失敗しました。")
		End If

		' Only the time part is returned, so the date filled in by ParseExact is discarded.
		Return dt.TimeOfDay
	End Function

#End Region

#Region "判定"

	''' <summary>
	'''  2 つの TimeSpan 値を判定する
	''' </summary>
	''' <param name="judgeKind">判定区分</param>
	''' <param name="sourceTime">判定元時間と</param>
	''' <param name="destinationTime">判定先時間を</param>
	''' <param name="isCompareIncludeSeconds">秒を含めた比較かどうか</param>
	''' <returns>判定結果</returns>
	Public Shared Function Judge(ByVal judgeKind As Enums.JudgeKind, ByVal sourceTime As TimeSpan, ByVal destinationTime As TimeSpan, ByVal isCompareIncludeSeconds As Boolean) As Boolean
		' Direction is relative to destinationTime. Greater is True when source is earlier: source
		' 10:00 and destination 12:00 give Compare -1, so the result is True. If no case matches
		' or an exception occurs, the function falls through and returns the Boolean default,
		' False.
		Try
			Select Case judgeKind
				Case Enums.JudgeKind.Match, Enums.JudgeKind.Equal
					Return Compare(sourceTime, destinationTime, isCompareIncludeSeconds) = 0
				Case Enums.JudgeKind.Mismatch, Enums.JudgeKind.NotEqual
					Return Compare(sourceTime, destinationTime, isCompareIncludeSeconds) <> 0
				Case Enums.JudgeKind.Greater
					Return Compare(sourceTime, destinationTime, isCompareIncludeSeconds) < 0
				Case Enums.JudgeKind.Less
					Return Compare(sourceTime, destinationTime, isCompareIncludeSeconds) > 0
				Case Enums.JudgeKind.GreaterOrEqual
					Return Compare(sourceTime, destinationTime, isCompareIncludeSeconds) <= 0
				' Included is handled exactly like LessOrEqual, that is, source at or after
				' destination.
				Case Enums.JudgeKind.Included, Enums.JudgeKind.LessOrEqual
					Return Compare(sourceTime, destinationTime, isCompareIncludeSeconds) >= 0
			End Select
		Catch ex As Exception

		End Try
	End Function

	''' <summary>
	''' 2 つのTimeSpan値を比較し、相対値を示す整数を返す
	''' </summary>
	''' <param name="sourceTime">判定元時間</param>
	''' <param name="destinationTime">判定先時間</param>
	''' <param name="isCompareIncludeSeconds">秒を含めた判定かどうか</param>
	Public Shared Function Compare(ByVal sourceTime As TimeSpan, ByVal destinationTime As TimeSpan, ByVal isCompareIncludeSeconds As Boolean) As Integer
		' Returns TimeSpan.Compare's -1, 0 or 1. With seconds, 09:30:59 against 09:30:00 gives 1.
		If isCompareIncludeSeconds Then
			' 秒を含めた判定
			Return TimeSpan.Compare(sourceTime, destinationTime)

		Else
			' 秒を含めない判定
			Dim judementSourceTime As New TimeSpan(sourceTime.Hours, sourceTime.Minutes, 0)
			Dim judementDestinationTime As New TimeSpan(destinationTime.Hours, destinationTime.Minutes, 0)
			Return TimeSpan.Compare(judementSourceTime, judementDestinationTime)
		End If

	End Function

#End Region

End Class
