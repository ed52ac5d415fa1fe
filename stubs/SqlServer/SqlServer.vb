' Stand-in for SQL Server, so that the add-in runs and is tested off Windows. It is not SQL Server:
' a TDS listener on 127.0.0.1 that speaks only what the SqlClient of Mono uses (prelogin without
' encryption, any login, SQL batch, RPC) and hands every batch and stored procedure body on to one
' in-memory SQLite database. CREATE PROC[EDURE] keeps the body under its name for RPC calls.
' Command line: port, then .sql scripts to run at start, split at GO lines.
Module SqlServer
    ReadOnly Db As New SqliteConnection("Data Source=:memory:")
    ReadOnly Procs As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ' ENVCHANGE to collation SQL_Latin1_General_CP1_CI_AS, then LOGINACK for TDS 7.4
    ReadOnly LoginReply As Byte() = {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0, &HAD, 10, 0, 1, &H74, 0, 0, 4, 0, &HF, 0, 7, &HD0}
    ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Sub Main(args As String())
        Db.Open()
        For Each script In args.Skip(1)
            For Each batch In Regex.Split(File.ReadAllText(script), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If batch.Trim() <> "" Then Run(batch, New List(Of SqliteParameter), New BinaryWriter(Stream.Null), &HFD)
            Next
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1," & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Using client
            Dim s = client.GetStream()
            Do
                Dim head(7) As Byte, message As New MemoryStream()
                Do
                    If Not ReadAll(s, head) Then Return
                    Dim body(head(2) * 256 + head(3) - 9) As Byte
                    ReadAll(s, body)
                    message.Write(body, 0, body.Length)
                Loop Until (head(1) And 1) = 1
                Dim reply As New MemoryStream(), w As New BinaryWriter(reply)
                Select Case head(0)
                    Case &H12 : w.Write(New Byte() {1, 0, 6, 0, 1, &HFF, 2})
                    ' Any login is accepted whatever user and password it carries, whereas SQL
                    ' Server checks the credentials before it sends LOGINACK.
                    Case &H10 : w.Write(LoginReply) : Done(w, &HFD, 0, 0)
                    Case Else : Answer(head(0), message.ToArray(), w)
                End Select
                Send(s, reply.ToArray())
            Loop
        End Using
    End Sub

    Function ReadAll(s As Stream, buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = s.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    Sub Send(s As Stream, data As Byte())
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(4088, data.Length - pos)
            s.Write(New Byte() {4, If(pos + n = data.Length, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, id And 255, 0}, 0, 8)
            s.Write(data, pos, n)
            pos += n : id += 1
        Loop While pos < data.Length
    End Sub

    ' SQL batch (type 1) or RPC (type 3); a failure goes back as a SQL error.
    Sub Answer(type As Byte, message As Byte(), w As BinaryWriter)
        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
        r.ReadBytes(r.ReadInt32() - 4)
        Dim final As Byte = If(type = 1, &HFD, &HFE)
        Dim start = w.BaseStream.Position
        Try
            If type = 1 Then
                Run(Encoding.Unicode.GetString(r.ReadBytes(message.Length)), New List(Of SqliteParameter), w, final)
                Return
            End If
            Dim name = New String(r.ReadChars(r.ReadUInt16())), body As String = Nothing
            r.ReadUInt16()
            Dim params As New List(Of SqliteParameter)
            While r.BaseStream.Position < message.Length
                Dim param = New String(r.ReadChars(r.ReadByte()))
                r.ReadByte()
                params.Add(New SqliteParameter(param, ReadValue(r)))
            End While
            If Not Procs.TryGetValue(name, body) Then Throw New Exception("Could not find stored procedure '" & name & "'.")
            Run(body, params, w, final)
        Catch ex As Exception
            w.BaseStream.SetLength(start)
            Dim text = ex.Message
            ' Every failure is reported with the same error number, state and class, whatever its
            ' cause, unlike SQL Server, which gives each error its own number.
            w.Write(CByte(&HAA)) : w.Write(CUShort(14 + 2 * text.Length)) : w.Write(50000) : w.Write(New Byte() {1, 16})
            w.Write(CUShort(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text)) : w.Write(New Byte() {0, 0}) : w.Write(0)
            Done(w, final, 2, 0)
        End Try
    End Sub

    ' One RPC parameter value: Int, Money or VarChar, as the client sends them.
    Function ReadValue(r As BinaryReader) As Object
        Select Case r.ReadByte()
            Case &H26, &H6E
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return (r.ReadInt32() * 4294967296D + r.ReadUInt32()) / 10000D
                End Select
            Case &HA7
                r.ReadBytes(7)
                Dim length = r.ReadUInt16()
                If length = &HFFFF Then Return DBNull.Value
                Return Encoding.Latin1.GetString(r.ReadBytes(length))
        End Select
        ' Only these three parameter types are read and any other stops the call, whereas SQL
        ' Server accepts every TDS type.
        Throw New NotSupportedException("Parameter type not supported")
    End Function

    ' Runs SQL in SQLite and writes its result sets, each closed by DONE, then the final DONE token.
    Sub Run(sql As String, params As List(Of SqliteParameter), w As BinaryWriter, final As Byte)
        Dim proc = Regex.Match(sql, "\bCREATE\s+PROC(EDURE)?\s+(\w+).*?\bAS\b(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        SyncLock Db
            If proc.Success Then
                ' A name already in use is silently replaced, where SQL Server refuses CREATE
                ' PROCEDURE for an existing procedure; the declared parameters are skipped, so the
                ' body sees RPC parameters only by the names the client sends.
                Procs(proc.Groups(2).Value) = proc.Groups(3).Value
                Done(w, final, 0, 0)
                Return
            End If
            Using command As New SqliteCommand(sql, Db)
                command.Parameters.AddRange(params)
                Using reader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then Rows(reader, w)
                    Loop While reader.NextResult()
                    Done(w, final, &H10, Math.Max(reader.RecordsAffected, 0))
                End Using
            End Using
        End SyncLock
    End Sub

    ' COLMETADATA, ROW tokens and DONE for one result set; the declared type gives the column type.
    Sub Rows(reader As SqliteDataReader, w As BinaryWriter)
        Dim kinds(reader.FieldCount - 1) As String, count = 0
        w.Write(CByte(&H81)) : w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            kinds(i) = reader.GetDataTypeName(i).ToUpperInvariant()
            ' Only INT, MONEY and FLOAT columns keep a numeric type; every other column, such as a
            ' date, is sent as Unicode text, where SQL Server would send its own type.
            If kinds(i) <> "MONEY" AndAlso kinds(i) <> "FLOAT" Then kinds(i) = If(kinds(i).StartsWith("INT"), "INT", "")
            w.Write(0) : w.Write(CUShort(1))
            Select Case kinds(i)
                Case "INT" : w.Write(New Byte() {&H26, 4})
                Case "MONEY" : w.Write(New Byte() {&H6E, 8})
                Case "FLOAT" : w.Write(New Byte() {&H6D, 8})
                Case Else : w.Write(New Byte() {&HE7, &H40, &H1F}) : w.Write(Collation)
            End Select
            w.Write(CByte(reader.GetName(i).Length)) : w.Write(Encoding.Unicode.GetBytes(reader.GetName(i)))
        Next
        While reader.Read()
            count += 1
            w.Write(CByte(&HD1))
            For i = 0 To reader.FieldCount - 1
                Dim value = reader.GetValue(i)
                If IsDBNull(value) Then
                    If kinds(i) = "" Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
                    Continue For
                End If
                Select Case kinds(i)
                    Case "INT" : w.Write(CByte(4)) : w.Write(Convert.ToInt32(value))
                    Case "MONEY"
                        Dim money = CLng(Convert.ToDecimal(value) * 10000D)
                        w.Write(CByte(8)) : w.Write(CInt(money >> 32)) : w.Write(CUInt(money And &HFFFFFFFFL))
                    Case "FLOAT" : w.Write(CByte(8)) : w.Write(Convert.ToDouble(value))
                    Case Else
                        Dim text = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                        w.Write(CUShort(text.Length)) : w.Write(text)
                End Select
            Next
        End While
        Done(w, &HFD, &H11, count)
    End Sub

    Sub Done(w As BinaryWriter, token As Byte, status As Integer, count As Long)
        w.Write(token) : w.Write(CUShort(status)) : w.Write(CUShort(If(token = &HFE, &HE0, 0))) : w.Write(count)
    End Sub
End Module
