' Joins several codes from one scan into one string. Exec asks the scan library for the result
' count. A single result, UPC-E, UPC-A and EAN-8, and composite codes are instead read whole
' through ReadableCodeSettings.ReadScanData. Otherwise ReadOut decodes every result into
' _readData. SortData then places the results in _detectData, using the linkage position for
' linked QR codes or the step rules of the setting whose code type equals the last read type.
' MergeData joins them. Any failure goes to ErrorManager with an empty return. The buffers are
' cleared only in the constructor, so a later Exec on the same instance sees slots it filled
' before.
Imports Bt.LibDef
Imports Bt.ScanLib
Imports Bt.ScanLib.Control

''' <summary> 複数コード読取り結果処理クラス </summary>
Public Class ReadResultProcessor

    ' 判別設定行数
    Private ReadOnly _columnNum As Integer

    ' 読込コード数
    Private _count As Integer = 0

    ' 読込コードの合計文字数
    Private _length As Integer = 0

    ' 判別設定情報
    Private ReadOnly _settings As FullDetectionSetting()

    ' 読込データ
    Private _readData(16) As String

    ' 判別データ
    Private _detectData(16) As String

    ' 連結2次元を読み込んだか
    Private _linkedQrFlag As Boolean = False

    ' 最後に読込まれたコード種別
    Private _lastType As Integer

    ''' <summary>
    ''' columnNum is how many entries of settings SortNormalData searches; clearing the first 16
    ''' slots lets the empty-string tests in the sort routines work.
    ''' </summary>
    Public Sub New(ByVal columnNum As Integer, ByVal settings As FullDetectionSetting())
        MyBase.New()
        _columnNum = columnNum
        _count = 0
        _length = 0
        _linkedQrFlag = False
        _settings = settings
        For index = 0 To 15
            _readData(index) = String.Empty
            _detectData(index) = String.Empty
        Next
    End Sub

    ' 判別処理
    Public Function Exec() As String

        'データ取得
        _count = btScanGetResultCount()
        ' A lone result needs no merging, so it is read through the whole-string call.
        If _count = 1 Then
            Return ReadableCodeSettings.ReadScanData()
        End If

        '最後に読まれたデータを考慮して処理する

        '最後に読込まれたコードの文字列バイトサイズの取得
        Dim dataSize As Integer = btScanGetDataSize(1)
        ' Result index 1 is treated as the last read code; its report decides which path the rest
        ' of Exec takes.
        If (dataSize <= 0) Then
            ErrorManager.SetError("コードの読取に失敗しました。")
            Return String.Empty
        End If

        Dim data As Byte() = New Byte(dataSize - 1) {}
        Dim reportInfo As New BT_SCAN_REPORT()
        Dim qrReportInfo As New BT_SCAN_QR_REPORT()
        Dim resultCode As Integer = btScanGetData(1, data, reportInfo, qrReportInfo)
        If resultCode <> 0 Then
            ErrorManager.SetError("コードの読取に失敗しました。")
            Return String.Empty
        End If

        ' Kept in a field because SortNormalData matches settings on it and MergeData chooses the
        ' separator from it.
        _lastType = reportInfo.codetype

        ' These types, like the composite codes below, are returned through ReadScanData instead
        ' of being merged.
        If _lastType = BT_SCAN_REPORT.BT_SCAN_TYPE_UPCE Or _lastType = BT_SCAN_REPORT.BT_SCAN_TYPE_UPCA Or _
        _lastType = BT_SCAN_REPORT.BT_SCAN_TYPE_EAN8 Then
            Return ReadableCodeSettings.ReadScanData()
        End If

        ' EAN128複合
        If reportInfo.composite <> 0 Then
            Return ReadableCodeSettings.ReadScanData()
        End If

        ' 連結2次元
        If _lastType = BT_SCAN_REPORT.BT_SCAN_TYPE_QRCODE Then
            ' Any non-zero linkage field marks linked QR mode, so SortData orders by position
            ' instead of by settings.
            If qrReportInfo.count <> 0 OrElse qrReportInfo.parity <> 0 OrElse qrReportInfo.pos <> 0 Then
                _linkedQrFlag = True
            End If
        End If

        ' ReadOut must run before SortData, because both sort routines read the text stored in
        ' _readData.
        If Not (ReadOut()) Then
            ErrorManager.SetError("コードの読取に失敗しました。")
            Return String.Empty
        End If

        If Not (SortData()) Then
            ErrorManager.SetError("コードの読取に失敗しました。")
            Return String.Empty
        End If

        Return MergeData()
    End Function

    ' 複数読取り
    Private Function ReadOut() As Boolean
        _length = 0
        ' Each result is fetched by index, control characters are converted and the bytes are
        ' decoded as Shift_JIS.
        For count = 0 To _count - 1
            Dim dataSize As Integer = btScanGetDataSize(CType(count, UInteger))
            If dataSize <= 0 Then
                Return False
            End If
            Dim data As Byte() = New Byte(dataSize - 1) {}
            Dim reportInfo As New BT_SCAN_REPORT()
            Dim qrReportInfo As New BT_SCAN_QR_REPORT()
            Dim resultCode As Integer = btScanGetData(CType(count, UInteger), data, reportInfo, qrReportInfo)
            If resultCode <> 0 Then
                Return False
            End If
            Dim forSearchingCharacterCode As Byte() = StringUtility.ConvertControlCharacter(data)
            If IsNothing(forSearchingCharacterCode) Then
                Return False
            End If
            Dim str As String = System.Text.Encoding.GetEncoding("shift_jis").GetString(forSearchingCharacterCode, 0, forSearchingCharacterCode.Length)
            _readData(count) = str
            _length += _readData(count).Length
        Next
        ' The limit is checked after every read, on characters rather than bytes; three codes
        ' totalling 9000 characters fail even though each read succeeded.
        If _length > 8192 Then
            Return False
        End If
        Return True
    End Function

    ' バッファソート
    Private Function SortData() As Boolean
        If _linkedQrFlag Then
            Return SortLinkedQrData()
        End If
        Return SortNormalData()
    End Function

    ' 連結2次元バッファソート
    Private Function SortLinkedQrData() As Boolean
        ' The first result's count and parity become the reference that every later part must
        ' match.
        Dim lastQrReportInfo As BT_SCAN_QR_REPORT
        For count = 0 To _count - 1
            Dim dataSize As Integer = btScanGetDataSize(CType(count, UInteger))
            If dataSize <= 0 Then
                ' A zero-size result ends the loop early, and the routine still returns True with
                ' the slots filled so far.
                Exit For
            End If

            Dim data As Byte() = New Byte(dataSize - 1) {}
            Dim reportInfo As New BT_SCAN_REPORT()
            Dim qrReportInfo As New BT_SCAN_QR_REPORT()
            Dim resultCode As Integer = btScanGetData(CType(count, UInteger), data, reportInfo, qrReportInfo)
            If resultCode <> 0 Then
                Return False
            End If

            If qrReportInfo.count = 0 AndAlso qrReportInfo.parity = 0 AndAlso qrReportInfo.pos = 0 Then
                Return False
            End If

            If count = 0 Then
                lastQrReportInfo = qrReportInfo
            Else
                If lastQrReportInfo.count <> qrReportInfo.count Then
                    Return False
                End If

                If lastQrReportInfo.parity <> qrReportInfo.parity Then
                    Return False
                End If

                ' pos is 1-based, so position 3 goes to slot 2; a slot that is already filled
                ' means two parts claim the same position, and the sort fails.
                If _detectData(qrReportInfo.pos - 1) <> String.Empty Then
                    Return False
                End If
            End If
            ' The first part skips the duplicate test and is stored at its position directly.
            _detectData(qrReportInfo.pos - 1) = _readData(count)
        Next
        Return True
    End Function

    ' 通常コードバッファソート
    Private Function SortNormalData() As Boolean

        Dim settingIndex As Integer

        ' The loop runs up to _columnNum inclusive, so reaching that value means no setting had
        ' the last code type.
        For index = 0 To _columnNum
            If index = _columnNum Then
                Return False
            End If
            If _settings(index).CodeType = _lastType Then
                settingIndex = index
                Exit For
            End If
        Next

        If Not (CheckCondition(settingIndex)) Then
            Return False
        End If

        Return True
    End Function

    ' 条件チェック
    Private Function CheckCondition(ByVal settingIndex As Integer) As Boolean
        ' Marks read values already placed, so one value fills at most one step.
        Dim useFlag(3) As Boolean
        useFlag(0) = False
        useFlag(1) = False
        useFlag(2) = False
        useFlag(3) = False

        ' Step order is greedy: each step takes the first unused value whose length lies in
        ' MinDigit..MaxDigit and that fits Restriction; with steps 1–4 and 1–10 digits and reads
        ' "12345678","12", step 0 takes "12" and step 1 takes "12345678".
        For stepIndex = 0 To _count - 1

            Dim stepSetting As FullDetectionStepSetting = _settings(settingIndex).GetStepSetting(stepIndex)

            For dataIndex = 0 To _count - 1
                If Not (useFlag(dataIndex)) AndAlso (stepSetting.MinDigit <= _readData(dataIndex).Length And _readData(dataIndex).Length <= stepSetting.MaxDigit) Then

                    If String.IsNullOrEmpty(stepSetting.Restriction) OrElse StringUtility.IsEqualWildString(_readData(dataIndex), stepSetting.Restriction) Then

                        _detectData(stepIndex) = _readData(dataIndex)
                        useFlag(dataIndex) = True
                        Exit For
                    End If
                End If
            Next

            ' A step that no value satisfies fails the whole check.
            If _detectData(stepIndex).Length = 0 Then
                Return False
            End If
        Next

        Return True
    End Function

    ' バッファマージ
    Private Function MergeData() As String
        Dim str As String = String.Empty
        ' For last type 3, the byte from GetGS1128Separator is decoded as Shift_JIS and put
        ' between the pieces; for other types the pieces are joined directly.
        If _lastType = 3 Then
            Dim separator1 As Byte() = New Byte() {CodeReadDetailSettings.GetGS1128Separator()}
            str = System.Text.Encoding.GetEncoding("shift_jis").GetString(separator1, 0, separator1.Length)
        End If
        Dim sb As New System.Text.StringBuilder
        For count = 0 To _count - 1
            ' A separator is added only once something is already in the builder, so none leads,
            ' and empty slots add no text.
            If 0 < sb.Length AndAlso Not (String.IsNullOrEmpty(str)) Then
                sb.Append(str)
            End If
            sb.Append(_detectData(count))
        Next
        Return sb.ToString()
    End Function
End Class
