' Stand-in for SQL Server: speaks TDS 7.4 (as Mono's SqlClient does) on 127.0.0.1 and hands every statement
' to PostgreSQL (Npgsql), one PostgreSQL session per client connection. Written from the public MS-TDS
' documentation. Only [brackets] are translated; what else T-SQL needs comes from ../pg_shim.sql.
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Npgsql
Imports NpgsqlTypes

Module Program
    Public PgConnString As String

    Sub Main()
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim tdsPort = Integer.Parse(If(Environment.GetEnvironmentVariable("ACTPAYEE_TDS_PORT"), "14330"))
        Dim pgPort = If(Environment.GetEnvironmentVariable("ACTPAYEE_PG_PORT"), "54330")
        PgConnString = $"Host=127.0.0.1;Port={pgPort};Database=actpayee;Username=postgres;Maximum Pool Size=190"
        Dim listener As New TcpListener(IPAddress.Loopback, tdsPort) : listener.Start()
        Console.WriteLine($"SQL Server stand-in: TDS on 127.0.0.1:{tdsPort} -> PostgreSQL 127.0.0.1:{pgPort}/actpayee")
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Thread(Sub() Call New Session(client).Run()) With {.IsBackground = True}.Start()
        Loop
    End Sub
End Module

' One client connection: reads TDS messages, answers with token streams.
Class Session
    Const PacketSize As Integer = 4096
    ' Chinese_Taiwan_Stroke_CI_AS: LCID 0x0404, flags CI/AS/KI/WI, sort id 0 -> code page 950 for VarChar.
    Public Shared ReadOnly Collation As Byte() = {&H4, &H4, &HD0, &H0, &H0}
    Shared lastTx As Long
    ReadOnly client As TcpClient
    ReadOnly net As NetworkStream
    Dim pg As NpgsqlConnection
    Dim tx As NpgsqlTransaction
    Dim txId As Byte() = New Byte(7) {}

    Sub New(c As TcpClient)
        client = c : net = c.GetStream()
    End Sub

    Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim m = ReadMessage(type, status)
                If m Is Nothing Then Exit Do
                ' Only the open transaction is rolled back here. SQL Server's reset of a pooled
                ' connection also clears session settings and temporary tables, but these stay on
                ' this PostgreSQL session.
                If (status And 8) <> 0 Then EndTx(False) ' reset connection (pool reuse)
                Dim o As New Tokens()
                Select Case type
                    Case &H12 : o.B(0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2) ' VERSION, ENCRYPTION=not supported
                    Case &H10 : Login(m, o)
                    Case &H1 : Execute(Encoding.Unicode.GetString(m, SkipHeaders(m), m.Length - SkipHeaders(m)), Nothing, o, False)
                    Case &H3 : Rpc(m, o)
                    Case &HE : TransMgr(m, o)
                    Case &H6 : o.Done(&HFD, &H20, 0, 0) ' attention
                    Case Else : Exit Do
                End Select
                Send(o.ToArray())
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("connection ended: " & ex.Message)
        Finally
            client.Dispose()
            pg?.Dispose()
        End Try
    End Sub

    Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim r = net.Read(b, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return b
    End Function

    Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream(), first = True
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            Dim body = ReadExact(((CInt(h(2)) << 8) Or h(3)) - 8)
            If body Is Nothing Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Sub Send(data As Byte())
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = If(pos + n >= data.Length, 1, 0) : p(2) = (n + 8) >> 8 : p(3) = (n + 8) And 255 : p(6) = id And 255
            Array.Copy(data, pos, p, 8, n)
            net.Write(p, 0, p.Length)
            pos += n : id += 1
        Loop While pos < data.Length
    End Sub

    Shared Function SkipHeaders(m As Byte()) As Integer
        Return BitConverter.ToInt32(m, 0) ' ALL_HEADERS: total length includes itself
    End Function

    ''' <summary>
    ''' The user name and password in the login are never read, so any login succeeds once
    ''' PostgreSQL opens. SQL Server checks them.
    ''' </summary>
    Sub Login(m As Byte(), o As Tokens)
        Dim dbLen = BitConverter.ToUInt16(m, 70)
        ' The requested database name is only echoed back in the ENVCHANGE. The connection always
        ' goes to the database in PgConnString, whereas SQL Server switches to the requested
        ' database or fails the login.
        Dim db = If(dbLen > 0, Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), dbLen * 2), "actpayee")
        Try
            pg = New NpgsqlConnection(PgConnString) : pg.Open()
        Catch ex As Exception
            o.ErrorToken(18456, "Login failed: PostgreSQL: " & ex.Message) : o.Done(&HFD, 2, 0, 0)
            Return
        End Try
        o.Env(1, Tokens.BVar(db), Tokens.BVar("master"))
        o.Env(7, Tokens.BBin(Collation), {0})
        Dim prog = "SQL Server stand-in (PostgreSQL)"
        o.B(&HAD) : o.U16(10 + prog.Length * 2) : o.B(1, &H74, 0, 0, 4) : o.BVarChar(prog) : o.B(16, 0, 0, 1)
        ' The packet size is fixed at 4096 whatever size the login asked for. SQL Server normally
        ' grants the size the client requests.
        o.Env(4, Tokens.BVar(PacketSize.ToString()), Tokens.BVar(PacketSize.ToString()))
        o.Done(&HFD, 0, 0, 0)
    End Sub

    Sub Rpc(m As Byte(), o As Tokens)
        Dim r As New ParamReader(m, SkipHeaders(m))
        Dim nameLen = r.U16(), proc = If(nameLen = &HFFFF, r.U16().ToString(), r.Str(nameLen))
        r.U16() ' option flags
        Dim sql As String = Nothing, ps As New List(Of NpgsqlParameter), i = 0
        Try
            While r.Pos < m.Length AndAlso m(r.Pos) < &H80
                Dim name = r.Str(r.U8())
                r.U8() ' status flags
                Dim p = r.Param()
                If i = 0 Then
                    sql = If(TypeOf p.Value Is String, p.Value, "")
                ElseIf i > 1 Then
                    p.ParameterName = name : ps.Add(p)
                End If
                i += 1
            End While
            ' Any other stored procedure call is refused here, while SQL Server runs it.
            ' Parameters marked for output get no RETURNVALUE token either, only the return status
            ' 0 written in Execute.
            If proc <> "10" AndAlso Not proc.ToLowerInvariant().EndsWith("sp_executesql") Then Throw New NotSupportedException("stand-in runs only sp_executesql, not " & proc)
        Catch ex As Exception
            o.ErrorToken(50000, ex.Message) : o.Done(&HFE, 2, 0, 0)
            Return
        End Try
        Execute(sql, ps, o, True)
    End Sub

    Sub TransMgr(m As Byte(), o As Tokens)
        Dim p = SkipHeaders(m)
        Try
            Select Case BitConverter.ToUInt16(m, p)
                Case 5
                    ' The isolation level sent with the begin request is ignored here. Savepoint
                    ' requests fall to the refusal below, although SQL Server supports both.
                    If tx Is Nothing Then tx = pg.BeginTransaction() : txId = BitConverter.GetBytes(Interlocked.Increment(lastTx))
                    o.Env(8, Tokens.BBin(txId), {0})
                Case 7 : EndTx(True) : o.Env(9, {0}, Tokens.BBin(txId))
                Case 8 : EndTx(False) : o.Env(10, {0}, Tokens.BBin(txId))
                Case Else : Throw New NotSupportedException("transaction request not supported")
            End Select
            o.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            o.ErrorToken(50000, Tokens.PgMessage(ex)) : o.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    Sub EndTx(commit As Boolean)
        If tx Is Nothing Then Return
        Try
            If commit Then tx.Commit() Else tx.Rollback()
        Finally
            tx.Dispose() : tx = Nothing
        End Try
    End Sub

    ' Runs a batch; each result set goes back as COLMETADATA, ROWs, DONE; row counts of changes in DONE_COUNT.
    Sub Execute(sql As String, ps As List(Of NpgsqlParameter), o As Tokens, isRpc As Boolean)
        Dim doneTok As Byte = If(isRpc, &HFF, &HFD)
        Try
            If pg.State <> ConnectionState.Open AndAlso tx Is Nothing Then pg.Close() : pg.Open()
            Using cmd As New NpgsqlCommand(Translate(sql), pg)
                If ps IsNot Nothing Then cmd.Parameters.AddRange(ps.ToArray())
                Using rd = cmd.ExecuteReader()
                    Do
                        If rd.FieldCount > 0 Then o.Result(rd, doneTok)
                    Loop While rd.NextResult()
                    If rd.RecordsAffected >= 0 Then o.Done(doneTok, &H11, 0, rd.RecordsAffected)
                End Using
            End Using
            If isRpc Then o.B(&H79) : o.I32(0) : o.Done(&HFE, 0, 0, 0) Else o.Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            ' Every database error is reported as number 50000 with the PostgreSQL text, not under
            ' SQL Server's own error numbers. Code that tests SqlException.Number for a particular
            ' error, such as a duplicate key, will not see that number here.
            o.ErrorToken(50000, Tokens.PgMessage(ex))
            o.Done(If(isRpc, &HFE, &HFD), 2, 0, 0)
        End Try
    End Sub

    ' [Name] -> "name" (ASCII letters lowered), leaving string literals and -- comments alone.
    Shared Function Translate(sql As String) As String
        Dim sb As New StringBuilder(sql.Length), i = 0
        While i < sql.Length
            Dim c = sql(i), j = i + 1
            If c = "'"c Then
                j = sql.IndexOf("'"c, i + 1) + 1
            ElseIf c = "-"c AndAlso j < sql.Length AndAlso sql(j) = "-"c Then
                j = sql.IndexOf(ControlChars.Lf, i) + 1
            ElseIf c = "["c AndAlso sql.IndexOf("]"c, i) > 0 Then
                j = sql.IndexOf("]"c, i)
                sb.Append(""""c)
                For Each ch In sql.Substring(i + 1, j - i - 1)
                    sb.Append(If(ch >= "A"c AndAlso ch <= "Z"c, Char.ToLowerInvariant(ch), ch))
                Next
                sb.Append(""""c) : i = j + 1 : Continue While
            End If
            If j <= 0 Then j = sql.Length
            sb.Append(sql, i, j - i) : i = j
        End While
        Return sb.ToString()
    End Function
End Class

' Reads RPC parameters (TYPE_INFO + value) into Npgsql parameters.
Class ParamReader
    ReadOnly m As Byte()
    Public Pos As Integer
    Sub New(msg As Byte(), start As Integer)
        m = msg : Pos = start
    End Sub
    Function U8() As Integer
        Pos += 1 : Return m(Pos - 1)
    End Function
    Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(m, Pos - 2)
    End Function
    Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(m, Pos, b, 0, n) : Pos += n : Return b
    End Function
    Function Str(chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function
    Function Plp() As Byte()
        Dim total = BitConverter.ToUInt64(m, Pos) : Pos += 8
        If total = UInt64.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = BitConverter.ToInt32(m, Pos) : Pos += 4
            If n = 0 Then Return ms.ToArray()
            ms.Write(m, Pos, n) : Pos += n
        Loop
    End Function
    Shared Function CodePage(coll As Byte()) As Encoding
        Dim lcid = coll(0) Or (CInt(coll(1)) << 8)
        Return Encoding.GetEncoding(If(coll(4) <> 0, 1252, If(lcid = &H404, 950, If(lcid = &H804, 936, 1252))))
    End Function

    Function Param() As NpgsqlParameter
        Dim t = U8(), v As Object = DBNull.Value, len As Integer
        Select Case t
            Case &H30, &H32 : v = Fixed(t, 1)
            Case &H34 : v = Fixed(t, 2)
            Case &H38, &H3B, &H7A, &H3A : v = Fixed(t, 4)
            Case &H7F, &H3E, &H3C, &H3D : v = Fixed(t, 8)
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 ' INTN BITN FLTN MONEYN DATETIMEN GUID
                U8() : len = U8()
                If len > 0 Then v = Fixed(t, len)
            Case &H6A, &H6C, &H37, &H3F ' DECIMALN NUMERICN
                U8() : U8()
                Dim scale = U8()
                len = U8()
                If len > 0 Then
                    Dim sign = U8(), mag(15) As Byte
                    Array.Copy(Bytes(len - 1), mag, len - 1)
                    v = New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), sign = 0, scale)
                End If
            Case &H28 ' DATE
                len = U8()
                If len > 0 Then v = Days3()
            Case &H2A ' DATETIME2
                Dim scale = U8()
                len = U8()
                If len > 0 Then
                    Dim tb = Bytes(len - 3), tv As Long = 0
                    For k = tb.Length - 1 To 0 Step -1 : tv = (tv << 8) Or tb(k) : Next
                    v = Days3().AddTicks(tv * CLng(Math.Pow(10, 7 - scale)))
                End If
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR NCHAR VARCHAR CHAR
                Dim maxLen = U16(), coll = Bytes(5)
                Dim enc = If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, CodePage(coll))
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = Plp()
                Else
                    len = U16()
                    data = If(len = &HFFFF, Nothing, Bytes(len))
                End If
                If data IsNot Nothing Then v = enc.GetString(data)
            Case Else
                Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " not supported by the stand-in")
        End Select
        Dim p As New NpgsqlParameter() With {.Value = v}
        Select Case True
            Case TypeOf v Is String, v Is DBNull.Value : p.NpgsqlDbType = NpgsqlDbType.Unknown
            Case TypeOf v Is Long : p.NpgsqlDbType = NpgsqlDbType.Bigint
            Case TypeOf v Is Integer, TypeOf v Is Short, TypeOf v Is Byte : p.Value = CInt(v) : p.NpgsqlDbType = NpgsqlDbType.Integer
            Case TypeOf v Is Decimal : p.NpgsqlDbType = NpgsqlDbType.Numeric
            Case TypeOf v Is Double, TypeOf v Is Single : p.Value = CDbl(v) : p.NpgsqlDbType = NpgsqlDbType.Double
            Case TypeOf v Is Boolean : p.NpgsqlDbType = NpgsqlDbType.Boolean
            Case TypeOf v Is DateTime : p.NpgsqlDbType = NpgsqlDbType.Timestamp
            Case Else : p.NpgsqlDbType = NpgsqlDbType.Uuid
        End Select
        Return p
    End Function

    Function Days3() As DateTime
        Return New DateTime(1, 1, 1).AddDays(U8() Or (U8() << 8) Or (U8() << 16))
    End Function

    Function Fixed(t As Integer, len As Integer) As Object
        Dim b = Bytes(len)
        Select Case t
            Case &H32, &H68 : Return b(0) <> 0
            Case &H3B, &H3E, &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H3C, &H7A, &H6E
                Return If(len = 4, BitConverter.ToInt32(b, 0), (CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case &H3D, &H3A, &H6F
                If len = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
            Case &H24 : Return New Guid(b)
        End Select
        Select Case len
            Case 1 : Return CInt(b(0))
            Case 2 : Return CInt(BitConverter.ToInt16(b, 0))
            Case 4 : Return BitConverter.ToInt32(b, 0)
            Case Else : Return BitConverter.ToInt64(b, 0)
        End Select
    End Function
End Class
