' Stands in for Microsoft SQL Server: the TDS wire format (packets, tokens and data types) that
' System.Data.SqlClient speaks, in the parts that Mono's SqlClient uses.
Imports System.Net.Sockets
Imports System.Numerics

''' <summary>A column or parameter type as TDS describes it (TYPE_INFO).</summary>
Public Class TdsColumn
    Public Name As String = ""
    Public Type As Byte
    Public MaxLen As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Flags As UShort = &H9 ' nullable, read/write

    Public ReadOnly Property IsPlp As Boolean
        Get
            Return MaxLen = &HFFFF AndAlso (Type = &HE7 OrElse Type = &HA7 OrElse Type = &HA5 OrElse
                                             Type = &HAD OrElse Type = &HEF OrElse Type = &HAF)
        End Get
    End Property
End Class

''' <summary>Packets on the socket: a message is one or more packets, the last with status EOM.</summary>
Public Class TdsPackets
    Private ReadOnly stream As NetworkStream
    Public PacketSize As Integer = 4096

    Public Sub New(s As NetworkStream)
        stream = s
    End Sub

    ''' <summary>Reads one whole message; Nothing when the client has gone.</summary>
    Public Function ReadMessage(ByRef type As Byte, ByRef firstStatus As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim first = True
        Do
            Dim header = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            Dim length = (CInt(header(2)) << 8) Or header(3)
            Dim payload = ReadExactly(length - 8)
            If payload Is Nothing Then Return Nothing
            If first Then type = header(0) : firstStatus = header(1) : first = False
            body.Write(payload, 0, payload.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        Return body.ToArray()
    End Function

    Private Function ReadExactly(n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim r As Integer
            Try
                r = stream.Read(buf, got, n - got)
            Catch ex As IOException
                Return Nothing
            End Try
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return buf
    End Function

    Public Sub WriteMessage(type As Byte, data As Byte())
        Dim max = PacketSize - 8
        Dim pos = 0
        Dim packetId As Byte = 1
        Do
            Dim n = Math.Min(max, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = type
            packet(1) = If(last, CByte(1), CByte(0))
            packet(2) = CByte((n + 8) >> 8)
            packet(3) = CByte((n + 8) And &HFF)
            ' Bytes 4 and 5 of each header (SPID) are left zero here, whereas SQL Server puts the
            ' session's process ID there in every packet it sends.
            packet(6) = packetId
            Array.Copy(data, pos, packet, 8, n)
            stream.Write(packet, 0, packet.Length)
            packetId = CByte((packetId + 1) Mod 256)
            pos += n
            If last Then Exit Do
        Loop
        stream.Flush()
    End Sub
End Class

''' <summary>Reads the client's requests: RPC parameters, bulk-load rows, login fields.</summary>
Public Class TdsReader
    Private ReadOnly b As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        b = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= b.Length
        End Get
    End Property

    Public Function Peek() As Byte
        Return b(Pos)
    End Function

    Public Function ReadByte() As Byte
        Pos += 1
        Return b(Pos - 1)
    End Function

    Public Function ReadUInt16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(b, Pos - 2)
    End Function

    Public Function ReadInt32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(b, Pos - 4)
    End Function

    Public Function ReadBytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Array.Copy(b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Public Function ReadUnicode(chars As Integer) As String
        Pos += chars * 2
        Return Encoding.Unicode.GetString(b, Pos - chars * 2, chars * 2)
    End Function

    Public Function ReadBVarChar() As String
        Return ReadUnicode(ReadByte())
    End Function

    ''' <summary>ALL_HEADERS (TDS 7.2+) before a SQL batch or RPC: skipped.</summary>
    Public Sub SkipAllHeaders()
        Dim total = BitConverter.ToInt32(b, Pos)
        If total >= 4 AndAlso total <= b.Length - Pos Then Pos += total
    End Sub

    ''' <summary>A string field of the LOGIN7 record (offset and length at a fixed place).</summary>
    Public Function LoginField(offsetAt As Integer) As String
        Dim off = BitConverter.ToUInt16(b, offsetAt)
        Dim len = BitConverter.ToUInt16(b, offsetAt + 2)
        If len = 0 OrElse off + len * 2 > b.Length Then Return ""
        Return Encoding.Unicode.GetString(b, off, len * 2)
    End Function

    ''' <summary>The password of the LOGIN7 record (offset 44), without the protocol's nibble swap and XOR 0xA5.</summary>
    Public Function LoginPassword() As String
        Dim off = BitConverter.ToUInt16(b, 44)
        Dim len = BitConverter.ToUInt16(b, 46)
        If len = 0 OrElse off + len * 2 > b.Length Then Return ""
        Dim p(len * 2 - 1) As Byte
        For i = 0 To p.Length - 1
            Dim x = b(off + i) Xor &HA5
            p(i) = CByte(((x << 4) Or (x >> 4)) And &HFF)
        Next
        Return Encoding.Unicode.GetString(p)
    End Function

    Public Function ReadTypeInfo() As TdsColumn
        Dim c As New TdsColumn With {.Type = ReadByte()}
        Select Case c.Type
            Case &H30, &H32 : c.MaxLen = 1            ' tinyint, bit
            Case &H34 : c.MaxLen = 2                  ' smallint
            Case &H38, &H3A, &H3B, &H7A : c.MaxLen = 4 ' int, smalldatetime, real, smallmoney
            Case &H3C, &H3D, &H3E, &H7F : c.MaxLen = 8 ' money, datetime, float, bigint
            Case &H1F : c.MaxLen = 0                  ' null
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : c.MaxLen = ReadByte()
            Case &H6A, &H6C : c.MaxLen = ReadByte() : c.Precision = ReadByte() : c.Scale = ReadByte()
            Case &H28 : c.MaxLen = 3
            Case &H29, &H2A, &H2B : c.Scale = ReadByte()
            Case &HA7, &HAF, &HE7, &HEF : c.MaxLen = ReadUInt16() : Pos += 5
            Case &HA5, &HAD : c.MaxLen = ReadUInt16()
            Case &H22, &H23, &H63
                c.MaxLen = ReadInt32()
                If c.Type <> &H22 Then Pos += 5
            Case &H62 : c.MaxLen = ReadInt32()
            Case Else : Throw New NotSupportedException("TDS type 0x" & c.Type.ToString("X2"))
        End Select
        Return c
    End Function

    ''' <summary>COLMETADATA as the client sends it at the head of a bulk load.</summary>
    Public Function ReadColMetadata() As List(Of TdsColumn)
        Dim cols As New List(Of TdsColumn)
        ReadByte() ' 0x81
        Dim n = ReadUInt16()
        If n = &HFFFF Then Return cols
        For i = 1 To n
            Pos += 4 ' user type
            Dim flags = ReadUInt16()
            Dim c = ReadTypeInfo()
            If c.Type = &H22 OrElse c.Type = &H23 OrElse c.Type = &H63 Then
                Dim parts = ReadByte()
                For p = 1 To parts : ReadUnicode(ReadUInt16()) : Next
            End If
            c.Name = ReadBVarChar()
            cols.Add(c)
        Next
        Return cols
    End Function

    ''' <summary>One value of the given type; DBNull.Value for NULL.</summary>
    Public Function ReadValue(c As TdsColumn, Optional inBulkRow As Boolean = False) As Object
        Dim len As Integer
        Select Case c.Type
            Case &H30, &H32, &H34, &H38, &H3A, &H3B, &H7A, &H3C, &H3D, &H3E, &H7F, &H1F
                len = c.MaxLen
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24, &H6A, &H6C, &H28, &H29, &H2A, &H2B
                len = ReadByte()
                If len = 0 Then Return DBNull.Value
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                If c.IsPlp Then Return ReadPlp(c)
                len = ReadUInt16()
                If len = &HFFFF Then Return DBNull.Value
            Case Else ' text, ntext, image, sql_variant
                If inBulkRow AndAlso c.Type <> &H62 Then
                    Dim ptr = ReadByte()
                    If ptr = 0 Then Return DBNull.Value
                    Pos += ptr + 8
                End If
                len = ReadInt32()
                If len = -1 Then Return DBNull.Value
        End Select
        If c.Type = &H1F Then Return DBNull.Value
        Return Decode(c, ReadBytes(len))
    End Function

    Private Function ReadPlp(c As TdsColumn) As Object
        Dim total = BitConverter.ToUInt64(b, Pos)
        Pos += 8
        If total = UInt64.MaxValue Then Return DBNull.Value
        Dim ms As New MemoryStream()
        Do
            Dim chunk = ReadInt32()
            If chunk = 0 Then Exit Do
            ms.Write(b, Pos, chunk)
            Pos += chunk
        Loop
        Return Decode(c, ms.ToArray())
    End Function

    Private Shared ReadOnly Epoch1900 As New DateTime(1900, 1, 1)

    Private Shared Function Decode(c As TdsColumn, v As Byte()) As Object
        Select Case c.Type
            Case &H30, &H32, &H34, &H38, &H7F, &H26
                Select Case v.Length
                    Case 1 : Return CInt(v(0))
                    Case 2 : Return CInt(BitConverter.ToInt16(v, 0))
                    Case 4 : Return BitConverter.ToInt32(v, 0)
                    Case Else : Return BitConverter.ToInt64(v, 0)
                End Select
            Case &H68 : Return v(0) <> 0
            Case &H3B, &H3E, &H6D
                If v.Length = 4 Then Return CDbl(BitConverter.ToSingle(v, 0))
                Return BitConverter.ToDouble(v, 0)
            Case &H3C, &H7A, &H6E
                If v.Length = 4 Then Return BitConverter.ToInt32(v, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(v, 0)) << 32) Or BitConverter.ToUInt32(v, 4)) / 10000D
            Case &H6A, &H6C
                Dim mag As New BigInteger(v.Skip(1).Concat({CByte(0)}).ToArray())
                Dim d = CDec(mag) / CDec(BigInteger.Pow(10, c.Scale))
                Return If(v(0) = 1, d, -d)
            Case &H3D, &H3A, &H6F
                If v.Length = 4 Then Return Epoch1900.AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                Return Epoch1900.AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) * 10 / 3.0))
            Case &H28 : Return DateTime.MinValue.AddDays(v(0) Or (CInt(v(1)) << 8) Or (CInt(v(2)) << 16))
            Case &H29, &H2A, &H2B
                Dim tlen = If(c.Scale <= 2, 3, If(c.Scale <= 4, 4, 5))
                Dim units As Long = 0
                For i = tlen - 1 To 0 Step -1 : units = (units << 8) Or v(i) : Next
                Dim time = TimeSpan.FromTicks(units * CLng(Math.Pow(10, 7 - c.Scale)))
                If c.Type = &H29 Then Return time
                Dim days = v(tlen) Or (CInt(v(tlen + 1)) << 8) Or (CInt(v(tlen + 2)) << 16)
                Return DateTime.MinValue.AddDays(days).Add(time)
            Case &H24 : Return New Guid(v)
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(v)
            ' varchar and char bytes are decoded as Latin-1 whatever the column's collation is.
            ' SQL Server instead stores and sends them in the code page of the collation.
            Case &HA7, &HAF, &H23 : Return Encoding.Latin1.GetString(v)
            Case Else : Return v
        End Select
    End Function
End Class

''' <summary>Builds the server's response: a token stream held in memory, sent as one message.</summary>
Public Class TdsResponse
    Private ReadOnly ms As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(ms, Encoding.Unicode)
    Private lastDoneAt As Integer = -1
    Public Const DoneMore As UShort = 1, DoneError As UShort = 2, DoneCount As UShort = &H10, DoneAttn As UShort = &H20

    Public Function ToArray() As Byte()
        Return ms.ToArray()
    End Function

    Public ReadOnly Property HasDone As Boolean
        Get
            Return lastDoneAt >= 0
        End Get
    End Property

    Private Sub BVarChar(s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub UsVarChar(s As String)
        w.Write(CUShort(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF); the previous one gets DONE_MORE.</summary>
    Public Sub Done(token As Byte, status As UShort, curCmd As UShort, count As Long)
        If lastDoneAt >= 0 Then ms.GetBuffer()(lastDoneAt + 1) = ms.GetBuffer()(lastDoneAt + 1) Or CByte(DoneMore)
        lastDoneAt = CInt(ms.Position)
        w.Write(token)
        w.Write(status)
        w.Write(curCmd)
        w.Write(If(count < 0, 0L, count))
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        w.Write(type)
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    ''' <summary>ENVCHANGE with binary values (transaction begin 8, commit 9, rollback 10).</summary>
    Public Sub EnvChangeBinary(type As Byte, newValue As Byte(), oldValue As Byte())
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + newValue.Length + oldValue.Length))
        w.Write(type)
        w.Write(CByte(newValue.Length))
        w.Write(newValue)
        w.Write(CByte(oldValue.Length))
        w.Write(oldValue)
    End Sub

    ''' <summary>SQL_Latin1_General_CP1_CI_AS as the default collation (SqlClient needs one for string parameters).</summary>
    Public Sub CollationChange()
        w.Write(CByte(&HE3))
        w.Write(CUShort(8))
        w.Write(CByte(7))
        w.Write(CByte(5))
        ' The same collation is sent for every session and database here. SQL Server reports the
        ' collation of the database the login actually lands in.
        w.Write(Collation)
        w.Write(CByte(0))
    End Sub

    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub LoginAck()
        Dim prog = "Microsoft SQL Server"
        w.Write(CByte(&HAD))
        w.Write(CUShort(1 + 4 + 1 + prog.Length * 2 + 4))
        w.Write(CByte(1))
        ' The TDS version (7.4) and the server version (16.0, build 0) are fixed here. SQL Server
        ' acknowledges the TDS version it negotiated with this client and reports its own build.
        w.Write(New Byte() {&H74, 0, 0, &H4}) ' TDS 7.4
        BVarChar(prog)
        w.Write(New Byte() {16, 0, 0, 0}) ' version 16.0
    End Sub

    Public Sub [Error](message As String, number As Integer)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + 2 * "LORVAVEX".Length + 1 + 4))
        ' State is always 1, severity always 16, the procedure name always empty and the line
        ' number always 1 here. SQL Server reports the real state, class, procedure and line of
        ' each error.
        w.Write(number)
        w.Write(CByte(1))
        w.Write(CByte(16))
        UsVarChar(message)
        BVarChar("LORVAVEX")
        BVarChar("")
        w.Write(1)
    End Sub

    Public Sub ReturnStatus(value As Integer)
        w.Write(CByte(&H79))
        w.Write(value)
    End Sub

    Public Sub ColMetadata(cols As IList(Of TdsColumn))
        w.Write(CByte(&H81))
        w.Write(CUShort(cols.Count))
        For Each c In cols
            w.Write(0UI)
            w.Write(c.Flags)
            TypeInfo(c)
            BVarChar(c.Name)
        Next
    End Sub

    Private Sub TypeInfo(c As TdsColumn)
        w.Write(c.Type)
        Select Case c.Type
            Case &H26, &H68, &H6D, &H6F, &H24 : w.Write(CByte(c.MaxLen))
            ' Decimal is always announced with length 17 here, and ROW values are written in 17
            ' bytes to match. SQL Server sizes decimal by precision: 5, 9, 13 or 17 bytes.
            Case &H6A : w.Write(CByte(17)) : w.Write(c.Precision) : w.Write(c.Scale)
            Case &HE7 : w.Write(CUShort(c.MaxLen)) : w.Write(Collation)
            Case &HA5 : w.Write(CUShort(c.MaxLen))
        End Select
    End Sub

    ''' <summary>RETURNVALUE (after RETURNSTATUS, before DONEPROC): an output parameter's value; its type follows the value.</summary>
    Public Sub ReturnValue(ordinal As Integer, name As String, v As Object)
        Dim c As New TdsColumn With {.Name = name}
        Select Case True
            Case TypeOf v Is Integer : c.Type = &H26 : c.MaxLen = 4
            Case TypeOf v Is Long : c.Type = &H26 : c.MaxLen = 8
            Case TypeOf v Is Short OrElse TypeOf v Is Byte : c.Type = &H26 : c.MaxLen = 2
            Case TypeOf v Is Boolean : c.Type = &H68 : c.MaxLen = 1
            Case TypeOf v Is Double : c.Type = &H6D : c.MaxLen = 8
            Case TypeOf v Is Single : c.Type = &H6D : c.MaxLen = 4
            Case TypeOf v Is Decimal : c.Type = &H6A : c.Precision = 38 : c.Scale = CByte((Decimal.GetBits(CDec(v))(3) >> 16) And &HFF)
            Case TypeOf v Is DateTime : c.Type = &H6F : c.MaxLen = 8
            Case TypeOf v Is Guid : c.Type = &H24 : c.MaxLen = 16
            Case TypeOf v Is Byte() : c.Type = &HA5 : c.MaxLen = &HFFFF
            Case Else
                c.Type = &HE7
                If v IsNot Nothing AndAlso Not TypeOf v Is DBNull AndAlso Not TypeOf v Is String Then
                    v = If(TypeOf v Is IFormattable, CType(v, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture), v.ToString())
                End If
                c.MaxLen = If(TypeOf v Is String AndAlso CStr(v).Length > 4000, &HFFFF, 8000)
        End Select
        w.Write(CByte(&HAC))
        w.Write(CUShort(ordinal))
        BVarChar(name)
        w.Write(CByte(1)) ' output parameter
        w.Write(0UI)
        w.Write(c.Flags)
        TypeInfo(c)
        Row({c}, {v}, False)
    End Sub

    ''' <summary>TABNAME and COLINFO (browse mode: what SqlCommandBuilder needs to find base table and key).</summary>
    Public Sub KeyInfo(tables As List(Of String), colTable As Integer(), colKey As Boolean(), colBase As String(), cols As IList(Of TdsColumn))
        Dim tm As New MemoryStream()
        Dim tw As New BinaryWriter(tm)
        For Each t In tables
            tw.Write(CByte(1)) : tw.Write(CUShort(t.Length)) : tw.Write(Encoding.Unicode.GetBytes(t))
        Next
        w.Write(CByte(&HA4)) : w.Write(CUShort(tm.Length)) : w.Write(tm.ToArray())
        tm = New MemoryStream() : tw = New BinaryWriter(tm)
        For i = 0 To cols.Count - 1
            Dim differs = colBase(i) IsNot Nothing AndAlso colBase(i) <> cols(i).Name
            tw.Write(CByte(i + 1))
            tw.Write(CByte(colTable(i)))
            tw.Write(CByte(If(colTable(i) = 0, 4, 0) Or If(colKey(i), 8, 0) Or If(differs, &H20, 0)))
            If differs Then tw.Write(CByte(colBase(i).Length)) : tw.Write(Encoding.Unicode.GetBytes(colBase(i)))
        Next
        w.Write(CByte(&HA5)) : w.Write(CUShort(tm.Length)) : w.Write(tm.ToArray())
    End Sub

    ''' <summary>ROW; withToken False: the values alone (a RETURNVALUE's).</summary>
    Public Sub Row(cols As IList(Of TdsColumn), values As Object(), Optional withToken As Boolean = True)
        If withToken Then w.Write(CByte(&HD1))
        For i = 0 To cols.Count - 1
            Dim c = cols(i)
            Dim v = values(i)
            Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case c.Type
                Case &H26, &H68, &H6D, &H6F, &H24, &H6A, &H28
                    If isNull Then w.Write(CByte(0)) : Continue For
            End Select
            Select Case c.Type
                Case &H26
                    w.Write(CByte(c.MaxLen))
                    Select Case c.MaxLen
                        Case 1 : w.Write(CByte(v))
                        Case 2 : w.Write(CShort(v))
                        Case 4 : w.Write(CInt(v))
                        Case Else : w.Write(CLng(v))
                    End Select
                Case &H68 : w.Write(CByte(1)) : w.Write(CByte(If(CBool(v), 1, 0)))
                Case &H6D
                    w.Write(CByte(c.MaxLen))
                    If c.MaxLen = 4 Then w.Write(CSng(v)) Else w.Write(CDbl(v))
                Case &H6F
                    Dim d = CDate(v)
                    ' Values before 1753-01-01 are clamped to that date here. SQL Server never
                    ' returns a datetime outside its range, since it rejects such values when they
                    ' are stored.
                    If d < New DateTime(1753, 1, 1) Then d = New DateTime(1753, 1, 1)
                    Dim days = (d.Date - New DateTime(1900, 1, 1)).Days
                    Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)))
                    If ticks >= 300L * 86400 Then ticks = 300L * 86400 - 1
                    w.Write(CByte(8)) : w.Write(days) : w.Write(CUInt(ticks))
                Case &H28
                    Dim days = (CDate(v).Date - DateTime.MinValue).Days
                    w.Write(CByte(3)) : w.Write(CByte(days And &HFF)) : w.Write(CByte((days >> 8) And &HFF)) : w.Write(CByte(days >> 16))
                Case &H24 : w.Write(CByte(16)) : w.Write(CType(v, Guid).ToByteArray())
                Case &H6A
                    Dim d = Math.Round(CDec(v), c.Scale)
                    Dim bits = Decimal.GetBits(d)
                    Dim mag = (New BigInteger(CUInt(bits(2))) << 64) + (New BigInteger(CUInt(bits(1))) << 32) + New BigInteger(CUInt(bits(0)))
                    mag *= BigInteger.Pow(10, c.Scale - ((bits(3) >> 16) And &HFF))
                    Dim bytes = mag.ToByteArray()
                    Dim fixedBytes(15) As Byte
                    Array.Copy(bytes, fixedBytes, Math.Min(16, bytes.Length))
                    w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1))) : w.Write(fixedBytes)
                Case &HE7, &HA5
                    Dim data As Byte() = Nothing
                    If Not isNull Then data = If(c.Type = &HA5, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                    If c.IsPlp Then
                        If isNull Then w.Write(UInt64.MaxValue) : Continue For
                        w.Write(CULng(data.Length))
                        If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                        w.Write(0)
                    ElseIf isNull Then
                        w.Write(CUShort(&HFFFF))
                    Else
                        w.Write(CUShort(data.Length)) : w.Write(data)
                    End If
            End Select
        Next
    End Sub
End Class
