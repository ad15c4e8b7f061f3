' Stand-in for SQL Server for this project's runtime: a TDS listener that hands the statements to SQLite.
' This file reads and writes the TDS 7.4 messages and tokens that Mono's System.Data.SqlClient uses.

''' <summary>One client message: the type of its packets, the status of the first one and the joined payload.</summary>
Public Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()

    ''' <summary>Reads packets up to the one marked end-of-message; Nothing when the client has gone.</summary>
    Public Shared Function Read(ByVal s As Stream) As TdsMessage
        Dim msg As TdsMessage = Nothing
        Dim body As New MemoryStream
        Do
            Dim head = ReadExactly(s, 8)
            If head Is Nothing Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = head(0), .Status = head(1)}
            body.Write(ReadExactly(s, (CInt(head(2)) << 8 Or head(3)) - 8), 0, (CInt(head(2)) << 8 Or head(3)) - 8)
            If (head(1) And 1) = 1 Then Exit Do
        Loop
        msg.Data = body.ToArray
        Return msg
    End Function

    Private Shared Function ReadExactly(ByVal s As Stream, ByVal n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim k = s.Read(buf, got, n - got)
            If k = 0 Then Return Nothing
            got += k
        End While
        Return buf
    End Function
End Class

''' <summary>Reads the little-endian fields of a client message: LOGIN7, SQL batch, RPC and transaction requests.</summary>
Public Class TdsReader
    Public Data As Byte()
    Public Pos As Integer

    Public Sub New(ByVal data As Byte())
        Me.Data = data
    End Sub

    Public Function U8() As Integer
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function

    Public Function I64() As Long
        Pos += 8
        Return BitConverter.ToInt64(Data, Pos - 8)
    End Function

    Public Function Bytes(ByVal n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Data, Pos, b, 0, n)
        Pos += n
        Return b
    End Function

    Public Function Unicode(ByVal chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function

    ''' <summary>Skips the ALL_HEADERS block that starts batches, RPCs and transaction requests.</summary>
    Public Sub SkipAllHeaders()
        Pos += BitConverter.ToInt32(Data, Pos)
    End Sub

    ''' <summary>A string of LOGIN7, given by the offset and length pair at the given place.</summary>
    Public Function LoginString(ByVal at As Integer) As String
        Return Encoding.Unicode.GetString(Data, BitConverter.ToUInt16(Data, at), BitConverter.ToUInt16(Data, at + 2) * 2)
    End Function

    ''' <summary>Reads an RPC parameter's TYPE_INFO and value; NULL gives DBNull.</summary>
    Public Function TypedValue() As Object
        Dim type = U8()
        Select Case type
            Case &H26, &H68, &H6D, &H6E, &H6F ' intn, bitn, floatn, moneyn, datetimen
                U8()
                Dim len = U8()
                If len = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26
                        If len = 1 Then Return CInt(U8())
                        If len = 2 Then Return CInt(BitConverter.ToInt16(Bytes(2), 0))
                        If len = 4 Then Return I32()
                        Return I64()
                    Case &H68
                        Return U8() <> 0
                    Case &H6D
                        If len = 4 Then Return CDbl(BitConverter.ToSingle(Bytes(4), 0))
                        Return BitConverter.ToDouble(Bytes(8), 0)
                    Case &H6E
                        If len = 4 Then Return I32() / 10000D
                        Dim high As Long = I32()
                        Return ((high << 32) Or BitConverter.ToUInt32(Bytes(4), 0)) / 10000D
                    Case Else
                        If len = 4 Then Return New DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16())
                        Return New DateTime(1900, 1, 1).AddDays(I32()).AddMilliseconds(Math.Round(I32() * 10 / 3.0))
                End Select
            Case &H6A, &H6C ' decimaln, numericn
                U8()
                U8()
                Dim scale = U8()
                Dim len = U8()
                If len = 0 Then Return DBNull.Value
                Dim positive = U8() = 1
                Dim m = Bytes(len - 1)
                ReDim Preserve m(15)
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), Not positive, CByte(scale))
            Case &H28, &H2A ' date, datetime2
                Dim scale = If(type = &H2A, U8(), 0)
                Dim len = U8()
                If len = 0 Then Return DBNull.Value
                Dim time = Bytes(len - 3)
                ReDim Preserve time(7)
                Dim d = Bytes(3)
                Dim days = d(0) Or CInt(d(1)) << 8 Or CInt(d(2)) << 16
                Return New DateTime(1, 1, 1).AddDays(days).AddTicks(BitConverter.ToInt64(time, 0) * CLng(10 ^ (7 - scale)))
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD ' nvarchar, varchar, nchar, char, varbinary, binary
                Dim max = U16()
                If type <> &HA5 AndAlso type <> &HAD Then Bytes(5)
                Dim b As Byte()
                If max = &HFFFF Then
                    b = Plp()
                Else
                    Dim len = U16()
                    b = If(len = &HFFFF, Nothing, Bytes(len))
                End If
                Return Decode(type, b)
            Case &H63, &H23, &H22 ' ntext, text, image
                I32()
                If type <> &H22 Then Bytes(5)
                Dim len = I32()
                Return Decode(type, If(len = -1, Nothing, Bytes(len)))
            ' Other parameter types, such as uniqueidentifier or time, end the request with an
            ' error here; SQL Server accepts them.
            Case Else
                Throw New NotSupportedException("TDS type 0x" & Hex(type) & " is not supported.")
        End Select
    End Function

    Private Function Plp() As Byte()
        If I64() = -1 Then Return Nothing
        Dim all As New MemoryStream
        Do
            Dim chunk = I32()
            If chunk = 0 Then Return all.ToArray
            all.Write(Bytes(chunk), 0, chunk)
        Loop
    End Function

    Private Shared Function Decode(ByVal type As Integer, ByVal b As Byte()) As Object
        If b Is Nothing Then Return DBNull.Value
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
            Case &HA7, &HAF, &H23 : Return Encoding.GetEncoding(1252).GetString(b)
            Case Else : Return b
        End Select
    End Function
End Class

''' <summary>Builds the tokens of a reply and sends them as packets of the type "tabular result".</summary>
Public Class TdsWriter
    ''' <summary>
    ''' The reply's ENVCHANGE always reports this size, whatever packet size the client's LOGIN7
    ''' asks for; SQL Server takes the size the client requests.
    ''' </summary>
    Public Const PacketSize As Integer = 4096
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case-insensitive, sort id 52 (code page 1252).
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly Buf As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Buf)

    Public Sub Send(ByVal s As Stream)
        Dim data = Buf.ToArray
        Dim at = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - at)
            Dim last = at + n = data.Length
            ' The SPID bytes of the header are always 0 here, where SQL Server puts the session's
            ' id.
            Dim head As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(id And 255), 0}
            s.Write(head, 0, 8)
            s.Write(data, at, n)
            at += n
            id += 1
            If last Then Exit Do
        Loop
        Buf.SetLength(0)
    End Sub

    Public Sub Raw(ByVal b As Byte())
        W.Write(b)
    End Sub

    Private Sub BVarchar(ByVal s As String)
        W.Write(CByte(s.Length))
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>PRELOGIN reply: version 12.0, encryption not supported, no instance, no MARS.</summary>
    Public Sub PreLogin()
        Raw(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                        12, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        W.Write(type)
        BVarchar(newValue)
        BVarchar(oldValue)
    End Sub

    ''' <summary>ENVCHANGE with binary values: collation (7), transaction begun (8), committed (9), rolled back (10).</summary>
    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + newValue.Length + oldValue.Length))
        W.Write(type)
        W.Write(CByte(newValue.Length))
        W.Write(newValue)
        W.Write(CByte(oldValue.Length))
        W.Write(oldValue)
    End Sub

    Public Sub CollationChange()
        EnvChange(7, Collation, New Byte() {})
    End Sub

    ''' <summary>LOGINACK for TDS 7.4 from "Microsoft SQL Server" 12.0.2000.</summary>
    Public Sub LoginAck()
        Const name = "Microsoft SQL Server"
        W.Write(CByte(&HAD))
        W.Write(CUShort(10 + 2 * name.Length))
        W.Write(CByte(1))
        Raw(New Byte() {&H74, 0, 0, 4})
        BVarchar(name)
        Raw(New Byte() {12, 0, 7, &HD0})
    End Sub

    ''' <summary>DONE (0xFD) or DONEPROC (0xFE): status 1 more, 2 error, 0x10 count valid, 0x20 attention.</summary>
    Public Sub Done(ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long, Optional ByVal token As Byte = &HFD)
        W.Write(token)
        W.Write(CUShort(status))
        W.Write(CUShort(curCmd))
        W.Write(count)
    End Sub

    ''' <summary>ERROR token of severity 16, raised by the client as SqlException.</summary>
    Public Sub ErrorToken(ByVal message As String)
        Const server = "SqlServer"
        W.Write(CByte(&HAA))
        W.Write(CUShort(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * server.Length + 1 + 4))
        W.Write(50000)
        W.Write(CByte(1))
        W.Write(CByte(16))
        W.Write(CUShort(message.Length))
        W.Write(Encoding.Unicode.GetBytes(message))
        BVarchar(server)
        BVarchar("")
        W.Write(1)
    End Sub

    ''' <summary>COLMETADATA and one ROW per row. A column's type follows its .NET type (from the SQLite
    ''' column's declared type, or from its values): bit, int or bigint, float, decimal, datetime,
    ''' varbinary(max), and nvarchar(max) for the rest.</summary>
    Public Sub ResultSet(ByVal names As String(), ByVal types As Type(), ByVal bigint As Boolean(), ByVal rows As List(Of Object()))
        Dim kinds(names.Length - 1) As Byte
        Dim scales(names.Length - 1) As Byte
        W.Write(CByte(&H81))
        W.Write(CUShort(names.Length))
        For i = 0 To names.Length - 1
            Dim col = i
            Dim t = types(i)
            W.Write(0)
            ' Every column is flagged nullable, whether or not its SQLite column allows NULL; SQL
            ' Server sets the flags from the column's definition.
            W.Write(CUShort(1))
            If t Is GetType(Boolean) Then
                kinds(i) = &H68
                Raw(New Byte() {&H68, 1})
            ElseIf t Is GetType(Byte) OrElse t Is GetType(Short) OrElse t Is GetType(Integer) OrElse t Is GetType(Long) Then
                kinds(i) = &H26
                Dim wide = bigint(i) OrElse rows.Exists(Function(r) Not IsDBNull(r(col)) AndAlso Math.Abs(CDec(r(col))) > Integer.MaxValue)
                scales(i) = If(wide, 8, 4)
                Raw(New Byte() {&H26, scales(i)})
            ElseIf t Is GetType(Single) OrElse t Is GetType(Double) Then
                kinds(i) = &H6D
                Raw(New Byte() {&H6D, 8})
            ElseIf t Is GetType(Decimal) Then
                kinds(i) = &H6A
                For Each r In rows
                    If Not IsDBNull(r(i)) Then scales(i) = Math.Max(scales(i), CByte((Decimal.GetBits(CDec(r(i)))(3) >> 16) And 255))
                Next
                Raw(New Byte() {&H6A, 17, 38, scales(i)})
            ElseIf t Is GetType(DateTime) Then
                kinds(i) = &H6F
                Raw(New Byte() {&H6F, 8})
            ElseIf t Is GetType(Byte()) Then
                kinds(i) = &HA5
                Raw(New Byte() {&HA5, &HFF, &HFF})
            Else
                kinds(i) = &HE7
                Raw(New Byte() {&HE7, &HFF, &HFF})
                Raw(Collation)
            End If
            BVarchar(names(i))
        Next
        For Each r In rows
            W.Write(CByte(&HD1))
            For i = 0 To names.Length - 1
                Value(kinds(i), scales(i), r(i))
            Next
        Next
    End Sub

    Private Sub Value(ByVal kind As Byte, ByVal size As Byte, ByVal v As Object)
        If IsDBNull(v) Then
            If kind = &HA5 OrElse kind = &HE7 Then W.Write(-1L) Else W.Write(CByte(0))
            Return
        End If
        Select Case kind
            Case &H68
                W.Write(CByte(1))
                W.Write(CBool(v))
            Case &H26
                W.Write(size)
                If size = 4 Then W.Write(CInt(v)) Else W.Write(CLng(v))
            Case &H6D
                W.Write(CByte(8))
                W.Write(CDbl(v))
            Case &H6A
                Dim bits = Decimal.GetBits(Decimal.Truncate(Math.Abs(CDec(v)) * CDec(10 ^ size)))
                W.Write(CByte(17))
                W.Write(CByte(If(CDec(v) < 0, 0, 1)))
                W.Write(bits(0))
                W.Write(bits(1))
                W.Write(bits(2))
                W.Write(0)
            Case &H6F
                Dim d = CDate(v)
                W.Write(CByte(8))
                W.Write(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                W.Write(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else
                Dim b = If(kind = &HA5, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                W.Write(CLng(b.Length))
                If b.Length > 0 Then
                    W.Write(b.Length)
                    W.Write(b)
                End If
                W.Write(0)
        End Select
    End Sub
End Class
