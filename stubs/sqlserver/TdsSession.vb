' Part of the SQL Server stand-in: one client connection, TDS 7.4 messages in and token streams out.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Serves one client connection of this stub. Run reads each TDS message whole, joining packets
''' until the end-of-message bit, and dispatches it by type to prelogin, login, batch, RPC or
''' attention handling. It sends each reply token stream split into packets of the negotiated size.
''' Login must come first, because it creates the DbSession that batches and RPCs run on. TdsReader
''' decodes RPC parameters and TokenWriter builds every reply.
''' </summary>
Public Class TdsSession

    Private ReadOnly _Client As TcpClient
    Private ReadOnly _Stream As NetworkStream
    Private ReadOnly _Engine As SqlEngine
    Private _Db As DbSession
    Private _PacketSize As Integer = 4096

    Public Sub New(ByVal client As TcpClient, ByVal engine As SqlEngine)
        _Client = client
        _Stream = client.GetStream()
        _Engine = engine
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim message() As Byte = ReadMessage(type, status)
                If message Is Nothing Then Exit Do
                If (status And &H8) <> 0 AndAlso _Db IsNot Nothing Then _Db.Reset()
                Select Case type
                    Case &H12
                        Send(PreloginAnswer())
                    Case &H10
                        If Not Login(message) Then Exit Do
                    Case &H1
                        Dim sql As String = Encoding.Unicode.GetString(message, HeadersLength(message), message.Length - HeadersLength(message))
                        Dim w As New TokenWriter
                        _Db.ExecuteBatch(sql, Nothing, w, False)
                        Send(w.ToArray())
                    Case &H3
                        Send(Rpc(message))
                    Case &H6
                        Dim w As New TokenWriter
                        ' An attention gets an immediate DONE with the attention bit. Each batch
                        ' has already run to its end before the next message is read, so nothing
                        ' is cancelled, unlike SQL Server, which stops the running request.
                        w.Done(&H20, 0, 0, &HFD)
                        Send(w.ToArray())
                    Case Else
                        Dim w As New TokenWriter
                        w.Done(0, 0, 0, &HFD)
                        Send(w.ToArray())
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
        Finally
            If _Db IsNot Nothing Then _Db.Dispose()
            _Client.Close()
        End Try
    End Sub

    Private Shared Function HeadersLength(ByVal message() As Byte) As Integer
        Return BitConverter.ToInt32(message, 0)
    End Function

    Private Function ReadExact(ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        Do While done < count
            Dim n As Integer = _Stream.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        Loop
        Return buffer
    End Function

    ''' <summary>Reads packets up to end-of-message and returns their payloads joined.</summary>
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim payload As New MemoryStream
        Do
            Dim header() As Byte = ReadExact(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            status = status Or header(1)
            Dim length As Integer = header(2) * 256 + header(3)
            Dim body() As Byte = ReadExact(length - 8)
            If body Is Nothing Then Return Nothing
            payload.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        Return payload.ToArray()
    End Function

    Private Sub Send(ByVal data() As Byte)
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(_PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size >= data.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            ' The SPID bytes of the header stay zero, while SQL Server puts the session id there.
            packet(6) = packetId
            Array.Copy(data, offset, packet, 8, size)
            _Stream.Write(packet, 0, packet.Length)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>VERSION, ENCRYPTION (not supported: no TLS), INSTOPT, THREADID, MARS (off).</summary>
    Private Shared Function PreloginAnswer() As Byte()
        Dim options()() As Byte = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim ms As New MemoryStream
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            ms.WriteByte(CByte(i))
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(options(i).Length))
            offset += options(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each o As Byte() In options
            ms.Write(o, 0, o.Length)
        Next
        Return ms.ToArray()
    End Function

    Private Shared Function LoginString(ByVal m() As Byte, ByVal at As Integer) As String
        Dim offset As Integer = BitConverter.ToUInt16(m, at)
        Dim length As Integer = BitConverter.ToUInt16(m, at + 2)
        Return Encoding.Unicode.GetString(m, offset, length * 2)
    End Function

    Private Function Login(ByVal m() As Byte) As Boolean
        _PacketSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(m, 8)))
        Dim integrated As Boolean = (m(25) And &H80) <> 0
        Dim user As String = LoginString(m, 40)
        Dim pwd() As Byte = New Byte(BitConverter.ToUInt16(m, 46) * 2 - 1) {}
        Dim pwdAt As Integer = BitConverter.ToUInt16(m, 44)
        For i As Integer = 0 To pwd.Length - 1
            Dim b As Integer = m(pwdAt + i) Xor &HA5
            pwd(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim password As String = Encoding.Unicode.GetString(pwd)
        Dim database As String = LoginString(m, 68)
        If database = "" Then database = "master"

        Dim w As New TokenWriter
        ' An integrated (SSPI) login is taken as the local user: sign-in is not rebuilt here.
        If Not integrated AndAlso Not (String.Equals(user, "sa", StringComparison.OrdinalIgnoreCase) AndAlso password = _Engine.Password) Then
            w.ErrorToken(18456, 1, 14, "Login failed for user '" & user & "'.")
            w.Done(2, 0, 0, &HFD)
            Send(w.ToArray())
            Return False
        End If
        If _Engine.FindDatabase(database) Is Nothing Then
            w.ErrorToken(4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            w.ErrorToken(18456, 1, 14, "Login failed for user '" & If(integrated, Environment.UserName, user) & "'.")
            w.Done(2, 0, 0, &HFD)
            Send(w.ToArray())
            Return False
        End If

        _Db = New DbSession(_Engine, database)
        w.EnvChange(1, _Db.CurrentDatabase, "master")
        w.EnvChangeCollation()
        w.LoginAck()
        w.EnvChange(4, CStr(_PacketSize), CStr(_PacketSize))
        w.Done(0, 0, 0, &HFD)
        Send(w.ToArray())
        Return True
    End Function

    Private Function Rpc(ByVal m() As Byte) As Byte()
        Dim r As New TdsReader(m, HeadersLength(m))
        Dim nameLength As Integer = r.Word()
        Dim procName As String
        If nameLength = &HFFFF Then
            procName = If(r.Word() = 10, "sp_executesql", "")
        Else
            procName = r.Chars(nameLength)
        End If
        r.Word()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        Do While r.Position < m.Length
            Dim name As String = r.Chars(r.Byte1())
            r.Byte1()
            values.Add(New KeyValuePair(Of String, Object)(name, r.TypedValue()))
        Loop

        Dim w As New TokenWriter
        ' Only sp_executesql runs; any other procedure, by name or by id, gets error 2812, whereas
        ' SQL Server runs the procedures it holds. The statement is the first parameter and the
        ' named values start at the third; the declaration list in the second is never read, so
        ' declared types are not checked as SQL Server checks them.
        If procName.ToLowerInvariant().EndsWith("sp_executesql") AndAlso values.Count > 0 Then
            Dim parameters As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 2 To values.Count - 1
                parameters(values(i).Key) = values(i).Value
            Next
            Dim ok As Boolean = _Db.ExecuteBatch(CStr(values(0).Value), parameters, w, True)
            w.ReturnStatus(If(ok, 0, 1))
            w.Done(If(ok, 0, 2), 0, 0, &HFE)
        Else
            w.ErrorToken(2812, 62, 16, "Could not find stored procedure '" & procName & "'.")
            w.Done(2, 0, 0, &HFE)
        End If
        Return w.ToArray()
    End Function

End Class

''' <summary>Reads the RPC parameter stream: names, TYPE_INFO and values.</summary>
Public Class TdsReader
    Private ReadOnly _Data() As Byte
    Public Position As Integer

    Public Sub New(ByVal data() As Byte, ByVal position As Integer)
        _Data = data
        Me.Position = position
    End Sub

    Public Function Byte1() As Integer
        Position += 1
        Return _Data(Position - 1)
    End Function

    Public Function Word() As Integer
        Position += 2
        Return BitConverter.ToUInt16(_Data, Position - 2)
    End Function

    Public Function Int4() As Integer
        Position += 4
        Return BitConverter.ToInt32(_Data, Position - 4)
    End Function

    Public Function Bytes(ByVal count As Integer) As Byte()
        Dim result(count - 1) As Byte
        Array.Copy(_Data, Position, result, 0, count)
        Position += count
        Return result
    End Function

    Public Function Chars(ByVal count As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(count * 2))
    End Function

    Private Function Plp() As Byte()
        Dim total As Long = BitConverter.ToInt64(Bytes(8), 0)
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim chunk As Integer = Int4()
            If chunk = 0 Then Exit Do
            ms.Write(Bytes(chunk), 0, chunk)
        Loop
        Return ms.ToArray()
    End Function

    Private Shared Function Little(ByVal b() As Byte, ByVal count As Integer) As Long
        Dim value As Long = 0
        For i As Integer = count - 1 To 0 Step -1
            value = (value << 8) Or b(i)
        Next
        Return value
    End Function

    Private Shared Function DateFrom(ByVal b() As Byte, ByVal at As Integer) As DateTime
        Return New DateTime(1, 1, 1).AddDays(CInt(b(at)) Or (CInt(b(at + 1)) << 8) Or (CInt(b(at + 2)) << 16))
    End Function

    ''' <summary>One TYPE_INFO and its value; DBNull.Value for NULL.</summary>
    Public Function TypedValue() As Object
        Dim type As Integer = Byte1()
        Select Case type
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                Byte1()
                Dim length As Integer = Byte1()
                If length = 0 Then Return DBNull.Value
                Dim b() As Byte = Bytes(length)
                Select Case type
                    Case &H26
                        Select Case length
                            Case 1 : Return CLng(b(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return If(length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E
                        If length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                        Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
                    Case &H6F
                        If length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
                    Case Else : Return New Guid(b)
                End Select
            Case &H6A, &H6C
                Byte1()
                Byte1()
                Dim scale As Integer = Byte1()
                Dim length As Integer = Byte1()
                If length = 0 Then Return DBNull.Value
                Dim sign As Integer = Byte1()
                Dim magnitude As New System.Numerics.BigInteger(Bytes(length - 1).Concat(New Byte() {0}).ToArray())
                Dim value As Decimal = CDec(magnitude) / CDec(Math.Pow(10, scale))
                Return If(sign = 0, -value, value)
            Case &H28
                Dim length As Integer = Byte1()
                If length = 0 Then Return DBNull.Value
                ' A date travels as the text that date columns hold.
                Return DateFrom(Bytes(3), 0).ToString("yyyy-MM-dd")
            Case &H29, &H2A, &H2B
                Dim scale As Integer = Byte1()
                Dim length As Integer = Byte1()
                If length = 0 Then Return DBNull.Value
                Dim b() As Byte = Bytes(length)
                Dim timeLength As Integer = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim time As New TimeSpan(Little(b, timeLength) * CLng(Math.Pow(10, 7 - scale)))
                If type = &H29 Then Return time
                Return DateFrom(b, timeLength).Add(time)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim maxLength As Integer = Word()
                Dim isText As Boolean = type <> &HA5 AndAlso type <> &HAD
                If isText Then Bytes(5)
                Dim b() As Byte
                If maxLength = &HFFFF Then
                    b = Plp()
                Else
                    Dim length As Integer = Word()
                    b = If(length = &HFFFF, Nothing, Bytes(length))
                End If
                If b Is Nothing Then Return DBNull.Value
                If Not isText Then Return b
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode.GetString(b), Encoding.Latin1.GetString(b))
            Case &H63, &H23, &H22
                Int4()
                If type <> &H22 Then Bytes(5)
                Dim length As Integer = Int4()
                If length = -1 Then Return DBNull.Value
                Dim b() As Byte = Bytes(length)
                Return If(type = &H63, Encoding.Unicode.GetString(b), If(type = &H23, Encoding.Latin1.GetString(b), CObj(b)))
        End Select
        Throw New NotSupportedException("TDS type 0x" & type.ToString("X2") & " is not supported by this stand-in.")
    End Function
End Class

''' <summary>Builds a tabular-result token stream.</summary>
Public Class TokenWriter
    Private ReadOnly _Ms As New MemoryStream
    ''' <summary>Where the status of the last DONE written lies; -1 before any.</summary>
    Public LastDone As Integer = -1

    Public Function ToArray() As Byte()
        Return _Ms.ToArray()
    End Function

    Public Sub Byte1(ByVal value As Integer)
        _Ms.WriteByte(CByte(value And &HFF))
    End Sub

    Public Sub Word(ByVal value As Integer)
        Byte1(value) : Byte1(value >> 8)
    End Sub

    Public Sub Int4(ByVal value As Long)
        Word(CInt(value And &HFFFF)) : Word(CInt((value >> 16) And &HFFFF))
    End Sub

    Public Sub Raw(ByVal b() As Byte)
        _Ms.Write(b, 0, b.Length)
    End Sub

    Public Sub BVarchar(ByVal s As String)
        Byte1(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarchar(ByVal s As String)
        Word(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Writes a token whose body starts with a USHORT length.</summary>
    Private Sub WithLength(ByVal token As Integer, ByVal body As TokenWriter)
        Dim b() As Byte = body.ToArray()
        Byte1(token) : Word(b.Length) : Raw(b)
    End Sub

    Public Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
        Dim body As New TokenWriter
        body.Byte1(type) : body.BVarchar(newValue) : body.BVarchar(oldValue)
        WithLength(&HE3, body)
    End Sub

    Public Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub EnvChangeCollation()
        Dim body As New TokenWriter
        body.Byte1(7) : body.Byte1(5) : body.Raw(Collation) : body.Byte1(0)
        WithLength(&HE3, body)
    End Sub

    Public Sub LoginAck()
        Dim body As New TokenWriter
        body.Byte1(1) : body.Raw(New Byte() {&H74, 0, 0, 4})
        body.BVarchar("Microsoft SQL Server") : body.Raw(New Byte() {11, 0, 0, 0})
        WithLength(&HAD, body)
    End Sub

    Public Sub ErrorToken(ByVal number As Integer, ByVal state As Integer, ByVal severity As Integer, ByVal message As String)
        Dim body As New TokenWriter
        body.Int4(number) : body.Byte1(state) : body.Byte1(severity)
        body.UsVarchar(message) : body.BVarchar(Environment.MachineName) : body.BVarchar("") : body.Int4(1)
        WithLength(&HAA, body)
    End Sub

    ''' <summary>DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).</summary>
    Public Sub Done(ByVal status As Integer, ByVal command As Integer, ByVal count As Long, ByVal token As Integer)
        Byte1(token)
        LastDone = CInt(_Ms.Position)
        Word(status) : Word(command) : Int4(count And &HFFFFFFFFL) : Int4(count >> 32)
    End Sub

    ''' <summary>Sets DONE_MORE on the DONE at that position, as another statement's DONE follows.</summary>
    Public Sub MoreFollows(ByVal position As Integer)
        If position < 0 Then Return
        Dim at As Long = _Ms.Position
        _Ms.Position = position
        Dim status As Integer = _Ms.ReadByte()
        _Ms.Position = position
        _Ms.WriteByte(CByte(status Or 1))
        _Ms.Position = at
    End Sub

    Public Sub ReturnStatus(ByVal value As Integer)
        Byte1(&H79) : Int4(value)
    End Sub

    Public Sub ColMetadata(ByVal columns As List(Of ResultColumn))
        Byte1(&H81) : Word(columns.Count)
        For Each c As ResultColumn In columns
            Int4(0)
            ' Sent as nullable (SqlClient misreads the nullable-typed values of a NOT NULL column),
            ' and updatable "unknown" so that SqlClient reports the column writable.
            Word(1 Or &H8)
            Byte1(c.TdsType)
            Select Case c.TdsType
                Case &H6A
                    Byte1(17) : Byte1(c.Precision) : Byte1(c.Scale)
                Case &H28
                Case &HE7
                    Word(8000) : Raw(Collation)
                Case Else
                    Byte1(c.Size)
            End Select
            BVarchar(c.Name)
        Next
    End Sub

    ''' <summary>TABNAME and COLINFO for browse mode: base table and key columns.</summary>
    Public Sub BrowseInfo(ByVal table As String, ByVal columns As List(Of ResultColumn))
        Dim body As New TokenWriter
        body.Byte1(2) : body.UsVarchar("dbo") : body.UsVarchar(table)
        WithLength(&HA4, body)
        body = New TokenWriter
        For i As Integer = 0 To columns.Count - 1
            Dim c As ResultColumn = columns(i)
            body.Byte1(i + 1)
            If c.BaseColumn Is Nothing Then
                body.Byte1(0) : body.Byte1(4)
            ElseIf c.BaseColumn = c.Name Then
                body.Byte1(1) : body.Byte1(If(c.IsKey, 8, 0))
            Else
                body.Byte1(1) : body.Byte1(If(c.IsKey, 8, 0) Or &H20) : body.BVarchar(c.BaseColumn)
            End If
        Next
        WithLength(&HA5, body)
    End Sub

    Public Sub Row(ByVal columns As List(Of ResultColumn), ByVal values() As Object)
        Byte1(&HD1)
        For i As Integer = 0 To columns.Count - 1
            Dim c As ResultColumn = columns(i)
            Dim v As Object = values(i)
            If v Is Nothing OrElse v Is DBNull.Value Then
                If c.TdsType = &HE7 Then Word(&HFFFF) Else Byte1(0)
                Continue For
            End If
            Select Case c.TdsType
                Case &H26
                    Dim n As Long = Convert.ToInt64(v)
                    Byte1(c.Size)
                    For k As Integer = 0 To c.Size - 1
                        Byte1(CInt((n >> (8 * k)) And &HFF))
                    Next
                Case &H68
                    Byte1(1) : Byte1(If(Convert.ToDouble(v) <> 0, 1, 0))
                Case &H6D
                    Byte1(c.Size)
                    If c.Size = 4 Then Raw(BitConverter.GetBytes(Convert.ToSingle(v))) Else Raw(BitConverter.GetBytes(Convert.ToDouble(v)))
                Case &H6E
                    Dim n As Long = CLng(Decimal.Round(Convert.ToDecimal(v) * 10000D))
                    Byte1(8) : Int4(n >> 32) : Int4(n And &HFFFFFFFFL)
                Case &H6A
                    Dim d As Decimal = Decimal.Round(Convert.ToDecimal(v), c.Scale) * CDec(Math.Pow(10, c.Scale))
                    Dim magnitude() As Byte = New System.Numerics.BigInteger(Decimal.Truncate(Math.Abs(d))).ToByteArray()
                    Byte1(17) : Byte1(If(d < 0, 0, 1))
                    Dim fixed(15) As Byte
                    Array.Copy(magnitude, fixed, Math.Min(16, magnitude.Length))
                    Raw(fixed)
                Case &H6F
                    Dim t As DateTime = SqlEngine.ToDate(v)
                    Byte1(8) : Int4(CLng((t.Date - New DateTime(1900, 1, 1)).TotalDays))
                    Int4(CLng(Math.Round(t.TimeOfDay.TotalMilliseconds * 0.3)))
                Case &H28
                    Dim days As Integer = CInt((SqlEngine.ToDate(v).Date - New DateTime(1, 1, 1)).TotalDays)
                    Byte1(3) : Byte1(days) : Byte1(days >> 8) : Byte1(days >> 16)
                Case Else
                    ' Binary values go out as hex text and any text is cut to 4000 characters,
                    ' where SQL Server sends binary data as bytes and long values whole.
                    Dim s As String = If(TypeOf v Is Byte(), BitConverter.ToString(DirectCast(v, Byte())).Replace("-", ""), Convert.ToString(v))
                    If s.Length > 4000 Then s = s.Substring(0, 4000)
                    Word(s.Length * 2) : Raw(Encoding.Unicode.GetBytes(s))
            End Select
        Next
    End Sub

End Class

''' <summary>A result column as sent in COLMETADATA, with its base table column for browse mode.</summary>
Public Class ResultColumn
    Public Name As String
    Public TdsType As Integer = &HE7
    Public Size As Integer
    Public Precision As Integer
    Public Scale As Integer
    Public BaseTable As String
    Public BaseColumn As String
    Public IsKey As Boolean
End Class
