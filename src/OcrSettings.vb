Imports Bt.ScanLib
Imports System.Runtime.InteropServices

''' <summary> OCR読取設定クラス </summary>
''' <remarks>
''' スキャナのOCRプロパティを設定します。失敗は ErrorManager に通知し、呼び出し側は直後に
''' ErrorManager.GetError() で確認します。
''' </remarks>
Public Class OcrSettings

    ' OCR関連のスキャナプロパティ番号
    Private Const PROPERTY_OCR_ENABLE As UInteger = &H3100UI
    ''' <summary>
    ''' Each setter below writes one of these IDs through SetProperty. The 64 format flags do not
    ''' fit one Integer property, so they are split across the LOW and HIGH IDs, with 32 flags in
    ''' each.
    ''' </summary>
    Private Const PROPERTY_OCR_PATTERN As UInteger = &H3101UI
    Private Const PROPERTY_OCR_DIGIT_AD As UInteger = &H3102UI
    Private Const PROPERTY_OCR_DAY_EXIST As UInteger = &H3103UI
    Private Const PROPERTY_OCR_ONE_DIGIT_MONTH_DAY As UInteger = &H3104UI
    Private Const PROPERTY_OCR_OUTPUT_DATE_PATTERN As UInteger = &H3105UI
    Private Const PROPERTY_OCR_OUTPUT_DATE_SEPARATOR As UInteger = &H3106UI
    Private Const PROPERTY_OCR_ENABLE_FORMAT_LOW As UInteger = &H3107UI
    Private Const PROPERTY_OCR_ENABLE_FORMAT_HIGH As UInteger = &H3108UI

    ''' <summary> OCR設定ファイルを読み込む </summary>
    Public Shared Sub LoadConfigFile(ByVal filePath As String)
        Try
            ' The path goes to btScanLoadConfig in a StringBuilder. A nonzero return and an
            ' exception record the same message. The Sub returns nothing, so the caller can only
            ' tell success from failure by reading ErrorManager afterwards.
            Dim result As Integer = Setting.btScanLoadConfig(New System.Text.StringBuilder(filePath))
            If result <> 0 Then
                ErrorManager.SetError("OCR設定ファイルの読み込みに失敗しました。")
            End If
        Catch ex As Exception
            ErrorManager.SetError("OCR設定ファイルの読み込みに失敗しました。")
        End Try
    End Sub

    ''' <summary> OCRの有効/無効を設定する </summary>
    Public Shared Sub SetOcrEnable(ByVal enableType As App.Enums.OcrEnableType)
        ' CInt passes the enum's numeric value straight through as the property value. The enum
        ' members must therefore carry exactly the numbers the scanner expects, because no mapping
        ' happens here.
        SetProperty(PROPERTY_OCR_ENABLE, CInt(enableType), "OCR読取の設定に失敗しました。")
    End Sub

    ''' <summary> OCRの読取パターンを設定する </summary>
    Public Shared Sub SetOcrPattern(ByVal patternType As App.Enums.OcrPatternType)
        SetProperty(PROPERTY_OCR_PATTERN, CInt(patternType), "OCR読取パターンの設定に失敗しました。")
    End Sub

    ''' <summary> 日付読取の年の桁数を設定する </summary>
    Public Shared Sub SetOcrDigitAdType(ByVal digitType As App.Enums.OcrDateScanAnnoDominiDigit)
        SetProperty(PROPERTY_OCR_DIGIT_AD, CInt(digitType), "OCR日付読取の年桁数の設定に失敗しました。")
    End Sub

    ''' <summary> 日付読取の日の有無を設定する </summary>
    Public Shared Sub SetOcrDayExistType(ByVal notation As App.Enums.OcrDateScanNotation)
        SetProperty(PROPERTY_OCR_DAY_EXIST, CInt(notation), "OCR日付読取の日の有無の設定に失敗しました。")
    End Sub

    ''' <summary> 1桁の月日を読み取るかを設定する </summary>
    Public Shared Sub SetOcrReadOneDegitMonthAndDay(ByVal isEnable As Boolean)
        ' A Boolean property is sent as the Integer 1 for True and 0 for False.
        SetProperty(PROPERTY_OCR_ONE_DIGIT_MONTH_DAY, If(isEnable, 1, 0), "OCR日付読取の1桁月日の設定に失敗しました。")
    End Sub

    ''' <summary> 日付の出力パターンを設定する </summary>
    Public Shared Sub SetOcrOutputDatePattern(ByVal pattern As App.Enums.OcrDateOutputPattern)
        SetProperty(PROPERTY_OCR_OUTPUT_DATE_PATTERN, CInt(pattern), "OCR日付出力形式の設定に失敗しました。")
    End Sub

    ''' <summary> 日付の出力区切り文字を設定する </summary>
    Public Shared Sub SetOcrOutputDateSeparator(ByVal separator As App.Enums.DateSeparator)
        SetProperty(PROPERTY_OCR_OUTPUT_DATE_SEPARATOR, CInt(separator), "OCR日付区切り文字の設定に失敗しました。")
    End Sub

    ''' <summary> 読み取る書式番号(最大64)を設定する。書式番号ごとのフラグをビットにまとめて渡す </summary>
    Public Shared Sub SetOcrEnableFormat(ByVal enableFormats As Boolean())
        ' Flag index N sets bit N. For example, {True, False, True} gives bits = 5 (binary 101).
        ' An empty array gives 0, so every format is written as off.
        Dim bits As ULong = 0
        ' Math.Min caps the loop at 64 entries, so any flags past index 63 are ignored rather than
        ' overflowing the shift.
        For index As Integer = 0 To Math.Min(enableFormats.Length, 64) - 1
            If enableFormats(index) Then
                bits = bits Or (1UL << index)
            End If
        Next
        Const MESSAGE As String = "OCR書式の設定に失敗しました。"
        ' The low 32 bits are written first. The high half is written only if the low write
        ' succeeded, so a failure records one error and does not attempt the second property.
        If SetProperty(PROPERTY_OCR_ENABLE_FORMAT_LOW, CInt(bits And &HFFFFFFFFUL), MESSAGE) Then
            SetProperty(PROPERTY_OCR_ENABLE_FORMAT_HIGH, CInt(bits >> 32), MESSAGE)
        End If
    End Sub

    ''' <summary> Integer値のプロパティを設定する。失敗時はエラーを登録して False を返す </summary>
    Private Shared Function SetProperty(ByVal propertyId As UInteger, ByVal value As Integer, ByVal errorMessage As String) As Boolean
        ' The value is copied into unmanaged memory because btScanSetProperty takes a pointer, not
        ' an Integer.
        Dim memoryPtr As IntPtr
        Try
            ' For an Integer, Marshal.SizeOf gives 4 bytes, which matches the single WriteInt32
            ' below.
            memoryPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(value))
            Marshal.WriteInt32(memoryPtr, value)
            If Setting.btScanSetProperty(propertyId, memoryPtr) = 0 Then
                ' Returning from inside Try still runs Finally, so the buffer is freed on success
                ' as well as on a nonzero status or an exception.
                Return True
            End If
            ErrorManager.SetError(errorMessage)
        Catch ex As Exception
            ErrorManager.SetError(errorMessage)
        Finally
            Marshal.FreeCoTaskMem(memoryPtr)
        End Try
        ' This line is reached after either failure path has already called ErrorManager.SetError
        ' with the caller's message.
        Return False
    End Function

End Class
