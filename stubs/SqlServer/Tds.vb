' SqlServer: a stand-in for SQL Server, for development and tests. It speaks TDS (the SQL Server
' wire protocol) over TCP with Mono's managed SqlClient and keeps the data in SQLite files.
' This file: TDS token writing, reading of what the client sends, and the SQL Server data types.

' One column of a result set, with its TDS type.
Public Class Col
    Public Name As String, Type As Byte, Len As Integer, Prec As Byte, Scale As Byte
    Public Nullable As Boolean = True, Identity As Boolean, Key As Boolean, Expr As Boolean
    Public Updatable As Integer = 2, Table As Integer ' Updatable: 0 read-only, 2 (the bit SqlClient reads) writable
End Class

' A result set: columns, rows, and the base tables named in browse mode.
Public Class Rs
    Public Cols As New List(Of Col), Rows As New List(Of Object()), Tables As New List(Of String)
End Class

' Type of a value read from the client (TYPE_INFO).
Public Class TI
    Public T As Byte, L As Integer, P As Byte, S As Byte
End Class

Public Module TdsTypes
    Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, MONEYN As Byte = &H6E
    Public Const DATETIMN As Byte = &H6F, DECIMALN As Byte = &H6A, NVARCHAR As Byte = &HE7
    Public Const VARBINARY As Byte = &HA5, IMAGE As Byte = &H22, PLP As Integer = &HFFFF
    ' Latin1_General_CI_AS
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public ReadOnly Day0 As New DateTime(1900, 1, 1)

    ' Text form of a date as stored in SQLite: yyyy-MM-dd at midnight, else with the time, rounded
    ' to the 1/300 s of SQL Server's datetime.
    Function Canon(d As DateTime) As String
        Dim t = CLng(Math.Round(d.TimeOfDay.Ticks / 100000.0 * 3))
        d = d.Date.AddTicks(CLng(Math.Round(t * 100000.0 / 3 / 10000)) * 10000)
        If d.TimeOfDay.Ticks = 0 Then Return d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), CultureInfo.InvariantCulture)
    End Function

    ' A date written as text: yyyy-M-d or d-M-yyyy (with - / or .), yyyyMMdd, optional time.
    Function ParseDate(s As String) As DateTime
        Dim m = Regex.Match(s.Trim(), "^(?:(\d{4})(\d\d)(\d\d)|(\d{1,4})[-/.](\d{1,2})[-/.](\d{1,4}))(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:\.(\d{1,7}))?)?)?$")
        If Not m.Success Then Throw New SqlError(241, "Conversion failed when converting date and/or time from character string.")
        Dim g = Function(i As Integer) If(m.Groups(i).Success, Integer.Parse(m.Groups(i).Value), 0)
        Dim y = g(1), mo = g(2), d = g(3)
        If Not m.Groups(1).Success Then
            ' When the first part has one or two digits, it is read as the day. So '01/02/2020'
            ' becomes 1 February 2020 here, whereas SQL Server under us_english reads the month
            ' first and gives 2 January 2020.
            If m.Groups(4).Value.Length = 4 Then y = g(4) : mo = g(5) : d = g(6) Else d = g(4) : mo = g(5) : y = g(6)
        End If
        Dim f = If(m.Groups(10).Success, Double.Parse("0." & m.Groups(10).Value, CultureInfo.InvariantCulture), 0)
        Try
            Return New DateTime(y, mo, d, g(7), g(8), g(9)).AddMilliseconds(f * 1000)
        Catch
            Throw New SqlError(242, "The conversion of a varchar data type to a datetime data type resulted in an out-of-range value.")
        End Try
    End Function

    ' The column type for a declared SQL type, or for an expression (decl empty) from its values.
    Function MakeCol(name As String, decl As String, vals As IEnumerable(Of Object)) As Col
        Dim c As New Col With {.Name = name}
        Dim m = Regex.Match(If(decl, "").ToLowerInvariant(), "^\s*(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+))?\))?")
        Dim n = If(m.Groups(2).Value = "", 0, If(m.Groups(2).Value = "max", -1, CInt(Val(m.Groups(2).Value))))
        Select Case m.Groups(1).Value
            Case "tinyint" : c.Type = INTN : c.Len = 1
            Case "smallint" : c.Type = INTN : c.Len = 2
            Case "int", "integer" : c.Type = INTN : c.Len = 4
            Case "bigint" : c.Type = INTN : c.Len = 8
            Case "bit" : c.Type = BITN : c.Len = 1
            ' smallmoney goes out as 8-byte money here; SQL Server sends it with length 4.
            Case "money", "smallmoney" : c.Type = MONEYN : c.Len = 8
            Case "decimal", "numeric"
                ' The length is always 17 here, whereas SQL Server sends 5, 9, 13 or 17 according
                ' to the precision.
                c.Type = DECIMALN : c.Len = 17 : c.Prec = CByte(If(n > 0, n, 18)) : c.Scale = CByte(Val(m.Groups(3).Value))
            ' real goes out as an 8-byte float here, while SQL Server sends it in 4 bytes.
            Case "float", "real", "double" : c.Type = FLTN : c.Len = 8
            ' datetime2, smalldatetime and date all go out as 8-byte datetime here. They therefore
            ' take its 1/300 s rounding, and a date arrives with a midnight time, whereas SQL
            ' Server sends each as its own type.
            Case "datetime", "datetime2", "smalldatetime", "date" : c.Type = DATETIMN : c.Len = 8
            ' varchar, char and uniqueidentifier all go out as nvarchar here, so a GUID column
            ' reads as a string. SQL Server sends a distinct uniqueidentifier type.
            Case "nvarchar", "varchar", "nchar", "char", "sysname", "uniqueidentifier"
                c.Type = NVARCHAR : c.Len = If(n > 0 AndAlso n <= 4000, n * 2, If(n = 0, 8000, PLP))
            Case "text", "ntext" : c.Type = NVARCHAR : c.Len = PLP
            Case "image" : c.Type = IMAGE : c.Len = Integer.MaxValue
            Case "varbinary", "binary" : c.Type = VARBINARY : c.Len = If(n > 0 AndAlso n <= 8000, n, PLP)
            Case Else
                ' An undeclared column is typed from the values it holds, whereas SQL Server types
                ' an expression from its operands. So an expression yielding doubles such as
                ' 0.123456 comes out here as money, which Fit rounds to 0.1235.
                Dim nn = vals.Where(Function(v) v IsNot Nothing AndAlso Not IsDBNull(v)).ToList()
                If nn.Count > 0 AndAlso nn.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short) Then
                    c.Type = INTN : c.Len = If(nn.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), 4, 8)
                ElseIf nn.Count > 0 AndAlso nn.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal) Then
                    c.Type = MONEYN : c.Len = 8
                ElseIf nn.Count > 0 AndAlso nn.All(Function(v) TypeOf v Is DateTime) Then
                    c.Type = DATETIMN : c.Len = 8
                ElseIf nn.Count > 0 AndAlso nn.All(Function(v) TypeOf v Is Byte()) Then
                    c.Type = VARBINARY : c.Len = PLP
                Else
                    Dim l = nn.Select(Function(v) Txt(v).Length).DefaultIfEmpty(1).Max()
                    c.Type = NVARCHAR : c.Len = If(l <= 4000, Math.Max(l, 1) * 2, PLP)
                End If
        End Select
        Return c
    End Function

    Function Txt(v As Object) As String
        If TypeOf v Is DateTime Then Return Canon(CDate(v))
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ' A value as the .NET type that goes with the column's TDS type.
    Function Fit(c As Col, v As Object) As Object
        If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
        Dim ic = CultureInfo.InvariantCulture
        Select Case c.Type
            Case INTN : Return Convert.ToInt64(v, ic)
            Case BITN : Return Convert.ToBoolean(If(TypeOf v Is String, Convert.ToInt64(v, ic), v), ic)
            Case MONEYN, DECIMALN
                Dim d = Math.Round(Convert.ToDecimal(v, ic), If(c.Type = MONEYN, 4, CInt(c.Scale)))
                If c.Type = MONEYN AndAlso Math.Abs(d) > 922337203685477D Then Throw New SqlError(8115, "Arithmetic overflow error converting expression to data type money.")
                Return d
            Case FLTN : Return Convert.ToDouble(v, ic)
            Case DATETIMN : Return If(TypeOf v Is DateTime, v, ParseDate(Txt(v)))
            Case NVARCHAR : Return Txt(v)
            Case Else : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(Txt(v)))
        End Select
    End Function

    ' A value sent by the client, as SQLite stores it: dates as canonical text, decimals as doubles.
    Function ToDb(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is DateTime Then Return Canon(CDate(v))
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Guid OrElse TypeOf v Is TimeSpan Then Return v.ToString()
        Return v
    End Function

    ' TYPE_INFO as the client writes it in RPC parameters and in bulk load metadata.
    Function ReadTI(r As TR) As TI
        Dim t As New TI With {.T = r.B()}
        Select Case t.T
            Case &H1F : t.L = 0
            Case &H30, &H32 : t.L = 1
            Case &H34 : t.L = 2
            Case &H38, &H3A, &H3B, &H7A : t.L = 4
            Case &H3C, &H3D, &H3E, &H7F : t.L = 8
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F, &H25, &H27, &H2D, &H2F : t.L = r.B()
            Case &H6A, &H6C : t.L = r.B() : t.P = r.B() : t.S = r.B()
            Case &H28 : t.L = 3
            Case &H29, &H2A, &H2B : t.S = r.B()
            Case &HA5, &HAD : t.L = r.U16()
            Case &HA7, &HAF, &HE7, &HEF : t.L = r.U16() : r.Skip(5)
            Case &H22 : t.L = r.I32()
            Case &H23, &H63 : t.L = r.I32() : r.Skip(5)
            Case Else : Throw New SqlError(8016, "The stand-in does not take values of TDS type 0x" & t.T.ToString("X2") & ".")
        End Select
        Return t
    End Function

    ' One value of the given type; Nothing for NULL.
    Function ReadVal(r As TR, t As TI) As Object
        Dim b As Byte()
        Select Case t.T
            Case &H1F : Return Nothing
            Case &H30, &H32, &H34, &H38, &H3A, &H3B, &H7A, &H3C, &H3D, &H3E, &H7F : b = r.Bytes(t.L)
            Case &HA5, &HAD, &HA7, &HAF, &HE7, &HEF
                If t.L = PLP Then
                    If r.I64() = -1 Then Return Nothing
                    Dim ms As New MemoryStream()
                    Do
                        Dim n = r.I32()
                        If n = 0 Then Exit Do
                        ms.Write(r.Bytes(n), 0, n)
                    Loop
                    b = ms.ToArray()
                Else
                    Dim n = r.U16()
                    If n = &HFFFF Then Return Nothing
                    b = r.Bytes(n)
                End If
            Case &H22, &H23, &H63
                Dim n = r.I32()
                If n = -1 Then Return Nothing
                b = r.Bytes(n)
            Case Else
                Dim n = r.B()
                If n = 0 Then Return Nothing
                b = r.Bytes(n)
        End Select
        Dim x As Long = 0
        For i = Math.Min(b.Length, 8) - 1 To 0 Step -1 : x = (x << 8) Or b(i) : Next
        Select Case t.T
            Case &H30, &H34, &H38, &H7F, &H26
                Return If(b.Length = 1, CLng(b(0)), If(b.Length = 2, CLng(BitConverter.ToInt16(b, 0)), If(b.Length = 4, CLng(BitConverter.ToInt32(b, 0)), x)))
            Case &H32, &H68 : Return b(0) <> 0
            Case &H3B, &H3E, &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H3C, &H7A, &H6E
                Return If(b.Length = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case &H3A, &H3D, &H6F
                If b.Length = 4 Then Return Day0.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return Day0.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) * 10.0 / 3)
            Case &H6A, &H6C
                Dim d As New Decimal(BitConverter.ToInt32(b, 1), If(b.Length > 5, BitConverter.ToInt32(b, 5), 0), If(b.Length > 9, BitConverter.ToInt32(b, 9), 0), b(0) = 0, t.S)
                Return d
            Case &H28 : Return DateTime.MinValue.AddDays(x)
            Case &H29, &H2A, &H2B
                Dim tl = b.Length - If(t.T = &H29, 0, If(t.T = &H2A, 3, 5)), tm As Long = 0
                For i = tl - 1 To 0 Step -1 : tm = (tm << 8) Or b(i) : Next
                Dim ts = TimeSpan.FromTicks(tm * CLng(10 ^ (7 - t.S)))
                If t.T = &H29 Then Return ts
                Dim d = DateTime.MinValue.AddDays(b(tl) Or (CInt(b(tl + 1)) << 8) Or (CInt(b(tl + 2)) << 16)).Add(ts)
                Return If(t.T = &H2A, d, d.AddMinutes(BitConverter.ToInt16(b, tl + 3)))
            Case &H24 : Return New Guid(b)
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
            Case &HA7, &HAF, &H23, &H27, &H2F : Return Encoding.GetEncoding(28591).GetString(b)
            Case Else : Return b
        End Select
    End Function
End Module

' An error that goes back to the client as an ERROR token.
Public Class SqlError
    Inherits Exception
    Public Number As Integer, Severity As Byte
    Sub New(n As Integer, msg As String, Optional sev As Byte = 16)
        MyBase.New(msg) : Number = n : Severity = sev
    End Sub
End Class

' Reads the body of a client message.
Public Class TR
    Public D As Byte(), P As Integer
    Sub New(d As Byte(), Optional p As Integer = 0)
        Me.D = d : Me.P = p
    End Sub
    Function B() As Byte
        P += 1 : Return D(P - 1)
    End Function
    Function U16() As Integer
        P += 2 : Return BitConverter.ToUInt16(D, P - 2)
    End Function
    Function I32() As Integer
        P += 4 : Return BitConverter.ToInt32(D, P - 4)
    End Function
    Function I64() As Long
        P += 8 : Return BitConverter.ToInt64(D, P - 8)
    End Function
    Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(D, P, r, 0, n) : P += n : Return r
    End Function
    Sub Skip(n As Integer)
        P += n
    End Sub
    Function Str(chars As Integer) As String
        P += chars * 2 : Return Encoding.Unicode.GetString(D, P - chars * 2, chars * 2)
    End Function
    Function BStr() As String
        Return Str(B())
    End Function
    ' ALL_HEADERS: total length, then headers; the caller needs none of them.
    Sub SkipHeaders()
        If D.Length >= 4 AndAlso BitConverter.ToInt32(D, P) >= 4 AndAlso BitConverter.ToInt32(D, P) <= 64 Then P += BitConverter.ToInt32(D, P)
    End Sub
End Class

' Builds the tokens of a server response.
Public Class TW
    Public M As New MemoryStream()
    Sub B(v As Integer)
        M.WriteByte(CByte(v And 255))
    End Sub
    Sub Bytes(b As Byte())
        M.Write(b, 0, b.Length)
    End Sub
    Sub U16(v As Integer)
        B(v) : B(v >> 8)
    End Sub
    Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Sub Str(s As String)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    Sub BStr(s As String)
        B(s.Length) : Str(s)
    End Sub
    Sub UStr(s As String)
        U16(s.Length) : Str(s)
    End Sub
    ' A token whose body starts with its length as a USHORT.
    Sub Tok(t As Integer, body As TW)
        B(t) : U16(CInt(body.M.Length)) : Bytes(body.M.ToArray())
    End Sub

    Sub Done(tok As Integer, status As Integer, cmd As Integer, count As Long)
        B(tok) : U16(status) : U16(cmd) : I64(count)
    End Sub

    Sub Env(type As Integer, nw As Byte(), old As Byte())
        Dim w As New TW
        w.B(type) : w.B(nw.Length) : w.Bytes(nw) : w.B(old.Length) : w.Bytes(old)
        Tok(&HE3, w)
    End Sub

    Sub EnvStr(type As Integer, nw As String, old As String)
        Dim w As New TW
        w.B(type) : w.BStr(nw) : w.BStr(old)
        Tok(&HE3, w)
    End Sub

    Sub Err(n As Integer, msg As String, sev As Integer)
        Dim w As New TW
        ' The line number is always 1 here, whereas SQL Server reports the line of the batch where
        ' the error arose.
        w.I32(n) : w.B(1) : w.B(sev) : w.UStr(msg) : w.BStr("SqlServer") : w.BStr("") : w.I32(1)
        Tok(&HAA, w)
    End Sub

    ' COLMETADATA, then in browse mode TABNAME and COLINFO, then the rows.
    Sub Result(rs As Rs, browse As Boolean, rows As Boolean)
        B(&H81) : U16(rs.Cols.Count)
        For Each c In rs.Cols
            I32(0)
            U16(If(c.Nullable, 1, 0) Or (c.Updatable << 2) Or If(c.Identity, &H10, 0))
            B(c.Type)
            Select Case c.Type
                Case NVARCHAR : U16(c.Len) : Bytes(Collation)
                Case VARBINARY : U16(c.Len)
                Case IMAGE : I32(c.Len) : B(1) : UStr(If(c.Table > 0, rs.Tables(c.Table - 1), ""))
                Case DECIMALN : B(c.Len) : B(c.Prec) : B(c.Scale)
                Case Else : B(c.Len)
            End Select
            BStr(c.Name)
        Next
        If browse Then
            Dim t As New TW
            For Each n In rs.Tables : t.B(1) : t.UStr(n) : Next
            Tok(&HA4, t)
            t = New TW
            For i = 0 To rs.Cols.Count - 1
                t.B(i + 1) : t.B(rs.Cols(i).Table)
                t.B(If(rs.Cols(i).Expr, 4, 0) Or If(rs.Cols(i).Key, 8, 0))
            Next
            Tok(&HA5, t)
        End If
        If Not rows Then Return
        For Each row In rs.Rows
            B(&HD1)
            For i = 0 To rs.Cols.Count - 1 : Value(rs.Cols(i), row(i)) : Next
        Next
    End Sub

    Sub Value(c As Col, v As Object)
        Dim isNull = v Is Nothing
        Select Case c.Type
            Case NVARCHAR, VARBINARY
                Dim b = If(isNull, Nothing, If(c.Type = NVARCHAR, Encoding.Unicode.GetBytes(CStr(v)), CType(v, Byte())))
                If c.Len <> PLP Then
                    If isNull Then U16(&HFFFF) Else U16(b.Length) : Bytes(b)
                ElseIf isNull Then
                    I64(-1)
                Else
                    I64(b.Length)
                    If b.Length > 0 Then I32(b.Length) : Bytes(b)
                    I32(0)
                End If
            Case IMAGE
                If isNull Then B(0) : Return
                B(16) : Bytes(New Byte(23) {}) : I32(CType(v, Byte()).Length) : Bytes(CType(v, Byte()))
            Case Else
                If isNull Then B(0) : Return
                B(c.Len)
                Select Case c.Type
                    Case INTN
                        Dim l = CLng(v)
                        For i = 0 To c.Len - 1 : B(CInt(l >> (8 * i) And 255)) : Next
                    Case BITN : B(If(CBool(v), 1, 0))
                    Case FLTN : Bytes(BitConverter.GetBytes(CDbl(v)))
                    Case MONEYN
                        Dim l = CLng(Decimal.Round(CDec(v) * 10000D))
                        I32(CInt(l >> 32)) : Bytes(BitConverter.GetBytes(CUInt(l And &HFFFFFFFFL)))
                    Case DATETIMN
                        Dim d = CDate(v), t = CLng(Math.Round(d.TimeOfDay.Ticks / 100000.0 * 3)), days = (d.Date - Day0).Days
                        If t >= 25920000 Then days += 1 : t = 0
                        I32(days) : I32(CInt(t))
                    Case DECIMALN
                        Dim bits = Decimal.GetBits(Decimal.Round(Math.Abs(CDec(v)) * CDec(10 ^ c.Scale)))
                        B(If(CDec(v) < 0, 0, 1)) : I32(bits(0)) : I32(bits(1)) : I32(bits(2)) : I32(0)
                End Select
        End Select
    End Sub
End Class
