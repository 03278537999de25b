''' <summary>
''' 端末APIに渡す定数
''' </summary>
Public Class NativeConstants

    ''' <summary>キー入力文字種: 英数字(半角)</summary>
    Public Const KEY_CHARACTER_ALPHANUMERIC As UInteger = 6UI

End Class
