' Stand-in for Microsoft SQL Server: speaks enough TDS 7.4 on 127.0.0.1:1433 for Mono's SqlClient and
' runs each statement on an in-memory SQLite database, loaded at start from the SQL files it is given.
Module Program
    ReadOnly db As New SqliteConnection("Data Source=:memory:")

    Sub Main(files As String())
        db.Open()
        For Each file In files
            Call New SqliteCommand(IO.File.ReadAllText(file), db).ExecuteNonQuery()
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client.GetStream())).Start()
        Loop
    End Sub

    ' Answers each request of one connection until the client closes it.
    Sub Serve(stream As Stream)
        Dim header(7) As Byte
        Try
            Do
                Dim message As New MemoryStream, reply As New BinaryWriter(New MemoryStream)
                Do
                    stream.ReadExactly(header)
                    Dim data(header(2) * 256 + header(3) - 9) As Byte
                    stream.ReadExactly(data)
                    message.Write(data)
                Loop Until (header(1) And 1) = 1
                Dim request = message.ToArray(), skip = BitConverter.ToInt32(request, 0)
                Select Case header(0)
                    Case &H12 ' PRELOGIN: version, no encryption
                        reply.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                    Case &H10 ' LOGIN7: collation, LOGINACK, DONE
                        ' Any LOGIN7 gets a fixed success reply and the user name and password are
                        ' never read, unlike SQL Server, which refuses a login it cannot
                        ' authenticate.
                        reply.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0, &HAD, 10, 0, 1, &H74, 0, 0, 4, 0, 16, 0, 0, 0})
                        Done(reply, 0, 0)
                    Case 1 ' SQL batch
                        ' The batch text goes to SQLite unchanged, so T-SQL that SQLite does not
                        ' understand fails here even where SQL Server would run it.
                        Execute(reply, Encoding.Unicode.GetString(request, skip, request.Length - skip), New List(Of KeyValuePair(Of String, Object)))
                    Case 3 ' RPC sp_executesql: statement, declarations, then the named values
                        Dim values = Parameters(request, skip + 6)
                        Execute(reply, values(0).Value, values.Skip(2))
                End Select
                Send(stream, CType(reply.BaseStream, MemoryStream).ToArray())
            Loop
        Catch ex As IOException
        End Try
    End Sub

    Function Parameters(request As Byte(), p As Integer) As List(Of KeyValuePair(Of String, Object))
        Parameters = New List(Of KeyValuePair(Of String, Object))
        While p < request.Length
            Dim name = Encoding.Unicode.GetString(request, p + 1, request(p) * 2), kind = request(p + request(p) * 2 + 2), value As Object = DBNull.Value
            p += request(p) * 2 + 3
            ' Only NVARCHAR and integer-style parameters are decoded: every other type is read as
            ' if it were INTN or BITN, whereas sp_executesql on SQL Server accepts all its types.
            If kind = &HE7 Then ' NVARCHAR: max length, collation, length, UTF-16
                Dim length = BitConverter.ToUInt16(request, p + 7)
                If length <> &HFFFF Then value = Encoding.Unicode.GetString(request, p + 9, length) : p += length
                p += 9
            Else ' INTN, BITN: max length, length, little-endian value
                Dim length As Integer = request(p + 1), number As Long = 0
                For i = length - 1 To 0 Step -1
                    number = number * 256 + request(p + 2 + i)
                Next
                If length > 0 Then value = number
                p += 2 + length
            End If
            Parameters.Add(New KeyValuePair(Of String, Object)(name, value))
        End While
    End Function

    Sub Execute(reply As BinaryWriter, sql As String, parameters As IEnumerable(Of KeyValuePair(Of String, Object)))
        SyncLock db
            Try
                Dim command As New SqliteCommand(sql, db)
                For Each parameter In parameters
                    command.Parameters.AddWithValue(parameter.Key, parameter.Value)
                Next
                Using reader = command.ExecuteReader()
                    Rows(reply, reader)
                End Using
            Catch ex As SqliteException ' ERROR token, then DONE with its error bit
                ' Every SQLite failure goes out with the same fixed error number, state and class,
                ' unlike SQL Server, where each error carries its own.
                reply.Write(CByte(&HAA)) : reply.Write(CShort(ex.Message.Length * 2 + 14)) : reply.Write(50000) : reply.Write(New Byte() {1, 16})
                reply.Write(CShort(ex.Message.Length)) : reply.Write(Encoding.Unicode.GetBytes(ex.Message)) : reply.Write(New Byte() {0, 0}) : reply.Write(1)
                Done(reply, 2, 0)
            End Try
        End SyncLock
    End Sub

    ' COLMETADATA (user type, nullable, TYPE_INFO, name), a ROW each, then DONE with the count.
    Sub Rows(reply As BinaryWriter, reader As SqliteDataReader)
        Dim columns = Enumerable.Range(0, reader.FieldCount).Select(Function(i) TypeInfo(reader.GetDataTypeName(i).ToUpperInvariant())).ToList(), count = 0
        If columns.Count = 0 Then
            Done(reply, &H10, reader.RecordsAffected)
            Return
        End If
        reply.Write(CByte(&H81)) : reply.Write(CShort(columns.Count))
        For i = 0 To columns.Count - 1
            reply.Write(0) : reply.Write(CShort(1)) : reply.Write(columns(i))
            reply.Write(CByte(reader.GetName(i).Length)) : reply.Write(Encoding.Unicode.GetBytes(reader.GetName(i)))
        Next
        While reader.Read()
            reply.Write(CByte(&HD1))
            For i = 0 To columns.Count - 1
                If reader.IsDBNull(i) Then
                    reply.Write(If(columns(i)(0) = &HE7, New Byte() {&HFF, &HFF}, New Byte() {0}))
                    Continue For
                End If
                If columns(i)(0) <> &HE7 Then reply.Write(columns(i)(1))
                Select Case columns(i)(0)
                    Case &H26 : reply.Write(reader.GetInt32(i))
                    Case &H68 : reply.Write(reader.GetBoolean(i))
                    Case &H6F ' days since 1900, 1/300 seconds
                        Dim time = reader.GetDateTime(i)
                        reply.Write((time.Date - New Date(1900, 1, 1)).Days) : reply.Write(CInt(time.TimeOfDay.TotalMilliseconds * 0.3))
                    Case Else
                        Dim text = Encoding.Unicode.GetBytes(reader.GetValue(i).ToString())
                        reply.Write(CShort(text.Length)) : reply.Write(text)
                End Select
            Next
            count += 1
        End While
        Done(reply, &H10, count)
    End Sub

    ' TYPE_INFO from SQLite's declared type: INTN, BITN, DATETIMN, else NVARCHAR(4000).
    Function TypeInfo(type As String) As Byte()
        If type.StartsWith("INT") Then Return New Byte() {&H26, 4}
        If type = "BIT" Then Return New Byte() {&H68, 1}
        If type = "DATETIME" Then Return New Byte() {&H6F, 8}
        Return New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}
    End Function

    Sub Done(reply As BinaryWriter, status As Short, rows As Long)
        reply.Write(CByte(&HFD)) : reply.Write(status) : reply.Write(CShort(0)) : reply.Write(rows)
    End Sub

    ' Sends a reply in packets of at most 4096 bytes.
    Sub Send(stream As Stream, data As Byte())
        Dim offset = 0
        Do
            Dim length = Math.Min(4088, data.Length - offset)
            stream.Write(New Byte() {4, If(offset + length = data.Length, 1, 0), (length + 8) >> 8, (length + 8) And 255, 0, 0, 1, 0})
            stream.Write(data, offset, length)
            offset += length
        Loop Until offset = data.Length
    End Sub
End Module
