' Stand-in for the terminal SDK's SQLite functions (Bt.FileLib.SQLite), handing on to a real SQLite
' through Mono.Data.Sqlite. Database and command handles are positive Integers; a failing SQL step
' returns -432 and btSQLiteGetErrorCode(db) then gives the SQLite result code. Values travel as text
' (parameters are bound as text, btSQLiteCmdGetValue writes UTF-16 text plus a terminator). Device
' paths map to this machine: "\FlashDisk\BT_FILES\drv1\x.dat" becomes /FlashDisk/BT_FILES/drv1/x.dat,
' and the drive form "1:x.dat" (2: RamDisk drv2, 5: SDCard drv5), also in ATTACH, the same folder.
Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Bt.FileLib

    Public NotInheritable Class SQLite
        ''' <summary>A SQL step failed; ask btSQLiteGetErrorCode.</summary>
        Private Const ERR_SQLITE As Integer = -432
        ''' <summary>Unknown database or command handle.</summary>
        Private Const ERR_HANDLE As Integer = -1
        Private Const SQLITE_ERROR As Integer = 1

        Private Class Cmd
            Public Db As Integer
            Public Text As String
            Public Params As New SortedDictionary(Of Integer, String)
            Public Command As SqliteCommand
            Public Reader As SqliteDataReader

            Public Sub Finish()
                If Reader IsNot Nothing Then Reader.Dispose()
                If Command IsNot Nothing Then Command.Dispose()
                Reader = Nothing
                Command = Nothing
            End Sub
        End Class

        Private Shared ReadOnly _dbs As New Dictionary(Of Integer, SqliteConnection)
        Private Shared ReadOnly _errors As New Dictionary(Of Integer, Integer)
        Private Shared ReadOnly _cmds As New Dictionary(Of Integer, Cmd)
        Private Shared _nextHandle As Integer = 1

        ''' <summary>A device path (Windows form or drive form) as a path on this machine; the INI and file transfer stand-ins use it too.</summary>
        Friend Shared Function MapPath(ByVal devicePath As String) As String
            Dim p As String = devicePath
            Dim m As Match = Regex.Match(p, "^([125]):[\\/]*")
            If m.Success Then
                Dim folder As String = If(m.Groups(1).Value = "1", "\FlashDisk\BT_FILES\drv1\",
                                          If(m.Groups(1).Value = "2", "\RamDisk\BT_FILES\drv2\", "\SDCard\BT_FILES\drv5\"))
                p = folder & p.Substring(m.Length)
            End If
            Return p.Replace("\"c, "/"c)
        End Function

        ''' <summary>ATTACH names its file as the device resolves it.</summary>
        Private Shared Function MapSql(ByVal sql As String) As String
            Return Regex.Replace(sql, "(\bATTACH\s+(?:DATABASE\s+)?)([""'])(.*?)\2",
                                 Function(m) m.Groups(1).Value & "'" & MapPath(m.Groups(3).Value).Replace("'", "''") & "'",
                                 RegexOptions.IgnoreCase)
        End Function

        Private Shared Function Fail(ByVal db As Integer, ByVal ex As Exception) As Integer
            Dim sqlEx As SqliteException = TryCast(ex, SqliteException)
            _errors(db) = If(sqlEx Is Nothing, SQLITE_ERROR, CInt(sqlEx.ErrorCode))
            Return ERR_SQLITE
        End Function

        Private Shared Function NewCommand(ByVal db As Integer, ByVal sql As String) As SqliteCommand
            Dim c As SqliteCommand = _dbs(db).CreateCommand()
            c.CommandText = MapSql(sql)
            Return c
        End Function

        Public Shared Function btSQLiteOpen(ByVal path As StringBuilder) As Integer
            Dim conn As New SqliteConnection("Data Source=" & MapPath(path.ToString()) & ";Version=3")
            Try
                conn.Open()
            Catch ex As Exception
                conn.Dispose()
                Return ERR_SQLITE
            End Try
            Dim handle As Integer = _nextHandle
            _nextHandle += 1
            _dbs(handle) = conn
            _errors(handle) = 0
            Return handle
        End Function

        Public Shared Function btSQLiteClose(ByVal db As Integer) As Integer
            If Not _dbs.ContainsKey(db) Then Return ERR_HANDLE
            For Each c In _cmds.Values
                If c.Db = db Then c.Finish()
            Next
            _dbs(db).Close()
            _dbs(db).Dispose()
            _dbs.Remove(db)
            Return 0
        End Function

        Public Shared Function btSQLiteGetErrorCode(ByVal db As Integer) As Integer
            Dim code As Integer
            If _errors.TryGetValue(db, code) Then Return code
            Return ERR_HANDLE
        End Function

        Public Shared Function btSQLiteExecute(ByVal db As Integer, ByVal sql As StringBuilder) As Integer
            If Not _dbs.ContainsKey(db) Then Return ERR_HANDLE
            Try
                Using c As SqliteCommand = NewCommand(db, sql.ToString())
                    c.ExecuteNonQuery()
                End Using
                Return 0
            Catch ex As Exception
                Return Fail(db, ex)
            End Try
        End Function

        Public Shared Function btSQLiteCmdCreate(ByVal db As Integer) As Integer
            If Not _dbs.ContainsKey(db) Then Return ERR_HANDLE
            Dim handle As Integer = _nextHandle
            _nextHandle += 1
            _cmds(handle) = New Cmd With {.Db = db}
            Return handle
        End Function

        Public Shared Function btSQLiteCmdDelete(ByVal cmd As Integer) As Integer
            If Not _cmds.ContainsKey(cmd) Then Return ERR_HANDLE
            _cmds(cmd).Finish()
            _cmds.Remove(cmd)
            Return 0
        End Function

        Public Shared Function btSQLiteCmdSetCommandText(ByVal cmd As Integer, ByVal sql As StringBuilder) As Integer
            If Not _cmds.ContainsKey(cmd) Then Return ERR_HANDLE
            _cmds(cmd).Finish()
            _cmds(cmd).Text = sql.ToString()
            _cmds(cmd).Params.Clear()
            Return 0
        End Function

        ''' <summary>index 0 is the first ? of the command text.</summary>
        Public Shared Function btSQLiteCmdSetParam(ByVal cmd As Integer, ByVal index As Integer, ByVal value As StringBuilder) As Integer
            If Not _cmds.ContainsKey(cmd) OrElse index < 0 Then Return ERR_HANDLE
            _cmds(cmd).Params(index) = value.ToString()
            Return 0
        End Function

        Public Shared Function btSQLiteCmdResetParam(ByVal cmd As Integer) As Integer
            If Not _cmds.ContainsKey(cmd) Then Return ERR_HANDLE
            _cmds(cmd).Finish()
            _cmds(cmd).Params.Clear()
            Return 0
        End Function

        ''' <summary>A fresh command with the parameters bound in slot order; an unset slot is NULL.</summary>
        Private Shared Function Prepare(ByVal c As Cmd) As SqliteCommand
            c.Finish()
            Dim command As SqliteCommand = NewCommand(c.Db, c.Text)
            Dim last As Integer = If(c.Params.Count = 0, -1, c.Params.Keys.Max())
            For i As Integer = 0 To last
                Dim value As String = Nothing
                Dim p As SqliteParameter = command.CreateParameter()
                p.DbType = DbType.String
                p.Value = If(c.Params.TryGetValue(i, value), CObj(value), DBNull.Value)
                command.Parameters.Add(p)
            Next
            c.Command = command
            Return command
        End Function

        Public Shared Function btSQLiteCmdExecuteNonQuery(ByVal cmd As Integer) As Integer
            If Not _cmds.ContainsKey(cmd) OrElse Not _dbs.ContainsKey(_cmds(cmd).Db) Then Return ERR_HANDLE
            Dim c As Cmd = _cmds(cmd)
            Try
                Prepare(c).ExecuteNonQuery()
                Return 0
            Catch ex As Exception
                Return Fail(c.Db, ex)
            Finally
                c.Finish()
            End Try
        End Function

        Public Shared Function btSQLiteCmdExecuteReader(ByVal cmd As Integer) As Integer
            If Not _cmds.ContainsKey(cmd) OrElse Not _dbs.ContainsKey(_cmds(cmd).Db) Then Return ERR_HANDLE
            Dim c As Cmd = _cmds(cmd)
            Try
                c.Reader = Prepare(c).ExecuteReader()
                Return 0
            Catch ex As Exception
                c.Finish()
                Return Fail(c.Db, ex)
            End Try
        End Function

        ''' <summary>1 while a row has been read, 0 at the end (or on failure, noted for btSQLiteGetErrorCode).</summary>
        Public Shared Function btSQLiteCmdRead(ByVal cmd As Integer) As Integer
            If Not _cmds.ContainsKey(cmd) OrElse _cmds(cmd).Reader Is Nothing Then Return 0
            Try
                Return If(_cmds(cmd).Reader.Read(), 1, 0)
            Catch ex As Exception
                Fail(_cmds(cmd).Db, ex)
                Return 0
            End Try
        End Function

        Public Shared Function btSQLiteCmdGetValueCount(ByVal cmd As Integer) As Integer
            If Not _cmds.ContainsKey(cmd) OrElse _cmds(cmd).Reader Is Nothing Then Return ERR_HANDLE
            Return _cmds(cmd).Reader.FieldCount
        End Function

        ''' <summary>
        ''' Writes column col of the current row as UTF-16 text (at most len characters, NULL as empty)
        ''' followed by a 2-byte terminator, and returns the number of characters written.
        ''' </summary>
        Public Shared Function btSQLiteCmdGetValue(ByVal cmd As Integer, ByVal col As Integer, ByVal buf As IntPtr, ByVal len As UInteger) As Integer
            If Not _cmds.ContainsKey(cmd) OrElse _cmds(cmd).Reader Is Nothing Then Return ERR_HANDLE
            Dim c As Cmd = _cmds(cmd)
            Dim text As String
            Try
                text = AsText(c.Reader, col)
            Catch ex As Exception
                Return Fail(c.Db, ex)
            End Try
            Dim n As Integer = CInt(Math.Min(CUInt(text.Length), len))
            Marshal.Copy(text.ToCharArray(), 0, buf, n)
            Marshal.WriteInt16(buf, n * 2, 0)
            Return n
        End Function

        ''' <summary>
        ''' The column in SQLite's text form of the stored value. Mono.Data.Sqlite's getters check the
        ''' storage class, so the one that fits is found by trying text, then integer, then real.
        ''' </summary>
        Private Shared Function AsText(ByVal r As SqliteDataReader, ByVal col As Integer) As String
            If r.IsDBNull(col) Then Return String.Empty
            Try
                Return r.GetString(col)
            Catch ex As InvalidCastException
            End Try
            Try
                Return r.GetInt64(col).ToString(CultureInfo.InvariantCulture)
            Catch ex As InvalidCastException
            End Try
            Dim d As Double = r.GetDouble(col)
            Dim s As String = d.ToString("G15", CultureInfo.InvariantCulture)
            Return If(s.IndexOfAny(".EN".ToCharArray()) < 0 AndAlso Not Double.IsInfinity(d), s & ".0", s)
        End Function
    End Class

End Namespace
