' Stands in for the terminal SDK's definitions (Bt.ReturnValue and Bt.LibDef): the return value, the
' constants, the scanner property ids and the structures that the scanner and system calls exchange.
' Values are this stand-in's own; the communication structures live in another part of LibDef.
Imports System.Runtime.InteropServices

Namespace Bt

    ''' <summary>SDK return values.</summary>
    Public Enum ReturnValue As Integer
        NORMAL = 0
    End Enum

    ''' <summary>SDK constants and structures.</summary>
    Partial Public NotInheritable Class LibDef

        ''' <summary>Success.</summary>
        Public Const BT_ERROR_NONE As Integer = 0
        ''' <summary>Scanning is disabled.</summary>
        Public Const BT_SCANERR_NOTENABLE As Integer = -302

        ''' <summary>Scanner property ids (read codes 3072, trigger mode 4098 and buzzers 4103/4118 are passed as raw numbers).</summary>
        Public Enum BT_SCAN_PROPERTY As Integer
            BT_SCAN_PROPERTY_INVERSE = &H1201
            BT_SCAN_PROPERTY_READMODE = &H1202
            BT_SCAN_PROPERTY_SCAN_LIGHT_ILL_CONTRAL = &H1203
            BT_SCAN_PROPERTY_EXT_LIGHT_CONTRAL = &H1204
            BT_SCAN_PROPERTY_EXT_LIGHT_SETVALUE = &H1205
            BT_SCAN_PROPERTY_SETTING_3D = &H1206
            BT_SCAN_PROPERTY_LIVEVIEW = &H1207
            BT_SCAN_PROPERTY_CONTRALDISTANCELED = &H1208
            BT_SCAN_PROPERTY_FULL_DECODE = &H1209
            BT_SCAN_PROPERTY_TYPESEPARATOR = &H120A
            BT_SCAN_PROPERTY_GS128_CODE_PARAM = &H120B
            BT_SCAN_PROPERTY_COMPOSITE = &H120C
        End Enum

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_SCAN_EXT_LIGHT_BRIGHTNESS
            Public BrightnessNormal As Short
            Public BrightnessMulti As Short
            Public BrightnessLow As Short
            Public Brightness3D As Short
            Public BrightnessNolight As Short
            Public Area As Short
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_SCAN_FD_CODESET_PARAM
            Public type As Integer
            Public codecount As Integer
            Public min1 As Integer
            Public max1 As Integer
            Public min2 As Integer
            Public max2 As Integer
            Public min3 As Integer
            Public max3 As Integer
            Public min4 As Integer
            Public max4 As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_SCAN_FD_SET_PARAM
            Public typecount As Integer
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)>
            Public codeset() As BT_SCAN_FD_CODESET_PARAM
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_CODESET_GS128
            Public min As UShort
            Public max As UShort
            Public separator As Byte
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_CODESET_COMPOSITE
            Public separator As Byte
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_LCD_BACKLIGHT
            Public dwNormal As UInteger
            Public dwStandby As UInteger
            Public dwTimeout As UInteger
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_BUZZER_PARAM
            Public dwOn As UInteger
            Public dwOff As UInteger
            Public dwCount As UInteger
            Public bTone As Byte
            Public bVolume As Byte
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_VIBRATOR_PARAM
            Public dwOn As UInteger
            Public dwOff As UInteger
            Public dwCount As UInteger
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_LED_PARAM
            Public dwOn As UInteger
            Public dwOff As UInteger
            Public dwCount As UInteger
            Public bColor As Byte
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_TOUCH_SOUND
            Public dwOn As UInteger
            Public bVolume As Byte
        End Structure

        ''' <summary>Report of one read code. The code types follow the program's FullDetectionCodeType numbering.</summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_SCAN_REPORT
            Public Const BT_SCAN_TYPE_EAN13 As Integer = 1
            Public Const BT_SCAN_TYPE_CODE39 As Integer = 2
            Public Const BT_SCAN_TYPE_GS1128 As Integer = 3
            Public Const BT_SCAN_TYPE_CODE128 As Integer = 4
            Public Const BT_SCAN_TYPE_ITF As Integer = 5
            Public Const BT_SCAN_TYPE_NW7 As Integer = 6
            Public Const BT_SCAN_TYPE_CODE93 As Integer = 7
            Public Const BT_SCAN_TYPE_UPCE As Integer = 8
            Public Const BT_SCAN_TYPE_UPCA As Integer = 9
            Public Const BT_SCAN_TYPE_GS1DATABAR As Integer = 10
            Public Const BT_SCAN_TYPE_QRCODE As Integer = 11
            Public Const BT_SCAN_TYPE_EAN8 As Integer = 12
            Public Const BT_SCAN_TYPE_OCR As Integer = 13
            Public codetype As Integer
            Public composite As Integer
        End Structure

        ''' <summary>Linked QR information of one read code (all 0 when not linked).</summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure BT_SCAN_QR_REPORT
            Public count As Integer
            Public parity As Integer
            Public pos As Integer
        End Structure

    End Class

End Namespace
