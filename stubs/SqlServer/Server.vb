' SqlServer: a stand-in for SQL Server, for development and tests. It speaks TDS (the SQL Server
' wire protocol) over TCP with Mono's managed SqlClient and keeps each database in a SQLite file.
'   mono SqlServer.exe <dataFolder> [port]      (port 1433 unless given; listens on 127.0.0.1)
' A database is <dataFolder>/<name>.db; a missing one is made from schema/<name>.sql beside the exe.
' This file: start-up, the databases, and one client connection (TDS messages).

Public Module Program
    Public DataDir As String, SchemaDir As String
    Public ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("SQLSERVER_TRACE") = "1"
    ReadOnly DbLock As New Object()
    Const Ci As StringComparison = StringComparison.OrdinalIgnoreCase

    Function Main(args As String()) As Integer
        If args.Length < 1 Then Console.Error.WriteLine("usage: mono SqlServer.exe <dataFolder> [port]") : Return 2
        DataDir = Path.GetFullPath(args(0))
        Directory.CreateDirectory(DataDir)
        SchemaDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema")
        For Each f In If(Directory.Exists(SchemaDir), Directory.GetFiles(SchemaDir, "*.sql"), {})
            DbPath(Path.GetFileNameWithoutExtension(f))
        Next
        Dim port = If(args.Length > 1, Integer.Parse(args(1)), 1433), l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Console.WriteLine("SqlServer stand-in listening on 127.0.0.1," & port & "; data in " & DataDir)
        Do
            Dim s As New Session(l.AcceptTcpClient())
            Dim t As New Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    Function DbNames() As IEnumerable(Of String)
        Return Directory.GetFiles(DataDir).Where(Function(f) f.EndsWith(".db", Ci)).Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase)
    End Function

    ' The SQLite file of a database (name without case), made from its schema script when missing;
    ' Nothing when there is neither.
    Function DbPath(name As String) As String
        SyncLock DbLock
            Dim n = DbNames().FirstOrDefault(Function(x) x.Equals(name, Ci))
            If n IsNot Nothing Then Return Path.Combine(DataDir, n & ".db")
            Dim s = If(Directory.Exists(SchemaDir), Directory.GetFiles(SchemaDir, "*.sql"), {}).FirstOrDefault(Function(x) Path.GetFileNameWithoutExtension(x).Equals(name, Ci))
            If s Is Nothing Then Return Nothing
            Dim f = Path.Combine(DataDir, Path.GetFileNameWithoutExtension(s) & ".db")
            Try
                Using e As New Engine(Path.GetFileNameWithoutExtension(s), f)
                    For Each b In Regex.Split(File.ReadAllText(s), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        e.Script(b)
                    Next
                End Using
            Catch
                File.Delete(f)
                Throw
            End Try
            Return f
        End SyncLock
    End Function
End Module

' One client connection: reads TDS messages, answers each.
Public Class Session
    ReadOnly C As TcpClient, S As NetworkStream
    Dim Pk As Integer = 4096, NextPk As Integer, E As Engine

    Sub New(c As TcpClient)
        Me.C = c : S = c.GetStream()
    End Sub

    Sub Run()
        Dim q As New BlockingCollection(Of Object())
        Dim rt As New Thread(Sub() ReadAll(q)) With {.IsBackground = True}
        rt.Start()
        Try
            Do
                Dim m = q.Take(), w As New TW, go = True
                If m Is Nothing Then Exit Do
                Dim typ = CByte(m(0)), d = CType(m(2), Byte())
                Try
                    If (CByte(m(1)) And &H18) <> 0 AndAlso E IsNot Nothing Then E.Reset()
                    Select Case typ
                        Case &H12 : PreLogin(w)
                        Case &H10 : go = Login(d, w)
                        Case 1
                            Dim r As New TR(d)
                            r.SkipHeaders()
                            E.Batch(r.Str((d.Length - r.P) \ 2), Nothing, w, False)
                        Case 3 : Rpc(d, w)
                        Case &HE
                            Dim r As New TR(d)
                            r.SkipHeaders()
                            E.Tran(r.U16(), w)
                            w.Done(&HFD, 0, 0, 0)
                        Case 7 : w.Done(&HFD, &H10, 0, E.BulkLoad(d))
                        Case 6 : w.Done(&HFD, &H20, 0, 0)
                        Case Else : Throw New SqlError(4014, "Unknown TDS message type " & typ & ".")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    w = New TW
                    Engine.Fail(w, ex, &HFD, 0)
                End Try
                Send(w)
                If NextPk > 0 Then Pk = NextPk : NextPk = 0
                If Not go Then Exit Do
            Loop
        Catch ex As Exception
            If Trace Then Console.Error.WriteLine(ex.Message)
        Finally
            If E IsNot Nothing Then E.Dispose()
            C.Close()
        End Try
    End Sub

    ' Reads the client's messages while the previous one runs, so that an ATTENTION can stop it.
    Sub ReadAll(q As BlockingCollection(Of Object()))
        Try
            Do
                Dim typ, st As Byte, d = Receive(typ, st)
                If d Is Nothing Then Exit Do
                If Trace Then Console.Error.WriteLine("message " & typ & " status " & st & " length " & d.Length)
                If typ = 6 AndAlso E IsNot Nothing Then E.Interrupt()
                q.Add({typ, st, d})
            Loop
        Catch
        End Try
        q.Add(Nothing)
    End Sub

    ' One message: the packets up to the one with the end-of-message status bit.
    Function Receive(ByRef typ As Byte, ByRef st As Byte) As Byte()
        Dim ms As New MemoryStream(), h(7) As Byte, first = True
        Do
            If Not Fill(h, 8) Then Return Nothing
            If first Then typ = h(0) : st = h(1) : first = False
            Dim b((CInt(h(2)) << 8 Or h(3)) - 9) As Byte
            If Not Fill(b, b.Length) Then Return Nothing
            ms.Write(b, 0, b.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Function Fill(b As Byte(), n As Integer) As Boolean
        Dim o = 0
        While o < n
            Dim k = S.Read(b, o, n - o)
            If k <= 0 Then Return False
            o += k
        End While
        Return True
    End Function

    Sub Send(w As TW)
        Dim d = w.M.ToArray(), o = 0, id = 1
        Do
            Dim n = Math.Min(Pk - 8, d.Length - o), p(n + 7) As Byte
            p(0) = 4 : p(1) = CByte(If(o + n >= d.Length, 1, 0)) : p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And 255)
            p(5) = 51 : p(6) = CByte(id And 255)
            Array.Copy(d, o, p, 8, n)
            S.Write(p, 0, p.Length)
            o += n : id += 1
        Loop While o < d.Length
    End Sub

    ' VERSION, ENCRYPTION (not supported: nothing is encrypted), INSTOPT, THREADID, MARS.
    Sub PreLogin(w As TW)
        Dim lens = {6, 1, 1, 4, 1}, off = 26
        For i = 0 To 4
            w.B(i) : w.B(off >> 8) : w.B(off) : w.B(0) : w.B(lens(i)) : off += lens(i)
        Next
        w.B(&HFF) : w.Bytes({12, 0, 7, &HD0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
    End Sub

    ' LOGIN7: any user and password; the database is the Initial Catalog.
    Function Login(d As Byte(), w As TW) As Boolean
        Dim db = New TR(d, BitConverter.ToUInt16(d, 68)).Str(BitConverter.ToUInt16(d, 70)), f As String = Nothing
        If db = "" Then db = "master"
        If Not db.Equals("master", StringComparison.OrdinalIgnoreCase) Then
            f = DbPath(db)
            If f Is Nothing Then
                w.Err(4060, "Cannot open database """ & db & """ requested by the login. The login failed.", 11)
                w.Done(&HFD, 2, 0, 0)
                Return False
            End If
            db = Path.GetFileNameWithoutExtension(f)
        Else
            db = "master"
        End If
        E = New Engine(db, f)
        Dim size = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(d, 8)))
        w.EnvStr(1, db, "master")
        w.Env(7, Collation, {})
        w.EnvStr(2, "us_english", "")
        w.EnvStr(4, size.ToString(), Pk.ToString())
        Dim a As New TW
        a.B(1) : a.Bytes({&H74, 0, 0, 4}) : a.BStr("Microsoft SQL Server") : a.Bytes({12, 0, 7, &HD0})
        w.Tok(&HAD, a)
        w.Done(&HFD, 0, 0, 0)
        NextPk = size
        Return True
    End Function

    ' RPC: sp_executesql with its statement, its parameter list and the parameters.
    Sub Rpc(d As Byte(), w As TW)
        Dim r As New TR(d)
        r.SkipHeaders()
        Dim nl = r.U16(), proc = If(nl = &HFFFF, "#" & r.U16(), r.Str(nl)), ps As New List(Of KeyValuePair(Of String, Object))
        r.Skip(2)
        While r.P < d.Length
            Dim nm = r.BStr()
            r.Skip(1)
            ps.Add(New KeyValuePair(Of String, Object)(nm, ReadVal(r, ReadTI(r))))
        End While
        ' Only sp_executesql runs here, whether named or given as procedure ID 10; any other
        ' procedure raises error 2812. SQL Server, by contrast, runs any stored procedure that
        ' exists, such as sp_prepare or a user's own.
        If proc <> "#10" AndAlso Not proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Throw New SqlError(2812, "Could not find stored procedure '" & proc & "'.")
        End If
        Dim prm As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each p In ps.Skip(2) : prm(p.Key) = p.Value : Next
        E.Batch(CStr(ps(0).Value), prm, w, True)
    End Sub
End Class
