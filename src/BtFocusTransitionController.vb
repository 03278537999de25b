' Moves keyboard focus from one source to a fixed destination control whenever the source raises
' FocusTransitionRequested, and limits how many such moves happen in a row. Initialize must run
' after TransitionSource and TransitionCount are set, because it subscribes to the source's event
' only if a source is already present and it seeds the remaining count from TransitionCount. On
' each request the handler clears the controls between source and destination through
' FocusTransitionUtility, using the collections handed to Initialize, then focuses the destination
' and counts down. Each call to Initialize adds one more subscription to the source's event.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' BtFocusTransitionControllerクラス
''' </summary>
''' <remarks></remarks>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class BtFocusTransitionController
    Inherits Component

#Region "プロパティ"

    ''' <summary>
    ''' フォーカス遷移の起点
    ''' </summary>
    ''' <remarks></remarks>
    Private _transitionSource As IFocusTransitionTarget = Nothing

    ''' <summary>
    ''' フォーカス遷移の起点
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TransitionSource() As IFocusTransitionTarget
        Get
            Return _transitionSource
        End Get
        Set(ByVal value As IFocusTransitionTarget)
            _transitionSource = value
        End Set
    End Property

    ''' <summary>
    ''' フォーカス遷移先
    ''' </summary>
    ''' <remarks></remarks>
    Private _transitionDestination As Control = Nothing

    ''' <summary>
    ''' フォーカス遷移先
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TransitionDestination() As Control
        Get
            Return _transitionDestination
        End Get
        Set(ByVal value As Control)
            _transitionDestination = value
        End Set
    End Property

    ''' <summary>
    ''' 遷移可能回数
    ''' </summary>
    ''' <remarks></remarks>
    Private _transitionCount As Integer = 0

    ''' <summary>
    ''' 遷移可能回数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TransitionCount() As Integer
        Get
            Return _transitionCount
        End Get
        Set(ByVal value As Integer)
            _transitionCount = value
        End Set
    End Property

#End Region

#Region "初期化処理"

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <param name="resetControlCollection">リセット対象コントロールコレクション</param>
    ''' <param name="resetComponentCollection">リセット対象部品コレクション</param>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal resetControlCollection As Control.ControlCollection, _
                          ByVal resetComponentCollection As BtComponentContainer)

        _resetControlCollection = resetControlCollection
        _resetComponentCollection = resetComponentCollection

        ' SetDataInput and ResetCount both read the properties as they stand at this moment, so
        ' later changes to TransitionSource or TransitionCount take effect only when Initialize is
        ' called again.
        Call SetDataInput()

        Call ResetCount()

    End Sub

    ''' <summary>
    ''' イベントにデータインプットメソッドを設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDataInput()

        '遷移元が取得済みでない場合は何もしない
        If IsNothing(_transitionSource) Then
            Return
        End If

        'フォーカス遷移イベントにフォーカス遷移処理を設定
        AddHandler _transitionSource.FocusTransitionRequested, AddressOf _transitionSource_FocusTransitionRequested

    End Sub

    ''' <summary>
    ''' 残り回数をリセット
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResetCount()

        ' With TransitionCount 3 this gives 2, so the handler moves focus twice; on the third
        ' request it resets to 2 and lets the request through. With 1 it gives 0, so focus never
        ' moves. With 0 the limit is off and this value just keeps falling, unused.
        _restCount = _transitionCount - 1

    End Sub

#End Region

#Region "フォーカス遷移処理"

    ''' <summary>
    ''' リセット対象コントロールコレクション
    ''' </summary>
    ''' <remarks></remarks>
    Private _resetControlCollection As Control.ControlCollection

    ''' <summary>
    ''' リセット対象部品コレクション
    ''' </summary>
    ''' <remarks></remarks>
    Private _resetComponentCollection As BtComponentContainer

    ''' <summary>
    ''' 残回数
    ''' </summary>
    ''' <remarks></remarks>
    Private _restCount As Integer

    ''' <summary>
    ''' フォーカス遷移要求発生時のフォーカス遷移処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _transitionSource_FocusTransitionRequested(ByVal sender As Object, ByVal e As FocusCancelEventArgs)

        'すでにイベントが実行されていれば何もしない
        If (e.Executed = True) Then Exit Sub

        'フォーカス遷移起点が無いと処理を行わない
        If IsNothing(_transitionSource) Then Exit Sub

        '遷移可能回数が0より大きい場合、残り回数がなくなっていたら初期化して処理を抜ける
        If (0 < _transitionCount) AndAlso (_restCount <= 0) Then
            ' e.Executed is left False on this path, so this controller does not mark the request
            ' as handled.
            Call ResetCount()
            Exit Sub
        End If

        '遷移先が設定されていない場合は次のコントロールに遷移する
        If IsNothing(_transitionDestination) Then
            ' With no destination, the request is marked handled without moving focus or counting
            ' down.
            e.Executed = True
            Exit Sub
        End If

        ' When the destination's parent is hidden, the request is likewise swallowed without
        ' moving focus or using up the count.
        If (_transitionDestination.Parent.Visible = False) Then
            '自身の親画面が不可視の場合は処理を行わない
            e.Executed = True
            Exit Sub
        End If

        ' A source that is a Control is reset through the Control overload even if it also
        ' implements IBtInputComponent. A source that is neither skips the reset but still gets
        ' the focus move.
        If (TypeOf _transitionSource Is Control) Then
            Dim sourceControl As Control = CType(_transitionSource, Control)
            FocusTransitionUtility.ResetTargetControls(sourceControl, _transitionDestination, _resetControlCollection, _resetComponentCollection)
        ElseIf (TypeOf _transitionSource Is IBtInputComponent) Then
            Dim sourceComponent As IBtInputComponent = CType(_transitionSource, IBtInputComponent)
            FocusTransitionUtility.ResetTargetControls(sourceComponent, _transitionDestination, _resetControlCollection, _resetComponentCollection)
        End If

        'テキストボックスの場合、ControlledFocus=falseにする処理を追加
        ResetTextBoxState()

        'InputDateBoxの場合のチェック処理
        ResetInputDateBoxState()

        'フォーカス遷移処理
        _transitionDestination.Focus()

        'カウントダウン
        _restCount = _restCount - 1

        e.Executed = True

    End Sub

    ''' <summary>
    ''' リセット対象がコントロールBtTextBoxの場合に、変数ControlledFocusをfalseに変更する
    ''' </summary>
    Private Sub ResetTextBoxState()
        'リセット対象がBtTextBoxでない場合は処理を終了
        Dim sourceText As BtTextBox = TryCast(_transitionSource, BtTextBox)
        ' ControlledFocus is cleared only when source and destination are the very same BtTextBox,
        ' that is, when a box is set to move focus back onto itself.
        If sourceText Is Nothing Then
            Exit Sub
        End If

        'リセット対象がBtTextBoxでない場合は処理を終了
        Dim destinationText As BtTextBox = TryCast(_transitionDestination, BtTextBox)
        If destinationText Is Nothing Then
            Exit Sub
        End If

        'ソースとデスティネーションでコントロールが異なるものは処理を終了
        If (Not sourceText Is destinationText) Then
            Exit Sub
        End If

        'ControlledFocusをfalseに変更する
        destinationText.ControlledFocus = False
    End Sub

    ''' <summary>
    ''' リセット対象がコントロールBtInputDateBoxの場合に、変数ControlledFocusをfalseに変更する
    ''' </summary>
    Private Sub ResetInputDateBoxState()
        'リセット対象がBtInputDateBoxでない場合は処理を終了
        Dim sourceBtInputDateBox As BtInputDateBox = TryCast(_transitionSource, BtInputDateBox)
        ' Same rule as ResetTextBoxState: only a BtInputDateBox that is both source and
        ' destination has ControlledFocus cleared.
        If sourceBtInputDateBox Is Nothing Then
            Exit Sub
        End If

        'リセット対象がBtInputDateBoxでない場合は処理を終了
        Dim destinationBtInputDateBox As BtInputDateBox = TryCast(_transitionDestination, BtInputDateBox)
        If destinationBtInputDateBox Is Nothing Then
            Exit Sub
        End If

        'ソースとデスティネーションで部品が異なるものは処理を終了
        If (Not sourceBtInputDateBox Is destinationBtInputDateBox) Then
            Exit Sub
        End If

        'ControlledFocusをfalseに変更する
        destinationBtInputDateBox.ControlledFocus = False
    End Sub

#End Region

End Class
