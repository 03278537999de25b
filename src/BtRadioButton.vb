''' <summary>
''' Wraps a RadioButton docked to fill, so the colour, font and text settings are forwarded to the
''' inner button that covers the control.
''' </summary>
Public Class BtRadioButton

    Private Shared ReadOnly DEFAULT_BACK_COLOR As Color = Color.White
    Private Shared ReadOnly DEFAULT_FORE_COLOR As Color = Color.Black

    Public Overloads Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            MyBase.ForeColor = value
            Me.BaseRadioButton.ForeColor = value
        End Set
    End Property
    Public Overloads Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
            Me.BaseRadioButton.BackColor = value
        End Set
    End Property
    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(value As Font)
            ' On Windows CE a new font is built from the name, size and style. The inner button
            ' gets the same instance as the control.
            If System.Environment.OSVersion.Platform = PlatformID.WinCE Then
                MyBase.Font = LayoutUtility.CreateFont(value.Name, value.Size, value.Style)
                Me.BaseRadioButton.Font = MyBase.Font
            Else
                MyBase.Font = value
                Me.BaseRadioButton.Font = value
            End If

        End Set
    End Property
    ''' <summary>
    ''' Text is kept only on the inner button; the base UserControl text is not set.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return Me.BaseRadioButton.Text
        End Get
        Set(value As String)
            Me.BaseRadioButton.Text = value
        End Set
    End Property
    Public Overloads Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(value As Size)
            MyBase.Size = value
        End Set
    End Property
    Public Overloads Property Checked() As Boolean
        Get
            Return Me.BaseRadioButton.Checked
        End Get
        Set(value As Boolean)
            Me.BaseRadioButton.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Arrow keys reach KeyDown, where the group moves between its buttons, as on the device; the
    ''' desktop container would otherwise move focus into the inner button.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    ''' <summary>
    ''' A click gives the inner button focus on the desktop; its focus and keys are passed on as the
    ''' wrapper's, as on the device where the wrapper keeps focus.
    ''' </summary>
    Private Sub BaseRadioButton_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles BaseRadioButton.PreviewKeyDown
        e.IsInputKey = IsInputKey(e.KeyData)
    End Sub

    Private Sub BaseRadioButton_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles BaseRadioButton.KeyDown
        OnKeyDown(e)
    End Sub

    Private Sub BaseRadioButton_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles BaseRadioButton.GotFocus
        OnGotFocus(e)
    End Sub

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期設定
        Me.BackColor = DEFAULT_BACK_COLOR
        Me.ForeColor = DEFAULT_FORE_COLOR

    End Sub

End Class
