''' <summary>
''' Draws a two-pixel frame around the focused control using four thin labels (left, top, right,
''' bottom) placed as siblings of that control rather than painting. The constructor creates the
''' labels hidden inside the screen control, except in design mode. ShowFocusFrame hides any
''' previous frame, moves the labels under the new control's parent when it differs, then places and
''' shows them. HideFocusFrame undoes this only for the currently framed control, and Dispose
''' removes the labels from whichever parent holds them at that time.
''' </summary>
Public Class FocusFrameDrawer
    Implements IDisposable

    Private Const NUMBER_OF_FOCUSLABELS As Integer = 4

    Private _focusLabels(NUMBER_OF_FOCUSLABELS - 1) As Label

    Private _focusedControl As Control
    Private _focusLabelParent As Control
    Private ReadOnly _screenControl As Control

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal screenControl As Control)

        _screenControl = screenControl
        ' Tracks which control currently owns the labels, so later moves and Dispose remove them
        ' from the right parent.
        _focusLabelParent = _screenControl

        ' In design mode no labels are created, so the array slots stay Nothing; Dispose skips
        ' such slots.
        If LayoutUtility.IsDesignMode Then
            Return
        End If

        For i As Integer = 0 To NUMBER_OF_FOCUSLABELS - 1
            _focusLabels(i) = New Label

            _focusLabels(i).BackColor = TerminalSetting.FRAME_COLOR
            _focusLabels(i).Visible = False

            _screenControl.Controls.Add(_focusLabels(i))
        Next

    End Sub

#Region " IDisposable "

    ''' <summary>
    ''' Cleanup
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        For Each label In _focusLabels

            If IsNothing(label) Then
                Continue For
            End If

            ' Removes each label from its current parent, which may differ from the screen control
            ' after a move.
            _focusLabelParent.Controls.Remove(label)
            label.Dispose()

        Next

        _focusLabels = Nothing
        _focusLabels = Nothing

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Shows the focus frame of a given control.
    ''' </summary>
    Public Sub ShowFocusFrame(ByVal control As Control)

        If Not IsNothing(_focusedControl) Then

            ' Returns before any repositioning, so repeated calls for the same control leave the
            ' frame as it is.
            If _focusedControl.Equals(control) Then
                Return
            Else
                HideFocusFrame(_focusedControl)
            End If

        End If

        _focusedControl = control

        Dim focusLabelBounds As Rectangle = GetFocusLabelBounds(_focusedControl)

        If Not TypeOf control Is BtButton Then
            ' Inflate grows each side by 2, so the strips sit just outside the control: bounds
            ' (10,10,50,20) become (8,8,54,24). BtButton frames stay within the button's own
            ' bounds.
            focusLabelBounds.Inflate(2, 2)
        End If

        'Left
        With _focusLabels(0)
            .Location = New Point(focusLabelBounds.Left, focusLabelBounds.Top)
            .Size = New Size(2, focusLabelBounds.Height)
        End With
        'Top
        With _focusLabels(1)
            .Location = New Point(focusLabelBounds.Left, focusLabelBounds.Top)
            .Size = New Size(focusLabelBounds.Width, 2)
        End With
        'Right
        With _focusLabels(2)
            ' Right is X+Width, so with (8,8,54,24) the strip starts at x=60 and covers columns
            ' 60–61, the last two inside the rectangle.
            .Location = New Point(focusLabelBounds.Right - 2, focusLabelBounds.Top)
            .Size = New Size(2, focusLabelBounds.Height)
        End With
        'Bottom
        With _focusLabels(3)
            .Location = New Point(focusLabelBounds.Left, focusLabelBounds.Bottom - 2)
            .Size = New Size(focusLabelBounds.Width, 2)
        End With

        For i As Integer = 0 To NUMBER_OF_FOCUSLABELS - 1
            ' Indices 0–3 put the labels at the front of the z-order, above the framed control and
            ' its siblings.
            _focusLabelParent.Controls.SetChildIndex(_focusLabels(i), i)
        Next

        For Each label In _focusLabels

            label.Visible = True
        Next

    End Sub

    ''' <summary>
    ''' Hides the focus frame of a given control.
    ''' </summary>
    Public Sub HideFocusFrame(ByVal control As Control)

        ' This reference check ignores a late hide for a control that has already lost the frame
        ' to another control.
        If Not _focusedControl Is control Then
            Return
        End If

        _focusedControl = Nothing

        For Each label In _focusLabels

            label.Visible = False
        Next

    End Sub

#End Region

#Region " Private Method "

    ''' <summary>
    ''' Obtains a rectangle region in which the four labels that consist of the focus frame
    ''' are located.
    ''' </summary>
    Private Function GetFocusLabelBounds(ByVal control As Control) As Rectangle

        Dim parentControl = control.Parent

        ' Control.Bounds is in the parent's coordinates, so the labels must share that parent for
        ' the returned rectangle to line up.
        If _focusLabelParent IsNot parentControl Then

            For Each label In _focusLabels

                _focusLabelParent.Controls.Remove(label)
                parentControl.Controls.Add(label)

            Next

            _focusLabelParent = parentControl

        End If

        Return control.Bounds

    End Function

#End Region

End Class
