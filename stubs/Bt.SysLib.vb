' Stands in for the terminal SDK's system calls (Bt.SysLib): keys, display backlight, key and touch
' sounds, key character mode, power and terminal information. The device's settings are kept in
' memory for the run, starting from the device's usual values. There is no buzzer, vibrator or LED
' here: btBuzzer, btVibrator and btLED accept the request and answer OK. No key is ever held, so
' btKeySense reports none. btManualPowerOFF resets the terminal: the program's process ends.
' Terminal information: model "STANDIN", terminal name = this machine's name, serial number from
' BT_SERIAL (default 00000000), terminal id from BT_TERMID (default 1).
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Bt.SysLib

    Public NotInheritable Class Device

        Private Const ERROR_PARAMETER As Integer = -1

        Private Shared ReadOnly _sync As New Object()
        Private Shared _keyEnable As UInteger = UInteger.MaxValue
        Private Shared _backlight As New LibDef.BT_LCD_BACKLIGHT With {.dwNormal = 6, .dwStandby = 1, .dwTimeout = 30}
        Private Shared _keySound As New LibDef.BT_TOUCH_SOUND With {.dwOn = 50, .bVolume = 2}
        Private Shared _touchSound As New LibDef.BT_TOUCH_SOUND With {.dwOn = 50, .bVolume = 2}

        Private Sub New()
        End Sub

        Public Shared Function btGetKeyEnable(ByRef keyEnable As UInteger) As Integer
            SyncLock _sync
                keyEnable = _keyEnable
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btSetKeyEnable(ByVal keyEnable As UInteger) As Integer
            SyncLock _sync
                _keyEnable = keyEnable
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>Which of the keys asked for are held: none here.</summary>
        Public Shared Function btKeySense(ByVal key As UInt32, ByRef status As UInt32) As UInt32
            status = 0UI
            Return CUInt(ReturnValue.NORMAL)
        End Function

        ''' <summary>1 when the SD card drive (\SDCard, i.e. /SDCard) is there.</summary>
        Public Shared Function btGetSDCardDetect(ByRef detect As Integer) As Integer
            detect = If(Directory.Exists("/SDCard"), 1, 0)
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btGetLCDBacklight(ByVal no As UInteger, ByRef backlight As LibDef.BT_LCD_BACKLIGHT) As Integer
            If no <> 1UI Then Return ERROR_PARAMETER
            SyncLock _sync
                backlight = _backlight
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btSetLCDBacklight(ByVal no As UInteger, ByVal backlight As LibDef.BT_LCD_BACKLIGHT) As Integer
            If no <> 1UI Then Return ERROR_PARAMETER
            SyncLock _sync
                _backlight = backlight
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btGetKeySound(ByRef sound As LibDef.BT_TOUCH_SOUND) As Integer
            SyncLock _sync
                sound = _keySound
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btSetKeySound(ByVal sound As LibDef.BT_TOUCH_SOUND) As Integer
            SyncLock _sync
                _keySound = sound
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btGetTouchpanelSound(ByRef sound As LibDef.BT_TOUCH_SOUND) As Integer
            SyncLock _sync
                sound = _touchSound
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btSetTouchpanelSound(ByVal sound As LibDef.BT_TOUCH_SOUND) As Integer
            SyncLock _sync
                _touchSound = sound
            End SyncLock
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>Starts (1) or stops (0) the buzzer: there is none here.</summary>
        Public Shared Function btBuzzer(ByVal command As Integer, ByVal param As LibDef.BT_BUZZER_PARAM) As Integer
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>Starts (1) or stops (0) the vibrator: there is none here.</summary>
        Public Shared Function btVibrator(ByVal command As Integer, ByVal param As LibDef.BT_VIBRATOR_PARAM) As Integer
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>Starts (1) or stops (0) the LED: there is none here.</summary>
        Public Shared Function btLED(ByVal command As Integer, ByVal param As LibDef.BT_LED_PARAM) As Integer
            Return LibDef.BT_ERROR_NONE
        End Function

    End Class

    Public NotInheritable Class Display

        Private Shared _keyCharacter As UInteger = 6UI

        Private Sub New()
        End Sub

        Public Shared Function btSetKeyCharacter(ByVal mode As UInteger) As Integer
            _keyCharacter = mode
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btGetKeyCharacter(ByRef mode As UInteger) As Integer
            mode = _keyCharacter
            Return LibDef.BT_ERROR_NONE
        End Function

    End Class

    Public NotInheritable Class Power

        Private Shared _resume As Integer = 1
        Private Shared _autoPowerOff As UInteger = 300UI

        Private Sub New()
        End Sub

        ''' <summary>Resets the terminal: the device restarts, so the program's process ends here.</summary>
        Public Shared Function btManualPowerOFF(ByVal mode As Integer) As Integer
            Environment.Exit(0)
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btSetResume(ByVal enable As Integer) As Integer
            _resume = enable
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>Auto power-off time in seconds.</summary>
        Public Shared Function btSetAutoPowerOFF(ByVal seconds As UInteger) As Integer
            _autoPowerOff = seconds
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btGetAutoPowerOFF(ByRef seconds As UInteger) As Integer
            seconds = _autoPowerOff
            Return LibDef.BT_ERROR_NONE
        End Function

    End Class

    Public NotInheritable Class Terminal

        Private Const ERROR_PARAMETER As Integer = -1
        Private Const MODEL As String = "STANDIN"
        Private Const SYSTEM_VERSION As String = "1.00"
        Private Const SYSTEM_REVISION As String = "0"

        Private Sub New()
        End Sub

        Public Shared Function btGetSysVersion(ByVal version As StringBuilder, ByVal revision As StringBuilder) As Integer
            version.Length = 0
            version.Append(SYSTEM_VERSION)
            revision.Length = 0
            revision.Append(SYSTEM_REVISION)
            Return LibDef.BT_ERROR_NONE
        End Function

        ''' <summary>
        ''' 10: design-tool support (Int32, 1 = supported); 1: model (up to 16 characters); 2: terminal
        ''' name and 4: serial number (up to 32 characters), as null-terminated UTF-16.
        ''' </summary>
        Public Shared Function btGetHandyParameter(ByVal id As Integer, ByVal buffer As IntPtr) As Integer
            If buffer = IntPtr.Zero Then Return ERROR_PARAMETER
            Select Case id
                Case 10
                    Marshal.WriteInt32(buffer, 1)
                Case 1
                    WriteText(buffer, MODEL, 16)
                Case 2
                    WriteText(buffer, Environment.MachineName, 32)
                Case 4
                    WriteText(buffer, Setting("BT_SERIAL", "00000000"), 32)
                Case Else
                    Return ERROR_PARAMETER
            End Select
            Return LibDef.BT_ERROR_NONE
        End Function

        Public Shared Function btGetTermId(ByRef id As UInt16) As Integer
            If Not UInt16.TryParse(Setting("BT_TERMID", "1"), id) Then Return ERROR_PARAMETER
            Return LibDef.BT_ERROR_NONE
        End Function

        Private Shared Sub WriteText(ByVal buffer As IntPtr, ByVal text As String, ByVal maxChars As Integer)
            If text.Length > maxChars Then text = text.Substring(0, maxChars)
            Dim chars As Char() = (text & ControlChars.NullChar).ToCharArray()
            Marshal.Copy(chars, 0, buffer, chars.Length)
        End Sub

        Private Shared Function Setting(ByVal name As String, ByVal defaultValue As String) As String
            Dim value As String = Environment.GetEnvironmentVariable(name)
            Return If(String.IsNullOrEmpty(value), defaultValue, value)
        End Function

    End Class

End Namespace
