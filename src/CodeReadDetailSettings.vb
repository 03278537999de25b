''' <summary>
''' Reads and changes the scanner's detailed code-reading settings through the scanner library's
''' property calls: inverse and mirror reading, read range, illumination and external lights with
''' their brightness, 3D mode, live view, the distance LED, multi-stage reading, and the separators
''' for multi-stage, GS1-128 and composite codes. All members are Shared, and the class keeps no
''' state of its own. Each setter allocates unmanaged memory, writes an Int32 or a structure into
''' it, calls btScanSetProperty with one property ID and frees the memory in Finally; each getter
''' does the same with btScanGetProperty and reads the buffer back. Failed calls and caught
''' exceptions are reported through ErrorManager.SetError, and getters then return a fixed fallback
''' value. Several public getters are thin views over a private getter that fetches a whole
''' structure, and the GS1-128 and composite separator setters read that structure first and change
''' only the separator before writing it back.
''' </summary>
Public Class CodeReadDetailSettings

    ''' <summary>
    ''' 反転設定マスク
    ''' </summary>
    Const MASK_SCAN_INVERSE As Integer = 3

    ''' <summary>
    ''' ミラー設定マスク
    ''' </summary>
    Const MASK_SCAN_MIRROR As Integer = 12

    ''' <summary>
    ''' GS1-128最小桁数設定：最小値
    ''' </summary>
    Const MIN_GS1128_MIN As UShort = 1

    ''' <summary>
    ''' GS1-128最小桁数設定：最大値
    ''' </summary>
    Const MAX_GS1128_MIN As UShort = 100

    ''' <summary>
    ''' GS1-128最小桁数のデフォルト値
    ''' </summary>
    Const DEFAULT_GS1128_MIN As UShort = 1

    ''' <summary>
    ''' GS1-128最大桁数設定の最大値
    ''' </summary>
    Const MAX_GS1128_MAX As UShort = 100

    ''' <summary>
    ''' GS1-128最大桁数のデフォルト値
    ''' </summary>
    Const DEFAULT_GS1128_MAX As UShort = 100

    ''' <summary>
    ''' 反転コード設定を更新します。
    ''' </summary>
    ''' <param name="scanInverse">反転読み取り設定</param>
    ''' <param name="scanMirror">ミラー読み取り設定</param>
    Public Shared Sub SetScanInverse(
        ByVal scanInverse As App.Enums.ScanInverseType,
        ByVal scanMirror As App.Enums.ScanMirrorType)
        ' The inverse and mirror settings share one 32-bit property value, so the two enum values
        ' are merged with a bitwise Or; for example, inverse 2 and mirror 4 give 6. GetScanInverse
        ' splits them again with masks 3 and 12, so each enum value comes back intact only if it
        ' stays inside its own mask bits.
        Dim option_data As Integer = CInt(scanInverse) Or CInt(scanMirror)

        ' Starting at IntPtr.Zero lets the Finally block run even when allocation is never
        ' reached, because FreeCoTaskMem ignores a zero pointer.
        Dim ptr_setting = IntPtr.Zero

        Try
            ' Allocates 4 bytes, the size of an Integer, as the buffer the native setter reads the
            ' value from.
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, option_data)
            ' The library reports success with BT_ERROR_NONE; any other return code is reported as
            ' a failure and the method exits, and Finally still frees the buffer.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_INVERSE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("反転コード読み取りの設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ' Exceptions from marshalling or from the native call get the same message as a failed
            ' return code, so callers see one failure path and nothing is rethrown.
            ErrorManager.SetError("反転コード読み取りの設定に失敗しました。")

        Finally
            ' Runs on success, on the early Return and after an exception, so the unmanaged buffer
            ' is released on every path.
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 反転コードの設定を取得します。
    ''' </summary>
    ''' <param name="scanInverse">反転読み取り設定</param>
    ''' <param name="scanMirror">ミラー読み取り設定</param>
    Public Shared Sub GetScanInverse(
        ByRef scanInverse As App.Enums.ScanInverseType,
        ByRef scanMirror As App.Enums.ScanMirrorType)

        ' The native getter writes the current value into the buffer, and the buffer is then read
        ' back as a signed 32-bit integer into this variable.
        Dim option_data As UInteger = 0

        Dim ptr_setting = IntPtr.Zero

        Try
            ' The buffer is left uninitialised; btScanGetProperty fills it before it is read.
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_INVERSE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("反転コード読み取りの取得に失敗しました。")
                ' On failure the ByRef arguments keep whatever values the caller passed in.
                Return
            End If

            option_data = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            ' Mask 3 keeps bits 0 and 1, and mask 12 keeps bits 2 and 3. For a stored value of 6,
            ' inverse becomes 6 And 3 = 2 and mirror becomes 6 And 12 = 4, which reverses the Or
            ' in SetScanInverse.
            scanInverse = option_data And MASK_SCAN_INVERSE
            scanMirror = option_data And MASK_SCAN_MIRROR

        Catch ex As Exception
            ErrorManager.SetError("反転コード読み取りの取得に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 読取範囲を設定します。
    ''' </summary>
    ''' <param name="scanRange">読取範囲</param>
    Public Shared Sub SetScanRange(
        ByVal scanRange As App.Enums.ScanRangeType
    )

        Dim ptr_setting = IntPtr.Zero

        Try
            ' The enum value is passed through unchanged as the 32-bit read-mode property.
            Dim option_data As Integer = scanRange
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, option_data)
            ' Read mode is the device property behind the read range, and GetScanRange reads the
            ' same ID back.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_READMODE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読取範囲の設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("読取範囲の設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 読取範囲を取得します。
    ''' </summary>
    ''' <returns>読取範囲</returns>
    Public Shared Function GetScanRange() As App.Enums.ScanRangeType
        Dim option_data As UInteger = 0
        ' ScanRangeType.First is returned when the read fails or throws, so every path returns a
        ' value.
        Dim scanRange As App.Enums.ScanRangeType = App.Enums.ScanRangeType.First

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            ' Reads the same read-mode property that SetScanRange writes.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_READMODE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読取範囲の取得に失敗しました。")
                Return scanRange
            End If

            option_data = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            ' The raw device number is converted to the enum as it is, with no check against the
            ' enum's members.
            scanRange = option_data

            Return scanRange

        Catch ex As Exception
            ErrorManager.SetError("読取範囲の取得に失敗しました。")
            Return scanRange

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' 読み取り時照明制御の制御を行ないます。
    ''' </summary>
    ''' <param name="lightingEnabled">読み取り時照明制御を行う場合は<c>True</c>、行わない場合は<c>False</c></param>
    Public Shared Sub SetIllumination(
        ByVal lightingEnabled As Boolean
    )
        ' Convert.ToInt32 maps True to 1 and False to 0, which matches GetIllumination treating
        ' only 1 as enabled.
        Dim option_data As Integer = Convert.ToInt32(lightingEnabled)

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, option_data)
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_SCAN_LIGHT_ILL_CONTRAL), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読み取り時照明制御の設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("読み取り時照明制御の設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 読み取り時照明制御の取得を行います。
    ''' </summary>
    ''' <returns>読み取り時照明制御を行う場合は<c>True</c>、行わない場合は<c>False</c></returns>
    Public Shared Function GetIllumination() As Boolean
        Dim option_data As UInteger = 0

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            ' Uses the same property ID as SetIllumination, so the 0/1 value round-trips between
            ' the two methods.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_SCAN_LIGHT_ILL_CONTRAL), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読み取り時照明制御の取得に失敗しました。")
                ' A failed read reports True here, while the live view and distance LED getters
                ' report False on failure.
                Return True
            End If

            option_data = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            If option_data = 1 Then
                Return True
            End If

            ' 設定が1（読み取り中に照明制御を行う）以外の場合はすべて False として扱う
            Return False
        Catch ex As Exception
            ErrorManager.SetError("読み取り時照明制御の取得に失敗しました。")
            ' The exception path matches the failed-call path and also returns True.
            Return True

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' 外部照明を設定します。
    ''' </summary>
    ''' <param name="externalIllumination">外部照明有効フラグ</param>
    Public Shared Sub SetExternalIllumination(
        ByVal externalIllumination As Integer
    )

        Dim ptr_setting = IntPtr.Zero

        Try
            ' The flag word is written as given, with no range or bit check.
            ' GetExternalIllumination returns it the same way, and the four lighting checks below
            ' test its bits 1, 2, 4 and 8.
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(externalIllumination))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, externalIllumination)
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_EXT_LIGHT_CONTRAL), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("外部照明の設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("外部照明の設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 外部照明を取得します。
    ''' </summary>
    ''' <returns>外部照明有効フラグ</returns>
    Public Shared Function GetExternalIllumination() As Integer
        ' Fallback for a failed or throwing read. 128 (&H80) has none of the bits 1, 2, 4 or 8
        ' set, so after a failed read each of the four lighting checks reports False.
        Dim externalIllumination As Integer = &H80

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(externalIllumination))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_EXT_LIGHT_CONTRAL), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("外部照明の取得に失敗しました。")
                Return externalIllumination
            End If

            ' The raw flag word is returned unchanged; the per-light methods below interpret its
            ' bits.
            externalIllumination = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            Return externalIllumination
        Catch ex As Exception
            ErrorManager.SetError("外部照明の取得に失敗しました。")
            Return externalIllumination

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' 同軸照明が有効かどうかを取得します。
    ''' </summary>
    ''' <returns>同軸照明が有効な場合、<c>True</c>。無効な場合、<c>False</c></returns>
    Public Shared Function GetCoaxialLightingEnabled() As Boolean
        ' Each call does a fresh device read through GetExternalIllumination, and bit value 1
        ' marks coaxial lighting. For a stored value of 5 (1 + 4), this returns True, and so does
        ' the low-angle check.
        Dim externalIllumination = GetExternalIllumination()
        Return (externalIllumination And 1) <> 0
    End Function

    ''' <summary>
    ''' マルチアングル照明が有効かどうかを取得します。
    ''' </summary>
    ''' <returns>マルチアングル照明が有効な場合、<c>True</c>。無効な場合、<c>False</c></returns>
    Public Shared Function GetMultiAngleLightingEnabled() As Boolean
        ' Bit value 2 marks multi-angle lighting; for a stored value of 5 this gives 5 And 2 = 0,
        ' so the result is False.
        Dim externalIllumination = GetExternalIllumination()
        Return (externalIllumination And 2) <> 0
    End Function

    ''' <summary>
    ''' 傾斜照明が有効かどうかを取得します。
    ''' </summary>
    ''' <returns>傾斜照明が有効な場合、<c>True</c>。無効な場合、<c>False</c></returns>
    Public Shared Function GetLowAngleLightingEnabled() As Boolean
        ' Bit value 4 marks low-angle lighting; for a stored value of 5 this gives 5 And 4 = 4, so
        ' the result is True.
        Dim externalIllumination = GetExternalIllumination()
        Return (externalIllumination And 4) <> 0
    End Function

    ''' <summary>
    ''' 3D照明が有効かどうかを取得します。
    ''' </summary>
    ''' <returns>3D照明が有効な場合、<c>True</c>。無効な場合、<c>False</c></returns>
    Public Shared Function GetThreeDLightingEnabled() As Boolean
        ' Bit value 8 marks 3D lighting. Nothing is cached, so checking all four lights costs four
        ' separate device reads.
        Dim externalIllumination = GetExternalIllumination()
        Return (externalIllumination And 8) <> 0
    End Function

    ''' <summary>
    ''' 照明ターゲット輝度値を設定します。
    ''' </summary>
    ''' <param name="coaxial">同軸輝度値</param>
    ''' <param name="multiAngle">マルチアングル輝度値</param>
    ''' <param name="lowAngle">傾斜輝度値</param>
    ''' <param name="threeD">3D輝度値</param>
    ''' <param name="targetArea">ターゲットに設定する内部設定値</param>
    Public Shared Sub SetExtLightBrightness(
        ByVal coaxial As Short,
        ByVal multiAngle As Short,
        ByVal lowAngle As Short,
        ByVal threeD As Short,
        ByVal targetArea As Short
    )

        Dim ptr_setting = IntPtr.Zero

        Try
            ' The whole brightness structure is sent in one call, so every field must be filled
            ' before the write, including the one this method has no parameter for.
            Dim option_data As Bt.LibDef.BT_SCAN_EXT_LIGHT_BRIGHTNESS
            option_data.BrightnessNormal = coaxial
            option_data.BrightnessMulti = multiAngle
            option_data.BrightnessLow = lowAngle
            option_data.Brightness3D = threeD
            ' GetNoLightBrightness reads this same property before the write. If that read fails,
            ' an error is recorded and this field gets the default value of a new structure, but
            ' the write still goes ahead.
            option_data.BrightnessNolight = GetNoLightBrightness() ' 未対応デバイス指定は既存の値を壊さないよう現在の値を指定する
            option_data.Area = targetArea
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            ' StructureToPtr copies the managed structure into the buffer in its marshalled
            ' layout; False is passed because the freshly allocated buffer holds no earlier
            ' structure to release.
            Runtime.InteropServices.Marshal.StructureToPtr(option_data, ptr_setting, False)
            ' EXT_LIGHT_SETVALUE is the property GetTargetBrightness reads, so the brightness
            ' getters below return what this call stored.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_EXT_LIGHT_SETVALUE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("照明ターゲット輝度値の設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("照明ターゲット輝度値の設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub


    ''' <summary>
    ''' ターゲット輝度設定の取得を行います。
    ''' </summary>
    ''' <returns>ターゲット輝度の設定</returns>
    Private Shared Function GetTargetBrightness() As Bt.LibDef.BT_SCAN_EXT_LIGHT_BRIGHTNESS
        ' A new structure starts with default field values, and callers receive it in that state
        ' if the read fails or throws.
        Dim optionData As New Bt.LibDef.BT_SCAN_EXT_LIGHT_BRIGHTNESS
        Dim ptr_setting = IntPtr.Zero

        Try
            ' The buffer is sized from the marshalled layout of the structure, so the native
            ' getter can fill every field.
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(optionData))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_EXT_LIGHT_SETVALUE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("照明ターゲット輝度値の取得に失敗しました。")
                Return optionData
            End If

            ' PtrToStructure builds a new structure from the buffer; the Object it returns is
            ' converted back to the structure type on assignment.
            optionData = Runtime.InteropServices.Marshal.PtrToStructure(ptr_setting, GetType(Bt.LibDef.BT_SCAN_EXT_LIGHT_BRIGHTNESS))
            Return optionData

        Catch ex As Exception
            ErrorManager.SetError("照明ターゲット輝度値の取得に失敗しました。")
            Return optionData

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' 未設定時の輝度値 を取得します。
    ''' </summary>
    ''' <returns>未設定時の輝度値</returns>
    Public Shared Function GetNoLightBrightness() As Short
        ' Each field getter calls GetTargetBrightness, so every call is a separate read of the
        ' whole structure; reading all six fields costs six device reads.
        Return GetTargetBrightness.BrightnessNolight
    End Function

    ''' <summary>
    ''' 同軸照明の輝度値 を取得します。
    ''' </summary>
    ''' <returns>同軸照明の輝度値</returns>
    Public Shared Function GetCoaxialBrightness() As Short
        ' BrightnessNormal is the field SetExtLightBrightness fills from its coaxial argument.
        Return GetTargetBrightness.BrightnessNormal
    End Function

    ''' <summary>
    ''' マルチアングルの輝度値 を取得します。
    ''' </summary>
    ''' <returns>マルチアングルの輝度値</returns>
    Public Shared Function GetMultiBrightness() As Short
        ' BrightnessMulti is the field SetExtLightBrightness fills from its multiAngle argument.
        Return GetTargetBrightness.BrightnessMulti
    End Function

    ''' <summary>
    ''' 傾斜の輝度値 を取得します。
    ''' </summary>
    ''' <returns>傾斜の輝度値</returns>
    Public Shared Function GetLowBrightness() As Short
        ' BrightnessLow is the field SetExtLightBrightness fills from its lowAngle argument.
        Return GetTargetBrightness.BrightnessLow
    End Function

    ''' <summary>
    ''' 3Dの輝度値 を取得します。
    ''' </summary>
    ''' <returns>3Dの輝度値</returns>
    Public Shared Function GetThreeDBrightness() As Short
        ' Brightness3D is the field SetExtLightBrightness fills from its threeD argument.
        Return GetTargetBrightness.Brightness3D
    End Function

    ''' <summary>
    ''' ターゲットに設定する内部設定値 を取得します。
    ''' </summary>
    ''' <returns>ターゲットに設定する内部設定値</returns>
    Public Shared Function GetTargetArea() As Short
        ' Area is the field SetExtLightBrightness fills from its targetArea argument.
        Return GetTargetBrightness.Area
    End Function

    ''' <summary>
    ''' 3D設定を設定します。
    ''' </summary>
    ''' <param name="scan3D">3D設定</param>
    Public Shared Sub SetScan3D(
        ByVal scan3D As App.Enums.Scan3D
    )
        ' CInt turns the enum into a 4-byte Integer, the size the buffer is allocated for.
        Dim option_data = CInt(scan3D)

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, option_data)
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_SETTING_3D), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("3D設定の設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("3D設定の設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 3D設定を取得します。
    ''' </summary>
    ''' <returns>3D設定 </returns>
    Public Shared Function GetScan3D() As App.Enums.Scan3D
        ' ConcaveAndConvex is the value returned when the read fails or throws.
        Dim scan3D As App.Enums.Scan3D = App.Enums.Scan3D.ConcaveAndConvex

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(scan3D))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_SETTING_3D), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("3D設定の取得に失敗しました。")
                Return scan3D
            End If
            ' The Integer from ReadInt32 is converted to the enum on assignment, without a
            ' membership check.
            scan3D = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            Return scan3D
        Catch ex As Exception
            ErrorManager.SetError("3D設定の取得に失敗しました。")
            Return scan3D

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try

    End Function

    ''' <summary>
    ''' 読み取り中ライブビュー制御を設定します。
    ''' </summary>
    ''' <param name="liveViewEnabled">読み取り中ライブビュー制御を行う場合はTrue。行わない場合はFalse。</param>
    Public Shared Sub SetLiveViewEnabled(ByVal liveViewEnabled As Boolean)
        ' True becomes 1 and False becomes 0; GetLiveViewEnabled reads only 1 back as True.
        Dim option_data As Integer = Convert.ToInt32(liveViewEnabled)

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, option_data)
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_LIVEVIEW), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読み取り中ライブビュー制御の設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("読み取り中ライブビュー制御の設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 読み取り中ライブビュー制御を取得します。
    ''' </summary>
    ''' <returns>制御を行う場合はTrue。行わない場合はFalse。</returns>
    Public Shared Function GetLiveViewEnabled() As Boolean
        Dim option_data As UInteger = 0

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_LIVEVIEW), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読み取り中ライブビュー制御の取得に失敗しました。")
                ' A failed read reports False, so live view control is treated as off.
                Return False
            End If

            option_data = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            If option_data = 1 Then
                Return True
            End If

            ' 設定が1（読み取り中にライブビュー表示を行う）以外の場合はすべて行わない（False）として扱う
            Return False
        Catch ex As Exception
            ErrorManager.SetError("読み取り中ライブビュー制御の取得に失敗しました。")
            Return False

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' 読み取り中の読取距離LED制御を設定します。
    ''' </summary>
    ''' <param name="liveViewEnabled">読み取り中読取距離LED制御を行う場合は<c>True</c>、行わない場合は<c>False</c></param>
    Public Shared Sub SetDistanceLedEnabled(ByVal liveViewEnabled As Boolean)
        ' True becomes 1 and False becomes 0 for the distance LED property; GetDistanceLedEnabled
        ' reads only 1 back as True.
        Dim option_data As Integer = Convert.ToInt32(liveViewEnabled)

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, option_data)
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_CONTRALDISTANCELED), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読み取り中読取距離LED制御の設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("読み取り中読取距離LED制御の設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 読み取り中の読取距離LED制御を取得します。
    ''' </summary>
    ''' <returns>制御を行う場合は<c>True</c>、行わない場合は<c>False</c></returns>
    Public Shared Function GetDistanceLedEnabled() As Boolean
        Dim option_data As UInteger = 0

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_CONTRALDISTANCELED), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("読み取り中読取距離LED制御の取得に失敗しました。")
                ' A failed read reports False, as the live view getter does and GetIllumination
                ' does not.
                Return False
            End If

            option_data = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            If option_data = 1 Then
                Return True
            End If

            ' 設定が1（読み取り中に読取距離LED制御を行う）以外の場合はすべて False として扱う
            Return False
        Catch ex As Exception
            ErrorManager.SetError("読み取り中読取距離LED制御の取得に失敗しました。")
            Return False

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' 多段読み設定を設定します。
    ''' </summary>
    ''' <param name="fullDetectionCount">多段読みコードセット数</param>
    ''' <param name="fullDetectionSettings">多段読み設定</param>
    Public Shared Sub SetFullDetectionSetting(
        ByVal fullDetectionCount As Integer,
        ByVal fullDetectionSettings() As FullDetectionSetting
    )
        ' A missing array, or one with fewer than
        ' BackupTerminalSettings.MAX_COUNT_FULL_DETECTION_SETTING entries, records an error before
        ' any allocation, and nothing is sent to the device.
        If fullDetectionSettings Is Nothing OrElse fullDetectionSettings.Length < BackupTerminalSettings.MAX_COUNT_FULL_DETECTION_SETTING Then
            ErrorManager.SetError("多段読みの設定に失敗しました。")
            Return
        End If

        Dim ptr_setting = IntPtr.Zero

        Try
            Dim option_data As New Bt.LibDef.BT_SCAN_FD_SET_PARAM
            ' typecount is copied as given, without a range check.
            option_data.typecount = fullDetectionCount
            ' The native structure holds four code sets (indices 0 to 3), and the loop below fills
            ' and sends all four whatever typecount says; input entries past index 3 are not sent.
            option_data.codeset = New Bt.LibDef.BT_SCAN_FD_CODESET_PARAM(3) {}


            ' Each code set carries a code type, a step count and minimum and maximum digit counts
            ' for four steps. GetStepSetting(0) to GetStepSetting(3) map to min1/max1 through
            ' min4/max4, and GetFullDetectionSetting applies the same mapping in reverse.
            For i As Integer = 0 To 3
                option_data.codeset(i).type = fullDetectionSettings(i).CodeType
                option_data.codeset(i).codecount = fullDetectionSettings(i).StepCount
                option_data.codeset(i).min1 = fullDetectionSettings(i).GetStepSetting(0).MinDigit
                option_data.codeset(i).max1 = fullDetectionSettings(i).GetStepSetting(0).MaxDigit
                option_data.codeset(i).min2 = fullDetectionSettings(i).GetStepSetting(1).MinDigit
                option_data.codeset(i).max2 = fullDetectionSettings(i).GetStepSetting(1).MaxDigit
                option_data.codeset(i).min3 = fullDetectionSettings(i).GetStepSetting(2).MinDigit
                option_data.codeset(i).max3 = fullDetectionSettings(i).GetStepSetting(2).MaxDigit
                option_data.codeset(i).min4 = fullDetectionSettings(i).GetStepSetting(3).MinDigit
                option_data.codeset(i).max4 = fullDetectionSettings(i).GetStepSetting(3).MaxDigit
            Next

            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.StructureToPtr(option_data, ptr_setting, False)
            ' One call replaces the whole multi-stage configuration on the device.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_FULL_DECODE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("多段読みの設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("多段読みの設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 多段読み設定を取得します。
    ''' </summary>
    Public Shared Function GetFullDetectionSetting() As FullDetectionSetting()
        ' Declares four slots, all Nothing until filled. A failed read returns the array with
        ' every slot still Nothing, and an exception part-way through the loop returns it with
        ' only the earlier slots filled.
        Dim result(3) As FullDetectionSetting

        Dim ptr_setting = IntPtr.Zero

        Dim optionData As New Bt.LibDef.BT_SCAN_FD_SET_PARAM
        optionData.codeset = New Bt.LibDef.BT_SCAN_FD_CODESET_PARAM(3) {}

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(optionData))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_FULL_DECODE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("多段読みの取得に失敗しました。")
                Return result
            End If

            ' The buffer is converted into a new structure, replacing the pre-built one.
            optionData = Runtime.InteropServices.Marshal.PtrToStructure(ptr_setting, optionData.GetType)

            For i As Integer = 0 To 3
                ' A separate FullDetectionSetting object is created for each of the four slots.
                Dim settings As New FullDetectionSetting
                settings.CodeType = optionData.codeset(i).type
                settings.StepCount = optionData.codeset(i).codecount
                settings.GetStepSetting(0).MinDigit = optionData.codeset(i).min1
                settings.GetStepSetting(0).MaxDigit = optionData.codeset(i).max1
                settings.GetStepSetting(1).MinDigit = optionData.codeset(i).min2
                settings.GetStepSetting(1).MaxDigit = optionData.codeset(i).max2
                settings.GetStepSetting(2).MinDigit = optionData.codeset(i).min3
                settings.GetStepSetting(2).MaxDigit = optionData.codeset(i).max3
                settings.GetStepSetting(3).MinDigit = optionData.codeset(i).min4
                settings.GetStepSetting(3).MaxDigit = optionData.codeset(i).max4
                result(i) = settings
            Next
            Return result
        Catch ex As Exception
            ErrorManager.SetError("多段読みの取得に失敗しました。")
            Return result

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' 多段読みセパレーター設定を設定します。
    ''' </summary>
    ''' <param name="separator">セパレーター</param>
    Public Shared Sub SetFullDetectionSeparator(ByVal separator As Byte)
        ' The byte is widened because the property is written as an Int32; for example, separator
        ' 44 is sent as the 32-bit integer 44.
        Dim option_data As Integer = Convert.ToInt32(separator)

        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Runtime.InteropServices.Marshal.WriteInt32(ptr_setting, option_data)
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_TYPESEPARATOR), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("多段読みのセパレーターの設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("多段読みのセパレーターの設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' 多段読みセパレーター設定を取得します。
    ''' </summary>
    ''' <returns>セパレーター</returns>
    Public Shared Function GetFullDetectionSeparator() As Byte
        Dim option_data As UInteger = 0
        ' 0 is returned if the read fails or throws.
        Dim ret As Byte = 0
        Dim ptr_setting = IntPtr.Zero

        Try
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(option_data))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_TYPESEPARATOR), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("多段読みのセパレーターの取得に失敗しました。")
                Return ret
            End If

            ' The 32-bit device value is narrowed to Byte on assignment.
            ret = Runtime.InteropServices.Marshal.ReadInt32(ptr_setting)
            Return ret
        Catch ex As Exception
            ErrorManager.SetError("多段読みのセパレーターの取得に失敗しました。")
            Return ret

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' GS1-128設定を取得します。
    ''' </summary>
    ''' <returns>設定</returns>
    Private Shared Function GetGS1128CodeSettings() As Bt.LibDef.BT_CODESET_GS128
        ' Returned with default fields on failure. GetGS1128Separator then returns that default
        ' separator field, and SetGS1128Separator stops when it finds the recorded error.
        Dim codeSettings As New Bt.LibDef.BT_CODESET_GS128
        Dim ptr_setting = IntPtr.Zero
        Try

            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(codeSettings))
            ' Reads the whole GS1-128 parameter block; the public methods use only its separator,
            ' plus its digit limits when writing.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_GS128_CODE_PARAM), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("GS1-128のセパレーターの取得に失敗しました。")
                Return codeSettings
            End If
            codeSettings = Runtime.InteropServices.Marshal.PtrToStructure(ptr_setting, codeSettings.GetType)
            Return codeSettings

        Catch ex As Exception
            ErrorManager.SetError("GS1-128のセパレーターの取得に失敗しました。")
            Return codeSettings

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' GS1-128セパレーター設定を設定します。
    ''' </summary>
    ''' <param name="separator">セパレーター</param>
    Public Shared Sub SetGS1128Separator(ByVal separator As Byte)
        Dim ptr_setting = IntPtr.Zero

        Try
            ' The whole GS1-128 parameter block is written back, so the current block is fetched
            ' first and only the separator is changed. If the fetch fails, its error is kept and
            ' nothing is written.
            Dim settings = GetGS1128CodeSettings()
            Dim readError As String = ErrorManager.GetError()
            ' When an error is present after the read, the same message is set again and the
            ' method returns before allocating or writing anything.
            If readError <> Nothing Then
                ErrorManager.SetError(readError)
                Return
            End If
            ' 無変換で作り直すと開始・終了コードの設定値が不正値であった場合、設定できなくなってしまう
            ' そのため、不正な範囲の値である場合にデフォルト値を設定する
            If MIN_GS1128_MIN > settings.min OrElse settings.min > MAX_GS1128_MIN Then
                ' min must lie in the range 1 to 100: a stored 0 or 150 becomes 1, while 40 stays
                ' 40.
                settings.min = DEFAULT_GS1128_MIN ' GS1128最小桁数[min]最小値
            End If
            ' Checked after min is corrected, so max is compared with the final min. With min 40
            ' and max 20, max becomes 100; with min 150 and max 30, min first becomes 1 and max 30
            ' is kept.
            If settings.max < settings.min OrElse settings.max > MAX_GS1128_MAX Then
                settings.max = DEFAULT_GS1128_MAX ' GS1128最大桁数[max]最大値
            End If
            ' Only the separator comes from the caller; every other field goes back as read, apart
            ' from the corrections above.
            settings.separator = separator

            ' The buffer is sized for the full GS1-128 parameter structure, because the property
            ' takes the whole block.
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(settings))
            Runtime.InteropServices.Marshal.StructureToPtr(settings, ptr_setting, False)
            ' Writes the corrected block back under the same property ID it was read from.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_GS128_CODE_PARAM), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("GS1-128のセパレーターの設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("GS1-128のセパレーターの設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' GS1-128セパレーター設定を取得します。
    ''' </summary>
    ''' <returns>セパレーター</returns>
    Public Shared Function GetGS1128Separator() As Byte
        Dim settings = GetGS1128CodeSettings()

        ' Each call does a fresh read of the whole GS1-128 block; if the read fails, the separator
        ' field of a default structure is returned and the error stays recorded in ErrorManager.
        Return settings.separator
    End Function

    ''' <summary>
    ''' コンポジット設定を取得します。
    ''' </summary>
    ''' <returns>設定</returns>
    Private Shared Function GetCompositeSettings() As Bt.LibDef.BT_CODESET_COMPOSITE
        ' Returned with default fields if the read fails or throws.
        Dim settings As New Bt.LibDef.BT_CODESET_COMPOSITE
        Dim ptr_setting = IntPtr.Zero
        Try

            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(settings))
            Dim retval As Integer = Bt.ScanLib.Setting.btScanGetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_COMPOSITE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("コンポジットコードのセパレーターの取得に失敗しました。")
                Return settings
            End If
            settings = Runtime.InteropServices.Marshal.PtrToStructure(ptr_setting, settings.GetType)
            Return settings

        Catch ex As Exception
            ErrorManager.SetError("コンポジットコードのセパレーターの取得に失敗しました。")
            Return settings

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Function

    ''' <summary>
    ''' コンポジットのセパレーター設定を設定します。
    ''' </summary>
    ''' <param name="separator">セパレーター</param>
    Public Shared Sub SetCompositeSeparator(ByVal separator As Byte)
        Dim ptr_setting = IntPtr.Zero

        Try
            ' This is a read-modify-write like the GS1-128 setter, but no range correction is
            ' applied. If the read fails, its error is kept and nothing is written.
            Dim settings = GetCompositeSettings()
            Dim readError As String = ErrorManager.GetError()
            If readError <> Nothing Then
                ErrorManager.SetError(readError)
                Return
            End If
            settings.separator = separator

            ' The buffer is sized for the full composite structure, because the property is
            ' written as one block.
            ptr_setting = Runtime.InteropServices.Marshal.AllocCoTaskMem(Runtime.InteropServices.Marshal.SizeOf(settings))
            Runtime.InteropServices.Marshal.StructureToPtr(settings, ptr_setting, False)
            ' Writes the block back under the same composite property ID that GetCompositeSettings
            ' read from.
            Dim retval As Integer = Bt.ScanLib.Setting.btScanSetProperty(CInt(Bt.LibDef.BT_SCAN_PROPERTY.BT_SCAN_PROPERTY_COMPOSITE), ptr_setting)
            If retval <> Bt.LibDef.BT_ERROR_NONE Then
                ErrorManager.SetError("コンポジットコードのセパレーターの設定に失敗しました。")
                Return
            End If
        Catch ex As Exception
            ErrorManager.SetError("コンポジットコードのセパレーターの設定に失敗しました。")

        Finally
            Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr_setting)
        End Try
    End Sub

    ''' <summary>
    ''' コンポジットのセパレーター設定を取得します。
    ''' </summary>
    ''' <returns>セパレーター</returns>
    Public Shared Function GetCompositeSeparator() As Byte
        ' Each call does a fresh read of the whole composite structure; if the read fails, the
        ' separator field of a default structure is returned and an error is recorded.
        Dim settings = GetCompositeSettings()

        Return settings.separator
    End Function

End Class
