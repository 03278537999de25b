' Looks up master records for search screens and spreads the results over display items.
' Initialize supplies the condition and display lists and where to search. Execute either builds
' exact-match keys and queries a local database file through DbAccess, or builds a condition
' collection and queries a server through RealTimeConnectionController. The matched rows are split
' per display item, each getting a table of its own field cut down by GetRangeExtractedString. Any
' failure resets all items and reports through ErrorManager. As an IMasterDataOwnerControl it
' closes the local file when the screen closes databases and ignores master data refreshes.
Imports System.ComponentModel

''' <summary>
'''     マスタデータを照会する機能を持つクラス </summary>
Public Class BtSearchViewMasterControl
    Inherits Component
    Implements IMasterDataOwnerControl

#Region " 定数定義 "
    ' ▼ 定数定義

    ' フィールド名の先頭部分の定数
    ' フィールド名は「field」＋「フィールドの番号」で決められている
    Private Const FIELD_NAME_PREFIX As String = "field"

#End Region

#Region " Fields "

    ' ▼ Field 変数定義

    ' 検索条件項目
    Private _conditionItems As List(Of SearchViewConditionItem) = New List(Of SearchViewConditionItem)
    ' 検索結果表示項目
    Private _displayItems As List(Of SearchViewDisplayItem) = New List(Of SearchViewDisplayItem)

    ' 検索元 (ローカルDB or サーバー)
    Private _searchSource As DataLocation = DataLocation.Local
    ' DBファイルの保存先
    Private _saveDestination As StorageDestination = StorageDestination.Drive1
    ' マスタデータのファイル名
    Private _masterDataName As String = String.Empty
    ' マスタデータのCSVファイル名(ユーザー指定)
    Private _userMasterTableName As String = String.Empty

    ' データの検索に失敗した場合にエラーメッセージを表示するか
    Private _showNotFoundMasterDataError As Boolean = True

    ' データ取得数上限
    Private _maxDataCount As Integer = 100

    ' 通信エラーの表示モード
    Private _communicationErrorDisplayMode As App.Enums.CommunicationErrorDisplayMode =
        App.Enums.CommunicationErrorDisplayMode.TerminalSetting


#End Region

#Region " Properties "

    ''' <summary>
    ''' 検索元(ローカルDBか、サーバーか) を取得/設定する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SearchSource As DataLocation
        Get
            Return _searchSource
        End Get
        Set(value As DataLocation)
            _searchSource = value
        End Set
    End Property

    ''' <summary>
    ''' データベースの保存先を取得/設定する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SaveDestination As StorageDestination
        Get
            Return _saveDestination
        End Get
        Set(ByVal value As StorageDestination)
            _saveDestination = value
        End Set
    End Property

    ''' <summary>
    ''' マスタデータのファイル名を取得/設定する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MasterDataName As String
        Get
            Return _masterDataName
        End Get
        Set(ByVal value As String)
            _masterDataName = value
        End Set
    End Property

    ''' <summary>
    ''' マスタデータのCSVファイル名(ユーザー指定)を取得/設定する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserMasterTableName As String
        Get
            ' Used as the server table name only when MasterDataName is Nothing or empty; the
            ' local search never reads it.
            Return _userMasterTableName
        End Get
        Set(ByVal value As String)
            _userMasterTableName = value
        End Set
    End Property

    ''' <summary>
    ''' データ取得数上限を取得/設定する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxDataCount As Integer
        Get
            ' Passed as the row cap to both the local DbAccess query and the server query; it
            ' starts at 100.
            Return _maxDataCount
        End Get
        Set(value As Integer)
            _maxDataCount = value
        End Set
    End Property

    ''' <summary>
    ''' 通信エラーの表示モードを取得/設定する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CommunicationErrorDisplayMode As App.Enums.CommunicationErrorDisplayMode
        Get
            ' The default TerminalSetting is treated as Always when searching a server.
            Return _communicationErrorDisplayMode
        End Get
        Set(value As App.Enums.CommunicationErrorDisplayMode)
            _communicationErrorDisplayMode = value
        End Set
    End Property

#End Region

#Region " Constructor "

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' コンストラクタ                
    ''' </summary>
    ''' ----------------------------------------------------------------------
    Public Sub New()

    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' 照会機能用の初期化メソッド
    ''' </summary>
    ''' <param name="conditionItems">リスト項目で定義されている条件項目</param>
    ''' <param name="displayItems">表示項目</param>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal conditionItems As List(Of SearchViewConditionItem),
                          ByVal displayItems As List(Of SearchViewDisplayItem),
                          ByVal masterFileSaveDestination As StorageDestination,
                          ByVal masterDataFileName As String,
                          ByVal showNotFoundMasterDataError As Boolean,
                          ByVal source As DataLocation)
        ' 検索条件
        _conditionItems = conditionItems
        ' 表示項目
        _displayItems = displayItems
        ' マスタデータ保存先
        Me.SaveDestination = masterFileSaveDestination
        ' マスタデータのファイル名
        Me.MasterDataName = masterDataFileName
        ' データの検索に失敗した場合のエラーメッセージ表示有無
        _showNotFoundMasterDataError = showNotFoundMasterDataError
        ' 検索元
        _searchSource = source
    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' 実行           
    ''' </summary>
    ''' ----------------------------------------------------------------------
    Public Sub Execute()

        ' Execute has no checks of its own; all validation, error reporting and display updates
        ' happen inside ExtractFromMaster.
        ExtractFromMaster()

    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' 表示コントロールをリセットする
    ''' </summary>
    ''' ----------------------------------------------------------------------
    Public Sub ResetDisplayControls()
        ' Reset is applied to every display item; it is also the common cleanup on every failure
        ' path of the search.
        For Each item As SearchViewDisplayItem In _displayItems
            item.Reset()
        Next
    End Sub

#End Region

#Region " Private Methods "

    ''' ----------------------------------------------------------------------
    ''' <summary>
    ''' マスタから抽出する処理                
    ''' </summary>
    ''' ----------------------------------------------------------------------
    Private Sub ExtractFromMaster()

        ' A local search reads the htdat table of the file at the storage destination's Windows
        ' folder joined with MasterDataName, which is the path CloseMasterData later closes. dt is
        ' assigned on both search paths before the Nothing check; the error paths return before it
        ' is read.
        Dim dt As DataTable
        If _searchSource = DataLocation.Local Then
            ' ローカルDBから検索

            ' 検索キーを生成
            Dim keys As List(Of FieldValuePair) = New List(Of FieldValuePair)()
            ' Each condition item cuts its range out of its own input, and the result becomes an
            ' exact-match key on that item's TableFieldName; with no condition items the key list
            ' is empty.
            For i As Integer = 0 To _conditionItems.Count - 1

                Dim value As String = _conditionItems(i).GetRangeExtractedString _
                    (_conditionItems(i).InputValue)
                Dim errorMessage As String = ErrorManager.GetError
                ' The first extraction error resets the display and replaces the message with the
                ' general failure text, so no query runs with a partial key list.
                If Not errorMessage = Nothing Then
                    ResetDisplayControls()
                    ErrorManager.SetError("検索/表示に失敗しました。")
                    Return
                End If
                keys.Add(New FieldValuePair(_conditionItems(i).TableFieldName, value))
            Next

            ' データベース接続用のファイルパス
            Dim dbFolderPath As String = PathUtility.StorageTypeToWindowsPath(_saveDestination)
            ' 検索値で照会
            dt = DbAccess.SelectValues(PathUtility.Combine(dbFolderPath, _masterDataName),
                                       "htdat", Nothing, keys, False, FilteringMatchType.ExactMatch, _
                                       False, Nothing, _maxDataCount, 0)
        Else
            ' サーバから検索
            Dim reportMode As App.Enums.CommunicationErrorDisplayMode =
                _communicationErrorDisplayMode

            ' TerminalSetting is turned into Always for this search, so only an explicitly set
            ' mode other than Always can suppress the communication error.
            If reportMode = App.Enums.CommunicationErrorDisplayMode.TerminalSetting Then
                reportMode = App.Enums.CommunicationErrorDisplayMode.Always
            End If

            ' 実行中にWi-Fi通信がOFFならば、エラー表示して終了
            Dim wifiState As UInt32 = 0
            ' btWLANGetStatus writes the current status into wifiState; for the values 2, 4 and 5
            ' the search stops before any server call.
            Bt.CommLib.Wlan.btWLANGetStatus(wifiState)
            Select Case wifiState
                Case 2UI, 4UI, 5UI

                    ' Display items are reset before either message. In Always mode a
                    ' communication error is raised; in other modes the not-found message appears
                    ' only if enabled, and otherwise the search ends without a message.
                    ResetDisplayControls()
                    If reportMode = App.Enums.CommunicationErrorDisplayMode.Always Then
                        ErrorManager.SetCommunicationError()
                    Else
                        If _showNotFoundMasterDataError Then
                            ErrorManager.SetError("一致するデータが見つかりませんでした。")
                        End If
                    End If

                    Return
            End Select

            ' 条件作成
            Dim conditionCollections As New List(Of ConditionCollection)
            ' All conditions go into one ConditionCollection wrapped in a one-element list, each
            ' an exact match on a column index rather than on a field name.
            Dim conditionCollection As New ConditionCollection(False)
            For i As Integer = 0 To _conditionItems.Count - 1

                Dim value As String = _conditionItems(i).GetRangeExtractedString _
                    (_conditionItems(i).InputValue)

                Dim errorMessage As String = ErrorManager.GetError
                If Not errorMessage = Nothing Then
                    ResetDisplayControls()
                    ErrorManager.SetError("検索/表示に失敗しました。")
                    Return
                End If

                ' Field names must be "field" followed by a 1-based number, so field3 becomes
                ' index 2; any other name yields a negative index and aborts the search.
                Dim tableFildIndex As Integer = GetFieldIndexFromFieldName _
                    (_conditionItems(i).TableFieldName)

                If tableFildIndex < 0 Then

                    ResetDisplayControls()
                    ErrorManager.SetError("検索/表示に失敗しました。")
                    Return
                End If


                conditionCollection.AddCondition(tableFildIndex, value,
                                                 FilteringMatchType.ExactMatch)
            Next

            conditionCollections.Add(conditionCollection)

            ' htdat is used whenever MasterDataName is set; UserMasterTableName is used only when
            ' MasterDataName is Nothing or empty, and the master data name is still passed as the
            ' first argument.
            Dim tableName As String
            If Not String.IsNullOrEmpty(_masterDataName) Then
                tableName = "htdat"
            Else
                tableName = _userMasterTableName
            End If

            ' サーバから検索
            Dim connectionController As New RealTimeConnectionController
            dt = connectionController.SelectMultiple _
                (_masterDataName, tableName, Nothing, conditionCollections, _maxDataCount)

            ' 検索失敗(サーバ側でのエラー)
            If ErrorManager.GetCommunicationError = True Then
                ' On a server-side failure every mode except Never raises the communication error.
                ' This differs from the wireless check above, where only Always does; with Never,
                ' the not-found message depends on the flag.
                ResetDisplayControls()
                If reportMode <> App.Enums.CommunicationErrorDisplayMode.Never Then
                    ErrorManager.SetCommunicationError()
                Else
                    If _showNotFoundMasterDataError Then
                        ErrorManager.SetError("一致するデータが見つかりませんでした。")
                    End If
                End If

                Return
            End If
        End If

        ' データが取れなかった場合は処理を終了
        If IsNothing(dt) Then
            ' A query that returned Nothing counts as a failure with the general message, unlike
            ' an empty result, which gets the not-found handling below.
            ResetDisplayControls()
            ErrorManager.SetError("検索/表示に失敗しました。")
            Return
        End If

        ' 前に検索された表示項目を全てクリア
        For Each item As SearchViewDisplayItem In _displayItems
            ' Every item is emptied before new tables are built, so each one starts from no result
            ' for this search.
            item.SetSearchResult(Nothing)
        Next

        ' データが1件も取れなかった場合
        If dt.Rows.Count = 0 Then
            ' Zero rows reset the display without setting the general failure message; the
            ' not-found message appears only when enabled.
            ResetDisplayControls()
            If _showNotFoundMasterDataError Then
                ErrorManager.SetError("一致するデータが見つかりませんでした。")
            End If
        Else
            ' データが取れた場合

            ' 抽出/加工し、表示項目に格納
            For Each desplayItem As SearchViewDisplayItem In _displayItems

                ' DataTableを作成
                Dim displayTable As New DataTable
                ' Each display item gets its own table with one column named after its
                ' TableFieldName and one row per source row. For example, three result rows with
                ' columns field1 and field2 give an item bound to field2 a three-row table of its
                ' extracted field2 values, while an item whose field is absent gets an empty
                ' table.
                displayTable.Columns.Add(desplayItem.TableFieldName, Type.GetType("System.String"))

                For Each row As DataRow In dt.Rows

                    Dim displayRow As DataRow
                    Dim extractedString As String
                    For i As Integer = 0 To dt.Columns.Count - 1

                        Dim columnName As String = dt.Columns.Item(i).ColumnName
                        If IsNothing(columnName) = True Then
                            ResetDisplayControls()
                            ErrorManager.SetError("検索/表示に失敗しました。")
                            Return
                        End If

                        ' Columns other than this item's field are skipped, so only the matching
                        ' column contributes a value from each row.
                        If Not columnName = desplayItem.TableFieldName Then
                            Continue For
                        End If

                        ' Non-DBNull cells are converted with CType, so a numeric cell reaches
                        ' range extraction in its string form.
                        Dim stringValue As String = String.Empty
                        ' DBNullならば、空の文字列を代入
                        If Not TypeOf row(i) Is DBNull Then
                            stringValue = CType(row(i), String)
                        End If

                        ' 抽出データの作成
                        extractedString =
                            desplayItem.GetRangeExtractedString(stringValue)
                        ' An extraction error on any cell resets all items and aborts, leaving
                        ' tables built so far unused.
                        If Not ErrorManager.GetError = Nothing Then

                            ResetDisplayControls()
                            ErrorManager.SetError("検索/表示に失敗しました。")
                            Return
                        End If

                        ' One row is added per matching cell, so the display rows keep the order
                        ' of the result table.
                        displayRow = displayTable.NewRow()

                        ' 値を表示行に追加
                        displayRow(desplayItem.TableFieldName) = extractedString
                        displayTable.Rows.Add(displayRow)

                    Next

                Next

                ' 抽出データを表示項目にセット
                desplayItem.SetSearchResult(displayTable)
                ' A failure while setting any item's result also resets the items already filled
                ' earlier in this loop.
                If Not ErrorManager.GetError = Nothing Then
                    ResetDisplayControls()
                    ErrorManager.SetError("検索/表示に失敗しました。")
                    Return
                End If

            Next

        End If
    End Sub

#End Region

#Region " Implementation of IMasterDataOwnerControl "

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     マスタデータの更新 </summary>
    ''' <remarks>
    '''     無処理</remarks>
    ''' ----------------------------------------------------------------------
    Public Sub UpdateMasterData() Implements IMasterDataOwnerControl.UpdateMasterData

    End Sub

    ''' ----------------------------------------------------------------------
    ''' <summary>
    '''     検索にてアクセスしていたマスタデータへのアクセスを終了する</summary>
    ''' <remarks>
    '''     サーバーから直接検索している場合、何も行わない。</remarks>
    ''' ----------------------------------------------------------------------
    Public Sub CloseMasterData() Implements IMasterDataOwnerControl.CloseMasterData

        ' A remote search opens no local database file, so there is nothing to close.
        If _searchSource = DataLocation.Remote Then
            Return
        End If

        ' データベース接続用のファイルパス
        Dim dbFolderPath As String = PathUtility.StorageTypeToWindowsPath(_saveDestination)
        ' Closes the same path the local search queried: the storage destination folder joined
        ' with MasterDataName.
        DbAccess.Close(PathUtility.Combine(dbFolderPath, _masterDataName))
    End Sub

#End Region

    ' フィールド名からフィールドインデックスを取得する
    Private Function GetFieldIndexFromFieldName(ByVal fieldName As String) As Integer

        ' Names without the "field" prefix give -1, which the caller treats as a failed search.
        If Not fieldName.StartsWith(FIELD_NAME_PREFIX) Then
            Return -1
        End If

        Dim tableFieldNumberString As String = fieldName.Substring(FIELD_NAME_PREFIX.Length)
        Dim tableFieldNumber As Integer
        Try
            ' The suffix is read as a 1-based number: field1 gives 0 and field12 gives 11, while
            ' field0 gives -1 and is rejected like an invalid name.
            tableFieldNumber = Integer.Parse(tableFieldNumberString) - 1
        Catch ex As Exception
            ' A suffix that Integer.Parse rejects, such as in fieldA, also yields -1.
            tableFieldNumber = -1
        End Try

        Return tableFieldNumber
    End Function
End Class
