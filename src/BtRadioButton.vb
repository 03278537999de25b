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

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期設定
        Me.BackColor = DEFAULT_BACK_COLOR
        Me.ForeColor = DEFAULT_FORE_COLOR

    End Sub

End Class
