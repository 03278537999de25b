''' <summary>
''' Saves the scanner's code-reading configuration and the key enable mask in shared fields, then
''' writes them back to the device. The Backup methods read each value through ReadableCodeSettings,
''' CodeReadDetailSettings and the Bt libraries, and the matching Restore methods write the stored
''' values back. A Backup call must come before its Restore for the device to return to its earlier
''' state; without one, Restore writes the defaults declared here. All state is Shared, so there is
''' one snapshot per process and each Backup overwrites it. The extra lighting, target area, 3D
''' scan, live view and distance LED values are backed up and restored only when
''' SystemParameterUtility.IsTerminalBtw370 returns true.
''' </summary>
Public Class BackupTerminalSettings

    Public Sub New()
    End Sub

    Public Const MIN_COUNT_FULL_DETECTION_SETTING As Integer = 0
    ''' <summary>
    ''' Sets the size of the full detection table and the exact length RestoreCodeReadSettings
    ''' requires before it sends a backed-up table.
    ''' </summary>
    Public Const MAX_COUNT_FULL_DETECTION_SETTING As Integer = 4
    Public Const DEFAULT_SCAN_ENABLE_CODE_TYPE As App.Enums.ScanEnableCodeType = App.Enums.ScanEnableCodeType.All
    Public Const DEFAULT_TRIGGER_MODE As App.Enums.TriggerMode = App.Enums.TriggerMode.AutoOff
    Public Const DEFAULT_SCAN_INVERSE_TYPE As App.Enums.ScanInverseType = App.Enums.ScanInverseType.Positive
    Public Const DEFAULT_SCAN_MIRROR_TYPE As App.Enums.ScanMirrorType = App.Enums.ScanMirrorType.UnMirror
    Public Const DEFAULT_SCAN_RANGE_TYPE As App.Enums.ScanRangeType = App.Enums.ScanRangeType.First
    Public Const DEFAULT_LIGHTING_ENABLED As Boolean = True
    Public Const DEFAULT_FULLDETECTION_SEPARATOR As Byte = 32
    Public Const DEFAULT_GS1128_SEPARATOR As Byte = 32
    Public Const DEFAULT_COMPOSITE_SEPARATOR As Byte = 32
    Public Const DEFAULT_COAXIAL_LIGHTING_TARGET_VALUE As Short = 128
    Public Const DEFAULT_MULTI_ANGLE_LIGHTING_TARGET_VALUE As Short = 128
    Public Const DEFAULT_LOW_ANGLE_LIGHTING_TARGET_VALUE As Short = 180
    Public Const DEFAULT_THREE_D_LIGHTING_TARGET_VALUE As Short = 80
    Public Const DEFAULT_TARGET_AREA As App.Enums.TargetArea = App.Enums.TargetArea.Middle
    Public Const DEFAULT_SCAN_3D As App.Enums.Scan3D = App.Enums.Scan3D.ConcaveAndConvex

#Region "Number of definition"
    Private Shared _lightingEnabled As Boolean = DEFAULT_LIGHTING_ENABLED
    Private Shared _scanEnableCodeType As App.Enums.ScanEnableCodeType = DEFAULT_SCAN_ENABLE_CODE_TYPE
    Private Shared _triggerMode As App.Enums.TriggerMode = DEFAULT_TRIGGER_MODE
    Private Shared _scanInverseType As App.Enums.ScanInverseType = DEFAULT_SCAN_INVERSE_TYPE
    Private Shared _scanMirrorType As App.Enums.ScanMirrorType = DEFAULT_SCAN_MIRROR_TYPE
    Private Shared _scanRangeType As App.Enums.ScanRangeType = DEFAULT_SCAN_RANGE_TYPE
    ''' <summary>
    ''' The bound is MAX_COUNT_FULL_DETECTION_SETTING - 1, so the array holds 4 entries, indexes 0
    ''' to 3. The shared constructor fills all of them.
    ''' </summary>
    Private Shared _fullDetectionSettings As FullDetectionSetting() = New FullDetectionSetting(MAX_COUNT_FULL_DETECTION_SETTING - 1) {}
    Private Shared _fullDetectionSeparator As Byte = DEFAULT_FULLDETECTION_SEPARATOR
    Private Shared _gs1128Separator As Byte = DEFAULT_GS1128_SEPARATOR
    Private Shared _compositeSeparator As Byte = DEFAULT_COMPOSITE_SEPARATOR
    ''' <summary>
    ''' All bits set until BackupKeyEnableSettings stores the device's mask here, so a Restore
    ''' without a Backup sets every bit.
    ''' </summary>
    Private Shared _keyEnable As UInteger = UInteger.MaxValue
    ''' <summary>
    ''' Filled by the data-size probe in BackupCodeReadSettings and applied only when
    ''' RestoreCodeReadSettings is called with isRestoredService set.
    ''' </summary>
    Private Shared _scanEnable As Boolean = False
    Private Shared _scanServiceEnable As Boolean = False
#End Region

#Region "BTW370"
    Private Shared _coaxialLightingEnabled As Boolean = True
    Private Shared _coaxialLightingTargetValue As Short = DEFAULT_COAXIAL_LIGHTING_TARGET_VALUE
    Private Shared _multiAngleLightingEnabled As Boolean = True
    Private Shared _multiAngleLightingTargetValue As Short = DEFAULT_MULTI_ANGLE_LIGHTING_TARGET_VALUE
    Private Shared _lowAngleLightingEnabled As Boolean = True
    Private Shared _lowAngleLightingTargetValue As Short = DEFAULT_LOW_ANGLE_LIGHTING_TARGET_VALUE
    Private Shared _threeDLightingEnabled As Boolean = False
    Private Shared _threeDLightingTargetValue As Short = DEFAULT_THREE_D_LIGHTING_TARGET_VALUE
    Private Shared _targetArea As App.Enums.TargetArea = DEFAULT_TARGET_AREA
    Private Shared _scan3D As App.Enums.Scan3D = DEFAULT_SCAN_3D
    Private Shared _liveViewEnabled As Boolean = True
    Private Shared _distanceLedEnabled As Boolean = True

#End Region 'BTW370

#Region "Constructor"

    ''' <summary>
    ''' Fills every slot with the same default entry: QR code type, two steps, each step allowing 1
    ''' to 7089 digits. Count runs from 1 to 4 and writes index count - 1. These are the values
    ''' restored if no successful backup replaces the array.
    ''' </summary>
    Shared Sub New()
        Dim count = 1
        Do While count <= MAX_COUNT_FULL_DETECTION_SETTING
            Dim fullDetectionSetting = New FullDetectionSetting()
            fullDetectionSetting.CodeType = App.Enums.FullDetectionCodeType.Qr
            fullDetectionSetting.StepCount = 2
            fullDetectionSetting.GetStepSetting(0).MinDigit = 1
            fullDetectionSetting.GetStepSetting(0).MaxDigit = 7089
            fullDetectionSetting.GetStepSetting(1).MinDigit = 1
            fullDetectionSetting.GetStepSetting(1).MaxDigit = 7089
            _fullDetectionSettings(count - 1) = fullDetectionSetting

            count += 1
        Loop
    End Sub

#End Region

#Region "Backup/Restore settings"

    'Backup before changing settings
    Public Shared Sub BackupKeyEnableSettings()
        ' Passes the field to btGetKeyEnable so the current mask can be kept for
        ' RestoreKeyEnableSettings. The next call then sets every bit of the mask while settings
        ' are changed.
        Bt.SysLib.Device.btGetKeyEnable(_keyEnable)
        Bt.SysLib.Device.btSetKeyEnable(UInteger.MaxValue)
    End Sub

    Public Shared Sub RestoreKeyEnableSettings()
        ' Writes back whatever the last BackupKeyEnableSettings stored.
        Bt.SysLib.Device.btSetKeyEnable(_keyEnable)
    End Sub

    'Backup before changing settings
    Public Shared Sub BackupCodeReadSettings()
        ' Probes the data size on channel 0 to tell whether scanning is on. Only a result of -302
        ' marks it disabled. Any other value, including other negative results, counts as enabled.
        Dim size = Bt.ScanLib.Control.btScanGetDataSize(0)
        ' -302:BT_SCANERR_NOTENABLE
        If (size = -302) Then
            _scanEnable = False
        Else
            _scanEnable = True
        End If

        ' Stored without an error check, unlike the values below.
        _scanServiceEnable = ReadableCodeSettings.GetServiceEnable()

        ' From here on, each value is copied into its field only when ErrorManager.GetError()
        ' reports Nothing right after the call. Otherwise the field keeps its earlier value, which
        ' is either the default or the last successful backup.
        Dim readingParameter As App.Enums.ScanEnableCodeType = ReadableCodeSettings.GetReadingParameter()
        If ErrorManager.GetError() = Nothing Then
            _scanEnableCodeType = readingParameter
        End If

        Dim triggerMode As App.Enums.TriggerMode = ReadableCodeSettings.GetTriggerMode()
        If ErrorManager.GetError() = Nothing Then
            _triggerMode = triggerMode
        End If

        Dim scanInverseType As App.Enums.ScanInverseType
        Dim scanMirrorType As App.Enums.ScanMirrorType
        CodeReadDetailSettings.GetScanInverse(scanInverseType, scanMirrorType)
        If ErrorManager.GetError() = Nothing Then
            _scanInverseType = scanInverseType
            _scanMirrorType = scanMirrorType
        End If

        Dim scanRangeType As App.Enums.ScanRangeType = CodeReadDetailSettings.GetScanRange()
        If ErrorManager.GetError() = Nothing Then
            _scanRangeType = scanRangeType
        End If

        ' Replaces the whole array reference with the returned one. Its length may differ from 4,
        ' which RestoreCodeReadSettings checks before sending it.
        Dim fullDetectionSetting As FullDetectionSetting() = CodeReadDetailSettings.GetFullDetectionSetting()
        If ErrorManager.GetError() = Nothing Then
            _fullDetectionSettings = fullDetectionSetting
        End If

        Dim fullDetectionSeparator As Byte = CodeReadDetailSettings.GetFullDetectionSeparator()
        If ErrorManager.GetError() = Nothing Then
            _fullDetectionSeparator = fullDetectionSeparator
        End If

        Dim gs1128Separator As Byte = CodeReadDetailSettings.GetGS1128Separator()
        If ErrorManager.GetError() = Nothing Then
            _gs1128Separator = gs1128Separator
        End If

        Dim compositeSeparator As Byte = CodeReadDetailSettings.GetCompositeSeparator()
        If ErrorManager.GetError() = Nothing Then
            _compositeSeparator = compositeSeparator
        End If

        Dim lightingEnabled As Boolean = CodeReadDetailSettings.GetIllumination()
        If ErrorManager.GetError() = Nothing Then
            _lightingEnabled = lightingEnabled
        End If

#Region "BTW370"
        ' The remaining lighting, target and view settings are read only on the terminal model
        ' that this check detects. On other models their fields keep the declared defaults.
        If SystemParameterUtility.IsTerminalBtw370() Then
            Dim coaxialLightingEnabled = CodeReadDetailSettings.GetCoaxialLightingEnabled()
            If ErrorManager.GetError() = Nothing Then
                _coaxialLightingEnabled = coaxialLightingEnabled
            End If

            Dim coaxialLightingTargetValue = CodeReadDetailSettings.GetCoaxialBrightness()
            If ErrorManager.GetError() = Nothing Then
                _coaxialLightingTargetValue = coaxialLightingTargetValue
            End If

            Dim multiAngleLightingEnabled = CodeReadDetailSettings.GetMultiAngleLightingEnabled()
            If ErrorManager.GetError() = Nothing Then
                _multiAngleLightingEnabled = multiAngleLightingEnabled
            End If

            Dim multiAngleLightingTargetValue = CodeReadDetailSettings.GetMultiBrightness()
            If ErrorManager.GetError() = Nothing Then
                _multiAngleLightingTargetValue = multiAngleLightingTargetValue
            End If

            Dim lowAngleLightingEnabled = CodeReadDetailSettings.GetLowAngleLightingEnabled()
            If ErrorManager.GetError() = Nothing Then
                _lowAngleLightingEnabled = lowAngleLightingEnabled
            End If

            Dim lowAngleLightingTargetValue = CodeReadDetailSettings.GetLowBrightness()
            If ErrorManager.GetError() = Nothing Then
                _lowAngleLightingTargetValue = lowAngleLightingTargetValue
            End If

            Dim threeDLightingEnabled = CodeReadDetailSettings.GetThreeDLightingEnabled()
            If ErrorManager.GetError() = Nothing Then
                _threeDLightingEnabled = threeDLightingEnabled
            End If

            Dim threeDLightingTargetValue = CodeReadDetailSettings.GetThreeDBrightness()
            If ErrorManager.GetError() = Nothing Then
                _threeDLightingTargetValue = threeDLightingTargetValue
            End If

            Dim targetArea = CodeReadDetailSettings.GetTargetArea()
            If ErrorManager.GetError() = Nothing Then
                ' Converts the returned value to the TargetArea enum. RestoreCodeReadSettings
                ' sends it back as a Short.
                _targetArea = CType(targetArea, App.Enums.TargetArea)
            End If

            Dim scan3D = CodeReadDetailSettings.GetScan3D()
            If ErrorManager.GetError() = Nothing Then
                _scan3D = scan3D
            End If

            Dim liveViewEnabled = CodeReadDetailSettings.GetLiveViewEnabled()
            If ErrorManager.GetError() = Nothing Then
                _liveViewEnabled = liveViewEnabled
            End If

            Dim distanceLedEnabled = CodeReadDetailSettings.GetDistanceLedEnabled()
            If ErrorManager.GetError() = Nothing Then
                _distanceLedEnabled = distanceLedEnabled
            End If
        End If

#End Region
    End Sub


    'Restore after change settings
    Public Shared Sub RestoreCodeReadSettings(Optional isRestoredService As Boolean = False)
        ' Separators and illumination are written first, before the scan-range check that controls
        ' the full detection table.
        CodeReadDetailSettings.SetIllumination(_lightingEnabled)
        CodeReadDetailSettings.SetCompositeSeparator(_compositeSeparator)
        CodeReadDetailSettings.SetGS1128Separator(_gs1128Separator)
        CodeReadDetailSettings.SetFullDetectionSeparator(_fullDetectionSeparator)

        Dim scanRangeType As App.Enums.ScanRangeType

        ' Reads the device's current scan range, not the stored _scanRangeType. The table is sent
        ' only when that current range is Full, the read reports no error, and the stored array
        ' has exactly 4 entries.
        scanRangeType = CodeReadDetailSettings.GetScanRange()
        If ErrorManager.GetError() = Nothing Then
            If scanRangeType = App.Enums.ScanRangeType.Full Then
                If _fullDetectionSettings.Length = MAX_COUNT_FULL_DETECTION_SETTING Then
                    Dim validSettingCount As Integer = 0
                    ' Counts leading usable entries and stops at the first one with code type 0 or
                    ' zero steps. For example, entries Qr/2 steps, Qr/2 steps, type 0, Qr/2 steps
                    ' give a count of 2. Only that count is passed with the array.
                    For i As Integer = 0 To _fullDetectionSettings.Length - 1
                        If _fullDetectionSettings(i).CodeType = CType(0, App.Enums.FullDetectionCodeType) OrElse _fullDetectionSettings(i).StepCount = 0 Then Exit For
                        validSettingCount += 1
                    Next i
                    CodeReadDetailSettings.SetFullDetectionSetting(validSettingCount, _fullDetectionSettings)
                End If
            End If
        End If

        ' The stored scan range is applied after the full detection table has been handled.
        CodeReadDetailSettings.SetScanRange(_scanRangeType)
        ReadableCodeSettings.SetReadingParameter(_scanEnableCodeType)
        ReadableCodeSettings.SetTriggerMode(_triggerMode)
        CodeReadDetailSettings.SetScanInverse(_scanInverseType, _scanMirrorType)

        ' Service state and scan enable change only when the caller asks for it. By default the
        ' service and scanner are left as they are.
        If isRestoredService Then
            ReadableCodeSettings.SetServiceEnable(_scanServiceEnable)
            If _scanEnable Then
                Bt.ScanLib.Control.btScanEnable()
            Else
                Bt.ScanLib.Control.btScanDisable()
            End If
        End If

#Region "BTW370"
        If SystemParameterUtility.IsTerminalBtw370() Then
            ' Builds a bit mask of enabled external lights: coaxial 1, multi-angle 2, low-angle 4,
            ' 3D 8. With the defaults (first three on, 3D off) the mask is 1 + 2 + 4 = 7.
            Dim enabledExternalLightingFlags = 0

            If _coaxialLightingEnabled Then
                enabledExternalLightingFlags = enabledExternalLightingFlags Or 1
            End If

            If _multiAngleLightingEnabled Then
                enabledExternalLightingFlags = enabledExternalLightingFlags Or 2
            End If

            If _lowAngleLightingEnabled Then
                enabledExternalLightingFlags = enabledExternalLightingFlags Or 4
            End If

            If _threeDLightingEnabled Then
                enabledExternalLightingFlags = enabledExternalLightingFlags Or 8
            End If

            CodeReadDetailSettings.SetExternalIllumination(enabledExternalLightingFlags)

            ' All four brightness targets and the target area go out in one call. The area enum is
            ' converted to Short.
            CodeReadDetailSettings.SetExtLightBrightness(_coaxialLightingTargetValue, _multiAngleLightingTargetValue, _lowAngleLightingTargetValue, _threeDLightingTargetValue, CShort(_targetArea))

            CodeReadDetailSettings.SetScan3D(_scan3D)
            CodeReadDetailSettings.SetLiveViewEnabled(_liveViewEnabled)
            CodeReadDetailSettings.SetDistanceLedEnabled(_distanceLedEnabled)

        End If

#End Region 'BTW370

        ' A single error check after every write. If any error is still reported, it is set again
        ' before returning, so the caller sees it in ErrorManager.
        Dim errorMessage = ErrorManager.GetError()
        If Not errorMessage = Nothing Then
            ErrorManager.SetError(errorMessage)
            Return
        End If


    End Sub

#End Region

End Class
