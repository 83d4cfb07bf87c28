' SqlServer: a stand-in for SQL Server, for development and tests. It speaks TDS over TCP and
' keeps the data in SQLite files.
' This file: T-SQL tokens, the split of a batch into statements, and the translation to SQLite.

' A token: W word, Q quoted name ([x] or "x"), S string, N number, P @param, V @@variable, O other.
Public Class Tk
    Public K As Char, T As String
    Sub New(k As Char, t As String)
        Me.K = k : Me.T = t
    End Sub
    Function W(ParamArray words As String()) As Boolean
        Return K = "W"c AndAlso words.Any(Function(x) x.Equals(T, StringComparison.OrdinalIgnoreCase))
    End Function
    Function O(s As String) As Boolean
        Return K = "O"c AndAlso T = s
    End Function
    Function IsName(Optional n As String = Nothing) As Boolean
        Return (K = "W"c OrElse K = "Q"c) AndAlso (n Is Nothing OrElse n.Equals(T, StringComparison.OrdinalIgnoreCase))
    End Function
End Class

Public Module TSql
    ReadOnly LexRx As New Regex("\s+|--[^\n]*|/\*[\s\S]*?(?:\*/|$)|(?<S>[Nn]?'(?:[^']|'')*'?)|(?<Q>\[(?:[^\]]|\]\])*\]?|""(?:[^""]|"""")*""?)|(?<V>@@\w+)|(?<P>@[\w#$@]*)|(?<N>(?:\d+\.?\d*|\.\d+)(?:[eE][-+]?\d+)?)|(?<W>[\p{L}_#][\p{L}\p{N}_#$@]*)|(?<O><>|<=|>=|!=|!<|!>|[\s\S])", RegexOptions.Compiled)
    ReadOnly Kinds As String() = {"S", "Q", "V", "P", "N", "W", "O"}

    Function Lex(s As String) As List(Of Tk)
        Dim r As New List(Of Tk)
        For Each m As Match In LexRx.Matches(s)
            For Each k In Kinds
                If Not m.Groups(k).Success Then Continue For
                Dim v = m.Value
                If k = "S" Then v = Regex.Replace(v, "^[Nn]?'|'$", "").Replace("''", "'")
                If k = "Q" Then v = If(v(0) = "["c, Regex.Replace(v, "^\[|\]$", "").Replace("]]", "]"), Regex.Replace(v, "^""|""$", "").Replace("""""", """"))
                r.Add(New Tk(k(0), v))
                Exit For
            Next
        Next
        Return r
    End Function

    Function Qn(s As String) As String
        Return """" & s.Replace("""", """""") & """"
    End Function

    Function Emit(s As IEnumerable(Of Tk)) As String
        Return String.Join(" ", s.Select(Function(t) If(t.K = "S"c, "'" & t.T.Replace("'", "''") & "'", If(t.K = "Q"c, Qn(t.T), t.T))))
    End Function

    ' Statements of a batch: split at ";" and where a new statement starts without one.
    Function Split(toks As List(Of Tk)) As List(Of List(Of Tk))
        Dim r As New List(Of List(Of Tk)), cur As New List(Of Tk), d = 0
        For Each t In toks
            If t.O("(") Then d += 1
            If t.O(")") Then d -= 1
            If d = 0 AndAlso cur.Count > 0 AndAlso (t.O(";") OrElse StartsNew(t, cur)) Then r.Add(cur) : cur = New List(Of Tk)
            If Not t.O(";") Then cur.Add(t)
        Next
        If cur.Count > 0 Then r.Add(cur)
        Return r
    End Function

    Function StartsNew(t As Tk, cur As List(Of Tk)) As Boolean
        Dim f = cur(0).T.ToUpperInvariant()
        If t.W("SELECT") Then
            Return ({"SET", "EXEC", "EXECUTE", "SELECT", "UPDATE", "DELETE"}.Contains(f) OrElse (f = "INSERT" AndAlso cur.Any(Function(x) x.W("VALUES")))) AndAlso
                Not cur.Last().W("UNION", "ALL", "EXCEPT", "INTERSECT")
        End If
        If t.W("SET") Then Return f <> "UPDATE"
        Return t.W("INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "EXEC", "EXECUTE", "BEGIN", "COMMIT", "ROLLBACK", "TRUNCATE")
    End Function

    ' Arguments of the parenthesis that opens at s(p); q is set to the index of its ")".
    Function Args(s As List(Of Tk), p As Integer, ByRef q As Integer) As List(Of List(Of Tk))
        Dim r As New List(Of List(Of Tk)) From {New List(Of Tk)}, d = 0
        For q = p To s.Count - 1
            If s(q).O("(") Then
                d += 1
                If d = 1 Then Continue For
            ElseIf s(q).O(")") Then
                d -= 1
                If d = 0 Then Return r
            End If
            If d = 1 AndAlso s(q).O(",") Then r.Add(New List(Of Tk)) Else r.Last().Add(s(q))
        Next
        Throw New SqlError(102, "Incorrect syntax near '('.")
    End Function

    ' A T-SQL statement as SQLite tokens.
    Function Translate(s As List(Of Tk), e As Engine) As List(Of Tk)
        Dim o As New List(Of Tk), lim As String = Nothing, i = 0
        While i < s.Count
            Dim t = s(i), nx = If(i + 1 < s.Count, s(i + 1), New Tk("O"c, ""))
            If t.IsName() AndAlso nx.O(".") AndAlso (t.IsName("dbo") OrElse t.IsName("master")) Then
                i += 2 : Continue While
            ElseIf t.IsName() AndAlso nx.O(".") AndAlso i + 2 < s.Count AndAlso (t.IsName("sys") OrElse t.IsName("INFORMATION_SCHEMA")) Then
                o.Add(New Tk("W"c, t.T & "_" & s(i + 2).T)) : i += 3 : Continue While
            ElseIf t.W("TOP") AndAlso o.Count > 0 AndAlso o.Last().W("SELECT", "DISTINCT") Then
                If nx.O("(") Then lim = s(i + 2).T : i += 4 Else lim = nx.T : i += 2
                Continue While
            ElseIf t.K = "V"c Then
                Select Case t.T.ToUpperInvariant()
                    Case "@@IDENTITY" : o.AddRange(Lex("last_insert_rowid()"))
                    ' @@TRANCOUNT is only ever 0 or 1 here. SQL Server counts each nested BEGIN
                    ' TRANSACTION, so after two of them it reports 2.
                    Case "@@TRANCOUNT" : o.Add(New Tk("N"c, If(e.InTran, "1", "0")))
                    Case "@@ROWCOUNT" : o.AddRange(Lex("changes()"))
                    ' Any other @@ variable fails here, though SQL Server defines more, such as
                    ' @@ERROR, @@VERSION and @@SPID.
                    Case Else : Throw New SqlError(137, "Must declare the scalar variable """ & t.T & """.")
                End Select
            ElseIf t.W("CONVERT", "FORMAT", "MONTH", "YEAR", "DAY", "SCOPE_IDENTITY", "ISNULL", "LEN") AndAlso nx.O("(") Then
                Dim q As Integer, a = Args(s, i + 1, q)
                Select Case t.T.ToUpperInvariant()
                    Case "CONVERT"
                        ' A third CONVERT argument, the style, is never read, so a date converted
                        ' to text keeps its stored form. SQL Server would apply the given style
                        ' code instead.
                        Dim ty = Emit(a(0)).ToLowerInvariant()
                        If Not ty.Contains("date") AndAlso Not ty.Contains("time") Then
                            o.AddRange(Lex("CAST(")) : o.AddRange(Translate(a(1), e)) : o.AddRange(Lex("AS " & ty & ")"))
                        ElseIf a(1).Count = 1 AndAlso a(1)(0).K = "S"c Then
                            o.Add(New Tk("S"c, Canon(ParseDate(a(1)(0).T))))
                        Else
                            o.AddRange(Translate(a(1), e))
                        End If
                    Case "FORMAT"
                        ' Only the yyyy, MM, dd, HH, mm and ss patterns are mapped, and a culture
                        ' argument is ignored. SQL Server's FORMAT takes any .NET format string.
                        Dim f = a(1)(0).T
                        For Each p In {"yyyy:%Y", "MM:%m", "dd:%d", "HH:%H", "mm:%M", "ss:%S"} : f = f.Replace(p.Split(":"c)(0), p.Split(":"c)(1)) : Next
                        o.AddRange(Lex("strftime(")) : o.Add(New Tk("S"c, f)) : o.Add(New Tk("O"c, ",")) : o.AddRange(Translate(a(0), e)) : o.Add(New Tk("O"c, ")"))
                    Case "MONTH", "YEAR", "DAY"
                        o.AddRange(Lex("CAST(strftime('%" & t.T.Substring(0, 1).Replace("M", "m").Replace("D", "d").Replace("y", "Y") & "',"))
                        o.AddRange(Translate(a(0), e)) : o.AddRange(Lex(") AS INTEGER)"))
                    Case "SCOPE_IDENTITY" : o.AddRange(Lex("last_insert_rowid()"))
                    Case Else
                        ' SQLite's length counts trailing spaces, while SQL Server's LEN drops
                        ' them: LEN('ab  ') is 2 there and 4 here.
                        o.Add(New Tk("W"c, If(t.W("LEN"), "length", "ifnull"))) : o.Add(nx)
                        For k = 0 To a.Count - 1
                            If k > 0 Then o.Add(New Tk("O"c, ","))
                            o.AddRange(Translate(a(k), e))
                        Next
                        o.Add(New Tk("O"c, ")"))
                End Select
                i = q
            ElseIf t.K = "S"c AndAlso o.Count > 0 AndAlso o.Last().W("AS") Then
                o.Add(New Tk("Q"c, t.T))
            Else
                o.Add(t)
            End If
            i += 1
        End While
        If lim IsNot Nothing Then o.Add(New Tk("W"c, "LIMIT")) : o.Add(New Tk("N"c, lim))
        Return o
    End Function

    ' CREATE TABLE as SQLite takes it: SQL Server types kept as declared types (they give the
    ' result columns their types), text compared without case, IDENTITY as AUTOINCREMENT.
    Function CreateTable(s As List(Of Tk)) As String
        Dim k = s.FindIndex(Function(t) t.O("(")), q As Integer
        Dim name = s(k - 1).T, cols As New List(Of String), pk As New List(Of String), ident As String = Nothing
        For Each it In Args(s, k, q)
            Dim j = If(it(0).W("CONSTRAINT"), 2, 0)
            If it(j).W("PRIMARY", "UNIQUE") Then
                Dim names = Args(it, it.FindIndex(j, Function(t) t.O("(")), q).Select(Function(a) a(0).T).ToList()
                If it(j).W("PRIMARY") Then pk.AddRange(names) Else cols.Add("UNIQUE (" & String.Join(", ", names.Select(AddressOf Qn)) & ")")
                Continue For
            End If
            Dim ty = it(1).T.ToLowerInvariant(), x = 2
            If it.Count > 2 AndAlso it(2).O("(") Then ty &= "(" & String.Join(",", Args(it, 2, x).Select(Function(a) a(0).T.ToLowerInvariant())) & ")" : x += 1
            Dim d = Qn(it(0).T) & " " & ty
            If it.Any(Function(t) t.W("IDENTITY")) Then
                d = Qn(it(0).T) & " INTEGER PRIMARY KEY AUTOINCREMENT" : ident = it(0).T
            ElseIf Regex.IsMatch(ty, "char|text|sysname") Then
                d &= " COLLATE NOCASE"
            End If
            For y = x To it.Count - 1
                If it(y).W("NOT") AndAlso y + 1 < it.Count AndAlso it(y + 1).W("NULL") Then d &= " NOT NULL"
                If it(y).W("PRIMARY") Then pk.Add(it(0).T)
                If it(y).W("DEFAULT") AndAlso y + 1 < it.Count Then
                    Dim z = y + 1
                    If it(z).O("(") Then Args(it, z, z)
                    d &= " DEFAULT " & Emit(it.Skip(y + 1).Take(z - y))
                End If
            Next
            cols.Add(d)
        Next
        If pk.Count > 0 AndAlso Not (pk.Count = 1 AndAlso pk(0).Equals(ident, StringComparison.OrdinalIgnoreCase)) Then
            cols.Add(If(ident Is Nothing, "PRIMARY KEY (", "UNIQUE (") & String.Join(", ", pk.Select(AddressOf Qn)) & ")")
        End If
        Return "CREATE TABLE " & Qn(name) & " (" & String.Join(", ", cols) & ")"
    End Function
End Module
