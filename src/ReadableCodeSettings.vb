' Static wrappers around scan library settings. The read-enabled code types and the trigger mode
' are passed to property calls through an unmanaged buffer holding one Int32. The resident scan
' service is set and read through direct calls. Failures go to ErrorManager.SetError, and the
' getters then return a default of All, AutoOff or False. ReadScanData fetches the whole scan
' string in one call and is also the path ReadResultProcessor uses for results it does not merge.
Imports Bt.LibDef
Imports Bt.ScanLib
Imports Bt.ScanLib.Control
Imports System.Runtime.InteropServices

''' <summary> 読取系設定クラス </summary>
Public Class ReadableCodeSettings

    'サービス有効
    Private Const ENABLE_SERVICE As Integer = &H1

    'サービス無効
    Private Const DISABLE_SERVICE As Integer = 0

    ''' <summary> 読取可能コードを設定する </summary>
    Public Shared Sub SetReadingParameter(ByVal codeScanEnableValue As App.Enums.ScanEnableCodeType)
        ' The buffer is sized for one Int32, filled, and passed as the property value; Finally
        ' frees it on every path, including the early Exit Sub.
        Dim memoryPtr As IntPtr
        Try
            Dim value As Integer = CInt(codeScanEnableValue)
            memoryPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(value))
            Marshal.WriteInt32(memoryPtr, value)

            ' Uses the same property id that GetReadingParameter reads, so the pair round-trips
            ' the value.
            Dim result As Integer = Setting.btScanSetProperty(3072UI, memoryPtr)
            If result = 0 Then
                Exit Sub
            End If

            ErrorManager.SetError("読取コード種別の設定に失敗しました。")

        Catch ex As Exception
            ErrorManager.SetError("読取コード種別の設定に失敗しました。")

        Finally
            Marshal.FreeCoTaskMem(memoryPtr)
        End Try
    End Sub

    ''' <summary> 読取可能コードを取得する </summary>
    Public Shared Function GetReadingParameter() As App.Enums.ScanEnableCodeType
        Dim memoryPtr As IntPtr
        Dim scanEnables As Integer = 0
        Dim defaultValue As App.Enums.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All

        Try
            memoryPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(scanEnables))

            'プロパティ情報の取得
            Dim result As Integer = Setting.btScanGetProperty(3072UI, memoryPtr)
            ' On failure the default All is returned, not the device's current setting.
            If Not result = 0 Then
                ErrorManager.SetError("読取コード種別の取得に失敗しました。")
                Return defaultValue
            End If

            'データの抜き出し
            scanEnables = Marshal.ReadInt32(memoryPtr)
            ' The raw value is cast without checking, so a combination with no enum name is
            ' returned as it is.
            defaultValue = CType(scanEnables, App.Enums.ScanEnableCodeType)
            Return defaultValue

        Catch ex As Exception
            ErrorManager.SetError("読取コード種別の取得に失敗しました。")
            Return defaultValue
        Finally
            Marshal.FreeCoTaskMem(memoryPtr)
        End Try
    End Function

    ''' <summary> 常駐スキャン機能を設定する </summary>
    Public Shared Sub SetServiceEnable(ByVal isServiceEnable As Boolean)
        Dim serviceEnables As Integer
        If isServiceEnable Then
            serviceEnables = ENABLE_SERVICE
        Else
            serviceEnables = DISABLE_SERVICE
        End If

        Dim result As Integer = Utility.btScanSetServiceEnable(serviceEnables)
        If result = 0 Then
            Exit Sub
        End If
        ErrorManager.SetError("常駐スキャン機能の設定に失敗しました。")
    End Sub

    ''' <summary> 常駐スキャン機能を取得する </summary>
    Public Shared Function GetServiceEnable() As Boolean
        Dim serviceEnables As Integer = 0
        Dim defaultValue As Boolean = False

        Dim result As Integer = Utility.btScanGetServiceEnable(serviceEnables)
        If result = 0 Then
            ' Only exactly 1 counts as enabled; any other value from a successful call gives
            ' False.
            If serviceEnables = ENABLE_SERVICE Then
                Return True
            End If
            Return False
        End If
        ErrorManager.SetError("常駐スキャン機能の取得に失敗しました。")
        Return defaultValue
    End Function

    ''' <summary> 読取モードを設定する </summary>
    ''' <remarks> 読取モードの設定がSDKにて変更された場合に使用可能 </remarks>
    Public Shared Sub SetTriggerMode(ByVal scanMode As App.Enums.TriggerMode)
        Dim memoryPtr As IntPtr
        Try
            ' The enum converts implicitly to its Integer value, which is what gets written to the
            ' buffer.
            Dim value As Integer = scanMode
            memoryPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(value))
            Marshal.WriteInt32(memoryPtr, value)

            ' Uses the same property id that GetTriggerMode reads.
            Dim status As Integer = Setting.btScanSetProperty(4098UI, memoryPtr)
            If status <> 0 Then
                ErrorManager.SetError("読取モードの設定に失敗しました。")
            End If
        Catch ex As Exception
            ErrorManager.SetError("読取モードの設定に失敗しました。")
        Finally
            Marshal.FreeCoTaskMem(memoryPtr)
        End Try
    End Sub

    ''' <summary> 読取モードを取得する </summary>
    ''' <remarks> 読取モードの設定がSDKにて変更された場合に使用可能 </remarks>
    Public Shared Function GetTriggerMode() As App.Enums.TriggerMode
        Dim memoryPtr As IntPtr
        Dim value As Integer = 0
        ' AutoOff is returned whenever the library call fails or throws.
        Dim defaultValue As App.Enums.TriggerMode = App.Enums.TriggerMode.AutoOff
        Try
            memoryPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(value))
            Dim status As Integer = Setting.btScanGetProperty(4098UI, memoryPtr)
            If status <> 0 Then
                ErrorManager.SetError("読取モードの取得に失敗しました。")
                Return defaultValue
            End If
            value = Marshal.ReadInt32(memoryPtr)
            defaultValue = CType(value, App.Enums.TriggerMode)
            Return defaultValue
        Catch ex As Exception
            ErrorManager.SetError("読取モードの取得に失敗しました。")
            Return defaultValue
        Finally
            Marshal.FreeCoTaskMem(memoryPtr)
        End Try
    End Function

    '-------------------------------------------
    'スキャン文字列のみのデータの取得
    '-------------------------------------------
    ''' <summary> 読み取った全ての文字列取得処理 </summary>
    ''' <remarks> btScanGetDataを使用した読取処理との併用不可 </remarks>
    Public Shared Function ReadScanData() As String
        Dim data As Byte()
        Dim stringSize As Integer
        Dim addScanData As String
        Dim resultCode As Integer
        Dim scanCodeType As System.UInt16 = 0

        Try

            '文字列バイトサイズの取得
            stringSize = btScanGetStringSize()

            If (stringSize <= 0) Then
                '読み込みエラーで取得に失敗した場合
                Return String.Empty 'イベントを発生させない為
            End If

            '文字列のバイト数で、dataを作成する
            ' The buffer is sized exactly to the byte count reported above.
            ReDim data(stringSize - 1)

            'データの取得
            resultCode = btScanGetString(data, scanCodeType)
            If (resultCode <> 0) Then
                Return String.Empty 'イベントを発生させない為
            End If

            '制御コードの変換
            Dim forSearchingCharacterCode As Byte() = StringUtility.ConvertControlCharacter(data)
            If IsNothing(forSearchingCharacterCode) Then
                Return String.Empty
            End If

            'データを文字列化
            addScanData = System.Text.Encoding.GetEncoding("shift_jis").GetString(forSearchingCharacterCode, 0, forSearchingCharacterCode.Length)

            Return addScanData
        Catch expt As Exception
        End Try
        ' Reached only after an exception was caught, which is swallowed so callers see just an
        ' empty string.
        Return String.Empty
    End Function

End Class
