''' <summary>
''' Switches which of a set of screens is visible and reports the visible one.
''' </summary>
Public Class ScreenManager

    ''' <summary>
    ''' スクリーンを表示します。
    ''' </summary>
    ''' <param name="targetScreen">表示するスクリーン</param>
    ''' <param name="screenList">スクリーンのリスト</param>
    Public Shared Sub ShowScreen(ByVal targetScreen As System.Windows.Forms.Control, ByVal screenList As List(Of BtScreen))
        ' 表示対象以外を非表示にする
        For Each screen As BtScreen In screenList
            ' OnHiding runs only for screens that were visible, before the target is shown; the
            ' hiding itself waits for the last loop, so the target is already in front.
            If (screen IsNot targetScreen AndAlso screen.Visible = True) Then
                screen.OnHiding()
            End If
        Next

        targetScreen.Visible = True
        targetScreen.BringToFront()

        ' A target that is not a BtScreen is shown without an OnShown call.
        Dim btScreen As BtScreen = TryCast(targetScreen, BtScreen)
        If (IsNothing(btScreen) = False) Then
            btScreen.OnShown()
        End If

        For Each screen As BtScreen In screenList
            If (screen IsNot targetScreen) Then
                screen.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' 表示されているスクリーンを取得します。
    ''' </summary>
    ''' <param name="screenList">全てのスクリーンのリスト</param>
    ''' <returns>表示されているスクリーン</returns>
    Public Shared Function GetCurrentScreen(ByVal screenList As List(Of BtScreen)) As System.Windows.Forms.Control

        ' Returns the first visible screen in list order, or Nothing if none is visible.
        For Each screen As BtScreen In screenList
            If (screen.Visible) Then
                Return screen
            End If
        Next
        Return Nothing

    End Function

End Class
