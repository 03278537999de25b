''' <summary>
''' Moves focus between input controls and resets the inputs that lie between two controls in tab
''' order. Focus moves climb to the enclosing Form and let it pick the next or previous tab stop. A
''' reset takes the inclusive tab-index range spanned by a source and a destination, resets visible
''' standalone input controls in that range and clears their collation values, then walks an
''' optional component container and resets the input components, combination components and
''' stopwatches that fall inside the same range.
''' </summary>
Public Class FocusTransitionUtility

    ''' <summary>
    ''' フォーカスを一つ全前の入力コントロールに移します.
    ''' </summary>
    ''' <param name="control">フォーカスを持っているコントロール.</param>
    Public Shared Sub MovePreviousControl(ByVal control As Windows.Forms.Control)
        MoveControl(control, False)
    End Sub

    ''' <summary>
    ''' フォーカスを一つ後ろの入力コントロールに移します.
    ''' </summary>
    ''' <param name="control">フォーカスを持っているコントロール.</param>
    Public Shared Sub MoveNextControl(ByVal control As Windows.Forms.Control)
        MoveControl(control, True)
    End Sub

    ''' <summary>
    ''' フォーカスを移します.
    ''' </summary>
    ''' <param name="control">フォーカスを持っているコントロール.</param>
    ''' <param name="forward">フォーカスを進める際にtrue.戻す際にfalse.</param>
    Private Shared Sub MoveControl(ByVal control As Windows.Forms.Control, ByVal forward As Boolean)
        ' Climbs Parent links to the enclosing Form; a control with no Form above it makes the
        ' walk reach Nothing and throw a NullReferenceException.
        Dim parentForm As Windows.Forms.Control = control.Parent
        While Not TypeOf parentForm Is Windows.Forms.Form
            parentForm = parentForm.Parent
        End While

        ' The arguments ask for tab-stop controls only, descend into nested containers and wrap at
        ' the ends, so moving forward from the last control lands on the first.
        parentForm.SelectNextControl(control, forward, True, True, True)
    End Sub

    ''' <summary>
    ''' 計算コントロールのタブインデックス範囲にある入力コントロールをリセットします.
    ''' </summary>
    ''' <param name="transitionSource">遷移元となる計算コントロール.</param>
    ''' <param name="transitionDestination">遷移先となる特定コントロール.</param>
    ''' <param name="controlCollection">リセット対象のコントロールコレクション.</param>
    ''' <param name="componentCollection">リセットするBtComponentが存在する場合は指定します. indexから順に適用されます.</param>
    Public Shared Sub ResetTargetControls(ByVal transitionSource As Windows.Forms.Control, ByVal transitionDestination As Windows.Forms.Control, ByVal controlCollection As Windows.Forms.Control.ControlCollection, ByVal componentCollection As BtComponentContainer)

        ' Without both ends no range exists, so the call does nothing.
        If transitionSource Is Nothing Then Return
        If transitionDestination Is Nothing Then Return

        ResetTargetRangeControls(transitionSource.TabIndex, transitionDestination.TabIndex, controlCollection, componentCollection)
    End Sub

    ''' <summary>
    ''' 計算コントロールのタブインデックス範囲にある入力コントロールをリセットします.
    ''' </summary>
    ''' <param name="transitionSource">遷移元となる計算コントロール.</param>
    ''' <param name="transitionDestination">遷移先となる特定コントロール.</param>
    ''' <param name="controlCollection">リセット対象のコントロールコレクション.</param>
    Public Shared Sub ResetTargetControls(ByVal transitionSource As IBtInputComponent, ByVal transitionDestination As Windows.Forms.Control, ByVal controlCollection As Windows.Forms.Control.ControlCollection, ByVal componentCollection As BtComponentContainer)

        If transitionSource Is Nothing Then Return
        If transitionDestination Is Nothing Then Return

        ' Same range reset as the Control overload; only the source's TabIndex comes from the
        ' input component interface.
        ResetTargetRangeControls(transitionSource.TabIndex, transitionDestination.TabIndex, controlCollection, componentCollection)
    End Sub

    ''' <summary>
    ''' 指定されたタブインデックス範囲にある入力コントロールをリセットします.
    ''' </summary>
    ''' <param name="sourceTabIndex">遷移元となるコントロールのタブインデックス.</param>
    ''' <param name="destinationTabIndex">遷移先となるコントロールのタブインデックス.</param>
    ''' <param name="controlCollection">リセット対象のコントロールコレクション.</param>
    Private Shared Sub ResetTargetRangeControls(ByVal sourceTabIndex As Integer, ByVal destinationTabIndex As Integer, ByVal controlCollection As Windows.Forms.Control.ControlCollection, ByVal componentCollection As BtComponentContainer)

        ' The ends may come in either order and both are inclusive: source 7 and destination 3
        ' reset tab indexes 3 through 7.
        Dim beginIndex As Integer = Math.Min(sourceTabIndex, destinationTabIndex)
        Dim endIndex As Integer = Math.Max(sourceTabIndex, destinationTabIndex)

        ' Only direct children of the collection are visited; controls inside nested containers
        ' aren't reached here.
        For Each control As Windows.Forms.Control In controlCollection
            ' Hidden controls, non-input controls and the inner parts of compound controls are
            ' skipped before the range test.
            If Not control.Visible Then Continue For

            Dim inputControl As IBtInputControl = TryCast(control, IBtInputControl)
            If inputControl Is Nothing Then Continue For
            ' 複合内部はリセットしない
            If inputControl.IsPartOfControl Then Continue For
            If control.TabIndex < beginIndex Or endIndex < control.TabIndex Then Continue For

            ' Resetting comes first, then any collation value is cleared, so the control ends with
            ' neither input nor collation mark.
            inputControl.Reset()

            ' 照合対象であれば照合符号を削除する.

            Dim collationTarget As ICollationTarget = TryCast(control, ICollationTarget)
            If collationTarget IsNot Nothing Then
                collationTarget.ClearCollationValue()
            End If
        Next

        ' The container is optional; Nothing means only the controls are reset.
        If componentCollection IsNot Nothing Then
            For Each component As System.ComponentModel.IComponent In componentCollection.Components
                ResetComponent(beginIndex, endIndex, component)
            Next
        End If
    End Sub

    ''' <summary>
    ''' An input component is reset when its own TabIndex is in range; a combination component only
    ''' when its whole span lies inside, so a span of 4 to 9 against a range of 3 to 7 is left
    ''' alone.
    ''' </summary>
    Private Shared Sub ResetComponent(ByVal beginTabIndex As Integer, ByVal endTabIndex As Integer, ByVal component As System.ComponentModel.IComponent)

        Dim inputComponent As IBtInputComponent = TryCast(component, IBtInputComponent)
        If inputComponent IsNot Nothing AndAlso inputComponent.Visible AndAlso Not (inputComponent.TabIndex < beginTabIndex Or endTabIndex < inputComponent.TabIndex) Then
            inputComponent.Reset()

            ClearCollationValue(component)
            ' Returning here means a component already reset as an input component is never tested
            ' as a stopwatch.
            Return
        Else
            Dim combinationComponent As IBtCombinationComponent = TryCast(component, IBtCombinationComponent)
            If combinationComponent IsNot Nothing AndAlso combinationComponent.Visible AndAlso Not (combinationComponent.MinTabIndex < beginTabIndex Or endTabIndex < combinationComponent.MaxTabIndex) Then
                combinationComponent.Reset()

                ClearCollationValue(component)
            End If
        End If

        Dim stopWatch As BtStopWatch = TryCast(component, BtStopWatch)
        ' A stopwatch is judged by its start button's TabIndex, inclusive at both ends.
        If Not IsNothing(stopWatch) AndAlso (beginTabIndex <= stopWatch.BtButtonStopWatchStart.TabIndex AndAlso _
            stopWatch.BtButtonStopWatchStart.TabIndex <= endTabIndex) Then

            stopWatch.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Components without ICollationTarget are left unchanged.
    ''' </summary>
    Private Shared Sub ClearCollationValue(ByVal component As System.ComponentModel.IComponent)
        Dim collationTarget As ICollationTarget = TryCast(component, ICollationTarget)
        If collationTarget IsNot Nothing Then
            collationTarget.ClearCollationValue()
        End If
    End Sub
End Class
