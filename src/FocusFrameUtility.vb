''' <summary>
''' Routes focus-frame requests to the nearest ancestor that implements IFocusFrameScreen.
''' </summary>
Public Class FocusFrameUtility

    ''' <summary>
    ''' Shows the focus frame of a given control.
    ''' </summary>
    ''' <remarks>
    ''' The form of a given control must properly implement an <see cref="IFocusFrameScreen"/> interface.
    ''' </remarks>
    Public Shared Sub ShowFocusFrame(ByVal control As Control)

        ' Any exception is discarded, so focus handling never throws into the caller.
        Try

            Dim parentScreen As IFocusFrameScreen = GetParentScreen(control)

            ' If no ancestor implements the interface, the call is a no-op.
            If parentScreen Is Nothing Then
                Return
            End If

            parentScreen.ShowFocusFrame(control)

        Catch ex As Exception

            ' If exception is thrown, do nothing.

        End Try

    End Sub

    ''' <summary>
    ''' Hides the focus frame of a given control.
    ''' </summary>
    ''' <remarks>
    ''' The form of a given control must properly implement an <see cref="IFocusFrameScreen"/> interface.
    ''' </remarks>
    Public Shared Sub HideFocusFrame(ByVal control As Control)

        Try

            Dim parentScreen As IFocusFrameScreen = GetParentScreen(control)

            If parentScreen Is Nothing Then
                Return
            End If

            parentScreen.HideFocusFrame(control)

        Catch ex As Exception

            ' If exception is thrown, do nothing.

        End Try

    End Sub

#Region " Private Method "

    ''' <summary>
    ''' Gets parent screen.
    ''' </summary>
    Private Shared Function GetParentScreen(ByVal control As Control) As IFocusFrameScreen

        ' The search starts at Parent, so the control itself is never used as the screen.
        Dim parent As Control = control.Parent

        While parent IsNot Nothing

            Dim parentScreen = TryCast(parent, IFocusFrameScreen)

            If parentScreen IsNot Nothing Then
                Return parentScreen
            End If

            ' Climbs to the top-level control and returns Nothing if no match is found.
            parent = parent.Parent

        End While

        Return Nothing

    End Function

#End Region

End Class
