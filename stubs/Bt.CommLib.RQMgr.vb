' Stand-in for the terminal SDK's real-time request manager (Bt.CommLib.RQMgr). The real-time host
' database is a SQLite file on this machine named by BT_RQ_DB (default /tmp/bt_rq_host.db); the host
' is reachable while that file exists. A request's non-empty dbName names another SQLite file in the
' same folder. Requests (option 1,0): INSERT_DATA (exec 5) inserts each new-field property, a record
' "v1","v2",... ("" for a quote), into tblName in column order; SELECT_COUNT, SELECT_ONE and
' SELECT_MULTIPLE (exec 1, next batch with exec 9) select by field index (0 = first column) with
' the key properties as conditions (AND; ope 90..91 brackets an OR group; ope 0 exact, 20 forward,
' 21 backward, 22 partial match), returning records in batches of up to 36 records and 30000 bytes.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Bt.CommLib

    Public NotInheritable Class RQMgr
        Private Const ERR_PARAM As Integer = -1
        Private Const ERR_NOT_ENABLED As Integer = -2
        Private Const ERR_HOST_UNREACHABLE As Integer = -3
        Private Const ERR_NO_RESULT As Integer = -4
        Private Const RESULT_FAILED As Integer = -1
        Private Const OPE_EXACT As Byte = 0
        Private Const OPE_FORWARD As Byte = 20
        Private Const OPE_BACKWARD As Byte = 21
        Private Const OPE_PARTIAL As Byte = 22
        Private Const OPE_OR_START As Byte = 90
        Private Const OPE_OR_END As Byte = 91
        Private Const BATCH_RECORDS As Integer = 36
        Private Const BATCH_BYTES As Integer = 30000

        Private Shared _timeout As Integer
        Private Shared _enable As Integer
        Private Shared _enableOption As Integer
        Private Shared _info As LibDef.BT_RQ_DBINFO
        Private Shared ReadOnly _newProps As New Dictionary(Of UInteger, LibDef.BT_RQ_DBPROP)
        Private Shared ReadOnly _keyProps As New Dictionary(Of UInteger, LibDef.BT_RQ_DBPROP)
        Private Shared ReadOnly _options As New Dictionary(Of String, String)
        Private Shared _result As Integer
        ''' <summary>Result records not yet handed out, and the batch GetPropData(3, i) reads.</summary>
        Private Shared ReadOnly _pending As New Queue(Of String)
        Private Shared ReadOnly _batch As New List(Of String)

        Friend Shared Function HostDatabase() As String
            Dim file As String = Environment.GetEnvironmentVariable("BT_RQ_DB")
            If String.IsNullOrEmpty(file) Then file = "/tmp/bt_rq_host.db"
            Return file
        End Function

        Private Shared Function OptionKey(kind As Integer, index As Integer) As String
            Return kind.ToString(CultureInfo.InvariantCulture) & "," & index.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Shared Function btRQSetTimeout(timeout As Integer) As Integer
            ' The timeout is stored but never read by any request below, so no request in this
            ' stub waits or times out.
            _timeout = timeout
            Return 0
        End Function

        ''' <summary>Starts a new request: its properties and request options are cleared.</summary>
        Public Shared Function btRQDBSetInfo(info As LibDef.BT_RQ_DBINFO) As Integer
            If String.IsNullOrEmpty(info.tblName) Then Return ERR_PARAM
            _info = info
            _newProps.Clear()
            _keyProps.Clear()
            _options.Remove(OptionKey(1, 0))
            _options.Remove(OptionKey(1, 1))
            Return 0
        End Function

        Public Shared Function btRQSetOption(kind As Integer, index As Integer, value As StringBuilder) As Integer
            _options(OptionKey(kind, index)) = value.ToString()
            Return 0
        End Function

        Public Shared Function btRQGetOption(kind As Integer, index As Integer, subIndex As Integer, value As StringBuilder) As Integer
            Dim text As String = Nothing
            If Not _options.TryGetValue(OptionKey(kind, index), text) Then Return ERR_NO_RESULT
            value.Length = 0
            value.Append(text)
            Return 0
        End Function

        ''' <summary>Kind 1: new field (record to insert, or field to select); kind 2: key (condition).</summary>
        Public Shared Function btRQDBSetPropData(kind As Integer, index As UInteger, prop As LibDef.BT_RQ_DBPROP) As Integer
            Select Case kind
                Case 1
                    If index >= _info.newFieldNum Then Return ERR_PARAM
                    _newProps(index) = prop
                Case 2
                    If index >= _info.keyFieldNum Then Return ERR_PARAM
                    _keyProps(index) = prop
                Case Else
                    Return ERR_PARAM
            End Select
            Return 0
        End Function

        ''' <summary>Kind 3: a result record of the current batch.</summary>
        Public Shared Function btRQDBGetPropData(kind As Integer, index As UInteger, ByRef prop As LibDef.BT_RQ_DBPROP) As Integer
            If kind <> 3 OrElse index >= CUInt(_batch.Count) Then Return ERR_PARAM
            prop = New LibDef.BT_RQ_DBPROP With {.index = index, .data = _batch(CInt(index))}
            Return 0
        End Function

        Public Shared Function btRQDBGetResult(ByRef result As Integer) As Integer
            result = _result
            Return 0
        End Function

        ''' <summary>The number of result records in the current batch.</summary>
        Public Shared Function btRQDBGetResultFieldNum(ByRef count As UInteger) As Integer
            count = CUInt(_batch.Count)
            Return 0
        End Function

        ''' <summary>Request 5 outputs data, 1 gets data, 9 gets the next batch of the result.</summary>
        Public Shared Function btRQDBExec(request As UInteger) As Integer
            If _enable <> 1 Then Return ERR_NOT_ENABLED
            ' The host counts as reachable only while the database file exists. No network check
            ' is made, and a missing file is reported as an unreachable host.
            If Not File.Exists(HostDatabase()) Then Return ERR_HOST_UNREACHABLE
            Select Case request
                Case 5UI
                    _pending.Clear()
                    _batch.Clear()
                    ' Exec 5 accepts only the INSERT_DATA request option. Any other output request
                    ' sets the result to failure but still returns 0 from the call itself.
                    _result = If(GetOption(0) = "INSERT_DATA", Insert(), RESULT_FAILED)
                Case 1UI
                    _pending.Clear()
                    _batch.Clear()
                    _result = SelectRecords()
                Case 9UI
                    If _pending.Count = 0 Then Return ERR_NO_RESULT
                    _result = TakeBatch()
                Case Else
                    Return ERR_PARAM
            End Select
            Return 0
        End Function

        Public Shared Function btRQGetEnable(ByRef status As Integer, ByRef opt As Integer) As Integer
            status = _enable
            opt = _enableOption
            Return 0
        End Function

        ''' <summary>Enabling needs the WLAN open and the host database present.</summary>
        Public Shared Function btRQSetEnable(status As Integer, opt As Integer) As Integer
            If status = 1 Then
                ' Enabling depends on the Wlan stub's IsConnected flag rather than on a real
                ' network connection.
                If Not Wlan.IsConnected Then Return ERR_NOT_ENABLED
                If Not File.Exists(HostDatabase()) Then Return ERR_HOST_UNREACHABLE
            End If
            _enable = status
            _enableOption = opt
            Return 0
        End Function

        Private Shared Function GetOption(index As Integer) As String
            Dim text As String = Nothing
            _options.TryGetValue(OptionKey(1, index), text)
            Return text
        End Function

        Private Shared Function OpenDatabase() As SqliteConnection
            Dim file As String = HostDatabase()
            If Not String.IsNullOrEmpty(_info.dbName) Then
                file = Path.Combine(Path.GetDirectoryName(file), Path.GetFileName(_info.dbName.Replace("\"c, "/"c)))
            End If
            If Not IO.File.Exists(file) Then Return Nothing
            Dim connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Return connection
        End Function

        Private Shared Function QuoteName(name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

        ''' <summary>Inserts the batch's records; the result is the number inserted, or negative.</summary>
        Private Shared Function Insert() As Integer
            Dim records As New List(Of String())
            For i As Integer = 0 To CInt(_info.newFieldNum) - 1
                Dim prop As New LibDef.BT_RQ_DBPROP()
                If Not _newProps.TryGetValue(CUInt(i), prop) Then Return RESULT_FAILED
                Dim values() As String = ParseRecord(prop.data)
                If values Is Nothing Then Return RESULT_FAILED
                records.Add(values)
            Next
            Try
                Using connection As SqliteConnection = OpenDatabase()
                    If connection Is Nothing Then Return RESULT_FAILED
                    Using transaction As SqliteTransaction = connection.BeginTransaction()
                        For Each values As String() In records
                            Using command As SqliteCommand = connection.CreateCommand()
                                Dim names As New List(Of String)
                                For j As Integer = 0 To values.Length - 1
                                    names.Add("@p" & j.ToString(CultureInfo.InvariantCulture))
                                    command.Parameters.AddWithValue(names(j), values(j))
                                Next
                                command.CommandText = "INSERT INTO " & QuoteName(_info.tblName) & " VALUES (" & String.Join(", ", names.ToArray()) & ")"
                                command.ExecuteNonQuery()
                            End Using
                        Next
                        transaction.Commit()
                    End Using
                End Using
                Return records.Count
            Catch ex As SqliteException
                Return RESULT_FAILED
            End Try
        End Function

        ''' <summary>Runs a SELECT_* request; the result is the number of records found, or negative.</summary>
        Private Shared Function SelectRecords() As Integer
            Dim kind As String = GetOption(0)
            Try
                Using connection As SqliteConnection = OpenDatabase()
                    If connection Is Nothing Then Return RESULT_FAILED
                    Dim columns As List(Of String) = ColumnNames(connection)
                    If columns.Count = 0 Then Return RESULT_FAILED
                    Using command As SqliteCommand = connection.CreateCommand()
                        Dim where As String = BuildWhere(columns, command)
                        If where Is Nothing Then Return RESULT_FAILED
                        Dim table As String = QuoteName(_info.tblName)
                        If kind = "SELECT_COUNT" Then
                            command.CommandText = "SELECT COUNT(*), MAX(ROWID) FROM " & table & " WHERE " & where
                            Using reader As SqliteDataReader = command.ExecuteReader()
                                reader.Read()
                                _pending.Enqueue(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture))
                                _options(OptionKey(1, 2)) = If(reader.IsDBNull(1), String.Empty, Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture))
                            End Using
                            TakeBatch()
                            Return 1
                        End If

                        Dim selected As New List(Of String)
                        For i As Integer = 0 To CInt(_info.newFieldNum) - 1
                            Dim prop As New LibDef.BT_RQ_DBPROP()
                            If Not _newProps.TryGetValue(CUInt(i), prop) OrElse prop.index >= CUInt(columns.Count) Then Return RESULT_FAILED
                            selected.Add(QuoteName(columns(CInt(prop.index))))
                        Next
                        If selected.Count = 0 Then columns.ForEach(Sub(c) selected.Add(QuoteName(c)))
                        Dim sql As String = "SELECT " & String.Join(", ", selected.ToArray()) & " FROM " & table & " WHERE " & where
                        Dim position As String = GetOption(1)
                        Select Case kind
                            Case "SELECT_ONE"
                                ' "maxRecordId,offset": the offset-th record, newest first, among IDs up to maxRecordId.
                                Dim offset As Integer = 0
                                If Not String.IsNullOrEmpty(position) Then
                                    Dim parts() As String = position.Split(","c)
                                    If parts.Length <> 2 Then Return RESULT_FAILED
                                    sql &= " AND ROWID <= @maxId"
                                    command.Parameters.AddWithValue("@maxId", CLng(parts(0)))
                                    offset = CInt(parts(1))
                                End If
                                sql &= " ORDER BY ROWID DESC LIMIT 1 OFFSET @offset"
                                command.Parameters.AddWithValue("@offset", offset)
                            Case "SELECT_MULTIPLE"
                                sql &= " ORDER BY ROWID"
                                If Not String.IsNullOrEmpty(position) AndAlso 0 < CInt(position) Then
                                    sql &= " LIMIT @limit"
                                    command.Parameters.AddWithValue("@limit", CInt(position))
                                End If
                            Case Else
                                Return RESULT_FAILED
                        End Select
                        command.CommandText = sql
                        Using reader As SqliteDataReader = command.ExecuteReader()
                            While reader.Read()
                                Dim values As New List(Of String)
                                For i As Integer = 0 To reader.FieldCount - 1
                                    Dim value As String = If(reader.IsDBNull(i), String.Empty, Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture))
                                    values.Add("""" & value.Replace("""", """""") & """")
                                Next
                                _pending.Enqueue(String.Join(",", values.ToArray()))
                            End While
                        End Using
                        _options(OptionKey(1, 2)) = selected.Count.ToString(CultureInfo.InvariantCulture)
                        Dim total As Integer = _pending.Count
                        TakeBatch()
                        Return total
                    End Using
                End Using
            Catch ex As SqliteException
                Return RESULT_FAILED
            Catch ex As FormatException
                Return RESULT_FAILED
            Catch ex As InvalidCastException
                Return RESULT_FAILED
            End Try
        End Function

        Private Shared Function ColumnNames(connection As SqliteConnection) As List(Of String)
            Dim names As New List(Of String)
            Using command As SqliteCommand = connection.CreateCommand()
                command.CommandText = "PRAGMA table_info(" & QuoteName(_info.tblName) & ")"
                Using reader As SqliteDataReader = command.ExecuteReader()
                    While reader.Read()
                        names.Add(reader.GetString(1))
                    End While
                End Using
            End Using
            Return names
        End Function

        ''' <summary>
        ''' Builds the WHERE clause from the key properties, adding their values to command as
        ''' parameters. Returns Nothing for a malformed condition.
        ''' </summary>
        Private Shared Function BuildWhere(columns As List(Of String), command As SqliteCommand) As String
            Dim terms As New List(Of String)
            Dim orGroup As List(Of String) = Nothing
            For i As Integer = 0 To CInt(_info.keyFieldNum) - 1
                Dim prop As New LibDef.BT_RQ_DBPROP()
                If Not _keyProps.TryGetValue(CUInt(i), prop) Then Return Nothing
                If prop.ope = OPE_OR_START Then
                    If orGroup IsNot Nothing Then Return Nothing
                    orGroup = New List(Of String)
                    Continue For
                End If
                If prop.ope = OPE_OR_END Then
                    If orGroup Is Nothing Then Return Nothing
                    ' An empty group restricts nothing.
                    If orGroup.Count > 0 Then terms.Add("(" & String.Join(" OR ", orGroup.ToArray()) & ")")
                    orGroup = Nothing
                    Continue For
                End If
                If prop.index >= CUInt(columns.Count) Then Return Nothing
                Dim name As String = "@k" & i.ToString(CultureInfo.InvariantCulture)
                Dim value As String = If(prop.data, String.Empty)
                Dim pattern As String = value.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_")
                Dim term As String = QuoteName(columns(CInt(prop.index)))
                Select Case prop.ope
                    Case OPE_EXACT
                        term &= " = " & name
                    Case OPE_FORWARD
                        term &= " LIKE " & name & " ESCAPE '\'"
                        value = pattern & "%"
                    Case OPE_BACKWARD
                        term &= " LIKE " & name & " ESCAPE '\'"
                        value = "%" & pattern
                    Case OPE_PARTIAL
                        term &= " LIKE " & name & " ESCAPE '\'"
                        value = "%" & pattern & "%"
                    Case Else
                        Return Nothing
                End Select
                command.Parameters.AddWithValue(name, value)
                If orGroup IsNot Nothing Then orGroup.Add(term) Else terms.Add(term)
            Next
            If orGroup IsNot Nothing Then Return Nothing
            If terms.Count = 0 Then Return "1"
            Return String.Join(" AND ", terms.ToArray())
        End Function

        ''' <summary>Moves the next records (up to 36 and 30000 bytes, at least one) into the current batch.</summary>
        Private Shared Function TakeBatch() As Integer
            _batch.Clear()
            Dim bytes As Integer = 0
            Dim sjis As Encoding = Encoding.GetEncoding("shift_jis")
            While _pending.Count > 0 AndAlso _batch.Count < BATCH_RECORDS
                Dim size As Integer = sjis.GetByteCount(_pending.Peek())
                If _batch.Count > 0 AndAlso BATCH_BYTES < bytes + size Then Exit While
                _batch.Add(_pending.Dequeue())
                bytes += size
            End While
            Return _batch.Count
        End Function

        ''' <summary>
        ''' Splits a record "v1","v2",... into its values ("" inside a value is one quote). Returns
        ''' Nothing when the record is not in that form.
        ''' </summary>
        Private Shared Function ParseRecord(record As String) As String()
            If String.IsNullOrEmpty(record) Then Return Nothing
            Dim values As New List(Of String)
            Dim i As Integer = 0
            While True
                If i >= record.Length OrElse record(i) <> """"c Then Return Nothing
                Dim value As New StringBuilder
                i += 1
                While True
                    If i >= record.Length Then Return Nothing
                    If record(i) = """"c Then
                        If i + 1 < record.Length AndAlso record(i + 1) = """"c Then
                            value.Append(""""c)
                            i += 2
                            Continue While
                        End If
                        i += 1
                        Exit While
                    End If
                    value.Append(record(i))
                    i += 1
                End While
                values.Add(value.ToString())
                If i = record.Length Then Return values.ToArray()
                If record(i) <> ","c Then Return Nothing
                i += 1
            End While
            Return Nothing
        End Function
    End Class

End Namespace
