' Part of the SQL Server stand-in: one client connection, its TDS 7.4 messages (MS-TDS 2.2) and the
' PostgreSQL connection that runs its statements.
Imports System.Data
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

Public Class Session
    Private ReadOnly stream As NetworkStream
    Private ReadOnly database As NpgsqlConnection
    Private transaction As NpgsqlTransaction
    Private packetSize As Integer = 4096
    Private formatOnly, browse As Boolean
    Private Shared ReadOnly Descriptor As Byte() = {1, 0, 0, 0, 0, 0, 0, 0}
    Private Shared ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("SQLSERVER_TRACE") = "1"

    Public Sub New(ByVal client As TcpClient, ByVal postgres As String)
        stream = client.GetStream()
        database = New NpgsqlConnection(postgres)
    End Sub

    Public Sub Run()
        Try
            database.Open()
            Do
                Dim type As Byte, status As Byte
                Dim message = ReadMessage(type, status)
                If message Is Nothing Then Exit Do
                ' Either reset flag only rolls back an open PostgreSQL transaction here, even with
                ' the skip-transaction flag, and the SET state in formatOnly and browse is kept;
                ' SQL Server resets the session and keeps the transaction when told to skip it.
                If (status And &H18) <> 0 Then EndTransaction(False)
                Dim reply As New TokenWriter()
                Select Case type
                    Case &H12 : Send(PreloginReply())
                        Continue Do
                    Case &H10 : Login(message, reply)
                    Case &H1 : Batch(Encoding.Unicode.GetString(message, HeadersLength(message), message.Length - HeadersLength(message)), Nothing, reply, False)
                    Case &H3 : Rpc(message, reply)
                    Case &HE : TransactionRequest(message, reply)
                    Case &H6 : reply.Done(&HFD, TokenWriter.DoneAttention, 0)
                    ' Other request types, such as bulk load, get an error token here, where SQL
                    ' Server would carry them out.
                    Case Else : reply.Error("Unsupported request " & type) : reply.Done(&HFD, TokenWriter.DoneError, 0)
                End Select
                Send(reply.Buffer.ToArray())
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            database.Dispose()
            stream.Dispose()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadExactly(header) Then Return Nothing
            type = header(0)
            If message.Length = 0 Then status = header(1)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadExactly(body) Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal buffer As Byte()) As Boolean
        Dim read = 0
        While read < buffer.Length
            Dim n = stream.Read(buffer, read, buffer.Length - read)
            If n = 0 Then Return False
            read += n
        End While
        Return True
    End Function

    Private Sub Send(ByVal data As Byte())
        Dim chunk = packetSize - 8, offset = 0, id = 1
        Do
            Dim length = Math.Min(chunk, data.Length - offset)
            Dim last = offset + length >= data.Length
            ' Every packet carries the fixed SPID 51 and packet ids counted from 1 for each
            ' message, whatever the connection; SQL Server puts the session's own SPID there.
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte((length + 8) >> 8), CByte((length + 8) And 255), 0, 51, CByte(id And 255), 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, length)
            offset += length
            id += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Shared Function PreloginReply() As Byte()
        ' VERSION, ENCRYPTION (not supported: no TLS follows), INSTOPT, THREADID, MARS.
        Dim options As Byte()() = {New Byte() {16, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim result As New MemoryStream()
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            result.Write(New Byte() {CByte(i), CByte(offset >> 8), CByte(offset And 255), 0, CByte(options(i).Length)}, 0, 5)
            offset += options(i).Length
        Next
        result.WriteByte(&HFF)
        For Each o In options
            result.Write(o, 0, o.Length)
        Next
        Return result.ToArray()
    End Function

    Private Sub Login(ByVal message As Byte(), ByVal reply As TokenWriter)
        ' No user name or password is read, so any login succeeds, unlike SQL Server; only the
        ' packet size, clamped to 512 through 32767, and the database name are used.
        packetSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(message, 8)))
        Dim dbOffset = BitConverter.ToUInt16(message, 68), dbLength = BitConverter.ToUInt16(message, 70)
        Dim catalog = Encoding.Unicode.GetString(message, dbOffset, dbLength * 2)
        reply.CollationChange()
        ' The requested database is only echoed back; statements still run on the PostgreSQL
        ' database named in the connection string.
        reply.EnvChange(1, If(catalog = "", database.Database, catalog), "master")
        reply.EnvChange(4, packetSize.ToString(), packetSize.ToString())
        reply.LoginAck()
        reply.Done(&HFD, 0, 0)
    End Sub

    ''' <summary>Length of the ALL_HEADERS block that starts batch, RPC and transaction requests.</summary>
    Private Shared Function HeadersLength(ByVal message As Byte()) As Integer
        Return If(message.Length >= 4, BitConverter.ToInt32(message, 0), 0)
    End Function

    Private Sub TransactionRequest(ByVal message As Byte(), ByVal reply As TokenWriter)
        Select Case BitConverter.ToUInt16(message, HeadersLength(message))
            Case 5
                EndTransaction(False)
                ' A begin request rolls back any open transaction and starts a new one, where SQL
                ' Server would nest it. Every descriptor is the same fixed value, and requests
                ' other than begin, commit and rollback, such as save, only get a DONE.
                transaction = database.BeginTransaction()
                reply.EnvChange(8, Descriptor, New Byte() {})
            Case 7
                EndTransaction(True)
                reply.EnvChange(9, New Byte() {}, Descriptor)
            Case 8
                EndTransaction(False)
                reply.EnvChange(10, New Byte() {}, Descriptor)
        End Select
        reply.Done(&HFD, 0, 0)
    End Sub

    Private Sub EndTransaction(ByVal commit As Boolean)
        If transaction Is Nothing Then Return
        If commit Then transaction.Commit() Else transaction.Rollback()
        transaction.Dispose()
        transaction = Nothing
    End Sub

    ''' <summary>A remote procedure call: sp_executesql (id 10) or a procedure by name.</summary>
    Private Sub Rpc(ByVal message As Byte(), ByVal reply As TokenWriter)
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        r.BaseStream.Position = HeadersLength(message)
        Dim nameLength = r.ReadUInt16()
        Dim procedure As String = If(nameLength = &HFFFF, r.ReadUInt16().ToString(), Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2)))
        r.ReadUInt16()
        Dim parameters As New List(Of NpgsqlParameter)
        While r.BaseStream.Position < message.Length
            Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2)).TrimStart("@"c)
            Dim isOutput = (r.ReadByte() And 1) <> 0
            Dim value = ReadValue(r)
            If isOutput AndAlso value Is DBNull.Value Then Continue While
            Dim p As New NpgsqlParameter(name, If(value, DBNull.Value))
            If TypeOf value Is String Then p.NpgsqlDbType = NpgsqlDbType.Unknown
            parameters.Add(p)
        End While
        Dim sql As String
        If procedure = "10" Then
            sql = CStr(parameters(0).Value)
            parameters.RemoveRange(0, Math.Min(2, parameters.Count))
        Else
            sql = TSql.ProcedureCall(procedure, parameters.Select(Function(p) p.ParameterName & " => @" & p.ParameterName))
        End If
        Batch(sql, parameters, reply, True)
        ' No RETURNVALUE tokens are sent for output parameters, and the return status is always 0
        ' whatever the procedure returns, unlike SQL Server.
        reply.ReturnStatus(0)
        reply.Done(&HFE, 0, 0)
    End Sub

    ''' <summary>Reads one parameter's TYPE_INFO and value; text comes back as String, binary as Byte().</summary>
    Private Shared Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H1F : Return DBNull.Value
            Case &H30 : Return CShort(r.ReadByte())
            Case &H32 : Return r.ReadByte() <> 0
            Case &H34 : Return r.ReadInt16()
            Case &H38 : Return r.ReadInt32()
            Case &H7F : Return r.ReadInt64()
            Case &H3E : Return r.ReadDouble()
            Case &H3B : Return CDbl(r.ReadSingle())
            Case &H3D : Return ReadDateTime(r)
            Case &H26, &H68, &H6D, &H6F, &H6A, &H6C
                r.ReadByte()
                Dim scale = 0
                If type = &H6A OrElse type = &H6C Then r.ReadByte() : scale = r.ReadByte()
                Dim length = r.ReadByte()
                If length = 0 Then Return DBNull.Value
                Select Case type
                    Case &H68 : Return r.ReadByte() <> 0
                    Case &H6D : Return If(length = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                    Case &H6F : Return ReadDateTime(r)
                    Case &H6A, &H6C
                        Dim positive = r.ReadByte() = 1
                        Dim digits As New Numerics.BigInteger(r.ReadBytes(length - 1).Concat(New Byte() {0}).ToArray())
                        Dim result = CDec(digits.ToString()) / CDec(Math.Pow(10, scale))
                        Return If(positive, result, -result)
                    Case Else
                        Select Case length
                            Case 1 : Return CShort(r.ReadByte())
                            Case 2 : Return r.ReadInt16()
                            Case 4 : Return r.ReadInt32()
                            Case Else : Return r.ReadInt64()
                        End Select
                End Select
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim maxLength = r.ReadUInt16()
                Dim isText = type <> &HA5 AndAlso type <> &HAD
                If isText Then r.ReadBytes(5)
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    data = ReadPlp(r)
                Else
                    Dim length = r.ReadUInt16()
                    data = If(length = &HFFFF, Nothing, r.ReadBytes(length))
                End If
                If data Is Nothing Then Return DBNull.Value
                If Not isText Then Return data
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Encoding.Latin1).GetString(data)
            Case &H22, &H23, &H63
                r.ReadInt32()
                If type <> &H22 Then r.ReadBytes(5)
                Dim length = r.ReadInt32()
                If length = -1 Then Return DBNull.Value
                Dim data = r.ReadBytes(length)
                Select Case type
                    Case &H22 : Return data
                    Case &H63 : Return Encoding.Unicode.GetString(data)
                    Case Else : Return Encoding.Latin1.GetString(data)
                End Select
            Case Else
                ' Unlisted types, such as uniqueidentifier, money or datetime2, throw here; Run
                ' catches the exception and closes the connection, where SQL Server would accept
                ' the parameter.
                Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2"))
        End Select
    End Function

    Private Shared Function ReadPlp(ByVal r As BinaryReader) As Byte()
        If r.ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim length = r.ReadInt32()
            If length = 0 Then Return data.ToArray()
            data.Write(r.ReadBytes(length), 0, length)
        Loop
    End Function

    Private Shared Function ReadDateTime(ByVal r As BinaryReader) As DateTime
        Dim days = r.ReadInt32()
        Return New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(r.ReadUInt32() / 0.3)
    End Function

    ''' <summary>Runs a batch (or the statement of an RPC) on PostgreSQL and writes its results.</summary>
    Private Sub Batch(ByVal sql As String, ByVal parameters As List(Of NpgsqlParameter), ByVal reply As TokenWriter, ByVal inProc As Boolean)
        Dim doneToken As Byte = If(inProc, &HFF, &HFD)
        Dim trailing As String = Nothing
        sql = TSql.TakeSetOptions(sql, formatOnly, browse, trailing)
        Dim translated = TSql.Translate(sql)
        If Trace Then Console.Error.WriteLine("<< " & sql & If(browse, " (browse)", "") & If(formatOnly, " (format only)", "") & vbLf & ">> " & translated & " " & String.Join(", ", If(parameters, New List(Of NpgsqlParameter)).Select(Function(p) p.ParameterName & "=" & Convert.ToString(p.Value))))
        If translated.Trim() = "" Then
            reply.Done(doneToken, 0, 0)
            TSql.TakeSetOptions(trailing, formatOnly, browse, Nothing)
            Return
        End If
        Dim names = ColumnNames(sql)
        Dim output As New TokenWriter()
        Try
            If transaction IsNot Nothing Then transaction.Save("statement")
            Using command As New NpgsqlCommand(translated, database, transaction)
                If parameters IsNot Nothing Then command.Parameters.AddRange(parameters.ToArray())
                Using reader = command.ExecuteReader(If(browse, CommandBehavior.KeyInfo, CommandBehavior.Default))
                    Dim results = 0
                    Do
                        If reader.FieldCount = 0 Then Continue Do
                        results += 1
                        Dim tables As New List(Of String)
                        Dim columns = Describe(reader, names, tables)
                        Dim rows As New List(Of Object())
                        While Not formatOnly AndAlso reader.Read()
                            Dim values(reader.FieldCount - 1) As Object
                            reader.GetValues(values)
                            rows.Add(values)
                        End While
                        For i = 0 To columns.Count - 1
                            Dim column = i
                            columns(i).IsLong = columns(i).Kind = ColumnKind.Text AndAlso rows.Any(Function(r) Convert.ToString(r(column)).Length > 4000)
                        Next
                        output.ColumnMetadata(columns)
                        If browse Then output.BrowseInfo(tables, columns)
                        rows.ForEach(Sub(r) output.Row(columns, r))
                        output.Done(doneToken, TokenWriter.DoneMore Or If(formatOnly, 0, TokenWriter.DoneCount), rows.Count)
                    Loop While reader.NextResult()
                    If results = 0 Then
                        output.Done(doneToken, If(reader.RecordsAffected >= 0, TokenWriter.DoneCount, 0), Math.Max(0, reader.RecordsAffected), 0)
                    Else
                        output.Done(doneToken, 0, 0)
                    End If
                End Using
            End Using
            If transaction IsNot Nothing Then transaction.Release("statement")
            output.Buffer.WriteTo(reply.Buffer)
        Catch ex As Exception When TypeOf ex Is NpgsqlException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is InvalidCastException
            If Trace Then Console.Error.WriteLine("!! " & ex.Message)
            If transaction IsNot Nothing Then transaction.Rollback("statement")
            reply.Error(ex.Message)
            reply.Done(doneToken, TokenWriter.DoneError, 0)
        End Try
        TSql.TakeSetOptions(trailing, formatOnly, browse, Nothing)
    End Sub

    ''' <summary>
    ''' The columns of the current result, named as the query wrote them (PostgreSQL lowers names),
    ''' with their base tables and keys when the client browses.
    ''' </summary>
    Private Function Describe(ByVal reader As NpgsqlDataReader, ByVal names As Dictionary(Of String, String), ByVal tables As List(Of String)) As List(Of ResultColumn)
        Dim columns As New List(Of ResultColumn)
        Dim schema = If(browse, reader.GetColumnSchema(), Nothing)
        If browse Then tables.AddRange(schema.Select(Function(c) c.BaseTableName).Where(Function(t) t IsNot Nothing).Distinct())
        For i = 0 To reader.FieldCount - 1
            Dim name = reader.GetName(i)
            Dim written As String = Nothing
            ' A column not spelled out in the statement, as with SELECT *, keeps the name
            ' PostgreSQL reports rather than the case it was declared with.
            Dim c As New ResultColumn With {.Name = If(names.TryGetValue(name, written), written, name)}
            Dim type = reader.GetFieldType(i)
            If type Is GetType(Short) Then
                c.Kind = ColumnKind.Int16
            ElseIf type Is GetType(Integer) Then
                c.Kind = ColumnKind.Int32
            ElseIf type Is GetType(Long) Then
                c.Kind = ColumnKind.Int64
            ElseIf type Is GetType(Boolean) Then
                c.Kind = ColumnKind.Bit
            ElseIf type Is GetType(Double) OrElse type Is GetType(Single) OrElse type Is GetType(Decimal) Then
                c.Kind = ColumnKind.Float
            ElseIf type Is GetType(DateTime) OrElse type Is GetType(DateOnly) Then
                c.Kind = ColumnKind.DateTime
            ElseIf type Is GetType(Byte()) Then
                c.Kind = ColumnKind.Binary
            Else
                c.Kind = ColumnKind.Text
            End If
            If browse AndAlso schema(i).BaseTableName IsNot Nothing Then
                c.TableNumber = tables.IndexOf(schema(i).BaseTableName) + 1
                c.BaseName = If(names.TryGetValue(schema(i).BaseColumnName, written), written, schema(i).BaseColumnName)
                c.IsKey = schema(i).IsKey.GetValueOrDefault()
                c.IsIdentity = schema(i).IsAutoIncrement.GetValueOrDefault()
            End If
            columns.Add(c)
        Next
        Return columns
    End Function

    ''' <summary>Each identifier of the query, by its lower-case form, as it was first written.</summary>
    Private Shared Function ColumnNames(ByVal sql As String) As Dictionary(Of String, String)
        Dim names As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(sql, "[A-Za-z_][A-Za-z0-9_]*")
            names.TryAdd(m.Value.ToLowerInvariant(), m.Value)
        Next
        Return names
    End Function
End Class
