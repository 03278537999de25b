' Base form that keeps a list of BtScreen instances and a container of input components that are
' not controls, and fans each refresh operation out over them. Most update methods first handle
' the form's own direct child controls, then the components in _btComponents, and only when
' updateScreen is True pass the same request on to every screen in list order. Shared-parameter
' work is split into registering missing keys, restoring values into labels and input tools, and
' clearing at data output or job close. Key events are routed to empty overridable hooks, and
' focus frames are drawn by a FocusFrameDrawer bound to this form.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Imports btCommLibNet
Imports btFileLibNet

''' <summary>
''' BtFormクラス
''' </summary>
''' <remarks></remarks>
Public Class BtForm
    Implements IFocusFrameScreen

#Region "プロパティ"

    ''' <summary>
    ''' 画面リスト
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _screenList As New List(Of BtScreen)

    ''' <summary>
    ''' 画面リスト
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property ScreenList() As List(Of BtScreen)
        Get
            ' Derived forms fill this same list. Every method below that forwards to screens walks
            ' it in insertion order, and an empty list makes all those forwards do nothing.
            Return _screenList
        End Get
    End Property

    ''' <summary>
    ''' 画面部品コンテナ
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _btComponents As New BtComponentContainer

    ''' <summary>
    ''' 画面部品コンテナ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property BtComponents() As BtComponentContainer
        Get
            ' Components here are not in Me.Controls, so the update methods visit them in a second
            ' loop after the child controls.
            Return _btComponents
        End Get
    End Property

    ''' <summary>
    ''' フォーカス枠描画部
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _focusFrameDrawer As New FocusFrameDrawer(Me)

#End Region

#Region "NewEasy点検で使うForm(Usercontrol)用のプロパティ"

    ''' <summary>
    ''' 名称プロパティ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Property Name() As String
        Get
            ' Both accessors pass straight through to the inherited Name with no extra logic.
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property

#End Region

#Region "背景色"

#Region "ダミー設定"

    ''' <summary>
    ''' 背景色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Property BackColor() As Color
        Get
            ' The same pass-through applies to BackColor, so reading or setting it behaves as the
            ' inherited property does.
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

#End Region 'ダミー設定

#End Region '背景色

#Region "コンストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region 'コンストラクタ

#Region "UpdateChildren"

#Region "画面の子コントロールを更新する"

    ''' <summary>
    ''' 画面の子コントロールを更新する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeChildren()

        ' Passing False resets only the form's own controls and components; unlike a plain
        ' UpdateChildren call, screens are not touched.
        UpdateChildren(False)

    End Sub

    ''' <summary>
    ''' 画面の子コントロールを更新する
    ''' </summary>
    ''' <param name="updateScreen">画面の子コントロールを更新するか</param>
    ''' <remarks></remarks>
    Public Sub UpdateChildren(Optional ByVal updateScreen As Boolean = True)
        '子コントロール
        For Each childControl As Control In Me.Controls
            ' Only direct children of the form are visited; controls nested inside a container are
            ' not reached by this loop.
            Dim inputControl As IBtInputControl = TryCast(childControl, IBtInputControl)
            If (inputControl IsNot Nothing) Then
                ' Continue For also skips the collation clear below, so a child that is part of a
                ' composite control keeps its collation value here.
                If (inputControl.IsPartOfControl) Then
                    '複合部品の一部のコントロールについては複合部品が制御する
                    Continue For
                End If
                '今の所、フォーム上にはみ出したコントロールは無いので可視不可視チェックはしない
                inputControl.Reset()
            End If
            ' A child that implements both interfaces is reset first and then has its collation
            ' value cleared.
            Dim collationControl As ICollationTarget = TryCast(childControl, ICollationTarget)
            If (collationControl IsNot Nothing) Then
                collationControl.ClearCollationValue()
            End If
        Next

        For Each childComponent As System.ComponentModel.IComponent In _btComponents.Components
            ' Components get no IsPartOfControl check, so every IBtInputComponent is reset.
            Dim inputComponent As IBtInputComponent = TryCast(childComponent, IBtInputComponent)
            If (inputComponent IsNot Nothing) Then
                inputComponent.Reset()
            End If
            Dim collationControl As ICollationTarget = TryCast(childComponent, ICollationTarget)
            If (collationControl IsNot Nothing) Then
                collationControl.ClearCollationValue()
            End If
        Next

        ' Screens are updated last, after the form's own controls and components.
        If (updateScreen) Then
            '各画面のUpdateChilderを呼び出す
            For Each targetScreen As BtScreen In _screenList
                targetScreen.UpdateChildren()
            Next
        End If

    End Sub

#End Region '画面の子コントロールを更新する

#Region "ログデータを更新"

    ''' <summary>
    ''' ログデータを更新する
    ''' </summary>
    ''' <param name="updateScreen">画面内ログデータを更新するか</param>
    ''' <remarks></remarks>
    Public Sub UpdateLogData(Optional ByVal updateScreen As Boolean = True)
        ' Only screens hold log data, so with updateScreen False this method does nothing.
        If (updateScreen) Then
            'ログデータの更新
            For Each targetScreen As BtScreen In _screenList
                targetScreen.UpdateLogData()
            Next
        End If

        '今の所、フォーム上や画面部品にはログデータ更新対象は無い
    End Sub

#End Region 'ログデータを更新

#Region "マスターデータを更新"

    ''' <summary>
    ''' マスターデータを更新する
    ''' </summary>
    ''' <param name="updateScreen">画面内マスターデータを更新するか</param>
    ''' <remarks></remarks>
    Public Sub UpdateMasterData(Optional ByVal updateScreen As Boolean = True)
        '子コントロール
        For Each childControl As Control In Me.Controls
            ' Master data refresh follows the same order: direct child controls, then components,
            ' then screens when requested.
            Dim masterOwner As IMasterDataOwnerControl = TryCast(childControl, IMasterDataOwnerControl)
            If (masterOwner IsNot Nothing) Then
                masterOwner.UpdateMasterData()
            End If
        Next

        For Each childComponent As System.ComponentModel.IComponent In _btComponents.Components
            Dim masterOwner As IMasterDataOwnerControl = TryCast(childComponent, IMasterDataOwnerControl)
            If (masterOwner IsNot Nothing) Then
                masterOwner.UpdateMasterData()
            End If
        Next

        If (updateScreen) Then
            For Each targetScreen As BtScreen In _screenList
                targetScreen.UpdateMasterData()
            Next
        End If
    End Sub

#End Region 'マスターデータを更新

#Region "マスターチェックの送信済反映処理"

    ''' <summary>
    ''' マスターチェックの送信済反映処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReflectMasterCheckSentNum(Optional ByVal logDataMaxRowId As Integer = -1)
        ' The default of -1 is passed unchanged to every screen, and this method has no
        ' updateScreen switch.
        For Each targetScreen As BtScreen In _screenList
            targetScreen.ReflectMasterCheckSentNum(logDataMaxRowId)
        Next
    End Sub

#End Region 'マスターチェックの送信済反映処理

#Region "マスターチェックのリアルタイム送信済反映処理"

    ''' <summary>
    ''' マスターチェックのリアルタイム送信済反映処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReflectMasterCheckSentNumByRealTime()
        For Each targetScreen As BtScreen In _screenList
            targetScreen.ReflectMasterCheckSentNumByRealTime()
        Next
    End Sub

#End Region 'マスターチェックのリアルタイム送信済反映処理

#Region "共有パラメータに登録"

    ''' <summary>
    ''' 共有パラメータに登録
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RegisterSharedParameter(Optional ByVal updateScreen As Boolean = True)
        ' Only direct child controls that implement both ISharedParameterInputTool and
        ' IBtInputControl take part; components in _btComponents are not visited here.
        For Each childControl As Control In Me.Controls
            Dim sharedInputTool As ISharedParameterInputTool = TryCast(childControl, ISharedParameterInputTool)
            Dim inputControl As IBtInputControl = TryCast(childControl, IBtInputControl)
            If (sharedInputTool IsNot Nothing) AndAlso (inputControl IsNot Nothing) Then
                ' A key that already exists is left alone, so a value registered earlier is not
                ' replaced. For a missing key the control is reset first, so registration starts
                ' from its reset state.
                If (sharedInputTool.IsShared) AndAlso (Not SharedParameterUtility.IsExistKey(sharedInputTool.SharedParameterKey)) Then
                    '今の所、フォーム上にはみ出したコントロールは無いので可視不可視チェックはしない
                    inputControl.Reset()
                    sharedInputTool.RegisterSharedParameter()
                End If
            End If
        Next

        If (updateScreen) Then
            For Each targetScreen As BtScreen In _screenList
                targetScreen.RegisterSharedParameter()
            Next
        End If

    End Sub

#End Region '共有パラメータに登録

#Region "共有パラメータを入力ツールに反映する"

    ''' <summary>
    ''' 共有パラメータを入力ツールに反映する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateSharedParameterInputTool(Optional ByVal updateScreen As Boolean = True)
        ' Restores the stored shared value into each shared input tool, first among the direct
        ' children and then among the components.
        For Each childControl As Control In Me.Controls
            Dim sharedInputTool As ISharedParameterInputTool = TryCast(childControl, ISharedParameterInputTool)
            If (sharedInputTool IsNot Nothing) Then
                If (sharedInputTool.IsShared) Then
                    sharedInputTool.RestoreSharedParameter()
                End If
            End If
        Next

        For Each childComponent As System.ComponentModel.IComponent In _btComponents.Components
            Dim sharedInputTool As ISharedParameterInputTool = TryCast(childComponent, ISharedParameterInputTool)
            If (sharedInputTool IsNot Nothing) Then
                If (sharedInputTool.IsShared) Then
                    sharedInputTool.RestoreSharedParameter()
                End If
            End If
        Next

        If (updateScreen) Then
            For Each targetScreen As BtScreen In _screenList
                targetScreen.UpdateSharedParameterInputTool()
            Next
        End If
    End Sub

#End Region '共有パラメータを入力ツールに反映する

#Region "共有パラメータを反映する"

    ''' <summary>
    ''' 共有パラメータを反映する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateSharedParameter(Optional ByVal updateScreen As Boolean = True)

        '共有パラメータをラベルに反映
        For Each childControl As Control In Me.Controls
            ' Labels are refreshed first, then screens receive UpdateSharedParameter. The closing
            ' call then sends UpdateSharedParameterInputTool to the same controls, components and
            ' screens under the same updateScreen flag.
            Dim sharedParameterLabel As BtSharedParameterLabel = TryCast(childControl, BtSharedParameterLabel)
            If (sharedParameterLabel IsNot Nothing) Then
                sharedParameterLabel.RestoreSharedParameter()
            End If
        Next

        If (updateScreen) Then
            For Each targetScreen As BtScreen In _screenList
                targetScreen.UpdateSharedParameter()
            Next
        End If

        '共有パラメータを入力ツールに反映する
        UpdateSharedParameterInputTool(updateScreen)

    End Sub

#End Region '共有パラメータを反映する

#Region "共有パラメータをデータ出力時にクリアする"

    ''' <summary>
    ''' 画面内共有パラメータをデータ出力時にクリアする
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearSharedParameterWhenWroteLog()
        '画面内共有パラメータをクリアする
        For Each targetScreen As BtScreen In _screenList
            ' Each screen clears the parameters tied to the data-output timing before the form
            ' registers them again and redisplays them.
            targetScreen.ClearSharedParameter(App.Enums.SharedParameterClearTiming.DataOutput)
        Next

        ' RegisterSharedParameter registers again any form-level shared key that is missing after
        ' the clear, then UpdateSharedParameter pushes the values to labels and input tools; both
        ' calls include screens.
        RegisterSharedParameter()
        UpdateSharedParameter()
    End Sub

#End Region '共有パラメータをデータ出力時にクリアする

#Region "共有パラメータをジョブクローズ時にクリアする"

    ''' <summary>
    ''' 画面内共有パラメータをジョブクローズ時にクリアする
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearSharedParameterWhenJobClose()

        '画面内共有パラメータをクリアする
        For Each targetScreen As BtScreen In _screenList
            targetScreen.ClearSharedParameter(App.Enums.SharedParameterClearTiming.JobClose)
        Next

        ' Unlike the data-output path, job close only registers missing keys and does not refresh
        ' labels or input tools afterwards.
        RegisterSharedParameter()

    End Sub

#End Region '共有パラメータをジョブクローズ時にクリアする

#End Region 'UpdateChildren

#Region "フォーカス枠"

    ''' <summary>
    ''' フォーカス枠を描画する
    ''' </summary>
    ''' <param name="control"></param>
    ''' <remarks></remarks>
    Public Sub ShowFocusFrame(ByVal control As Control) Implements IFocusFrameScreen.ShowFocusFrame
        ' Drawing and erasing are delegated to the FocusFrameDrawer created with this form.
        _focusFrameDrawer.ShowFocusFrame(control)
    End Sub
    ''' <summary>
    ''' フォーカス枠を消去する
    ''' </summary>
    ''' <param name="control"></param>
    ''' <remarks></remarks>
    Public Sub HideFocusFrame(ByVal control As Control) Implements IFocusFrameScreen.HideFocusFrame
        _focusFrameDrawer.HideFocusFrame(control)
    End Sub

#End Region 'フォーカス枠

#Region "キー割り当て処理"

#Region "ファンクションキー押し下げ処理"

    ''' <summary>
    ''' ファンクションキー押し下げ処理
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Public Sub KeyAssignedAction(ByVal eventArgs As EventArgs)
        ' Any EventArgs that is not a KeyEventArgs, including Nothing, returns without action.
        Dim keyArgs As KeyEventArgs = Nothing
        If (TypeOf eventArgs Is KeyEventArgs) Then
            keyArgs = CType(eventArgs, KeyEventArgs)
        End If
        If (keyArgs Is Nothing) Then
            Return
        End If

        ' KeyCode ignores modifiers, so Shift+F1 also reaches F1KeyAction, while keys other than
        ' F1 to F4, L and R are ignored. The hooks are empty until a derived form overrides them.
        Select Case keyArgs.KeyCode
            Case Keys.F1
                Call F1KeyAction(eventArgs)
            Case Keys.F2
                Call F2KeyAction(eventArgs)
            Case Keys.F3
                Call F3KeyAction(eventArgs)
            Case Keys.F4
                Call F4KeyAction(eventArgs)
            Case Keys.L
                Call LKeyAction(eventArgs)
            Case Keys.R
                Call RKeyAction(eventArgs)
        End Select
    End Sub

#End Region 'ファンクションキー押し下げ処理

    ''' <summary>
    ''' 想定外のキー入力に対する変換処理を行う
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Protected Sub ConvertUnrecognizedKey(ByVal eventArgs As KeyEventArgs)
        ' The focused control is found by a depth-first search from the form. If none is focused,
        ' or the focused control is not a BtRadioButton, the key is left as it is.
        Dim activeControl As Control = GetActiveControl(Me)
        If Not (TypeOf activeControl Is BtRadioButton) Then
            Return
        End If

        Dim keyData As Keys = eventArgs.KeyData
        ' KeyData must match exactly: plain Tab becomes an F14 press and Shift+Tab an F15 press,
        ' each sent as key down (flag 0) then key up (flag 2). Other modifier combinations fall
        ' through untouched.
        If (keyData = Keys.Tab) Then
            NativeMethods.keybd_event(CByte(Keys.F14), 0, 0, 0)
            NativeMethods.keybd_event(CByte(Keys.F14), 0, 2, 0)
            ' Setting Handled stops the original Tab from being processed further once the
            ' substitute key has been sent.
            eventArgs.Handled = True

        ElseIf (keyData = (Keys.Tab Or Keys.Shift)) Then
            NativeMethods.keybd_event(CByte(Keys.F15), 0, 0, 0)
            NativeMethods.keybd_event(CByte(Keys.F15), 0, 2, 0)
            eventArgs.Handled = True

        End If
    End Sub

    ''' <summary>
    ''' フォーカスがあるコントロールを返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetActiveControl(ByVal checkControl As Control) As Control

        ' The search follows the order of Controls; the first focused descendant found ends the
        ' loop, and Nothing comes back when no control in the tree has focus.
        If (checkControl.Focused) Then
            Return checkControl
        End If

        If (IsNothing(checkControl.Controls)) Then
            Return Nothing
        End If

        Dim checked As Control = Nothing
        For Each childControl As Control In checkControl.Controls
            checked = GetActiveControl(childControl)
            If Not IsNothing(checked) Then
                Exit For
            End If
        Next childControl

        Return checked
    End Function

#Region "F1キー押し下げ処理"

    ''' <summary>
    ''' F1キー押し下げ処理
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overridable Sub F1KeyAction(ByVal eventArgs As EventArgs)

    End Sub

#End Region 'F1キー押し下げ処理

#Region "F2キー押し下げ処理"

    ''' <summary>
    ''' F2キー押し下げ処理
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overridable Sub F2KeyAction(ByVal eventArgs As EventArgs)

    End Sub

#End Region 'F2キー押し下げ処理

#Region "F3キー押し下げ処理"

    ''' <summary>
    ''' F3キー押し下げ処理
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overridable Sub F3KeyAction(ByVal eventArgs As EventArgs)

    End Sub

#End Region 'F3キー押し下げ処理

#Region "F4キー押し下げ処理"

    ''' <summary>
    ''' F4キー押し下げ処理
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overridable Sub F4KeyAction(ByVal eventArgs As EventArgs)

    End Sub

#End Region 'F4キー押し下げ処理

    ''' <summary>
    ''' Lキー押し下げ処理
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overridable Sub LKeyAction(ByVal eventArgs As EventArgs)

    End Sub

    ''' <summary>
    ''' Rキー押し下げ処理
    ''' </summary>
    ''' <param name="eventArgs">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RKeyAction(ByVal eventArgs As EventArgs)

    End Sub

#End Region 'キー割り当て処理

#Region "Shown イベントハンドラ"

    ''' <summary>
    ''' Shown イベントハンドラ
    ''' </summary>
    ''' <param name="e">イベント情報</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' The base call comes first, so Shown subscribers run before each screen's OnFormShown.
        MyBase.OnShown(e)

        'Shown処理
        For Each targetScreen As BtScreen In _screenList
            targetScreen.OnFormShown()
        Next
    End Sub

#End Region 'Shown イベントハンドラ

End Class
