' SQL Server's stand-in for this machine; it is not SQL Server. A small TDS 7.4 endpoint that
' answers what System.Data.SqlClient sends for SQLData's calls: PRELOGIN (no encryption), LOGIN7,
' then one RPC request per stored-procedure call. It runs each procedure in MariaDB as
' CALL name(?, ...) with the login's user, password and database, and sends the rows back as TDS
' result sets; a MariaDB error goes back as a TDS error, so that SqlClient throws SqlException.
' Settings (arguments): the port to listen on (1433), and the MariaDB connection string without
' user or password (the local socket; a Database in it overrides the login's).
Module TdsStub

    Private MariaDb As String = "Server=/run/mysqld/mysqld.sock;Protocol=Unix"
    ' The collation sent at login and with every NVARCHAR column, and DATETIME's day 0.
    Private ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}
    Private ReadOnly Epoch As New DateTime(1900, 1, 1)

    Sub Main(args As String())
        Dim port = If(args.Length > 0, Integer.Parse(args(0)), 1433)
        If args.Length > 1 Then MariaDb = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("TDS stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim stream = client.GetStream()
        Dim packetSize = 4096
        Dim db As MySqlConnection = Nothing
        Try
            Dim type As Byte
            Do
                Dim message = ReadMessage(stream, type)
                Dim reply As New MemoryStream()
                Dim w As New BinaryWriter(reply)
                Select Case type
                    Case &H12
                        WritePrelogin(w)
                    Case &H10
                        packetSize = BitConverter.ToInt32(message, 8)
                        db = Login(message, w, packetSize)
                    Case &H3
                        RunProcedure(message, db, w)
                    Case Else
                        ' SQL Server also runs SQL batches (type 1). Here any request other than
                        ' prelogin, login or RPC gets an error, so only stored-procedure calls
                        ' work.
                        WriteError(w, "TDS message type " & type & " is not supported here", &HFD)
                End Select
                WriteMessage(stream, reply.ToArray(), packetSize)
            Loop Until type = &H10 AndAlso db Is Nothing
        Catch ex As Exception                                   ' the client left, or sent what this does not read
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    ' Reads the packets of one message up to the one marked end of message.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header, 0, 8)
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(data, 0, data.Length)
            body.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    ' Sends one tabular-result message in packets of the negotiated size.
    Private Sub WriteMessage(stream As Stream, payload As Byte(), packetSize As Integer)
        Dim offset = 0, packetId = 1
        Do
            Dim size = Math.Min(packetSize - 8, payload.Length - offset)
            Dim last = offset + size = payload.Length
            Dim header As Byte() = {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, packetId And 255, 0}
            stream.Write(header, 0, 8)
            stream.Write(payload, offset, size)
            offset += size
            packetId += 1
        Loop Until offset = payload.Length
    End Sub

    Private Sub WritePrelogin(w As BinaryWriter)
        ' VERSION, ENCRYPTION (2: not supported, so no TLS follows), INSTOPT and MARS, then their data.
        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                            16, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    Private Function Login(message As Byte(), w As BinaryWriter, packetSize As Integer) As MySqlConnection
        Dim settings As New MySqlConnectionStringBuilder(MariaDb) With {
            .UserID = LoginText(message, 1), .Password = LoginText(message, 2, True)}
        If settings.Database = "" Then settings.Database = LoginText(message, 8)
        Dim db As New MySqlConnection(settings.ConnectionString)
        Try
            db.Open()
        Catch ex As MySqlException
            WriteError(w, "Login failed: " & ex.Message, &HFD)
            Return Nothing
        End Try
        Token(w, &HE3, {1}, BVarChar(db.Database), BVarChar("master"))
        Token(w, &HE3, {7, 5}, Collation, {0})
        Token(w, &HAD, {1, &H74, 0, 0, 4}, BVarChar("TdsStub"), {16, 0, 0, 0})
        Token(w, &HE3, {4}, BVarChar(packetSize.ToString()), BVarChar("4096"))
        Done(w, &HFD, 0, 0, 0)
        Return db
    End Function

    ' Field index of LOGIN7's offset/length table: 1 user name, 2 password, 8 database.
    Private Function LoginText(message As Byte(), index As Integer, Optional password As Boolean = False) As String
        Dim bytes = message.Skip(BitConverter.ToUInt16(message, 36 + 4 * index)).Take(2 * BitConverter.ToUInt16(message, 38 + 4 * index))
        If password Then bytes = bytes.Select(Function(b)
                                                  Dim x = b Xor &HA5
                                                  Return CByte(((x << 4) Or (x >> 4)) And 255)
                                              End Function)
        Return Encoding.Unicode.GetString(bytes.ToArray())
    End Function

    Private Sub RunProcedure(message As Byte(), db As MySqlConnection, w As BinaryWriter)
        Try
            Dim p = BitConverter.ToInt32(message, 0)            ' past ALL_HEADERS
            Dim nameLength = BitConverter.ToUInt16(message, p)
            Dim name = Encoding.Unicode.GetString(message, p + 2, 2 * nameLength)
            p += 4 + 2 * nameLength                              ' name length, name, option flags
            ' The schema or database prefix is dropped, so dbo.x and sales.x run the same MariaDB
            ' procedure, whereas SQL Server would resolve each name in its own schema.
            name = name.Substring(name.LastIndexOf("."c) + 1).Trim("["c, "]"c)
            Dim command As New MySqlCommand("", db)
            While p < message.Length
                p += 2 + 2 * message(p)                          ' parameter name, status flags
                Dim type = message(p)
                Dim value As Object = DBNull.Value
                If type = &HE7 Then                              ' NVARCHAR: size, collation, length, text
                    Dim length As Integer = BitConverter.ToUInt16(message, p + 8)
                    If length = &HFFFF Then length = 0 Else value = Encoding.Unicode.GetString(message, p + 10, length)
                    p += 10 + length
                Else                                             ' INTN, FLTN, DATETIMN: size, length, value
                    Dim length = message(p + 2)
                    If length > 0 Then value = ReadValue(type, message, p + 3, length)
                    p += 3 + length
                End If
                ' Parameter names are skipped and values are bound by position, so they must
                ' follow the procedure's order; SQL Server binds named RPC parameters by name.
                ' Output parameters are never sent back.
                command.Parameters.Add(New MySqlParameter() With {.Value = value})
            End While
            command.CommandText = "CALL `" & name.Replace("`", "``") & "`(" &
                String.Join(", ", Enumerable.Repeat("?", command.Parameters.Count)) & ")"
            Using reader = command.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then WriteResultSet(w, reader)
                Loop While reader.NextResult()
            End Using
            ' The status is always 0 here, whereas SQL Server sends the value the procedure
            ' returns.
            w.Write(CByte(&H79))                                 ' RETURNSTATUS 0
            w.Write(0)
            Done(w, &HFE, 0, &HE0, 0)
        Catch ex As Exception
            w.BaseStream.SetLength(0)
            WriteError(w, ex.Message, &HFE)
        End Try
    End Sub

    Private Function ReadValue(type As Byte, message As Byte(), offset As Integer, length As Integer) As Object
        Select Case type
            Case &H26
                Return If(length = 4, BitConverter.ToInt32(message, offset), BitConverter.ToInt64(message, offset))
            Case &H6D
                Return If(length = 4, BitConverter.ToSingle(message, offset), BitConverter.ToDouble(message, offset))
            Case &H6F                                            ' days since 1900, then 1/300 seconds
                Return Epoch.AddDays(BitConverter.ToInt32(message, offset)) _
                    .AddMilliseconds(Math.Round(BitConverter.ToUInt32(message, offset + 4) / 0.3))
        End Select
        Throw New NotSupportedException("TDS parameter type " & type & " is not supported here")
    End Function

    ' Whole numbers go as INTN, other numbers as FLTN, dates as DATETIMN (all 8 bytes), the rest as NVARCHAR(4000).
    Private Sub WriteResultSet(w As BinaryWriter, reader As MySqlDataReader)
        Dim kinds(reader.FieldCount - 1) As Byte
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i = 0 To kinds.Length - 1
            Select Case Type.GetTypeCode(reader.GetFieldType(i))
                ' Whole numbers, booleans included, all go as 8-byte integers, and every decimal
                ' goes as an 8-byte float. SqlClient therefore yields Int64 and Double where SQL
                ' Server would send the declared INT, BIT or DECIMAL type.
                Case TypeCode.Boolean, TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16,
                     TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                    kinds(i) = &H26
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    kinds(i) = &H6D
                Case TypeCode.DateTime
                    kinds(i) = &H6F
                Case Else
                    kinds(i) = &HE7
            End Select
            w.Write(0)                                           ' user type
            w.Write(CUShort(1))                                  ' nullable
            w.Write(If(kinds(i) = &HE7, New Byte() {&HE7, &H40, &H1F}.Concat(Collation).ToArray(), New Byte() {kinds(i), 8}))
            w.Write(BVarChar(reader.GetName(i)))
        Next
        Dim rows = 0L
        While reader.Read()
            w.Write(CByte(&HD1))
            For i = 0 To kinds.Length - 1
                Dim value = reader.GetValue(i)
                If kinds(i) = &HE7 Then
                    If IsDBNull(value) Then
                        w.Write(UShort.MaxValue)
                    Else
                        Dim text = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                        ' Longer text is cut to 4000 characters, whereas SQL Server sends an
                        ' NVARCHAR(MAX) value whole.
                        If text.Length > 4000 Then text = text.Substring(0, 4000)
                        w.Write(CUShort(2 * text.Length))
                        w.Write(Encoding.Unicode.GetBytes(text))
                    End If
                ElseIf IsDBNull(value) Then
                    w.Write(CByte(0))
                Else
                    w.Write(CByte(8))
                    Select Case kinds(i)
                        Case &H26 : w.Write(Convert.ToInt64(value))
                        Case &H6D : w.Write(Convert.ToDouble(value))
                        Case Else
                            Dim time = CDate(value)
                            w.Write((time.Date - Epoch).Days)
                            w.Write(CUInt(Math.Round(time.TimeOfDay.TotalMilliseconds * 0.3)))
                    End Select
                End If
            Next
            rows += 1
        End While
        Done(w, &HFF, &H11, &HC1, rows)                          ' DONEINPROC: more, count
    End Sub

    Private Sub WriteError(w As BinaryWriter, text As String, doneToken As Byte)
        ' Every error goes out as number 50000, state 1, severity 16. SqlException.Number is
        ' therefore 50000 whatever MariaDB reported, unlike SQL Server, which sends the error's
        ' own number.
        Token(w, &HAA, BitConverter.GetBytes(50000), {1, 16}, BitConverter.GetBytes(CUShort(text.Length)),
              Encoding.Unicode.GetBytes(text), BVarChar("TdsStub"), BVarChar(""), BitConverter.GetBytes(1))
        Done(w, doneToken, 2, 0, 0)                              ' DONE_ERROR
    End Sub

    Private Sub Token(w As BinaryWriter, type As Byte, ParamArray parts As Byte()())
        Dim body = parts.SelectMany(Function(part) part).ToArray()
        w.Write(type)
        w.Write(CUShort(body.Length))
        w.Write(body)
    End Sub

    Private Sub Done(w As BinaryWriter, type As Byte, status As Integer, command As Integer, count As Long)
        w.Write(type)
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(count)
    End Sub

    Private Function BVarChar(text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

End Module
