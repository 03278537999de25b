''' <summary>
''' A DataGrid whose key handling follows KeyOperationType. In TabTransition mode IsInputKey claims
''' every key, and OnKeyDown passes Enter to the base grid, raises FocusTransition for Up and Down
''' and VScroll for Left and Right, and drops all other keys. In the other mode Left and Right raise
''' HScroll and every other key goes to the base grid. The constructor shrinks the grid's scroll bar
''' children to zero size, so scrolling is left to whoever handles these events.
''' </summary>
Public Class CustomDataGrid
    Inherits DataGrid

#Region "Design Members"
    Public Delegate Sub VScrollEventHandler(ByVal e As KeyEventArgs)
    Public Delegate Sub HScrollEventHandler(ByVal e As KeyEventArgs)
    Public Delegate Sub FocusTransitionEventHandler(ByVal e As KeyEventArgs)
#End Region


#Region "Private Members"
    ''' <summary>
    ''' Defaults to TabTransition, so a new grid claims every key as input until the property is
    ''' changed.
    ''' </summary>
    Private _keyOperationType As KeyOperationType = KeyOperationType.TabTransition
#End Region


#Region "Public Properties"
    ''' <summary>
    ''' IsInputKey and OnKeyDown read the field on each key, so a change takes effect with the next
    ''' key press.
    ''' </summary>
    Public Property KeyOperationType() As KeyOperationType
        Get
            Return _keyOperationType
        End Get
        Set(ByVal value As KeyOperationType)
            _keyOperationType = value
        End Set
    End Property

#End Region

#Region "Events"
    Public Event VScroll As CustomDataGrid.VScrollEventHandler
    Public Event HScroll As CustomDataGrid.HScrollEventHandler
    Public Event FocusTransition As CustomDataGrid.FocusTransitionEventHandler
#End Region


#Region "Constructor"
    Public Sub New()
        MyBase.New()
        ' Runs once, at construction: scroll bars present then are only resized to zero, not
        ' removed, and controls added later are not touched.
        HideScrollBar()
    End Sub
#End Region

#Region "Methods"

    'Private Methods
    Private Sub HideScrollBar()
        For Each ctl As Control In Controls
            If TypeOf ctl Is VScrollBar Then
                ctl.Width = 0
            ElseIf TypeOf ctl Is HScrollBar Then
                ctl.Height = 0

            End If
        Next ctl

    End Sub
    Private Sub TabTransitionModeKeyAction(ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                ' Only Enter reaches the base grid in this mode; because other keys skip
                ' MyBase.OnKeyDown, KeyDown subscribers never see them.
                MyBase.OnKeyDown(e)
            Case Keys.Up, _
                 Keys.Down
                RaiseEvent FocusTransition(e)
            Case Keys.Left, _
                 Keys.Right
                ' Left and Right raise VScroll here, while the other mode raises HScroll for the
                ' same keys.
                RaiseEvent VScroll(e)

        End Select
    End Sub
    Private Sub EditModeKeyAction(ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Left, _
                 Keys.Right
                RaiseEvent HScroll(e)
            Case Else
                ' Up, Down, Tab and any other key keep the base grid's own handling.
                MyBase.OnKeyDown(e)
        End Select
    End Sub

    'Protected Methods
    ''' <summary>
    ''' The device's grid hands every key to OnKeyDown, where the mode decides. The desktop grid
    ''' would take navigation keys first as dialog keys; in edit mode it keeps those but Enter,
    ''' Left and Right, so that it moves its current row as the device's grid does.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' Every key, Tab included, counts as input here, so none is taken as a dialog key before
        ' OnKeyDown.
        If _keyOperationType = KeyOperationType.TabTransition Then
            Return True
        End If
        Select Case keyData
            Case Keys.Enter, Keys.Left, Keys.Right
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If _keyOperationType = KeyOperationType.TabTransition Then
            TabTransitionModeKeyAction(e)
        Else
            EditModeKeyAction(e)
        End If
    End Sub
#End Region

End Class
