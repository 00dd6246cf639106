' Stand-in for the department's SQL Server (dbserver.example, database deptdb), which can't be had here.
' It listens on 127.0.0.1:1433, speaks the part of TDS that Mono's SqlClient uses for this project,
' accepts any login, and hands each statement unchanged, with its parameters, to PostgreSQL's deptdb.
Module Program
    Public ReadOnly Database As NpgsqlDataSource = NpgsqlDataSource.Create("Host=/var/run/postgresql;Database=deptdb")
    Public Descriptors As Long

    Sub Main()
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient())
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub
End Module

Class TdsSession
    ' PRELOGIN answer: version 15.0.2000, encryption not supported
    Shared ReadOnly PreLogin As Byte() = {0, 0, &H1A, 0, 6, 1, 0, &H20, 0, 1, 2, 0, &H21, 0, 1, 3, 0, &H22, 0, 0, 4, 0, &H22, 0, 1, &HFF, &HF, 0, 7, &HD0, 0, 0, 2, 0, 0}
    Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}
    ReadOnly client As TcpClient
    ReadOnly stream As NetworkStream
    Dim packetSize As Integer = 4096
    Dim connection As NpgsqlConnection
    Dim transaction As NpgsqlTransaction
    Dim descriptor As Long

    Sub New(ByVal client As TcpClient)
        Me.client = client
        stream = client.GetStream()
    End Sub

    Sub Run()
        Try
            Do
                Dim type, status As Integer
                Dim request As Byte() = ReadMessage(type, status)
                If (status And 8) <> 0 Then EndTransaction(False)
                Dim reply As New MemoryStream
                Dim w As New BinaryWriter(reply)
                Select Case type
                    Case &H12
                        w.Write(PreLogin)
                    Case &H10
                        Login(request, w)
                    Case &H1
                        Dim start As Integer = BitConverter.ToInt32(request, 0)
                        Execute(Encoding.Unicode.GetString(request, start, request.Length - start), New List(Of NpgsqlParameter), w)
                    Case &H3
                        Rpc(request, w)
                    Case &HE
                        TransactionRequest(request, w)
                End Select
                Send(reply.ToArray())
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            EndTransaction(False)
            client.Close()
        End Try
    End Sub

    Function ReadMessage(ByRef type As Integer, ByRef status As Integer) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Dim first As Boolean = True
        Do
            stream.ReadExactly(header)
            If first Then type = header(0) : status = header(1) : first = False
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(body)
            message.Write(body)
        Loop Until (header(1) And 1) <> 0
        Return message.ToArray()
    End Function

    Sub Send(ByVal payload As Byte())
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Dim last As Boolean
        Do
            Dim size As Integer = Math.Min(packetSize - 8, payload.Length - offset)
            last = offset + size >= payload.Length
            Dim header As Byte() = {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And &HFF, 0, 0, packetId And &HFF, 0}
            stream.Write(header)
            stream.Write(payload, offset, size)
            offset += size
            packetId += 1
        Loop Until last
    End Sub

    Sub Login(ByVal request As Byte(), ByVal w As BinaryWriter)
        packetSize = BitConverter.ToInt32(request, 8)
        w.Write({&HE3, 8, 0, 7, 5}) : w.Write(Collation) : w.Write(CByte(0))
        Dim newSize As String = packetSize.ToString(), oldSize As String = "4096"
        w.Write(CByte(&HE3)) : w.Write(CShort(3 + 2 * (newSize.Length + oldSize.Length))) : w.Write(CByte(4))
        WriteName(w, newSize) : WriteName(w, oldSize)
        Dim program As String = "deptdb stand-in"
        w.Write(CByte(&HAD)) : w.Write(CShort(10 + 2 * program.Length))
        w.Write({1, &H74, 0, 0, 4}) : WriteName(w, program) : w.Write({15, 0, 7, &HD0})
        WriteDone(w, 0, 0, 0)
    End Sub

    ' sp_executesql: @stmt, @params, then the statement's own parameters
    Sub Rpc(ByVal request As Byte(), ByVal w As BinaryWriter)
        Dim pos As Integer = BitConverter.ToInt32(request, 0)
        Dim nameLength As Integer = BitConverter.ToUInt16(request, pos)
        pos += If(nameLength = &HFFFF, 4, 2 + 2 * nameLength) + 2
        Dim values As New List(Of NpgsqlParameter)
        While pos < request.Length
            Dim name As String = Encoding.Unicode.GetString(request, pos + 1, 2 * request(pos))
            pos += 2 + 2 * request(pos)
            values.Add(ReadParameter(name.TrimStart("@"c), request, pos))
        End While
        Dim statement As String = values(0).Value
        values.RemoveRange(0, 2)
        Execute(statement, values, w)
    End Sub

    Function ReadParameter(ByVal name As String, ByVal request As Byte(), ByRef pos As Integer) As NpgsqlParameter
        Dim type As Byte = request(pos)
        If type = &H26 Then
            Dim length As Integer = request(pos + 2)
            Dim value As Object = If(length = 0, DBNull.Value, BitConverter.ToInt32(request, pos + 3))
            pos += 3 + length
            Return New NpgsqlParameter(name, NpgsqlDbType.Integer) With {.Value = value}
        End If
        ' Only integer parameters and text parameters (Unicode or code page 1252) are read here.
        ' Any other type throws NotSupportedException, which Run catches, so the session is
        ' closed; SQL Server accepts every parameter type of the protocol.
        If type <> &HA7 AndAlso type <> &HE7 Then Throw New NotSupportedException("parameter type " & type)
        Dim text As Encoding = If(type = &HE7, Encoding.Unicode, Encoding.GetEncoding(1252))
        Dim data As New MemoryStream
        Dim isNull As Boolean
        If BitConverter.ToUInt16(request, pos + 1) = &HFFFF Then
            isNull = BitConverter.ToUInt64(request, pos + 8) = ULong.MaxValue
            pos += 16
            Do Until isNull
                Dim chunk As Integer = BitConverter.ToInt32(request, pos)
                data.Write(request, pos + 4, chunk)
                pos += 4 + chunk
                If chunk = 0 Then Exit Do
            Loop
        Else
            Dim length As Integer = BitConverter.ToUInt16(request, pos + 8)
            isNull = length = &HFFFF
            If Not isNull Then data.Write(request, pos + 10, length) : pos += length
            pos += 10
        End If
        Return New NpgsqlParameter(name, NpgsqlDbType.Varchar) With {.Value = If(isNull, DBNull.Value, text.GetString(data.ToArray()))}
    End Function

    Sub Execute(ByVal statement As String, ByVal values As List(Of NpgsqlParameter), ByVal w As BinaryWriter)
        Dim result As New MemoryStream
        Dim r As New BinaryWriter(result)
        Dim used As NpgsqlConnection = If(connection, Database.OpenConnection())
        Try
            Using command As New NpgsqlCommand(statement, used, transaction)
                command.Parameters.AddRange(values.ToArray())
                ' Only the first result set is sent back, because NextResult is never called. SQL
                ' Server returns one result set for each query in a batch.
                Using reader As NpgsqlDataReader = command.ExecuteReader()
                    If reader.FieldCount = 0 Then
                        Dim verb As String = statement.TrimStart().Split(" "c)(0).ToUpperInvariant()
                        Dim curcmd As Integer = If(verb = "INSERT", &HC3, If(verb = "UPDATE", &HC5, If(verb = "DELETE", &HC4, 0)))
                        WriteDone(r, &H10, curcmd, reader.RecordsAffected)
                    Else
                        WriteColumns(reader, r)
                        Dim rows As Long = 0
                        While reader.Read()
                            WriteRow(reader, r)
                            rows += 1
                        End While
                        WriteDone(r, &H10, &HC1, rows)
                    End If
                End Using
            End Using
            w.Write(result.ToArray())
        Catch ex As Exception
            WriteError(w, ex.Message)
        Finally
            If connection Is Nothing Then used.Dispose()
        End Try
    End Sub

    Sub WriteColumns(ByVal reader As NpgsqlDataReader, ByVal w As BinaryWriter)
        w.Write(CByte(&H81)) : w.Write(CShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            w.Write(0) : w.Write(CShort(9))
            ' Only columns that Npgsql reads as Integer go out as 4-byte integers. Every other
            ' column, bigint included, goes out as Unicode text (see WriteRow), so dates, decimals
            ' and booleans reach the client as strings, where SQL Server sends each column in its
            ' own type.
            If reader.GetFieldType(i) Is GetType(Integer) Then
                w.Write({&H26, 4})
            Else
                w.Write({&HE7, &H40, &H1F}) : w.Write(Collation)
            End If
            WriteName(w, reader.GetName(i))
        Next
    End Sub

    Sub WriteRow(ByVal reader As NpgsqlDataReader, ByVal w As BinaryWriter)
        w.Write(CByte(&HD1))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim isInt As Boolean = reader.GetFieldType(i) Is GetType(Integer)
            If reader.IsDBNull(i) Then
                If isInt Then w.Write(CByte(0)) Else w.Write(UShort.MaxValue)
            ElseIf isInt Then
                w.Write(CByte(4)) : w.Write(reader.GetInt32(i))
            Else
                Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i)))
                w.Write(CUShort(text.Length)) : w.Write(text)
            End If
        Next
    End Sub

    ' TransactionManager request: begin, commit or rollback a PostgreSQL transaction
    Sub TransactionRequest(ByVal request As Byte(), ByVal w As BinaryWriter)
        Dim kind As Integer = BitConverter.ToUInt16(request, BitConverter.ToInt32(request, 0))
        Try
            If kind = 5 Then
                EndTransaction(False)
                connection = Database.OpenConnection()
                transaction = connection.BeginTransaction()
                descriptor = Interlocked.Increment(Descriptors)
                w.Write({&HE3, 11, 0, 8, 8}) : w.Write(descriptor) : w.Write(CByte(0))
            Else
                EndTransaction(kind = 7)
                w.Write({&HE3, 11, 0, CByte(If(kind = 7, 9, 10)), 0, 8}) : w.Write(descriptor)
            End If
            WriteDone(w, 0, 0, 0)
        Catch ex As NpgsqlException
            WriteError(w, ex.Message)
        End Try
    End Sub

    Sub EndTransaction(ByVal commit As Boolean)
        If transaction IsNot Nothing Then
            Try
                If commit Then transaction.Commit() Else transaction.Rollback()
            Finally
                transaction.Dispose()
                connection.Dispose()
                transaction = Nothing
                connection = Nothing
            End Try
        End If
    End Sub

    Sub WriteError(ByVal w As BinaryWriter, ByVal message As String)
        Dim server As String = "dbserver.example"
        w.Write(CByte(&HAA)) : w.Write(CShort(15 + 2 * (message.Length + server.Length)))
        ' Every failure carries the same error number, 50000, with PostgreSQL's message as its
        ' text, whereas SQL Server gives each kind of error its own number.
        w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CShort(message.Length)) : w.Write(Encoding.Unicode.GetBytes(message))
        WriteName(w, server) : WriteName(w, "") : w.Write(1)
        WriteDone(w, 2, 0, 0)
    End Sub

    Sub WriteDone(ByVal w As BinaryWriter, ByVal status As Integer, ByVal curcmd As Integer, ByVal rows As Long)
        w.Write(CByte(&HFD)) : w.Write(CShort(status)) : w.Write(CShort(curcmd)) : w.Write(rows)
    End Sub

    Sub WriteName(ByVal w As BinaryWriter, ByVal name As String)
        w.Write(CByte(name.Length)) : w.Write(Encoding.Unicode.GetBytes(name))
    End Sub
End Class
