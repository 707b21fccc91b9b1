' Stand-in for SQL Server, protocol side: one client connection speaking TDS 7.4 the way
' System.Data.SqlClient does (PRELOGIN without encryption, LOGIN7, SQL batches, RPC calls with
' output parameters, attention), with every request answered through the shared Engine.
Imports System.Data.SqlTypes
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

' A column's or parameter's type on the wire, reduced to the nullable TDS types: INTN &H26,
' BITN &H68, FLTN &H6D, MONEYN &H6E, DATETIMN &H6F, DECIMALN &H6A, or one with a 2-byte length.
Public Class TdsType
    Public Code As Byte
    Public Size As Integer        ' value size; for 2-byte-length types the maximum, &HFFFF for (max)
    Public Precision As Byte, Scale As Byte
    Public Fixed As Boolean       ' sent by the client as a fixed-length type: no length byte before values

    Public Sub New(code As Byte, size As Integer, Optional precision As Byte = 0, Optional scale As Byte = 0)
        Me.Code = code : Me.Size = size : Me.Precision = precision : Me.Scale = scale
    End Sub

    Public ReadOnly Property Wide As Boolean
        Get
            Return Code = &HA5 OrElse Code = &HAD OrElse IsText
        End Get
    End Property

    Public ReadOnly Property IsText As Boolean
        Get
            Return Code = &HA7 OrElse Code = &HAF OrElse Code = &HE7 OrElse Code = &HEF
        End Get
    End Property

    Public ReadOnly Property IsUnicode As Boolean
        Get
            Return Code = &HE7 OrElse Code = &HEF
        End Get
    End Property
End Class

Public Class TdsSession
    Private Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}   ' SQL_Latin1_General_CP1_CI_AS
    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared ReadOnly Epoch As New DateTime(1900, 1, 1)
    Private Shared ReadOnly ProcIds As String() = {"", "sp_cursor", "sp_cursoropen", "sp_cursorprepare",
        "sp_cursorexecute", "sp_cursorprepexec", "sp_cursorunprepare", "sp_cursorfetch", "sp_cursoroption",
        "sp_cursorclose", "sp_executesql", "sp_prepare", "sp_execute", "sp_prepexec", "sp_prepexecrpc", "sp_unprepare"}
    ' Fixed-length types the client may send, as (nullable type, size).
    Private Shared ReadOnly FixedTypes As New Dictionary(Of Byte, Integer()) From {
        {&H30, {&H26, 1}}, {&H34, {&H26, 2}}, {&H38, {&H26, 4}}, {&H7F, {&H26, 8}}, {&H32, {&H68, 1}},
        {&H3B, {&H6D, 4}}, {&H3E, {&H6D, 8}}, {&H7A, {&H6E, 4}}, {&H3C, {&H6E, 8}}, {&H3A, {&H6F, 4}}, {&H3D, {&H6F, 8}}}

    Private ReadOnly _client As TcpClient, _net As NetworkStream, _engine As Engine
    Private ReadOnly _buf As New MemoryStream
    Private ReadOnly _w As New BinaryWriter(_buf)
    Private _catalog As String = "master", _packetSize As Integer = 4096, _packetId As Byte

    Public Sub New(client As TcpClient, engine As Engine)
        _client = client : _net = client.GetStream() : _engine = engine
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : Login(msg)
                    Case 1 : Respond(Sub() SqlBatch(msg), &HFD)
                    Case 3 : Respond(Sub() RpcCall(msg), &HFE)
                    Case 6 : Done(&HFD, &H20, 0, 0)     ' attention: the request already ran to its end
                    Case Else : Respond(Sub() Throw New SqlFault("TDS request type " & type & " is not supported"), &HFD)
                End Select
                Flush()
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            _client.Close()
        End Try
    End Sub

    ' One request: packets up to the one with status EOM. The reset-connection bit (status 8) needs
    ' no work, since nothing of a session outlives a request here.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream, header(7) As Byte
        Do
            If Not ReadFull(header) Then Return Nothing
            type = header(0)
            Dim part(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(part) Then Return Nothing
            body.Write(part, 0, part.Length)
            If (header(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadFull(buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = _net.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends the built response as packets of type 4 (tabular result), the last with status EOM.
    Private Sub Flush()
        Dim data = _buf.ToArray(), pos = 0
        _buf.SetLength(0)
        Do
            Dim n = Math.Min(_packetSize - 8, data.Length - pos)
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = CByte(If(pos + n = data.Length, 1, 0))
            packet(2) = CByte((n + 8) >> 8) : packet(3) = CByte((n + 8) And 255)
            ' Every packet carries SPID 51 in bytes 4 and 5, whatever the session; SQL Server
            ' gives each connection its own SPID.
            packet(5) = 51
            packet(6) = _packetId : _packetId = CByte((_packetId + 1) And 255)
            Array.Copy(data, pos, packet, 8, n)
            _net.Write(packet, 0, packet.Length)
            pos += n
        Loop While pos < data.Length
    End Sub

    ' Runs a request; a failure anywhere discards the partial answer and sends ERROR + DONE(error).
    Private Sub Respond(work As Action, doneToken As Byte)
        Try
            work()
        Catch ex As Exception
            _buf.SetLength(0)
            Dim fault = TryCast(ex, SqlFault)
            Dim text = ex.Message
            Console.Error.WriteLine("error: " & text)
            _w.Write(CByte(&HAA)) : _w.Write(CUShort(14 + 2 * text.Length))
            _w.Write(If(fault Is Nothing, 50000, fault.Number)) : _w.Write(CByte(1)) : _w.Write(CByte(16))
            _w.Write(CUShort(text.Length)) : _w.Write(Encoding.Unicode.GetBytes(text))
            _w.Write(CByte(0)) : _w.Write(CByte(0)) : _w.Write(1)    ' no server or procedure name; line 1
            Done(doneToken, 2, 0, 0)
        End Try
    End Sub

    Private Sub PreLogin()
        ' VERSION 11.0, ENCRYPTION = not supported, INSTOPT = instance fits, MARS off.
        _w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                             11, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    Private Sub Login(msg As Byte())
        ' Only the packet size and the database name are read from LOGIN7. User name and password
        ' are never checked, so every login is accepted, whereas SQL Server refuses wrong
        ' credentials.
        Dim size = BitConverter.ToInt32(msg, 8)
        If size >= 512 AndAlso size <= 32767 Then _packetSize = size
        Dim at = BitConverter.ToUInt16(msg, 68), length = BitConverter.ToUInt16(msg, 70)
        If length > 0 Then _catalog = Encoding.Unicode.GetString(msg, at, length * 2)
        EnvChange(1, _catalog, "master")
        _w.Write(CByte(&HE3)) : _w.Write(CUShort(8)) : _w.Write(CByte(7))
        _w.Write(CByte(5)) : _w.Write(Collation) : _w.Write(CByte(0))
        Dim name = "SQL Server stand-in"
        _w.Write(CByte(&HAD)) : _w.Write(CUShort(10 + 2 * name.Length)) : _w.Write(CByte(1))
        _w.Write(New Byte() {&H74, 0, 0, 4}) : BVarChar(name) : _w.Write(New Byte() {11, 0, 0, 0})
        EnvChange(4, _packetSize.ToString(Inv), "4096")
        Done(&HFD, 0, 0, 0)
    End Sub

    ' SQL batch: ALL_HEADERS, then the text in UCS-2.
    Private Sub SqlBatch(msg As Byte())
        Dim skip = BitConverter.ToInt32(msg, 0)
        Dim sql = Encoding.Unicode.GetString(msg, skip, msg.Length - skip)
        Dim results As List(Of SqlResult)
        SyncLock _engine
            results = _engine.Batch(_catalog, sql)
        End SyncLock
        For i = 0 To results.Count - 1
            Result(results(i), &HFD, i < results.Count - 1)
        Next
        If results.Count = 0 Then Done(&HFD, 0, 0, 0)
    End Sub

    ' RPC: ALL_HEADERS, procedure name (or the id of a system procedure), option flags, parameters.
    Private Sub RpcCall(msg As Byte())
        Dim r As New BinaryReader(New MemoryStream(msg))
        r.BaseStream.Position = r.ReadInt32()
        Dim nameLength = r.ReadUInt16()
        Dim proc = If(nameLength = &HFFFF, ProcIds(r.ReadUInt16()), Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2)))
        r.ReadUInt16()
        Dim sent As New List(Of SqlParam), types As New List(Of TdsType), params As New List(Of SqlParam)
        While r.BaseStream.Position < msg.Length AndAlso msg(CInt(r.BaseStream.Position)) <> &HFF AndAlso msg(CInt(r.BaseStream.Position)) <> &H80
            Dim p As New SqlParam With {.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))}
            Dim status = r.ReadByte()
            Dim t = ReadType(r)
            p.Value = ReadValue(r, t)
            p.IsOutput = (status And 1) <> 0
            sent.Add(p) : types.Add(t)
            If (status And 2) = 0 Then params.Add(p)      ' a DEFAULT parameter counts as not supplied
        End While
        Dim results As List(Of SqlResult)
        SyncLock _engine
            results = _engine.Rpc(_catalog, proc, params)
        End SyncLock
        For Each res In results
            Result(res, &HFF, True)
        Next
        ' The status is 0 for every call, whereas SQL Server returns the value of the procedure's
        ' RETURN statement here.
        _w.Write(CByte(&H79)) : _w.Write(0)                  ' RETURNSTATUS 0
        For i = 0 To sent.Count - 1
            If Not sent(i).IsOutput Then Continue For
            _w.Write(CByte(&HAC)) : _w.Write(CUShort(i)) : BVarChar(sent(i).Name)
            _w.Write(CByte(1)) : _w.Write(0) : _w.Write(CUShort(0))
            WriteType(types(i)) : WriteValue(types(i), sent(i).Value)
        Next
        Done(&HFE, 0, 0, 0)
    End Sub

    ' One statement's answer: COLMETADATA and ROWs for a table, then DONE (or DONEINPROC) with the count.
    Private Sub Result(r As SqlResult, doneToken As Byte, more As Boolean)
        Dim status = If(more, 1, 0)
        If r.Table Is Nothing Then
            Done(doneToken, status Or If(r.RowsAffected >= 0, &H10, 0), &HC5, Math.Max(r.RowsAffected, 0))
            Return
        End If
        Dim cols = r.Table.Columns
        Dim types(cols.Count - 1) As TdsType
        _w.Write(CByte(&H81)) : _w.Write(CUShort(cols.Count))
        For i = 0 To cols.Count - 1
            types(i) = ColumnType(r.Table, i)
            _w.Write(0) : _w.Write(CUShort(1)) : WriteType(types(i)) : BVarChar(cols(i).ColumnName)
        Next
        For Each row As DataRow In r.Table.Rows
            _w.Write(CByte(&HD1))
            For i = 0 To cols.Count - 1
                WriteValue(types(i), row(i))
            Next
        Next
        Done(doneToken, status Or &H10, &HC1, r.Table.Rows.Count)
    End Sub

    ''' <summary>
    ''' Column types come from the .NET type and from the values in the rows, not from a declared
    ''' column type as SQL Server sends. Decimals always go out as decimal(38, s), byte arrays as
    ''' varbinary(8000) or (max), and other non-primitive values as nvarchar(8000) or nvarchar(max).
    ''' </summary>
    Private Shared Function ColumnType(table As DataTable, i As Integer) As TdsType
        Dim c = table.Columns(i)
        Select Case Type.GetTypeCode(c.DataType)
            Case TypeCode.Byte : Return New TdsType(&H26, 1)
            Case TypeCode.Int16 : Return New TdsType(&H26, 2)
            Case TypeCode.Int32 : Return New TdsType(&H26, 4)
            Case TypeCode.Int64 : Return New TdsType(&H26, 8)
            Case TypeCode.Boolean : Return New TdsType(&H68, 1)
            Case TypeCode.Double, TypeCode.Single : Return New TdsType(&H6D, 8)
            Case TypeCode.DateTime : Return New TdsType(&H6F, 8)
        End Select
        Dim widest = 0, digits = 1     ' largest byte length or decimal scale; most digits before the point
        For Each row As DataRow In table.Rows
            Dim v = row(i)
            If v Is DBNull.Value Then Continue For
            If TypeOf v Is Decimal Then
                widest = Math.Max(widest, (Decimal.GetBits(CDec(v))(3) >> 16) And 255)
                digits = Math.Max(digits, Decimal.Truncate(Math.Abs(CDec(v))).ToString(Inv).Length)
            Else
                widest = Math.Max(widest, If(TypeOf v Is Byte(), DirectCast(v, Byte()).Length, Convert.ToString(v, Inv).Length * 2))
            End If
        Next
        If c.DataType Is GetType(Decimal) Then Return New TdsType(&H6A, 17, 38, CByte(Math.Min(widest, 38 - digits)))
        Return New TdsType(If(c.DataType Is GetType(Byte()), &HA5, &HE7), If(widest > 8000, &HFFFF, 8000))
    End Function

    Private Sub WriteType(t As TdsType)
        _w.Write(t.Code)
        If t.Wide Then
            _w.Write(CUShort(t.Size))
            If t.IsText Then _w.Write(Collation)
        Else
            _w.Write(CByte(t.Size))
            If t.Code = &H6A Then _w.Write(t.Precision) : _w.Write(t.Scale)
        End If
    End Sub

    Private Sub WriteValue(t As TdsType, v As Object)
        Dim isNull = v Is Nothing OrElse v Is DBNull.Value
        If t.Wide Then
            Dim data As Byte() = Nothing
            If Not isNull Then
                data = If(Not t.IsText, TryCast(v, Byte()), If(t.IsUnicode, Encoding.Unicode, Ansi).GetBytes(Convert.ToString(v, Inv)))
                If data Is Nothing Then Throw New SqlFault("Implicit conversion to binary is not allowed.", 257)
                If t.Size <> &HFFFF AndAlso data.Length > t.Size Then Array.Resize(data, t.Size)
            End If
            If t.Size <> &HFFFF Then
                _w.Write(CUShort(If(isNull, &HFFFF, data.Length)))
                If Not isNull Then _w.Write(data)
            ElseIf isNull Then
                _w.Write(ULong.MaxValue)
            Else                                        ' PLP: total length, one chunk, terminator
                _w.Write(CULng(data.Length))
                If data.Length > 0 Then _w.Write(data.Length) : _w.Write(data)
                _w.Write(0)
            End If
            Return
        End If
        If isNull Then _w.Write(CByte(0)) : Return
        _w.Write(CByte(t.Size))
        Select Case t.Code
            Case &H26
                Dim n = Convert.ToInt64(v, Inv)
                Select Case t.Size
                    Case 1 : _w.Write(CByte(n))
                    Case 2 : _w.Write(CShort(n))
                    Case 4 : _w.Write(CInt(n))
                    Case Else : _w.Write(n)
                End Select
            Case &H68 : _w.Write(CByte(If(ToBit(v), 1, 0)))
            Case &H6D
                If t.Size = 4 Then _w.Write(Convert.ToSingle(v, Inv)) Else _w.Write(Convert.ToDouble(v, Inv))
            Case &H6E
                Dim n = CLng(Decimal.Round(Convert.ToDecimal(v, Inv) * 10000D))
                If t.Size = 4 Then _w.Write(CInt(n)) Else _w.Write(CInt(n >> 32)) : _w.Write(CUInt(n And &HFFFFFFFFL))
            Case &H6F
                Dim d = Convert.ToDateTime(v, Inv), days = (d.Date - Epoch).Days
                If t.Size = 4 Then
                    Dim minutes = CInt(Math.Round(d.TimeOfDay.TotalMinutes))
                    _w.Write(CUShort(days + minutes \ 1440)) : _w.Write(CUShort(minutes Mod 1440))
                Else
                    Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))   ' 1/300 second
                    _w.Write(days + CInt(ticks \ 25920000)) : _w.Write(CInt(ticks Mod 25920000))
                End If
            Case &H6A
                Dim d = SqlDecimal.ConvertToPrecScale(New SqlDecimal(Convert.ToDecimal(v, Inv)), t.Precision, t.Scale)
                _w.Write(CByte(If(d.IsPositive, 1, 0)))
                For k = 0 To (t.Size - 1) \ 4 - 1
                    _w.Write(d.Data(k))
                Next
        End Select
    End Sub

    Private Shared Function ToBit(v As Object) As Boolean
        If Not TypeOf v Is String Then Return Convert.ToBoolean(v, Inv)
        Dim s = CStr(v).Trim(), n As Double
        If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
        If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
        If Double.TryParse(s, NumberStyles.Float, Inv, n) Then Return n <> 0
        Throw New SqlFault("Conversion failed when converting the varchar value '" & s & "' to data type bit.", 245)
    End Function

    Private Shared Function ReadType(r As BinaryReader) As TdsType
        Dim code = r.ReadByte()
        If FixedTypes.ContainsKey(code) Then Return New TdsType(CByte(FixedTypes(code)(0)), FixedTypes(code)(1)) With {.Fixed = True}
        Select Case code
            Case &H26, &H68, &H6D, &H6E, &H6F : Return New TdsType(code, r.ReadByte())
            Case &H6A, &H6C : Return New TdsType(&H6A, r.ReadByte(), r.ReadByte(), r.ReadByte())
            Case &HA5, &HAD, &HA7, &HAF, &HE7, &HEF
                Dim t As New TdsType(code, r.ReadUInt16())
                ' The collation sent with a text parameter is skipped, and varchar data is always
                ' decoded as code page 1252, whereas SQL Server decodes it by that collation.
                If t.IsText Then r.ReadBytes(5)
                Return t
        End Select
        Throw New SqlFault(String.Format("Parameter type 0x{0:X2} is not supported.", code))
    End Function

    Private Shared Function ReadValue(r As BinaryReader, t As TdsType) As Object
        If t.Wide Then
            Dim data As Byte()
            If t.Size = &HFFFF Then
                If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
                Dim chunks As New MemoryStream
                Do
                    Dim n = r.ReadInt32()
                    If n = 0 Then Exit Do
                    chunks.Write(r.ReadBytes(n), 0, n)
                Loop
                data = chunks.ToArray()
            Else
                Dim n = r.ReadUInt16()
                If n = &HFFFF Then Return DBNull.Value
                data = r.ReadBytes(n)
            End If
            If Not t.IsText Then Return data
            Return If(t.IsUnicode, Encoding.Unicode, Ansi).GetString(data)
        End If
        Dim length = If(t.Fixed, t.Size, r.ReadByte())
        If length = 0 Then Return DBNull.Value
        Dim b = r.ReadBytes(length)
        Select Case t.Code
            Case &H26
                Select Case length
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case &H68 : Return b(0) <> 0
            Case &H6D : Return If(length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6E
                If length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case &H6F
                If length = 4 Then Return Epoch.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return Epoch.AddDays(BitConverter.ToInt32(b, 0)).AddTicks(BitConverter.ToUInt32(b, 4) * 100000L \ 3)
            Case Else
                Dim bits(3) As Integer
                Buffer.BlockCopy(b, 1, bits, 0, length - 1)
                Return New SqlDecimal(t.Precision, t.Scale, b(0) = 1, bits).Value
        End Select
    End Function

    Private Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        _w.Write(token) : _w.Write(CUShort(status)) : _w.Write(CUShort(curCmd)) : _w.Write(count)
    End Sub

    Private Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        _w.Write(CByte(&HE3)) : _w.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length))) : _w.Write(type)
        BVarChar(newValue) : BVarChar(oldValue)
    End Sub

    Private Sub BVarChar(s As String)
        _w.Write(CByte(s.Length)) : _w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
End Class
