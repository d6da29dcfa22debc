' Stand-in for Microsoft SQL Server, for trying and testing JalveDor where no SQL Server can be had.
' It listens on 127.0.0.1 (port 1433, or the first argument), speaks only the part of TDS 7.4 that
' System.Data.SqlClient uses for JalveDor's calls, and hands every statement on to MariaDB
' (MARIADB_HOST and MARIADB_PORT, this machine by default), which does the real work.
Module Program
    ReadOnly MariaHost As String = If(Environment.GetEnvironmentVariable("MARIADB_HOST"), "127.0.0.1")
    ReadOnly MariaPort As String = If(Environment.GetEnvironmentVariable("MARIADB_PORT"), "3306")
    ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34} ' SQL_Latin1_General_CP1_CI_AS

    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 0, CInt(args(0)), 1433))
        listener.Start()
        Do
            Dim session As New Session(listener.AcceptTcpClient())
            Dim thread As New Thread(AddressOf session.Serve) With {.IsBackground = True}
            thread.Start()
        Loop
    End Sub

    Class Session
        ReadOnly client As TcpClient
        ReadOnly stream As NetworkStream
        Dim packetSize As Integer = 4096
        Dim conn As MySqlConnection

        Sub New(client As TcpClient)
            Me.client = client
            stream = client.GetStream()
        End Sub

        Sub Serve()
            Try
                Do
                    Dim type As Byte
                    Dim d = ReadMessage(type)
                    If d Is Nothing Then Exit Do
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION 16.0, ENCRYPTION NOT_SUP
                            ' Encryption is always answered as not supported, so a client that
                            ' requires encryption cannot connect; a real SQL Server can offer TLS.
                            Send(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                        Case &H10
                            Login(d)
                        Case &H1 ' SQL batch
                            Dim skip = BitConverter.ToInt32(d, 0)
                            Run(Encoding.Unicode.GetString(d, skip, d.Length - skip), New List(Of MySqlParameter))
                        Case &H3
                            Rpc(d)
                    End Select
                Loop
            Catch ex As IOException
            Finally
                conn?.Dispose()
                client.Dispose()
            End Try
        End Sub

        Function ReadMessage(ByRef type As Byte) As Byte()
            Dim message As New MemoryStream, header(7) As Byte
            Do
                If Not ReadFull(header) Then Return Nothing
                type = header(0)
                Dim body((CInt(header(2)) << 8 Or header(3)) - 9) As Byte
                If Not ReadFull(body) Then Return Nothing
                message.Write(body, 0, body.Length)
            Loop Until (header(1) And 1) = 1
            Return message.ToArray()
        End Function

        Function ReadFull(buffer As Byte()) As Boolean
            Dim pos = 0
            While pos < buffer.Length
                Dim n = stream.Read(buffer, pos, buffer.Length - pos)
                If n = 0 Then Return False
                pos += n
            End While
            Return True
        End Function

        ' A tabular result, in packets no longer than the negotiated size.
        Sub Send(data As Byte())
            Dim pos = 0, id = 1
            Do
                Dim n = Math.Min(packetSize - 8, data.Length - pos)
                Dim packet(n + 7) As Byte
                packet(0) = 4
                packet(1) = If(pos + n = data.Length, 1, 0)
                packet(2) = (n + 8) >> 8
                packet(3) = (n + 8) And 255
                packet(6) = id And 255
                Array.Copy(data, pos, packet, 8, n)
                stream.Write(packet, 0, packet.Length)
                pos += n
                id += 1
            Loop Until pos = data.Length
        End Sub

        Sub Login(d As Byte())
            Dim field = Function(at As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2)
            Dim user = field(40), database = field(68)
            Dim password = field(44).ToCharArray()
            For i = 0 To password.Length - 1
                Dim c = AscW(password(i)) Xor &HA5A5
                password(i) = ChrW((c And &HF0F) << 4 Or (c And &HF0F0) >> 4)
            Next
            Dim out As New MemoryStream, w As New BinaryWriter(out)
            Try
                conn = New MySqlConnection(New MySqlConnectionStringBuilder With {
                    .Server = MariaHost, .Port = MariaPort, .UserID = user, .Password = New String(password), .Database = database
                }.ConnectionString)
                conn.Open()
                Call New MySqlCommand("SET SESSION sql_mode = 'MSSQL'", conn).ExecuteNonQuery()
            Catch ex As MySqlException
                ' Every MariaDB failure to open, whether a bad password or a missing database,
                ' comes back as error 18456, whereas SQL Server reports a database it cannot open
                ' under a different error number.
                ErrorToken(w, 18456, 14, "Login failed for user '" & user & "'. " & ex.Message)
                Done(w, 2, 0, 0)
                Send(out.ToArray())
                Return
            End Try
            packetSize = BitConverter.ToInt32(d, 8)
            Token(w, &HAD, Sub(t)
                               t.Write(CByte(1))
                               t.Write(New Byte() {&H74, 0, 0, 4})
                               BVarChar(t, "Microsoft SQL Server")
                               t.Write(New Byte() {16, 0, 0, 0})
                           End Sub)
            Token(w, &HE3, Sub(t)
                               t.Write(CByte(1))
                               BVarChar(t, database)
                               BVarChar(t, "")
                           End Sub)
            Token(w, &HE3, Sub(t)
                               t.Write(New Byte() {7, 5})
                               t.Write(Collation)
                               t.Write(CByte(0))
                           End Sub)
            Token(w, &HE3, Sub(t)
                               t.Write(CByte(4))
                               BVarChar(t, packetSize.ToString())
                               BVarChar(t, "4096")
                           End Sub)
            Done(w, 0, 0, 0)
            Send(out.ToArray())
        End Sub

        ' RPC sp_executesql: the statement, the parameters' declarations, then the nvarchar parameters.
        Sub Rpc(d As Byte())
            Dim pos = BitConverter.ToInt32(d, 0)
            ' The procedure name is skipped and every parameter is read with an NVARCHAR layout,
            ' the first taken as the statement and the second dropped, so any other RPC or typed
            ' parameter is misread; SQL Server accepts typed parameters and other procedures.
            pos += If(BitConverter.ToUInt16(d, pos) = &HFFFF, 4, 2 + BitConverter.ToUInt16(d, pos) * 2) + 2
            Dim values As New List(Of MySqlParameter)
            While pos < d.Length
                Dim name = Encoding.Unicode.GetString(d, pos + 1, d(pos) * 2)
                pos += d(pos) * 2 + 3 + 7 ' name, status, NVARCHAR type, maximum length, collation
                Dim length = BitConverter.ToUInt16(d, pos)
                values.Add(New MySqlParameter(name, If(length = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(d, pos + 2, length))))
                pos += 2 + If(length = &HFFFF, 0, length)
            End While
            Run(values(0).Value.ToString(), values.Skip(2).ToList())
        End Sub

        Sub Run(sql As String, parameters As List(Of MySqlParameter))
            Dim out As New MemoryStream, w As New BinaryWriter(out)
            Try
                ' Only convert, len and + beside text are rewritten, and the rest of the T-SQL
                ' reaches MariaDB unchanged, so statements that SQL Server runs can fail here.
                Using cmd As New MySqlCommand(Translate(sql), conn)
                    cmd.Parameters.AddRange(parameters.ToArray())
                    Using r = cmd.ExecuteReader()
                        Dim more As Boolean
                        Do
                            Dim count As Long = Math.Max(r.RecordsAffected, 0)
                            Dim selected = r.FieldCount > 0
                            If selected Then
                                count = 0
                                ' Every integer column goes out as an 8-byte INTN, every unlisted
                                ' type as nvarchar(max), and decimals with a fixed length of 17,
                                ' whereas SQL Server describes each column by its declared type,
                                ' size and precision.
                                Dim types = Enumerable.Range(0, r.FieldCount).Select(Function(i) TdsType(r.GetFieldType(i))).ToArray()
                                Dim schema = r.GetColumnSchema()
                                w.Write(CByte(&H81))
                                w.Write(CUShort(r.FieldCount))
                                For i = 0 To r.FieldCount - 1
                                    w.Write(0)
                                    w.Write(CUShort(1))
                                    w.Write(types(i))
                                    Select Case types(i)
                                        Case &H68 : w.Write(CByte(1))
                                        Case &H6A : w.Write(New Byte() {17, Math.Min(38, If(schema(i).NumericPrecision, 38)), If(schema(i).NumericScale, 0)})
                                        Case &HE7
                                            w.Write(UShort.MaxValue)
                                            w.Write(Collation)
                                        Case Else : w.Write(CByte(8))
                                    End Select
                                    BVarChar(w, r.GetName(i))
                                Next
                                While r.Read()
                                    w.Write(CByte(&HD1))
                                    For i = 0 To r.FieldCount - 1
                                        WriteValue(w, types(i), r.GetValue(i), If(schema(i).NumericScale, 0))
                                    Next
                                    count += 1
                                End While
                            End If
                            more = r.NextResult()
                            Done(w, If(more, &H11, &H10), count, If(selected, &HC1, 0))
                        Loop While more
                    End Using
                End Using
            Catch ex As MySqlException
                ' Results already built for earlier statements of the batch are discarded and only
                ' the error is sent, whereas SQL Server returns those earlier results before the
                ' error.
                out.SetLength(0)
                ErrorToken(w, ex.Number, 16, ex.Message)
                Done(w, 2, 0, 0)
            End Try
            Send(out.ToArray())
        End Sub
    End Class

    Function TdsType(t As Type) As Byte
        Select Case Type.GetTypeCode(t)
            Case TypeCode.SByte To TypeCode.UInt64 : Return &H26 ' INTN
            Case TypeCode.Single, TypeCode.Double : Return &H6D ' FLTN
            Case TypeCode.Decimal : Return &H6A ' DECIMALN
            Case TypeCode.DateTime : Return &H6F ' DATETIMN
            Case TypeCode.Boolean : Return &H68 ' BITN
            Case Else : Return &HE7 ' NVARCHAR(max)
        End Select
    End Function

    Sub WriteValue(w As BinaryWriter, type As Byte, value As Object, scale As Integer)
        If IsDBNull(value) Then
            If type = &HE7 Then w.Write(-1L) Else w.Write(CByte(0))
            Return
        End If
        Select Case type
            Case &H26
                w.Write(CByte(8))
                w.Write(Convert.ToInt64(value))
            Case &H6D
                w.Write(CByte(8))
                w.Write(Convert.ToDouble(value))
            Case &H68
                w.Write(New Byte() {1, If(value, 1, 0)})
            Case &H6F
                Dim time As Date = value
                w.Write(CByte(8))
                w.Write((time.Date - #1/1/1900#).Days)
                w.Write(CInt(time.TimeOfDay.Ticks * 3 \ 100000))
            Case &H6A
                Dim number As Decimal = value
                Dim bits = Decimal.GetBits(Decimal.Truncate(Math.Abs(number) * CDec(10 ^ scale)))
                w.Write(New Byte() {17, If(number < 0, 0, 1)})
                w.Write(bits(0))
                w.Write(bits(1))
                w.Write(bits(2))
                w.Write(0)
            Case Else
                Dim text = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                w.Write(CLng(text.Length))
                If text.Length > 0 Then
                    w.Write(text.Length)
                    w.Write(text)
                End If
                w.Write(0)
        End Select
    End Sub

    Sub Token(w As BinaryWriter, type As Byte, body As Action(Of BinaryWriter))
        Dim content As New MemoryStream
        body(New BinaryWriter(content))
        w.Write(type)
        w.Write(CUShort(content.Length))
        w.Write(content.ToArray())
    End Sub

    Sub BVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Sub ErrorToken(w As BinaryWriter, number As Integer, severity As Byte, message As String)
        Token(w, &HAA, Sub(t)
                           t.Write(number)
                           t.Write(New Byte() {1, severity})
                           t.Write(CUShort(message.Length))
                           t.Write(Encoding.Unicode.GetBytes(message))
                           t.Write(New Byte() {0, 0})
                           t.Write(1)
                       End Sub)
    End Sub

    ' command: SELECT (&HC1) for a result set, whose count the client does not take as rows affected.
    Sub Done(w As BinaryWriter, status As UShort, count As Long, command As UShort)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(command)
        w.Write(count)
    End Sub

    ' The program's T-SQL into MariaDB's: convert(type, expr[, style]) into CAST(expr AS type), len( into
    ' CHAR_LENGTH(, and a + beside a string literal or a parameter into ||; string literals stay as they are.
    Function Translate(sql As String) As String
        Dim sb As New StringBuilder, i = 0, afterText = False
        While i < sql.Length
            Dim c = sql(i)
            If c = "'"c Then
                Dim j = i
                Do
                    j = sql.IndexOf("'"c, j + 1)
                    If j < 0 Then j = sql.Length - 1 : Exit Do
                    If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then j += 1 Else Exit Do
                Loop
                sb.Append(sql, i, j + 1 - i)
                i = j + 1
                afterText = True
            ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c Then
                Dim j = i
                While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse "_@#$".Contains(sql(j)))
                    j += 1
                End While
                Dim word = sql.Substring(i, j - i), k = j
                While k < sql.Length AndAlso Char.IsWhiteSpace(sql(k))
                    k += 1
                End While
                Dim call_ = k < sql.Length AndAlso sql(k) = "("c
                If call_ AndAlso word.ToLower() = "convert" Then
                    Dim args = Arguments(sql, k, j)
                    sb.Append("CAST(" & Translate(args(1)) & " AS " & Regex.Replace(args(0).Trim(), "^n?varchar", "CHAR", RegexOptions.IgnoreCase) & ")")
                ElseIf call_ AndAlso word.ToLower() = "len" Then
                    sb.Append("CHAR_LENGTH")
                Else
                    sb.Append(word)
                End If
                i = j
                afterText = word.StartsWith("@")
            ElseIf c = "+"c Then
                Dim k = i + 1
                While k < sql.Length AndAlso Char.IsWhiteSpace(sql(k))
                    k += 1
                End While
                sb.Append(If(afterText OrElse (k < sql.Length AndAlso "'@".Contains(sql(k))), "||", "+"))
                i += 1
                afterText = False
            Else
                sb.Append(c)
                i += 1
                If Not Char.IsWhiteSpace(c) Then afterText = False
            End If
        End While
        Return sb.ToString()
    End Function

    ' The arguments of the call whose "(" stands at open, split at its own commas; after sets to just past its ")".
    Function Arguments(sql As String, open As Integer, ByRef after As Integer) As List(Of String)
        Dim args As New List(Of String), depth = 0, start = open + 1, quoted = False
        For i = open + 1 To sql.Length - 1
            Dim c = sql(i)
            If c = "'"c Then
                quoted = Not quoted
            ElseIf quoted Then
            ElseIf c = "("c Then
                depth += 1
            ElseIf c = ","c AndAlso depth = 0 OrElse c = ")"c AndAlso depth = 0 Then
                args.Add(sql.Substring(start, i - start))
                start = i + 1
                If c = ")"c Then after = i + 1 : Exit For
            ElseIf c = ")"c Then
                depth -= 1
            End If
        Next
        Return args
    End Function
End Module
