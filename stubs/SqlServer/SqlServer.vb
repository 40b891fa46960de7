' Stand-in for SQL Server, so that the service can be run and tested on a machine that has none.
' It listens on 127.0.0.1:1433 and speaks as much TDS as SqlClient uses with the service: PRELOGIN
' (no encryption), LOGIN7 (any login is accepted), SQL batches and ATTENTION. Each statement goes to
' one SQLite database shared by all connections, made at start from the T-SQL schema file named by
' the first argument; only what the service's SQL and that schema use that SQLite lacks is translated.
Module SqlServer
    ReadOnly Db As New SqliteConnection("Data Source=:memory:")
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        Db.Open()
        Using schema As New SqliteCommand(Translate(File.ReadAllText(args(0))), Db)
            schema.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:1433")
        Do
            Dim connection As New Thread(AddressOf Serve)
            connection.IsBackground = True
            connection.Start(listener.AcceptTcpClient())
        Loop
    End Sub

    Sub Serve(connection As Object)
        Using client As TcpClient = connection, stream As Stream = client.GetStream()
            client.NoDelay = True
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    Select Case type
                        Case &H12 : Send(stream, New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                        Case &H10 : Send(stream, LoginAck(message))
                        Case &H1 : Send(stream, Batch(message))
                        Case &H6 : Send(stream, Done(New BinaryWriter(New MemoryStream), &H20, 0))
                        Case Else : Send(stream, Fail(New BinaryWriter(New MemoryStream), "Unsupported TDS message " & type))
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' A message may span several packets; the last one has the end-of-message bit in its status.
    Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header, 0, 8)
            type = header(0)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(payload, 0, payload.Length)
            message.Write(payload, 0, payload.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Sub Send(stream As Stream, data As Byte())
        Dim offset = 0, packet = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim last = offset + size = data.Length
            stream.Write(New Byte() {4, If(last, 1, 0), (size + 8) \ 256, (size + 8) Mod 256, 0, 0, packet Mod 256, 0}, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packet += 1
        Loop Until offset = data.Length
    End Sub

    Function LoginAck(login As Byte()) As Byte()
        Dim w As New BinaryWriter(New MemoryStream)
        Dim name = "SQL Server stand-in"
        w.Write(CByte(&HAD))
        w.Write(CUShort(10 + name.Length * 2))
        w.Write(CByte(1))
        w.Write(New Byte() {login(7), login(6), login(5), login(4)})
        BVarchar(w, name)
        w.Write(New Byte() {15, 0, 0, 0})
        Return Done(w, 0, 0)
    End Function

    Function Batch(message As Byte()) As Byte()
        Dim headers = BitConverter.ToInt32(message, 0)
        Dim sql = Encoding.Unicode.GetString(message, headers, message.Length - headers)
        Dim w As New BinaryWriter(New MemoryStream)
        SyncLock Db
            Try
                Using command As New SqliteCommand(Translate(sql), Db), reader = command.ExecuteReader()
                    If reader.FieldCount = 0 Then Return Done(w, &H10, reader.RecordsAffected)
                    Dim rows As New List(Of Object())
                    While reader.Read()
                        Dim row(reader.FieldCount - 1) As Object
                        reader.GetValues(row)
                        rows.Add(row)
                    End While
                    ' A column whose values are all integers goes out as INTN, any other as NVARCHAR.
                    Dim integer_column(reader.FieldCount - 1) As Boolean
                    w.Write(CByte(&H81))
                    w.Write(CUShort(reader.FieldCount))
                    For i = 0 To reader.FieldCount - 1
                        Dim column = i
                        Dim values = rows.Select(Function(r) r(column)).Where(Function(v) v IsNot DBNull.Value)
                        ' Column types come from the values a query returns, not from the table:
                        ' SQL Server sends each column's declared type, while here decimals, dates
                        ' and text all reach SqlClient as nvarchar, and a column with only nulls
                        ' or no rows is nvarchar too.
                        integer_column(i) = values.Any() AndAlso values.All(Function(v) TypeOf v Is Long)
                        w.Write(0)
                        w.Write(CUShort(1))
                        If integer_column(i) Then
                            w.Write(New Byte() {&H26, 8})
                        Else
                            w.Write(CByte(&HE7))
                            w.Write(CUShort(8000))
                            w.Write(Collation)
                        End If
                        BVarchar(w, reader.GetName(i))
                    Next
                    For Each row In rows
                        w.Write(CByte(&HD1))
                        For i = 0 To row.Length - 1
                            If integer_column(i) And row(i) Is DBNull.Value Then
                                w.Write(CByte(0))
                            ElseIf integer_column(i) Then
                                w.Write(CByte(8))
                                w.Write(CLng(row(i)))
                            ElseIf row(i) Is DBNull.Value Then
                                w.Write(UShort.MaxValue)
                            Else
                                Dim text = Encoding.Unicode.GetBytes(Convert.ToString(row(i), CultureInfo.InvariantCulture))
                                w.Write(CUShort(text.Length))
                                w.Write(text)
                            End If
                        Next
                    Next
                    Return Done(w, &H10, rows.Count)
                End Using
            Catch ex As SqliteException
                ' Every SQLite error goes out as an ERROR token with number 50000, state 1 and
                ' class 16, whereas SQL Server sends the number and state of the actual failure.
                Return Fail(w, ex.Message)
            End Try
        End SyncLock
    End Function

    ' T-SQL that SQLite reads otherwise: identity columns, and "select top(N) ..." as "select ... limit N".
    Function Translate(sql As String) As String
        sql = Regex.Replace(sql, "\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
        Dim top = Regex.Match(sql, "^\s*select\s+top\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
        If top.Success Then sql = "select " & sql.Substring(top.Length) & " limit " & top.Groups(1).Value
        Return sql
    End Function

    Function Fail(w As BinaryWriter, message As String) As Byte()
        w.Write(CByte(&HAA))
        w.Write(CUShort(14 + message.Length * 2))
        w.Write(50000)
        w.Write(CByte(1))
        w.Write(CByte(16))
        w.Write(CUShort(message.Length))
        w.Write(Encoding.Unicode.GetBytes(message))
        BVarchar(w, "")
        BVarchar(w, "")
        w.Write(1)
        Return Done(w, 2, 0)
    End Function

    Function Done(w As BinaryWriter, status As Integer, count As Long) As Byte()
        w.Write(CByte(&HFD))
        w.Write(CUShort(status))
        w.Write(CUShort(0))
        w.Write(count)
        Return DirectCast(w.BaseStream, MemoryStream).ToArray()
    End Function

    Sub BVarchar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub
End Module
