' Layout helpers for the terminal's screens: centring a box in the terminal window, building
' string formats, converting between HorizontalAlignment and StringAlignment, creating fonts,
' measuring line height and detecting design mode. CreateFont fills a LOGFONT, turning points into
' a pixel height at 96 dots per inch and choosing a rendering quality from two fixed face-name
' lists, each entry resolved through a real Font so it is compared under the name the system
' reports. A shared Control supplies the Graphics used for measuring.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms

Imports Microsoft.WindowsCE.Forms

Imports Bt.LibDef

''' <summary>
''' レイアウト調整ユーティリティ.
''' </summary>
Public Class LayoutUtility

    ''' <summary>
    ''' Faces that get AntiAliased quality in CreateFont, provided they are not also in the
    ''' ClearType list.
    ''' </summary>
    Private Shared ReadOnly ANTIALIASED_FONT_LIST As New List(Of String)(New String() {"TTヒラギノUD丸ゴ Mono StdN W4", "TTヒラギノUD角ゴF Mono StdN W4", "TT Hira Sans GB Mono W3", "SimSun"})
    ''' <summary>
    ''' Faces that get ClearType quality; this list is checked before the antialiased one.
    ''' </summary>
    Private Shared ReadOnly CLEARTYPE_FONT_LIST As New List(Of String)(New String() {"ＭＳ ゴシック", "ＭＳ Ｐゴシック", "MS UI Gothic", "メイリオ", "Meiryo UI"})

    ''' <summary>
    ''' Used only to obtain a Graphics for measuring text in CalculateMargin.
    ''' </summary>
    Private Shared _dummyControl As New System.Windows.Forms.Control()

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
    ''' 指定されたサイズの場合の表示位置を算出します.
    ''' </summary>
    ''' <param name="displaySize">表示したいサイズ.</param>
    ''' <returns>表示位置. </returns>
    Public Shared Function CalculateDisplayLocation(ByVal displaySize As Size) As Point
        ' Centres the box in the terminal window: a 240-wide window and a 201-wide box give 120 -
        ' 100.5 = 19.5, which CInt rounds to the even value 20. A box larger than the window gets
        ' a negative position.
        Dim displayPositionX As Integer = CInt(TerminalSetting.WINDOW_SIZE.Width / 2 - displaySize.Width / 2)
        Dim displayPositionY As Integer = CInt(TerminalSetting.WINDOW_SIZE.Height / 2 - displaySize.Height / 2)

        Return New Point(displayPositionX, displayPositionY)
    End Function

    ''' <summary>
    ''' 文字列のフォーマットクラスを作成します.
    ''' </summary>
    ''' <param name="alignment">揃えコード.</param>
    ''' <returns>フォーマッタ.</returns>
    Public Shared Function CreateStringFormat(ByVal alignment As StringAlignment) As StringFormat
        Dim stringFormat As New StringFormat()

        stringFormat.Alignment = alignment
        ' Vertical centring is always applied, whatever horizontal alignment is requested.
        stringFormat.LineAlignment = StringAlignment.Center

        Return stringFormat
    End Function

    ''' <summary>
    ''' 横方向の揃え(HorizontalAlignment)を文字列の揃え(StringAlignment)に変換する.
    ''' </summary>
    ''' <param name="value">揃えパラメタ.</param>
    ''' <returns>文字の揃え.</returns>
    Public Shared Function HorizontalAlignmentToStringAlignment(ByVal value As HorizontalAlignment) As StringAlignment
        Select Case value
            Case HorizontalAlignment.Left
                Return StringAlignment.Near
            Case HorizontalAlignment.Right
                Return StringAlignment.Far
            Case HorizontalAlignment.Center
                Return StringAlignment.Center
            ' Any undefined value falls back to Near, the same as Left.
            Case Else
                Return StringAlignment.Near
        End Select
    End Function

    ''' <summary>
    ''' 文字列の揃え(StringAlignment)を横方向の揃え(HorizontalAlignment)に変換する.
    ''' </summary>
    ''' <param name="value">文字列の揃え.</param>
    ''' <returns>横方向の揃え.</returns>
    Public Shared Function StringAlignmentToHorizontalAlignment(ByVal value As StringAlignment) As HorizontalAlignment
        Select Case value
            Case StringAlignment.Near
                Return HorizontalAlignment.Left
            Case StringAlignment.Far
                Return HorizontalAlignment.Right
            Case StringAlignment.Center
                Return HorizontalAlignment.Center
            ' Any undefined value falls back to Left, mirroring the conversion above.
            Case Else
                Return HorizontalAlignment.Left
        End Select
    End Function

    ''' <summary>
    ''' 指定されたパラメタを持つフォントを作成します.
    ''' </summary>
    ''' <param name="fontName">フォント名.</param>
    ''' <param name="fontSize">フォントサイズ.</param>
    ''' <param name="fontStyle">フォントスタイル.</param>
    ''' <returns>生成されたフォント.</returns>
    Public Shared Function CreateFont(ByVal fontName As String, ByVal fontSize As Single, _
                                      ByVal fontStyle As FontStyle) As Font
        ' 1[pt] = 1 / 72 [inch], 1 [inch] = 96 [dot]
        Dim logFont As New LogFont()
        logFont.FaceName = fontName
        ' A negative LOGFONT height requests character height rather than cell height: 9 pt gives
        ' -9 * 96 / 72 = -12, and the extra -1 makes -13.
        logFont.Height = CInt(-fontSize * 96 / 72) - 1
        logFont.Weight = GetFontWeight(fontStyle)
        logFont.Quality = GetAntiAliasing(fontName)
        logFont.CharSet = LogFontCharSet.Default

        Return Font.FromLogFont(logFont)
    End Function

    ''' <summary>
    ''' アンチエイリアス判定処理.
    ''' </summary>
    ''' <param name="fontName">判定するフォント名.</param>
    ''' <returns>判定結果.</returns>
    Private Shared Function GetAntiAliasing(ByVal fontName As String) As LogFontQuality
        ' ClearType is checked first and is also the fallback, so only a face found in the
        ' antialiased list and not in the ClearType list gets AntiAliased.
        If IsClearTypeFont(fontName) Then
            Return LogFontQuality.ClearType
        End If

        If IsAntiAliasedFont(fontName) Then
            Return LogFontQuality.AntiAliased
        End If

        Return LogFontQuality.ClearType
    End Function

    ''' <summary>
    ''' 指定されたフォントがアンチエイリアスフォントであるかを返します.
    ''' </summary>
    ''' <param name="targetFontName">判定するフォント名.</param>
    ''' <returns>対象がアンチエイリアスフォントである場合, True. 違う場合, False.</returns>
    Private Shared Function IsAntiAliasedFont(ByVal targetFontName As String) As Boolean
        For Each listFontName As String In ANTIALIASED_FONT_LIST
            ' Each listed face is created and disposed just to read back the name the system
            ' reports; the comparison with the target is exact and case-sensitive.
            Using targetFont As New Font(listFontName, 1.0F, FontStyle.Regular)
                If targetFontName = targetFont.Name Then
                    Return True
                End If
            End Using
        Next

        Return False
    End Function

    ''' <summary>
    ''' 指定されたフォントがクリアタイプフォントであるかを返します.
    ''' </summary>
    ''' <param name="targetFontName">判定するフォント名.</param>
    ''' <returns>対象がクリアタイプフォントである場合, True. 違う場合, False.</returns>
    Private Shared Function IsClearTypeFont(ByVal targetFontName As String) As Boolean
        For Each listFontName As String In CLEARTYPE_FONT_LIST
            ' Same resolution and exact comparison as IsAntiAliasedFont, over the ClearType list.
            Using targetFont As New Font(listFontName, 1.0F, FontStyle.Regular)
                If targetFontName = targetFont.Name Then
                    Return True
                End If
            End Using
        Next

        Return False
    End Function

    ''' <summary>
    ''' 入力スタイルに対応するフォントの太さを返します.
    ''' </summary>
    ''' <param name="fontStyle">入力スタイル.</param>
    ''' <returns>フォントの太さ.</returns>
    Private Shared Function GetFontWeight(ByVal fontStyle As FontStyle) As LogFontWeight
        Select Case fontStyle
            Case FontStyle.Regular
                Return LogFontWeight.Regular
            Case FontStyle.Bold
                Return LogFontWeight.Bold
            ' Only plain Regular and Bold are matched; combined styles such as Bold with Italic
            ' become Regular, and italic or underline never reach the LOGFONT.
            Case Else
                Return LogFontWeight.Regular
        End Select
    End Function

    ''' <summary>
    ''' 指定されたフォントに対応する余白を計算し, 文字の高さとの合算値を返します.
    ''' </summary>
    ''' <param name="font">余白を計算する為に必要な高さを求めるフォント.</param>
    ''' <returns>フォントサイズとのマージンを考慮してかさ増しされた文字の高さ.</returns>
    Public Shared Function CalculateMargin(ByVal font As Font) As Integer

        Using g As Graphics = (_dummyControl.CreateGraphics())
            ' Adds round(size / 10) + 7 to the height of one measured space; for a 12 pt font that
            ' is Math.Round(1.2) + 7 = 8 extra before CInt rounds the total.
            Return CInt(g.MeasureString(" ", font).Height + (Math.Round(font.Size / 10) + 7))
        End Using

    End Function

    ''' <summary>
    ''' デザインモードかを返します.
    ''' </summary>
    ''' <returns>デザインモードの時にtrue.</returns>
    Public Shared Function IsDesignMode() As Boolean
        ' Any application domain whose friendly name contains "DefaultDomain" counts as design
        ' mode.
        Return AppDomain.CurrentDomain.FriendlyName.Contains("DefaultDomain")
    End Function

End Class
