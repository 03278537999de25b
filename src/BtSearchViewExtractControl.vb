' Fills search display items from a single condition item's input. Initialize stores the condition
' and the display list, and Execute checks that input was entered. Each display item then cuts its
' own range out of that same input string and receives it as a one-row table. Any error reported
' through ErrorManager during extraction resets every display item and replaces the message with a
' general failure message.
Imports System.ComponentModel

''' <summary>
'''     入力値から抽出する照会機能を持つクラス </summary>
Public Class BtSearchViewExtractControl
    Inherits Component

#Region " Fields "

    ' 検索条件項目
    Private _conditionItem As SearchViewConditionItem

    ' 検索結果表示項目
    Private _displayItems As List(Of SearchViewDisplayItem) = New List(Of SearchViewDisplayItem)

#End Region

#Region " Constructors "

    ''' <summary>
    '''     コンストラクタ</summary>
    Public Sub New()

    End Sub

#End Region

#Region " Public Methods "

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     初期化</summary>
    ''' <param name="conditionItem">検索対象の条件項目</param>
    ''' <param name="displayItems">画面の表示項目</param>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub Initialize(ByVal conditionItem As SearchViewConditionItem, ByVal displayItems As List(Of SearchViewDisplayItem))

        ' 初期化
        _conditionItem = conditionItem
        ' Both arguments are stored by reference, so later changes the caller makes to
        ' displayItems are seen by Execute and ResetDisplayControls.
        _displayItems = displayItems

    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     照会機能実行</summary>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub Execute()

        ' 入力値チェック
        If String.IsNullOrEmpty(_conditionItem.InputValue) = True Then
            ' Initialize must have run before Execute, since _conditionItem starts as Nothing and
            ' the check above reads its InputValue; missing input clears every display item before
            ' the error is set.
            ResetDisplayControls()
            ErrorManager.SetError("データを入力してください。")
            Return
        End If

        ' データ抽出
        If ExtractFromInputControl() = False Then
            ResetDisplayControls()
            ErrorManager.SetError("検索/表示に失敗しました。")
            Return
        End If

    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     表示コントロールをリセット</summary>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------
    Public Sub ResetDisplayControls()

        ' 全ての表示項目コントロールに対し、リセットを行う
        For Each item As SearchViewDisplayItem In _displayItems
            item.Reset()
        Next

    End Sub

#End Region

#Region " Private Methods "

    ' 入力項目からデータを抽出する処理
    Private Function ExtractFromInputControl() As Boolean

        ' 表示コントロールのリセット
        For Each displayItem As SearchViewDisplayItem In _displayItems
            ' All items are cleared first, so when extraction stops part-way no item reached later
            ' still shows an older result.
            displayItem.SetSearchResult(Nothing)
        Next

        ' 各表示コントロールに抽出されたデータをセット
        For Each displayItem As SearchViewDisplayItem In _displayItems

            ' 表面コントロールから検索対象データを抽出
            Dim extractedString As String = displayItem.GetRangeExtractedString(_conditionItem.InputValue)
            ' Every display item receives the full condition input and extracts its own range, so
            ' two items can show different slices of one entered string; the first reported error
            ' stops the loop.
            If ErrorManager.GetError <> Nothing Then
                Return False
            End If

            ' DataTableを作成
            Dim displayTable As New DataTable
            ' Each item gets a fresh table with one String column named DisplayData and exactly
            ' one row, unlike BtSearchViewMasterControl, which names the column after the item's
            ' field and adds a row per matched record.
            displayTable.Columns.Add("DisplayData", Type.GetType("System.String"))
            Dim displayRow As DataRow = displayTable.NewRow()
            displayRow("DisplayData") = extractedString
            displayTable.Rows.Add(displayRow)

            ' 抽出データを表示項目にセット
            displayItem.SetSearchResult(displayTable)

            If ErrorManager.GetError <> Nothing Then
                Return False
            End If

        Next

        Return True

    End Function

#End Region

End Class
