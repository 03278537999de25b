' Shows rows from a database table, or from search results supplied by other code, in a grid for a
' handheld terminal, and answers log and collation queries about those rows. Reset reads rows
' through DbAccess into _originalDataSource, narrowed by up to three filter controls whose values
' are matched against configured 1-based column numbers. UpdateData then copies the filtered rows
' (_filteredData) into a string-only display table and rebuilds the column styles. Once
' SetSearchResult has supplied data, filter changes re-filter that in-memory table with a
' DataTable.Select expression instead of querying again, and master or log refreshes are ignored
' until the next Reset. Keys switch between a tab-transition mode and an edit mode; in edit mode
' Enter raises DataInput and, when the input is accepted, a focus transition request.
Option Strict Off

Imports System.Reflection

Public Class BtTableView
    Inherits CustomDataGrid
    Implements IBtInputControl, IFocusTransitionTarget, ILogItemControl, ICollationTarget, ISearchViewDisplayControl, IMasterDataOwnerControl
    Implements System.ComponentModel.ISupportInitialize

#Region "定数宣言"
    '内部テーブル数
    Private Const INTERNAL_FIELD_NUM As Integer = 8
    ' コントロールの境界描画サイズ
    Private Const CONTROL_BORDER_WIDTH As Integer = 2

    ''' <summary>エスケープ除外対象カラム名</summary>
    Private Shared ReadOnly ESCAPE_TARGETS_COLUMN_NAME As List(Of String) =
                  New List(Of String)(New String() {"\n", "\t", "\r", "~", "(", ")", "#", "\", "/", "=", _
                                                    "<", ">", "+", "-", "*", "%", "&", "|", "^", "'", _
                                                    """", "[", "]"})

    ''' <summary>
    ''' If the filter input contains either of these, ReplaceWildCardString wraps the whole input in
    ''' brackets before it adds % wildcards.
    ''' </summary>
    Private Shared ReadOnly ESCAPE_TARGETS_WILD_CARD As List(Of String) =
                          New List(Of String)(New String() {"*", "%"})
#End Region
#Region "メンバー変数"
    Private _isPartOfControl As Boolean
    Private _rowNumberVisible As Boolean
    ''' <summary>
    ''' Number of data columns shown, not counting the row-number column; ColumnCount adds that
    ''' column when it is visible.
    ''' </summary>
    Private _displayColumnCount As Integer
    Private _rowNumberColumnWidth As Integer
    Private _rowNumberColumnName As String
    ''' <summary>
    ''' Width and header text per data column, indexed from 0 without the row-number column;
    ''' UpdateTableStyles reads both lists.
    ''' </summary>
    Private _columnWidthList As Integer()
    Private _columnNameList As String()
    ''' <summary>
    ''' Sets the header colours at once through UpdateTitleColor, and the data cell colours when
    ''' UpdateTableStyles next creates the column styles.
    ''' </summary>
    Private _cellBackColor As App.Enums.GridBoxCellBackColor
    Private _tableName As String
    Private _databaseFileName As String
    Private _storageDestination As App.Enums.StorageDestination
    Private _isDisplayLog As Boolean
    ''' <summary>
    ''' Holds all rows read from the database or built by SetSearchResult; this control disposes it
    ''' on Reset and when OriginalDataSource is given a different table.
    ''' </summary>
    Private _originalDataSource As System.Data.DataTable
    ''' <summary>
    ''' Source rows now shown, read by GetCellData and the collation methods; it can hold more rows
    ''' than the display, which MaxDataCount caps.
    ''' </summary>
    Private _filteredData As List(Of System.Data.DataRow)
    ''' <summary>
    ''' Display row indexes to paint gray; each column style keeps the list it was handed when it
    ''' was created.
    ''' </summary>
    Private _grayoutRowList As List(Of Integer)

    ''' <summary>
    ''' Each filter control pairs with the 1-based column number after it. MakeFilterStringList and
    ''' MakeColumnNoList skip unset controls in the same order, so their entries line up by index.
    ''' </summary>
    Private _filterControl1 As IFilterControl
    Private _columnNoFilter1 As Integer
    Private _filterControl2 As IFilterControl
    Private _columnNoFilter2 As Integer
    Private _filterControl3 As IFilterControl
    Private _columnNoFilter3 As Integer
    Private _filteringMatchType As App.Enums.FilteringMatchType
    Private _maxDataCount As Integer
    Private _determinationMode As App.Enums.FilterDeterminationMode

    ''' <summary>
    ''' True after SetSearchResult until the next Reset; while it is set, filter changes re-filter
    ''' in memory and master or log refreshes are skipped.
    ''' </summary>
    Private _isSearchResult As Boolean
    ''' <summary>
    ''' Filter values used by the last query or in-memory filter; UpdateFilter compares new values
    ''' with this list to decide whether to refresh.
    ''' </summary>
    Private _currentFilterStringList As List(Of String)

    Private _btDataFormatControl As BtDataFormatControl
#End Region
#Region "IBtInputControl用プロパティ"

    Public Shadows Property TabStop As Boolean Implements ICollationTarget.TabStop
        Get
            Return MyBase.TabStop
        End Get
        Set(value As Boolean)
            MyBase.TabStop = value
        End Set
    End Property

    Public Shadows Property TabIndex As Integer Implements IBtInputControl.TabIndex
        Get
            Return MyBase.TabIndex
        End Get
        Set(value As Integer)
            MyBase.TabIndex = value
        End Set
    End Property

    Public Shadows Property Visible As Boolean Implements IBtInputControl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Property IsPartOfControl() As Boolean Implements IBtInputControl.IsPartOfControl
        Get
            Return _isPartOfControl
        End Get
        Set(value As Boolean)
            _isPartOfControl = value
        End Set
    End Property
#End Region

#Region "自プロパティ"
    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(value As Font)
            ' On Windows CE the font is rebuilt through LayoutUtility from the given name, size
            ' and style; elsewhere the given instance is used.
            If System.Environment.OSVersion.Platform = PlatformID.WinCE Then
                MyBase.Font = LayoutUtility.CreateFont(value.Name, value.Size, value.Style)
            Else
                MyBase.Font = value
            End If
        End Set
    End Property

    Public Shadows Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As Size)
            MyBase.Size = value
        End Set
    End Property

    Public Property RowNumberVisible() As Boolean
        Get
            Return _rowNumberVisible
        End Get
        Set(ByVal value As Boolean)
            _rowNumberVisible = value
        End Set
    End Property

    Public Property ColumnNameVisible() As Boolean
        Get
            Return MyBase.ColumnHeadersVisible

        End Get

        Set(value As Boolean)
            MyBase.ColumnHeadersVisible = value
        End Set
    End Property

    Public Property DisplayColumnCount() As Integer
        Get
            Return _displayColumnCount
        End Get
        Set(value As Integer)
            _displayColumnCount = value
        End Set
    End Property

    ''' <summary>
    ''' Column count of the display table: with row numbers visible and DisplayColumnCount 3, this
    ''' gives 4.
    ''' </summary>
    Private ReadOnly Property ColumnCount() As Integer
        Get
            If RowNumberVisible Then
                Return _displayColumnCount + 1
            Else
                Return _displayColumnCount
            End If
        End Get
    End Property

    Public Property RowNumberColumnWidth() As Integer
        Get
            Return _rowNumberColumnWidth
        End Get
        Set(ByVal value As Integer)
            _rowNumberColumnWidth = value
        End Set
    End Property

    Public Property RowNumberColumnName() As String
        Get
            Return _rowNumberColumnName
        End Get
        Set(ByVal value As String)
            _rowNumberColumnName = value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so tableView(2) reads the width of data column 2; an index above 8 is
    ''' outside the 9-slot array and throws.
    ''' </summary>
    Default Public Property ColumnWidth(ByVal index As Integer) As Integer
        Get
            Return _columnWidthList(index)
        End Get
        Set(ByVal value As Integer)
            _columnWidthList(index) = value
        End Set
    End Property

    Public Property ColumnName(ByVal index As Integer) As String
        Get
            Return _columnNameList(index)
        End Get
        Set(ByVal value As String)
            _columnNameList(index) = value
        End Set
    End Property

    Public Property CellBackColor() As App.Enums.GridBoxCellBackColor
        Get
            Return _cellBackColor
        End Get
        Set(ByVal value As App.Enums.GridBoxCellBackColor)
            _cellBackColor = value

            ' Only the header colours change here; the cell colours follow on the next UpdateData,
            ' which recreates the column styles.
            UpdateTitleColor()
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return _tableName
        End Get
        Set(ByVal value As String)
            _tableName = value
        End Set
    End Property

    Public Property DatabaseFileName() As String
        Get
            Return _databaseFileName
        End Get
        Set(ByVal value As String)
            _databaseFileName = value
        End Set
    End Property

    Public Property StorageDestination() As App.Enums.StorageDestination
        Get
            Return _storageDestination
        End Get
        Set(ByVal value As App.Enums.StorageDestination)
            _storageDestination = value
        End Set
    End Property

    Public Property IsDisplayLog() As Boolean
        Get
            Return _isDisplayLog
        End Get
        Set(ByVal value As Boolean)
            _isDisplayLog = value
        End Set
    End Property

    Public Property OriginalDataSource() As DataTable
        Get
            Return _originalDataSource
        End Get

        Set(value As DataTable)
            'グリッドが保持するデータテーブルを消さない対策
            If Not IsNothing(_originalDataSource) AndAlso Not _originalDataSource.Equals(value) Then
                ' The previous table is disposed only when a different instance is assigned, so
                ' assigning the same table again keeps it usable.
                _originalDataSource.Dispose()
            End If

            _originalDataSource = value
        End Set
    End Property

    Public Property GrayoutRowList() As List(Of Integer)
        Get
            Return _grayoutRowList
        End Get
        Set(value As List(Of Integer))
            _grayoutRowList = value
        End Set
    End Property

#Region "ILogItemControl実装"
    ''' <summary>
    ''' Every log column is reported as a string text box with no decimal places and no
    ''' duplicate-reading check, whatever the index.
    ''' </summary>
    Public ReadOnly Property LogEditType(index As Integer) As App.Enums.InputControl Implements ILogItemControl.LogEditType
        Get
            Return App.Enums.InputControl.StringTextBox
        End Get
    End Property

    Public ReadOnly Property DecimalPlaces(index As Integer) As Integer Implements ILogItemControl.DecimalPlaces
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property CheckDuplicateReading(index As Integer) As Boolean Implements ILogItemControl.CheckDuplicateReading
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsSameLogItem(index As Integer, targetLogItemControl As ILogItemControl) As Boolean Implements ILogItemControl.IsSameLogItem
        Get
            ' Counts as the same log item only when the other control is this very instance.
            Return Me Is targetLogItemControl
        End Get
    End Property
#End Region

    Public Property FilterControl1() As IFilterControl

        Get
            Return _filterControl1
        End Get

        Set(value As IFilterControl)
            'フィルター入力コントロールを変更する場合、
            'それまでのコントロールからイベントアタッチを解除する
            If Not IsNothing(_filterControl1) Then
                RemoveHandler _filterControl1.DataInput, AddressOf UpdateFilter
                RemoveHandler _filterControl1.AfterReset, AddressOf UpdateFilter
                RemoveHandler _filterControl1.DataUpdated, AddressOf UpdateFilter
            End If

            _filterControl1 = value

            If Not IsNothing(_filterControl1) Then
                ' All three events of the new control lead to UpdateFilter, which refreshes only
                ' when the filter values have actually changed.
                AddHandler _filterControl1.DataInput, AddressOf UpdateFilter
                AddHandler _filterControl1.AfterReset, AddressOf UpdateFilter
                AddHandler _filterControl1.DataUpdated, AddressOf UpdateFilter
            End If
        End Set
    End Property

    ''' <summary>
    ''' 1-based column number that FilterControl1 filters: in Reset it indexes the field list, and
    ''' for search results it indexes OriginalDataSource columns. MakeColumnNoList subtracts 1.
    ''' </summary>
    Public Property ColumnNoFilter1() As Integer
        Get
            Return _columnNoFilter1
        End Get
        Set(value As Integer)
            _columnNoFilter1 = value
        End Set
    End Property

    Public Property FilterControl2() As IFilterControl

        Get
            Return _filterControl2
        End Get

        Set(value As IFilterControl)
            'フィルター入力コントロールを変更する場合、それまでのコントロールからイベントアタッチを解除する
            If Not IsNothing(_filterControl2) Then
                RemoveHandler _filterControl2.DataInput, AddressOf UpdateFilter
                RemoveHandler _filterControl2.AfterReset, AddressOf UpdateFilter
                RemoveHandler _filterControl2.DataUpdated, AddressOf UpdateFilter
            End If

            _filterControl2 = value

            If Not IsNothing(_filterControl2) Then
                AddHandler _filterControl2.DataInput, AddressOf UpdateFilter
                AddHandler _filterControl2.AfterReset, AddressOf UpdateFilter
                AddHandler _filterControl2.DataUpdated, AddressOf UpdateFilter
            End If
        End Set
    End Property

    ''' <summary>
    ''' 1-based column for FilterControl2; the constructor default is 2.
    ''' </summary>
    Public Property ColumnNoFilter2() As Integer
        Get
            Return _columnNoFilter2
        End Get
        Set(value As Integer)
            _columnNoFilter2 = value
        End Set
    End Property

    Public Property FilterControl3() As IFilterControl

        Get
            Return _filterControl3
        End Get

        Set(value As IFilterControl)
            'フィルター入力コントロールを変更する場合、それまでのコントロールからイベントアタッチを解除する
            If Not IsNothing(_filterControl3) Then
                RemoveHandler _filterControl3.DataInput, AddressOf UpdateFilter
                RemoveHandler _filterControl3.AfterReset, AddressOf UpdateFilter
                RemoveHandler _filterControl3.DataUpdated, AddressOf UpdateFilter
            End If

            _filterControl3 = value

            If Not IsNothing(_filterControl3) Then
                AddHandler _filterControl3.DataInput, AddressOf UpdateFilter
                AddHandler _filterControl3.AfterReset, AddressOf UpdateFilter
                AddHandler _filterControl3.DataUpdated, AddressOf UpdateFilter
            End If
        End Set
    End Property

    ''' <summary>
    ''' 1-based column for FilterControl3; the constructor default is 3.
    ''' </summary>
    Public Property ColumnNoFilter3() As Integer
        Get
            Return _columnNoFilter3
        End Get
        Set(value As Integer)
            _columnNoFilter3 = value
        End Set
    End Property

    Public Property FilteringMatchType() As App.Enums.FilteringMatchType
        Get
            Return _filteringMatchType
        End Get
        Set(value As App.Enums.FilteringMatchType)
            _filteringMatchType = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the database query in Reset, and used by UpdateData to cap the number of displayed
    ''' rows.
    ''' </summary>
    Public Property MaxDataCount() As Integer
        Get
            Return _maxDataCount
        End Get
        Set(value As Integer)
            _maxDataCount = value
        End Set
    End Property

    ''' <summary>
    ''' Reset asks for an OR search only for Either, while GetJudgeValue joins in-memory conditions
    ''' with AND only for All.
    ''' </summary>
    Public Property DeterminationMode() As App.Enums.FilterDeterminationMode
        Get
            Return _determinationMode
        End Get
        Set(value As App.Enums.FilterDeterminationMode)
            _determinationMode = value
        End Set
    End Property

    Public ReadOnly Property CurrentColumnIndex() As Integer
        Get
            ' Converts the grid's current column to a data column index: with row numbers visible,
            ' grid column 1 becomes 0, and the row-number column gives -1, for which GetCellData
            ' returns an empty string.
            Dim index As Integer = CurrentCell.ColumnNumber
            If RowNumberVisible Then
                index -= 1
            End If
            Return index
        End Get
    End Property

    Public ReadOnly Property TableWidth() As Integer
        Get
            ' Example: a 240-pixel control with row numbers and 3 data columns gives 240 - (4 + 2)
            ' = 234.
            Return Me.Width - (ColumnCount + CONTROL_BORDER_WIDTH)
        End Get
    End Property
#End Region
#Region "IBtInputControl用イベント"
    ''' <summary>
    ''' Raised by EnterData when Enter is pressed in edit mode; a handler sets Result to accept the
    ''' input.
    ''' </summary>
    Public Event DataInput As EventHandler(Of DataInputEventArgs) Implements ICollationTarget.DataInput
#End Region

#Region "IFocusTransitionTarget実装"
    ''' <summary>
    ''' Raised by ExecuteIrregularFocusTransition after accepted input; handlers report through
    ''' Executed whether the focus moved.
    ''' </summary>
    Public Event FocusTransitionRequested As EventHandler(Of FocusCancelEventArgs) Implements IFocusTransitionTarget.FocusTransitionRequested, ICollationTarget.FocusTransitionRequested

#End Region

#Region "ISearchViewDisplayControl実装"
    ''' <summary>
    ''' Raised at the end of each UpdateData call, after the display table has been reloaded.
    ''' </summary>
    Public Event ComparisonValueCountUpdated As EventHandler Implements ICollationTarget.ComparisonValueCountUpdated
#End Region

#Region "ICollationTarget実装"
    Private Event CollationCountUpdated As EventHandler Implements ICollationTarget.CollationCountInitialized
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' Defaults give three data columns with row numbers, filters on columns 1 to 3 once controls
    ''' are assigned, exact matching with AND, and at most 100 rows.
    ''' </summary>
    Public Sub New()
        _isPartOfControl = False
        _rowNumberVisible = True
        _displayColumnCount = 3
        _columnWidthList = New Integer(INTERNAL_FIELD_NUM) {}
        _columnNameList = New String(INTERNAL_FIELD_NUM) {}
        _cellBackColor = App.Enums.GridBoxCellBackColor.LightGray
        _databaseFileName = String.Empty
        _storageDestination = App.Enums.StorageDestination.Drive1
        _isDisplayLog = False
        _originalDataSource = Nothing
        _filteredData = New List(Of System.Data.DataRow)

        _grayoutRowList = Nothing

        _filterControl1 = Nothing
        _columnNoFilter1 = 1
        _filterControl2 = Nothing
        _columnNoFilter2 = 2
        _filterControl3 = Nothing
        _columnNoFilter3 = 3
        _filteringMatchType = App.Enums.FilteringMatchType.ExactMatch
        _maxDataCount = 100
        _determinationMode = App.Enums.FilterDeterminationMode.All

        _isSearchResult = False
        _currentFilterStringList = New List(Of String)

        _btDataFormatControl = Nothing

        ' The grid's own row headers stay off because row numbers are drawn as an ordinary first
        ' column.
        RowHeadersVisible = False
        MyBase.ColumnHeadersVisible = True

        ' Applies the default LightGray header colours.
        UpdateTitleColor()
    End Sub
#End Region
#Region "ログフォーマット設定"
    ''' <summary>
    ''' ログフォーマット設定
    ''' </summary>
    ''' <param name="btDataFormatControl">登録するログフォーマットコントロール</param>
    ''' <remarks>トランザクションの追加をしないため、アプリケーション側でSqlFileClass.Openが必要</remarks>
    Public Sub SetLogFormat(btDataFormatControl As BtDataFormatControl)
        ' Only the database and table names are taken from the format control; the storage
        ' destination keeps its own setting.
        _btDataFormatControl = btDataFormatControl

        _databaseFileName = _btDataFormatControl.DataBaseName
        _tableName = _btDataFormatControl.TableName
    End Sub
#End Region
#Region "再描画処理"
    ''' <summary>
    ''' Re-reads the table and redisplays it. The current filter values are stored first, so later
    ''' UpdateFilter calls compare against the values this query used.
    ''' </summary>
    Public Sub Reset() Implements IBtInputControl.Reset
        'タブモードへ
        _currentFilterStringList = MakeFilterStringList()
        ChangeMode(App.Enums.KeyOperationType.TabTransition)

        '既存のデータを削除する
        If Not IsNothing(_originalDataSource) Then
            ' Disposed before querying, so if the query is skipped for an illegal column, the grid
            ' shows no rows rather than stale ones.
            _originalDataSource.Dispose()
            _originalDataSource = Nothing
        End If

        'データベースがセットされていれば
        If Not String.IsNullOrEmpty(DatabaseFileName) Then
            'テーブルスキーマの安全性を担保
            Dim dirName As String = PathUtility.StorageTypeToWindowsPath(_storageDestination)
            ' CloseMasterData builds the path the same way, so both methods refer to the same
            ' database file.
            Dim dbPath As String = PathUtility.Combine(dirName, _databaseFileName)

            Dim targetFieldList As List(Of String)

            ' Log tables leave out the internal fields, so filter column numbers count only the
            ' remaining log fields.
            If _isDisplayLog Then
                targetFieldList = GetLogDataFieldList(dbPath)
            Else
                targetFieldList = GetMasterFieldList(dbPath)
            End If

            Dim columnNoList As List(Of Integer) = MakeColumnNoList()

            Dim filterInfoList As List(Of FieldValuePair) = New List(Of FieldValuePair)
            Dim illegalFlg As Boolean = False
            'フィルター数分ループ
            For i = 0 To _currentFilterStringList.Count - 1

                ' An empty filter value adds no condition, so a blank filter does not narrow the
                ' rows.
                If String.IsNullOrEmpty(_currentFilterStringList(i)) Then
                    Continue For
                End If

                ' Example: ColumnNoFilter3 = 3 gives columnNo 2; with only two fields, 2 <= 2
                ' marks the setting illegal and no query is made. An empty field list after a
                ' schema read error makes every non-empty filter illegal.
                Dim columnNo As Integer = columnNoList(i)
                If targetFieldList.Count <= columnNo Then
                    illegalFlg = True
                    Exit For
                End If

                ' Each condition pairs the real field name with the raw filter text; the match
                ' type and the OR flag are passed separately to the query.
                filterInfoList.Add(New FieldValuePair(targetFieldList(columnNo), _currentFilterStringList(i)))
            Next

            '不正なCOLUMN_NO設定がないときのみ処理続行
            If Not illegalFlg Then
                'フィルター判定モード
                Dim isOrSearch As Boolean = (DeterminationMode = App.Enums.FilterDeterminationMode.Either)

                'ロギングテーブル表示の場合
                If _isDisplayLog Then
                    ' The log query passes the list of non-internal fields, and the master query
                    ' passes Nothing in its place. Both queries also pass the filter pairs, the OR
                    ' flag, the match type and MaxDataCount.
                    _originalDataSource = DbAccess.SelectValues(dbPath, _tableName, targetFieldList, filterInfoList, _
                                                                isOrSearch, _filteringMatchType, True, Nothing, _
                                                                _maxDataCount, 0)
                Else    'マスタテーブル表示の場合
                    _originalDataSource = DbAccess.SelectValues(dbPath, _tableName, Nothing, filterInfoList, _
                                           isOrSearch, _filteringMatchType, False, Nothing, _
                                           _maxDataCount, 0)
                End If
            End If
        End If

        ' Cleared after the query so UpdateData copies every row of the new table instead of
        ' applying the in-memory search filter.
        _isSearchResult = False

        UpdateData()
    End Sub
#End Region
#Region "" '列情報取得処理

    ''' <summary>
    '''   マスタテーブル対象列名称リスト取得処理
    ''' </summary>
    ''' <param name="dbPath">対象の登録テーブル定義をリストに登録する。</param>
    ''' <returns>取得した登録テーブル定義</returns>
    ''' <remarks></remarks>
    Private Function GetMasterFieldList(ByVal dbPath As String) As List(Of String)

        Dim result As New List(Of String)

        ' Field names are added in the order GetFieldInfo returns them, and filter column numbers
        ' index this list.
        Dim fieldInfoList As List(Of DbFieldInfo) = DbAccess.GetFieldInfo(dbPath, _tableName)

        'エラー発生時、処理中断
        If ErrorManager.GetError() <> Nothing Then
            ' On an error, the empty list makes Reset treat any non-empty filter as an illegal
            ' column.
            Return result
        End If

        'テーブル要素数分のフィールド数を取得する
        For Each fieldInfo As DbFieldInfo In fieldInfoList
            result.Add(fieldInfo.FieldName)
        Next

        Return result
    End Function

    ''' <summary>
    '''   ログテーブル対象列名称リスト取得処理
    ''' </summary>
    ''' <param name="dbPath">対象の登録テーブル定義をリストに登録する。</param>
    ''' <returns>取得した登録テーブル定義</returns>
    ''' <remarks></remarks>
    Private Function GetLogDataFieldList(ByVal dbPath As String) As List(Of String)

        Dim result As New List(Of String)

        Dim fieldInfoList As List(Of DbFieldInfo) = DbAccess.GetFieldInfo(dbPath, _tableName)

        'エラー発生時、処理中断
        If ErrorManager.GetError() <> Nothing Then
            Return result
        End If

        ' Fields named by the format control's internal list are skipped, so they take no column
        ' number.
        Dim internalLogFields As List(Of String) = BtDataFormatControl.GetInnerDataFieldName()

        'テーブル要素数分のフィールド数を取得する
        For Each fieldInfo As DbFieldInfo In fieldInfoList

            If internalLogFields.Contains(fieldInfo.FieldName) Then
                'ログ取り用の内部データは含めない
            Else
                result.Add(fieldInfo.FieldName)
            End If
        Next

        Return result
    End Function
#End Region

#Region "フィルター処理"
    '背景色を変更する
    Private Sub UpdateTitleColor()
        ' Looks up the header fore and back colours in TerminalSetting for the chosen pattern; any
        ' other value returns and leaves the current header colours unchanged.
        Dim backTitleColor As Color
        Dim foreTitleColor As Color
        Select Case _cellBackColor
            Case App.Enums.GridBoxCellBackColor.LightGray
                foreTitleColor = TerminalSetting.FORE_COLOR_GRID_BOX_TITLE_LIGHT_GRAY
                backTitleColor = TerminalSetting.BACK_COLOR_GRID_BOX_TITLE_LIGHT_GRAY
            Case App.Enums.GridBoxCellBackColor.Blue
                foreTitleColor = TerminalSetting.FORE_COLOR_GRID_BOX_TITLE_BLUE
                backTitleColor = TerminalSetting.BACK_COLOR_GRID_BOX_TITLE_BLUE
            Case App.Enums.GridBoxCellBackColor.Red
                foreTitleColor = TerminalSetting.FORE_COLOR_GRID_BOX_TITLE_RED
                backTitleColor = TerminalSetting.BACK_COLOR_GRID_BOX_TITLE_RED
            Case App.Enums.GridBoxCellBackColor.Green
                foreTitleColor = TerminalSetting.FORE_COLOR_GRID_BOX_TITLE_GREEN
                backTitleColor = TerminalSetting.BACK_COLOR_GRID_BOX_TITLE_GREEN
            Case App.Enums.GridBoxCellBackColor.Orange
                foreTitleColor = TerminalSetting.FORE_COLOR_GRID_BOX_TITLE_ORANGE
                backTitleColor = TerminalSetting.BACK_COLOR_GRID_BOX_TITLE_ORANGE
            Case App.Enums.GridBoxCellBackColor.DarkGray
                foreTitleColor = TerminalSetting.FORE_COLOR_GRID_BOX_TITLE_DARK_GRAY
                backTitleColor = TerminalSetting.BACK_COLOR_GRID_BOX_TITLE_DARK_GRAY
            Case Else
                Return
        End Select

        MyBase.HeaderForeColor = foreTitleColor
        MyBase.HeaderBackColor = backTitleColor
    End Sub

    ''' <summary>
    ''' Filters the in-memory search table with a DataTable.Select expression. Example: filters "AB"
    ''' and "C" on columns Code and Name, with PartialMatch and All, give Convert(Code,
    ''' 'System.String') LIKE '%AB%' and Convert(Name, 'System.String') LIKE '%C%'.
    ''' </summary>
    Private Function GetFilteredDataForSearchResult() As List(Of Data.DataRow)
        '検索結果表示中の場合
        Dim filterString As String = String.Empty
        Dim illegalFlg As Boolean = False

        'ＤＢからのオリジナルデータから検索
        If _isSearchResult Then
            Dim columnNoList As List(Of Integer) = MakeColumnNoList()

            Dim judgeValue As String = GetJudgeValue()

            For i = 0 To _currentFilterStringList.Count - 1
                If String.IsNullOrEmpty(_currentFilterStringList(i)) Then
                    Continue For
                End If

                ' Here the column number indexes OriginalDataSource columns directly, not a
                ' database field list.
                Dim orijinalColNo As Integer = columnNoList(i)
                If IsNothing(OriginalDataSource) _
                   OrElse OriginalDataSource.Columns.Count <= orijinalColNo Then
                    ' A filter on a column the search table lacks makes the result empty rather
                    ' than unfiltered.
                    illegalFlg = True : Exit For
                End If

                Dim escapedColumnName As String = GetEscapedColumnName(OriginalDataSource.Columns(orijinalColNo).ColumnName)
                Dim replacedInputValue As String = ReplaceWildCardString(_currentFilterStringList(i))

                filterString = AddCondition(filterString, judgeValue, escapedColumnName, replacedInputValue)
            Next
        End If

        'データなし、フィルタ条件が正しくないときは0件とする
        If IsNothing(_originalDataSource) OrElse illegalFlg Then
            ' No table or an illegal column gives no rows; an expression with no conditions gives
            ' every row.
            Return New List(Of Data.DataRow)
        ElseIf String.IsNullOrEmpty(filterString) Then
            Return New List(Of Data.DataRow)(_originalDataSource.Select())
        Else
            Return New List(Of Data.DataRow)(_originalDataSource.Select(filterString))
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the display. With needUpdateFilterdData False the current _filteredData is kept,
    ''' which lets RemoveCollationValue drop a row and redisplay without re-filtering. Example: 3
    ''' display columns, row numbers on and a 2-column source turn each row into row number, source
    ''' 0, source 1 and an empty cell.
    ''' </summary>
    Public Sub UpdateData(Optional needUpdateFilterdData As Boolean = True)
        If IsNothing(_originalDataSource) Then
            _filteredData = New List(Of Data.DataRow)
        ElseIf needUpdateFilterdData Then
            If _isSearchResult Then
                _filteredData = GetFilteredDataForSearchResult()
            Else
                _filteredData = New List(Of Data.DataRow)(_originalDataSource.Select())
            End If
        End If
        'データグリッドエラー対策用プロパティ設定
        If IsNothing(DataSource) Then
            ' The bound table is created once and reused; later calls clear it and refill it.
            DataSource = New DataTable
            ' The device's grid only shows rows; the desktop grid would offer an empty row to add.
            DirectCast(DataSource, DataTable).DefaultView.AllowNew = False
        End If

        '何らかのデータが入っていれば表示
        Dim currentTable As DataTable = TryCast(DataSource, DataTable)

        If IsNothing(currentTable) Then
            Exit Sub
        End If

        'テーブル定義をいったん削除する
        For c As Integer = 0 To currentTable.Columns.Count - 1
            ' Columns are disposed and removed, and rows cleared, so the table takes its new
            ' layout from the load below.
            currentTable.Columns(c).Dispose()
        Next

        currentTable.Columns.Clear()
        currentTable.Clear()

        '表示データ作成
        Dim displayData As DataTable = New DataTable
        Try
            'テーブルのカラムを設定
            If RowNumberVisible Then
                ' Every display column is a string column, so numbers from the source are shown as
                ' text.
                displayData.Columns.Add()
                displayData.Columns(displayData.Columns.Count - 1).DataType = GetType(String)
            End If

            For i As Integer = 0 To _displayColumnCount - 1
                displayData.Columns.Add()
                displayData.Columns(displayData.Columns.Count - 1).DataType = GetType(String)
            Next

            '行データ投入
            Dim originalColCount As Integer
            If IsNothing(OriginalDataSource) Then
                originalColCount = 0
            Else
                ' Only as many source columns as are displayed are copied; extra source columns
                ' are ignored.
                originalColCount = Math.Min(_displayColumnCount, OriginalDataSource.Columns.Count)
            End If

            ' Rows past MaxDataCount stay in _filteredData and can still be read through
            ' GetCellData and the collation methods, but they are not shown.
            Dim rowCount As Integer = Math.Min(_filteredData.Count, _maxDataCount)
            For row As Integer = 0 To rowCount - 1

                'テーブルに行を追加
                Dim rowData As DataRow = displayData.Rows.Add()

                If RowNumberVisible Then
                    ' Rows.Count right after Add numbers the first row 1 and the second 2.
                    rowData.Item(0) = displayData.Rows.Count
                End If

                For col As Integer = 0 To originalColCount - 1
                    Dim colIndex As Integer = col
                    If RowNumberVisible Then
                        colIndex += 1
                    End If

                    ' The source value is read by col, the data index; colIndex is the display
                    ' position, shifted past the row-number column.
                    Dim originalValue As Object = _filteredData(row).Item(col)

                    If displayData.Columns(col).DataType Is GetType(String) Then
                        Dim logValue As String

                        If Not (TypeOf (originalValue) Is DBNull) Then
                            logValue = CStr(originalValue)
                        Else
                            logValue = String.Empty
                        End If

                        'ログ設定の未設定表示は、表示用の内部で実施する。
                        If String.IsNullOrEmpty(logValue) AndAlso _isDisplayLog Then
                            ' In log mode, an empty or DBNull value shows a fixed placeholder only
                            ' in the display copy; the source row keeps its empty value, so log
                            ' and collation reads are not affected.
                            logValue = "（未設定）"
                        End If

                        rowData.Item(colIndex) = logValue
                    Else
                        rowData.Item(colIndex) = originalValue
                    End If
                Next

                '表示列数がソース列数ないときは、空列を追加する
                For col As Integer = originalColCount To Me._displayColumnCount - 1
                    Dim colIndex As Integer = col
                    If RowNumberVisible Then
                        colIndex += 1
                    End If

                    ' Pads the display columns that the source does not have.
                    rowData.Item(colIndex) = String.Empty
                Next
            Next

            ' Column styles are rebuilt on each call, so widths, headers, colours and the grayout
            ' list follow the current settings.
            UpdateTableStyles(displayData)

            ' Loaded unbound: the desktop grid would follow each row of the load with its stale row list.
            DataSource = Nothing
            ' BeginLoadData suspends notifications, index upkeep and constraints while the
            ' reader's rows go in, and EndLoadData turns them back on.
            currentTable.BeginLoadData()

            ' Rows are copied through a reader into the bound table; displayData itself is
            ' disposed in the Finally block.
            Using dr As IDataReader = displayData.CreateDataReader()
                currentTable.Load(dr)
            End Using

            currentTable.EndLoadData()
            DataSource = currentTable

        Finally
            If Not IsNothing(displayData) Then
                displayData.Dispose()
            End If
        End Try

        ' Raised only after the display has been rebound, so handlers see the new row count.
        RaiseEvent ComparisonValueCountUpdated(Me, System.EventArgs.Empty)

        'エラーをクリア
        ErrorManager.GetError()
    End Sub

    ''' <summary>
    ''' Values of the assigned filter controls in the order 1, 2, 3; unassigned controls add
    ''' nothing, so with only controls 1 and 3 set the list has two entries.
    ''' </summary>
    Private Function MakeFilterStringList() As List(Of String)
        Dim result As New List(Of String)

        If Not IsNothing(_filterControl1) Then
            result.Add(_filterControl1.InputValue)
        End If

        If Not IsNothing(_filterControl2) Then
            result.Add(_filterControl2.InputValue)
        End If

        If Not IsNothing(_filterControl3) Then
            result.Add(_filterControl3.InputValue)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Converts the 1-based column settings of the assigned controls to 0-based indexes, skipping
    ''' the same controls as MakeFilterStringList, so entry i of both lists belongs to one filter.
    ''' </summary>
    Private Function MakeColumnNoList() As List(Of Integer)
        Dim result As New List(Of Integer)
        If Not IsNothing(_filterControl1) Then
            result.Add(_columnNoFilter1 - 1)
        End If

        If Not IsNothing(_filterControl2) Then
            result.Add(_columnNoFilter2 - 1)
        End If

        If Not IsNothing(_filterControl3) Then
            result.Add(_columnNoFilter3 - 1)
        End If

        Return result
    End Function

    ''' <summary>
    ''' All joins conditions with and; every other mode joins them with or.
    ''' </summary>
    Private Function GetJudgeValue() As String
        If DeterminationMode = App.Enums.FilterDeterminationMode.All Then
            Return " and "
        End If
        Return " or "
    End Function

    ''' <summary>
    ''' Single quotes in the search text are doubled so they stay inside the quoted LIKE pattern:
    ''' O'Neil becomes 'O''Neil'. Converting the column to a string lets LIKE apply to non-text
    ''' columns too.
    ''' </summary>
    Private Function AddCondition(currentCondition As String, conditionJudgeValue As String, targetColumnName As String, searchText As String) As String
        '変数宣言
        Dim newCondition As String = String.Format("Convert({0}, 'System.String') LIKE '{1}'", targetColumnName, searchText.Replace("'", "''"))

        If currentCondition = String.Empty Then
            Return newCondition
        End If

        Return currentCondition & conditionJudgeValue & newCondition
    End Function

    ''' <summary>
    ''' Adds % for the match type: AB gives AB% for ForwardMatch, %AB for BackwardMatch and %AB% for
    ''' PartialMatch, and ExactMatch returns the text as is. Text that holds * or % is bracketed
    ''' first, so a*b becomes [a*b]% for ForwardMatch.
    ''' </summary>
    Private Function ReplaceWildCardString(inputText As String) As String
        'ワイルドカード文字列に対して、エスケープを行う
        Dim hasToDoEscape As Boolean = False
        For Each targetString As String In ESCAPE_TARGETS_WILD_CARD
            If Not inputText.Contains(targetString) Then
                Continue For
            End If
            hasToDoEscape = True
        Next

        Dim format As String = String.Empty

        If Not hasToDoEscape Then
            Select Case _filteringMatchType
                Case App.Enums.FilteringMatchType.ForwardMatch
                    '前方一致
                    format = "{1}{0}"
                Case App.Enums.FilteringMatchType.BackwardMatch
                    '後方一致
                    format = "{0}{1}"
                Case App.Enums.FilteringMatchType.PartialMatch
                    '部分一致
                    format = "{0}{1}{0}"
            End Select
        Else
            Select Case _filteringMatchType
                Case App.Enums.FilteringMatchType.ForwardMatch
                    '前方一致
                    format = "[{1}]{0}"
                Case App.Enums.FilteringMatchType.BackwardMatch
                    '後方一致
                    format = "{0}[{1}]"
                Case App.Enums.FilteringMatchType.PartialMatch
                    '部分一致
                    format = "{0}[{1}]{0}"
            End Select
        End If

        If String.IsNullOrEmpty(format) Then
            Return inputText
        End If

        Return String.Format(format, "%", inputText)
    End Function

    ''' <summary>
    ''' Returns the name unchanged unless it holds one of the listed characters; otherwise the name
    ''' is wrapped in brackets with ] written as \], so My]Col becomes [My\]Col].
    ''' </summary>
    Private Function GetEscapedColumnName(sourceColumnName As String) As String

        Dim hasToDoEscape As Boolean = False
        For Each targetString As String In ESCAPE_TARGETS_COLUMN_NAME
            If Not sourceColumnName.Contains(targetString) Then
                Continue For
            End If
            hasToDoEscape = True
        Next

        If Not hasToDoEscape Then
            Return sourceColumnName
        End If

        sourceColumnName = sourceColumnName.Replace("]", "\]")

        Return String.Format("[{0}]", sourceColumnName)
    End Function
#End Region

#Region "テーブル表示処理"
    ''' <summary>
    ''' Replaces all table styles with one whose column styles match displayData column by column.
    ''' Display column i takes its width and header from the lists at i - 1 when row numbers are
    ''' visible, and column 0 takes RowNumberColumnWidth and RowNumberColumnName.
    ''' </summary>
    Private Sub UpdateTableStyles(ByVal displayData As DataTable)
        '列幅プロパティデータ
        '未設定時は処理しない
        If Me._columnWidthList.Length = 0 Then
            Exit Sub
        End If

        'テーブルスタイル表示定義が登録されていれば
        '定義を解除
        If Not IsNothing(TableStyles) Then
            For i = 0 To TableStyles.Count - 1
                For j = 0 To TableStyles.Item(i).GridColumnStyles.Count - 1
                    ' Old column styles and table styles are disposed before Clear drops them from
                    ' the grid.
                    TableStyles.Item(i).GridColumnStyles(j).Dispose()
                Next
                TableStyles.Item(i).Dispose()
            Next
        End If

        TableStyles.Clear()

        '列幅プロパティデータ
        Dim tableStyle As DataGridTableStyle = New DataGridTableStyle
        tableStyle.MappingName = displayData.TableName

        Dim columnStyleWidth As Integer
        Dim columnStyleText As String
        Dim columnPropertyIndex As Integer
        For i = 0 To ColumnCount - 1
            columnStyleText = String.Empty

            '列幅未設定時のインデックス補正
            columnPropertyIndex = i

            If RowNumberVisible Then
                columnPropertyIndex -= 1
            End If

            ' 行ヘッダーカラムの設定か？
            If (i = 0) AndAlso (RowNumberVisible) Then
                columnStyleWidth = _rowNumberColumnWidth
                columnStyleText = _rowNumberColumnName
            Else
                If columnPropertyIndex < _columnWidthList.Length Then
                    columnStyleWidth = _columnWidthList(columnPropertyIndex)
                End If

                If columnPropertyIndex < _columnNameList.Length Then
                    columnStyleText = _columnNameList(columnPropertyIndex)
                End If
            End If

            Dim textBoxColumnStyle As AlternatingColorDataGridTextBoxColumn
            ' Each column receives the current colour pattern and the grayout list as it stands;
            ' replacing GrayoutRowList later takes effect after the next UpdateData.
            textBoxColumnStyle = New AlternatingColorDataGridTextBoxColumn(Me, Me._cellBackColor, _grayoutRowList)

            ' Mapping by the display table's own column name ties each style to the column at the
            ' same position.
            textBoxColumnStyle.MappingName = displayData.Columns(i).ColumnName
            textBoxColumnStyle.Width = columnStyleWidth

            '表示ヘッダー
            textBoxColumnStyle.HeaderText = columnStyleText

            tableStyle.GridColumnStyles.Add(textBoxColumnStyle)
        Next

        Me.TableStyles.Add(tableStyle)

    End Sub

#End Region

#Region "データ取得処理"
    ''' <summary>
    ''' 現在のセルのデータを取得する
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCurrentCellData() As Object
        ' Reads the source row at the current row, at the data column under the cursor.
        Return GetCellData(CurrentColumnIndex, CurrentRowIndex)
    End Function

    ''' <summary>
    ''' 現在データテーブルの指定インデックス位置のデータを取得する。
    ''' データが存在しない場合は空文字を返す
    ''' </summary>
    ''' <param name="colIndex">データを取得するカラムインデックス(0始まり)</param>
    ''' <param name="rowIndex">データを取得する行インデックス(0始まり)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCellData(ByVal colIndex As Integer, ByVal rowIndex As Integer) As Object

        If IsNothing(_filteredData) Then
            Return String.Empty
        End If

        ' A negative row index is read as row 0; with no rows at all, the count check below
        ' returns an empty string.
        Dim checkedRowNo As Integer = rowIndex
        If rowIndex < 0 Then
            checkedRowNo = 0
        End If

        If colIndex < 0 Then
            Return String.Empty
        End If

        If _filteredData.Count <= checkedRowNo Then
            Return String.Empty
        End If

        ' A column past the source row's width gives an empty string instead of an exception.
        If _filteredData(checkedRowNo).ItemArray.Length <= colIndex Then
            Return String.Empty
        End If

        Return _filteredData(checkedRowNo).Item(colIndex)
    End Function

    ''' <summary>
    ''' 列indexに対するcontrol名称を取得する。
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetControlName(ByVal index As Integer) As String Implements ILogItemControl.GetControlName
        ' Example: a control named grid1 gives grid1_2 for index 2; the invariant culture keeps
        ' the digits independent of regional settings.
        Return MyBase.Name & "_" & index.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function


    ''' <summary>
    ''' ログテーブル定義型を取得する
    ''' </summary>
    ''' <returns>ログテーブル定義</returns>
    Public Function GetLogTableFieldType(index As Integer) As App.Enums.SqLiteFieldType Implements ILogItemControl.GetLogTableFieldType
        ' index is a column of the source rows (as GetCellData reads them), not of the display table.
        Dim table As DataTable = _originalDataSource

        'データテーブル未作成時、テキスト型を返す。
        If IsNothing(table) Then
            Return App.Enums.SqLiteFieldType.Text
        End If

        'テーブル項目数が未設定の場合
        If table.Columns.Count = 0 OrElse table.Columns.Count <= index Then
            Return App.Enums.SqLiteFieldType.Text
        End If

        'テーブル要素を取得
        Dim targetColumn As System.Data.DataColumn = table.Columns(index)
        Dim columnType As Type = targetColumn.DataType

        ' Only Int64 and Decimal columns map to numeric types; Int32, Double and other types are
        ' reported as text.
        If columnType Is GetType(Int64) Then
            Return App.Enums.SqLiteFieldType.IntegerNumber
        ElseIf columnType Is GetType(Decimal) Then
            Return App.Enums.SqLiteFieldType.RealNumber
        End If

        'それ以外はテキスト型を返す。
        Return App.Enums.SqLiteFieldType.Text
    End Function

    Public Function GetLogData(index As Integer) As String Implements ILogItemControl.GetLogData
        ' Reads the grid's current row; index is a source column.
        Return GetCellLogData(index, CurrentRowIndex)
    End Function

    Private Function GetCellLogData(columnIndex As Integer, rowIndex As Integer) As String
        Dim cellData As Object = GetCellData(columnIndex, rowIndex)
        ' An empty cell (DBNull, or "" when there is no such row) has no number to convert.
        If TypeOf cellData Is DBNull OrElse TypeOf cellData Is String Then Return cellData.ToString()

        ' Numbers are formatted with the invariant culture, so a Decimal 1.5 is written as 1.5
        ' whatever the regional settings are.
        If Me.GetLogTableFieldType(columnIndex) = App.Enums.SqLiteFieldType.IntegerNumber Then
            Return CType(cellData, Int64).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ElseIf Me.GetLogTableFieldType(columnIndex) = App.Enums.SqLiteFieldType.RealNumber Then
            Return CType(cellData, Decimal).ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If

        Return cellData.ToString()

    End Function

#End Region

#Region "データ入力処理"
    Public Function CheckValidInput(checkTarget As String, Optional index As Integer = 0) As Boolean Implements ILogItemControl.CheckValidInput
        ' Any input is accepted.
        Return True
    End Function

    Private Function EnterData() As Boolean
        Dim args = New DataInputEventArgs()
        RaiseEvent DataInput(Me, args)

        ' The result is whatever a DataInput handler left in Result.
        Return args.Result
    End Function

    Friend Function ExecuteIrregularFocusTransition() As Boolean
        Dim args = New FocusCancelEventArgs()
        RaiseEvent FocusTransitionRequested(Me, args)

        ' Executed tells the caller whether a handler carried out the focus move.
        Return args.Executed
    End Function

#End Region

#Region "不整合データ処理"
    ''' <summary>
    ''' 指定行のデータを表す照合データを取得する。
    ''' </summary>
    ''' <param name="index">対象のインデックス(0始まり)</param>
    ''' <returns>取得した照合データ</returns>
    ''' <remarks>照合データ取得に失敗した場合、Nothingを返す。</remarks>
    Public Function GetCollationValue(index As Integer) As Object Implements ICollationTarget.GetCollationValue

        ' index names a column, while the row is always the grid's current row; both are
        ' range-checked before GetLogData reads the value, and Nothing is returned when there are
        ' no rows, no current row or no such column.
        Dim checkRowIndex As Integer = CurrentRowIndex

        If IsNothing(_filteredData) _
                OrElse _filteredData.Count = 0 _
                OrElse index < 0 _
                OrElse checkRowIndex < 0 _
                OrElse _filteredData.Count <= checkRowIndex _
                OrElse _filteredData(checkRowIndex).ItemArray.Length = 0 _
                OrElse _filteredData(checkRowIndex).ItemArray.Length <= index _
        Then
            Return Nothing
        End If
        Return GetLogData(index)
    End Function

    ''' <summary>
    ''' 照合に使用されるすべての値を取得する。
    ''' </summary>
    ''' <param name="index">対象の列インデックス(0始まり)</param>
    ''' <returns>取得した各行の値</returns>
    ''' <remarks></remarks>
    Public Function GetAllCollationValues(index As Integer) As List(Of Object) Implements ICollationTarget.GetAllCollationValues
        Dim result As New List(Of Object)

        If IsNothing(_filteredData) _
            OrElse _filteredData.Count = 0 _
            OrElse index < 0 _
            OrElse _filteredData(0).ItemArray.Length = 0 Then
            ' Returns Nothing rather than an empty list when there is nothing to read.
            Return Nothing
        End If


        ' One string per row of _filteredData, including rows past MaxDataCount that are not
        ' displayed.
        For rowIndex = 0 To _filteredData.Count - 1
            'VisualBasicにて、forでループして、登録した各行においては、もうforの変数(この場合rowIndex)を参照しないので、
            '登録した各項目が書き換らわることはない
            result.Add(GetCellLogData(index, rowIndex))
        Next

        Return result
    End Function

    ''' <summary>
    ''' 照合を追加する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AddCollationValue() Implements ICollationTarget.AddCollationValue
        'Do nothing
    End Sub

    ''' <summary>
    ''' 照合を削除する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveCollationValue(rowIndex As Integer) Implements ICollationTarget.RemoveCollationValue
        '一致判定対象データが取得できていない場合、処理を行わない。
        If IsNothing(_filteredData) Then
            Return
        End If

        '指定インデックス番号が有効でない場合、削除を行わない。
        If _filteredData.Count <= rowIndex Then
            Return
        End If

        '指定行数のデータを削除する。
        _filteredData.RemoveAt(rowIndex)

        ' False keeps the shortened _filteredData, since re-filtering would bring the removed row
        ' back; the row numbers count again from 1 after the removal.
        UpdateData(False)
    End Sub

    ''' <summary>
    ''' 照合情報をクリアする
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearCollationValue() Implements ICollationTarget.ClearCollationValue
        'Do nothing
    End Sub

    Public Function GetCollationInputControl(index As Integer) As Control Implements ICollationTarget.GetCollationInputControl
        Return Me
    End Function

#End Region

#Region "検索結果表示処理"
    ''' <summary>
    ''' 検索結果を設定する
    ''' </summary>
    ''' <param name="searchResult">検索結果</param>
    ''' <param name="columnIndex">指定列インデックス(0開始)</param>
    Public Sub SetSearchResult(searchResult As DataTable, columnIndex As Integer) Implements ISearchViewDisplayControl.SetSearchResult
        ' Writes a one-column result into column columnIndex of the in-memory table, leaving its
        ' other columns and any rows past the result in place, so several searches can fill
        ' different columns. Example: columnIndex 2 on a new table adds three columns and one row
        ' per result row.
        If IsNothing(_originalDataSource) Then
            _originalDataSource = New DataTable
        End If

        If IsNothing(searchResult) Then
            ' Nothing clears all rows but keeps the columns added by earlier results.
            _originalDataSource.Clear()
        Else
            If Not searchResult.Columns.Count = 1 Then
                ' A result with other than one column is ignored, and the display is not touched.
                Exit Sub
            End If

            While _originalDataSource.Columns.Count <= columnIndex
                _originalDataSource.Columns.Add()
            End While

            ' The destination column takes the result column's type.
            _originalDataSource.Columns(columnIndex).DataType = searchResult.Columns(0).DataType

            '行数が足りない場合、行を追加する。
            If _originalDataSource.Rows.Count < searchResult.Rows.Count Then
                Dim addRowCount As Integer = searchResult.Rows.Count - _originalDataSource.Rows.Count

                For i = 0 To addRowCount - 1
                    _originalDataSource.Rows.Add()
                Next
            End If

            '検索結果を設定する
            For rowIndex = 0 To searchResult.Rows.Count - 1
                Dim destRow As DataRow = _originalDataSource.Rows(rowIndex)

                destRow(columnIndex) = searchResult.Rows(rowIndex)(0)
            Next
        End If

        '検索結果を表示中に設定
        _isSearchResult = True

        '再描画も行う
        UpdateData()
    End Sub
#End Region

#Region "マスターデータ表示処理"
    Public Sub UpdateMasterData() Implements IMasterDataOwnerControl.UpdateMasterData
        '検索結果表示中の場合は、マスター更新を無視する。
        If Not _isSearchResult AndAlso Not _isDisplayLog Then
            ' Only a master-table display that is not showing search results is reloaded.
            Reset()
        End If
    End Sub

    Public Sub UpdateLogData()
        ' Log refreshes reload only log displays that are not showing search results and are not
        ' used as part of another control.
        If Not _isSearchResult AndAlso _isDisplayLog AndAlso Not _isPartOfControl Then
            Reset()
        End If

    End Sub

#Region "IMasterDataOwnerControl実装"

    ''' <summary>
    ''' マスターテーブルをクローズする
    ''' </summary>
    Public Sub CloseMasterData() Implements IMasterDataOwnerControl.CloseMasterData
        ' Builds the same path as Reset from StorageDestination and DatabaseFileName and asks
        ' DbAccess to close that file.
        Dim dirName As String = PathUtility.StorageTypeToWindowsPath(StorageDestination)
        Dim dbPath As String = PathUtility.Combine(dirName, DatabaseFileName)

        DbAccess.Close(dbPath)
    End Sub

#End Region
#End Region

#Region "キー入力"
#Region "モード操作処理"
    ' モード変更処理
    Public Sub ChangeMode(ByVal nextMode As App.Enums.KeyOperationType)
        ' KeyOperationType belongs to the base grid; the focus frame is redrawn at once so it
        ' matches the new mode.
        KeyOperationType = nextMode
        DrawFocusFrame()
    End Sub

    ' TAB遷移処理時のキー処理
    Private Sub TabtransitionModeKeyAction(ByVal e As KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Enter
                ' In tab-transition mode Enter only enters edit mode, and other keys are left to
                ' the grid.
                ChangeMode(App.Enums.KeyOperationType.EditMode)
        End Select
    End Sub

    ' 編集処理時のキー処理
    Private Sub EditModeKeyAction(ByVal e As KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Enter
                ' The key is marked handled and the mode returns to tab transition before
                ' DataInput is raised, so handlers see the control out of edit mode; a focus
                ' transition is requested only when the input was accepted.
                e.Handled = True
                ChangeMode(App.Enums.KeyOperationType.TabTransition)
                If EnterData() Then
                    ExecuteIrregularFocusTransition()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Pages the vertical bar by LargeChange and sets the current row to the new position. Example:
    ''' LargeChange 5, Value 10, 18 rows, forward: 15 is tried first, and since 18 &lt;= 15 + 5 it
    ''' becomes 18 - 5 = 13. Paging backward from 3 gives -2, which is clamped to 0.
    ''' </summary>
    Private Sub VScrollPage(direction As Boolean)
        Dim firstScrollBar As VScrollBar
        ' The desktop grid hands out its scroll bar; the device's private field "m_sbVert" is not there.
        firstScrollBar = DirectCast(Me.VertScrollBar, VScrollBar)

        If Not firstScrollBar.Visible Then : Exit Sub : End If

        ' Row count of the bound display table, which holds at most MaxDataCount rows.
        Dim maxCount As Integer = CType(DataSource, Data.DataTable).Rows.Count
        Dim amount As Integer = firstScrollBar.LargeChange * _
                   If(direction, 1, -1)

        Dim position As Integer = firstScrollBar.Value + amount
        If position < 0 Then
            position = 0
        ElseIf maxCount <= position + amount Then
            position = maxCount - amount
            If position < 0 Then
                position = 0
            End If
        End If

        firstScrollBar.Value = position

        ' The current row is set to the same index as the new scroll position.
        CurrentRowIndex = position
    End Sub

    Private Sub HScrollPosition(direction As Boolean)
        Dim firstScrollBar As HScrollBar
        ' Unlike VScrollPage, this moves only the bar and leaves the current row unchanged.
        firstScrollBar = DirectCast(Me.HorizScrollBar, HScrollBar)

        If Not firstScrollBar.Visible Then : Exit Sub : End If

        ' Moves one SmallChange left or right from the current value, held within the bar's
        ' Minimum and Maximum.
        Dim position As Integer = firstScrollBar.Value + _
                   firstScrollBar.SmallChange * If(direction, 1, -1)
        If position < firstScrollBar.Minimum Then
            position = firstScrollBar.Minimum
        ElseIf firstScrollBar.Maximum < position Then
            position = firstScrollBar.Maximum
        End If

        firstScrollBar.Value = position
    End Sub

#End Region

    ''' <summary>
    ''' The frame is shown only in tab-transition mode while the grid has focus; edit mode hides it
    ''' in every case.
    ''' </summary>
    Private Sub DrawFocusFrame()
        If KeyOperationType = App.Enums.KeyOperationType.EditMode Then
            FocusFrameUtility.HideFocusFrame(Me)
        Else
            If Me.Focused() Then
                FocusFrameUtility.ShowFocusFrame(Me)
            Else
                FocusFrameUtility.HideFocusFrame(Me)
            End If
        End If
    End Sub
#End Region

#Region "コントロールイベント"
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit

    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit

    End Sub

#Region "キーダウンイベント"
    Public Sub BaseDataGrid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Any mode other than TabTransition is handled as edit mode.
        If Me.KeyOperationType = App.Enums.KeyOperationType.TabTransition Then
            TabtransitionModeKeyAction(e)
        Else
            EditModeKeyAction(e)
        End If
    End Sub
#End Region
#Region "フォーカス割当イベント"
    Private Sub BaseDataGrid_GotFocus(sender As Object, e As System.EventArgs) Handles Me.GotFocus
        ' The previous DisableMessage value is saved and restored in Finally, so messages stay
        ' suppressed only while this handler runs, even if a step throws.
        Dim oldDisableMessage As Boolean = MessageUtility.DisableMessage

        Try
            'ミニモニタメッセージを出さない
            MessageUtility.DisableMessage = True

            ' btScanDisable is called on each focus gain.
            Bt.ScanLib.Control.btScanDisable()

            'タブモードへ
            Me.ChangeMode(App.Enums.KeyOperationType.TabTransition)
        Finally
            DrawFocusFrame()
            MessageUtility.DisableMessage = oldDisableMessage
        End Try
    End Sub
#End Region
#Region "フォーカスロストイベント"
    Private Sub BaseDataGrid_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        Dim oldDisableMessage As Boolean = MessageUtility.DisableMessage

        Try
            'ミニモニタメッセージを出さない
            MessageUtility.DisableMessage = True
            ' Leaving the control ends edit mode, so the next focus starts in tab-transition mode.
            ChangeMode(App.Enums.KeyOperationType.TabTransition)
        Finally
            DrawFocusFrame()
            MessageUtility.DisableMessage = oldDisableMessage
        End Try
    End Sub

    ''' <summary>
    ''' 不規則フォーカス遷移操作処理
    ''' </summary>
    Public Sub BaseDataGrid_OnFocusTransition(e As KeyEventArgs) Handles Me.FocusTransition
        ' Up and Down move to the previous or next control and mark the key handled; other keys
        ' pass through.
        Select Case e.KeyCode
            Case Keys.Up
                e.Handled = True
                FocusTransitionUtility.MovePreviousControl(Me)
            Case Keys.Down
                e.Handled = True
                FocusTransitionUtility.MoveNextControl(Me)
        End Select
    End Sub

#End Region
#Region "スクロールイベント"
    ''' <summary>
    ''' Left and Right page backward and forward through the rows; when no DataSource is bound,
    ''' nothing happens.
    ''' </summary>
    Public Sub BaseDataGrid_OnVScroll(e As KeyEventArgs) Handles Me.VScroll
        Select Case e.KeyCode
            Case Keys.Left
                If IsNothing(Me.DataSource) Then
                    '未定義
                Else
                    VScrollPage(False)
                End If
            Case Keys.Right
                If IsNothing(Me.DataSource) Then
                    '未定義
                Else
                    VScrollPage(True)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Left and Right move the horizontal bar one SmallChange step when data is bound.
    ''' </summary>
    Public Sub BaseDataGrid_OnHScroll(e As KeyEventArgs) Handles Me.HScroll
        Select Case e.KeyCode
            Case Keys.Left
                If IsNothing(Me.DataSource) Then
                    '未定義
                Else
                    HScrollPosition(False)
                End If
            Case Keys.Right
                If IsNothing(Me.DataSource) Then
                    '未定義
                Else
                    HScrollPosition(True)
                End If
        End Select
    End Sub
#End Region
#End Region
    ''' <summary>
    ''' Runs on any event from the three filter controls. The new values are compared ordinally with
    ''' _currentFilterStringList; only lists of equal length are compared item by item, and when no
    ''' difference is found the method returns without refreshing.
    ''' </summary>
    Private Sub UpdateFilter(sender As Object, e As EventArgs)
        Dim filterStringList As List(Of String) = MakeFilterStringList()

        If _currentFilterStringList Is Nothing Then
            Return
        End If

        '前回と比較して、差があれば再生成を行う
        Dim moreDifferenceFlg As Boolean = False
        If filterStringList.Count = _currentFilterStringList.Count Then
            For i = 0 To filterStringList.Count - 1
                If _
                    Not filterStringList(i).Equals(_currentFilterStringList(i), _
                                                   StringComparison.Ordinal) Then
                    moreDifferenceFlg = True
                    Exit For
                End If
            Next
        End If

        If Not moreDifferenceFlg Then
            Exit Sub
        End If

        ' Stored before refreshing so the next event compares against these values.
        _currentFilterStringList = filterStringList
        '再描画も行う

        If _isSearchResult Then
            ' Search results are re-filtered in memory; otherwise Reset queries the database again
            ' with the new values.
            UpdateData()
        Else
            Reset()
        End If
    End Sub

#Region "カレントセル変更処理"
    Private Sub BaseDataGrid_OnPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' -1 means there is no current row, so there is nothing to select.
        If CurrentRowIndex = -1 Then
            Exit Sub
        End If

        ' Each paint highlights the current row with Select.
        Me.Select(CurrentCell.RowNumber)
    End Sub

    Private Sub BaseDataGrid_OnCurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CurrentCellChanged
        ' Repainting after a cell change lets OnPaint select the new row and lets the column
        ' styles recolour it.
        Me.Invalidate()
    End Sub
#End Region

    ''' <summary>
    ''' Column style that picks cell colours per row: the parent's current row is white on blue,
    ''' then rows in the grayout list are light gray on gray, then the pattern's data colours from
    ''' TerminalSetting; an unknown pattern falls back to the brushes the grid passes in.
    ''' </summary>
    Private Class AlternatingColorDataGridTextBoxColumn
        Inherits DataGridTextBoxColumn

        Private Shared ReadOnly SELECTED_CELL_FORE_COLOR As Color = Color.White
        Private Shared ReadOnly SELECTED_CELL_BACK_COLOR As Color = Color.Blue
        Private Shared ReadOnly GRAY_OUT_FORE_COLOR As Color = Color.LightGray
        Private Shared ReadOnly GRAY_OUT_BACK_COLOR As Color = Color.Gray

        Private ReadOnly _backColorPattern As App.Enums.GridBoxCellBackColor
        Private ReadOnly _parent As DataGrid = Nothing
        Private ReadOnly _grayoutRowList As List(Of Integer)

        Public Sub New(parent As DataGrid, backColorPattern As App.Enums.GridBoxCellBackColor, grayoutRowList As List(Of Integer))
            ' The parent grid supplies the current row at paint time; the grayout list is held by
            ' reference, so rows added to that same list appear on the next paint.
            _parent = parent
            _backColorPattern = backColorPattern
            _grayoutRowList = grayoutRowList
        End Sub

        ''' <summary>
        ''' The device's grid has no cell editor. The desktop column would put a text box in the
        ''' current cell and move the focus into it.
        ''' </summary>
        Protected Overrides Sub Edit(source As CurrencyManager, rowNum As Integer, bounds As Rectangle, [readOnly] As Boolean, displayText As String, cellIsVisible As Boolean)
        End Sub

        Protected Overrides Sub Paint(g As Drawing.Graphics, bounds As Drawing.Rectangle, _
                                      source As CurrencyManager, rowNum As Integer, _
                                      backBrush As Drawing.Brush, foreBrush As Drawing.Brush, _
                                      alignToRight As Boolean)

            Dim fontForeColor As Brush = Nothing
            Dim fontBackColor As Brush = Nothing

            Try

                ' rowNum is the display row index, which is also the index the grayout list holds.
                If _parent.CurrentCell.RowNumber = rowNum Then
                    '選択行のセルの文字色と背景色の設定
                    fontForeColor = New SolidBrush(SELECTED_CELL_FORE_COLOR)
                    fontBackColor = New SolidBrush(SELECTED_CELL_BACK_COLOR)
                ElseIf Not IsNothing(_grayoutRowList) AndAlso _grayoutRowList.Contains(rowNum) Then
                    'グレーアウトの文字色と背景色の設定
                    fontForeColor = New SolidBrush(GRAY_OUT_FORE_COLOR)
                    fontBackColor = New SolidBrush(GRAY_OUT_BACK_COLOR)
                Else
                    '選択されていない行のセルの文字色と背景色の設定
                    Select Case _backColorPattern
                        Case App.Enums.GridBoxCellBackColor.LightGray
                            fontForeColor = New SolidBrush(TerminalSetting.FORE_COLOR_GRID_BOX_DATA_LIGHT_GRAY)
                            fontBackColor = New SolidBrush(TerminalSetting.BACK_COLOR_GRID_BOX_DATA_LIGHT_GRAY)
                        Case App.Enums.GridBoxCellBackColor.Blue
                            fontForeColor = New SolidBrush(TerminalSetting.FORE_COLOR_GRID_BOX_DATA_BLUE)
                            fontBackColor = New SolidBrush(TerminalSetting.BACK_COLOR_GRID_BOX_DATA_BLUE)
                        Case App.Enums.GridBoxCellBackColor.Red
                            fontForeColor = New SolidBrush(TerminalSetting.FORE_COLOR_GRID_BOX_DATA_RED)
                            fontBackColor = New SolidBrush(TerminalSetting.BACK_COLOR_GRID_BOX_DATA_RED)
                        Case App.Enums.GridBoxCellBackColor.Green
                            fontForeColor = New SolidBrush(TerminalSetting.FORE_COLOR_GRID_BOX_DATA_GREEN)
                            fontBackColor = New SolidBrush(TerminalSetting.BACK_COLOR_GRID_BOX_DATA_GREEN)
                        Case App.Enums.GridBoxCellBackColor.Orange
                            fontForeColor = New SolidBrush(TerminalSetting.FORE_COLOR_GRID_BOX_DATA_ORANGE)
                            fontBackColor = New SolidBrush(TerminalSetting.BACK_COLOR_GRID_BOX_DATA_ORANGE)
                        Case App.Enums.GridBoxCellBackColor.DarkGray
                            fontForeColor = New SolidBrush(TerminalSetting.FORE_COLOR_GRID_BOX_DATA_DARK_GRAY)
                            fontBackColor = New SolidBrush(TerminalSetting.BACK_COLOR_GRID_BOX_DATA_DARK_GRAY)
                    End Select
                End If

                '文字色と背景色の設定が変更されていれば再描画
                If Not IsNothing(fontForeColor) AndAlso Not IsNothing(fontBackColor) Then
                    MyBase.Paint(g, bounds, source, rowNum, fontBackColor, fontForeColor, alignToRight)
                Else
                    MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
                End If
            Finally
                ' Brushes are created for each cell paint and disposed here, whether or not
                ' painting throws.
                If Not IsNothing(fontForeColor) Then
                    fontForeColor.Dispose()
                End If
                If Not IsNothing(fontBackColor) Then
                    fontBackColor.Dispose()
                End If
            End Try
        End Sub
    End Class
End Class
