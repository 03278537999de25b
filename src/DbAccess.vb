Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Every member is Shared, so the connection list and the value buffer are process-wide state used
''' by all callers. Callers learn of failure by checking ErrorManager or by getting back
''' ERROR_DBINDEX, zero or an empty result, not by catching exceptions.
''' </summary>
Public Class DbAccess

    '文字列サイズの上限(8KB)
    Private Const MAX_VALUE_STRING_LENGTH As UInteger = 8192UI

    ''' <summary>
    ''' Compared against declared column types after lowercasing, so only a declared type of exactly
    ''' text, integer or real, in any letter case, is recognised; a column declared INT or
    ''' VARCHAR(10) falls into the default branches of CheckTypeOfValue and
    ''' GetTypeFromSqliteDataType.
    ''' </summary>
    Public Const SQLITE_DATA_TYPE_TEXT As String = "text"
    Public Const SQLITE_DATA_TYPE_INTEGER As String = "integer"
    Public Const SQLITE_DATA_TYPE_REAL As String = "real"
    ''' <summary>
    ''' Added to every field dictionary as an integer column, written unquoted in select lists, and
    ''' always used as the last ORDER BY key in SelectValues.
    ''' </summary>
    Public Const ROWID_FIELD_NAME As String = "ROWID"

    ''' <summary>エラーコード(データベースオープン失敗)</summary>
    Public Const ERROR_DBINDEX As Integer = -1

    ''' <summary>
    ''' The same character is named in each LIKE ... ESCAPE clause and is put in front of wildcards
    ''' by CreateLikeConditionValue, so both uses must stay in step.
    ''' </summary>
    Private Const ESCAPE_CHAR As String = "\"
    ''' <summary>
    ''' The two LIKE wildcards; each occurrence in a search value gets ESCAPE_CHAR in front so that
    ''' it matches itself literally instead of acting as a wildcard.
    ''' </summary>
    Private Shared ReadOnly ESCAPE_WILDCARD_CHARS As New List(Of String)(
        New String() {"_",
                      "%"})

    ''' <summary>接続中のデータベースリスト</summary>
    Private Shared ReadOnly CachedConnections As New List(Of DbConnectionItem)

    ' : 文字列バッファ
    Private Shared _value As NativeAllocMemory = New NativeAllocMemory(16386) ' : Nullターミネイトの2byteを追加


    '#Region "NativeAllocMemory"

    Private Class NativeAllocMemory

        ''' <summary>
        ''' Address of the unmanaged block; CmdGetValue passes it to the native reader on every
        ''' call, so all column reads share this one block.
        ''' </summary>
        Private ReadOnly _buffer As IntPtr
        Public ReadOnly Property Buffer() As IntPtr
            Get
                Return _buffer
            End Get

        End Property

        ''' <summary>
        ''' Allocates bufferSize bytes with Marshal.AllocCoTaskMem, which leaves the contents
        ''' uninitialised and throws OutOfMemoryException when the allocation fails.
        ''' </summary>
        Public Sub New(ByVal bufferSize As Integer)
            _buffer = Marshal.AllocCoTaskMem(bufferSize)
        End Sub

    End Class

    '#End Region

    '#Region "DbConnectionItem"

    Private Class DbConnectionItem

        Private ReadOnly _databaseName As String
        ''' <summary>
        ''' Sub database path exactly as given to Open, before drive-number conversion; empty or
        ''' Nothing when no file was attached. CloseCollisionDatabase and
        ''' FindDatabaseConnectionWithSubDb compare against this raw text.
        ''' </summary>
        Private ReadOnly _subDatabaseName As String
        ''' <summary>
        ''' Handle returned by btSQLiteOpen; every native call in this class takes it, and Open
        ''' returns it to callers.
        ''' </summary>
        Private ReadOnly _dbIndex As Integer

        Public ReadOnly Property DatabaseName() As String
            Get
                Return _databaseName
            End Get

        End Property

        Public ReadOnly Property SubDatabaseName() As String
            Get
                Return _subDatabaseName
            End Get

        End Property

        Public ReadOnly Property DbIndex() As Integer
            Get
                Return _dbIndex
            End Get

        End Property

        ''' <summary>
        ''' Counts the database files this entry holds open: 1 for the main file alone, 2 when a sub
        ''' database was attached. Open sums these values to keep the total under the connection
        ''' limit.
        ''' </summary>
        Public ReadOnly Property OpenNum() As Integer
            Get
                If String.IsNullOrEmpty(_subDatabaseName) Then
                    Return 1
                Else
                    Return 2
                End If
            End Get

        End Property

        ''' <summary>
        ''' Stores the three values unchanged; the entry is immutable, so changing the attached
        ''' database means closing this entry and opening a new one.
        ''' </summary>
        Public Sub New(ByVal databaseName As String, ByVal subDatabaseName As String, ByVal dbIndex As Integer)
            _databaseName = databaseName
            _subDatabaseName = subDatabaseName
            _dbIndex = dbIndex
        End Sub

    End Class

    '#End Region

    Public Shared Function Open(ByVal dbName As String, Optional ByVal subDbName As String = "", Optional ByVal subDbAlias As String = "") As Integer

        ' Order matters: collisions are closed first so the lookup below cannot return an entry
        ' whose attached file conflicts with this request, and old entries are evicted before the
        ' new file is opened so the limit counts the files that will actually be open together.
        Try
            ' : 念のため、指定されたデータベースのデーターベースが既に開かれていたら閉じる
            CloseCollisionDatabase(dbName, subDbName)


            ' : 指定されたデータベースを既に開けていたら、データベースのインデックスを返す
            Dim cachedConnection As DbConnectionItem
            ' Lookup is by main file name only. When subDbName is empty, an existing entry for
            ' dbName is returned even if it has a sub database attached, because
            ' CloseCollisionDatabase leaves such an entry open.
            cachedConnection = FindDatabaseConnection(dbName)
            If Not IsNothing(cachedConnection) Then
                Return cachedConnection.DbIndex
            End If

            ' : 開いているデータベースの数をカウント
            Dim dbCount As Integer
            ' Sums OpenNum over all cached entries, so an entry with an attached file counts
            ' twice.
            dbCount = CachedConnections.Aggregate(0, Function(current, chache) current + chache.OpenNum)

            '#Region "データベース接続数を服す"

            ' : 登録数を取得
            Dim openNumNew As Integer
            If String.IsNullOrEmpty(subDbName) Then
                openNumNew = 1
            Else
                openNumNew = 2
            End If

            Dim CloseNum As Integer
            ' Worked example with a limit of 4: entries holding 1 and 2 files give dbCount 3;
            ' opening a file with a sub database adds 2, so CloseNum = 3 + 2 - 4 = 1 and the
            ' single oldest entry is closed.
            CloseNum = dbCount + openNumNew - TerminalSetting.MAX_CACHED_CONNECTION

            ' : 初期化処理
            If 0 < CloseNum Then
                ' CachedConnections(0) is the oldest entry because Open appends at the end and
                ' Close removes only the entry it closed, so each pass closes the next oldest.
                For i As Integer = 0 To CloseNum - 1
                    ' : 古いデータベースを閉じる
                    Call Close(CachedConnections(0).DatabaseName)
                Next
            End If

            '#End Region


            ' : 新しいデータベースを開く
            Dim dbIndex As Integer = Bt.FileLib.SQLite.btSQLiteOpen(New StringBuilder(dbName))
            ' A negative handle from btSQLiteOpen is reported and mapped to ERROR_DBINDEX; nothing
            ' has been added to the list at this point.
            If dbIndex < 0 Then
                ErrorManager.SetError("データベースのオープンに失敗しました。")
                Return ERROR_DBINDEX
            End If

            ' The sub database is attached under subDbAlias so statements can reach its tables as
            ' alias.table. If ATTACH fails, the freshly opened handle is closed before the
            ' exception is rethrown, so the connection is neither left open nor cached; the outer
            ' Catch then reports the error and ERROR_DBINDEX is returned.
            If Not String.IsNullOrEmpty(subDbName) Then
                Try
                    ' : サブデータベースを追加
                    Dim newSubDbName As String
                    ' Converted with PathUtility only for the ATTACH statement; the cached entry
                    ' keeps the unconverted path for later comparisons.
                    newSubDbName = PathUtility.ConvertWindowsPathToDriveNo(subDbName)
                    ' : sqlでデータベースを追加
                    ExecuteSql(dbIndex, "ATTACH " & EncloseDoubleQuotations(newSubDbName) & " AS " & EncloseDoubleQuotations(subDbAlias))
                Catch ex As Exception
                    ' : 追加に失敗したらデータベースを閉じる
                    Bt.FileLib.SQLite.btSQLiteClose(dbIndex)
                    ' : 例外を投げなおす
                    Throw
                End Try
            End If

            ' : トランザクション
            ExecuteSql(dbIndex, "begin;")

            ' : 再利用するデータベースの情報を登録
            CachedConnections.Add(New DbConnectionItem(dbName, subDbName, dbIndex))

            ' A handle returned from here is inside a transaction started with begin; its changes
            ' are written to the file when Close issues commit, or when DropTable commits before
            ' vacuuming.
            Return dbIndex

        Catch dbAccessEx As DbAccessException
            ' Both catch branches fall through to return ERROR_DBINDEX; the exception's error code
            ' only becomes part of the message.
            ErrorManager.SetError("データベースのオープンに失敗しました。(" & dbAccessEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ErrorManager.SetError("データベースのオープンに失敗しました。")
        End Try

        Return ERROR_DBINDEX

    End Function

    ''' <summary>
    ''' Accepts either a main file name or an attached sub database name; a sub name closes the
    ''' whole connection that attached it. Unknown names are ignored. A failed commit is swallowed
    ''' so the native handle is still closed and the entry still removed from the list.
    ''' </summary>
    Public Shared Sub Close(ByVal dbName As String)

        Dim connection As DbConnectionItem
        ' Main names are searched before sub names, so a file that is a main database in one entry
        ' and attached in another resolves to its own entry.
        connection = FindDatabaseConnectionWithSubDb(dbName)

        If IsNothing(connection) Then
            Return
        End If

        Try
            ' Ends the transaction that Open or DropTable began on this handle.
            ExecuteSql(connection.DbIndex, "commit;")
        Catch dbEx As DbAccessException
            ' : データベース操作中にエラーが発生している可能性があるため
            '   無視する
        Catch ex As Exception
            ' : データベース操作中にエラーが発生している可能性があるため
            '   無視する
        End Try

        ' : クローズ
        Bt.FileLib.SQLite.btSQLiteClose(connection.DbIndex)

        ' : 管理リストから削除
        RemoveDatabaseConnection(connection.DatabaseName)

        ' 解放
        GC.Collect()
        ' Runs a full collection and blocks until pending finalizers finish after every close, so
        ' each Close, including those made in a loop by CloseAll or by Open's eviction, pays this
        ' cost.
        GC.WaitForPendingFinalizers()

    End Sub

    ''' <summary>
    ''' Repeatedly closes the oldest entry until the list is empty. Close removes the entry even
    ''' when its commit fails, so the loop advances; an exception from any other step stops the
    ''' loop, is reported through ErrorManager, and leaves the remaining entries open.
    ''' </summary>
    Public Shared Sub CloseAll()
        Try
            Do
                If CachedConnections.Count = 0 Then
                    ' : ループ終了
                    Exit Do
                End If

                Call Close(CachedConnections(0).DatabaseName)
            Loop
        Catch dbaEx As DbAccessException
            ' : [DB17]
            ErrorManager.SetError("データベースのクローズに失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB17]
            ErrorManager.SetError("データベースのクローズに失敗しました。")
        End Try
    End Sub

    ''' <summary>
    ''' Closes cached connections whose files would clash with opening dbName plus subDbName. Worked
    ''' example with a cached entry A attaching S: opening S alone closes A (S is attached there),
    ''' opening A with T closes A (same main, different sub), opening B with S closes A (S already
    ''' attached elsewhere), and opening X with A closes A (A is open as a main file).
    ''' </summary>
    Private Shared Sub CloseCollisionDatabase(ByVal dbName As String, ByVal subDbName As String)
        ' Iterates from the end because Close removes the entry at i; walking backwards keeps the
        ' indices still to be visited valid.
        For i As Integer = CachedConnections.Count - 1 To 0 Step -1
            If CachedConnections(i).SubDatabaseName = dbName Then
                Close(CachedConnections(i).DatabaseName)
            ElseIf Not String.IsNullOrEmpty(subDbName) Then
                ' : 指定のデータベースがサブデータベースのとき
                ' : 指定のデータベースとデータベース名、サブデータベース名が一緒だったら閉じる
                If CachedConnections(i).DatabaseName = dbName AndAlso CachedConnections(i).SubDatabaseName <> subDbName Then
                    ' Same main file with a different attached file is closed so Open can reattach
                    ' the requested sub database; an identical pair is left open and reused.
                    Close(CachedConnections(i).DatabaseName)
                ElseIf CachedConnections(i).DatabaseName = subDbName Then
                    ' The requested sub file is already open as a main database in another entry.
                    Close(CachedConnections(i).DatabaseName)
                ElseIf CachedConnections(i).DatabaseName <> dbName AndAlso CachedConnections(i).SubDatabaseName = subDbName Then
                    ' Another main file already has the requested sub file attached.
                    Close(CachedConnections(i).DatabaseName)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the entry whose main file name equals dbName, or Nothing; attached file names are
    ''' not searched.
    ''' </summary>
    Private Shared Function FindDatabaseConnection(ByVal dbName As String) As DbConnectionItem
        For i As Integer = 0 To CachedConnections.Count - 1
            If CachedConnections(i).DatabaseName = dbName Then
                Return CachedConnections(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same search as FindDatabaseConnection, but when no main name matches it falls back to the
    ''' first entry whose attached file has that name.
    ''' </summary>
    Private Shared Function FindDatabaseConnectionWithSubDb(ByVal dbName As String) As DbConnectionItem


        For i As Integer = 0 To CachedConnections.Count - 1
            If CachedConnections(i).DatabaseName = dbName Then
                Return CachedConnections(i)
            End If
        Next
        For i As Integer = 0 To CachedConnections.Count - 1
            If CachedConnections(i).SubDatabaseName = dbName Then
                Return CachedConnections(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes only the first entry whose main name matches; main names are unique in the list
    ''' because Open returns the cached entry instead of adding a second one.
    ''' </summary>
    Private Shared Sub RemoveDatabaseConnection(ByVal dbName As String)
        Dim listIndex As Integer = -1
        For i As Integer = 0 To CachedConnections.Count - 1
            If CachedConnections(i).DatabaseName = dbName Then
                listIndex = i
                Exit For
            End If
        Next
        If listIndex <> -1 Then
            CachedConnections.RemoveAt(listIndex)
        End If
    End Sub

#Region " データベース操作 "

    ' : 指定した文字列をダブルクォーテーションで囲む
    Public Shared Function EncloseDoubleQuotations(ByVal targetValue As String) As String
        ' Doubles every embedded double quote and wraps the result, so an identifier such as
        ' my"col becomes "my""col" and cannot end the quoted name early. Used for table, column,
        ' index and alias names. A Nothing argument throws NullReferenceException from Replace.
        Dim enclosedValue As String = targetValue

        ' : [DB13]
        enclosedValue = enclosedValue.Replace("""", """""")

        Return """" & enclosedValue & """"
    End Function

    ''' <summary>
    ''' Returns without reporting anything when the table already exists. Each pair becomes a quoted
    ''' name followed by its type text exactly as given; for example id integer and name TEXT build
    ''' CREATE TABLE "t" ("id" integer, "name" TEXT), with the type written into the SQL unquoted.
    ''' </summary>
    Public Shared Sub CreateTable(ByVal dbName As String, ByVal tableName As String, ByVal fieldTypePairs As IEnumerable(Of FieldTypePair))

        '#Region "テーブルが存在するか？"

        ' : [DB1]
        If HasTable(dbName, tableName) Then
            ' : 既にテーブルが存在する
            Return
        End If

        '#End Region


        Try

            '#Region "CreateTable文作成"

            Dim sqlFields As String = "("
            Dim isFirstField As Boolean = True

            ' Count and ElementAtOrDefault are LINQ calls on an IEnumerable, so a lazily produced
            ' sequence is enumerated again for each index.
            For i As Integer = 0 To fieldTypePairs.Count - 1

                If Not isFirstField Then
                    sqlFields = sqlFields & ", "
                Else
                    isFirstField = False
                End If

                ' : [DB2]
                sqlFields = sqlFields & EncloseDoubleQuotations(fieldTypePairs.ElementAtOrDefault(i).Field)
                sqlFields = sqlFields & " " & fieldTypePairs.ElementAtOrDefault(i).Type

            Next

            sqlFields = sqlFields & ")"

            '#End Region


            Dim dbIndex As Integer
            ' HasTable has already opened and cached this file through SelectCount, so this
            ' normally returns that cached handle.
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return
            End If

            Dim sql As String = String.Format("CREATE TABLE {0} {1}", EncloseDoubleQuotations(tableName), sqlFields)

            ExecuteSql(dbIndex, sql)

        Catch dbaEx As DbAccessException
            ' : [DB16]
            ErrorManager.SetError("データベースの作成に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB16]
            ErrorManager.SetError("データベースの作成に失敗しました。")
        End Try

    End Sub

    ' : インデックス
    Public Shared Sub CreateIndex(ByVal dbName As String, ByVal tableName As String, ByVal indexName As String, ByVal fields As List(Of String))

        '#Region "テーブルが存在するか？"


        If Not HasTable(dbName, tableName) Then

            ' : 存在しない
            Return
        End If


        '#End Region


        Try

            '#Region "CreateIndex文作成"

            Dim sqlFields As String = ""
            ' Unlike CreateTable, this runs only when the table exists, and it does not check for
            ' an existing index of the same name; SQLite rejects such a CREATE INDEX and the
            ' failure is reported through ErrorManager.
            Dim isFirstField As Boolean = True

            For i As Integer = 0 To fields.Count - 1

                If Not isFirstField Then
                    sqlFields = sqlFields & ", "
                Else
                    isFirstField = False
                End If

                ' : [DB2]
                sqlFields = sqlFields & EncloseDoubleQuotations(fields(i))


            Next

            '#End Region


            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return
            End If

            ' For index ix on fields a and b of table t this builds CREATE INDEX "ix" ON "t"("a",
            ' "b").
            Dim sql As String = String.Format("CREATE INDEX {0} ON {1}({2})", EncloseDoubleQuotations(indexName), EncloseDoubleQuotations(tableName), sqlFields)

            ExecuteSql(dbIndex, sql)

        Catch dbaEx As DbAccessException
            ' : [DB16]
            ErrorManager.SetError("データベースの作成に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB16]
            ErrorManager.SetError("データベースの作成に失敗しました。")
        End Try

    End Sub

    ' : Droptable
    Public Shared Sub DropTable(ByVal dbName As String, ByVal tableName As String)
        '#Region "テーブルが存在するか？"

        ' : [DB1]
        If Not HasTable(dbName, tableName) Then
            ' : 指定のテーブルが存在n場合、処理を終了
            Return
        End If

        ' Returns without reporting anything when the table is missing. After dropping, the open
        ' transaction is committed so VACUUM can run, since SQLite refuses VACUUM inside a
        ' transaction, and begin then starts a new one so the connection is again in the state
        ' Open leaves it in.
        Try
            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return
            End If

            Dim sql As String = String.Format("DROP TABLE {0}", EncloseDoubleQuotations(tableName))

            ExecuteSql(dbIndex, sql)

            '#Region "DBファイルの内容を最適化し、セグメントファイルをつなぎ合わせ１つにする "

            ExecuteSql(dbIndex, "commit;")

            Dim cmdIndex As Integer
            Dim ret As Integer

            ' VACUUM runs through its own command object rather than ExecuteSql; the Finally below
            ' deletes that command whichever way the block is left.
            cmdIndex = CmdCreate(dbIndex)

            Try

                ret = CmdSetCommandText(dbIndex, cmdIndex, "vacuum;")

                If ret <> 0 Then
                    Return
                End If

                ret = Bt.FileLib.SQLite.btSQLiteCmdExecuteNonQuery(cmdIndex)
                If ret <> 0 Then
                    Return
                End If

            Finally
                Bt.FileLib.SQLite.btSQLiteCmdDelete(cmdIndex)
            End Try


            ExecuteSql(dbIndex, "begin;")


            '#End Region

        Catch dbaEx As DbAccessException
            ' : [DB16]
            ErrorManager.SetError("データベースの削除に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB16]
            ErrorManager.SetError("データベースの削除に失敗しました。")
        End Try

    End Sub


    ''' <summary>
    ''' Counts rows of sqlite_master whose type is table and whose name matches, so views and
    ''' indexes with that name do not count. Any error reported through ErrorManager during the
    ''' count makes the answer False, so a failed open reads as no table.
    ''' </summary>
    Public Shared Function HasTable(ByVal dbName As String, ByVal tableName As String) As Boolean

        Dim searchConditions As New List(Of FieldValuePair)

        searchConditions.Add(New FieldValuePair("type", "table"))
        searchConditions.Add(New FieldValuePair("name", tableName))

        ' Exact-match AND conditions; both sqlite_master columns used here are declared text, so
        ' both values are bound to ? placeholders.
        Dim count As Integer = SelectCount(dbName, "sqlite_master", searchConditions, False, FilteringMatchType.ExactMatch)

        If ErrorManager.GetError() <> Nothing Then
            ' : [DB2]
            Return False
        End If

        If 0 < count Then
            ' : 既にテーブルが存在する
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' (Update/Insert/Delete)
    ''' </summary>
    Public Shared Sub ExecuteUpdateTypeSql(ByVal dbName As String, ByVal targetCommand As String, Optional ByVal noChache As Boolean = False)

        ' targetCommand runs exactly as given, with no quoting and no placeholder values; noChache
        ' True sends it through a separately prepared command instead of btSQLiteExecute.
        Try
            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return
            End If

            ExecuteSql(dbIndex, targetCommand, noChache)

        Catch dbaEx As DbAccessException
            ' : [DB5]
            ErrorManager.SetError("行の更新に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB5]
            ErrorManager.SetError("行の更新に失敗しました。")
        End Try

    End Sub

    ' : Select
    Public Shared Function ExecuteQueryTypeSql(ByVal dbName As String, ByVal targetCommand As String, ByVal fieldTypePairs As List(Of FieldTypePair)) As DataTable

        ' Columns come from fieldTypePairs, not from the query, so the caller must list them in
        ' the same order and number as the query's result columns; values are stored by position.
        Dim data As New DataTable    ' : 出力するデータ

        For i As Integer = 0 To fieldTypePairs.Count - 1
            data.Columns.Add(fieldTypePairs(i).Field, GetTypeFromSqliteDataType(fieldTypePairs(i).Type))
        Next


        Try
            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return data
            End If

            Dim ret As Integer

            Dim cmdIndex As Integer
            ' The command is created before the inner Try so the Finally only deletes a command
            ' that exists; CmdCreate throws instead of returning a negative index.
            cmdIndex = CmdCreate(dbIndex)

            Try
                ret = CmdSetCommandText(dbIndex, cmdIndex, targetCommand)

                If ret <> 0 Then
                    ' :コマンドの準備に失敗
                    Return data
                End If

                ' Starts the query; rows are then pulled one at a time until btSQLiteCmdRead
                ' returns 0.
                CmdExecuteReader(cmdIndex)

                Dim valueCount As Integer
                ' The column count is read once, before the first row, and drives the inner loop
                ' for every row.
                valueCount = Bt.FileLib.SQLite.btSQLiteCmdGetValueCount(cmdIndex)

                Do While Bt.FileLib.SQLite.btSQLiteCmdRead(cmdIndex) <> 0

                    Dim row As DataRow
                    row = data.NewRow()

                    For i As Integer = 0 To valueCount - 1

                        Dim fieldValue As String
                        fieldValue = CmdGetValue(dbIndex, cmdIndex, i)

                        ' : 空文字の場合、数値型の空文字を考慮し、DBNull.Valueを設定する
                        If fieldValue = String.Empty AndAlso data.Columns(i).DataType IsNot GetType(String) Then
                            ' An empty string cannot be converted to Long or Decimal, so non-text
                            ' columns get DBNull here while text columns keep the empty string.
                            row(i) = DBNull.Value
                        Else
                            ' Non-empty values are stored as strings and the DataTable converts
                            ' them to the column type, e.g. "12" into a Long column becomes 12; a
                            ' value that does not convert throws, is reported by the generic
                            ' Catch, and the rows read before it stay in the returned table.
                            row(i) = fieldValue
                        End If
                    Next

                    data.Rows.Add(row)

                Loop


            Finally
                ' Parameters are reset before the command is deleted on every exit path, including
                ' the early Return.
                Bt.FileLib.SQLite.btSQLiteCmdResetParam(cmdIndex)
                Bt.FileLib.SQLite.btSQLiteCmdDelete(cmdIndex)
            End Try


        Catch dbaEx As DbAccessException
            ' : [DB11]
            ErrorManager.SetError("行の取得に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB11]
            ErrorManager.SetError("行の取得に失敗しました。")
        End Try

        Return data

    End Function

    ''' <summary>
    ''' Column types are read before the database is opened for the insert, and a failure there is
    ''' re-reported and nothing is written. Each field must be a column of the table, ROWID
    ''' included, and its value must pass CheckTypeOfValue; the first field that fails stops the
    ''' method before any SQL runs.
    ''' </summary>
    Public Shared Sub InsertRecord(ByVal dbName As String, ByVal tableName As String, ByVal tableFieldValuePairs As IEnumerable(Of FieldValuePair), Optional ByVal noChache As Boolean = False)

        '#Region "Sql文の作成"

        Dim fieldInfoDic As Dictionary(Of String, String)

        fieldInfoDic = GetFieldInfoDictionary(dbName, tableName)

        Dim errorMessage As String
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            ' : [DB2]
            ErrorManager.SetError(errorMessage)
            Return
        End If


        Dim sqlColumns As String = "("
        Dim sqlValues As String = "("
        Dim isFirstFieldValuePair As Boolean = True

        Dim targetFieldType As String

        '#End Region


        Try

            ' Worked example: name (text) = O'Neil and qty (integer) = 5 build ("name", "qty") and
            ' ('O''Neil', 5); an empty qty would be written as NULL.
            For Each valuePair In tableFieldValuePairs

                If Not isFirstFieldValuePair Then
                    sqlColumns = sqlColumns & ", "
                    sqlValues = sqlValues & ", "
                Else
                    isFirstFieldValuePair = False
                End If

                ' : [DB2]
                sqlColumns = sqlColumns & EncloseDoubleQuotations(valuePair.Field)

                targetFieldType = String.Empty

                If fieldInfoDic.TryGetValue(valuePair.Field, targetFieldType) Then


                    '#Region "設定値チェック(必要に応じて実施)"

                    If Not CheckTypeOfValue(valuePair.Value, targetFieldType) Then
                        ' : 指定した値とフィールドデータタイプが一致しない場合
                        ' : 不正な値を設定しようとしている
                        ErrorManager.SetError("出力データに不正なデータが含まれています。")
                        Return
                    End If

                    '#End Region

                    sqlValues = sqlValues & FormatSqlValue(targetFieldType, valuePair.Value)

                Else
                    ' : 指定したテーブル内にフィールドが存在しない
                    ErrorManager.SetError("行の追加に失敗しました。")
                    Return
                End If

            Next

            sqlColumns = sqlColumns & ")"
            sqlValues = sqlValues & ")"

            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return
            End If

            ' Values are written as literals rather than bound, so with noChache False this
            ' statement goes straight through btSQLiteExecute.
            Dim sql As String = String.Format("INSERT INTO {0} {1} VALUES {2}", EncloseDoubleQuotations(tableName), sqlColumns, sqlValues)

            ExecuteSql(dbIndex, sql, noChache)


        Catch dbaEx As DbAccessException
            ' : [DB8]
            ErrorManager.SetError("行の追加に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB8]
            ErrorManager.SetError("行の追加に失敗しました。")
        End Try

    End Sub

    ''' <summary>
    ''' Empty values always pass. Otherwise the lowercased declared type decides: text always
    ''' passes, integer and real pass when the MathUtility parse leaves no error in ErrorManager,
    ''' and any other type fails. For example "12" in a column declared INTEGER passes after
    ''' lowercasing, while any non-empty value for a column declared numeric is rejected.
    ''' </summary>
    Private Shared Function CheckTypeOfValue(ByVal fieldValue As String, ByVal fieldType As String) As Boolean
        ' : 指定した値がフィールドで設定されているデータタイプと一致しているか判別する


        ' : [DB18]
        If String.IsNullOrEmpty(fieldValue) Then
            ' : 空の場合、nullが入ることはフィールド定義で規制されているため、チェックしない
            Return True
        End If

        Dim lowerFieldType As String

        lowerFieldType = GetLowerCaseFieldType(fieldType)

        Select Case lowerFieldType
            Case SQLITE_DATA_TYPE_TEXT

                ' : テキスト型の場合は、規制がないので常に成功
                Return True

            Case SQLITE_DATA_TYPE_INTEGER

                ' The parse result is discarded; only the error state it leaves in ErrorManager
                ' decides the outcome below.
                MathUtility.ParseToInteger(fieldValue)

            Case SQLITE_DATA_TYPE_REAL
                MathUtility.ParseToDecimal(fieldValue)

            Case Else
                Return False
        End Select

        ' Reached only for integer and real, after the parse call.
        Return ErrorManager.GetError() = Nothing

    End Function

    ''' <summary>
    ''' Builds a WHERE clause joined by AND. Text values and empty values are inlined through
    ''' FormatSqlValue; any other value gets a ? placeholder and is added to conditionValues in
    ''' placeholder order. Returns Nothing when a field is not a column of the table (ROWID is
    ''' accepted). Returns an empty string when there are no pairs, and the DELETE or UPDATE built
    ''' from it then applies to every row. The pairs argument must not be Nothing.
    ''' </summary>
    Private Shared Function GetSqlCondition(ByVal dbName As String, ByVal tableName As String, ByVal conditionFieldValuePairs As IEnumerable(Of FieldValuePair), ByVal conditionValues As List(Of String)) As String

        ' Reading the field info opens the database; when that fails the dictionary holds only
        ' ROWID, so any other condition field makes this return Nothing.
        Dim fieldInfoDic As Dictionary(Of String, String)

        fieldInfoDic = GetFieldInfoDictionary(dbName, tableName)

        Dim sqlCondition As String = String.Empty

        For Each conditionPair In conditionFieldValuePairs

            If String.IsNullOrEmpty(sqlCondition) Then
                sqlCondition = sqlCondition & "WHERE "
            Else
                sqlCondition = sqlCondition & " AND "
            End If

            Dim targetFieldType As String = String.Empty

            ' Worked example: a text column name = Ann and an integer column id = 7 build WHERE
            ' "name" = 'Ann' AND "id" = ? and add 7 to conditionValues; an empty id would be
            ' inlined as "id" = NULL.
            If fieldInfoDic.TryGetValue(conditionPair.Field, targetFieldType) Then
                ' : [DB2]
                If GetLowerCaseFieldType(targetFieldType) = SQLITE_DATA_TYPE_TEXT OrElse String.IsNullOrEmpty(conditionPair.Value) Then
                    sqlCondition = sqlCondition & EncloseDoubleQuotations(conditionPair.Field) & " = " & FormatSqlValue(targetFieldType, conditionPair.Value)
                Else
                    sqlCondition = sqlCondition & EncloseDoubleQuotations(conditionPair.Field) & " = ?"
                    conditionValues.Add(conditionPair.Value)
                End If
            Else
                ' : 指定したテーブル内にフィールドが存在しない
                Return Nothing
            End If

        Next

        Return sqlCondition

    End Function

    ' : Delete
    Public Shared Sub DeleteRecord(ByVal dbName As String, ByVal tableName As String, ByVal conditionFieldValuePairs As IEnumerable(Of FieldValuePair), Optional ByVal noChache As Boolean = False)

        Try

            Dim dbIndex As Integer
            ' Opens the database before building the condition; a condition field that is not a
            ' column stops the delete with an error. Any ? values in the condition push ExecuteSql
            ' onto the no-cache path even when noChache is False.
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return
            End If

            '#Region "Sql文の作成"

            Dim sqlCondition As String
            Dim conditionValues As New List(Of String)

            sqlCondition = GetSqlCondition(dbName, tableName, conditionFieldValuePairs, conditionValues)

            If sqlCondition Is Nothing Then
                ' : [DB2]
                ErrorManager.SetError("行の削除に失敗しました。")
                Return
            End If

            ' : [DB2]
            Dim sql As String

            ' For example DELETE FROM "items" WHERE "id" = ? with the id taken from
            ' conditionValues when the statement runs.
            sql = String.Format("DELETE FROM {0} {1}", EncloseDoubleQuotations(tableName), sqlCondition)

            '#End Region

            ExecuteSql(dbIndex, sql, noChache, conditionValues)

        Catch dbaEx As DbAccessException
            ' : [DB9]
            ErrorManager.SetError("行の削除に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB9]
            ErrorManager.SetError("行の削除に失敗しました。")
        End Try

    End Sub

    ''' <summary>
    ''' New values are checked with CheckTypeOfValue and written inline through FormatSqlValue,
    ''' while condition values may go to placeholders; the first bad field ends the method before
    ''' any SQL runs. Worked example: qty (integer) = 3 where name (text) = Ann gives UPDATE "t" SET
    ''' "qty" = 3 WHERE "name" = 'Ann'.
    ''' </summary>
    Public Shared Sub UpdateValue(ByVal dbName As String, ByVal tableName As String, ByVal newValueFieldValuePairs As IEnumerable(Of FieldValuePair), ByVal conditionFieldValuePairs As IEnumerable(Of FieldValuePair), Optional ByVal noChache As Boolean = False)

        '#Region "Sql文の作成"

        Dim fieldInfoDic As Dictionary(Of String, String)

        fieldInfoDic = GetFieldInfoDictionary(dbName, tableName)

        Dim errorMessage As String
        errorMessage = ErrorManager.GetError()

        If errorMessage <> Nothing Then
            ' : [DB2]
            ErrorManager.SetError(errorMessage)
            Return
        End If

        ' : [DB2]
        Dim sqlCondition As String

        Dim sqlNewValue As String
        Dim isFirstNewValueFieldValuePair As Boolean
        Dim targetFieldType As String

        '#End Region

        Try

            Dim dbIndex As Integer
            dbIndex = Open(dbName)


            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return
            End If

            isFirstNewValueFieldValuePair = True
            sqlNewValue = String.Empty

            '#Region "SetSql文作成"

            ' : SetSql文作成
            For Each newFieldValuePair In newValueFieldValuePairs

                If Not isFirstNewValueFieldValuePair Then
                    sqlNewValue = sqlNewValue & ", "
                Else
                    isFirstNewValueFieldValuePair = False
                End If

                targetFieldType = String.Empty

                ' As in InsertRecord, ROWID is accepted here because the field dictionary always
                ' contains it.
                If fieldInfoDic.TryGetValue(newFieldValuePair.Field, targetFieldType) Then

                    '#Region "設定値チェック(必要に応じて実施)"

                    If Not CheckTypeOfValue(newFieldValuePair.Value, targetFieldType) Then
                        ' : 指定した値とフィールドデータタイプが一致しない場合
                        ' : 不正な値を設定しようとしている
                        ErrorManager.SetError("出力データに不正なデータが含まれています。")
                        Return
                    End If

                    '#End Region

                    ' : [DB2]
                    sqlNewValue = sqlNewValue & EncloseDoubleQuotations(newFieldValuePair.Field) & " = " & FormatSqlValue(targetFieldType, newFieldValuePair.Value)
                Else
                    ' : 指定したテーブル内にフィールドが存在しない
                    ErrorManager.SetError("行の更新に失敗しました。")
                    Return
                End If

            Next

            ' : 条件Sql文作成
            Dim conditionValues As New List(Of String)
            ' The SET part has no placeholders, so the first ? in the statement belongs to the
            ' condition and conditionValues binds from index 0.
            sqlCondition = GetSqlCondition(dbName, tableName, conditionFieldValuePairs, conditionValues)

            If sqlCondition Is Nothing Then
                ' : [DB2]
                ErrorManager.SetError("行の更新に失敗しました。")
                Return
            End If

            ' : SqliteでもSQL標準のUPDATE文が使用できる
            Dim sql As String = String.Format("UPDATE {0} SET {1} {2}", EncloseDoubleQuotations(tableName), sqlNewValue, sqlCondition)

            '#End Region

            ExecuteSql(dbIndex, sql, noChache, conditionValues)

        Catch dbaEx As DbAccessException
            ' : [DB5]
            ErrorManager.SetError("行の更新に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB5]
            ErrorManager.SetError("行の更新に失敗しました。")
        End Try

    End Sub


    ''' <summary>
    ''' Returns Nothing unchanged so callers can compare without a null check; lowercasing uses the
    ''' invariant culture so the result does not depend on the device's culture.
    ''' </summary>
    Private Shared Function GetLowerCaseFieldType(ByVal fieldType As String) As String

        Dim lowerFieldType As String = fieldType

        If Not IsNothing(lowerFieldType) Then
            lowerFieldType = lowerFieldType.ToLower(CultureInfo.InvariantCulture)
        End If

        Return lowerFieldType

    End Function

    ''' <summary>
    ''' Builds the WHERE clause for SelectCount and SelectValues, with every value bound through a ?
    ''' placeholder and terms joined by OR or AND. Each condition field must be a key of the field
    ''' dictionary; an unknown name throws KeyNotFoundException, which the callers' Catch blocks
    ''' report. Nothing or an empty list gives an empty string, so every row is selected.
    ''' </summary>
    Private Shared Function GetSelectSqlCondition(ByVal dbName As String, ByVal tableName As String, ByVal conditionFieldValuePairs As IEnumerable(Of FieldValuePair), ByVal isOrCondition As Boolean, ByVal matchType As FilteringMatchType) As String

        Dim fieldInfoDic As Dictionary(Of String, String)

        fieldInfoDic = GetFieldInfoDictionary(dbName, tableName)

        ' : [DB3]
        Dim condition As String = String.Empty

        If conditionFieldValuePairs IsNot Nothing Then
            For Each conditionPair As FieldValuePair In conditionFieldValuePairs

                Dim targetFieldType As String
                targetFieldType = GetLowerCaseFieldType(fieldInfoDic(conditionPair.Field))

                ' An empty LIKE value on a non-text field adds no term and no placeholder.
                If matchType <> FilteringMatchType.ExactMatch AndAlso String.IsNullOrEmpty(conditionPair.Value) AndAlso targetFieldType <> SQLITE_DATA_TYPE_TEXT Then
                    Continue For
                End If

                ' Only the first term that is kept gets WHERE, so skipped pairs never leave a
                ' dangling OR or AND.
                If String.IsNullOrEmpty(condition) Then
                    condition = condition & "WHERE "
                Else
                    If isOrCondition Then
                        condition = condition & " OR "
                    Else
                        condition = condition & " AND "
                    End If
                End If

                If matchType <> FilteringMatchType.ExactMatch Then
                    If Not String.IsNullOrEmpty(conditionPair.Value) OrElse targetFieldType = SQLITE_DATA_TYPE_TEXT Then
                        ' In LIKE mode an empty text value still becomes a term; with ForwardMatch
                        ' its pattern turns into a single % and matches every non-null value.
                        condition = condition & EncloseDoubleQuotations(conditionPair.Field) & " LIKE ? ESCAPE '" & ESCAPE_CHAR & "'"
                    End If
                Else
                    ' Exact-match example: a text field with an empty value becomes "f" = ? bound
                    ' to the empty string, while an integer field with an empty value becomes "f"
                    ' IS NULL and takes no placeholder.
                    If Not String.IsNullOrEmpty(conditionPair.Value) OrElse targetFieldType = SQLITE_DATA_TYPE_TEXT Then
                        ' : [DB23]
                        condition = condition & EncloseDoubleQuotations(conditionPair.Field) & " = ?"
                    Else
                        ' : [DB22]
                        condition = condition & EncloseDoubleQuotations(conditionPair.Field) & " IS NULL"
                    End If

                End If

            Next
        End If

        Return condition

    End Function

    ''' <summary>
    ''' The test on value and field type must stay identical to the one in GetSelectSqlCondition,
    ''' because that test decided which pairs received a ? placeholder. Each value is bound to the
    ''' next placeholder slot, so pairs without a placeholder take no slot.
    ''' </summary>
    Private Shared Sub ReplacePlaceholder(ByVal conditionFieldValuePairs As List(Of FieldValuePair), ByVal stateIndex As Integer, ByVal fieldTypeDic As Dictionary(Of String, String), ByVal matchType As FilteringMatchType)

        ' slot counts only bound values, so it can lag behind i; e.g. under exact match, a
        ' (integer, empty) and b (integer, 5) bind 5 to slot 0 because a produced IS NULL.
        Dim slot As Integer = 0
        For i As Integer = 0 To conditionFieldValuePairs.Count - 1

            Dim targetFieldType As String
            targetFieldType = GetLowerCaseFieldType(fieldTypeDic(conditionFieldValuePairs(i).Field))

            Dim conditionFieldValue As String

            If Not String.IsNullOrEmpty(conditionFieldValuePairs(i).Value) OrElse targetFieldType = SQLITE_DATA_TYPE_TEXT Then
                If matchType <> FilteringMatchType.ExactMatch Then
                    ' LIKE values get their escaping and % wildcards here rather than in the SQL
                    ' text.
                    conditionFieldValue = CreateLikeConditionValue(conditionFieldValuePairs(i).Value, matchType)
                Else
                    conditionFieldValue = conditionFieldValuePairs(i).Value
                End If

                ' Slots are 0-based, matching the order of the ? marks written by
                ' GetSelectSqlCondition; the native result of the bind is not checked.
                Bt.FileLib.SQLite.btSQLiteCmdSetParam(stateIndex, slot, New StringBuilder(conditionFieldValue))
                slot += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Backslashes are doubled before the wildcards are escaped; in the other order the backslashes
    ''' just added before % and _ would be doubled too and stop escaping them. Example: 50%_a\b with
    ''' PartialMatch becomes %50\%\_a\\b%. A Nothing value throws NullReferenceException at the
    ''' first Replace.
    ''' </summary>
    Private Shared Function CreateLikeConditionValue(ByVal value As String, ByVal matchType As FilteringMatchType) As String

        value = value.Replace(ESCAPE_CHAR, ESCAPE_CHAR + ESCAPE_CHAR)

        For Each wildcardChar In ESCAPE_WILDCARD_CHARS
            value = value.Replace(wildcardChar, ESCAPE_CHAR + wildcardChar)
        Next

        ' ExactMatch and any other member add no wildcard, so the pattern matches only the escaped
        ' value itself.
        Select Case matchType
            Case FilteringMatchType.ForwardMatch
                value = value & "%"
            Case FilteringMatchType.BackwardMatch
                value = "%" & value
            Case FilteringMatchType.PartialMatch
                value = "%" & value & "%"
            Case Else
                ' : Noting process.
        End Select

        Return value

    End Function

    ''' <summary>
    ''' Returns 0 both when no rows match and on any failure, so callers must check ErrorManager to
    ''' tell these apart, as HasTable does.
    ''' </summary>
    Public Shared Function SelectCount(ByVal dbName As String, ByVal tableName As String, ByVal conditionFieldValuePairs As List(Of FieldValuePair), ByVal isOrCondition As Boolean, ByVal matchType As FilteringMatchType) As Integer

        Dim result As Integer = 0
        Dim fieldTypeDic As Dictionary(Of String, String)

        ' GetSelectSqlCondition reads the types again on its own while ReplacePlaceholder uses
        ' this copy; both reads must agree for each value to land in the right slot.
        fieldTypeDic = GetFieldInfoDictionary(dbName, tableName)

        Try
            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return result
            End If

            Dim cmdIndex As Integer
            cmdIndex = CmdCreate(dbIndex)

            Try

                Dim condition As String
                condition = GetSelectSqlCondition(dbName, tableName, conditionFieldValuePairs, isOrCondition, matchType)

                Dim sql As String
                ' : sql文に値を指定し、条件を指定する
                sql = String.Format("SELECT COUNT(*) FROM {0} {1}", EncloseDoubleQuotations(tableName), condition)

                Dim ret As Integer
                ret = CmdSetCommandText(dbIndex, cmdIndex, sql)

                If ret <> 0 Then
                    ' :コマンドの準備に失敗
                    Return result
                End If


                ' :sql文のプレースホルダーに値を登録
                If conditionFieldValuePairs IsNot Nothing Then

                    ' Values are bound after the statement is prepared and before the reader
                    ' starts, from the same pair list the condition was built from.
                    ReplacePlaceholder(conditionFieldValuePairs, cmdIndex, fieldTypeDic, matchType)

                End If

                ' : オーダーをセット?
                CmdExecuteReader(cmdIndex)

                ' : オーダーの実行
                Bt.FileLib.SQLite.btSQLiteCmdRead(cmdIndex)

                ' COUNT(*) always yields exactly one row, so the read result is not checked and
                ' column 0 is parsed as an invariant-culture integer.
                result = Integer.Parse(CmdGetValue(dbIndex, cmdIndex, 0), CultureInfo.InvariantCulture)

            Finally
                Bt.FileLib.SQLite.btSQLiteCmdResetParam(cmdIndex)
                Bt.FileLib.SQLite.btSQLiteCmdDelete(cmdIndex)
            End Try

            ' Returning inside the Try still runs the inner Finally, which frees the command.
            Return result

        Catch dbaEx As DbAccessException
            ' : [DB17]
            ErrorManager.SetError("行数の取得に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
            Return result
        Catch ex As Exception
            ' : [DB17]
            ErrorManager.SetError("行数の取得に失敗しました。")
            Return result
        End Try

    End Function

    ''' <summary>
    ''' Fetches the chosen field of the first matching row in ROWID order (limit 1, ascending, no
    ''' extra sort keys). An empty value in a non-text column is stored as DBNull, whose ToString is
    ''' the empty string; the error is set only when no row matched.
    ''' </summary>
    Public Shared Function SelectValue(ByVal dbName As String, ByVal tableName As String, ByVal targetFieldName As String, ByVal conditionFieldValuePairs As List(Of FieldValuePair), ByVal isOrCondition As Boolean, ByVal matchType As FilteringMatchType) As String

        Dim dt As DataTable = SelectValues(dbName, tableName, New List(Of String)(New String() {targetFieldName}), conditionFieldValuePairs, isOrCondition, matchType, False, Nothing, 1, 0)

        If 0 < dt.Rows.Count Then
            Return dt.Rows.Item(0).Item(0).ToString()
        Else
            ErrorManager.SetError("行の取得に失敗しました。")
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Builds SELECT fields FROM table WHERE ... ORDER BY sortFields, ROWID with optional LIMIT and
    ''' OFFSET, binds the condition values, and copies rows into a DataTable typed from the declared
    ''' column types. Worked example: fields a and ROWID, sortFields b, limit 10 give SELECT "a",
    ''' ROWID FROM "t"  ORDER BY "b", ROWID LIMIT 10.
    ''' </summary>
    Public Shared Function SelectValues(ByVal dbName As String, ByVal tableName As String, ByVal selectFields As List(Of String), ByVal conditionFieldValuePairs As List(Of FieldValuePair), Optional ByVal isOrCondition As Boolean = False, Optional ByVal matchType As FilteringMatchType = FilteringMatchType.ExactMatch, Optional ByVal isDescending As Boolean = False, Optional ByVal sortFields As List(Of String) = Nothing, Optional ByVal limit As Integer = 0, Optional ByVal offset As Integer = 0) As DataTable

        Dim result As New DataTable

        Try

            Dim fieldTypeDic As Dictionary(Of String, String)

            fieldTypeDic = GetFieldInfoDictionary(dbName, tableName)

            If fieldTypeDic.Count = 0 Then
                ' : テーブルが存在しない
                Return result
            End If


            '#Region "SQL文書作成"

            Dim selectString As String = String.Empty

            ' Nothing or an empty list selects *, and the DataTable columns then come from
            ' GetFieldInfo in table column order, which is the order SELECT * returns them.
            If selectFields Is Nothing OrElse selectFields.Count = 0 Then
                selectString = "*"


                Dim fieldInfoList As List(Of DbFieldInfo)
                fieldInfoList = GetFieldInfo(dbName, tableName)

                For i As Integer = 0 To fieldInfoList.Count - 1

                    result.Columns.Add(fieldInfoList(i).FieldName, GetTypeFromSqliteDataType(fieldInfoList(i).FieldType))
                Next

            Else
                For i As Integer = 0 To selectFields.Count - 1

                    If Not String.IsNullOrEmpty(selectString) Then
                        selectString = selectString & ", "
                    End If

                    Dim selectField As String

                    selectField = selectFields(i)

                    ' ROWID is matched in any letter case, written unquoted and typed Long.
                    If selectField.Equals(ROWID_FIELD_NAME, StringComparison.OrdinalIgnoreCase) Then
                        selectString = selectString & selectField
                        result.Columns.Add(selectField, GetType(Long))
                    Else
                        ' : [DB2]
                        selectString = selectString & EncloseDoubleQuotations(selectField)
                        ' A field that is not in the table throws KeyNotFoundException here; the
                        ' generic Catch reports it and the table is returned without rows.
                        result.Columns.Add(selectField, GetTypeFromSqliteDataType(fieldTypeDic(selectField)))
                    End If

                Next

            End If

            Dim condition As String

            condition = GetSelectSqlCondition(dbName, tableName, conditionFieldValuePairs, isOrCondition, matchType)

            Dim sort As String = String.Empty

            If Not IsNothing(sortFields) Then

                For i As Integer = 0 To sortFields.Count - 1

                    If Not String.IsNullOrEmpty(sort) Then
                        sort &= ", "
                    End If

                    ' : [DB2]
                    sort &= EncloseDoubleQuotations(sortFields(i))

                Next

            End If

            ' : [DB2]
            If Not String.IsNullOrEmpty(sort) Then
                sort &= ", "
            End If

            ' ROWID is always the last sort key, so rows that tie on the sort fields come back in
            ' a fixed order, which keeps LIMIT and OFFSET paging repeatable.
            sort &= ROWID_FIELD_NAME

            ' DESC is appended once, right after the ROWID term.
            If isDescending Then
                sort = sort & " DESC"
            End If

            '#End Region

            ' : SqliteでもSQL標準のselect文が使用できる
            Dim sql As String = String.Format("SELECT {0} FROM {1} {2} ORDER BY {3}", selectString, EncloseDoubleQuotations(tableName), condition, sort)

            '#Region "LimitとOffset"

            '#Region "Limit"

            If 0 < limit Then
                ' Only a positive limit is written; the default 0 adds no LIMIT clause.
                sql = sql & " LIMIT " & limit.ToString(CultureInfo.InvariantCulture)
            End If

            '#End Region

            '#Region "Offset"

            If 0 < offset Then
                ' Likewise only a positive offset is written.
                sql = sql & " OFFSET " & offset.ToString(CultureInfo.InvariantCulture)
            End If

            '#End Region

            '#End Region

            ' : Select実行文

            Dim dbIndex As Integer
            ' GetFieldInfoDictionary already opened this file, so this normally returns the cached
            ' handle.
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return result
            End If


            Dim cmdIndex As Integer
            cmdIndex = CmdCreate(dbIndex)

            Try

                Dim ret As Integer
                ret = CmdSetCommandText(dbIndex, cmdIndex, sql)

                If ret <> 0 Then
                    ' :コマンドの準備に失敗
                    Return result
                End If

                ' :sql文のプレースホルダーに値を登録
                If conditionFieldValuePairs IsNot Nothing Then

                    ReplacePlaceholder(conditionFieldValuePairs, cmdIndex, fieldTypeDic, matchType)

                End If


                ' : オーダーをセット?
                CmdExecuteReader(cmdIndex)

                Dim valueCount As Integer
                valueCount = Bt.FileLib.SQLite.btSQLiteCmdGetValueCount(cmdIndex)

                ' Same row copy as ExecuteQueryTypeSql: values are stored by position, and empty
                ' values in non-text columns become DBNull.
                Do While Bt.FileLib.SQLite.btSQLiteCmdRead(cmdIndex) <> 0

                    Dim row As DataRow
                    row = result.NewRow()

                    For i As Integer = 0 To valueCount - 1

                        Dim fieldValue As String
                        fieldValue = CmdGetValue(dbIndex, cmdIndex, i)

                        ' : 空文字の場合、数値型の空文字を考慮し、DBNull.Valueを設定する
                        If fieldValue = String.Empty AndAlso result.Columns(i).DataType IsNot GetType(String) Then
                            row(i) = DBNull.Value
                        Else
                            row(i) = fieldValue
                        End If
                    Next

                    result.Rows.Add(row)

                Loop


            Finally
                Bt.FileLib.SQLite.btSQLiteCmdResetParam(cmdIndex)
                Bt.FileLib.SQLite.btSQLiteCmdDelete(cmdIndex)
            End Try


        Catch dbaEx As DbAccessException
            ' : [DB11]
            ErrorManager.SetError("行の取得に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB11]
            ErrorManager.SetError("行の取得に失敗しました。")
        End Try

        Return result

    End Function

    Public Shared Function GetFieldInfo(ByVal dbName As String, ByVal tableName As String) As List(Of DbFieldInfo)

        Dim result As New List(Of DbFieldInfo)

        Try
            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return result
            End If

            Dim ret As Integer

            Dim cmdIndex As Integer
            cmdIndex = CmdCreate(dbIndex)

            Try
                Dim sql As String = String.Format("PRAGMA table_info({0})", EncloseDoubleQuotations(tableName))

                ret = CmdSetCommandText(dbIndex, cmdIndex, sql)

                If ret <> 0 Then
                    ' :コマンドの準備に失敗
                    Return result
                End If

                CmdExecuteReader(cmdIndex)

                Do While Bt.FileLib.SQLite.btSQLiteCmdRead(cmdIndex) <> 0

                    Dim fieldName As String = CmdGetValue(dbIndex, cmdIndex, 1)
                    Dim fieldType As String = CmdGetValue(dbIndex, cmdIndex, 2)

                    ' A column declared without a type is treated as text, so its values are
                    ' quoted and its DataTable column is String.
                    If String.IsNullOrEmpty(fieldType) Then
                        fieldType = SQLITE_DATA_TYPE_TEXT
                    End If

                    result.Add(New DbFieldInfo(fieldName, fieldType))

                Loop

            Finally
                Bt.FileLib.SQLite.btSQLiteCmdResetParam(cmdIndex)
                Bt.FileLib.SQLite.btSQLiteCmdDelete(cmdIndex)
            End Try


        Catch dbaEx As DbAccessException
            ' : [DB11]
            ErrorManager.SetError("データベース情報の取得に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB11]
            ErrorManager.SetError("データベース情報の取得に失敗しました。")
        End Try

        Return result

    End Function

    Private Shared Function GetFieldInfoDictionary(ByVal dbName As String, ByVal tableName As String) As Dictionary(Of String, String)

        Dim result As New Dictionary(Of String, String)

        result.Add(ROWID_FIELD_NAME, SQLITE_DATA_TYPE_INTEGER)

        Try
            Dim dbIndex As Integer
            dbIndex = Open(dbName)

            If dbIndex = ERROR_DBINDEX Then
                ' : オープン失敗
                Return result
            End If

            Dim ret As Integer

            Dim cmdIndex As Integer
            cmdIndex = CmdCreate(dbIndex)

            Try
                Dim sql As String = String.Format("PRAGMA table_info({0})", EncloseDoubleQuotations(tableName))

                ret = CmdSetCommandText(dbIndex, cmdIndex, sql)

                If ret <> 0 Then
                    ' :コマンドの準備に失敗
                    Return result
                End If

                CmdExecuteReader(cmdIndex)

                Do While Bt.FileLib.SQLite.btSQLiteCmdRead(cmdIndex) <> 0

                    Dim fieldName As String = CmdGetValue(dbIndex, cmdIndex, 1)
                    Dim fieldType As String = CmdGetValue(dbIndex, cmdIndex, 2)

                    If String.IsNullOrEmpty(fieldType) Then
                        fieldType = SQLITE_DATA_TYPE_TEXT
                    End If

                    ' Dictionary.Add throws on a repeated key, so each column name may appear once
                    ' with this exact letter case.
                    result.Add(fieldName, fieldType)

                Loop

            Finally
                Bt.FileLib.SQLite.btSQLiteCmdResetParam(cmdIndex)
                Bt.FileLib.SQLite.btSQLiteCmdDelete(cmdIndex)
            End Try


        Catch dbaEx As DbAccessException
            ' : [DB11]
            ErrorManager.SetError("データベース情報の取得に失敗しました。(" & dbaEx.ErrorCode.ToString(CultureInfo.InvariantCulture) & ")")
        Catch ex As Exception
            ' : [DB11]
            ErrorManager.SetError("データベース情報の取得に失敗しました。")
        End Try

        Return result


    End Function

#End Region


    ''' <summary>
    ''' Wraps btSQLiteCmdCreate so callers never receive a negative command index; the raw negative
    ''' code is thrown as DbAccessException.
    ''' </summary>
    Private Shared Function CmdCreate(ByVal dbIndex As Integer) As Integer

        Dim cmdIndex As Integer

        cmdIndex = Bt.FileLib.SQLite.btSQLiteCmdCreate(dbIndex)

        If cmdIndex < 0 Then
            Throw New DbAccessException(cmdIndex)
        End If

        Return cmdIndex

    End Function

    ''' <summary>
    ''' Returns instead of throwing: zero or a positive native result passes through, -432 is
    ''' replaced by the handle's error code from btSQLiteGetErrorCode, and other negatives are
    ''' returned as they are. Callers treat any nonzero value as failure.
    ''' </summary>
    Private Shared Function CmdSetCommandText(ByVal dbIndex As Integer, ByVal stateIndex As Integer, ByVal commandText As String) As Integer

        Dim ret As Integer

        ret = Bt.FileLib.SQLite.btSQLiteCmdSetCommandText(stateIndex, New StringBuilder(commandText))

        If ret < 0 Then
            If ret = -432 Then
                Return Bt.FileLib.SQLite.btSQLiteGetErrorCode(dbIndex)
            End If

            Return ret
        End If

        Return ret

    End Function


    ''' <summary>
    ''' Throws DbAccessException on any negative result. For -432 the exception carries the handle's
    ''' SQLite error code instead of -432. Values for ? placeholders need a command of their own, so
    ''' they take the no-cache path.
    ''' </summary>
    Private Shared Sub ExecuteSql(ByVal dbIndex As Integer, ByVal sql As String, Optional ByVal noChache As Boolean = False, Optional ByVal parameterValues As List(Of String) = Nothing)

        If noChache OrElse (parameterValues IsNot Nothing AndAlso 0 < parameterValues.Count) Then
            ' : 更新系のSQLはバインド変数も利用できるため、
            '   キャッシュを行うと、命令セットの組み換えが行われ、元データにより破壊が発生するヒドゥントラブルも発生
            ExecuteSqlNoCache(dbIndex, sql, parameterValues)
            Return
        End If

        Dim ret As Integer
        ' Runs the whole SQL text on the handle without a command object; used for statements such
        ' as begin, commit, ATTACH, DDL and writes whose values are already inline.
        ret = Bt.FileLib.SQLite.btSQLiteExecute(dbIndex, New StringBuilder(sql))

        If ret < 0 Then
            If ret = -432 Then
                Dim sqliteError As Integer = Bt.FileLib.SQLite.btSQLiteGetErrorCode(dbIndex)

                Throw New DbAccessException(sqliteError)
            End If

            Throw New DbAccessException(ret)
        End If

    End Sub

    ''' <summary>
    ''' Prepares a fresh command for this one statement, binds parameterValues to its ? placeholders
    ''' in order, and always deletes it afterwards. Unlike ExecuteSql, any nonzero result from
    ''' prepare or execute is thrown.
    ''' </summary>
    Private Shared Sub ExecuteSqlNoCache(ByVal dbIndex As Integer, ByVal sql As String, ByVal parameterValues As List(Of String))


        Dim cmdIndex As Integer = CmdCreate(dbIndex)

        Try
            Dim ret As Integer
            ret = CmdSetCommandText(dbIndex, cmdIndex, sql)

            If ret <> 0 Then
                If ret = -432 Then
                    Dim sqliteError As Integer = Bt.FileLib.SQLite.btSQLiteGetErrorCode(dbIndex)
                    ' : コマンドの作成に失敗(SQL文の準備工程)
                    Throw New DbAccessException(sqliteError)
                End If
                ' : SQLの作成の工程　でエラー
                Throw New DbAccessException(ret)
            End If

            If parameterValues IsNot Nothing Then
                For i As Integer = 0 To parameterValues.Count - 1
                    ' Values bind to 0-based slots in list order, so parameterValues must follow
                    ' the order of the ? marks in sql, as GetSqlCondition produces them.
                    Bt.FileLib.SQLite.btSQLiteCmdSetParam(cmdIndex, i, New StringBuilder(parameterValues(i)))
                Next
            End If

            ' Runs as a non-query, so no rows are read back.
            ret = Bt.FileLib.SQLite.btSQLiteCmdExecuteNonQuery(cmdIndex)

            If ret <> 0 Then
                If ret = -432 Then
                    Dim sqliteError As Integer = Bt.FileLib.SQLite.btSQLiteGetErrorCode(dbIndex)
                    Throw New DbAccessException(sqliteError)
                End If
                Throw New DbAccessException(ret)
            End If
        Finally
            ' : SQL文を破棄
            Bt.FileLib.SQLite.btSQLiteCmdDelete(cmdIndex)
        End Try

    End Sub

    ''' <summary>
    ''' Throws the raw negative code; unlike the other wrappers it does not look up the handle's
    ''' error code, since it receives no database index.
    ''' </summary>
    Private Shared Sub CmdExecuteReader(ByVal stateIndex As Integer)
        Dim ret As Integer
        ret = Bt.FileLib.SQLite.btSQLiteCmdExecuteReader(stateIndex)

        If ret < 0 Then
            Throw New DbAccessException(ret)
        End If

    End Sub

    ''' <summary>
    ''' Copies column col of the current row into the shared native buffer, with
    ''' MAX_VALUE_STRING_LENGTH passed as the length limit, then reads it back as a UTF-16 string up
    ''' to the first null character. Marshal.PtrToStringUni builds a new managed string, so the
    ''' returned value stays valid after the next call reuses the buffer.
    ''' </summary>
    Private Shared Function CmdGetValue(ByVal dbIndex As Integer, ByVal stateIndex As Integer, ByVal col As Integer) As String

        Dim buf As String
        Dim ret As Integer

        ' : 戻り値に終端文字が含まれない為、Nullターミネイトする
        ret = Bt.FileLib.SQLite.btSQLiteCmdGetValue(stateIndex, col, _value.Buffer, MAX_VALUE_STRING_LENGTH)

        ' -432 is swapped for the handle's error code before throwing, as ExecuteSql does.
        If ret < 0 Then
            If ret = -432 Then
                Dim sqliteError As Integer = Bt.FileLib.SQLite.btSQLiteGetErrorCode(dbIndex)

                Throw New DbAccessException(sqliteError)
            End If

            Throw New DbAccessException(ret)
        End If

        buf = Marshal.PtrToStringUni(_value.Buffer)

        Return buf

    End Function

    ' : データタイプがテキスト型の場合はシングルクォーテーションで囲み、文字列としてエスケープする
    Public Shared Function FormatSqlValue(ByVal fieldType As String, ByVal value As String) As String

        ' Examples: TEXT with O'Neil gives 'O''Neil', integer with an empty value gives NULL, real
        ' with 1.5 gives 1.5 unquoted, and text with an empty value gives ''. A Nothing value for
        ' a text column throws NullReferenceException at Replace.
        Dim lowerFieldType As String

        lowerFieldType = GetLowerCaseFieldType(fieldType)

        If lowerFieldType = SQLITE_DATA_TYPE_TEXT Then

            ' : データタイプがテキスト型の場合、文字列としてエスケープする
            Return "'" & value.Replace("'", "''") & "'"

        End If

        ' Non-text values are written unquoted, so InsertRecord and UpdateValue run
        ' CheckTypeOfValue first, and GetSqlCondition sends non-text values here only when they
        ' are empty.
        If String.IsNullOrEmpty(value) Then
            Return "NULL"
        Else
            Return value
        End If

    End Function

    ''' <summary>
    ''' Maps declared types to DataColumn types: text to String, integer to Long, real to Decimal.
    ''' Any other type, including Nothing or a declaration such as int, becomes String, so its
    ''' values are returned without conversion.
    ''' </summary>
    Private Shared Function GetTypeFromSqliteDataType(ByVal sqliteType As String) As Type
        ' : Sqliteのデータタイプより対応するVisual Basicのデータ型を返します。
        Dim lowerFieldType As String = GetLowerCaseFieldType(sqliteType)

        Select Case lowerFieldType
            Case SQLITE_DATA_TYPE_TEXT
                Return GetType(String)
            Case SQLITE_DATA_TYPE_INTEGER
                Return GetType(Long)
            Case SQLITE_DATA_TYPE_REAL
                Return GetType(Decimal)
            Case Else
                Return GetType(String)
        End Select

    End Function

End Class
