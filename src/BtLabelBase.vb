''' <summary>
''' データ表示コントロール基底クラス
''' </summary>
''' <remarks>
''' 当コントロールは以下を行います。<br/>
''' - イメージ／テキストの描画<br/>
''' - フレーム枠描画<br/>
''' - テキスト折返し<br/>
''' </remarks>
Public Class BtLabelBase
    Inherits Control
    Implements IBtInputControl
    Implements ILogItemControl
    Implements ICollationTarget
    Implements ISearchViewDisplayControl
    Implements IFilterControl

    '=========================================================================================
    ' 定数定義
    '=========================================================================================
    ''' <summary>イメージ配置横位置(コントロールの左からのマージン)</summary>
    Private Const MARGIN_IMAGE As Integer = 0

    ''' <summary>フレーム枠線幅</summary>
    Private Const FRAME_LINE_WIDTH As Integer = 1

    '=========================================================================================
    ' 変数定義
    '=========================================================================================
    ''' <summary>プロパティ単体使用か、複合使用か</summary>
    Private _isPartOfControl As Boolean = False

    ''' <summary>照合値</summary>
    Private _collationValues As List(Of Object) = Nothing

    ''' <summary>デザイナ初期表示文字列</summary>
    Private _initialText As String = String.Empty

    ''' <summary>表示イメージ</summary>
    Private _image As Bitmap = Nothing

    ''' <summary>枠スタイル(フラットorなし)</summary>
    Private _borderStyle As BorderStyle = Windows.Forms.BorderStyle.None

    ''' <summary>イメージ表示要求</summary>
    Private _imaging As Boolean = False

    ''' <summary>イメージファイル名</summary>
    Private _imageFileName As String

    ''' <summary>イメージファイル格納場所</summary>
    Private _storageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1

    ''' <summary>文字列配置</summary>
    Private _alignment As StringAlignment = StringAlignment.Near

    ''' <summary>桁区切り表示フラグ</summary>
    Private _useNumberGroupSeparator As Boolean = False

    '=========================================================================================
    ' 定数定義
    '=========================================================================================
    ''' <summary>デフォルト背景色</summary>
    Private Shared ReadOnly DEFAULT_BACK_COLOR As Color = Color.White

    ''' <summary>デフォルト前景色</summary>
    Private Shared ReadOnly DEFAULT_FORE_COLOR As Color = Color.Black

    ''' <summary>フレーム外枠色</summary>
    Private Shared ReadOnly COLOR_OUTSIDE_FRAME_LINE As Color = SystemColors.ControlDarkDark

    ''' <summary>フレーム色(中央左上)</summary>
    Private Shared ReadOnly COLOR_MIDDLE_TOPLEFT_LINE As Color = SystemColors.ControlDark

    ''' <summary>フレーム色(内側左上)</summary>
    Private Shared ReadOnly COLOR_INSIDE_TOPLEFT_LINE As Color = SystemColors.ControlDarkDark

    ''' <summary>フレーム色(内側右下)</summary>
    Private Shared ReadOnly COLOR_INSIDE_BOTTOMRIGHT_LINE As Color = SystemColors.ControlLight

    ''' <summary>フレーム色(中央右下)</summary>
    Private Shared ReadOnly COLOR_MIDDLE_BOTTOMRIGHT_LINE As Color = SystemColors.ControlLightLight

    '=========================================================================================
    ' イベント定義
    '=========================================================================================
    ''' <summary>入力されたデータがSqliteに格納できる状態であることを通知するイベント</summary>
    Public Event DataInput As EventHandler(Of DataInputEventArgs) _
        Implements IFilterControl.DataInput, ICollationTarget.DataInput

    ''' <summary>入力失敗イベント</summary>
    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements ICollationTarget.FocusTransitionRequested

    ''' <summary>初期化イベント。ログ削除ボタン押下時。</summary>
    Public Event AfterReset As EventHandler Implements IFilterControl.AfterReset

    ''' <summary>比較値変化イベント</summary>
    Public Event ComparisonValueCountUpdated As EventHandler Implements ICollationTarget.ComparisonValueCountUpdated

    ''' <summary>照合値初期化イベント</summary>
    Private Event CollationCountUpdated As EventHandler Implements ICollationTarget.CollationCountInitialized

    ''' <summary>データ入力後のイベント(表示項目の随時更新時など利用)</summary>
    Public Event DataUpdated As EventHandler Implements IFilterControl.DataUpdated

    '=========================================================================================
    ' プロパティ定義
    '=========================================================================================
    ''' <summary>参照・更新 Tabストップ</summary>
    Public Shadows Property TabStop() As Boolean Implements ICollationTarget.TabStop
        Get
            ' These members hide the base-class members of the same name so the interface members
            ' can map onto them; reading and writing go straight to the base control, and the same
            ' holds for TabIndex and Visible below.
            Return MyBase.TabStop
        End Get
        Set(value As Boolean)
            MyBase.TabStop = value
        End Set
    End Property

    ''' <summary>参照・更新 Tabオーダー</summary>
    Public Shadows Property TabIndex() As Integer Implements IBtInputControl.TabIndex
        Get
            Return MyBase.TabIndex
        End Get
        Set(value As Integer)
            MyBase.TabIndex = value
        End Set
    End Property

    ''' <summary>参照・更新 表示/非表示</summary>
    Public Shadows Property Visible() As Boolean Implements IBtInputControl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>参照・更新 プロパティ単体使用か、複合使用か</summary>
    Public Property IsPartOfControl() As Boolean Implements IBtInputControl.IsPartOfControl
        Get
            Return _isPartOfControl
        End Get
        Set(ByVal value As Boolean)
            _isPartOfControl = value
        End Set
    End Property

    ''' <summary>参照・更新 デフォルト表示文字列</summary>
    Public Property InitialText() As String
        Get
            Return _initialText
        End Get
        Set(value As String)
            _initialText = value
            ' Setting InitialText also sets Text, so the string shows at once and is the value
            ' that Reset later restores.
            Text = value
        End Set
    End Property

    ''' <summary>参照・更新 サイズ</summary>
    Public Shadows Property Size() As Drawing.Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As Drawing.Size)
            MyBase.Size = value
            ' Invalidate forces a repaint so DrawText re-wraps the lines for the new width.
            ' Because the property is Shadows, only calls made through a BtLabelBase-typed
            ' reference reach this setter.
            Invalidate()
        End Set
    End Property

    ''' <summary>参照・更新 枠スタイル(フラットorなし)</summary>
    Public Property BorderStyle() As BorderStyle
        Get
            Return _borderStyle
        End Get
        Set(ByVal value As BorderStyle)
            ' The new style is only picked up at the next repaint; the setter itself does not
            ' invalidate.
            _borderStyle = value
        End Set
    End Property

    ''' <summary>参照・更新 背景色</summary>
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    ''' <summary>参照・更新 前景色</summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
        End Set
    End Property

    ''' <summary>参照・更新 テキスト</summary>
    Public Overrides Property Text() As String
        Get
            ' The getter returns the display form from GetDisplayText, so with
            ' UseNumberGroupSeparator on, Text, InputValue, GetLogData and the collation values
            ' all see the grouped string. The setter stores the raw string in MyBase.Text, which
            ' raises TextChanged and so leads to OnTextChanged and a repaint.
            Return GetDisplayText()
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    ''' <summary>参照・更新 イメージ表示要求</summary>
    Public Property Imaging() As Boolean
        Get
            Return _imaging
        End Get
        Set(ByVal value As Boolean)
            _imaging = value
        End Set
    End Property

    ''' <summary>参照・更新 イメージファイル名</summary>
    Public Property ImageFileName() As String
        Get
            Return _imageFileName
        End Get
        Set(ByVal value As String)
            _imageFileName = value
            ' The bitmap is looked up from the pair of storage location and file name, so this
            ' setter and the StorageDestination setter both reload _image from the current values
            ' of both. The previous _image is passed to ImageContainer.GetImage along with them.
            _image = ImageContainer.GetImage(_image, PathUtility.StorageTypeToWindowsPath(_storageDestination), _imageFileName)
        End Set
    End Property

    ''' <summary>参照・更新 イメージファイル格納場所</summary>
    Public Property StorageDestination() As App.Enums.StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(ByVal value As App.Enums.StorageDestination)
            _storageDestination = value
            ' If StorageDestination is set before ImageFileName, the lookup runs while
            ' _imageFileName is still Nothing.
            _image = ImageContainer.GetImage(_image, PathUtility.StorageTypeToWindowsPath(_storageDestination), _imageFileName)
        End Set
    End Property

    ''' <summary>参照・更新 フォント</summary>
    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' On Windows CE the font is rebuilt through LayoutUtility.CreateFont from name, size
            ' and style; elsewhere the given Font object is kept as is. On Windows CE, value must
            ' not be Nothing, since its Name is read.
            If Environment.OSVersion.Platform = PlatformID.WinCE Then
                MyBase.Font = LayoutUtility.CreateFont(value.Name, value.Size, value.Style)
            Else
                MyBase.Font = value
            End If
        End Set
    End Property

    ''' <summary>参照・更新 文字列配置</summary>
    Public Property Alignment() As StringAlignment
        Get
            Return _alignment
        End Get
        Set(ByVal value As StringAlignment)
            _alignment = value
        End Set
    End Property

    ''' <summary>参照・更新 桁区切り表示フラグ</summary>
    Public Property UseNumberGroupSeparator() As Boolean
        Get
            Return _useNumberGroupSeparator
        End Get
        Set(ByVal value As Boolean)
            _useNumberGroupSeparator = value
        End Set
    End Property

    ''' <summary>入力コントロールの種類1～9</summary>
    Public ReadOnly Property LogEditType(index As Integer) As App.Enums.InputControl Implements ILogItemControl.LogEditType
        Get
            ' The log item description is fixed: every index reports a string text box.
            Return App.Enums.InputControl.StringTextBox
        End Get
    End Property

    ''' <summary>小数点以下桁数1～9</summary>
    Public ReadOnly Property DecimalPlaces(index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            ' Every index reports zero decimal places, and the next property reports no duplicate
            ' checking, whatever index is passed.
            Return 0
        End Get
    End Property

    ''' <summary>同一データチェック</summary>
    Public ReadOnly Property CheckDuplicateReading(index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' 同一ログコントロール判定
    ''' </summary>
    ''' <param name="index">キー項目インデックス</param>
    ''' <param name="targetLogItemControl">判定対象コントロール</param>
    ''' <returns>同一の場合True</returns>
    Public ReadOnly Property IsSameLogItem(index As Integer, ByVal targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            ' Equality is by reference, so only this same instance matches, for any index.
            Return Me Is targetLogItemControl
        End Get
    End Property

    ''' <summary>入力値</summary>
    Public ReadOnly Property InputValue As String Implements IFilterControl.InputValue
        Get
            ' The value comes from Text, so it is the grouped display string when separators are
            ' on.
            Return Text
        End Get
    End Property

    '=========================================================================================
    ' 関数定義
    '=========================================================================================
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' The values are assigned through the overridden and shadowed properties. TabStop is False
        ' so the label is skipped when the user tabs through the controls.
        BackColor = DEFAULT_BACK_COLOR
        ForeColor = DEFAULT_FORE_COLOR
        TabStop = False
    End Sub

    ''' <summary>
    ''' 表示値初期化
    ''' </summary>
    Public Overridable Sub Reset() Implements IBtInputControl.Reset
        ' Reset restores the designer text, then raises AfterReset and then
        ' ComparisonValueCountUpdated. It leaves _collationValues as it is.
        Text = _initialText

        OnAfterReset(EventArgs.Empty)
        OnComparisonValueCountUpdated(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' AfterReset発生
    ''' </summary>
    Protected Sub OnAfterReset(e As EventArgs)
        RaiseEvent AfterReset(Me, e)
    End Sub

    ''' <summary>
    ''' ComparisonValueCountUpdated発生
    ''' </summary>
    Protected Sub OnComparisonValueCountUpdated(e As EventArgs)
        ' The event is raised with EventArgs.Empty whatever e is passed in; every caller in this
        ' class passes EventArgs.Empty anyway.
        RaiseEvent ComparisonValueCountUpdated(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' DataUpdated発生
    ''' </summary>
    Protected Sub OnDataUpdated(e As EventArgs)
        RaiseEvent DataUpdated(Me, e)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The bitmap is handed back to ImageContainer only on an explicit Dispose. On the
        ' finalizer path (disposing False) it is not released here.
        If disposing AndAlso Not IsNothing(_image) Then
            ImageContainer.ReleaseImage(_image)
        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' コントロール名取得
    ''' </summary>
    ''' <param name="index">インデックス</param>
    ''' <returns>コントロール名</returns>
    Public Function GetControlName(index As Integer) As String Implements ILogItemControl.GetControlName
        ' The control's own Name is returned for every index.
        Return Name
    End Function

    ''' <summary>
    ''' ログテーブル項目型の取得を実装
    ''' </summary>
    Public Function GetLogTableFieldType(index As Integer) As App.Enums.SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        ' Every index maps to a text column in the log table.
        Return App.Enums.SqLiteFieldType.Text
    End Function

    ''' <summary>
    ''' ログ出力データを取得
    ''' </summary>
    ''' <remarks>データログへ書き込みたい、任意の形式で取得できる</remarks>
    Public Overridable Function GetLogData(index As Integer) As String Implements ILogItemControl.GetLogData
        ' This returns the display Text. GetCollationValue calls this method, so a subclass that
        ' overrides it also changes what AddCollationValue stores.
        Return Text
    End Function

    ''' <summary>
    ''' 入力チェックメソッド
    ''' インタフェースの実装
    ''' </summary>
    ''' <param name="checkTarget">チェック対象</param>
    ''' <param name="index">インデックス</param>
    ''' <returns>True OK ・ False NG</returns>
    Public Function CheckValidInput(ByVal checkTarget As String, Optional index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput
        ' Any string is accepted for any index.
        Return True
    End Function

    ''' <summary>
    ''' フォアブラシ色を取得
    ''' </summary>
    ''' <remarks>コントロールの状態に応じて適切な色を設定する</remarks>
    Private Function GetForeBrushColor() As Color
        ' A disabled control draws its text in light gray. The color applies only to text; the
        ' frame and background keep their own colors.
        If Not Enabled Then
            Return Color.LightGray
        End If

        Return ForeColor
    End Function

    ''' <summary>
    ''' 背景描画
    ''' </summary>
    ''' <param name="e">イベントデータ</param>
    Private Sub DrawBackground(e As PaintEventArgs)
        ' The whole client area is filled, border strip included. Because OnPaintBackground is
        ' empty, this is the only background fill.
        Using backBrush As New SolidBrush(BackColor)
            e.Graphics.FillRectangle(backBrush, ClientRectangle)
        End Using
    End Sub

    ''' <summary>
    ''' テキスト前処理
    ''' </summary>
    ''' <returns>処理後テキスト</returns>
    Private Function GetDisplayText() As String
        ' The raw stored string is the input. Grouping is applied only on the way out, so
        ' MyBase.Text keeps the ungrouped value.
        Dim displayText As String = MyBase.Text

        If _useNumberGroupSeparator Then
            displayText = MathUtility.GetDegitGroupingText(displayText)
        End If

        Return displayText
    End Function

    ''' <summary>
    ''' テキスト描画
    ''' </summary>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks>
    ''' - テキスト考察<br/>
    ''' 起動後最初の<see cref="DrawText"/>の呼び出しは<see cref="ClientSize"/>が小さい状態で発生する。<br/>
    ''' その為、<see cref="SizeChanged"/>などを乱発することは避けた方が良い。<br/>
    ''' </remarks>
    Private Sub DrawText(e As PaintEventArgs)
        ' With any border, two pixels are taken off each side for the frame lines. Example: a
        ' 100x30 client area gives a 96x26 text area at (2,2).
        Dim targetRectangle As Rectangle = ClientRectangle

        If _borderStyle <> BorderStyle.None Then
            targetRectangle.Inflate(-2, -2)
        End If

        Dim normalizedText As String
        Dim totalTextHeight As Single = 0
        Dim piledTexts As New List(Of String)

        ' CRLF pairs become CR, and the text is then split on CR only. "a" CRLF "b" gives two
        ' lines, while a lone LF does not start a new line.
        normalizedText = Text.Replace(Environment.NewLine, vbCr)
        Dim originalLines As String() = normalizedText.Split(vbCr.ToCharArray)

        For Each originalLine As String In originalLines
            ' An empty line becomes a single space so it still measures one line of height. This
            ' also keeps the blank line that a trailing newline leaves at the end.
            If String.IsNullOrEmpty(originalLine) Then
                originalLine = " "
            End If

            Dim placeForCharctorMeasureString As SizeF = e.Graphics.MeasureString(originalLine, Font)

            ' A line that fits the text width is kept whole; otherwise it is wrapped character by
            ' character below.
            If placeForCharctorMeasureString.Width <= targetRectangle.Width Then
                piledTexts.Add(originalLine)
                totalTextHeight += placeForCharctorMeasureString.Height
            Else
                Dim lineParts As String = String.Empty
                Dim adjecentCharctor As String

                ' The loop grows lineParts one character at a time and measures it together with
                ' the next character. When that pair would overflow, lineParts is emitted without
                ' the next character, which then starts the next piece. Example: if "abc" fits but
                ' "abcd" does not, "abc" is emitted at index 2 and "d" begins a new piece. A
                ' single character wider than the area still ends up alone on its own line.
                For charIndex As Integer = 0 To originalLine.Length - 1
                    lineParts = lineParts & originalLine(charIndex)

                    If charIndex + 1 <= originalLine.Length - 1 Then
                        adjecentCharctor = originalLine(charIndex + 1)
                    Else
                        adjecentCharctor = String.Empty
                    End If

                    placeForCharctorMeasureString = e.Graphics.MeasureString(lineParts & adjecentCharctor, Font)

                    ' The height added is the one measured for lineParts plus the next character,
                    ' not for lineParts alone.
                    If targetRectangle.Width < placeForCharctorMeasureString.Width Then
                        totalTextHeight += placeForCharctorMeasureString.Height
                        piledTexts.Add(lineParts)
                        lineParts = String.Empty

                        If charIndex = originalLine.Length - 1 Then
                            If Not String.IsNullOrEmpty(adjecentCharctor) Then
                                totalTextHeight += placeForCharctorMeasureString.Height
                                piledTexts.Add(adjecentCharctor)
                            End If
                        End If
                    ElseIf charIndex = originalLine.Length - 1 Then
                        ' At the last character the remainder fits (adjecentCharctor is empty
                        ' there), so it is emitted as the final piece.
                        totalTextHeight += placeForCharctorMeasureString.Height
                        piledTexts.Add(lineParts)
                    End If
                Next
            End If
        Next

        Using foreBrush As New SolidBrush(GetForeBrushColor)
            Using alignmentStringFormat As StringFormat = LayoutUtility.CreateStringFormat(_alignment)
                Dim drawStartX As Integer = targetRectangle.X
                Dim drawStartY As Integer = targetRectangle.Y

                ' The block is centred vertically only when all lines fit. Otherwise drawing
                ' starts at the top and lines past the bottom edge are clipped by the control.
                ' Example: a 26-pixel area with 16 pixels of text starts at 2 + 5 = 7.
                If totalTextHeight <= targetRectangle.Height Then
                    drawStartY += (targetRectangle.Height - totalTextHeight) / 2
                End If

                For Each lineText As String In piledTexts
                    ' Each line is measured again, and the height is converted to whole pixels.
                    ' The next line starts exactly below it, so the drawn heights can differ
                    ' slightly from totalTextHeight.
                    Dim lineHeight As Integer = e.Graphics.MeasureString(lineText, Font).Height
                    Dim drawRectangle As Rectangle = New Rectangle(drawStartX, drawStartY, targetRectangle.Width, lineHeight)
                    ' Horizontal placement comes from the StringFormat that LayoutUtility builds
                    ' from _alignment. Each line gets its own rectangle, one full text width wide.
                    e.Graphics.DrawString(lineText, Font, foreBrush, drawRectangle, alignmentStringFormat)
                    drawStartY += lineHeight
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' イメージの描画
    ''' </summary>
    ''' <param name="e">イベントデータ</param>
    Private Sub DrawImage(e As PaintEventArgs)
        If Not _image Is Nothing Then
            ' The image is drawn at its natural size from the top-left corner, without scaling, so
            ' parts beyond the control are cut off.
            e.Graphics.DrawImage(_image, MARGIN_IMAGE, 0)
        End If
    End Sub

    ''' <summary>
    ''' フレーム枠の描画
    ''' </summary>
    ''' <param name="e">イベントデータ</param>
    Private Sub DrawFrame(e As PaintEventArgs)
        ' The points below give up to three nested one-pixel rings. Example: for Width 100, the
        ' outer vertical lines are at x 0 and 99, the middle ones at 1 and 98, and the inner ones
        ' at 2 and 97.
        If _borderStyle = BorderStyle.None Then
            Return
        End If
        Dim outsideLeftTop As New Point(0, 0)
        Dim outsideRightBottom As New Point(Width - FRAME_LINE_WIDTH, Height - FRAME_LINE_WIDTH)
        Dim middleLeftTop As New Point(FRAME_LINE_WIDTH, FRAME_LINE_WIDTH)
        Dim middleRightBottom As New Point(Width - (FRAME_LINE_WIDTH * 2), Height - (FRAME_LINE_WIDTH * 2))
        Dim insideLeftTop As New Point(FRAME_LINE_WIDTH * 2, FRAME_LINE_WIDTH * 2)
        Dim insideRightBottom As New Point(Width - (FRAME_LINE_WIDTH * 3), Height - (FRAME_LINE_WIDTH * 3))

        ' 外枠
        Using framePen = New Pen(COLOR_OUTSIDE_FRAME_LINE)
            ' DrawRectangle takes a width and height here, and Width - 1 keeps the right and
            ' bottom edges inside the control.
            e.Graphics.DrawRectangle(framePen, outsideLeftTop.X, outsideLeftTop.Y, outsideRightBottom.X, outsideRightBottom.Y)
        End Using

        ' FixedSingle stops after the single dark outline. Any other non-None style goes on to add
        ' a bevel, dark on the top-left and light on the bottom-right.
        If _borderStyle = BorderStyle.FixedSingle Then
            Return
        End If

        ' 中央左上
        Using framePen = New Pen(COLOR_MIDDLE_TOPLEFT_LINE)
            e.Graphics.DrawLine(framePen, middleLeftTop.X, middleLeftTop.Y, middleRightBottom.X, middleLeftTop.Y)
            e.Graphics.DrawLine(framePen, middleLeftTop.X, middleLeftTop.Y, middleLeftTop.X, middleRightBottom.Y)
        End Using

        ' 内側左上
        Using framePen = New Pen(COLOR_INSIDE_TOPLEFT_LINE)
            e.Graphics.DrawLine(framePen, insideLeftTop.X, insideLeftTop.Y, insideRightBottom.X, insideLeftTop.Y)
            e.Graphics.DrawLine(framePen, insideLeftTop.X, insideLeftTop.Y, insideLeftTop.X, insideRightBottom.Y)
        End Using

        ' 中央右下
        Using framePen = New Pen(COLOR_MIDDLE_BOTTOMRIGHT_LINE)
            e.Graphics.DrawLine(framePen, middleRightBottom.X, middleLeftTop.Y, middleRightBottom.X, middleRightBottom.Y)
            e.Graphics.DrawLine(framePen, middleLeftTop.X, middleRightBottom.Y, middleRightBottom.X, middleRightBottom.Y)
        End Using

        ' 内側右下
        Using framePen = New Pen(COLOR_INSIDE_BOTTOMRIGHT_LINE)
            e.Graphics.DrawLine(framePen, insideRightBottom.X, insideLeftTop.Y, insideRightBottom.X, insideRightBottom.Y)
            e.Graphics.DrawLine(framePen, insideLeftTop.X, insideRightBottom.Y, insideRightBottom.X, insideRightBottom.Y)
        End Using
    End Sub

    ''' <summary>
    ''' 照合値取得
    ''' </summary>
    ''' <returns>照合値</returns>
    Public Function GetCollationValue(index As Integer) As Object Implements ICollationTarget.GetCollationValue
        ' The collation value is the log data for the same index.
        Return GetLogData(index)
    End Function

    ''' <summary>
    ''' 照合値一覧の取得
    ''' </summary>
    ''' <returns>照合値</returns>
    Public Function GetAllCollationValues(index As Integer) As List(Of Object) Implements ICollationTarget.GetAllCollationValues
        ' The list itself is returned, not a copy, and the index is ignored. The result is Nothing
        ' until the first AddCollationValue and again after ClearCollationValue.
        Return _collationValues
    End Function

    ''' <summary>
    ''' 照合値を追加。追加された要素は末尾となる。
    ''' </summary>
    Public Sub AddCollationValue() Implements ICollationTarget.AddCollationValue
        ' The list is created on the first add. The value appended is always the one for index 0.
        If IsNothing(_collationValues) Then
            _collationValues = New List(Of Object)
        End If

        _collationValues.Add(GetCollationValue(0))

        OnComparisonValueCountUpdated(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 照合値を削除
    ''' </summary>
    Public Sub RemoveCollationValue(rowIndex As Integer) Implements ICollationTarget.RemoveCollationValue
        If IsNothing(_collationValues) Then
            Return
        End If

        ' An index at or past Count is ignored without raising the event. A negative index reaches
        ' RemoveAt, which throws ArgumentOutOfRangeException.
        If _collationValues.Count <= rowIndex Then
            Return
        End If

        _collationValues.RemoveAt(rowIndex)

        OnComparisonValueCountUpdated(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 照合値を削除
    ''' </summary>
    Public Sub ClearCollationValue() Implements ICollationTarget.ClearCollationValue
        ' Clearing drops the list entirely rather than emptying it, so GetAllCollationValues
        ' returns Nothing afterwards.
        _collationValues = Nothing

        OnComparisonValueCountUpdated(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' 検索条件値入力コントロール返却
    ''' </summary>
    ''' <returns>値入力コントロール</returns>
    Public Function GetCollationInputControl(index As Integer) As Control Implements ICollationTarget.GetCollationInputControl
        ' The label itself serves as the value input control for every index.
        Return Me
    End Function

    ''' <summary>
    ''' 一覧表示するコントロールにデータ格納
    ''' </summary>
    ''' <param name="searchResult">データテーブル</param>
    ''' <param name="columnIndex">列インデックス</param>
    ''' <remarks>一覧表示するコントロールがテキストを使う場合</remarks>
    Public Overridable Sub SetSearchResult(searchResult As DataTable, columnIndex As Integer) Implements ISearchViewDisplayControl.SetSearchResult
        ' A table with no rows leaves Text and the collation list unchanged.
        If IsNothing(searchResult) Then
            Return
        End If

        If searchResult.Rows.Count > 0 Then
            If searchResult.Columns.Count <= 0 Then
                Return
            End If

            ' Only the first cell of the first row is shown. CStr throws InvalidCastException if
            ' that cell holds DBNull.
            Text = CStr(searchResult.Rows(0).Item(0))

            ' Each non-empty result appends one collation value, the newly shown text, and raises
            ' ComparisonValueCountUpdated.
            AddCollationValue()
        End If
    End Sub

    ''' <summary>
    ''' Left empty so the base class does not erase the background separately; DrawBackground in
    ''' OnPaint is the only fill.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
    End Sub

    ''' <summary>
    ''' 描画指示
    ''' </summary>
    ''' <param name="e">イベントデータ</param>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Drawing order matters: the background comes first, then the text with the frame over it.
        ' In image mode, only the image is drawn, with no text and no frame.
        MyBase.OnPaint(e)

        DrawBackground(e)

        If Not _imaging Then
            DrawText(e)
            DrawFrame(e)
        Else
            DrawImage(e)
        End If
    End Sub

    ''' <summary>
    ''' テキスト設定指示
    ''' </summary>
    ''' <param name="e">イベントデータ</param>
    ''' <remarks>テキスト変更時、<see cref="Invalidate"/>を発生させ即時描画処理を呼び出せる様にする。</remarks>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)

        ' Invalidate queues a repaint, so every text change, including one made by InitialText or
        ' Reset, is redrawn.
        Invalidate()
    End Sub

End Class
