''' <summary>
''' ボタンコントロール
''' </summary>
''' <remarks>
''' Enter キーまたはクリックで Click と DataInput を発生させます。
''' テキストまたはイメージ(通常・押下・選択・無効)を描画し、フォーカス時は専用の色で描画します。
''' </remarks>
Public Class BtButton
    Inherits Control

    ''' <summary>フレーム枠線幅</summary>
    Private Const FRAME_LINE_WIDTH As Integer = 1

    ''' <summary>
    ''' Defaults: centred text, a single-line frame, text mode, and images read from drive 1.
    ''' </summary>
    Private _alignment As StringAlignment = StringAlignment.Center
    Private _borderStyle As BorderStyle = BorderStyle.FixedSingle
    Private _buttonType As App.Enums.ButtonType = App.Enums.ButtonType.Text
    ''' <summary>
    ''' One image name per state. GetStateImageFileName picks among them, and OnPaint falls back to
    ''' the normal name when the chosen one is empty.
    ''' </summary>
    Private _normalImageFileName As String
    Private _pressedImageFileName As String
    Private _selectedImageFileName As String
    Private _disabledImageFileName As String
    ''' <summary>
    ''' While focused, these colours replace BackColor and ForeColor in OnPaint.
    ''' </summary>
    Private _focusedBackColor As Color = Color.Gainsboro
    Private _focusedForeColor As Color = Color.Black
    Private _imageDisplaySize As App.Enums.ImageDisplaySize = App.Enums.ImageDisplaySize.Original
    ''' <summary>
    ''' Used only while _isImageTransparent is True.
    ''' </summary>
    Private _imageTransparentColor As Color = Color.White
    Private _isImageTransparent As Boolean = False
    Private _showFocusedBorder As Boolean = False
    Private _storageDestination As App.Enums.StorageDestination = App.Enums.StorageDestination.Drive1

    ''' <summary>押下中かどうか</summary>
    Private _isPressed As Boolean = False

    ''' <summary>表示中のイメージ</summary>
    Private _image As Image = Nothing

    ''' <summary>表示中のイメージファイル名</summary>
    Private _imageFileName As String = Nothing

    ''' <summary>ボタンが押されたことを通知するイベント</summary>
    Public Event DataInput As EventHandler(Of DataInputEventArgs)

    ''' <summary>
    ''' Each appearance setter calls Invalidate, so the next paint shows the new value without any
    ''' other call.
    ''' </summary>
    Public Property Alignment() As StringAlignment
        Get
            Return _alignment
        End Get
        Set(ByVal value As StringAlignment)
            _alignment = value
            Invalidate()
        End Set
    End Property

    Public Property BorderStyle() As BorderStyle
        Get
            Return _borderStyle
        End Get
        Set(ByVal value As BorderStyle)
            _borderStyle = value
            Invalidate()
        End Set
    End Property

    Public Property ButtonType() As App.Enums.ButtonType
        Get
            Return _buttonType
        End Get
        Set(ByVal value As App.Enums.ButtonType)
            _buttonType = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The image-name setters leave _imageFileName alone. OnPaint compares the state's name with it
    ''' and reloads only when they differ. For example, changing the normal name from "a" to "b"
    ''' while in the normal state reloads on the next paint.
    ''' </summary>
    Public Property NormalImageFileName() As String
        Get
            Return _normalImageFileName
        End Get
        Set(ByVal value As String)
            _normalImageFileName = value
            Invalidate()
        End Set
    End Property

    Public Property PressedImageFileName() As String
        Get
            Return _pressedImageFileName
        End Get
        Set(ByVal value As String)
            _pressedImageFileName = value
            Invalidate()
        End Set
    End Property

    Public Property SelectedImageFileName() As String
        Get
            Return _selectedImageFileName
        End Get
        Set(ByVal value As String)
            _selectedImageFileName = value
            Invalidate()
        End Set
    End Property

    Public Property DisabledImageFileName() As String
        Get
            Return _disabledImageFileName
        End Get
        Set(ByVal value As String)
            _disabledImageFileName = value
            Invalidate()
        End Set
    End Property

    Public Property FocusedBackColor() As Color
        Get
            Return _focusedBackColor
        End Get
        Set(ByVal value As Color)
            _focusedBackColor = value
            Invalidate()
        End Set
    End Property

    Public Property FocusedForeColor() As Color
        Get
            Return _focusedForeColor
        End Get
        Set(ByVal value As Color)
            _focusedForeColor = value
            Invalidate()
        End Set
    End Property

    Public Property ImageDisplaySize() As App.Enums.ImageDisplaySize
        Get
            Return _imageDisplaySize
        End Get
        Set(ByVal value As App.Enums.ImageDisplaySize)
            _imageDisplaySize = value
            Invalidate()
        End Set
    End Property

    Public Property ImageTransparentColor() As Color
        Get
            Return _imageTransparentColor
        End Get
        Set(ByVal value As Color)
            _imageTransparentColor = value
            Invalidate()
        End Set
    End Property

    Public Property IsImageTransparent() As Boolean
        Get
            Return _isImageTransparent
        End Get
        Set(ByVal value As Boolean)
            _isImageTransparent = value
            Invalidate()
        End Set
    End Property

    ''' <summary>フォーカス時にフォーカス枠を表示するか</summary>
    Public Property ShowFocusedBorder() As Boolean
        Get
            ' Read only in OnGotFocus, and the setter does not repaint. A change therefore takes
            ' effect the next time the button gains focus.
            Return _showFocusedBorder
        End Get
        Set(ByVal value As Boolean)
            _showFocusedBorder = value
        End Set
    End Property

    Public Property StorageDestination() As App.Enums.StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(ByVal value As App.Enums.StorageDestination)
            _storageDestination = value
            ' Clearing the cached name makes OnPaint reload from the new drive, even when the file
            ' name itself is unchanged.
            _imageFileName = Nothing
            Invalidate()
        End Set
    End Property

    Public Sub New()
        ' Selectable plus TabStop let the button take focus by click or Tab. Without focus it
        ' would never receive the Enter key.
        SetStyle(ControlStyles.Selectable, True)
        TabStop = True
    End Sub

    ''' <summary>
    ''' ボタンを押したときと同じ処理を行います。
    ''' </summary>
    Public Sub PerformClick()
        ' Goes through OnClick, so Click and DataInput both fire, the same as when Enter is
        ' released.
        OnClick(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Click を発生させた後、DataInput を通知します。
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' Click is raised first and then DataInput, each time with fresh args. This class never
        ' reads their Result.
        MyBase.OnClick(e)
        RaiseEvent DataInput(Me, New DataInputEventArgs())
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' Returning True for Enter sends the key to OnKeyDown and OnKeyUp instead of letting
        ' form-level key processing take it.
        If keyData = Keys.Enter Then
            Return True
        End If
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' A KeyDown handler that sets Handled stops the press, and then no click follows on
        ' release.
        If e.KeyCode = Keys.Enter AndAlso Not e.Handled Then
            SetPressed(True)
        End If
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        ' 押下中に離された時だけクリックとみなす
        If e.KeyCode = Keys.Enter AndAlso _isPressed Then
            ' Clicks only on a release that follows a press here. Enter released after focus
            ' arrived mid-press, or after focus loss cleared _isPressed, does nothing.
            SetPressed(False)
            e.Handled = True
            PerformClick()
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Takes focus and draws the pressed state. The click itself comes from the base control's
        ' mouse handling, not from this method.
        Focus()
        SetPressed(True)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        ' The pressed state is cleared before the base call, so MouseUp handlers already see the
        ' button released.
        SetPressed(False)
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        ' The frame is shown only when ShowFocusedBorder is set. OnLostFocus always hides it, so a
        ' frame shown before the flag was turned off is still removed.
        If _showFocusedBorder Then
            FocusFrameUtility.ShowFocusFrame(Me)
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        ' Losing focus while a key or mouse button is held drops the pressed look. A later Enter
        ' release then does not count as a click.
        SetPressed(False)
        FocusFrameUtility.HideFocusFrame(Me)
        Invalidate()
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        Invalidate()
    End Sub

    Private Sub SetPressed(ByVal value As Boolean)
        ' Repaints only when the state actually changes, so repeated key-down events do not
        ' redraw.
        If _isPressed <> value Then
            _isPressed = value
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The image goes back to ImageContainer rather than being disposed directly. This happens
        ' only on an explicit dispose.
        If disposing AndAlso Not IsNothing(_image) Then
            ImageContainer.ReleaseImage(_image)
            _image = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' 状態(無効・押下・選択・通常)に応じたイメージファイル名を返します。
    ''' </summary>
    Private Function GetStateImageFileName() As String
        ' Priority runs disabled, then pressed, then focused, then normal. For example, a focused
        ' button being pressed shows the pressed image.
        If Not Enabled Then
            Return _disabledImageFileName
        ElseIf _isPressed Then
            Return _pressedImageFileName
        ElseIf Focused Then
            Return _selectedImageFileName
        End If
        Return _normalImageFileName
    End Function

    ''' <summary>
    ''' Left empty so the background is painted once, in OnPaint.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Focus alone picks the back colour. For the fore colour, disabled wins over focus, so a
        ' disabled button's text is always LightGray.
        Dim backColorOfState As Color = If(Focused, _focusedBackColor, BackColor)
        Dim foreColorOfState As Color = If(Not Enabled, Color.LightGray, If(Focused, _focusedForeColor, ForeColor))
        Using backBrush As New SolidBrush(backColorOfState)
            e.Graphics.FillRectangle(backBrush, ClientRectangle)
        End Using

        If _buttonType = App.Enums.ButtonType.Image Then
            Dim fileName As String = GetStateImageFileName()
            ' An empty name for the current state falls back to the normal image. When that is
            ' empty too, the empty name is what gets compared and loaded.
            If String.IsNullOrEmpty(fileName) Then
                fileName = _normalImageFileName
            End If
            ' Loads only when the wanted name differs from the cached one, so an unchanged state
            ' costs no file access. The current image is passed to GetImage together with the new
            ' name.
            If fileName <> _imageFileName Then
                _image = ImageContainer.GetImage(_image, PathUtility.StorageTypeToWindowsPath(_storageDestination), fileName)
                _imageFileName = fileName
            End If
            ' When no image is present, only the background and frame are drawn.
            If Not IsNothing(_image) Then
                ' The destination comes from ImageDisplaySize, and the source is always the whole
                ' image.
                Dim destination As Rectangle = DrawUtility.GetImageDisplaySizeRectangle(_imageDisplaySize, _image, Me, 0)
                DrawUtility.DrawImage(e.Graphics, _image, destination, New Rectangle(0, 0, _image.Width, _image.Height), _isImageTransparent, _imageTransparentColor)
            End If
        Else
            Dim textRectangle As Rectangle = ClientRectangle
            ' Text is inset 2 pixels on every side. For example, a 100x28 button gives a 96x24
            ' area at (2,2).
            textRectangle.Inflate(-2, -2)
            Using foreBrush As New SolidBrush(foreColorOfState)
                Using format As StringFormat = LayoutUtility.CreateStringFormat(_alignment)
                    ' Vertical centring is fixed, while horizontal placement follows Alignment.
                    format.LineAlignment = StringAlignment.Center
                    e.Graphics.DrawString(Text, Font, foreBrush, textRectangle, format)
                End Using
            End Using
        End If
        ' Drawn last, so the frame stays on top of the image or text.
        DrawFrame(e.Graphics)
    End Sub

    ''' <summary>
    ''' 枠を描画します。Fixed3D は浮き出し(押下中は沈み込み)で描画します。
    ''' </summary>
    Private Sub DrawFrame(ByVal g As Graphics)
        If _borderStyle = BorderStyle.None Then
            Return
        End If
        ' DrawRectangle covers x through x+width, so subtracting one keeps the frame inside the
        ' control. For example, 100x28 gives right=99 and bottom=27, the last pixel column and
        ' row.
        Dim right As Integer = Width - FRAME_LINE_WIDTH
        Dim bottom As Integer = Height - FRAME_LINE_WIDTH
        Using framePen As New Pen(SystemColors.ControlDarkDark)
            g.DrawRectangle(framePen, 0, 0, right, bottom)
        End Using
        ' Any style other than None and FixedSingle gets the bevel below, drawn one pixel inside
        ' the outer frame.
        If _borderStyle = BorderStyle.FixedSingle Then
            Return
        End If
        ' Swapping the two colours while pressed turns a raised look (light top-left) into a
        ' sunken one (dark top-left).
        Dim topLeftColor As Color = If(_isPressed, SystemColors.ControlDark, SystemColors.ControlLightLight)
        Dim bottomRightColor As Color = If(_isPressed, SystemColors.ControlLightLight, SystemColors.ControlDark)
        Using topLeftPen As New Pen(topLeftColor), bottomRightPen As New Pen(bottomRightColor)
            ' For a 100x28 button the bevel lines run from x=1 to 98 and y=1 to 26, just inside
            ' the outer frame.
            g.DrawLine(topLeftPen, 1, 1, right - 1, 1)
            g.DrawLine(topLeftPen, 1, 1, 1, bottom - 1)
            g.DrawLine(bottomRightPen, right - 1, 1, right - 1, bottom - 1)
            g.DrawLine(bottomRightPen, 1, bottom - 1, right - 1, bottom - 1)
        End Using
    End Sub

End Class
