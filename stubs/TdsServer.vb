' TdsServer: a stand-in for SQL Server, for the site's development and tests only.
' It speaks just enough of the TDS protocol for Mono's System.Data.SqlClient (prelogin, login, SQL batches,
' sp_executesql calls, attention) on 127.0.0.1 and hands every statement on to a SQLite database file
' through Mono.Data.Sqlite, one SQLite connection per client connection. No encryption, no authentication.
' Build: dotnet build stubs/TdsServer.vbproj -c Release    Run: mono stubs/bin/TdsServer.exe <port> <sqlite-file>

Module TdsServer
    Public DbFile As String

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: mono TdsServer.exe <port> <sqlite-file>")
            Environment.Exit(2)
        End If
        DbFile = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("TdsServer: listening on 127.0.0.1:" & args(0) & ", SQLite file " & DbFile)
        Dim spid As Integer = 50
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            spid = If(spid >= 30000, 51, spid + 1)
            Dim session As New TdsSession(client, spid)
            Dim t As New Thread(AddressOf session.Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Sub
End Module

' One client connection: reads TDS messages, runs them on its own SQLite connection, writes the replies.
Class TdsSession
    Const PacketSize As Integer = 4096
    Const KInt4 As Integer = 1, KInt8 As Integer = 2, KBit As Integer = 3, KFloat As Integer = 4
    Const KDate As Integer = 5, KBin As Integer = 6, KText As Integer = 7
    Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Shared ReadOnly DateFormats As String() = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm",
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"}
    Shared ReadOnly Day0 As New DateTime(1900, 1, 1)

    Private client As TcpClient
    Private net As NetworkStream
    Private spid As Integer
    Private packetId As Integer = 1
    Private db As SqliteConnection

    Sub New(c As TcpClient, id As Integer)
        client = c
        spid = id
    End Sub

    Sub Run()
        Try
            net = client.GetStream()
            db = New SqliteConnection("Data Source=" & DbFile & ";Version=3")
            db.Open()
            Using cmd As New SqliteCommand("PRAGMA busy_timeout = 10000", db)
                cmd.ExecuteNonQuery()
            End Using
            Do
                Dim type As Integer
                Dim msg As Byte() = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    ' The client's PRELOGIN options are not read; the same fixed reply is sent
                    ' every time.
                    Case &H12 : Send(PreloginReply())
                    Case &H10 : Send(LoginReply(msg))
                    Case &H1
                        Dim skip As Integer = BitConverter.ToInt32(msg, 0) ' ALL_HEADERS
                        Send(Execute(Encoding.Unicode.GetString(msg, skip, msg.Length - skip), Nothing))
                    Case &H3 : Send(RunRpc(msg))
                    Case &H6 : Send(Tokens(Sub(w) WriteDone(w, &H20, 0, 0))) ' attention (statements run to the end)
                    Case Else : Send(ErrorReply("TdsServer: unsupported request type " & type))
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine("TdsServer: connection " & spid & ": " & ex.ToString())
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    ' ---- packets ----

    Function ReadMessage(ByRef type As Integer) As Byte()
        Dim ms As New MemoryStream()
        Dim h(7) As Byte
        Do
            If Not ReadExact(h, 8) Then Return Nothing
            type = h(0)
            Dim body(((CInt(h(2)) << 8) Or h(3)) - 9) As Byte
            If Not ReadExact(body, body.Length) Then Return Nothing
            ms.Write(body, 0, body.Length)
        Loop Until (h(1) And 1) = 1
        Return ms.ToArray()
    End Function

    Function ReadExact(buf As Byte(), count As Integer) As Boolean
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = net.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends a tabular result (0x04), split into packets of at most PacketSize bytes.
    Sub Send(payload As Byte())
        Dim pos As Integer = 0
        Do
            Dim n As Integer = Math.Min(PacketSize - 8, payload.Length - pos)
            Dim last As Boolean = pos + n >= payload.Length
            Dim p(n + 7) As Byte
            p(0) = 4
            p(1) = If(last, 1, 0)
            p(2) = (n + 8) >> 8
            p(3) = (n + 8) And &HFF
            p(4) = spid >> 8
            p(5) = spid And &HFF
            p(6) = packetId
            Array.Copy(payload, pos, p, 8, n)
            net.Write(p, 0, p.Length)
            packetId = (packetId + 1) And &HFF
            pos += n
        Loop Until pos >= payload.Length
        net.Flush()
    End Sub

    Function Tokens(write As Action(Of BinaryWriter)) As Byte()
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        write(w)
        w.Flush()
        Return ms.ToArray()
    End Function

    ' ---- login ----

    Function PreloginReply() As Byte()
        ' options VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS; data from offset 26
        Return New Byte() {
            &H0, 0, 26, 0, 6, &H1, 0, 32, 0, 1, &H2, 0, 33, 0, 1, &H3, 0, 34, 0, 0, &H4, 0, 34, 0, 1, &HFF,
            &HF, &H0, &H7, &HD0, 0, 0, &H2, &H0, &H0}
    End Function

    Function LoginReply(msg As Byte()) As Byte()
        Dim database As String = "master"
        Try
            ' offset and character count of the database name in LOGIN7's fixed part
            Dim off As Integer = BitConverter.ToUInt16(msg, 68), cnt As Integer = BitConverter.ToUInt16(msg, 70)
            ' Any database name is accepted and echoed back, and every name maps to the one SQLite
            ' file; SQL Server refuses a database that does not exist.
            If cnt > 0 Then database = Encoding.Unicode.GetString(msg, off, cnt * 2)
        Catch
        End Try
        Return Tokens(Sub(w)
                          w.Write(CByte(&HE3)) ' ENVCHANGE database
                          w.Write(CUShort(1 + 1 + database.Length * 2 + 1 + 12))
                          w.Write(CByte(1))
                          WriteBVarchar(w, database)
                          WriteBVarchar(w, "master")
                          w.Write(CByte(&HE3)) ' ENVCHANGE collation
                          w.Write(CUShort(8))
                          w.Write(CByte(7))
                          w.Write(CByte(5))
                          w.Write(Collation)
                          w.Write(CByte(0))
                          Dim prog As String = "TdsServer"
                          w.Write(CByte(&HAD)) ' LOGINACK
                          w.Write(CUShort(1 + 4 + 1 + prog.Length * 2 + 4))
                          w.Write(New Byte() {1, &H74, 0, 0, 4})
                          WriteBVarchar(w, prog)
                          w.Write(New Byte() {15, 0, 7, &HD0})
                          w.Write(CByte(&HE3)) ' ENVCHANGE packet size
                          w.Write(CUShort(1 + 1 + 8 + 1 + 8))
                          w.Write(CByte(4))
                          ' The packet size reported is always PacketSize, whatever size the
                          ' client asked for in LOGIN7, whereas SQL Server uses the size the
                          ' client requests.
                          WriteBVarchar(w, CStr(PacketSize))
                          WriteBVarchar(w, CStr(PacketSize))
                          WriteDone(w, 0, 0, 0)
                      End Sub)
    End Function

    ' ---- RPC: sp_executesql ----

    Function RunRpc(msg As Byte()) As Byte()
        Dim sql As String = Nothing
        Dim pars As New List(Of KeyValuePair(Of String, Object))
        Try
            Dim r As New BinaryReader(New MemoryStream(msg))
            r.BaseStream.Position = BitConverter.ToInt32(msg, 0) ' skip ALL_HEADERS
            Dim nameLen As Integer = r.ReadUInt16()
            Dim proc As String
            If nameLen = &HFFFF Then
                Dim id As Integer = r.ReadUInt16()
                proc = If(id = 10, "sp_executesql", "procedure id " & id)
            Else
                proc = Encoding.Unicode.GetString(r.ReadBytes(nameLen * 2))
            End If
            If Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("TdsServer: only sp_executesql is supported, not " & proc)
            End If
            r.ReadUInt16() ' option flags
            Dim n As Integer = 0
            While r.BaseStream.Position < msg.Length
                Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                r.ReadByte() ' status flags
                Dim value As Object = ReadParamValue(r)
                ' The second sp_executesql parameter, the declaration list, is read and dropped,
                ' so parameters are bound by name with the types they were sent as and no declared
                ' type is applied, as SQL Server would do.
                If n = 0 Then
                    sql = CStr(value)
                ElseIf n >= 2 Then
                    pars.Add(New KeyValuePair(Of String, Object)(name, value))
                End If
                n += 1
            End While
        Catch ex As Exception
            Return ErrorReply(ex.Message)
        End Try
        If sql Is Nothing Then Return ErrorReply("TdsServer: sp_executesql without a statement")
        Return Execute(sql, pars)
    End Function

    ' Reads TYPE_INFO and value of one RPC parameter; returns what SQLite is to bind.
    Function ReadParamValue(r As BinaryReader) As Object
        Dim t As Integer = r.ReadByte()
        Select Case t
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                r.ReadByte()
                Dim len As Integer = r.ReadByte()
                If len = 0 Then Return DBNull.Value
                Dim b As Byte() = r.ReadBytes(len)
                Select Case t
                    Case &H26
                        If len = 1 Then Return CLng(b(0))
                        If len = 2 Then Return CLng(BitConverter.ToInt16(b, 0))
                        If len = 4 Then Return CLng(BitConverter.ToInt32(b, 0))
                        Return BitConverter.ToInt64(b, 0)
                    Case &H68
                        Return If(b(0) <> 0, 1L, 0L)
                    Case &H6D
                        If len = 4 Then Return CDbl(BitConverter.ToSingle(b, 0))
                        Return BitConverter.ToDouble(b, 0)
                    Case Else
                        Dim d As DateTime
                        If len = 4 Then
                            d = Day0.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Else
                            d = Day0.AddDays(BitConverter.ToInt32(b, 0)).AddTicks(
                                CLng(BitConverter.ToUInt32(b, 4)) * TimeSpan.TicksPerSecond \ 300)
                        End If
                        ' Dates are bound to SQLite as text with whole seconds, dropping the
                        ' fractions of a second that a SQL Server datetime keeps.
                        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.ReadByte()
                r.ReadByte()
                Dim scale As Byte = r.ReadByte()
                Dim len As Integer = r.ReadByte()
                If len = 0 Then Return DBNull.Value
                Dim sign As Byte = r.ReadByte()
                Dim m(15) As Byte
                Dim mag As Byte() = r.ReadBytes(len - 1)
                Array.Copy(mag, m, Math.Min(mag.Length, 16))
                ' Decimals are bound as Double, so values with more than about 15 significant
                ' digits lose precision, unlike SQL Server's exact decimal.
                Return CDbl(New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4),
                                        BitConverter.ToInt32(m, 8), sign = 0, scale))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim maxLen As Integer = r.ReadUInt16()
                If t <> &HA5 AndAlso t <> &HAD Then r.ReadBytes(5) ' collation
                Dim b As Byte()
                If maxLen = &HFFFF Then
                    b = ReadPlp(r)
                Else
                    Dim len As Integer = r.ReadUInt16()
                    b = If(len = &HFFFF, Nothing, r.ReadBytes(len))
                End If
                Return Decode(t, b)
            Case &H63, &H23, &H22 ' NTEXT, TEXT, IMAGE
                r.ReadInt32()
                If t <> &H22 Then r.ReadBytes(5)
                Dim len As Integer = r.ReadInt32()
                Return Decode(t, If(len = -1, Nothing, r.ReadBytes(len)))
        End Select
        Throw New NotSupportedException("TdsServer: unsupported parameter type 0x" & t.ToString("X2"))
    End Function

    Function Decode(t As Integer, b As Byte()) As Object
        If b Is Nothing Then Return DBNull.Value
        If t = &HE7 OrElse t = &HEF OrElse t = &H63 Then Return Encoding.Unicode.GetString(b)
        ' Non-Unicode text is decoded with one fixed code page, ignoring the collation bytes the
        ' client sent; SQL Server uses the collation's code page.
        If t = &HA7 OrElse t = &HAF OrElse t = &H23 Then Return Encoding.GetEncoding(28591).GetString(b)
        Return b
    End Function

    Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n As Integer = r.ReadInt32()
            If n = 0 Then Exit Do
            ms.Write(r.ReadBytes(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function

    ' ---- running statements ----

    Function Execute(sql As String, pars As List(Of KeyValuePair(Of String, Object))) As Byte()
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        Dim pending As Long() = Nothing ' DONE not yet written: status, current command, count
        Try
            Dim changesBefore As Long = TotalChanges()
            Using cmd As New SqliteCommand(sql, db)
                If pars IsNot Nothing Then
                    For Each p In pars
                        cmd.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                End If
                Using rd As SqliteDataReader = cmd.ExecuteReader()
                    Do
                        If rd.FieldCount > 0 Then
                            If pending IsNot Nothing Then WriteDone(w, pending(0) Or 1, pending(1), pending(2))
                            pending = New Long() {&H10, &HC1, WriteResult(w, rd)}
                        End If
                    Loop While rd.NextResult()
                End Using
            End Using
            ' A batch with no result set sends a single DONE counting every row SQLite changed in
            ' the whole batch, whereas SQL Server sends a DONE for each statement.
            If pending Is Nothing Then pending = New Long() {&H10, 0, TotalChanges() - changesBefore}
            WriteDone(w, pending(0), pending(1), pending(2))
        Catch ex As Exception
            If pending IsNot Nothing Then WriteDone(w, pending(0) Or 1, pending(1), pending(2))
            Dim message As String = ex.Message
            ' Mono.Data.Sqlite puts a stock line ("SQLite error") before SQLite's own message: drop it
            If TypeOf ex Is SqliteException AndAlso message.Contains(vbLf) Then
                message = message.Substring(message.IndexOf(vbLf) + 1)
            End If
            WriteError(w, message)
            WriteDone(w, 2, 0, 0)
        End Try
        w.Flush()
        Return ms.ToArray()
    End Function

    ' Rows changed by this connection so far (rows affected = difference, 0 for statements such as CREATE).
    Function TotalChanges() As Long
        Using cmd As New SqliteCommand("SELECT total_changes()", db)
            Return CLng(cmd.ExecuteScalar())
        End Using
    End Function

    ' Writes COLMETADATA and the ROWs of the reader's current result; returns the row count.
    Function WriteResult(w As BinaryWriter, rd As SqliteDataReader) As Long
        Dim n As Integer = rd.FieldCount
        Dim declared(n - 1) As String
        For i As Integer = 0 To n - 1
            Try
                declared(i) = rd.GetDataTypeName(i)
            Catch
            End Try
        Next
        Dim rows As New List(Of Object())
        While rd.Read()
            Dim row(n - 1) As Object
            For i As Integer = 0 To n - 1
                Try
                    row(i) = rd.GetValue(i)
                Catch
                    row(i) = rd.GetString(i)
                End Try
            Next
            rows.Add(row)
        End While
        Dim kinds(n - 1) As Integer
        w.Write(CByte(&H81))
        w.Write(CUShort(n))
        For i As Integer = 0 To n - 1
            kinds(i) = ColumnKind(declared(i), rows, i)
            w.Write(0I) ' user type
            w.Write(CUShort(1)) ' nullable
            ' Column types come from SQLite's declared type or from the values themselves, so a
            ' SQL Server money or nvarchar(50) column may come back as another TDS type; every
            ' column is marked nullable, and text is sent as nvarchar(max).
            Select Case kinds(i)
                Case KInt4 : w.Write(New Byte() {&H26, 4})
                Case KInt8 : w.Write(New Byte() {&H26, 8})
                Case KBit : w.Write(New Byte() {&H68, 1})
                Case KFloat : w.Write(New Byte() {&H6D, 8})
                Case KDate : w.Write(New Byte() {&H6F, 8})
                Case KBin : w.Write(New Byte() {&HA5, &HFF, &HFF})
                Case Else
                    w.Write(New Byte() {&HE7, &HFF, &HFF})
                    w.Write(Collation)
            End Select
            WriteBVarchar(w, rd.GetName(i))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i As Integer = 0 To n - 1
                WriteValue(w, kinds(i), row(i))
            Next
        Next
        Return rows.Count
    End Function

    ' The declared type decides, else the first value that is not NULL; values that do not fit make it text.
    Function ColumnKind(declared As String, rows As List(Of Object()), i As Integer) As Integer
        Dim t As String = If(declared, "").ToUpperInvariant()
        Dim k As Integer = KText
        If t.Contains("BIGINT") Then
            k = KInt8
        ElseIf t.Contains("INT") Then
            k = KInt4
        ElseIf t.StartsWith("BIT") OrElse t.StartsWith("BOOL") Then
            k = KBit
        ElseIf t.Contains("REAL") OrElse t.Contains("FLOA") OrElse t.Contains("DOUB") Then
            k = KFloat
        ElseIf t.StartsWith("DATE") OrElse t.Contains("DATETIME") Then
            k = KDate
        ElseIf t.Contains("BLOB") OrElse t.Contains("IMAGE") OrElse t.Contains("BINARY") Then
            k = KBin
        ElseIf t = "" Then
            For Each row In rows
                Dim v As Object = row(i)
                If v Is DBNull.Value Then Continue For
                If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                    k = KInt8
                ElseIf TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then
                    k = KFloat
                ElseIf TypeOf v Is Byte() Then
                    k = KBin
                End If
                Exit For
            Next
        End If
        For Each row In rows
            If row(i) Is DBNull.Value Then Continue For
            Try
                Dim c As Object = Conv(k, row(i))
                If k = KInt4 AndAlso (c > Integer.MaxValue OrElse c < Integer.MinValue) Then k = KInt8
            Catch
                Return KText
            End Try
        Next
        Return k
    End Function

    Function Conv(k As Integer, v As Object) As Object
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim s As String = TryCast(v, String)
        Select Case k
            Case KText
                If s IsNot Nothing Then Return s
                If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(v)
                If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", inv)
                If TypeOf v Is Double Then Return CDbl(v).ToString("R", inv)
                Return Convert.ToString(v, inv)
            Case KDate
                If TypeOf v Is DateTime Then Return v
                If s IsNot Nothing Then Return DateTime.ParseExact(s, DateFormats, inv, DateTimeStyles.None)
            Case KBin
                If TypeOf v Is Byte() Then Return v
            Case Else
                If TypeOf v Is Byte() OrElse TypeOf v Is DateTime Then Exit Select
                Dim d As Double = If(s IsNot Nothing, Double.Parse(s, NumberStyles.Float, inv), Convert.ToDouble(v))
                If k = KFloat Then Return d
                If k = KBit Then Return d <> 0
                If d <> Math.Floor(d) Then Exit Select
                Return If(s IsNot Nothing, Long.Parse(s, NumberStyles.Integer, inv), Convert.ToInt64(v))
        End Select
        Throw New InvalidCastException()
    End Function

    Sub WriteValue(w As BinaryWriter, k As Integer, v As Object)
        If v Is Nothing OrElse v Is DBNull.Value Then
            If k = KBin OrElse k = KText Then w.Write(&HFFFFFFFFFFFFFFFFUL) Else w.Write(CByte(0))
            Return
        End If
        v = Conv(k, v)
        Select Case k
            Case KInt4
                w.Write(CByte(4))
                w.Write(CInt(v))
            Case KInt8
                w.Write(CByte(8))
                w.Write(CLng(v))
            Case KBit
                w.Write(CByte(1))
                w.Write(CByte(If(CBool(v), 1, 0)))
            Case KFloat
                w.Write(CByte(8))
                w.Write(CDbl(v))
            Case KDate
                Dim d As DateTime = CDate(v)
                Dim days As Integer = (d.Date - Day0).Days
                Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 300L * 86400 Then
                    days += 1
                    ticks = 0
                End If
                w.Write(CByte(8))
                w.Write(days)
                w.Write(CUInt(ticks))
            Case Else ' PLP: total length, one chunk, terminator
                Dim b As Byte() = If(k = KBin, CType(v, Byte()), Encoding.Unicode.GetBytes(CStr(v)))
                w.Write(CULng(b.Length))
                If b.Length > 0 Then
                    w.Write(b.Length)
                    w.Write(b)
                End If
                w.Write(0I)
        End Select
    End Sub

    ' ---- tokens ----

    Sub WriteBVarchar(w As BinaryWriter, s As String)
        If s Is Nothing Then s = ""
        If s.Length > 255 Then s = s.Substring(0, 255)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub WriteDone(w As BinaryWriter, status As Long, command As Long, count As Long)
        w.Write(CByte(&HFD))
        w.Write(CUShort(status))
        w.Write(CUShort(command))
        w.Write(count)
    End Sub

    Sub WriteError(w As BinaryWriter, message As String)
        Dim server As String = "TdsServer"
        If message Is Nothing Then message = "error"
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        w.Write(50000I) ' number
        w.Write(CByte(1)) ' state
        w.Write(CByte(16)) ' class
        w.Write(CUShort(message.Length))
        w.Write(Encoding.Unicode.GetBytes(message))
        WriteBVarchar(w, server)
        WriteBVarchar(w, "")
        w.Write(1I) ' line number
    End Sub

    Function ErrorReply(message As String) As Byte()
        Return Tokens(Sub(w)
                          WriteError(w, message)
                          WriteDone(w, 2, 0, 0)
                      End Sub)
    End Function
End Class
