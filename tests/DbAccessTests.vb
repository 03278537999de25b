Imports System.IO

''' <summary>
''' DbAccess through its public jobs on temporary database files in drive 1, and the
''' shared parameters kept in SharedParameter.dat.
''' </summary>
Public Class DbAccessTests

    Private Const DRIVE1 As String = "\FlashDisk\BT_FILES\drv1\"

    ''' <summary>A fresh, closed database file; its table t holds the rows given as "code|name|qty|price".</summary>
    Private Shared Function NewDb(name As String, ParamArray rows As String()) As String
        ' The file name carries the test's name, so each test works on its own database, and every
        ' call rebuilds that file from scratch, which keeps theory cases from seeing one another's
        ' rows.
        Dim db As String = DRIVE1 & "dbtest_" & name & ".dat"
        Directory.CreateDirectory(DRIVE1)
        ' Close comes before Delete because DbAccess keeps a database open, with its writes
        ' uncommitted, until Close (see CloseCommits), so a file left open by an earlier test
        ' would otherwise still be in use.
        DbAccess.Close(db)
        File.Delete(db)
        ' Reading the error also clears it, as the later asserts rely on, so the Assert.Null below
        ' only sees errors raised while building this table.
        ErrorManager.GetError()
        DbAccess.CreateTable(db, "t", {New FieldTypePair("code", "text"), New FieldTypePair("name", "text"),
                                       New FieldTypePair("qty", "integer"), New FieldTypePair("price", "real")})
        For Each row In rows
            ' Each row needs four parts or v(3) throws; empty parts such as "A2|x|||" give empty
            ' values, which a number column stores as NULL (DBNull in SelectValues).
            Dim v = row.Split("|"c)
            DbAccess.InsertRecord(db, "t", {New FieldValuePair("code", v(0)), New FieldValuePair("name", v(1)),
                                            New FieldValuePair("qty", v(2)), New FieldValuePair("price", v(3))})
        Next
        Assert.Null(ErrorManager.GetError())
        ' Closing commits the inserts, so each test starts from a file that already holds its
        ' rows.
        DbAccess.Close(db)
        Return db
    End Function

    ''' <summary>"field=value;field=value" as condition pairs.</summary>
    Private Shared Function Pairs(text As String) As List(Of FieldValuePair)
        ' Each piece is split at its first "=" only: "qty=10-1" gives field qty and value "10-1",
        ' and "qty=" gives an empty value.
        Return text.Split(";"c).Select(Function(p) New FieldValuePair(p.Split("="c)(0), p.Substring(p.IndexOf("="c) + 1))).ToList()
    End Function

    Private Shared Function Codes(table As DataTable) As String
        ' Rows are joined in the order returned, so an expected string checks both which rows came
        ' back and their order; an empty table gives "".
        Return String.Join(",", table.Rows.Cast(Of DataRow)().Select(Function(r) r("code").ToString()))
    End Function

    Private Shared Function CountRows(db As String, table As String) As Integer
        ' Nothing as the condition list counts every row of the table.
        Return DbAccess.SelectCount(db, table, Nothing, False, FilteringMatchType.ExactMatch)
    End Function

    <Fact>
    Public Sub CreateTableHasTableFieldInfoAndIndex()
        Dim db = NewDb("create")
        Assert.True(DbAccess.HasTable(db, "t"))
        Assert.False(DbAccess.HasTable(db, "u"))
        ' Creating a table that already exists raises no error and leaves its fields as they were,
        ' as the GetFieldInfo check below shows.
        DbAccess.CreateTable(db, "t", {New FieldTypePair("other", "text")})
        Assert.Null(ErrorManager.GetError())
        Assert.Equal({"code:text", "name:text", "qty:integer", "price:real"},
                     DbAccess.GetFieldInfo(db, "t").Select(Function(f) f.FieldName & ":" & f.FieldType.ToLowerInvariant()).ToArray())
        DbAccess.CreateIndex(db, "t", "t_code", New List(Of String) From {"code", "qty"})
        ' SQLite's own catalog is read here so the index name is checked independently of
        ' DbAccess's select helpers.
        Dim idx = DbAccess.ExecuteQueryTypeSql(db, "SELECT name FROM sqlite_master WHERE type = 'index'",
                                               New List(Of FieldTypePair) From {New FieldTypePair("name", "text")})
        Assert.Equal("t_code", idx.Rows(0)(0))
        DbAccess.DropTable(db, "t")
        Assert.Null(ErrorManager.GetError())
        Assert.False(DbAccess.HasTable(db, "t"))
    End Sub

    <Fact>
    Public Sub InsertSelectsTypedValuesAndRefusesBadOnes()
        Dim db = NewDb("insert", "A1|O'Hara|3|1.5", "A2|日本語|||")
        Dim all = DbAccess.SelectValues(db, "t", Nothing, Nothing)
        Assert.Equal("A1,A2", Codes(all))
        Assert.Equal({"A1", "O'Hara", "3", "1.5"}, all.Rows(0).ItemArray.Select(Function(v) v.ToString()).ToArray())
        ' Integer columns come back as Long, SQLite's 64-bit integer.
        Assert.Equal(GetType(Long), all.Columns("qty").DataType)
        Assert.Equal(DBNull.Value, all.Rows(1)("qty"))
        Assert.Equal("日本語", DbAccess.SelectValue(db, "t", "name", Pairs("code=A2"), False, FilteringMatchType.ExactMatch))
        ' ROWID can be named as a field; in a fresh table the first inserted row gets rowid 1.
        Assert.Equal(1L, DbAccess.SelectValues(db, "t", New List(Of String) From {"ROWID", "code"}, Pairs("code=A1")).Rows(0)("ROWID"))

        ' A non-number for an integer column is refused with the bad-data message and the row is
        ' not added.
        DbAccess.InsertRecord(db, "t", Pairs("code=A3;qty=x"))
        Assert.Equal("出力データに不正なデータが含まれています。", ErrorManager.GetError())
        ' An unknown column fails the insert with a different message; the count of 2 below shows
        ' neither bad insert added a row.
        DbAccess.InsertRecord(db, "t", Pairs("code=A3;nosuch=1"))
        Assert.Equal("行の追加に失敗しました。", ErrorManager.GetError())
        Assert.Equal(2, CountRows(db, "t"))
        ' A condition matching nothing gives String.Empty and also leaves a fetch-failure message
        ' to read.
        Assert.Equal(String.Empty, DbAccess.SelectValue(db, "t", "name", Pairs("code=none"), False, FilteringMatchType.ExactMatch))
        Assert.Equal("行の取得に失敗しました。", ErrorManager.GetError())
    End Sub

    ''' <summary>Exact and LIKE conditions, AND/OR, escaping, empty values on number columns.</summary>
    <Theory>
    <InlineData("code=A1", False, FilteringMatchType.ExactMatch, "A1")>
    <InlineData("code=A1;qty=2", False, FilteringMatchType.ExactMatch, "")>
    <InlineData("code=A1;qty=2", True, FilteringMatchType.ExactMatch, "A1,B2")>
    <InlineData("qty=;code=N1", False, FilteringMatchType.ExactMatch, "N1")>
    <InlineData("qty=;price=;code=N1", False, FilteringMatchType.ExactMatch, "N1")>
    <InlineData("code=A", False, FilteringMatchType.ForwardMatch, "A1,A2")>
    <InlineData("code=1", False, FilteringMatchType.BackwardMatch, "A1,N1")>
    <InlineData("name=off", False, FilteringMatchType.PartialMatch, "A1,A2,B2")>
    <InlineData("name=50%", False, FilteringMatchType.PartialMatch, "A1")>
    <InlineData("name=0_o", False, FilteringMatchType.PartialMatch, "A2")>
    <InlineData("name=a\b", False, FilteringMatchType.PartialMatch, "N1")>
    <InlineData("name=50%;code=Z", True, FilteringMatchType.PartialMatch, "A1")>
    <InlineData("qty=;code=A", False, FilteringMatchType.ForwardMatch, "A1,A2")>
    <InlineData("qty=;code=A", True, FilteringMatchType.ForwardMatch, "A1,A2")>
    Public Sub SelectConditions(conditions As String, isOr As Boolean, match As FilteringMatchType, expected As String)
        ' The names hold the LIKE wildcards % and _ and a backslash, so partial matches prove they
        ' are escaped: "50%" finds only A1, where a bare % would also match A2 and B2. An empty
        ' value for a number column drops that condition: "qty=;code=A" gives A1,A2 with AND and
        ' with OR, never N1.
        Dim db = NewDb("cond", "A1|50%off|1|1.0", "A2|50_off|1|2.0", "B2|50xoff|2|3.0", "N1|a\b||")
        ' A limit and offset of 0 return every row, as the unpaged SortAndPaging case shows.
        Dim rows = DbAccess.SelectValues(db, "t", Nothing, Pairs(conditions), isOr, match, False, Nothing, 0, 0)
        Assert.Null(ErrorManager.GetError())
        Assert.Equal(expected, Codes(rows))
        ' SelectCount with the same conditions must agree with the rows SelectValues returned.
        Assert.Equal(rows.Rows.Count, DbAccess.SelectCount(db, "t", Pairs(conditions), isOr, match))
    End Sub

    <Theory>
    <InlineData(False, Nothing, 2, 0, "C1,C2")>
    <InlineData(False, Nothing, 2, 2, "C3,C4")>
    <InlineData(False, Nothing, 2, 4, "C5")>
    <InlineData(True, Nothing, 2, 1, "C4,C3")>
    <InlineData(False, "name", 0, 0, "C3,C5,C1,C2,C4")>
    Public Sub SortAndPaging(descending As Boolean, sortField As String, limit As Integer, offset As Integer, expected As String)
        ' Names b,b,a,c,a make a sort on name put ties in insertion order: C3,C5,C1,C2,C4. Without
        ' a sort field, descending gives C5,C4,C3,C2,C1, and limit 2 at offset 1 leaves C4,C3.
        Dim db = NewDb("page", "C1|b|1|", "C2|b|2|", "C3|a|3|", "C4|c|4|", "C5|a|5|")
        Dim sort = If(sortField Is Nothing, Nothing, New List(Of String) From {sortField})
        Assert.Equal(expected, Codes(DbAccess.SelectValues(db, "t", Nothing, Nothing, False, FilteringMatchType.ExactMatch, descending, sort, limit, offset)))
    End Sub

    <Fact>
    Public Sub UpdateAndDelete()
        Dim db = NewDb("update", "A1|x|1|", "A2|y|2|", "A3|y||")
        ' Both rows named y get name z and qty 9, including A3, whose qty was NULL.
        DbAccess.UpdateValue(db, "t", Pairs("name=z;qty=9"), Pairs("name=y"))
        Assert.Null(ErrorManager.GetError())
        Assert.Equal("A2,A3", Codes(DbAccess.SelectValues(db, "t", Nothing, Pairs("name=z;qty=9"))))
        ' An update with a non-number for an integer column fails with the same message as an
        ' insert.
        DbAccess.UpdateValue(db, "t", Pairs("qty=bad"), Pairs("code=A1"))
        Assert.Equal("出力データに不正なデータが含まれています。", ErrorManager.GetError())
        ' A number field's condition is a value, so "10-1" is not read as 9.
        DbAccess.DeleteRecord(db, "t", Pairs("qty=10-1"))
        ' The condition matches nothing, which is not an error, so all three rows remain.
        Assert.Null(ErrorManager.GetError())
        Assert.Equal(3, CountRows(db, "t"))
        DbAccess.UpdateValue(db, "t", Pairs("name=w"), Pairs("qty=1"))
        Assert.Equal("A1", Codes(DbAccess.SelectValues(db, "t", Nothing, Pairs("name=w"))))
        DbAccess.DeleteRecord(db, "t", Pairs("code=A2"))
        Assert.Equal("A1,A3", Codes(DbAccess.SelectValues(db, "t", Nothing, Nothing)))
        ' An empty condition list deletes every row, not none.
        DbAccess.DeleteRecord(db, "t", New List(Of FieldValuePair))
        Assert.Equal(0, CountRows(db, "t"))
        Assert.Null(ErrorManager.GetError())
    End Sub

    <Fact>
    Public Sub RawSqlAttachAndSqlErrorCode()
        Dim db = NewDb("raw")
        Dim subDb = NewDb("rawsub", "S1|sub|1|")
        ' Raw SQL bypasses the field pairs; columns it leaves out stay NULL.
        DbAccess.ExecuteUpdateTypeSql(db, "INSERT INTO t (code, qty) VALUES ('R1', 7)")
        Dim types = New List(Of FieldTypePair) From {New FieldTypePair("code", "text"), New FieldTypePair("qty", "integer")}
        ' The type list decides the DataTable column types, so qty arrives as Long.
        Dim rows = DbAccess.ExecuteQueryTypeSql(db, "SELECT code, qty FROM t", types)
        Assert.Equal(7L, rows.Rows(0)("qty"))
        ' Open with a second file and an alias attaches that file to db's connection, so its
        ' tables are reached as m.t.
        Assert.True(0 < DbAccess.Open(db, subDb, "m"))
        Assert.Equal("S1", DbAccess.ExecuteQueryTypeSql(db, "SELECT code, qty FROM m.t", types).Rows(0)("code"))
        ' Opening an attachment that is already there returns the same value as the first Open.
        Assert.Equal(DbAccess.Open(db, subDb, "m"), DbAccess.Open(db, subDb, "m"))
        ' With or without the extra argument, a failed statement leaves the update-failure message
        ' with SQLite's result code appended; 1 is SQLite's generic error code.
        DbAccess.ExecuteUpdateTypeSql(db, "INSERT INTO nosuch VALUES (1)", True)
        Assert.Equal("行の更新に失敗しました。(1)", ErrorManager.GetError())
        DbAccess.ExecuteUpdateTypeSql(db, "INSERT INTO nosuch VALUES (1)")
        Assert.Equal("行の更新に失敗しました。(1)", ErrorManager.GetError())
    End Sub

    ''' <summary>Writes stay in the transaction Open began until Close (or CloseAll) commits them.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CloseCommits(closeAll As Boolean)
        Dim db = NewDb("commit")
        Dim copy = DRIVE1 & "dbtest_commit_copy.dat"
        ' The insert opens db and leaves the row in an uncommitted transaction.
        DbAccess.InsertRecord(db, "t", Pairs("code=K1"))
        ' A copy taken now shows only what is committed on disk, so the new row is not in it.
        File.Copy(db, copy, True)
        Assert.Equal(0, CountRows(copy, "t"))
        ' The copy is closed so the next File.Copy can overwrite it.
        DbAccess.Close(copy)
        ' Either Close for this file or CloseAll commits the pending insert.
        If closeAll Then DbAccess.CloseAll() Else DbAccess.Close(db)
        File.Copy(db, copy, True)
        Assert.Equal(1, CountRows(copy, "t"))
        DbAccess.Close(copy)
    End Sub

    <Fact>
    Public Sub SharedParameterUpdateReadClear()
        ' Shared parameters live in this fixed file in drive 1; it is closed and deleted so keys
        ' from earlier runs are gone.
        Dim db = DRIVE1 & "SharedParameter.dat"
        Directory.CreateDirectory(DRIVE1)
        DbAccess.Close(db)
        File.Delete(db)
        SharedParameterUtility.UpdateSharedParameter("k1", "shown", "logged")
        ' Updating an existing key replaces both its shown and its logged value.
        SharedParameterUtility.UpdateSharedParameter("k1", "shown2", "logged2")
        ' An empty logged value is accepted.
        SharedParameterUtility.UpdateSharedParameter("k2", "b", "")
        Assert.Null(ErrorManager.GetError())
        Assert.Equal("shown2", SharedParameterUtility.GetSharedParameter("k1"))
        Assert.Equal("logged2", SharedParameterUtility.GetSharedLogParameter("k1"))
        Assert.True(SharedParameterUtility.IsExistKey("k1"))
        ' Clearing removes only the named key; afterwards reading it gives String.Empty while k2
        ' keeps its value.
        SharedParameterUtility.ClearSharedParameter("k1")
        Assert.False(SharedParameterUtility.IsExistKey("k1"))
        Assert.Equal(String.Empty, SharedParameterUtility.GetSharedParameter("k1"))
        Assert.Equal("b", SharedParameterUtility.GetSharedParameter("k2"))
    End Sub

End Class
