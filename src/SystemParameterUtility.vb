''' <summary>
''' Reads and changes terminal settings through the Bt device libraries. It covers firmware and
''' application versions, terminal name, ID, serial number, IP address, backlight, resume, auto
''' power-off, and the key, touch and scan buzzer sounds. The class has no fields; every method is
''' Shared and works only on locals and native buffers. Native-backed methods treat a return code of
''' zero as success; otherwise they record a Japanese message through ErrorManager.SetError and
''' return a fallback rather than throwing, so callers must check ErrorManager to tell a failure
''' from a real value. Backlight and key or touch sound setters read the current structure, change
''' only the requested fields and write the whole structure back, so the other fields keep their
''' device values. Scan buzzer levels are instead written key by key into an INI file that is then
''' reloaded into the scanner with btScanLoadConfig.
''' </summary>
Public Class SystemParameterUtility

#Region "CONSTS"

    ''' <summary>
    ''' On-time written into dwOn of both the key and touch panel sound structures when a non-zero
    ''' level is set; a level of 0 writes 0 here instead.
    ''' </summary>
    Private Const KEY_TOUCH_SOUND_TIME As Integer = 50
    ''' <summary>
    ''' Written as the "ontime" value of a scan buzzer section whenever a non-zero level is set;
    ''' level 0 writes "0" instead.
    ''' </summary>
    Private Const SCANNING_SOUND_TIME As Integer = 100
    ''' <summary>
    ''' Both WriteToSystemSettingFile and LoadSystemSettingFile use this one path, so values written
    ''' key by key are the ones the scanner reloads.
    ''' </summary>
    Private Const SYSTEM_SETTING_FILE_NAME As String = "\FlashDisk\Windows\ReadOutTransaction.ini"

    ''' <summary>
    ''' The success section is written by SetScanningSuccessSoundLevel; the three timeout and cancel
    ''' sections are all written with one shared level by SetScanningErrorSoundLevel.
    ''' </summary>
    Private Const SECTIONNAME_BUZZER_SUCCESS As String = "buzzer_success"
    Private Const SECTIONNAME_BUZZER_SCAN_TIMEOUT As String = "buzzer_scan_timeout"
    Private Const SECTIONNAME_BUZZER_DECODE_TIMEOUT As String = "buzzer_decode_timeout"
    Private Const SECTIONNAME_BUZZER_DECODE_CANCEL As String = "buzzer_decode_cancel"
    Private Const KEYNAME_BUZZER_ONTIME As String = "ontime"
    Private Const KEYNAME_BUZZER_VOLUME As String = "volume"

    ''' <summary>
    ''' Integer values handed to btSetResume for True and False in SetResume.
    ''' </summary>
    Private Const ENABLE_RESUME As Integer = 1
    Private Const DISABLE_RESUME As Integer = 0

    ''' <summary>
    ''' Matched as a substring of the model string returned by the device, not as an exact value.
    ''' </summary>
    Private Const BT_W370_TYPE As String = "BT-W370"

#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

#End Region

#Region "PUBLIC METHOD"

    ''' <summary>
    ''' Dispatches to one private reader per enum value. A value not listed in the Select returns
    ''' String.Empty and records no error. Most readers record their own error on a failed native
    ''' call, so a failure may also return a reader-specific fallback, such as "00000" from
    ''' GetTerminalId.
    ''' </summary>
    Public Shared Function GetSystemParameter(ByVal parameterType As App.Enums.SystemParameterType) As String
        Dim result As String = String.Empty

        Try
            Select Case parameterType

                Case App.Enums.SystemParameterType.FirmwareVersion
                    result = GetFirmwareVersion()

                Case App.Enums.SystemParameterType.TerminalName
                    result = GetTerminalName()

                Case App.Enums.SystemParameterType.TerminalId
                    result = GetTerminalId()

                Case App.Enums.SystemParameterType.SerialNumber
                    result = GetSerialNumber()

                Case App.Enums.SystemParameterType.ApplicationVersion
                    result = GetApplicationVersion()

                Case App.Enums.SystemParameterType.SystemDate
                    result = GetSystemDate()

                Case App.Enums.SystemParameterType.SystemTime
                    result = GetSystemTime()

                Case App.Enums.SystemParameterType.TerminalIpAddress
                    result = GetIpAddress()

            End Select
        Catch ex As Exception
            ' Any exception from a reader lands here. Because result is assigned only after the
            ' reader returns, the method then returns String.Empty.
            ErrorManager.SetError("システム設定の取得に失敗しました。")
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Gets current date
    ''' </summary>
    ''' <returns>Date</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCurrentSystemDate() As DateTime
        ' Local time from the system clock; both GetSystemDate and GetSystemTime format this
        ' value.
        Return Now
    End Function

    ''' <summary>
    ''' Gets Current time
    ''' </summary>
    ''' <returns>Timespan</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCurrentSystemTime() As TimeSpan
        ' Only the time of day is kept, so 14:05:30 on any day gives the same TimeSpan.
        Return Now.TimeOfDay
    End Function

#End Region

#Region "PARAMETER GETTING METHODS"

    ''' <summary>
    ''' btGetSysVersion fills two buffers, but only the first is returned; the second buffer is
    ''' allocated only to satisfy the call and is then discarded.
    ''' </summary>
    Private Shared Function GetFirmwareVersion() As String
        Dim varbuf As System.Text.StringBuilder
        Dim revbuf As System.Text.StringBuilder
        Dim btResult As Integer

        varbuf = New System.Text.StringBuilder()
        revbuf = New System.Text.StringBuilder()

        ' A non-zero result falls through to the error message and String.Empty.
        btResult = Bt.SysLib.Terminal.btGetSysVersion(varbuf, revbuf)
        If btResult = 0 Then
            Return varbuf.ToString()
        End If
        ErrorManager.SetError("システム設定の取得に失敗しました。")

        Return String.Empty
    End Function

    ''' <summary>
    ''' A 4-byte unmanaged buffer, the size of a UInteger, receives handy parameter 10. The method
    ''' returns True only when the call succeeds and the value read is positive.
    ''' </summary>
    Public Shared Function IsSupportBtDesignTool() As Boolean
        Dim ptr As IntPtr
        Dim errorCode As Integer
        Dim resultValue As Integer

        ptr = Runtime.InteropServices.Marshal.AllocCoTaskMem(System.Runtime.InteropServices.Marshal.SizeOf(GetType(UInteger)))
        errorCode = Bt.SysLib.Terminal.btGetHandyParameter(10, ptr)
        ' The value must be copied out before FreeCoTaskMem, because the pointer is invalid
        ' afterwards. It is read even when the call failed, but it is then ignored.
        resultValue = Runtime.InteropServices.Marshal.ReadInt32(ptr)
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr)

        If errorCode = 0 Then
            ' The value is read as a signed Int32, so 1 gives True, while 0 or anything at or
            ' above the sign bit gives False.
            Return 0 < resultValue
        End If

        ErrorManager.SetError("システム設定の取得に失敗しました。")
        Return False
    End Function

    Public Shared Function IsTerminalBtw370() As Boolean
        Dim ptr As IntPtr
        Dim errorCode As Integer
        Dim terminalType As String

        ' Room for 17 UTF-16 characters, that is 34 bytes, for handy parameter 1, which is
        ' returned as a null-terminated Unicode string.
        ptr = Runtime.InteropServices.Marshal.AllocCoTaskMem(17 * System.Text.UnicodeEncoding.CharSize)
        errorCode = Bt.SysLib.Terminal.btGetHandyParameter(1, ptr)
        terminalType = Runtime.InteropServices.Marshal.PtrToStringUni(ptr)
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr)

        If errorCode = 0 Then
            ' Contains is a case-sensitive substring test, so any model string that includes
            ' "BT-W370" with extra characters before or after still returns True.
            Return terminalType.Contains(BT_W370_TYPE)
        End If

        ErrorManager.SetError("システム設定の取得に失敗しました。")
        Return False
    End Function

    Private Shared Function GetTerminalName() As String
        Dim ptr As IntPtr
        Dim errorCode As Integer
        Dim result As String
        Const NAMESIZE As Integer = 32

        ' 32 characters plus one for the terminating null, times 2 bytes per UTF-16 character,
        ' gives a 66-byte buffer.
        ptr = Runtime.InteropServices.Marshal.AllocCoTaskMem((NAMESIZE + 1) * _
                                                             System.Text.UnicodeEncoding.CharSize)
        errorCode = Bt.SysLib.Terminal.btGetHandyParameter(2, _
                                                           ptr)
        ' PtrToStringUni stops at the first null character, so a shorter name returns only its own
        ' characters.
        result = Runtime.InteropServices.Marshal.PtrToStringUni(ptr)
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr)

        If errorCode = 0 Then
            Return result
        End If

        ErrorManager.SetError("システム設定の取得に失敗しました。")

        Return String.Empty
    End Function

    ''' <summary>
    ''' btGetTermId fills the UInt16 by reference. The value is formatted with the invariant culture
    ''' and no padding, so ID 42 returns "42". On failure the method returns "00000" rather than an
    ''' empty string.
    ''' </summary>
    Private Shared Function GetTerminalId() As String
        Dim errorCode As Integer
        Dim result As UInt16 = 0

        errorCode = Bt.SysLib.Terminal.btGetTermId(result)

        If errorCode = 0 Then
            Return result.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If

        ErrorManager.SetError("システム設定の取得に失敗しました。")

        Return "00000"
    End Function

    ''' <summary>
    ''' Follows the same 66-byte Unicode buffer pattern as GetTerminalName, but asks for handy
    ''' parameter 4.
    ''' </summary>
    Private Shared Function GetSerialNumber() As String
        Dim ptr As IntPtr
        Dim errorCode As Integer
        Dim result As String
        Const NAMESIZE As Integer = 32

        ptr = Runtime.InteropServices.Marshal.AllocCoTaskMem((NAMESIZE + 1) * _
                                                             System.Text.UnicodeEncoding.CharSize)
        errorCode = Bt.SysLib.Terminal.btGetHandyParameter(4, _
                                                           ptr)
        result = Runtime.InteropServices.Marshal.PtrToStringUni(ptr)
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr)

        If errorCode = 0 Then
            Return result
        End If

        ErrorManager.SetError("システム設定の取得に失敗しました。")

        Return String.Empty
    End Function

    Private Shared Function GetApplicationVersion() As String
        Dim executingAssembly As Reflection.Assembly

        executingAssembly = Reflection.Assembly.GetExecutingAssembly()

        Return executingAssembly.GetName().Version.ToString()
    End Function

    Private Shared Function GetSystemDate() As String
        ' Date and time are both taken from GetCurrentSystemDate, which is the terminal's Now, and
        ' not from GetCurrentSystemTime.
        Return DateUtility.FormatDate(GetCurrentSystemDate(), _
                                      App.Enums.DatePattern.YYYYMMDD, _
                                      App.Enums.DateSeparator.Slash)
    End Function

    Private Shared Function GetSystemTime() As String
        ' Formats the full DateTime from GetCurrentSystemDate with a seconds-precision pattern,
        ' rather than using the TimeSpan from GetCurrentSystemTime.
        Return TimeUtility.FormatTime(GetCurrentSystemDate(), _
                                      App.Enums.TimeFormat.HoursColonMinutesColonSeconds)
    End Function

    Private Shared Function GetIpAddress() As String
        Dim errorCode As Integer
        Dim param As New Bt.LibDef.BT_NETADPT_IPADDR_PARAM()
        ' AllocHGlobal must be sized to the managed layout of BT_NETADPT_IPADDR_PARAM, because
        ' btGetNetworkAdapter writes that structure into the buffer.
        Dim ptr As IntPtr = Runtime.InteropServices.Marshal.AllocHGlobal(Runtime.InteropServices.Marshal.SizeOf(param))
        Dim result As String

        errorCode = Bt.CommLib.Utility.btGetNetworkAdapter(1, 1, ptr)

        ' PtrToStructure copies the unmanaged bytes into a managed value, which is why the buffer
        ' can be freed right after ipaddress is read.
        param = DirectCast(Runtime.InteropServices.Marshal.PtrToStructure(ptr, GetType(Bt.LibDef.BT_NETADPT_IPADDR_PARAM)),  _
                           Bt.LibDef.BT_NETADPT_IPADDR_PARAM)
        result = param.ipaddress

        Runtime.InteropServices.Marshal.FreeHGlobal(ptr)

        If errorCode = 0 Then
            Return result
        End If

        ErrorManager.SetError("システム設定の取得に失敗しました。")

        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the settings of backlight number 1 into the structure by reference. All of the
    ''' backlight getters and setters start from this call.
    ''' </summary>
    Private Shared Function GetBackLightData() As Bt.LibDef.BT_LCD_BACKLIGHT
        Dim errorCode As Integer
        Dim result As Bt.LibDef.BT_LCD_BACKLIGHT = New Bt.LibDef.BT_LCD_BACKLIGHT()
        Const BACKLIGHT As UInteger = 1

        errorCode = Bt.SysLib.Device.btGetLCDBacklight(BACKLIGHT, result)

        If errorCode = 0 Then
            Return result
        End If

        ErrorManager.SetError("バックライト設定の取得に失敗しました。")

        Return Nothing
    End Function
    Public Shared Function GetBackLightLevelWhenStandby() As Integer
        Dim btBackLightStruct As Bt.LibDef.BT_LCD_BACKLIGHT = GetBackLightData()

        If IsNothing(btBackLightStruct) Then
            Return 1
        End If

        ' Converts the standby level field with CInt; a UInteger above Integer.MaxValue would
        ' raise OverflowException here.
        Return CInt(btBackLightStruct.dwStandby)
    End Function
    Public Shared Function GetBackLightLevelWhenNormal() As Integer
        Dim btBackLightStruct As Bt.LibDef.BT_LCD_BACKLIGHT = GetBackLightData()

        If IsNothing(btBackLightStruct) Then
            Return 1
        End If

        Return CInt(btBackLightStruct.dwNormal)
    End Function

    Public Shared Sub SetBackLightLevel(ByVal backLightLevel As Integer)
        Const BACKLIGHT_NO As UInteger = 1
        Dim btBackLightStruct As Bt.LibDef.BT_LCD_BACKLIGHT = GetBackLightData()
        Dim errorCode As Integer

        If IsNothing(btBackLightStruct) Then
            Exit Sub
        End If
        Try
            ' Only dwNormal is replaced, so the standby level and timeout are written back
            ' unchanged. A negative level such as -1 cannot convert to UInteger, raises
            ' OverflowException, and ends at the error message below.
            btBackLightStruct.dwNormal = CType(backLightLevel, UInteger)

            errorCode = Bt.SysLib.Device.btSetLCDBacklight(BACKLIGHT_NO, btBackLightStruct)
            If errorCode = 0 Then
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        ' Reached both when btSetLCDBacklight returns non-zero and when an exception is caught;
        ' the success path exits early.
        ErrorManager.SetError("バックライト設定の反映に失敗しました。")
    End Sub

    Public Shared Sub SetBackLightTime(ByVal backLightTime As Integer)
        Const BACKLIGHT_NO As UInteger = 1
        Dim btBackLightStruct As Bt.LibDef.BT_LCD_BACKLIGHT = GetBackLightData()
        Dim errorCode As Integer

        If IsNothing(btBackLightStruct) Then
            Exit Sub
        End If
        Try
            ' Only dwTimeout changes; both brightness levels keep the values just read. A negative
            ' time fails the UInteger conversion and reaches the error message below.
            btBackLightStruct.dwTimeout = CType(backLightTime, UInteger)

            errorCode = Bt.SysLib.Device.btSetLCDBacklight(BACKLIGHT_NO, btBackLightStruct)
            If errorCode = 0 Then
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        ErrorManager.SetError("点灯時間の反映に失敗しました。")
    End Sub

    Public Shared Function GetBackLightTime() As Integer
        Dim btBackLightStruct As Bt.LibDef.BT_LCD_BACKLIGHT = GetBackLightData()

        If IsNothing(btBackLightStruct) Then
            ErrorManager.SetError("点灯時間の取得に失敗しました。")
            Return 0
        End If

        ' Returns the timeout field read from the device, converted to Integer.
        Return CInt(btBackLightStruct.dwTimeout)
    End Function

    Public Shared Sub SetResume(ByVal enable As Boolean)
        Dim errorCode As Integer
        Try
            Dim resumeInput As Integer
            If enable = True Then
                ' Maps True to 1 and False to 0 for the native call.
                resumeInput = ENABLE_RESUME
            Else
                resumeInput = DISABLE_RESUME
            End If

            errorCode = Bt.SysLib.Power.btSetResume(resumeInput)
            If errorCode <> 0 Then
                ErrorManager.SetError("レジューム動作の反映に失敗しました。")
                Exit Sub
            End If
        Catch ex As Exception
            ErrorManager.SetError("レジューム動作の反映に失敗しました。")
        End Try
    End Sub

    Public Shared Sub SetAutoPowerOffTime(ByVal autoPowerOffTime As Integer)
        Dim errorCode As Integer
        Try
            ' A negative time fails the UInteger conversion inside the Try block and records the
            ' same message as a non-zero return code.
            errorCode = Bt.SysLib.Power.btSetAutoPowerOFF(CType(autoPowerOffTime, UInteger))

            If errorCode <> 0 Then

                ErrorManager.SetError("オートパワーオフ時間の反映に失敗しました。")
                Exit Sub
            End If
        Catch ex As Exception
            ErrorManager.SetError("オートパワーオフ時間の反映に失敗しました。")
        End Try

    End Sub

    ''' <summary>
    ''' Every path returns the value btGetAutoPowerOFF left in result, whether or not the call
    ''' succeeded. Only ErrorManager shows whether that value is genuine.
    ''' </summary>
    Public Shared Function GetAutoPowerOffTime() As Integer
        Dim errorCode As Integer
        Dim result As UInteger = 0

        Try
            errorCode = Bt.SysLib.Power.btGetAutoPowerOFF(result)
            If errorCode <> 0 Then

                ErrorManager.SetError("オートパワーオフ時間の取得に失敗しました。")
                Return CType(result, Integer)
            End If

            Return CType(result, Integer)
        Catch ex As Exception
            ErrorManager.SetError("オートパワーオフ時間の取得に失敗しました。")
            Return CType(result, Integer)
        End Try

    End Function

    ''' <summary>
    ''' The pattern is a scanner property number, passed unchanged to btScanGetProperty, which
    ''' writes a BT_BUZZER_PARAM into a co-task buffer. The Finally block frees that buffer on every
    ''' path, including the early returns. If allocation throws, structIntPtr is still zero, and
    ''' FreeCoTaskMem on zero does nothing.
    ''' </summary>
    Private Shared Function GetBuzzerData(ByVal pattern As UInteger) As Bt.LibDef.BT_BUZZER_PARAM
        Dim errorCode As Integer
        Dim structIntPtr As IntPtr = Nothing
        Dim structSize As Integer

        Try
            structSize = Runtime.InteropServices.Marshal.SizeOf(GetType(Bt.LibDef.BT_BUZZER_PARAM))
            structIntPtr = Runtime.InteropServices.Marshal.AllocCoTaskMem(structSize)

            errorCode = Bt.ScanLib.Setting.btScanGetProperty(pattern, structIntPtr)
            If errorCode <> 0 Then
                ErrorManager.SetError("バックライト設定の取得に失敗しました。")
                Return Nothing
            End If

            ' PtrToStructure copies the data into a managed value before Finally frees the buffer.
            Return CType(Runtime.InteropServices.Marshal.PtrToStructure(structIntPtr, GetType(Bt.LibDef.BT_BUZZER_PARAM)), _
                         Bt.LibDef.BT_BUZZER_PARAM)
        Catch ex As Exception
            ErrorManager.SetError("バックライト設定の取得に失敗しました。")
            Return Nothing
        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(structIntPtr)
        End Try

    End Function

    ''' <summary>
    ''' Writes data to setting file
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="newValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function WriteToSystemSettingFile(ByVal section As String, ByVal key As String, ByVal newValue As String) As Boolean
        ' Writes one key only and does not touch the scanner; LoadSystemSettingFile must follow
        ' for the value to take effect. Each string is wrapped in a StringBuilder to match the
        ' native signature.
        Dim errorCode As Integer

        'Write new setting data to SystemSetting file
        errorCode = Bt.FileLib.Ini.btIniWriteString(New System.Text.StringBuilder(section), _
                                          New System.Text.StringBuilder(key), _
                                          New System.Text.StringBuilder(newValue), _
                                          New System.Text.StringBuilder(SYSTEM_SETTING_FILE_NAME))
        If errorCode <> 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads data from setting file
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Return True if function is successful</remarks>
    Private Shared Function LoadSystemSettingFile() As Boolean
        ' Reloads the whole INI file at SYSTEM_SETTING_FILE_NAME into the scanner, so it must run
        ' after every write that should take effect.
        Dim errorCode As Integer

        'Loading settings from ReadOutTransaction.ini file
        errorCode = Bt.ScanLib.Setting.btScanLoadConfig(New System.Text.StringBuilder(SYSTEM_SETTING_FILE_NAME))
        If errorCode <> 0 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Level 0 writes only ontime=0 and leaves the stored volume as it was. Any other level writes
    ''' ontime=100 and then the volume; for example, level 3 gives ontime=100 and volume=3. The
    ''' first failed write stops the method and returns False.
    ''' </summary>
    Private Shared Function WriteScanSoundLevel(ByVal soundLevel As Integer, ByVal section As String) As Boolean
        'Write new setting data to SystemSetting file
        If soundLevel = 0 Then
            If WriteToSystemSettingFile(section, KEYNAME_BUZZER_ONTIME, "0") = False Then
                Return False
            End If
        Else
            If WriteToSystemSettingFile(section, KEYNAME_BUZZER_ONTIME, SCANNING_SOUND_TIME.ToString(System.Globalization.CultureInfo.InvariantCulture)) = False Then
                Return False
            End If

            If WriteToSystemSettingFile(section, KEYNAME_BUZZER_VOLUME, soundLevel.ToString(System.Globalization.CultureInfo.InvariantCulture)) = False Then
                Return False
            End If
        End If

        Return True
    End Function

    Public Shared Function GetBuzzerLevelWhenScanningSucceed() As Integer
        ' Property number passed to GetBuzzerData for the success buzzer.
        Const BUZZER_SUCC_NO As UInteger = 4103
        Dim btBuzzerParamStruct As Bt.LibDef.BT_BUZZER_PARAM = GetBuzzerData(BUZZER_SUCC_NO)

        If IsNothing(btBuzzerParamStruct) Then
            Return 1
        End If

        ' A zero on-time reads back as level 0, matching how WriteScanSoundLevel stores level 0;
        ' otherwise the stored volume is the level.
        If btBuzzerParamStruct.dwOn = 0 Then
            Return 0
        End If

        Return btBuzzerParamStruct.bVolume
    End Function

    Public Shared Sub SetScanningSuccessSoundLevel(ByVal soundLevel As Integer)
        If WriteScanSoundLevel(soundLevel, SECTIONNAME_BUZZER_SUCCESS) = False Then
            ErrorManager.SetError("読取時の音量設定の反映に失敗しました。")
            Exit Sub
        End If

        ' Runs only after the INI write succeeded, so a failed write never reloads partly written
        ' values.
        If LoadSystemSettingFile() = False Then
            ErrorManager.SetError("読取時の音量設定の反映に失敗しました。")
            Exit Sub
        End If
    End Sub
    Public Shared Function GetBuzzerLevelWhenScanningError() As Integer
        ' Only this one property is read back, although SetScanningErrorSoundLevel writes the
        ' level to three sections.
        Const BUZZER_ERR_NO As UInteger = 4118
        Dim btBuzzerParamStruct As Bt.LibDef.BT_BUZZER_PARAM = GetBuzzerData(BUZZER_ERR_NO)

        If IsNothing(btBuzzerParamStruct) Then
            Return 1
        End If

        If btBuzzerParamStruct.dwOn = 0 Then
            Return 0
        End If

        Return btBuzzerParamStruct.bVolume
    End Function

    Public Shared Sub SetScanningErrorSoundLevel(ByVal soundLevel As Integer)

        ' The three sections are written in order: cancel, scan timeout, decode timeout. A failure
        ' stops the method, leaving earlier sections written but not yet loaded into the scanner.
        If WriteScanSoundLevel(soundLevel, SECTIONNAME_BUZZER_DECODE_CANCEL) = False Then
            ErrorManager.SetError("読取時の音量設定の反映に失敗しました。")
            Exit Sub
        End If
        If WriteScanSoundLevel(soundLevel, SECTIONNAME_BUZZER_SCAN_TIMEOUT) = False Then
            ErrorManager.SetError("読取時の音量設定の反映に失敗しました。")
            Exit Sub
        End If
        If WriteScanSoundLevel(soundLevel, SECTIONNAME_BUZZER_DECODE_TIMEOUT) = False Then
            ErrorManager.SetError("読取時の音量設定の反映に失敗しました。")
            Exit Sub
        End If


        ' One reload after all three writes applies them together.
        If LoadSystemSettingFile() = False Then
            ErrorManager.SetError("読取時の音量設定の反映に失敗しました。")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' btGetKeySound fills the key sound structure by reference. Its dwOn and bVolume fields are
    ''' the ones the sound getters and setters read and change.
    ''' </summary>
    Private Shared Function GetKeyOperationSoundData() As Bt.LibDef.BT_TOUCH_SOUND
        Dim errorCode As Integer
        Dim keyButtonParam As Bt.LibDef.BT_TOUCH_SOUND = New Bt.LibDef.BT_TOUCH_SOUND()

        errorCode = Bt.SysLib.Device.btGetKeySound(keyButtonParam)

        If errorCode <> 0 Then
            ErrorManager.SetError("キー操作音の設定の取得に失敗しました。")
            Return Nothing
        End If

        Return keyButtonParam
    End Function

    ''' <summary>
    ''' Same pattern as GetKeyOperationSoundData, but it reads the touch panel sound through
    ''' btGetTouchpanelSound.
    ''' </summary>
    Private Shared Function GetTouchOperationSoundData() As Bt.LibDef.BT_TOUCH_SOUND
        Dim errorCode As Integer
        Dim touchPanelParam As Bt.LibDef.BT_TOUCH_SOUND = New Bt.LibDef.BT_TOUCH_SOUND()

        errorCode = Bt.SysLib.Device.btGetTouchpanelSound(touchPanelParam)

        If errorCode = 0 Then
            Return touchPanelParam
        End If

        ErrorManager.SetError("タッチパネル操作音の設定の取得に失敗しました。")
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the key sound is read. SetOperationSoundLevel writes the same level to both key and
    ''' touch sounds, so the key value stands for both.
    ''' </summary>
    Public Shared Function GetOperationSoundSettings() As Integer
        Dim btKeyButtonParam As Bt.LibDef.BT_TOUCH_SOUND = GetKeyOperationSoundData()

        If IsNothing(btKeyButtonParam) Then
            Return 1
        End If

        If btKeyButtonParam.dwOn = 0 Then
            Return 0
        End If

        Return btKeyButtonParam.bVolume
    End Function

    ''' <summary>
    ''' Reads both structures first, so only dwOn and bVolume change and any other fields are
    ''' written back as read.
    ''' </summary>
    Public Shared Sub SetOperationSoundLevel(ByVal soundLevel As Integer)
        Dim btKeyButtonParam As Bt.LibDef.BT_TOUCH_SOUND = GetKeyOperationSoundData()
        Dim btTouchPanelParam As Bt.LibDef.BT_TOUCH_SOUND = GetTouchOperationSoundData()
        Dim errorCode As Integer

        If IsNothing(btKeyButtonParam) Then
            Exit Sub
        End If
        If IsNothing(btTouchPanelParam) Then
            Exit Sub
        End If

        Try

            If soundLevel = 0 Then
                ' Level 0 only switches the sound off through dwOn; the previous volume stays in
                ' bVolume.
                btKeyButtonParam.dwOn = 0
                btTouchPanelParam.dwOn = 0
            Else
                ' CByte raises OverflowException for levels below 0 or above 255, which the Catch
                ' block turns into the error message.
                btKeyButtonParam.bVolume = CByte(soundLevel)
                btKeyButtonParam.dwOn = KEY_TOUCH_SOUND_TIME
                btTouchPanelParam.bVolume = CByte(soundLevel)
                btTouchPanelParam.dwOn = KEY_TOUCH_SOUND_TIME
            End If

            errorCode = Bt.SysLib.Device.btSetKeySound(btKeyButtonParam)

            If errorCode <> 0 Then
                ErrorManager.SetError("キータッチ操作音の設定に失敗しました。")
                Exit Sub
            End If

            ' The key sound has already been applied by this point, so a failure here leaves the
            ' key and touch sounds at different settings.
            errorCode = Bt.SysLib.Device.btSetTouchpanelSound(btTouchPanelParam)

            If errorCode <> 0 Then
                ErrorManager.SetError("キータッチ操作音の設定に失敗しました。")
                Exit Sub
            End If
        Catch
            ErrorManager.SetError("キータッチ操作音の設定に失敗しました。")
        End Try


    End Sub

#End Region

End Class
