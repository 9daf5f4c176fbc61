' Stand-in for Microsoft SQL Server: the TDS 7.4 wire format that System.Data.SqlClient speaks
' (packets, the tokens the client reads, the parameter and bulk-load values it writes).
Imports System.Numerics

''' <summary>
''' Decodes the client's requests and encodes replies in the TDS packet format. TdsMessage joins
''' packets, TdsReader reads parameter types and values, and TdsWriter buffers tokens that Send then
''' splits into packets. Unlike SQL Server, it reports a fixed collation, product name and version,
''' and maps every result column onto a small set of wire types.
''' </summary>
Friend Module Tds

    Public Const PT_BATCH As Byte = 1
    Public Const PT_RPC As Byte = 3
    Public Const PT_REPLY As Byte = 4
    Public Const PT_ATTENTION As Byte = 6
    Public Const PT_BULK As Byte = 7
    Public Const PT_TRANSACTION As Byte = 14
    Public Const PT_LOGIN7 As Byte = 16
    Public Const PT_PRELOGIN As Byte = 18

    Public Const TK_DONE As Byte = &HFD
    Public Const TK_DONEPROC As Byte = &HFE
    Public Const TK_DONEINPROC As Byte = &HFF
    Public Const DONE_MORE As UShort = &H1
    Public Const DONE_ERROR As UShort = &H2
    Public Const DONE_COUNT As UShort = &H10
    Public Const DONE_ATTN As UShort = &H20

    ' Latin1_General_CI_AS: LCID 1033 with the case-insensitive flags, sort id 52 (code page 1252).
    Public ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private _codePage As Encoding

    ''' <summary>VarChar values come in the code page of the collation the stand-in announces.</summary>
    Public ReadOnly Property Ansi As Encoding
        Get
            If _codePage Is Nothing Then
                Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
                _codePage = Encoding.GetEncoding(1252)
            End If
            Return _codePage
        End Get
    End Property

    Public ReadOnly Epoch As New DateTime(1, 1, 1)
    Public ReadOnly Epoch1900 As New DateTime(1900, 1, 1)

End Module

''' <summary>One request as the client sent it: the type and first status of its packets and their joined data.</summary>
Friend Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()

    ''' <summary>Reads packets up to the end-of-message bit; Nothing when the client has gone.</summary>
    Public Shared Function Read(s As Stream) As TdsMessage
        Dim msg As TdsMessage = Nothing
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not Fill(s, header, 8) Then Return Nothing
            Dim length = (CInt(header(2)) << 8) Or header(3)
            Dim data(length - 9) As Byte
            If length > 8 AndAlso Not Fill(s, data, length - 8) Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = header(0), .Status = header(1)}
            body.Write(data, 0, length - 8)
            If (header(1) And 1) = 1 Then Exit Do
        Loop
        msg.Data = body.ToArray()
        Return msg
    End Function

    Private Shared Function Fill(s As Stream, buffer As Byte(), count As Integer) As Boolean
        Dim got = 0
        While got < count
            Dim n = s.Read(buffer, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function
End Class

''' <summary>The type of a value on the wire (RPC parameter, bulk-load column).</summary>
Friend Class TdsType
    Public Code As Byte
    Public Length As Integer
    Public Precision As Byte
    Public Scale As Byte

    Public ReadOnly Property IsPlp As Boolean
        Get
            Return Length = &HFFFF AndAlso (Code = &HA7 OrElse Code = &HE7 OrElse Code = &HA5 OrElse Code = &HAF OrElse Code = &HEF OrElse Code = &HAD)
        End Get
    End Property

    ''' <summary>The same kind of column, for echoing an output parameter in the type it came in.</summary>
    Public Function AsColumn(name As String) As ColumnInfo
        Dim kind As ColKind
        ' Output parameters come back in fewer types than they were declared with: money as
        ' decimal, real as float, datetime and smalldatetime as datetime2, and character, GUID and
        ' time values as nvarchar(max). SQL Server returns each one in its declared type.
        Select Case Code
            Case &H26, &H38, &H34, &H7F, &H30
                kind = If(Length = 8 OrElse Code = &H7F, ColKind.Int8, If(Length = 4 OrElse Code = &H38, ColKind.Int4, ColKind.Int2))
            Case &H68, &H32 : kind = ColKind.Bit
            Case &H6A, &H6C, &H6E, &H3C : kind = ColKind.Dec
            Case &H6D, &H3E, &H3B : kind = ColKind.Flt8
            Case &H28 : kind = ColKind.DateOnly
            Case &H6F, &H2A, &H3D : kind = ColKind.DateTime2
            Case &HA5, &HAD : kind = ColKind.Bin
            Case Else : kind = ColKind.NStr
        End Select
        Return New ColumnInfo With {.Name = name, .Kind = kind, .Scale = If(kind = ColKind.Dec, If(Code = &H6E, CByte(4), Scale), CByte(0))}
    End Function
End Class

''' <summary>Reads the client's requests: strings, TYPE_INFO and values.</summary>
Friend Class TdsReader
    Private ReadOnly _b As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), Optional start As Integer = 0)
        _b = data
        Pos = start
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= _b.Length
        End Get
    End Property

    Public Function Peek() As Byte
        Return _b(Pos)
    End Function

    Public Function U8() As Byte
        Pos += 1
        Return _b(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(_b, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(_b, Pos - 4)
    End Function

    Public Function U32() As UInteger
        Pos += 4
        Return BitConverter.ToUInt32(_b, Pos - 4)
    End Function

    Public Function U64() As ULong
        Pos += 8
        Return BitConverter.ToUInt64(_b, Pos - 8)
    End Function

    Public Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(_b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Public Function Ucs2(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(_b, Pos, chars * 2)
        Pos += chars * 2
        Return s
    End Function

    Public Function BVarChar() As String
        Return Ucs2(U8())
    End Function

    ''' <summary>Skips ALL_HEADERS at the start of a batch or RPC request.</summary>
    Public Sub SkipAllHeaders()
        Dim total = BitConverter.ToInt32(_b, Pos)
        Pos += total
    End Sub

    Public Function TypeInfo() As TdsType
        Dim t As New TdsType With {.Code = U8()}
        Select Case t.Code
            Case &H26, &H68, &H6E, &H6D, &H6F, &H24 ' INTN BITN MONEYN FLTN DATETIMN GUID
                t.Length = U8()
            Case &H6A, &H6C ' DECIMALN NUMERICN
                t.Length = U8()
                t.Precision = U8()
                t.Scale = U8()
            Case &H28 ' DATEN
                t.Length = 3
            Case &H2A, &H29 ' DATETIME2N TIMEN
                t.Scale = U8()
            Case &HA7, &HAF, &HE7, &HEF ' BIGVARCHR BIGCHAR NVARCHAR NCHAR
                t.Length = U16()
                ' The five collation bytes are skipped, so VarChar values are always decoded in
                ' code page 1252 whatever collation the client sent, while SQL Server decodes them
                ' by that collation.
                Pos += 5 ' collation
            Case &HA5, &HAD ' BIGVARBIN BIGBINARY
                t.Length = U16()
            Case &H30 : t.Length = 1
            Case &H32 : t.Length = 1
            Case &H34 : t.Length = 2
            Case &H38 : t.Length = 4
            Case &H7F, &H3E, &H3D, &H3C : t.Length = 8
            Case Else
                ' Type codes outside this list, such as datetimeoffset, xml or sql_variant, raise
                ' NotSupportedException here, while SQL Server accepts them.
                Throw New NotSupportedException($"TDS type 0x{t.Code:X2} is not supported by the stand-in")
        End Select
        Return t
    End Function

    ''' <summary>One value of the given type; Nothing for NULL.</summary>
    Public Function Value(t As TdsType) As Object
        Dim len As Integer
        Select Case t.Code
            Case &H30, &H32, &H34, &H38, &H7F, &H3E, &H3D, &H3C
                len = t.Length ' fixed-length types carry no length
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim raw As Byte()
                If t.IsPlp Then
                    raw = Plp()
                Else
                    Dim n = U16()
                    raw = If(n = &HFFFF, Nothing, Bytes(n))
                End If
                If raw Is Nothing Then Return Nothing
                If t.Code = &HA5 OrElse t.Code = &HAD Then Return raw
                If t.Code = &HE7 OrElse t.Code = &HEF Then Return Encoding.Unicode.GetString(raw)
                Return Ansi.GetString(raw)
            Case Else
                len = U8()
        End Select
        If len = 0 Then Return Nothing
        Select Case t.Code
            Case &H26, &H30, &H34, &H38, &H7F
                Select Case len
                    Case 1 : Return CShort(U8())
                    Case 2 : Pos += 2 : Return BitConverter.ToInt16(_b, Pos - 2)
                    Case 4 : Return I32()
                    Case Else : Return CLng(U64())
                End Select
            Case &H68, &H32 : Return U8() <> 0
            Case &H6D, &H3E, &H3B
                If len = 4 Then Pos += 4 : Return CDbl(BitConverter.ToSingle(_b, Pos - 4))
                Pos += 8
                Return BitConverter.ToDouble(_b, Pos - 8)
            Case &H6E, &H3C
                If len = 4 Then Return I32() / 10000D
                Dim hi = CLng(I32())
                Dim lo = CLng(U32())
                Return ((hi << 32) Or lo) / 10000D
            Case &H6A, &H6C
                Dim positive = U8() = 1
                Dim m As New BigInteger(Bytes(len - 1).Concat({CByte(0)}).ToArray())
                Dim d = CDec(m) / CDec(BigInteger.Pow(10, t.Scale))
                Return If(positive, d, -d)
            Case &H28 : Return Epoch.AddDays(Int24())
            Case &H6F, &H3D
                If len = 4 Then
                    Dim days = U16()
                    Return Epoch1900.AddDays(days).AddMinutes(U16())
                End If
                Dim d1 = I32()
                Dim ticks = U32()
                Return Epoch1900.AddDays(d1).AddMilliseconds(Math.Floor(ticks * 10.0R / 3.0R + 0.5R)) ' as SqlDateTime reads 1/300 s
            Case &H2A
                Dim tm = Time(t.Scale, len - 3)
                Return Epoch.AddDays(Int24()).Add(tm)
            Case &H29 : Return Time(t.Scale, len)
            Case &H24 : Return New Guid(Bytes(16))
        End Select
        Throw New NotSupportedException($"TDS type 0x{t.Code:X2} is not supported by the stand-in")
    End Function

    Private Function Int24() As Integer
        Dim v = CInt(_b(Pos)) Or (CInt(_b(Pos + 1)) << 8) Or (CInt(_b(Pos + 2)) << 16)
        Pos += 3
        Return v
    End Function

    Private Function Time(scale As Byte, len As Integer) As TimeSpan
        Dim v As Long = 0
        For i = len - 1 To 0 Step -1
            v = (v << 8) Or _b(Pos + i)
        Next
        Pos += len
        For i = scale To 6
            v *= 10
        Next
        Return TimeSpan.FromTicks(v)
    End Function

    ''' <summary>A partially length-prefixed value: total length, chunks, zero terminator.</summary>
    Private Function Plp() As Byte()
        Dim total = U64()
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim chunk = CInt(U32())
            If chunk = 0 Then Exit Do
            ms.Write(_b, Pos, chunk)
            Pos += chunk
        Loop
        Return ms.ToArray()
    End Function
End Class

Friend Enum ColKind
    Int2
    Int4
    Int8
    Bit
    Dec
    Flt8
    NStr
    DateOnly
    DateTime2
    Bin
End Enum

''' <summary>A result column as the stand-in announces it in COLMETADATA (the PostgreSQL type's TDS type).</summary>
Friend Class ColumnInfo
    Public Name As String
    Public Kind As ColKind
    Public Scale As Byte
    Public Identity As Boolean

    ''' <summary>The column kind for a PostgreSQL type name; Nothing for void.</summary>
    Public Shared Function FromPostgres(name As String, typeName As String) As ColumnInfo
        Dim t = typeName.ToLowerInvariant()
        Dim k As ColKind
        If t = "integer" Then
            k = ColKind.Int4
        ElseIf t = "bigint" Then
            k = ColKind.Int8
        ElseIf t = "smallint" Then
            k = ColKind.Int2
        ElseIf t = "boolean" Then
            k = ColKind.Bit
        ElseIf t.StartsWith("numeric") OrElse t = "money" Then
            k = ColKind.Dec
        ElseIf t = "double precision" OrElse t = "real" Then
            k = ColKind.Flt8
        ElseIf t = "date" Then
            k = ColKind.DateOnly
        ElseIf t.StartsWith("timestamp") Then
            k = ColKind.DateTime2
        ElseIf t = "bytea" Then
            k = ColKind.Bin
        ElseIf t = "void" Then
            Return Nothing
        Else
            k = ColKind.NStr
        End If
        Return New ColumnInfo With {.Name = name, .Kind = k}
    End Function
End Class

''' <summary>Builds a reply: tokens into a buffer, then split into packets.</summary>
Friend Class TdsWriter
    Private ReadOnly _m As New MemoryStream()

    Public ReadOnly Property Length As Long
        Get
            Return _m.Length
        End Get
    End Property

    Public Sub Truncate(length As Long)
        _m.SetLength(length)
        _m.Position = length
    End Sub

    Public Sub U8(v As Byte)
        _m.WriteByte(v)
    End Sub

    Public Sub U16(v As Integer)
        _m.Write(BitConverter.GetBytes(CUShort(v And &HFFFF)), 0, 2)
    End Sub

    Public Sub I32(v As Integer)
        _m.Write(BitConverter.GetBytes(v), 0, 4)
    End Sub

    Public Sub U64(v As ULong)
        _m.Write(BitConverter.GetBytes(v), 0, 8)
    End Sub

    Public Sub Raw(b As Byte())
        _m.Write(b, 0, b.Length)
    End Sub

    Public Sub BVarChar(s As String)
        U8(CByte(s.Length))
        Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub USVarChar(s As String)
        U16(s.Length)
        Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>A token with a two-byte length ahead of its body.</summary>
    Private Sub Sized(token As Byte, body As Action(Of TdsWriter))
        Dim inner As New TdsWriter()
        body(inner)
        U8(token)
        U16(CInt(inner.Length))
        Raw(inner._m.ToArray())
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Sized(&HE3, Sub(w)
                        w.U8(type)
                        w.BVarChar(newValue)
                        w.BVarChar(oldValue)
                    End Sub)
    End Sub

    ''' <summary>ENVCHANGE of a transaction (8 begin, 9 commit, 10 rollback): the descriptor as new or old value.</summary>
    Public Sub EnvTransaction(type As Byte, descriptor As Long)
        Sized(&HE3, Sub(w)
                        w.U8(type)
                        If type = 8 Then w.U8(8) : w.Raw(BitConverter.GetBytes(descriptor)) : w.U8(0) Else w.U8(0) : w.U8(8) : w.Raw(BitConverter.GetBytes(descriptor))
                    End Sub)
    End Sub

    Public Sub EnvCollation()
        Sized(&HE3, Sub(w)
                        w.U8(7)
                        w.U8(5)
                        w.Raw(Collation)
                        w.U8(0)
                    End Sub)
    End Sub

    Public Sub LoginAck()
        Sized(&HAD, Sub(w)
                        w.U8(1)
                        w.Raw({&H74, 0, 0, 4}) ' TDS 7.4, high byte first
                        ' The product name and the version bytes after it are fixed, while SQL
                        ' Server reports its own build.
                        w.BVarChar("Microsoft SQL Server")
                        w.Raw({15, 0, 7, &HD0})
                    End Sub)
    End Sub

    ''' <summary>An ERROR (class 11 and up) or INFO token.</summary>
    Public Sub Message(number As Integer, cls As Byte, text As String, Optional proc As String = "")
        If text.Length > 32000 Then text = text.Substring(0, 32000)
        If proc.Length > 128 Then proc = proc.Substring(0, 128)
        Sized(If(cls > 10, CByte(&HAA), CByte(&HAB)), Sub(w)
                                                         w.I32(number)
                                                         ' The state is always written as 1, and so is the
                                                         ' LineNumber field at the end of the token. SQL
                                                         ' Server sends the error's own state and the batch
                                                         ' line that raised it.
                                                         w.U8(1)
                                                         w.U8(cls)
                                                         w.USVarChar(text)
                                                         w.BVarChar(Environment.MachineName)
                                                         w.BVarChar(proc)
                                                         w.I32(1)
                                                     End Sub)
    End Sub

    Public Sub Done(token As Byte, status As Integer, rows As Long, Optional curCmd As Integer = 0)
        U8(token)
        U16(status)
        U16(curCmd)
        U64(CULng(rows))
    End Sub

    Public Sub ReturnStatus(v As Integer)
        U8(&H79)
        I32(v)
    End Sub

    Public Sub TypeInfo(c As ColumnInfo)
        ' Every decimal column is announced with precision 38 and length 17, every string column
        ' as nvarchar(max) and every datetime2 at scale 7, whatever the source column's size. SQL
        ' Server announces each column's declared type info.
        Select Case c.Kind
            Case ColKind.Int2 : U8(&H26) : U8(2)
            Case ColKind.Int4 : U8(&H26) : U8(4)
            Case ColKind.Int8 : U8(&H26) : U8(8)
            Case ColKind.Bit : U8(&H68) : U8(1)
            Case ColKind.Dec : U8(&H6A) : U8(17) : U8(38) : U8(c.Scale)
            Case ColKind.Flt8 : U8(&H6D) : U8(8)
            Case ColKind.NStr : U8(&HE7) : U16(&HFFFF) : Raw(Collation)
            Case ColKind.DateOnly : U8(&H28)
            Case ColKind.DateTime2 : U8(&H2A) : U8(7)
            Case ColKind.Bin : U8(&HA5) : U16(&HFFFF)
        End Select
    End Sub

    Public Sub ColMetadata(cols As IList(Of ColumnInfo))
        U8(&H81)
        U16(cols.Count)
        For Each c In cols
            ' The user type is always 0 and every column is flagged nullable and updatable, while
            ' SQL Server reports each column's actual nullability and updatability.
            I32(0)
            U16(&H1 Or &H8 Or If(c.Identity, &H10, 0)) ' nullable, updatable (read/write), identity
            TypeInfo(c)
            BVarChar(c.Name)
        Next
    End Sub

    Public Sub Row(cols As IList(Of ColumnInfo), values As Object())
        U8(&HD1)
        For i = 0 To cols.Count - 1
            Value(cols(i), values(i))
        Next
    End Sub

    Public Sub ReturnValue(ordinal As Integer, name As String, c As ColumnInfo, v As Object)
        U8(&HAC)
        U16(ordinal)
        BVarChar(name)
        U8(1)
        I32(0)
        U16(&H1 Or &H8)
        TypeInfo(c)
        Value(c, v)
    End Sub

    Public Sub Value(c As ColumnInfo, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        If c.Kind = ColKind.NStr OrElse c.Kind = ColKind.Bin Then
            If isNull Then U64(&HFFFFFFFFFFFFFFFFUL) : Return
            Dim data = If(c.Kind = ColKind.Bin, DirectCast(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
            U64(CULng(data.Length))
            If data.Length > 0 Then I32(data.Length) : Raw(data)
            I32(0)
            Return
        End If
        If isNull Then U8(0) : Return
        Select Case c.Kind
            Case ColKind.Int2 : U8(2) : U16(Convert.ToInt16(v))
            Case ColKind.Int4 : U8(4) : I32(Convert.ToInt32(v))
            Case ColKind.Int8 : U8(8) : Raw(BitConverter.GetBytes(Convert.ToInt64(v)))
            Case ColKind.Bit : U8(1) : U8(If(Convert.ToBoolean(v), CByte(1), CByte(0)))
            Case ColKind.Flt8 : U8(8) : Raw(BitConverter.GetBytes(Convert.ToDouble(v)))
            Case ColKind.Dec
                Dim d = Decimal.Round(Convert.ToDecimal(v), c.Scale, MidpointRounding.AwayFromZero)
                Dim bits = Decimal.GetBits(d)
                Dim m = (New BigInteger(bits(2) And &HFFFFFFFFL) << 64) Or (New BigInteger(bits(1) And &HFFFFFFFFL) << 32) Or New BigInteger(bits(0) And &HFFFFFFFFL)
                m *= BigInteger.Pow(10, c.Scale - ((bits(3) >> 16) And &HFF))
                Dim mb = m.ToByteArray()
                Dim buf(15) As Byte
                Array.Copy(mb, buf, Math.Min(mb.Length, 16))
                U8(17)
                U8(If(d < 0, CByte(0), CByte(1)))
                Raw(buf)
            Case ColKind.DateOnly
                U8(3)
                Int24(CInt((Convert.ToDateTime(v).Date - Epoch).TotalDays))
            Case ColKind.DateTime2
                Dim dt = Convert.ToDateTime(v)
                U8(8)
                Dim t = dt.TimeOfDay.Ticks
                For i = 0 To 4
                    U8(CByte((t >> (8 * i)) And &HFF))
                Next
                Int24(CInt((dt.Date - Epoch).TotalDays))
        End Select
    End Sub

    Private Sub Int24(v As Integer)
        U8(CByte(v And &HFF))
        U8(CByte((v >> 8) And &HFF))
        U8(CByte((v >> 16) And &HFF))
    End Sub

    ''' <summary>Sends the buffer as reply packets of at most packetSize bytes.</summary>
    Public Sub Send(s As Stream, packetSize As Integer, spid As Integer, Optional type As Byte = PT_REPLY)
        Dim data = _m.ToArray()
        Dim room = packetSize - 8
        Dim offset = 0
        Dim id As Byte = 1
        Do
            Dim n = Math.Min(room, data.Length - offset)
            Dim last = offset + n >= data.Length
            Dim header As Byte() = {type, If(last, CByte(1), CByte(0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), CByte(spid >> 8), CByte(spid And &HFF), id, 0}
            s.Write(header, 0, 8)
            s.Write(data, offset, n)
            offset += n
            id = CByte((id + 1) Mod 256)
        Loop Until offset >= data.Length
        s.Flush()
    End Sub
End Class
