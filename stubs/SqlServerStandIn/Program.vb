' Stand-in for Microsoft SQL Server, which can't be had on these machines: a small TDS server on
' 127.0.0.1 that hands every statement on to PostgreSQL, which does the real work, together with the
' SQL Server Browser's answers on UDP 127.0.0.1 port 1434. It speaks what the program's client sends:
' PRELOGIN (no encryption), LOGIN7, SQL batches and RPC sp_executesql with nvarchar and int
' parameters. The login is checked by PostgreSQL itself; master is PostgreSQL's default database.
' Settings (environment): TDS_PORT (1433), SQL_SERVER_NAME (localhost), SQL_INSTANCES (SQLEXPRESS;
' a comma-separated list), PG_HOST (127.0.0.1), PG_PORT (5432).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Npgsql

Module Program
    Private Function Setting(name As String, fallback As String) As String
        Return If(Environment.GetEnvironmentVariable(name), fallback)
    End Function

    ReadOnly Port As Integer = CInt(Setting("TDS_PORT", "1433"))
    ReadOnly ServerName As String = Setting("SQL_SERVER_NAME", "localhost")
    ReadOnly Instances As String() = Setting("SQL_INSTANCES", "SQLEXPRESS").Split(","c)

    Sub Main()
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Dim browser As New Thread(AddressOf ServeBrowser) With {.IsBackground = True}
        browser.Start()
        Console.WriteLine($"SQL Server stand-in on 127.0.0.1:{Port}, instances {String.Join(", ", Instances)}")
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    ' The SQL Server Browser: 0x02 and 0x03 ask for every instance, 0x04 for the one it names.
    Private Sub ServeBrowser()
        Dim udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Do
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Dim request = udp.Receive(from)
            Dim wanted = If(request.Length > 1, Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0)), "")
            Dim answered = Instances.Where(Function(i) request(0) = 2 OrElse request(0) = 3 OrElse
                                               (request(0) = 4 AndAlso String.Equals(i, wanted, StringComparison.OrdinalIgnoreCase)))
            If Not answered.Any() Then Continue Do
            Dim body = Encoding.ASCII.GetBytes(String.Concat(answered.Select(
                Function(i) $"ServerName;{ServerName};InstanceName;{i};IsClustered;No;Version;16.0.1000.6;tcp;{Port};;")))
            Dim reply = New Byte() {5, CByte(body.Length And &HFF), CByte(body.Length >> 8)}.Concat(body).ToArray()
            udp.Send(reply, reply.Length, from)
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim pg As NpgsqlConnection = Nothing
        Try
            Using client
                Dim stream = client.GetStream()
                Dim type As Byte
                Do
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Dim reply As New MemoryStream()
                    Dim w As New BinaryWriter(reply, Encoding.Unicode)
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION, ENCRYPTION (2: not supported), INSTOPT (0: matches), MARS (off)
                            w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                                16, 0, 3, &HE8, 0, 0, 2, 0, 0})
                        Case &H10
                            pg = Login(message, w)
                        Case 1 ' SQL batch, after ALL_HEADERS
                            Dim skip = BitConverter.ToInt32(message, 0)
                            Execute(pg, Encoding.Unicode.GetString(message, skip, message.Length - skip), New List(Of NpgsqlParameter), w)
                        Case 3
                            ExecuteRpc(pg, message, w)
                        Case Else
                            WriteError(w, 50000, 16, $"TDS message type {type} is not supported.")
                    End Select
                    SendMessage(stream, reply.ToArray())
                Loop Until type = &H10 AndAlso pg Is Nothing ' a failed login ends the connection
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            pg?.Dispose()
        End Try
    End Sub

    ' A TDS message is one or more packets of an 8-byte header and data, the last with status bit 1.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return Nothing
            type = header(0)
            Dim data((CInt(header(2)) << 8 Or header(3)) - 9) As Byte
            If Not ReadFully(stream, data) Then Return Nothing
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFully(stream As Stream, buffer As Byte()) As Boolean
        Dim done = 0
        Do While done < buffer.Length
            Dim count = stream.Read(buffer, done, buffer.Length - done)
            If count = 0 Then Return False
            done += count
        Loop
        Return True
    End Function

    ' Answers go as tabular results (type 4) in packets of at most 4096 bytes.
    Private Sub SendMessage(stream As Stream, payload As Byte())
        Dim offset = 0
        Do
            Dim size = Math.Min(4088, payload.Length - offset)
            Dim last = offset + size = payload.Length
            Dim length = size + 8
            stream.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte(length >> 8), CByte(length And &HFF), 0, 0, 1, 0}, 0, 8)
            stream.Write(payload, offset, size)
            offset += size
        Loop Until offset = payload.Length
    End Sub

    Private Function Login(message As Byte(), w As BinaryWriter) As NpgsqlConnection
        Dim field = Function(at As Integer) As String
                        Dim offset = BitConverter.ToUInt16(message, at)
                        Return Encoding.Unicode.GetString(message, offset, BitConverter.ToUInt16(message, at + 2) * 2)
                    End Function
        Dim user = field(40)
        Dim database = field(68)
        If database = "" Then database = "master"
        ' The password is scrambled: each byte had its nibbles swapped, then was XOR-ed with 0xA5.
        Dim scrambled = message.Skip(BitConverter.ToUInt16(message, 44)).Take(BitConverter.ToUInt16(message, 46) * 2)
        Dim password = Encoding.Unicode.GetString(scrambled.Select(
            Function(b) CByte((((b Xor &HA5) And &HF) << 4) Or ((b Xor &HA5) >> 4))).ToArray())

        Dim pg As New NpgsqlConnection(New NpgsqlConnectionStringBuilder With {
            .Host = Setting("PG_HOST", "127.0.0.1"), .Port = CInt(Setting("PG_PORT", "5432")),
            .Username = user, .Password = password, .Database = "postgres", .Pooling = False}.ConnectionString)
        Try
            pg.Open()
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            pg.Dispose()
            WriteError(w, 18456, 14, $"Login failed for user '{user}'.")
            Return Nothing
        End Try
        ' SQL Server matches database names without regard to case; PostgreSQL folds them to lower case.
        If Not String.Equals(database, "master", StringComparison.OrdinalIgnoreCase) Then
            Using find As New NpgsqlCommand("SELECT datname FROM pg_database WHERE lower(datname) = lower(@name)", pg)
                find.Parameters.AddWithValue("name", database)
                Dim found = TryCast(find.ExecuteScalar(), String)
                If found Is Nothing Then
                    pg.Dispose()
                    WriteError(w, 4060, 11, $"Cannot open database ""{database}"" requested by the login. The login failed.")
                    Return Nothing
                End If
                pg.ChangeDatabase(found)
            End Using
        End If

        WriteToken(w, &HAD, Sub(t)
                                t.Write(CByte(1))
                                t.Write(New Byte() {&H74, 0, 0, 4})
                                WriteBVarChar(t, "SQL Server stand-in")
                                t.Write(New Byte() {16, 0, 3, &HE8})
                            End Sub)
        WriteToken(w, &HE3, Sub(t)
                                t.Write(CByte(1))
                                WriteBVarChar(t, database)
                                WriteBVarChar(t, "master")
                            End Sub)
        ' The collation (Latin1_General, code page 1252, case-insensitive) that string parameters carry.
        WriteToken(w, &HE3, Sub(t) t.Write(New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0}))
        WriteDone(w, 0, 0)
        Return pg
    End Function

    ' RPC sp_executesql: the statement, the parameter declarations, then the named parameter values.
    Private Sub ExecuteRpc(pg As NpgsqlConnection, message As Byte(), w As BinaryWriter)
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        r.BaseStream.Position = r.ReadInt32()
        Dim nameLength = r.ReadUInt16()
        Dim procedure = If(nameLength = &HFFFF, CStr(r.ReadUInt16()), New String(r.ReadChars(nameLength)))
        If procedure <> "10" AndAlso Not procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            WriteError(w, 2812, 16, $"Could not find stored procedure '{procedure}'.")
            Return
        End If
        r.ReadUInt16()
        Dim values As New List(Of NpgsqlParameter)
        Do While r.BaseStream.Position < r.BaseStream.Length
            Dim name = New String(r.ReadChars(r.ReadByte()))
            r.ReadByte()
            Dim value As Object
            Select Case r.ReadByte()
                Case &HE7 ' nvarchar
                    Dim maxLength = r.ReadUInt16()
                    r.ReadBytes(5)
                    value = If(maxLength = &HFFFF, ReadPlp(r), ReadUs(r))
                Case &H26 ' int: its size (4), then the value's length (0 for NULL) and the value
                    r.ReadByte()
                    value = If(r.ReadByte() = 0, DBNull.Value, CObj(r.ReadInt32()))
                Case Else
                    WriteError(w, 50000, 16, $"The type of parameter {name} is not supported.")
                    Return
            End Select
            values.Add(New NpgsqlParameter(name.TrimStart("@"c), value))
        Loop
        Execute(pg, CStr(values(0).Value), values.Skip(2).ToList(), w)
    End Sub

    Private Function ReadUs(r As BinaryReader) As Object
        Dim length = r.ReadUInt16()
        Return If(length = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(length))))
    End Function

    ' A value of nvarchar(max) comes as chunks, each after its length, ending with a chunk of 0.
    Private Function ReadPlp(r As BinaryReader) As Object
        If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
        Dim data As New MemoryStream()
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Exit Do
            data.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
        Return Encoding.Unicode.GetString(data.ToArray())
    End Function

    Private Sub Execute(pg As NpgsqlConnection, sql As String, parameters As List(Of NpgsqlParameter), w As BinaryWriter)
        Try
            Using command As New NpgsqlCommand(sql, pg)
                command.Parameters.AddRange(parameters.ToArray())
                Dim rows = command.ExecuteNonQuery()
                If rows >= 0 Then WriteDone(w, &H10, rows) Else WriteDone(w, 0, 0)
            End Using
        Catch ex As Exception
            WriteError(w, 50000, 16, ex.Message)
        End Try
    End Sub

    Private Sub WriteToken(w As BinaryWriter, token As Byte, body As Action(Of BinaryWriter))
        Dim data As New MemoryStream()
        body(New BinaryWriter(data, Encoding.Unicode))
        w.Write(token)
        w.Write(CUShort(data.Length))
        w.Write(data.ToArray())
    End Sub

    Private Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ' An ERROR token, then the DONE that ends the failed request.
    Private Sub WriteError(w As BinaryWriter, number As Integer, severity As Byte, text As String)
        WriteToken(w, &HAA, Sub(t)
                                t.Write(number)
                                t.Write(CByte(1))
                                t.Write(severity)
                                t.Write(CUShort(text.Length))
                                t.Write(Encoding.Unicode.GetBytes(text))
                                WriteBVarChar(t, ServerName)
                                WriteBVarChar(t, "")
                                t.Write(1)
                            End Sub)
        WriteDone(w, 2, 0)
    End Sub

    ' DONE: status (0x10 when the row count counts, 0x02 after an error), the current command and
    ' the row count.
    Private Sub WriteDone(w As BinaryWriter, status As UShort, rows As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(rows)
    End Sub
End Module
