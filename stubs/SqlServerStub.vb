' A stand-in for SQL Server, which can't be had here; not a SQL Server. It listens on
' 127.0.0.1:1433, speaks the part of TDS 7.4 that System.Data.SqlClient uses (prelogin, login,
' SQL batch, RPC through sp_executesql) and hands every statement, with its parameters, to SQLite.
' Usage: mono SqlServerStub.exe <database file> <schema.sql>; a new database file gets the schema.
Module SqlServerStub
    ' Code page 1252, the collation that the login announces and that TEXT parameters use.
    ReadOnly Collation As Byte() = {9, 4, 208, 0, 52}
    Dim database As String

    Sub Main(args As String())
        database = args(0)
        If Not File.Exists(database) Then
            Using db = Open(), schema As New SqliteCommand(File.ReadAllText(args(1)), db)
                schema.ExecuteNonQuery()
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:1433, database " & database)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim serving As New Thread(Sub() Serve(client))
            serving.IsBackground = True
            serving.Start()
        Loop
    End Sub

    Function Open() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & database)
        db.Open()
        Return db
    End Function

    Sub Serve(client As TcpClient)
        Using stream = client.GetStream(), db = Open()
            Dim type As Byte
            Dim message = Receive(stream, type)
            While message IsNot Nothing
                Select Case type
                    Case 18 ' PRELOGIN: VERSION 15.0.2000, ENCRYPTION not supported
                        Send(stream, {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, 255, 15, 0, 7, 208, 0, 0, 2})
                    Case 16 ' LOGIN7
                        Send(stream, Login(message))
                    Case 1, 3 ' SQL batch, RPC
                        Send(stream, Execute(Parse(db, type, message)))
                End Select
                message = Receive(stream, type)
            End While
        End Using
    End Sub

    ' Reads the packets of one message; Nothing when the client has gone.
    Function Receive(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not Read(stream, header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not Read(stream, body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Function Read(stream As Stream, buffer As Byte()) As Boolean
        Dim done = 0
        While done < buffer.Length
            Dim count = stream.Read(buffer, done, buffer.Length - done)
            If count = 0 Then Return False
            done += count
        End While
        Return True
    End Function

    ' Sends a reply as packets of at most 4096 bytes.
    Sub Send(stream As Stream, data As Byte())
        Dim offset = 0, id = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim last = If(offset + size = data.Length, 1, 0)
            Dim header As Byte() = {4, last, (size + 8) >> 8, (size + 8) And 255, 0, 0, id And 255, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            id += 1
        Loop Until offset = data.Length
    End Sub

    Function Login(message As Byte()) As Byte()
        Dim reply As New MemoryStream(), w As New BinaryWriter(reply)
        Dim catalog = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), BitConverter.ToUInt16(message, 70) * 2)
        ' LOGINACK: interface, the client's TDS version big-endian, program name and version
        Token(w, &HAD, New Byte() {1, message(7), message(6), message(5), message(4)}.Concat(Chars("SqlServerStub")).Concat({15, 0, 0, 0}))
        Token(w, &HE3, New Byte() {1}.Concat(Chars(catalog)).Concat(Chars("master")))
        Token(w, &HE3, New Byte() {7, 5}.Concat(Collation).Concat({0}))
        Token(w, &HE3, New Byte() {4}.Concat(Chars("4096")).Concat(Chars("4096")))
        Done(w, 0, 0)
        Return reply.ToArray()
    End Function

    ' Makes the SQLite command of a SQL batch (type 1) or of an sp_executesql RPC (type 3).
    Function Parse(db As SqliteConnection, type As Byte, message As Byte()) As SqliteCommand
        Dim p = BitConverter.ToInt32(message, 0) ' past ALL_HEADERS
        If type = 1 Then Return New SqliteCommand(Encoding.Unicode.GetString(message, p, message.Length - p), db)
        Dim command As New SqliteCommand(db)
        Dim index = 0
        p += 6 ' 0xFFFF, procedure id, option flags
        While p < message.Length
            Dim name = Encoding.Unicode.GetString(message, p + 1, message(p) * 2)
            p += 2 + message(p) * 2 ' name, status
            Dim value As Object
            Select Case message(p)
                Case &HE7, &HEF ' NVARCHAR, NCHAR: max length, collation; USHORT length
                    Dim length = BitConverter.ToUInt16(message, p + 8)
                    p += 10
                    If length = &HFFFF Then value = DBNull.Value Else value = Encoding.Unicode.GetString(message, p, length) : p += length
                Case &H23 ' TEXT: max length, collation; LONG length
                    Dim length = BitConverter.ToInt32(message, p + 10)
                    p += 14
                    If length < 0 Then value = DBNull.Value Else value = Encoding.GetEncoding(1252).GetString(message, p, length) : p += length
                Case Else
                    Throw New NotSupportedException("TDS type " & message(p))
            End Select
            If index = 0 Then command.CommandText = value
            If index > 1 Then command.Parameters.Add(New SqliteParameter(name, value))
            index += 1
        End While
        Return command
    End Function

    ' Runs a command: its rows as NVARCHAR columns and DONE with the row count, or ERROR then DONE.
    Function Execute(command As SqliteCommand) As Byte()
        Dim reply As New MemoryStream(), w As New BinaryWriter(reply)
        Try
            Using r = command.ExecuteReader()
                Dim count = r.RecordsAffected
                If r.FieldCount > 0 Then
                    count = 0
                    w.Write(CByte(&H81))
                    w.Write(CUShort(r.FieldCount))
                    For i = 0 To r.FieldCount - 1
                        w.Write(0) ' user type
                        w.Write(CUShort(1)) ' nullable
                        w.Write(CByte(&HE7))
                        w.Write(CUShort(8000))
                        w.Write(Collation)
                        w.Write(Chars(r.GetName(i)))
                    Next
                    While r.Read()
                        w.Write(CByte(&HD1))
                        For i = 0 To r.FieldCount - 1
                            If r.IsDBNull(i) Then
                                w.Write(UShort.MaxValue)
                            Else
                                Dim bytes = Encoding.Unicode.GetBytes(Convert.ToString(r.GetValue(i)))
                                w.Write(CUShort(bytes.Length))
                                w.Write(bytes)
                            End If
                        Next
                        count += 1
                    End While
                End If
                Done(w, &H10, Math.Max(count, 0))
            End Using
        Catch ex As SqliteException
            reply.SetLength(0)
            Dim text = Encoding.Unicode.GetBytes(ex.Message)
            ' ERROR: number, state, class 16, message, server name, procedure name, line
            Token(w, &HAA, BitConverter.GetBytes(50000).Concat({1, 16}).Concat(BitConverter.GetBytes(CUShort(text.Length / 2))).Concat(text).Concat(Chars("SqlServerStub")).Concat({0, 1, 0, 0, 0}))
            Done(w, 2, 0)
        End Try
        Return reply.ToArray()
    End Function

    ' B_VARCHAR: a length in characters, then UTF-16.
    Function Chars(text As String) As Byte()
        Return New Byte() {text.Length}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Sub Token(w As BinaryWriter, type As Byte, body As IEnumerable(Of Byte))
        Dim bytes = body.ToArray()
        w.Write(type)
        w.Write(CUShort(bytes.Length))
        w.Write(bytes)
    End Sub

    Sub Done(w As BinaryWriter, status As UShort, count As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(count)
    End Sub
End Module
