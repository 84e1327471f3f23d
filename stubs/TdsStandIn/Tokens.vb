' Stand-in for SQL Server: the TDS tokens that answer a request, from what PostgreSQL returned (via Npgsql).
' Written from the public MS-TDS protocol documentation.
Imports System.IO
Imports System.Numerics
Imports System.Text
Imports Npgsql

Class Tokens
    ReadOnly ms As New MemoryStream()

    Function ToArray() As Byte()
        Return ms.ToArray()
    End Function
    Sub B(ParamArray v As Byte())
        ms.Write(v, 0, v.Length)
    End Sub
    Sub U16(v As Integer)
        B(v And 255, (v >> 8) And 255)
    End Sub
    Sub I32(v As Integer)
        B(BitConverter.GetBytes(v))
    End Sub
    Sub BVarChar(s As String)
        B(BVar(s))
    End Sub
    Shared Function BVar(s As String) As Byte()
        Return {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function
    Shared Function BBin(v As Byte()) As Byte()
        Return {CByte(v.Length)}.Concat(v).ToArray()
    End Function

    Sub Env(type As Byte, newV As Byte(), oldV As Byte())
        B(&HE3) : U16(1 + newV.Length + oldV.Length) : B(type) : B(newV) : B(oldV)
    End Sub

    ' DONE (0xFD), DONEPROC (0xFE), DONEINPROC (0xFF); status 1 more, 2 error, 0x10 count, 0x20 attention.
    Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        B(token) : U16(status) : U16(curCmd) : B(BitConverter.GetBytes(count))
    End Sub

    Sub ErrorToken(number As Integer, msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        Dim server = "standin"
        B(&HAA) : U16(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4)
        I32(number) : B(1, 16) : U16(msg.Length) : B(Encoding.Unicode.GetBytes(msg)) : BVarChar(server) : B(0) : I32(1)
    End Sub

    Shared Function PgMessage(ex As Exception) As String
        Dim pe = TryCast(ex, PostgresException)
        Return If(pe IsNot Nothing, pe.MessageText, ex.Message)
    End Function

    Enum Kind
        Int4
        Int8
        Dec
        Flt
        Bit
        Dtm
        Uid
        Str
    End Enum

    Shared Function KindOf(t As Type) As Kind
        If t Is GetType(Short) OrElse t Is GetType(Integer) OrElse t Is GetType(Byte) Then Return Kind.Int4
        If t Is GetType(Long) Then Return Kind.Int8
        If t Is GetType(Decimal) Then Return Kind.Dec
        If t Is GetType(Single) OrElse t Is GetType(Double) Then Return Kind.Flt
        If t Is GetType(Boolean) Then Return Kind.Bit
        If t Is GetType(DateTime) OrElse t Is GetType(DateOnly) Then Return Kind.Dtm
        If t Is GetType(Guid) Then Return Kind.Uid
        Return Kind.Str
    End Function

    ' One result set: read all rows first (numeric scale and string length are known only then).
    Sub Result(rd As NpgsqlDataReader, doneTok As Byte)
        Dim n = rd.FieldCount, kinds(n - 1) As Kind, scales(n - 1) As Integer, plp(n - 1) As Boolean
        For i = 0 To n - 1
            kinds(i) = KindOf(rd.GetFieldType(i))
            Dim tn = rd.GetDataTypeName(i), c = tn.IndexOf(","c)
            If kinds(i) = Kind.Dec AndAlso c > 0 Then Integer.TryParse(tn.Substring(c + 1).TrimEnd(")"c), scales(i))
        Next
        Dim rows As New List(Of Object())
        While rd.Read()
            Dim v(n - 1) As Object
            rd.GetValues(v)
            For i = 0 To n - 1
                If v(i) Is DBNull.Value Then Continue For
                If kinds(i) = Kind.Dec Then scales(i) = Math.Max(scales(i), (Decimal.GetBits(v(i))(3) >> 16) And 255)
                If kinds(i) = Kind.Str Then
                    v(i) = If(TypeOf v(i) Is String, v(i), Convert.ToString(v(i), Globalization.CultureInfo.InvariantCulture))
                    If v(i).Length > 4000 Then plp(i) = True
                End If
            Next
            rows.Add(v)
        End While
        B(&H81) : U16(n)
        For i = 0 To n - 1
            I32(0) : U16(1) ' user type, flags: nullable
            ' Columns are only ever described as int, bigint, decimal(38), float, bit, datetime,
            ' uniqueidentifier or nvarchar. A date, smallint, real or varchar column therefore
            ' comes back with a different type than SQL Server would give, and times are rounded
            ' to datetime's 1/300 second.
            Select Case kinds(i)
                Case Kind.Int4 : B(&H26, 4)
                Case Kind.Int8 : B(&H26, 8)
                Case Kind.Dec : B(&H6C, 17, 38, scales(i))
                Case Kind.Flt : B(&H6D, 8)
                Case Kind.Bit : B(&H68, 1)
                Case Kind.Dtm : B(&H6F, 8)
                Case Kind.Uid : B(&H24, 16)
                Case Else : B(&HE7) : U16(If(plp(i), &HFFFF, 8000)) : B(Session.Collation)
            End Select
            BVarChar(rd.GetName(i))
        Next
        For Each v In rows
            B(&HD1)
            For i = 0 To n - 1
                Value(kinds(i), scales(i), plp(i), v(i))
            Next
        Next
        Done(doneTok, &H11, &HC1, rows.Count)
    End Sub

    Sub Value(k As Kind, scale As Integer, isPlp As Boolean, v As Object)
        If v Is DBNull.Value Then
            If k <> Kind.Str Then
                B(0)
            ElseIf isPlp Then
                B(BitConverter.GetBytes(ULong.MaxValue))
            Else
                U16(&HFFFF)
            End If
            Return
        End If
        Select Case k
            Case Kind.Int4 : B(4) : I32(CInt(v))
            Case Kind.Int8 : B(8) : B(BitConverter.GetBytes(CLng(v)))
            Case Kind.Flt : B(8) : B(BitConverter.GetBytes(CDbl(v)))
            Case Kind.Bit : B(1, If(CBool(v), 1, 0))
            Case Kind.Uid : B(16) : B(CType(v, Guid).ToByteArray())
            Case Kind.Dec
                Dim bits = Decimal.GetBits(v), mag(15) As Byte
                Dim mant = (New BigInteger(CUInt(bits(2))) << 64) + (New BigInteger(CUInt(bits(1))) << 32) + New BigInteger(CUInt(bits(0)))
                mant *= BigInteger.Pow(10, scale - ((bits(3) >> 16) And 255))
                Dim mb = mant.ToByteArray()
                Array.Copy(mb, mag, Math.Min(16, mb.Length))
                B(17, If(bits(3) < 0, 0, 1)) : B(mag)
            Case Kind.Dtm
                Dim d = If(TypeOf v Is DateOnly, CType(v, DateOnly).ToDateTime(TimeOnly.MinValue), CDate(v))
                Dim days = (d.Date - New DateTime(1900, 1, 1)).Days
                Dim t = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                If t >= 25920000 Then days += 1 : t = 0
                B(8) : I32(days) : I32(CInt(t))
            Case Else
                Dim data = Encoding.Unicode.GetBytes(CStr(v))
                If isPlp Then
                    B(BitConverter.GetBytes(CLng(data.Length)))
                    If data.Length > 0 Then I32(data.Length) : B(data)
                    I32(0)
                Else
                    U16(data.Length) : B(data)
                End If
        End Select
    End Sub
End Class
