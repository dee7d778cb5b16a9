' Stand-in for SQL Server: a small TDS server on 127.0.0.1 that hands every request on to a
' local MariaDB through MySqlConnector, logged in with the user, password and database of the
' TDS login. RPC calls become stored-procedure calls, sp_executesql and SQL batches run their
' text with the @ parameters, transaction requests begin, commit or roll back; result sets, row
' counts and errors go back as TDS tokens.
' Usage: SqlServer TDS_PORT MARIADB_PORT
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Imports MySqlConnector


Module Program

    Private ReadOnly m_Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Private m_MariaDbPort As UInteger
    Private m_CodePage As Encoding


    Sub Main(ByVal args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        m_CodePage = Encoding.GetEncoding(1252)
        m_MariaDbPort = CUInt(args(1))

        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()

        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub


    ''' <summary>
    ''' Answers one client's messages until it closes the connection.
    ''' </summary>
    Private Sub Serve(ByVal client As TcpClient)
        Dim db As MySqlConnection = Nothing

        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim data = ReadMessage(stream, type)
                    Dim w As New BinaryWriter(New MemoryStream())

                    Try
                        Select Case type
                            Case &H12 ' PRELOGIN: version 15.0, encryption not supported
                                w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2})
                            Case &H10 ' LOGIN7
                                db = Login(w, data)
                            Case &H1 ' SQL batch
                                Dim start = BitConverter.ToInt32(data, 0)
                                Execute(w, New MySqlCommand(Encoding.Unicode.GetString(data, start, data.Length - start), db), &HFD)
                                Done(w, &HFD, 0, 0, 0)
                            Case &H3 ' RPC
                                Execute(w, ReadRpc(data, db), &HFF)
                                w.Write(CByte(&H79)) ' RETURNSTATUS
                                w.Write(0)
                                Done(w, &HFE, 0, 0, 0)
                            Case &HE ' transaction manager
                                Transact(w, data, db)
                                Done(w, &HFD, 0, 0, 0)
                            Case &H6 ' attention
                                Done(w, &HFD, &H20, 0, 0)
                        End Select

                    Catch ex As Exception When Not TypeOf ex Is IOException
                        Dim sqlError = TryCast(ex, MySqlException)
                        [Error](w, If(sqlError Is Nothing, 50000, sqlError.Number), ex.Message)
                        ' The error number is MariaDB's own (or 50000 for any other exception),
                        ' not a SQL Server error number, and every error goes out with state 1 and
                        ' class 16. A real SQL Server sends the error's own severity, so a client
                        ' checking SqlException.Number sees MariaDB codes here.
                        Done(w, &HFD, 2, 0, 0)
                    End Try

                    Send(stream, CType(w.BaseStream, MemoryStream).ToArray())
                Loop

            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is EndOfStreamException
                ' The client closed the connection.
            Finally
                If (db IsNot Nothing) Then db.Dispose()
            End Try
        End Using
    End Sub


#Region "Packets"

    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte

        Do
            stream.ReadExactly(header)
            type = header(0)

            Dim body(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(body)
            message.Write(body, 0, body.Length)
        Loop Until ((header(1) And 1) = 1)

        Return message.ToArray()
    End Function

    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset = 0

        Do
            Dim length = Math.Min(4088, data.Length - offset)
            Dim last = (offset + length = data.Length)

            ' Responses are always cut into packets of at most 4096 bytes, header included. The
            ' packet size that the client asks for in LOGIN7 is never read, whereas a SQL Server
            ' uses the negotiated size.
            stream.Write(New Byte() {4, If(last, 1, 0), (length + 8) >> 8, (length + 8) And 255, 0, 0, 1, 0})
            stream.Write(data, offset, length)
            offset += length
        Loop Until (offset = data.Length)
    End Sub

#End Region

#Region "Requests"

    ''' <summary>
    ''' Opens the MariaDB connection with the login's user, password and database.
    ''' </summary>
    Private Function Login(ByVal w As BinaryWriter, ByVal data As Byte()) As MySqlConnection
        Dim password = New Byte(BitConverter.ToUInt16(data, 46) * 2 - 1) {}
        Array.Copy(data, BitConverter.ToUInt16(data, 44), password, 0, password.Length)

        For i = 0 To password.Length - 1
            Dim b = password(i) Xor &HA5
            password(i) = ((b << 4) Or (b >> 4)) And &HFF
        Next

        Dim settings As New MySqlConnectionStringBuilder() With {
            .Server = "127.0.0.1", .Port = m_MariaDbPort, .AllowUserVariables = True,
            .UserID = LoginField(data, 40), .Password = Encoding.Unicode.GetString(password), .Database = LoginField(data, 68)}

        Dim db As New MySqlConnection(settings.ConnectionString)
        db.Open()

        Dim name = Encoding.Unicode.GetBytes("SqlServer")
        ' The only ENVCHANGE sent at login is the collation. A SQL Server login also reports the
        ' database, language and packet size.
        w.Write(New Byte() {&HE3, 8, 0, 7, 5}) ' ENVCHANGE: SQL collation
        w.Write(m_Collation)
        w.Write(CByte(0))
        w.Write(CByte(&HAD)) ' LOGINACK
        w.Write(CUShort(10 + name.Length))
        w.Write(New Byte() {1, &H74, 0, 0, 4, name.Length \ 2})
        w.Write(name)
        w.Write(New Byte() {15, 0, 0, 0})
        Done(w, &HFD, 0, 0, 0)

        Return db
    End Function

    Private Function LoginField(ByVal data As Byte(), ByVal at As Integer) As String
        Return Encoding.Unicode.GetString(data, BitConverter.ToUInt16(data, at), BitConverter.ToUInt16(data, at + 2) * 2)
    End Function

    ''' <summary>
    ''' A named RPC becomes a stored-procedure call; sp_executesql (by ID) runs its statement.
    ''' </summary>
    Private Function ReadRpc(ByVal data As Byte(), ByVal db As MySqlConnection) As MySqlCommand
        Dim cmd As New MySqlCommand() With {.Connection = db, .CommandType = CommandType.StoredProcedure}
        Dim pos = BitConverter.ToInt32(data, 0)
        Dim nameLength = BitConverter.ToUInt16(data, pos)

        If (nameLength = &HFFFF) Then
            cmd.CommandType = CommandType.Text
            pos += 4
        Else
            cmd.CommandText = Encoding.Unicode.GetString(data, pos + 2, nameLength * 2)
            pos += 2 + nameLength * 2
        End If
        pos += 2 ' option flags

        Dim index = 0
        Do While (pos < data.Length)
            Dim name = Encoding.Unicode.GetString(data, pos + 1, data(pos) * 2)
            pos += 2 + data(pos) * 2
            Dim value = ReadValue(data, pos)

            If (cmd.CommandType = CommandType.StoredProcedure OrElse index > 1) Then
                cmd.Parameters.AddWithValue(name, value)
            ElseIf (index = 0) Then
                cmd.CommandText = CStr(value)
            End If
            index += 1
        Loop

        Return cmd
    End Function

    ''' <summary>
    ''' Begins (5), commits (7) or rolls back (8) the MariaDB transaction and reports it as
    ''' ENVCHANGE 8, 9 or 10 with an 8-byte descriptor.
    ''' </summary>
    Private Sub Transact(ByVal w As BinaryWriter, ByVal data As Byte(), ByVal db As MySqlConnection)
        Dim request = BitConverter.ToUInt16(data, BitConverter.ToInt32(data, 0))

        ' Any request other than 5 or 7 runs ROLLBACK, including a save-transaction request. The
        ' transaction name and isolation level in the request are ignored, and the descriptor sent
        ' back is always 1.
        Using cmd As New MySqlCommand(If(request = 5, "START TRANSACTION", If(request = 7, "COMMIT", "ROLLBACK")), db)
            cmd.ExecuteNonQuery()
        End Using

        w.Write(New Byte() {&HE3, 11, 0, CByte(If(request = 5, 8, request + 2))})
        If (request <> 5) Then w.Write(CByte(0))
        w.Write(CByte(8))
        w.Write(1L)
        If (request = 5) Then w.Write(CByte(0))
    End Sub

    Private Function ReadValue(ByVal data As Byte(), ByRef pos As Integer) As Object
        Dim type = data(pos)

        If (type = &H26) Then ' INTN
            Dim length = data(pos + 2)
            pos += 3 + length
            If (length = 0) Then Return DBNull.Value
            If (length = 8) Then Return BitConverter.ToInt64(data, pos - 8)
            Return BitConverter.ToInt32(data, pos - 4)
        End If

        ' Only INTN, NVARCHAR, VARCHAR and VARBINARY parameters are accepted. Any other type, such
        ' as a date or decimal, is thrown and goes back as error 50000, while SQL Server accepts
        ' every TDS type.
        If (type <> &HE7 AndAlso type <> &HA7 AndAlso type <> &HA5) Then
            Throw New NotSupportedException("TDS type " & type)
        End If

        ' NVARCHAR, VARCHAR and VARBINARY: maximum length, a collation for the strings, then
        ' the value, in chunks where the maximum is FFFF.
        Dim max = BitConverter.ToUInt16(data, pos + 1)
        pos += If(type = &HA5, 3, 8)

        Dim bytes As New MemoryStream()
        If (max = &HFFFF) Then
            If (BitConverter.ToInt64(data, pos) = -1) Then pos += 8 : Return DBNull.Value
            pos += 8
            Do
                Dim chunk = BitConverter.ToInt32(data, pos)
                bytes.Write(data, pos + 4, chunk)
                pos += 4 + chunk
                If (chunk = 0) Then Exit Do
            Loop
        Else
            Dim length = BitConverter.ToUInt16(data, pos)
            pos += 2
            If (length = &HFFFF) Then Return DBNull.Value
            bytes.Write(data, pos, length)
            pos += length
        End If

        If (type = &HA5) Then Return bytes.ToArray()
        ' VARCHAR values are always decoded with code page 1252, whatever collation the parameter
        ' carries.
        Return If(type = &HE7, Encoding.Unicode, m_CodePage).GetString(bytes.ToArray())
    End Function

#End Region

#Region "Responses"

    ''' <summary>
    ''' Writes each result set, then the affected-row count once so that ExecuteNonQuery
    ''' returns it.
    ''' </summary>
    Private Sub Execute(ByVal w As BinaryWriter, ByVal cmd As MySqlCommand, ByVal doneToken As Byte)
        Using cmd
            Using reader = cmd.ExecuteReader()
                Do
                    If (reader.FieldCount > 0) Then
                        Dim rows = 0
                        ColMetadata(w, reader)
                        Do While reader.Read()
                            Row(w, reader)
                            rows += 1
                        Loop
                        Done(w, doneToken, &H11, &HC1, rows)
                    End If
                Loop While reader.NextResult()

                If (reader.RecordsAffected >= 0) Then Done(w, doneToken, &H11, &HC3, reader.RecordsAffected)
            End Using
        End Using
    End Sub

    ''' <summary>4 or 8 for the integer types, sent as INTN; 0 for the others.</summary>
    Private Function IntSize(ByVal type As Type) As Integer
        Select Case Type.GetTypeCode(type)
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                Return 4
            Case TypeCode.Int64, TypeCode.UInt32, TypeCode.UInt64
                Return 8
        End Select

        Return 0
    End Function

    ''' <summary>
    ''' Integers as INTN, byte arrays as VARBINARY, everything else as NVARCHAR text.
    ''' </summary>
    Private Sub ColMetadata(ByVal w As BinaryWriter, ByVal reader As MySqlDataReader)
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))

        For i = 0 To reader.FieldCount - 1
            Dim type = reader.GetFieldType(i)
            w.Write(0) ' user type
            w.Write(CUShort(1)) ' nullable

            If (IntSize(type) > 0) Then
                w.Write(New Byte() {&H26, IntSize(type)})
            ElseIf (type Is GetType(Byte())) Then
                w.Write(New Byte() {&HA5, &H40, &H1F})
            Else
                w.Write(New Byte() {&HE7, &H40, &H1F})
                w.Write(m_Collation)
            End If

            Dim name = reader.GetName(i)
            w.Write(CByte(name.Length))
            w.Write(Encoding.Unicode.GetBytes(name))
        Next
    End Sub

    Private Sub Row(ByVal w As BinaryWriter, ByVal reader As MySqlDataReader)
        w.Write(CByte(&HD1))

        For i = 0 To reader.FieldCount - 1
            Dim value = reader.GetValue(i)
            Dim size = IntSize(reader.GetFieldType(i))

            If (size > 0) Then
                If (IsDBNull(value)) Then
                    w.Write(CByte(0))
                ElseIf (size = 4) Then
                    w.Write(CByte(4))
                    w.Write(Convert.ToInt32(value))
                Else
                    w.Write(CByte(8))
                    w.Write(Convert.ToInt64(value))
                End If
            ElseIf (IsDBNull(value)) Then
                w.Write(CUShort(&HFFFF))
            Else
                Dim bytes = TryCast(value, Byte())
                ' A value that is neither an integer nor a byte array is sent as text in the
                ' invariant culture. A decimal or date therefore reaches the client as a string
                ' where SQL Server would send its own type.
                If (bytes Is Nothing) Then bytes = Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture))
                w.Write(CUShort(bytes.Length))
                w.Write(bytes)
            End If
        Next
    End Sub

    Private Sub Done(ByVal w As BinaryWriter, ByVal token As Byte, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(curCmd))
        w.Write(count)
    End Sub

    Private Sub [Error](ByVal w As BinaryWriter, ByVal number As Integer, ByVal message As String)
        w.Write(CByte(&HAA))
        w.Write(CUShort(14 + message.Length * 2))
        w.Write(number)
        w.Write(New Byte() {1, 16}) ' state, class
        w.Write(CUShort(message.Length))
        w.Write(Encoding.Unicode.GetBytes(message))
        w.Write(New Byte() {0, 0}) ' server, procedure
        w.Write(1) ' line
    End Sub

#End Region

End Module
