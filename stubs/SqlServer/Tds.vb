' Stands in for Microsoft SQL Server (and, in CSV mode, for the Microsoft Text Driver) for testing here:
' the TDS 7.4 side of one client connection - packets, PRELOGIN, LOGIN7, SQL batches, RPC calls
' (sp_executesql, sp_prepexec, sp_prepare, sp_execute, sp_unprepare), ATTENTION - and the tokens of
' the answers.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Serves one client connection until it closes.
''' </summary>
Public Class TdsSession

    Private ReadOnly mStream As NetworkStream
    Private ReadOnly mRunner As TSqlRunner
    Private mPacketSize As Integer = 4096
    Private mPacketID As Byte = 0
    ''' <summary>Prepared statements by handle: {statement, parameter declarations}.</summary>
    Private ReadOnly mPrepared As New Dictionary(Of Integer, String())
    Private mNextHandle As Integer = 1

    Public Sub New(client As TcpClient, runner As TSqlRunner)
        mStream = client.GetStream()
        mRunner = runner
    End Sub

    Public Sub Run()
        Do
            Dim type As Byte
            Dim message As Byte() = ReadMessage(type)
            If message Is Nothing Then Return
            Dim w As New TokenWriter
            Try
                Select Case type
                    Case &H12 : WritePrelogin(w)
                    Case &H10 : Login(message, w)
                    Case &H1 : Batch(message, w)
                    Case &H3 : Rpc(message, w)
                    Case &H6 : w.Done(&HFD, &H20, 0, 0)
                    ' Any other request type, such as a transaction manager request, gets an ERROR
                    ' token here, whereas SQL Server carries it out.
                    Case Else : Throw New NotSupportedException("Request type " & type & " is not supported here.")
                End Select
            Catch ex As Exception When Not TypeOf ex Is IOException
                ' A request that could not be read or answered still gets an answer the client can raise.
                w = New TokenWriter
                Report(w, ex, "request type " & type)
                w.Done(&HFD, 2, 0, 0)
            End Try
            Send(w)
            If type = &H10 Then mPacketSize = mNegotiated
        Loop
    End Sub

#Region "Packets"

    ''' <summary>
    ''' Reads one whole message (its packets joined); Nothing when the client has closed.
    ''' </summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadExact(header) Then Return Nothing
            type = header(0)
            Dim body(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not ReadExact(body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadExact(buffer As Byte()) As Boolean
        Dim got As Integer = 0
        While got < buffer.Length
            Dim n As Integer = mStream.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends the writer's tokens as a tabular-result message split into packets of the negotiated size.
    ''' </summary>
    Private Sub Send(w As TokenWriter)
        Dim data As Byte() = w.Buffer.ToArray()
        Dim chunk As Integer = mPacketSize - 8
        Dim offset As Integer = 0
        Do
            Dim n As Integer = Math.Min(chunk, data.Length - offset)
            Dim last As Boolean = offset + n >= data.Length
            mPacketID = CByte((mPacketID + 1) And &HFF)
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((n + 8) >> 8)
            packet(3) = CByte((n + 8) And &HFF)
            packet(6) = mPacketID
            Array.Copy(data, offset, packet, 8, n)
            mStream.Write(packet, 0, packet.Length)
            offset += n
        Loop Until offset >= data.Length
    End Sub

#End Region

#Region "Login"

    Private mNegotiated As Integer = 4096

    ''' <summary>
    ''' PRELOGIN answer: version, no encryption (ENCRYPT_NOT_SUP), instance ok, thread id, no MARS.
    ''' </summary>
    Private Shared Sub WritePrelogin(w As TokenWriter)
        Dim options As New List(Of KeyValuePair(Of Byte, Byte())) From {
            New KeyValuePair(Of Byte, Byte())(0, {16, 0, 7, &HD0, 0, 0}),
            New KeyValuePair(Of Byte, Byte())(1, {2}),
            New KeyValuePair(Of Byte, Byte())(2, {0}),
            New KeyValuePair(Of Byte, Byte())(3, {0, 0, 0, 0}),
            New KeyValuePair(Of Byte, Byte())(4, {0})}
        Dim offset As Integer = options.Count * 5 + 1
        For Each o In options
            w.U8(o.Key)
            w.U8(offset >> 8) : w.U8(offset)
            w.U8(o.Value.Length >> 8) : w.U8(o.Value.Length)
            offset += o.Value.Length
        Next
        w.U8(&HFF)
        For Each o In options
            w.Raw(o.Value)
        Next
    End Sub

    ''' <summary>
    ''' Accepts any LOGIN7: LOGINACK for TDS 7.4, the database, collation, language and packet size.
    ''' </summary>
    Private Sub Login(message As Byte(), w As TokenWriter)
        Dim size As Long = BitConverter.ToUInt32(message, 8)
        mNegotiated = CInt(If(size < 512, 4096, Math.Min(size, 32767)))
        ' The database name is taken without checking that such a database exists, whereas SQL
        ' Server fails the login for a database it does not have. An empty name becomes master
        ' here, while SQL Server uses the login's default database.
        Dim database As String = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), BitConverter.ToUInt16(message, 70) * 2)
        If database = "" Then database = "master"

        Dim ack As New TokenWriter
        ack.U8(1)
        ' TDS 7.4 is always acknowledged, whatever version the LOGIN7 asks for, whereas SQL Server
        ' answers with the version it agrees on with the client, which can be lower for an older
        ' client.
        ack.Raw({&H74, 0, 0, 4})
        ack.BVarchar("Microsoft SQL Server")
        ack.Raw({16, 0, 7, &HD0})
        w.U8(&HAD)
        w.WithLength(ack)
        w.EnvChange(1, database, "master")
        ' The language is always reported as us_english and any language named in LOGIN7 is
        ' ignored, unlike SQL Server, which switches the session to a requested language.
        w.EnvChange(2, "us_english", "")
        Dim collation As New TokenWriter
        collation.U8(7)
        collation.U8(5)
        collation.Raw(TokenWriter.Collation)
        collation.U8(0)
        w.U8(&HE3)
        w.WithLength(collation)
        w.EnvChange(4, mNegotiated.ToString(), "4096")
        w.Done(&HFD, 0, 0, 0)
    End Sub

#End Region

#Region "Requests"

    ''' <summary>
    ''' The offset past ALL_HEADERS, which TDS 7.2 and later put before a batch's text or an RPC.
    ''' </summary>
    Private Shared Function SkipHeaders(message As Byte()) As Integer
        If message.Length < 4 Then Return 0
        Dim total As Long = BitConverter.ToUInt32(message, 0)
        Return If(total >= 4 AndAlso total <= message.Length, CInt(total), 0)
    End Function

    Private Sub Batch(message As Byte(), w As TokenWriter)
        Dim start As Integer = SkipHeaders(message)
        Dim sql As String = Encoding.Unicode.GetString(message, start, message.Length - start)
        Dim results As New List(Of StatementResult)
        Dim failure As Exception = Nothing
        Try
            mRunner.Run(sql, Nothing, results)
        Catch ex As Exception
            failure = ex
        End Try
        If failure Is Nothing AndAlso results.Count = 0 Then
            w.Done(&HFD, 0, 0, 0)
            Return
        End If
        WriteResults(w, results, &HFD, failure Is Nothing)
        If failure IsNot Nothing Then
            Report(w, failure, sql)
            w.Done(&HFD, 2, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' One RPC: sp_executesql (10), sp_prepare (11), sp_execute (12), sp_prepexec (13), sp_unprepare (15),
    ''' by id or by name. Parameters without a name take the names of the declaration list in order.
    ''' </summary>
    Private Sub Rpc(message As Byte(), w As TokenWriter)
        Dim r As New TdsReader(message) With {.Pos = SkipHeaders(message)}
        Dim nameLength As Integer = r.U16()
        Dim procID As Integer
        If nameLength = &HFFFF Then
            procID = r.U16()
        Else
            Dim procName As String = r.Ucs2(nameLength).ToLowerInvariant()
            procName = procName.Substring(procName.LastIndexOf("."c) + 1)
            procID = Array.IndexOf({"sp_executesql", "sp_prepare", "sp_execute", "sp_prepexec", "", "sp_unprepare"}, procName) + 10
            If procID < 10 Then procID = 0
        End If
        ' The option flags are read and ignored, so a call that asks for no metadata still gets
        ' COLMETADATA before its rows, unlike SQL Server.
        r.U16()
        Dim names As New List(Of String)
        Dim values As New List(Of Object)
        ' Reading stops at the first byte of 0x80 or above, so further RPCs batched into the same
        ' message are never run, whereas SQL Server runs each of them in turn.
        While Not r.AtEnd AndAlso r.Peek() < &H80
            names.Add(r.BVarchar())
            ' Each parameter's status flags are skipped, so an OUTPUT parameter gets no
            ' RETURNVALUE back. The only exception is the handle of sp_prepare and sp_prepexec.
            ' SQL Server returns the value of every output parameter.
            r.U8()
            values.Add(r.TypedValue())
        End While

        Dim sql As String = Nothing
        Dim declarations As String = ""
        Dim first As Integer
        Dim handle As Integer = -1
        ' A procedure given by an id other than these five matches no case. The call then ends
        ' with status 0, with no result and no effect. SQL Server instead runs the system
        ' procedure that the id names.
        Select Case procID
            Case 10
                sql = CStr(values(0))
                If values.Count > 1 Then declarations = CStr(values(1))
                first = 2
            Case 11, 13
                handle = mNextHandle
                mNextHandle += 1
                declarations = If(values(1), "").ToString()
                mPrepared(handle) = {CStr(values(2)), declarations}
                If procID = 13 Then sql = CStr(values(2))
                first = 3
            Case 12
                Dim prepared As String() = mPrepared(CInt(values(0)))
                sql = prepared(0)
                declarations = prepared(1)
                first = 1
            Case 15
                mPrepared.Remove(CInt(values(0)))
        End Select

        Dim results As New List(Of StatementResult)
        Dim failure As Exception = Nothing
        If procID = 0 Then
            failure = New NotSupportedException("Could not find stored procedure.")
        ElseIf sql IsNot Nothing Then
            Dim declared As List(Of String) = Regex.Matches(declarations, "@\w+").Select(Function(m) m.Value).ToList()
            Dim params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = first To values.Count - 1
                Dim name As String = names(i)
                If name = "" AndAlso i - first < declared.Count Then name = declared(i - first)
                If Not name.StartsWith("@") Then name = "@" & name
                params(name) = values(i)
            Next
            Try
                mRunner.Run(sql, params, results)
            Catch ex As Exception
                failure = ex
            End Try
        End If

        WriteResults(w, results, &HFF, False)
        If failure IsNot Nothing Then Report(w, failure, sql)
        w.U8(&H79)
        w.U32(If(failure Is Nothing, 0, 1))
        If handle >= 0 Then w.ReturnValue(names(0), handle)
        w.Done(&HFE, If(failure Is Nothing, 0, 2), 0, 0)
    End Sub

    ''' <summary>
    ''' Each statement's result set (if any) and its DONE (DONEINPROC inside an RPC); row counts for
    ''' selects and INSERT/UPDATE/DELETE. The last DONE of a batch ends the answer when lastIsFinal.
    ''' </summary>
    Private Shared Sub WriteResults(w As TokenWriter, results As List(Of StatementResult), token As Byte, lastIsFinal As Boolean)
        For i As Integer = 0 To results.Count - 1
            Dim result As StatementResult = results(i)
            Dim status As Integer = If(lastIsFinal AndAlso i = results.Count - 1, 0, 1)
            If result.Columns IsNot Nothing Then
                w.ColMetadata(result.Columns)
                For Each row As Object() In result.Rows
                    w.Row(result.Columns, row)
                Next
            End If
            If result.RowCount >= 0 Then status = status Or &H10
            w.Done(token, status, If(result.Columns IsNot Nothing, &HC1, 0), Math.Max(0, result.RowCount))
        Next
    End Sub

    Private Shared Sub Report(w As TokenWriter, failure As Exception, sql As String)
        Console.Error.WriteLine("error: " & failure.Message & " in: " & sql)
        w.ErrorToken(failure.Message)
    End Sub

#End Region

End Class

''' <summary>
''' Builds a token stream in little-endian order.
''' </summary>
Public Class TokenWriter

    ''' <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Public ReadOnly Buffer As New MemoryStream

    Public Sub U8(v As Integer)
        Buffer.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub

    Public Sub U32(v As Long)
        U16(CInt(v And &HFFFF)) : U16(CInt((v >> 16) And &HFFFF))
    End Sub

    Public Sub U64(v As Long)
        U32(v And &HFFFFFFFFL) : U32((v >> 32) And &HFFFFFFFFL)
    End Sub

    Public Sub Raw(bytes As Byte())
        Buffer.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub BVarchar(s As String)
        U8(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub UsVarchar(s As String)
        U16(s.Length) : Raw(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Another writer's bytes after their 2-byte length.</summary>
    Public Sub WithLength(inner As TokenWriter)
        U16(CInt(inner.Buffer.Length)) : Raw(inner.Buffer.ToArray())
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim inner As New TokenWriter
        inner.U8(type) : inner.BVarchar(newValue) : inner.BVarchar(oldValue)
        U8(&HE3) : WithLength(inner)
    End Sub

    Public Sub Done(token As Byte, status As Integer, command As Integer, count As Long)
        U8(token) : U16(status) : U16(command) : U64(count)
    End Sub

    ''' <summary>An ERROR token of class 16, so that SqlClient raises SqlException with the message.</summary>
    Public Sub ErrorToken(message As String)
        Dim inner As New TokenWriter
        inner.U32(50000) : inner.U8(1) : inner.U8(16)
        inner.UsVarchar(message) : inner.BVarchar("BellaRex") : inner.BVarchar("") : inner.U32(1)
        U8(&HAA) : WithLength(inner)
    End Sub

    ''' <summary>An int OUTPUT parameter's value (the handle of sp_prepare and sp_prepexec).</summary>
    Public Sub ReturnValue(name As String, value As Integer)
        U8(&HAC) : U16(0) : BVarchar(name) : U8(1) : U32(0) : U16(1)
        U8(&H26) : U8(4) : U8(4) : U32(value)
    End Sub

    Private Shared Function DecimalLength(precision As Byte) As Integer
        Return If(precision <= 9, 5, If(precision <= 19, 9, If(precision <= 28, 13, 17)))
    End Function

    Public Sub ColMetadata(columns As List(Of ResultColumn))
        U8(&H81) : U16(columns.Count)
        For Each c As ResultColumn In columns
            U32(0) : U16(1)
            Select Case c.Kind
                Case "int" : U8(&H26) : U8(4)
                Case "bigint" : U8(&H26) : U8(8)
                Case "float" : U8(&H6D) : U8(8)
                Case "bit" : U8(&H68) : U8(1)
                Case "datetime" : U8(&H6F) : U8(8)
                Case "decimal" : U8(&H6A) : U8(DecimalLength(c.Precision)) : U8(c.Precision) : U8(c.Scale)
                Case Else : U8(&HE7) : U16(If(c.IsMax, &HFFFF, 8000)) : Raw(Collation)
            End Select
            BVarchar(c.Name)
        Next
    End Sub

    Public Sub Row(columns As List(Of ResultColumn), values As Object())
        U8(&HD1)
        For i As Integer = 0 To columns.Count - 1
            Dim c As ResultColumn = columns(i)
            Dim v As Object = values(i)
            If v Is Nothing Then
                If c.Kind <> "nvarchar" Then
                    U8(0)
                ElseIf c.IsMax Then
                    U64(-1)
                Else
                    U16(&HFFFF)
                End If
                Continue For
            End If
            Select Case c.Kind
                Case "int" : U8(4) : U32(CInt(v))
                Case "bigint" : U8(8) : U64(CLng(v))
                Case "float" : U8(8) : Raw(BitConverter.GetBytes(CDbl(v)))
                Case "bit" : U8(1) : U8(If(CBool(v), 1, 0))
                Case "datetime"
                    Dim d As Date = CDate(v)
                    Dim ticks As Long = Math.Min(25919999L, CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond)))
                    U8(8) : U32((d.Date - #1/1/1900#).Days) : U32(ticks)
                Case "decimal"
                    Dim value As Decimal = CDec(v)
                    Dim length As Integer = DecimalLength(c.Precision)
                    Dim bits As Integer() = Decimal.GetBits(Decimal.Truncate(Math.Abs(value) * CDec(Math.Pow(10, c.Scale))))
                    U8(length) : U8(If(value < 0, 0, 1))
                    For k As Integer = 0 To (length - 1) \ 4 - 1
                        U32(If(k < 3, bits(k), 0) And &HFFFFFFFFL)
                    Next
                Case Else
                    Dim bytes As Byte() = Encoding.Unicode.GetBytes(CStr(v))
                    If c.IsMax Then
                        U64(bytes.Length)
                        If bytes.Length > 0 Then U32(bytes.Length) : Raw(bytes)
                        U32(0)
                    Else
                        U16(bytes.Length) : Raw(bytes)
                    End If
            End Select
        Next
    End Sub

End Class

''' <summary>
''' Reads a request: little-endian numbers, UCS-2 text and typed RPC parameter values.
''' </summary>
Public Class TdsReader

    Private ReadOnly mData As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        mData = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= mData.Length
        End Get
    End Property

    Public Function Peek() As Integer
        Return mData(Pos)
    End Function

    Public Function Bytes(n As Integer) As Byte()
        Dim result(n - 1) As Byte
        Array.Copy(mData, Pos, result, 0, n)
        Pos += n
        Return result
    End Function

    Public Function U8() As Integer
        Pos += 1
        Return mData(Pos - 1)
    End Function

    Public Function U16() As Integer
        Return U8() Or (U8() << 8)
    End Function

    Public Function U32() As Long
        Return U16() Or (CLng(U16()) << 16)
    End Function

    ''' <summary>Unsigned little-endian number of n bytes.</summary>
    Public Function UN(n As Integer) As Long
        Dim v As Long = 0
        For k As Integer = 0 To n - 1
            v = v Or (CLng(U8()) << (8 * k))
        Next
        Return v
    End Function

    Public Function Ucs2(chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function

    Public Function BVarchar() As String
        Return Ucs2(U8())
    End Function

    ''' <summary>
    ''' One parameter's TYPE_INFO and value, as Long, Double, Decimal, Boolean, Date, String, Byte() or
    ''' Nothing for NULL.
    ''' </summary>
    Public Function TypedValue() As Object
        Dim type As Integer = U8()
        Select Case type
            Case &H1F : Return Nothing
            Case &H30, &H34, &H38, &H7F, &H32, &H3B, &H3E, &H3D, &H3A, &H3C, &H7A
                Dim size As Integer = If(type = &H30 OrElse type = &H32, 1, If(type = &H34, 2,
                                      If(type = &H38 OrElse type = &H3B OrElse type = &H3A OrElse type = &H7A, 4, 8)))
                Return Fixed(type, size)
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                U8()
                Dim size As Integer = U8()
                If size = 0 Then Return Nothing
                Select Case type
                    Case &H26 : Return Fixed(If(size = 1, &H30, If(size = 2, &H34, If(size = 4, &H38, &H7F))), size)
                    Case &H68 : Return Fixed(&H32, size)
                    Case &H6D : Return Fixed(If(size = 4, &H3B, &H3E), size)
                    Case &H6E : Return Fixed(If(size = 4, &H7A, &H3C), size)
                    Case &H6F : Return Fixed(If(size = 4, &H3A, &H3D), size)
                    Case Else : Return New Guid(Bytes(16)).ToString()
                End Select
            Case &H6A, &H6C, &H37, &H3F
                U8() : U8()
                Dim scale As Integer = U8()
                Dim size As Integer = U8()
                If size = 0 Then Return Nothing
                Dim positive As Boolean = U8() = 1
                Dim magnitude As Byte() = Bytes(size - 1)
                Array.Resize(magnitude, 16)
                Dim value As New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4),
                                         BitConverter.ToInt32(magnitude, 8), Not positive, CByte(scale))
                Return value
            Case &H28
                If U8() = 0 Then Return Nothing
                Return New Date(1, 1, 1).AddDays(UN(3))
            Case &H29, &H2A, &H2B
                Dim scale As Integer = U8()
                Dim size As Integer = U8()
                If size = 0 Then Return Nothing
                Dim timeSize As Integer = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim time As New TimeSpan(UN(timeSize) * CLng(Math.Pow(10, 7 - scale)))
                If type = &H29 Then Return New Date(1900, 1, 1).Add(time)
                Dim value As Date = New Date(1, 1, 1).AddDays(UN(3)).Add(time)
                If type = &H2B Then value = value.AddMinutes(CShort(U16()))
                Return value
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD
                Dim maxLength As Integer = U16()
                Dim isText As Boolean = type <> &HA5 AndAlso type <> &HAD
                If isText Then Bytes(5)
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    data = Plp()
                Else
                    Dim size As Integer = U16()
                    data = If(size = &HFFFF, Nothing, Bytes(size))
                End If
                Return Decode(type, data)
            Case &H63, &H23, &H22
                U32()
                If type <> &H22 Then Bytes(5)
                Dim size As Long = U32()
                Return Decode(type, If(size = &HFFFFFFFFL, Nothing, Bytes(CInt(size))))
            Case Else
                ' Types with no case here, such as xml, sql_variant, user-defined types and
                ' table-valued parameters, make the whole request fail. SQL Server accepts all of
                ' these.
                Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported here.")
        End Select
    End Function

    Private Function Fixed(type As Integer, size As Integer) As Object
        Select Case type
            Case &H30 : Return CLng(U8())
            Case &H34 : Return CLng(CShort(U16()))
            Case &H38 : Return CLng(BitConverter.ToInt32(Bytes(4), 0))
            Case &H7F : Return BitConverter.ToInt64(Bytes(8), 0)
            Case &H32 : Return U8() <> 0
            Case &H3B : Return CDbl(BitConverter.ToSingle(Bytes(4), 0))
            Case &H3E : Return BitConverter.ToDouble(Bytes(8), 0)
            Case &H3A
                Dim days As Integer = U16()
                Return New Date(1900, 1, 1).AddDays(days).AddMinutes(U16())
            Case &H3D
                Dim days As Integer = BitConverter.ToInt32(Bytes(4), 0)
                Dim ticks As Long = U32()
                Return New Date(1900, 1, 1).AddDays(days).AddTicks(CLng(Math.Round(ticks * TimeSpan.TicksPerSecond / 300.0 / 10000)) * 10000)
            Case &H7A : Return BitConverter.ToInt32(Bytes(4), 0) / 10000D
            Case Else
                Dim high As Long = BitConverter.ToInt32(Bytes(4), 0)
                Return ((high << 32) Or U32()) / 10000D
        End Select
    End Function

    ''' <summary>A PLP (partially length-prefixed) value: total length, chunks, a zero terminator.</summary>
    Private Function Plp() As Byte()
        Dim total As Long = BitConverter.ToInt64(Bytes(8), 0)
        If total = -1 Then Return Nothing
        Dim data As New MemoryStream
        Do
            Dim size As Integer = CInt(U32())
            If size = 0 Then Exit Do
            data.Write(Bytes(size), 0, size)
        Loop
        Return data.ToArray()
    End Function

    Private Shared Function Decode(type As Integer, data As Byte()) As Object
        If data Is Nothing Then Return Nothing
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            ' varchar and text values are decoded as Latin-1 whatever collation they carry. SQL
            ' Server uses the code page of the value's collation, so some bytes above 0x7F can
            ' come out as different characters.
            Case &HA7, &HAF, &H23 : Return Encoding.Latin1.GetString(data)
            Case Else : Return data
        End Select
    End Function

End Class
