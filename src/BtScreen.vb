' Base user control for screens that pushes screen-wide operations down to its parts. Each
' operation walks the direct child controls in Me.Controls, then the components registered in the
' BtComponents container, and uses TryCast against interfaces or concrete types to pick which
' members get the call. Resetting input, refreshing log and master data, closing databases, and
' registering, restoring or clearing shared parameters all follow this two-pass pattern, so a
' member that implements several of the interfaces receives several calls. Focus frames are
' delegated to a FocusFrameDrawer built for this screen. Key presses are routed to overridable
' per-key hooks, and OnShown, OnFormShown and OnHiding are empty hooks for derived screens.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Bt画面の基底クラス。リソース解放やデータの初期化を制御する。
''' </summary>
''' <remarks>
''' </remarks>
Partial Public Class BtScreen
    Inherits System.Windows.Forms.UserControl
    Implements IFocusFrameScreen


    ''' <summary>フォーカス枠のオン/オフのためのクラス</summary>
    Private ReadOnly _focusFrameDrawer As FocusFrameDrawer

    ''' <summary>コンポーネントを管理するためのコンテナ</summary>
    Private ReadOnly _btComponents As New BtComponentContainer

    ''' <summary>
    ''' フォームに配置されているコンポーネントを取り扱うコンテナを取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property BtComponents() As BtComponentContainer
        Get
            ' The backing field is ReadOnly and created with the screen, so derived screens always
            ' get the same container instance that every loop in this class iterates.
            Return _btComponents
        End Get
    End Property

#Region " Name/BackColor プロパティ "
    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     Nameプロパティを基底クラスから移譲 </summary>
    ''' ----------------------------------------------------------------------
    Public Overloads Property Name As String
        Get
            ' Shadows the base Name with Overloads and forwards both accessors to MyBase, so the
            ' value is held only by the underlying UserControl.
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     BackColorプロパティを基底クラスから移譲 </summary>
    ''' ----------------------------------------------------------------------
    Public Overloads Property BackColor As System.Drawing.Color
        Get
            ' Same pass-through as Name: the colour is stored and read only through
            ' MyBase.BackColor, so this property adds no state of its own.
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
        End Set
    End Property
#End Region

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     コンストラクタ</summary>
    ''' ----------------------------------------------------------------------
    Public Sub New()

        ' The drawer is ReadOnly and can only be assigned in the constructor; it receives this
        ' screen and is created before InitializeComponent, so it already exists when the designer
        ' code adds the child controls.
        _focusFrameDrawer = New FocusFrameDrawer(Me)
        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub


    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     フォーム上の子コントロールのデータをクリアし、初期化する。</summary>
    ''' <remarks>
    '''     一覧表示機能を持つコントロールは一覧の表示をクリア(DataTableの内容も消去)する
    '''     本メソッドを実装すると、入力コントロールの妥当性の管理が困難になるため、
    '''     コントロール固有の対応が必要な場合を除き、 本メソッドでは子コントロールの
    '''     データのみを初期化し、コントロールの初期化・値の設定は呼び出し側 (BL)で行うこと
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub InitializeChildren()
        ' Initialization and update are the same operation here, so callers get the identical
        ' reset pass whichever name they use.
        Call UpdateChildren()
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     コントロールの値をクリアし、初期化する</summary>
    ''' <remarks>
    '''     以下の処理を行う
    '''     ・コンポーネントの情報を更新 (AutoReset=True)
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub UpdateChildren()
        ' Me.Controls holds only direct children, so controls nested inside panels or other
        ' containers are not reached by this loop.
        For Each control As Control In Me.Controls
            Dim btInputControl As IBtInputControl = TryCast(control, IBtInputControl)
            If btInputControl IsNot Nothing Then
                ' 他の入力コントロールの一部である場合はリセットしない
                If btInputControl.IsPartOfControl Then
                    ' Continue For skips the rest of the loop body, so a control that is part of
                    ' another input control is not reset and also does not have its collation
                    ' value cleared.
                    Continue For
                End If

                btInputControl.Reset()
            End If

            ' コントロールが集計対象IDを持っているならば、クリアする
            Dim collationTarget As ICollationTarget = TryCast(control, ICollationTarget)
            ' This check is independent of the input-control check, so a control that implements
            ' only ICollationTarget still has its collation value cleared.
            If collationTarget IsNot Nothing Then
                collationTarget.ClearCollationValue()
            End If
        Next

        ' Components have no IsPartOfControl check, so every registered component that implements
        ' IBtInputComponent is reset.
        For Each component As IComponent In _btComponents.Components
            Dim btInputComponent As IBtInputComponent = TryCast(component, IBtInputComponent)
            If btInputComponent IsNot Nothing Then
                btInputComponent.Reset()
            End If

            ' コンポーネントが集計対象IDを持っているならば、クリアする
            Dim collationTarget As ICollationTarget = TryCast(component, ICollationTarget)
            If collationTarget IsNot Nothing Then
                collationTarget.ClearCollationValue()
            End If

            ' 集計コントロールならば、データをクリアする
            Dim collationControll As BtCollationControl = TryCast(component, BtCollationControl)
            If collationControll IsNot Nothing Then
                ' The three casts are independent, so a component matching both IBtInputComponent
                ' and BtCollationControl receives Reset from both branches, in that order.
                collationControll.Reset()
            End If

        Next
    End Sub

    '-------------------------------------------------------------------
    ' 概要　、ログデータの更新
    '-------------------------------------------------------------------
    Public Sub UpdateLogData()
        ' ログデータ表示切替
        Dim historyDataView As BtHistoryDataView = TryCast(Me, BtHistoryDataView)
        ' TryCast on Me succeeds only when this screen is itself a BtHistoryDataView; AndAlso
        ' stops before Visible is read when the cast fails, and a hidden history view skips
        ' SetCurrentLogData.
        If historyDataView IsNot Nothing AndAlso _
            historyDataView.Visible = True Then
            historyDataView.SetCurrentLogData()
        End If


        ' Table views and log-count labels are refreshed only as direct children; a control
        ' matching both casts would receive both calls.
        For Each control As Control In Me.Controls
            Dim bttableView As BtTableView = TryCast(control, BtTableView)
            If bttableView IsNot Nothing Then
                bttableView.UpdateLogData()
            End If


            Dim btlogCountLabel As BtLogCountLabel = TryCast(control, BtLogCountLabel)
            If btlogCountLabel IsNot Nothing Then
                btlogCountLabel.UpdateLogCount()
            End If

        Next

        ' On the component side only BtMasterCheckControl instances are refreshed; other
        ' registered components ignore log updates.
        For Each component As IComponent In _btComponents.Components
            Dim btMasterCheckControl As BtMasterCheckControl = TryCast(component, BtMasterCheckControl)
            If btMasterCheckControl IsNot Nothing Then
                btMasterCheckControl.UpdateLogData()
            End If
        Next
    End Sub

    '-------------------------------------------------------------------
    ' 概要　マスタデータの更新
    '-------------------------------------------------------------------
    Public Sub UpdateMasterData()

        ' Every control and component implementing IMasterDataOwnerControl is asked to refresh;
        ' for BtSearchViewMasterControl this call does nothing because its implementation is
        ' empty.
        For Each ctrl As Control In Me.Controls
            Dim masterDataOwnerControl As IMasterDataOwnerControl = TryCast(ctrl, IMasterDataOwnerControl)
            If masterDataOwnerControl IsNot Nothing Then
                masterDataOwnerControl.UpdateMasterData()
            End If
        Next

        For Each component As IComponent In Me._btComponents.Components
            Dim masterDataOwnerControl As IMasterDataOwnerControl = TryCast(component, IMasterDataOwnerControl)
            If masterDataOwnerControl IsNot Nothing Then
                masterDataOwnerControl.UpdateMasterData()
            End If
        Next
    End Sub

    '-------------------------------------------------------------------
    ' 概要　マスタチェックコントロールの送信数を反映する
    ' 戻値	なし
    ' 備考	なし
    '-------------------------------------------------------------------
    Public Sub ReflectMasterCheckSentNum(Optional ByVal logDataMaxRowId As Integer = -1)
        ' The optional argument defaults to -1 and is forwarded unchanged to each
        ' BtMasterCheckControl, so any meaning of that value lies in RefrectSentNum; direct child
        ' controls are not visited.
        For Each component As IComponent In _btComponents.Components
            Dim masterCheckControl As BtMasterCheckControl = TryCast(component, BtMasterCheckControl)
            If masterCheckControl IsNot Nothing Then
                masterCheckControl.RefrectSentNum(logDataMaxRowId)
            End If
        Next
    End Sub

    '-------------------------------------------------------------------
    ' 概要　マスタチェックコントロールの送信数をリアルタイムにて反映する
    ' 戻値	なし
    ' 備考	なし
    '-------------------------------------------------------------------
    Public Sub ReflectMasterCheckSentNumByRealTime()
        ' Same component walk as ReflectMasterCheckSentNum but without a row id, calling the
        ' real-time variant on each BtMasterCheckControl.
        For Each component As IComponent In _btComponents.Components
            Dim masterCheckControl As BtMasterCheckControl = TryCast(component, BtMasterCheckControl)
            If masterCheckControl IsNot Nothing Then
                masterCheckControl.RefrectSentNumByRealTime()
            End If
        Next
    End Sub

#Region " 排他制御パラメータ関連処理 "

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     排他制御パラメータをクリアする </summary>
    ''' <param name="sharedParameterClearTiming">
    '''     登録をクリアするタイミング
    ''' </param>
    ''' ----------------------------------------------------------------------
    Public Sub ClearSharedParameter(ByVal sharedParameterClearTiming As App.Enums.SharedParameterClearTiming)

        ' The clear timing is treated as bit flags, and a tool is cleared when its timing shares
        ' any bit with the argument. For example, a tool timing of 3 with an argument of 2 gives 3
        ' And 2 = 2, so it is cleared, while an argument of 4 gives 0 and it stays registered.
        For Each ctrl As Control In Me.Controls
            Dim sharedParameterInputTool As ISharedParameterInputTool = TryCast(ctrl, ISharedParameterInputTool)
            ' 排他制御に使用可能であり、クリアすべきタイミングならば、クリア
            If (sharedParameterInputTool IsNot Nothing) AndAlso _
               (sharedParameterInputTool.IsShared) AndAlso _
               (sharedParameterInputTool.SharedParameterClearTiming And sharedParameterClearTiming) <> 0 Then
                ' Only tools with IsShared True reach here; AndAlso tests the timing last, so the
                ' timing of a non-shared tool is never read.
                SharedParameterUtility.ClearSharedParameter(sharedParameterInputTool.SharedParameterKey)
            End If
        Next

        ' Components follow the same timing rule as controls, so a shared component and a shared
        ' control with equal flags are cleared on the same calls.
        For Each component As IComponent In _btComponents.Components
            Dim sharedParameterInputTool As ISharedParameterInputTool = TryCast(component, ISharedParameterInputTool)
            ' 排他制御に使用可能であり、クリアすべきタイミングならば、クリア
            If (sharedParameterInputTool IsNot Nothing) AndAlso _
               (sharedParameterInputTool.IsShared) AndAlso _
               (sharedParameterInputTool.SharedParameterClearTiming And sharedParameterClearTiming) <> 0 Then
                SharedParameterUtility.ClearSharedParameter(sharedParameterInputTool.SharedParameterKey)
            End If
        Next
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     排他制御パラメータを登録する</summary>
    ''' <remarks>
    '''     排他制御キーが登録されていない場合、空のパラメータを登録する</remarks>
    ''' ----------------------------------------------------------------------
    Public Sub RegisterSharedParameter()
        ' A control qualifies only if it is both a shared-parameter tool and an IBtInputControl,
        ' because it has to be reset before registering; a tool without IBtInputControl is never
        ' registered here.
        For Each ctrl As Control In Me.Controls
            Dim sharedParameterInputTool As ISharedParameterInputTool = TryCast(ctrl, ISharedParameterInputTool)
            Dim controlPartOfInputTool As IBtInputControl = TryCast(ctrl, IBtInputControl)
            ' Registration happens only when the key is not yet known, so repeated calls leave
            ' registered parameters untouched. The reset runs before RegisterSharedParameter so
            ' that the stored value is the control's reset state, not whatever was entered.
            If (sharedParameterInputTool IsNot Nothing) AndAlso _
               (controlPartOfInputTool IsNot Nothing) AndAlso _
               (sharedParameterInputTool.IsShared) AndAlso _
               (Not SharedParameterUtility.IsExistKey(sharedParameterInputTool.SharedParameterKey)) Then

                ' 登録するパラメータは妥当性を満たしていないため、リセットする
                controlPartOfInputTool.Reset()
                ' 登録が未実施の場合、空のデータを登録する
                sharedParameterInputTool.RegisterSharedParameter()
            End If
        Next

        ' Components use IBtInputComponent for the reset step instead of IBtInputControl, with the
        ' same key-existence guard and the same reset-then-register order.
        For Each component As IComponent In Me._btComponents.Components
            Dim sharedParameterInputTool As ISharedParameterInputTool = TryCast(component, ISharedParameterInputTool)
            Dim partOfInputTool As IBtInputComponent = TryCast(component, IBtInputComponent)
            If (sharedParameterInputTool IsNot Nothing) AndAlso _
               (partOfInputTool IsNot Nothing) AndAlso _
               (sharedParameterInputTool.IsShared) AndAlso _
               (Not SharedParameterUtility.IsExistKey(sharedParameterInputTool.SharedParameterKey)) Then

                ' 登録するパラメータは妥当性を満たしていないため、リセットする
                partOfInputTool.Reset()
                ' 登録が未実施の場合、空のデータを登録する
                sharedParameterInputTool.RegisterSharedParameter()
            End If
        Next
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     排他制御パラメータをコントロール情報へ反映する</summary>
    ''' ----------------------------------------------------------------------
    Public Sub UpdateSharedParameterInputTool()
        ' Unlike RegisterSharedParameter there is no IsExistKey check, so every shared tool is
        ' asked to restore whether or not its key has been registered.
        For Each ctrl As Control In Me.Controls
            Dim sharedParameterInputTool As ISharedParameterInputTool = TryCast(ctrl, ISharedParameterInputTool)
            If (sharedParameterInputTool IsNot Nothing) AndAlso _
               (sharedParameterInputTool.IsShared) Then

                sharedParameterInputTool.RestoreSharedParameter()
            End If
        Next

        ' Components are restored after controls, matching the control-then-component order of the
        ' other shared-parameter passes.
        For Each component As IComponent In _btComponents.Components
            Dim sharedParameterInputTool As ISharedParameterInputTool = TryCast(component, ISharedParameterInputTool)
            If (sharedParameterInputTool IsNot Nothing) AndAlso _
               (sharedParameterInputTool.IsShared) Then

                sharedParameterInputTool.RestoreSharedParameter()
            End If
        Next
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     排他共有パラメータを更新する</summary>
    ''' ----------------------------------------------------------------------
    Public Sub UpdateSharedParameter()
        ' Only BtSharedParameterLabel direct children are refreshed here; components and other
        ' shared tools are restored by UpdateSharedParameterInputTool instead.
        For Each ctrl As Control In Me.Controls
            Dim sharedParameterLabel As BtSharedParameterLabel = TryCast(ctrl, BtSharedParameterLabel)

            If sharedParameterLabel IsNot Nothing Then
                ' ラベルの情報を復元
                sharedParameterLabel.RestoreSharedParameter()
            End If
        Next
    End Sub

#End Region

    '-------------------------------------------------------------------
    ' 概要　データベースの使用を終了する
    ' 戻値	なし
    ' 備考	なし
    '-------------------------------------------------------------------
    Public Sub CloseDatabase()
        ' The screen itself is closed first when it owns master check data, then each child and
        ' component; a member implementing both interfaces receives both close calls, master data
        ' first.
        Dim masterCheckDataOwner As IMasterCheckDataOwnerControl = TryCast(Me, IMasterCheckDataOwnerControl)
        If masterCheckDataOwner IsNot Nothing Then
            masterCheckDataOwner.CloseMasterCheckData()
        End If

        For Each ctrl As Control In Me.Controls
            Dim masterDataOwnerControl As IMasterDataOwnerControl = TryCast(ctrl, IMasterDataOwnerControl)
            If masterDataOwnerControl IsNot Nothing Then
                masterDataOwnerControl.CloseMasterData()
            End If

            Dim checkDataOwnerControl As IMasterCheckDataOwnerControl = TryCast(ctrl, IMasterCheckDataOwnerControl)
            If checkDataOwnerControl IsNot Nothing Then
                checkDataOwnerControl.CloseMasterCheckData()
            End If
        Next

        ' For a BtSearchViewMasterControl this closes its local database file, or does nothing
        ' when it searches a remote source.
        For Each component As IComponent In Me._btComponents.Components
            Dim masterDataOwnerControl As IMasterDataOwnerControl = TryCast(component, IMasterDataOwnerControl)
            If masterDataOwnerControl IsNot Nothing Then
                masterDataOwnerControl.CloseMasterData()
            End If

            Dim checkDataOwnerControl As IMasterCheckDataOwnerControl = TryCast(component, IMasterCheckDataOwnerControl)
            If checkDataOwnerControl IsNot Nothing Then
                checkDataOwnerControl.CloseMasterCheckData()
            End If
        Next
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     指定されたコントロールのフォーカス枠を表示する</summary>
    ''' <param name="control">フォーカスを与えるコントロール</param>
    ''' <remarks>
    '''     継承クラスのイベントハンドラ(Enterを想定)で明示的なフォーカス設定を行う際に使用する。
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub ShowFocusFrame(ByVal control As Control) Implements IFocusFrameScreen.ShowFocusFrame
        ' Delegates to the drawer built in the constructor; together with HideFocusFrame this
        ' forms the IFocusFrameScreen implementation.
        _focusFrameDrawer.ShowFocusFrame(control)
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     指定されたコントロールのフォーカス枠を非表示にする</summary>
    ''' <param name="control">フォーカスを外すコントロール</param>
    ''' <remarks>
    '''     継承クラスのイベントハンドラ(Leaveを想定)で明示的なフォーカス設定を行う際に使用する。
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub HideFocusFrame(ByVal control As Control) Implements IFocusFrameScreen.HideFocusFrame
        ' Mirrors ShowFocusFrame through the same drawer instance.
        _focusFrameDrawer.HideFocusFrame(control)
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     指定されたコントロールにフォーカスを移します</summary>
    ''' ----------------------------------------------------------------------
    Protected Sub MoveFocus(ByVal transitionSource As Object, ByVal transitionDestination As Control)
        ' The Control test comes first, so an object that is both a Control and an
        ' IBtInputComponent uses the Control overload; a source of neither type skips the reset
        ' step.
        If TypeOf transitionSource Is Control Then
            Dim control As Control = DirectCast(transitionSource, Control)
            ' Both overloads receive this screen's direct children and its component container, so
            ' the utility sees the same members as the loops above.
            FocusTransitionUtility.ResetTargetControls(control, transitionDestination, Me.Controls, BtComponents)
        ElseIf TypeOf transitionSource Is IBtInputComponent Then
            Dim component As IBtInputComponent = DirectCast(transitionSource, IBtInputComponent)
            FocusTransitionUtility.ResetTargetControls(component, transitionDestination, Me.Controls, BtComponents)
        End If

        ' Focus moves in every case, after any reset, so the destination must not be Nothing.
        transitionDestination.Focus()
    End Sub

#Region " キー割り当てに寄るアクションを呼び出すメソッド "

    ''' <summary>
    ''' キーに紐付けられた処理を実行する
    ''' </summary>
    ''' <param name="eventArgs">コントロールから渡される、キーイベントの情報</param>
    ''' <remarks></remarks>
    Public Sub KeyAssignedAction(ByVal eventArgs As System.EventArgs)
        ' キーイベントの情報が渡されているかをチェックする
        Dim keyEventArgs As KeyEventArgs = Nothing
        ' TypeOf ... Is is False for Nothing, so a null argument and any non-key event both end at
        ' the Return below without calling a hook.
        If TypeOf eventArgs Is KeyEventArgs Then
            keyEventArgs = DirectCast(eventArgs, KeyEventArgs)
        End If

        If keyEventArgs Is Nothing Then
            Return
        End If

        ' キー情報に応じて処理を呼び分け
        Select Case keyEventArgs.KeyCode
            ' KeyCode holds the key without modifier flags, so Shift+L or Ctrl+F1 also reach the
            ' matching hook. Keys other than these six are ignored, and each hook receives the
            ' original EventArgs rather than the cast KeyEventArgs.
            Case Keys.F1 : F1KeyAction(eventArgs)
            Case Keys.F2 : F2KeyAction(eventArgs)
            Case Keys.F3 : F3KeyAction(eventArgs)
            Case Keys.F4 : F4KeyAction(eventArgs)
            Case Keys.L : LKeyAction(eventArgs)
            Case Keys.R : RKeyAction(eventArgs)
        End Select
    End Sub

    ''' <summary>
    ''' F1キーに渡された処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub F1KeyAction(ByVal eventArgs As System.EventArgs)
    End Sub
    ''' <summary>
    ''' F2キーに渡された処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub F2KeyAction(ByVal eventArgs As System.EventArgs)
    End Sub
    ''' <summary>
    ''' F3キーに渡された処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub F3KeyAction(ByVal eventArgs As System.EventArgs)
    End Sub
    ''' <summary>
    ''' F4に渡された処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub F4KeyAction(ByVal eventArgs As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Lキーに渡された処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub LKeyAction(ByVal eventArgs As System.EventArgs)
    End Sub
    ''' <summary>
    ''' Rキーに渡された処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub RKeyAction(ByVal eventArgs As System.EventArgs)
    End Sub
#End Region

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     表示された際に行うべき処理</summary>
    ''' <remarks>
    '''     主にデータの復元を行う</remarks>
    ''' ----------------------------------------------------------------------
    Public Overridable Sub OnShown()
    End Sub


    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     表示された際に行うべき処理</summary>
    ''' <remarks>
    '''     主に排他制御情報の復元を行う</remarks>
    ''' ----------------------------------------------------------------------
    Public Overridable Sub OnFormShown()
    End Sub


    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     非表示にされる際に行うべき処理 </summary>
    ''' <remarks>
    '''     主にデータの保存を行う</remarks>
    ''' ----------------------------------------------------------------------
    Public Overridable Sub OnHiding()
    End Sub

End Class
