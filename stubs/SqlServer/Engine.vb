' SqlServer: a stand-in for SQL Server, for development and tests. It speaks TDS over TCP and
' keeps the data in SQLite files.
' This file: one connection's database: runs the statements of a batch on SQLite and writes
' their results, transactions, bulk loads.

Public Class Engine
    Implements IDisposable
    Public Name As String, Cn As SqliteConnection, InTran As Boolean, FmtOnly As Boolean, Browse As Boolean
    Dim TranId As Long, BulkTable As String

    ' file Nothing: master, which has no tables of its own.
    Sub New(name As String, file As String)
        Me.Name = name
        Cn = New SqliteConnection("Data Source=" & If(file, ":memory:"))
        Cn.Open()
        Run("PRAGMA busy_timeout = 10000")
        Run("CREATE TEMP TABLE db_name_ (name sysname)")
        Run("INSERT INTO db_name_ VALUES (@n)", "@n", name)
        Run("CREATE TEMP TABLE sys_databases (name sysname COLLATE NOCASE, database_id int)")
        ' Only SQLite tables are listed, each as BASE TABLE in schema dbo, whereas SQL Server's
        ' INFORMATION_SCHEMA.TABLES also lists views, with TABLE_TYPE VIEW.
        Run("CREATE TEMP VIEW INFORMATION_SCHEMA_TABLES AS SELECT (SELECT name FROM db_name_) AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, " &
            "name COLLATE NOCASE AS TABLE_NAME, 'BASE TABLE' AS TABLE_TYPE FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%'")
    End Sub

    Function Cmd(sql As String, prm As IDictionary(Of String, Object)) As SqliteCommand
        Dim c As New SqliteCommand(sql, Cn)
        If prm IsNot Nothing Then
            For Each p In prm
                If sql.IndexOf(p.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then c.Parameters.Add(New SqliteParameter(p.Key, ToDb(p.Value)))
            Next
        End If
        Return c
    End Function

    Function Run(sql As String, ParamArray kv As Object()) As Integer
        Dim prm As New Dictionary(Of String, Object)
        For i = 0 To kv.Length - 1 Step 2 : prm(CStr(kv(i))) = kv(i + 1) : Next
        Using c = Cmd(sql, prm)
            Return c.ExecuteNonQuery()
        End Using
    End Function

    ' A schema script batch: errors stop it.
    Sub Script(sql As String)
        For Each s In Split(Lex(sql))
            Exec(s, Nothing, New TW, &HFD, 0)
        Next
    End Sub

    ' A batch, or the statement of sp_executesql (rpc): one DONE per statement; an error ends it.
    Sub Batch(sql As String, prm As IDictionary(Of String, Object), w As TW, rpc As Boolean)
        Dim sts = Split(Lex(sql)), tok = If(rpc, &HFF, &HFD)
        For n = 0 To sts.Count - 1
            Dim more = If(rpc OrElse n < sts.Count - 1, 1, 0)
            Try
                Exec(sts(n), prm, w, tok, more)
            Catch ex As Exception
                Fail(w, ex, tok, If(rpc, 1, 0))
                Exit For
            End Try
        Next
        If sts.Count = 0 AndAlso Not rpc Then w.Done(&HFD, 0, 0, 0)
        If rpc Then w.B(&H79) : w.I32(0) : w.Done(&HFE, 0, 0, 0)
    End Sub

    Shared Sub Fail(w As TW, ex As Exception, tok As Integer, more As Integer)
        Dim e = Map(ex)
        If Trace Then Console.Error.WriteLine("error " & e.Number & ": " & e.Message)
        w.Err(e.Number, e.Message, e.Severity)
        w.Done(tok, 2 Or more, 0, 0)
    End Sub

    Sub Exec(s As List(Of Tk), prm As IDictionary(Of String, Object), w As TW, tok As Integer, more As Integer)
        Dim f = s(0).T.ToUpperInvariant(), cnt As Long = -1, cc = 0
        If Trace Then Console.Error.WriteLine("[" & Name & "] " & Emit(s))
        If f = "SET" Then
            ' Any other SET option, NOCOUNT included, is accepted and ignored, so unlike SQL
            ' Server under SET NOCOUNT ON the DONE below still carries the row count.
            If s.Count > 2 AndAlso s(1).W("FMTONLY") Then FmtOnly = s(2).W("ON")
            If s.Count > 2 AndAlso s(1).W("NO_BROWSETABLE") Then Browse = s(2).W("ON")
        ElseIf {"BEGIN", "COMMIT", "ROLLBACK", "SAVE"}.Contains(f) Then
            ' BEGIN maps to 5, COMMIT to 7, ROLLBACK to 8 and SAVE to 9. Tran does nothing for 9,
            ' so SAVE TRAN sets no savepoint as SQL Server would, and a later ROLLBACK undoes the
            ' whole transaction.
            Tran(Array.IndexOf({"BEGIN", "", "COMMIT", "ROLLBACK", "SAVE"}, f) + 5, w)
        ElseIf f = "EXEC" OrElse f = "EXECUTE" Then
            Dim p = s.FindIndex(Function(t) t.T.StartsWith("sp_tablecollations", StringComparison.OrdinalIgnoreCase))
            ' Every procedure other than sp_tablecollations ends in error 2812, including system
            ' procedures that SQL Server has.
            If p < 0 Then Throw New SqlError(2812, "Could not find stored procedure '" & Emit(s.Skip(1)) & "'.")
            ' The collation columns are always NULL, whereas SQL Server gives each character
            ' column its collation.
            Dim rs = Query("SELECT cid + 1 AS colid, name, NULL AS tds_collation, NULL AS collation_name FROM pragma_table_info(@t) ORDER BY cid",
                           New Dictionary(Of String, Object) From {{"@t", Lex(s(p + 1).T).Last().T}}, Nothing, True)
            w.Result(rs, False, True) : cnt = rs.Rows.Count : cc = &HC1
        ElseIf f = "INSERT" AndAlso s.Count > 2 AndAlso s(1).W("BULK") Then
            Dim k = 2
            While k + 2 < s.Count AndAlso s(k + 1).O(".") : k += 2 : End While
            BulkTable = s(k).T
        ElseIf FmtOnly AndAlso f <> "SELECT" Then
        ElseIf f = "CREATE" AndAlso s(1).W("TABLE") Then
            Run(CreateTable(s))
        Else
            Dim t = Translate(s, Me)
            If t.Any(Function(x) x.W("sys_databases")) Then
                Run("DELETE FROM sys_databases")
                Dim names = {"master", "tempdb", "model", "msdb"}.Concat(DbNames()).ToList()
                For i = 0 To names.Count - 1 : Run("INSERT INTO sys_databases VALUES (@n, @i)", "@n", names(i), "@i", i + 1) : Next
            End If
            If f = "SELECT" OrElse f = "WITH" Then
                Dim rs = Query(Emit(t), prm, If(Browse OrElse FmtOnly, BaseTable(t), Nothing), Not FmtOnly)
                w.Result(rs, Browse, Not FmtOnly)
                If Not FmtOnly Then cnt = rs.Rows.Count
                cc = &HC1
            Else
                Using c = Cmd(Emit(t), prm)
                    Dim n = c.ExecuteNonQuery()
                    cc = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, f)
                    If cc >= 0 Then cnt = n : cc += &HC3 Else cc = 0
                End Using
            End If
        End If
        w.Done(tok, more Or If(cnt >= 0, &H10, 0), cc, Math.Max(cnt, 0))
    End Sub

    ' The single table a SELECT reads, if it reads just one.
    Shared Function BaseTable(s As List(Of Tk)) As String
        Dim d = 0, from = -1, body = False
        For i = 0 To s.Count - 1
            If s(i).O("(") Then d += 1
            If s(i).O(")") Then d -= 1
            If d > 0 Then Continue For
            If s(i).W("FROM") AndAlso from < 0 Then from = i + 1
            If s(i).W("WHERE", "GROUP", "ORDER", "HAVING", "LIMIT") Then body = True
            If s(i).W("JOIN", "UNION") OrElse (from > 0 AndAlso Not body AndAlso s(i).O(",")) Then Return Nothing
        Next
        Return If(from > 0 AndAlso from < s.Count AndAlso s(from).IsName(), s(from).T, Nothing)
    End Function

    ' Runs a query; its columns take the declared types of table columns, or types from the values.
    Function Query(sql As String, prm As IDictionary(Of String, Object), table As String, rows As Boolean) As Rs
        Dim rs As New Rs, decl As New List(Of String)
        Using c = Cmd(sql, prm), r = c.ExecuteReader()
            Dim more = r.Read()
            For i = 0 To r.FieldCount - 1
                decl.Add(If(r.GetDataTypeName(i), ""))
            Next
            While rows AndAlso more
                Dim row(r.FieldCount - 1) As Object
                For i = 0 To r.FieldCount - 1 : row(i) = r.GetValue(i) : Next
                rs.Rows.Add(row)
                more = r.Read()
            End While
            Dim info As New Dictionary(Of String, Object())(StringComparer.OrdinalIgnoreCase)
            If table IsNot Nothing Then
                Using pc = Cmd("SELECT name, type, ""notnull"", pk FROM pragma_table_info(@t)", New Dictionary(Of String, Object) From {{"@t", table}}), pr = pc.ExecuteReader()
                    While pr.Read() : info(pr.GetString(0)) = {pr.GetString(1), pr.GetInt64(2), pr.GetInt64(3)} : End While
                End Using
                If info.Count > 0 Then rs.Tables.Add(table)
            End If
            For i = 0 To r.FieldCount - 1
                Dim k = i, nm = r.GetName(i)
                Dim col = MakeCol(If(decl(i) = "" AndAlso nm.Contains("("), "", nm), decl(i), rs.Rows.Select(Function(x) x(k)))
                Dim ci As Object() = Nothing
                If decl(i) <> "" AndAlso info.TryGetValue(nm, ci) Then
                    col.Table = 1 : col.Nullable = CLng(ci(1)) = 0 : col.Key = CLng(ci(2)) > 0
                    col.Identity = col.Key AndAlso CStr(ci(0)) = "INTEGER" : col.Updatable = If(col.Identity, 0, 2)
                ElseIf table IsNot Nothing Then
                    col.Expr = True : col.Updatable = 0
                End If
                rs.Cols.Add(col)
                For Each row In rs.Rows : row(i) = Fit(col, row(i)) : Next
            Next
        End Using
        Return rs
    End Function

    ' Transaction manager requests and BEGIN/COMMIT/ROLLBACK TRAN: 5 begin, 7 commit, 8 rollback, 9 save.
    Sub Tran(kind As Integer, w As TW)
        If kind = 5 Then
            ' A BEGIN inside a transaction does not nest. SQL Server counts BEGINs and commits
            ' only at the outermost COMMIT, but here the first COMMIT commits everything.
            If Not InTran Then Run("BEGIN") : InTran = True : TranId += 1
            w.Env(8, BitConverter.GetBytes(TranId), {})
        ElseIf kind = 7 OrElse kind = 8 Then
            If Not InTran Then Throw New SqlError(If(kind = 7, 3902, 3903), "The " & If(kind = 7, "COMMIT", "ROLLBACK") & " TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            If kind = 7 Then Run("COMMIT") : InTran = False Else Rollback()
            w.Env(kind + 2, {}, BitConverter.GetBytes(TranId))
        End If
    End Sub

    ' The rows of a bulk load (COLMETADATA, ROW tokens, DONE) into the table of "insert bulk".
    Function BulkLoad(d As Byte()) As Long
        If BulkTable Is Nothing OrElse d(0) <> &H81 Then Throw New SqlError(4804, "The bulk load has no target table.")
        Dim r As New TR(d, 1), n = r.U16(), tis As New List(Of TI), names As New List(Of String), cnt = 0L
        For i = 1 To n
            r.Skip(6)
            tis.Add(ReadTI(r))
            If tis.Last().T = &H22 OrElse tis.Last().T = &H23 OrElse tis.Last().T = &H63 Then r.Skip(r.U16() * 2)
            names.Add(r.BStr())
        Next
        Dim sql = "INSERT INTO " & Qn(BulkTable) & " (" & String.Join(", ", names.Select(AddressOf Qn)) & ") VALUES (" &
                  String.Join(", ", names.Select(Function(x, k) "@p" & k)) & ")", own = Not InTran
        BulkTable = Nothing
        If own Then Run("BEGIN")
        Try
            While r.P < d.Length AndAlso d(r.P) = &HD1
                r.P += 1
                Dim prm As New Dictionary(Of String, Object)
                For k = 0 To n - 1
                    ' text and image values come with a text pointer: its length (0 for NULL), it, a timestamp
                    Dim lng = tis(k).T = &H22 OrElse tis(k).T = &H23 OrElse tis(k).T = &H63, tp = If(lng, r.B(), 0)
                    r.Skip(If(tp > 0, tp + 8, 0))
                    prm("@p" & k) = If(lng AndAlso tp = 0, Nothing, ReadVal(r, tis(k)))
                Next
                Using c = Cmd(sql, prm) : c.ExecuteNonQuery() : End Using
                cnt += 1
            End While
            If own Then Run("COMMIT")
        Catch
            If own Then Run("ROLLBACK")
            Throw
        End Try
        Return cnt
    End Function

    ' An interrupted statement may have ended the transaction already.
    Sub Rollback()
        InTran = False
        Try
            Run("ROLLBACK")
        Catch
        End Try
    End Sub

    ' Stops the statement that runs now (sqlite3_interrupt), for an ATTENTION.
    Sub Interrupt()
        Dim f = Cn.GetType().GetField("_sql", BindingFlags.NonPublic Or BindingFlags.Instance), s = f?.GetValue(Cn)
        s?.GetType().GetMethod("Cancel", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)?.Invoke(s, Nothing)
    End Sub

    ' The reset of a pooled connection.
    Sub Reset()
        If InTran Then Rollback()
        FmtOnly = False : Browse = False : BulkTable = Nothing
    End Sub

    ' An exception as the SQL Server error a client expects.
    Shared Function Map(ex As Exception) As SqlError
        If TypeOf ex Is SqlError Then Return CType(ex, SqlError)
        Dim m = ex.Message.Trim(), i = m.LastIndexOf(vbLf)
        If i >= 0 Then m = m.Substring(i + 1).Trim()
        ' A UNIQUE failure is always reported as a primary key violation, even for a unique index.
        ' Any other SQLite message becomes error 102, SQL Server's syntax-error number, and keeps
        ' SQLite's own text.
        For Each p In {"^no such table: (?:\w+\.)?(.+)|208|Invalid object name '$1'.",
                       "^no such column: (.+)|207|Invalid column name '$1'.",
                       "^table ""?(.+?)""? already exists|2714|There is already an object named '$1' in the database.",
                       "^UNIQUE constraint failed: (\w+)\..*|2627|Violation of PRIMARY KEY constraint. Cannot insert duplicate key in object 'dbo.$1'.",
                       "^NOT NULL constraint failed: (\w+)\.(\w+)|515|Cannot insert the value NULL into column '$2', table 'dbo.$1'; column does not allow nulls.",
                       "^(.*)|102|$1"}
            Dim x = p.Split("|"c)
            If Regex.IsMatch(m, x(0)) Then Return New SqlError(CInt(x(1)), Regex.Replace(m, x(0), x(2)))
        Next
        Return Nothing
    End Function

    Sub Dispose() Implements IDisposable.Dispose
        If InTran Then Rollback()
        Cn.Dispose()
    End Sub
End Class
