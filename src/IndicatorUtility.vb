' Drives the terminal's buzzer, vibrator and LED through the device library, and inverts control
' colours. StartBVLAction hands one interval and one count to all three outputs; an enabled output
' is called with 1 and a filled parameter block, a disabled one with 0 and an empty block, the
' same call StopBVLAction makes for all three. A start call therefore also sends that stop call to
' any output the new settings disable. The colour helpers flip the red, green and blue channels of
' a control's fore and back colours, leaving buttons alone.
Option Explicit On
Option Strict On

Imports Bt.LibDef
Imports Bt.SysLib
Imports System.Windows.Forms

''' <summary>
''' インジケータユーティリティ.
''' </summary>
Public Class IndicatorUtility

    ' ========================================================================
    ' 初期化
    ' ========================================================================
    ''' <summary>
    ''' インスタンスを初期化します.
    ''' </summary>
    Public Sub New()
    End Sub

    ' ========================================================================
    ' 外部に公開する処理群
    ' ========================================================================
    ''' <summary>
    ''' バイブレーション・ビープ音・ライトを開始します.
    ''' 各種インジケータが有効になっているときのみ動作します.
    ''' </summary>
    Public Shared Sub StartBVLAction(ByVal soundInterval As Integer, _
                                     ByVal soundCount As Integer, _
                                     ByVal buzzerVolume As BuzzerVolume, _
                                     ByVal musicalScale As MusicalScale, _
                                     ByVal vibratorEnable As Boolean, _
                                     ByVal indicatorColor As IndicatorColor)
        ' The three outputs are set one after another, each from its own switch, so any mix of
        ' sound, vibration and light can run together.
        Sound(soundInterval, soundCount, buzzerVolume, musicalScale)
        Vibrate(soundInterval, soundCount, vibratorEnable)
        Light(soundInterval, soundCount, indicatorColor)
    End Sub

    ''' <summary>
    ''' バイブレーション・ビープ音・ライトを停止します.
    ''' </summary>
    Public Shared Sub StopBVLAction()
        Device.btBuzzer(0, New BT_BUZZER_PARAM())
        Device.btVibrator(0, New BT_VIBRATOR_PARAM())
        Device.btLED(0, New BT_LED_PARAM())
    End Sub

    ' ========================================================================
    ' 内部処理群
    ' ========================================================================
    ''' <summary>
    ''' ビープ音を開始します.
    ''' </summary>
    Private Shared Sub Sound(ByVal soundInterval As Integer, _
                             ByVal soundCount As Integer, _
                             ByVal buzzerVolume As BuzzerVolume, _
                             ByVal musicalScale As MusicalScale)

        If Not buzzerVolume = BuzzerVolume.Off Then
            Dim param As New BT_BUZZER_PARAM
            ' The interval is used for both on and off times, giving an even pattern: interval 100
            ' sets dwOn and dwOff to 100. CType to UInt32 is checked, so a negative interval or
            ' count throws OverflowException before the device is called.
            param.dwOn = CType(soundInterval, UInt32)
            param.dwOff = CType(soundInterval, UInt32)
            param.dwCount = CType(soundCount, UInt32)
            param.bTone = CType(musicalScale, Byte)
            param.bVolume = CType(buzzerVolume, Byte)

            Device.btBuzzer(1, param)
        Else
            ' A disabled output gets the same empty-block call that StopBVLAction uses.
            Device.btBuzzer(0, New BT_BUZZER_PARAM)
        End If

    End Sub

    ''' <summary>
    ''' バイブレーションを開始します.
    ''' </summary>
    Private Shared Sub Vibrate(ByVal soundInterval As Integer, ByVal soundCount As Integer, _
                               ByVal vibratorEnable As Boolean)
        If vibratorEnable Then
            Dim param As New BT_VIBRATOR_PARAM
            param.dwOn = CType(soundInterval, UInt32)
            param.dwOff = CType(soundInterval, UInt32)
            param.dwCount = CType(soundCount, UInt32)

            Device.btVibrator(1, param)
        Else
            Device.btVibrator(0, New BT_VIBRATOR_PARAM)
        End If
    End Sub

    ''' <summary>
    ''' ライトを開始します.
    ''' </summary>
    Private Shared Sub Light(ByVal soundInterval As Integer, _
                             ByVal soundCount As Integer, _
                             ByVal indicatorColor As IndicatorColor)

        If Not indicatorColor = IndicatorColor.Off Then
            Dim param As New BT_LED_PARAM
            param.dwOn = CType(soundInterval, UInt32)
            param.dwOff = CType(soundInterval, UInt32)
            param.dwCount = CType(soundCount, UInt32)
            param.bColor = CType(indicatorColor, Byte)

            Device.btLED(1, param)
        Else
            Device.btLED(0, New BT_LED_PARAM)
        End If
    End Sub

    ''' <summary>
    ''' 指定された色を反転します.
    ''' </summary>
    ''' <param name="controls">反転するコントロール群.</param>
    Public Shared Sub InvertControlColor(ByVal controls As Control.ControlCollection)
        ' Only direct children of the collection are changed; controls nested inside them are not
        ' visited.
        For Each targetControl As Control In controls
            InvertControlColor(targetControl)
        Next
    End Sub


    ''' <summary>
    ''' 指定された色を反転します.
    ''' </summary>
    ''' <param name="control">反転するコントロール.</param>
    Public Shared Sub InvertControlColor(ByVal control As Control)
        ' ボタンの色は Win CE の仕様に従う
        If TypeOf control Is BtButton Then
            ' Buttons keep their colours; for other controls, running the inversion twice restores
            ' the original red, green and blue values.
            Return
        End If

        control.ForeColor = InvertColor(control.ForeColor)
        control.BackColor = InvertColor(control.BackColor)
    End Sub


    ''' <summary>
    ''' 色を反転させた色を返します.
    ''' </summary>
    ''' <param name="source">反転元の色.</param>
    ''' <returns>反転結果.</returns>
    Private Shared Function InvertColor(ByVal source As Color) As Color
        ' Each channel is XORed with 255, so (0, 128, 255) becomes (255, 127, 0); the
        ' three-argument FromArgb makes the result fully opaque, dropping any alpha the source
        ' had.
        Return Color.FromArgb(source.R Xor &HFF, source.G Xor &HFF, source.B Xor &HFF)
    End Function
End Class
