' A stand-in for SQL Server: one TDS session (one client socket, one SQLite connection).
' It reads the client's messages (PRELOGIN, LOGIN7, SQL batch, RPC sp_executesql, transaction manager, attention)
' and answers with the tokens SqlClient reads: ENVCHANGE, LOGINACK, COLMETADATA, ROW, ERROR, DONE.
Class Session
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As NetworkStream
    Private ReadOnly Out As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Out)
    Private Db As SqliteConnection
    Private PacketSize As Integer = 4096
    Private Tx As Long
    Private Shared TxSeq As Long
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case/kana/width insensitive, sort id 52.
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, 0, &H34}

    Sub New(c As TcpClient)
        Client = c
        Net = c.GetStream()
    End Sub

    Sub Run()
        Try
            Db = OpenDb()
            Do
                Dim type As Integer
                Dim m = ReadMessage(type)
                If m Is Nothing Then Exit Do
                Select Case type
                    Case 18 : PreLogin()
                    Case 16 : Login(m)
                    Case 1 : Execute(Encoding.Unicode.GetString(m, BitConverter.ToInt32(m, 0), m.Length - BitConverter.ToInt32(m, 0)), Nothing)
                    Case 3 : Rpc(m)
                    Case 14 : TxRequest(m)
                    ' An attention is acknowledged with a DONE that carries only the attention bit
                    ' (0x20). Each message is handled to its end before the next is read, so no
                    ' statement is running to stop, whereas SQL Server cancels the batch in
                    ' progress.
                    Case 6 : Done(&HFD, &H20, 0, 0)
                End Select
                Send()
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("session ended: " & ex.Message)
        Finally
            If Db IsNot Nothing Then Db.Dispose()
            Client.Close()
        End Try
    End Sub

    ' A message is one or more packets (8-byte header, big-endian length) up to the one whose status has EOM.
    Function ReadMessage(ByRef type As Integer) As Byte()
        Dim body As New MemoryStream
        Dim head(7) As Byte
        Do
            If Not ReadFull(head) Then Return Nothing
            type = head(0)
            Dim buf((CInt(head(2)) << 8 Or head(3)) - 9) As Byte
            If Not ReadFull(buf) Then Return Nothing
            body.Write(buf, 0, buf.Length)
            If (head(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Function ReadFull(buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim n = Net.Read(buf, got, buf.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends what the tokens wrote as tabular-result packets no larger than the packet size.
    Sub Send()
        W.Flush()
        Dim data = Out.ToArray()
        Out.SetLength(0)
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            Dim p(n + 7) As Byte
            p(0) = 4
            p(1) = If(pos + n >= data.Length, 1, 0)
            p(2) = (n + 8) >> 8
            p(3) = (n + 8) And 255
            p(6) = id And 255
            Array.Copy(data, pos, p, 8, n)
            Net.Write(p, 0, p.Length)
            pos += n
            id += 1
        Loop While pos < data.Length
    End Sub

    ' Options: VERSION 15.0.2000, ENCRYPTION = not supported, INSTOPT = ok, MARS = off.
    Sub PreLogin()
        Dim ids = {0, 1, 2, 4}
        Dim data = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim off = ids.Length * 5 + 1
        For i = 0 To ids.Length - 1
            W.Write(New Byte() {ids(i), off >> 8, off And 255, 0, data(i).Length})
            off += data(i).Length
        Next
        W.Write(CByte(255))
        For Each d In data
            W.Write(d)
        Next
    End Sub

    ' Any user and password are accepted; the database named in LOGIN7 is echoed back.
    Sub Login(m As Byte())
        PacketSize = BitConverter.ToInt32(m, 8)
        Dim dbName = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2)
        Env(1, Encoding.Unicode.GetBytes(dbName), {}, True)
        Env(7, Collation, {})
        Dim prog = Encoding.Unicode.GetBytes("SQLite")
        W.Write(CByte(&HAD))
        W.Write(CUShort(10 + prog.Length))
        W.Write(New Byte() {1, &H74, 0, 0, 4, prog.Length \ 2})
        W.Write(prog)
        W.Write(New Byte() {15, 0, 0, 0})
        Env(4, Encoding.Unicode.GetBytes(PacketSize.ToString()), Encoding.Unicode.GetBytes("4096"), True)
        Done(&HFD, 0, 0, 0)
    End Sub

    ' RPC: only sp_executesql (by name or proc id 10): @stmt, @params, then the values.
    Sub Rpc(m As Byte())
        Dim p = BitConverter.ToInt32(m, 0)
        Dim nameLen = BitConverter.ToUInt16(m, p)
        Dim proc = If(nameLen = &HFFFF, If(BitConverter.ToUInt16(m, p + 2) = 10, "sp_executesql", "proc id " & BitConverter.ToUInt16(m, p + 2)), Encoding.Unicode.GetString(m, p + 2, nameLen * 2))
        p += If(nameLen = &HFFFF, 4, 2 + nameLen * 2) + 2
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While p < m.Length
            Dim name = Encoding.Unicode.GetString(m, p + 1, m(p) * 2)
            p += 2 + m(p) * 2
            values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(m, p)))
        End While
        If Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Fail("Could not find stored procedure '" & proc & "'.")
            Done(&HFE, 2, 0, 0)
            Return
        End If
        Execute(CStr(values(0).Value), values.Skip(2))
    End Sub

    ' A parameter's TYPE_INFO and value, as SqlClient sends them for String, Int32, Int64, Boolean, DateTime,
    ' Decimal, Double and DBNull. Dates become text 'yyyy-MM-dd HH:mm:ss', booleans 0/1, decimals doubles.
    Function ReadValue(m As Byte(), ByRef p As Integer) As Object
        Dim t = m(p), len As Integer, scale = 0
        Select Case t
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                len = m(p + 2)
                p += 3
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                scale = m(p + 3)
                len = m(p + 4)
                p += 5
            Case &HE7, &HEF ' NVARCHAR, NCHAR (0xFFFF max length: PLP chunks)
                If BitConverter.ToUInt16(m, p + 1) = &HFFFF Then
                    p += 8
                    If BitConverter.ToInt64(m, p) = -1 Then p += 8 : Return Nothing
                    p += 8
                    Dim s As New StringBuilder
                    Do
                        Dim n = BitConverter.ToInt32(m, p)
                        p += 4 + n
                        If n = 0 Then Return s.ToString()
                        s.Append(Encoding.Unicode.GetString(m, p - n, n))
                    Loop
                End If
                len = BitConverter.ToUInt16(m, p + 8)
                p += 10
                If len = &HFFFF Then Return Nothing
                p += len
                Return Encoding.Unicode.GetString(m, p - len, len)
            Case &H63 ' NTEXT
                len = BitConverter.ToInt32(m, p + 10)
                p += 14
                If len = -1 Then Return Nothing
                p += len
                Return Encoding.Unicode.GetString(m, p - len, len)
            Case Else
                Throw New NotSupportedException("parameter type 0x" & Hex(t))
        End Select
        Dim at = p
        p += len
        If len = 0 Then Return Nothing
        Select Case t
            Case &H26
                Select Case len
                    Case 8 : Return BitConverter.ToInt64(m, at)
                    Case 4 : Return BitConverter.ToInt32(m, at)
                    Case 2 : Return BitConverter.ToInt16(m, at)
                    Case Else : Return m(at)
                End Select
            Case &H68 : Return If(m(at) <> 0, 1, 0)
            Case &H6D : Return If(len = 8, BitConverter.ToDouble(m, at), BitConverter.ToSingle(m, at))
            Case &H6F
                Dim d = #1/1/1900#.AddDays(BitConverter.ToInt32(m, at)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(m, at + 4) / 0.3))
                Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Case Else
                Dim v As Decimal = 0
                For i = len - 1 To 1 Step -1
                    v = v * 256 + m(at + i)
                Next
                v /= CDec(10 ^ scale)
                Return CDbl(If(m(at) = 0, -v, v))
        End Select
    End Function

    ' Transaction manager: 5 begin, 7 commit, 8 rollback; the 8-byte descriptor goes out in ENVCHANGE 8/9/10.
    Sub TxRequest(m As Byte())
        Dim req = BitConverter.ToUInt16(m, BitConverter.ToInt32(m, 0))
        Try
            Select Case req
                Case 5
                    ' The isolation level that follows the request type is not read, so every
                    ' transaction starts with SQLite's plain BEGIN, whereas SQL Server applies the
                    ' level the client asked for.
                    Run("BEGIN")
                    Tx = Interlocked.Increment(TxSeq)
                    Env(8, BitConverter.GetBytes(Tx), {})
                Case 7, 8
                    Run(If(req = 7, "COMMIT", "ROLLBACK"))
                    Env(If(req = 7, 9, 10), {}, BitConverter.GetBytes(Tx))
                Case Else
                    Throw New NotSupportedException("transaction request " & req)
            End Select
            Done(&HFD, 0, 0, 0)
        Catch ex As Exception
            Fail(ex.Message)
            Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    Sub Run(sql As String)
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Runs a batch statement by statement; each gets its DONE (DONEINPROC inside sp_executesql) with its count.
    ' SET statements are answered without running them. The first error ends the batch.
    Sub Execute(sql As String, values As IEnumerable(Of KeyValuePair(Of String, Object)))
        Dim tok As Byte = If(values Is Nothing, &HFD, &HFF)
        Dim status = 0
        sql = Regex.Replace(sql, "@@IDENTITY|SCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", RegexOptions.IgnoreCase)
        Try
            ' Statements run one by one as they are split, so those before a faulty statement have
            ' already run when it fails. SQL Server compiles the whole batch first, and a syntax
            ' error there stops every statement in the batch from running.
            For Each stmt In Statements(sql)
                Dim word = Regex.Match(stmt, "^\s*(\w*)").Groups(1).Value.ToUpperInvariant()
                If word = "SET" Then Done(tok, 1, 0, 0) : Continue For
                Using cmd = Db.CreateCommand()
                    cmd.CommandText = stmt
                    If values IsNot Nothing Then
                        For Each v In values
                            cmd.Parameters.AddWithValue(v.Key, If(v.Value, DBNull.Value))
                        Next
                    End If
                    Using r = cmd.ExecuteReader()
                        Dim kind = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, word)
                        If r.FieldCount > 0 Then
                            Done(tok, &H11, &HC1, Results(r))
                        ElseIf kind >= 0 Then
                            Done(tok, &H11, &HC3 + kind, r.RecordsAffected)
                        Else
                            Done(tok, 1, 0, 0)
                        End If
                    End Using
                End Using
            Next
        Catch ex As Exception
            Fail(ex.Message)
            status = 2
        End Try
        If values Is Nothing Then
            Done(&HFD, status, 0, 0)
        Else
            W.Write(CByte(&H79))
            W.Write(0)
            Done(&HFE, status, 0, 0)
        End If
    End Sub

    ' Splits a batch at the semicolons that stand outside quotes, [names] and comments.
    Shared Function Statements(sql As String) As IEnumerable(Of String)
        Dim parts As New List(Of String), start = 0
        For Each t As Match In Regex.Matches(sql, "'[^']*'|""[^""]*""|\[[^\]]*]|--.*|/\*[\s\S]*?\*/|;")
            If t.Value = ";" Then
                parts.Add(sql.Substring(start, t.Index - start))
                start = t.Index + 1
            End If
        Next
        parts.Add(sql.Substring(start))
        Return parts.Where(Function(s) s.Trim() <> "")
    End Function

    ' COLMETADATA typed from the declared column type (or, for an expression, from the first row's value), then the rows.
    Function Results(r As SqliteDataReader) As Long
        Dim rows As New List(Of Object())
        Dim kinds(r.FieldCount - 1) As Char
        Dim first = r.Read()
        W.Write(CByte(&H81))
        W.Write(CUShort(r.FieldCount))
        For i = 0 To r.FieldCount - 1
            Dim decl = r.GetDataTypeName(i).ToLowerInvariant()
            W.Write(0)
            W.Write(CUShort(1))
            If decl.Contains("bigint") Then
                kinds(i) = "l"c : W.Write(New Byte() {&H26, 8})
            ElseIf decl.Contains("int") Then
                kinds(i) = "i"c : W.Write(New Byte() {&H26, 4})
            ElseIf decl = "bit" Then
                kinds(i) = "b"c : W.Write(New Byte() {&H68, 1})
            ElseIf decl.Contains("date") Then
                kinds(i) = "d"c : W.Write(New Byte() {&H6F, 8})
            ElseIf decl = "money" OrElse decl = "decimal" OrElse decl = "numeric" Then
                ' Every decimal, numeric or money column is described as DECIMAL(19,4), and
                ' WriteValue rounds its values to 4 places, whatever the declared precision and
                ' scale; SQL Server describes each column with its own.
                kinds(i) = "m"c : W.Write(New Byte() {&H6A, 9, 19, 4})
            ElseIf decl = "float" OrElse decl = "real" OrElse decl = "double" Then
                kinds(i) = "f"c : W.Write(New Byte() {&H6D, 8})
            Else
                ' Every other column, whatever its declared type or length, is described as
                ' NVARCHAR(4000) (8000 bytes) with one fixed collation, unlike SQL Server, which
                ' gives each column its own type, length and collation.
                kinds(i) = "s"c : W.Write(CByte(&HE7)) : W.Write(CUShort(8000)) : W.Write(Collation)
            End If
            Dim name = Encoding.Unicode.GetBytes(r.GetName(i))
            W.Write(CByte(name.Length \ 2))
            W.Write(name)
        Next
        Dim count = 0L
        If first Then
            Do
                W.Write(CByte(&HD1))
                For i = 0 To r.FieldCount - 1
                    WriteValue(kinds(i), r.GetValue(i))
                Next
                count += 1
            Loop While r.Read()
        End If
        Return count
    End Function

    Sub WriteValue(kind As Char, v As Object)
        Dim isNull = TypeOf v Is DBNull
        If kind = "s"c Then
            If isNull Then W.Write(&HFFFFUS) : Return
            Dim b = Encoding.Unicode.GetBytes(CStr(v))
            W.Write(CUShort(b.Length))
            W.Write(b)
            Return
        End If
        Dim d As Date
        ' A value in a date column that does not parse as a date goes out as NULL, although SQL
        ' Server could not hold such a value in a datetime column.
        If kind = "d"c AndAlso Not isNull Then isNull = Not Date.TryParse(CStr(v), CultureInfo.InvariantCulture, DateTimeStyles.None, d)
        If isNull Then W.Write(CByte(0)) : Return
        Select Case kind
            Case "i"c : W.Write(CByte(4)) : W.Write(CInt(v))
            Case "l"c : W.Write(CByte(8)) : W.Write(CLng(v))
            Case "b"c : W.Write(New Byte() {1, If(CBool(v), 1, 0)})
            Case "f"c : W.Write(CByte(8)) : W.Write(CDbl(v))
            Case "d"c
                W.Write(CByte(8))
                W.Write((d.Date - #1/1/1900#).Days)
                W.Write(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case "m"c
                Dim x = Decimal.Round(CDec(v), 4)
                W.Write(New Byte() {9, If(x < 0, 0, 1)})
                W.Write(CLng(Math.Abs(x) * 10000D))
        End Select
    End Sub

    Sub Done(token As Byte, status As Integer, curCmd As Integer, count As Long)
        W.Write(token)
        W.Write(CUShort(status))
        W.Write(CUShort(curCmd))
        W.Write(count)
    End Sub

    Sub Env(type As Byte, newValue As Byte(), oldValue As Byte(), Optional text As Boolean = False)
        W.Write(CByte(&HE3))
        W.Write(CUShort(3 + newValue.Length + oldValue.Length))
        W.Write(New Byte() {type, If(text, newValue.Length \ 2, newValue.Length)})
        W.Write(newValue)
        W.Write(CByte(If(text, oldValue.Length \ 2, oldValue.Length)))
        W.Write(oldValue)
    End Sub

    ' ERROR token: number 50000, class 16, SQLite's message; the DONE that follows carries the error bit.
    Sub Fail(message As String)
        Dim b = Encoding.Unicode.GetBytes(message)
        W.Write(CByte(&HAA))
        W.Write(CUShort(14 + b.Length))
        W.Write(50000)
        W.Write(New Byte() {1, 16})
        W.Write(CUShort(message.Length))
        W.Write(b)
        ' The server name and procedure name are sent empty and the line number as 0, whereas SQL
        ' Server fills in its server name and the line of the error.
        W.Write(New Byte() {0, 0})
        W.Write(0)
    End Sub
End Class
