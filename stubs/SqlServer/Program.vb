' Stand-in for SQL Server Express (instance SQLEXPRESS), for running and testing LanveVik where no
' SQL Server can be had. It loads the .sql files named on its command line into an in-memory SQLite
' database (Microsoft.Data.Sqlite does the SQL work), answers the SQL Browser on UDP 1434 and speaks
' the part of TDS that Microsoft.Data.SqlClient 5.1.6 needs (shared/TDS-NOTES.md): PRELOGIN, TLS,
' LOGIN7 and SQL batches, after the few T-SQL rewrites and functions that the program's SQL uses.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program
    ReadOnly db As New SqliteConnection("Data Source=:memory:")
    ' PRELOGIN answer: VERSION, ENCRYPTION on (TLS), INSTOPT, THREADID (empty), MARS off.
    ReadOnly Prelogin As Byte() = {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                                   &H10, 0, 3, &HE8, 0, 0, 1, 0, 0}
    Dim cert As X509Certificate2
    Dim port As Integer

    Sub Main(args As String())
        db.Open()
        ' The program converts only to datetime: a date that converts becomes ISO text, else NULL.
        db.CreateFunction("TRY_CONVERT", Function(type As String, value As Object) As Object
                                             ' Date text is parsed with the invariant culture and
                                             ' the type argument is ignored, whereas SQL Server
                                             ' converts to the type it is given and reads
                                             ' ambiguous date text by the session's date format.
                                             Dim d As DateTime
                                             If DateTime.TryParse(Convert.ToString(value), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d.ToString("yyyy-MM-dd HH:mm:ss")
                                             Return DBNull.Value
                                         End Function)
        db.CreateFunction("FORMAT", Function(value As String, format As String, culture As String) As Object
                                        If value Is Nothing Then Return DBNull.Value
                                        Return DateTime.Parse(value, CultureInfo.InvariantCulture).ToString(format, New CultureInfo(culture))
                                    End Function)
        For Each file In args
            Using cmd As New SqliteCommand(ToSqlite(IO.File.ReadAllText(file)), db)
                cmd.ExecuteNonQuery()
            End Using
        Next
        cert = New CertificateRequest("CN=localhost", RSA.Create(2048), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1).CreateSelfSigned(DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(1))
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Call New Thread(AddressOf Browse) With {.IsBackground = True}.Start()
        Console.WriteLine($"SQLEXPRESS: TDS on 127.0.0.1:{port}, SQL Browser on UDP 1434")
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    ' SQL Browser: answers the list request (02) and the lookup of SQLEXPRESS (04 + name + 00).
    Sub Browse()
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Any, 1434))
            Do
                Dim from As IPEndPoint = Nothing
                Dim request = udp.Receive(from)
                If request(0) = 2 OrElse (request(0) = 4 AndAlso Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0)).Equals("SQLEXPRESS", StringComparison.OrdinalIgnoreCase)) Then
                    Dim text = Encoding.ASCII.GetBytes($"ServerName;localhost;InstanceName;SQLEXPRESS;IsClustered;No;Version;16.0.1000.6;tcp;{port};;")
                    Dim answer = New Byte() {5}.Concat(BitConverter.GetBytes(CShort(text.Length))).Concat(text).ToArray()
                    udp.Send(answer, answer.Length, from)
                End If
            Loop
        End Using
    End Sub

    Sub Serve(client As TcpClient)
        Try
            Using client
                Dim type As Byte
                ReadMessage(client.GetStream(), type)
                Send(client.GetStream(), Prelogin)
                Dim wrap As New TdsTlsStream(client.GetStream())
                Dim tls As New SslStream(wrap)
                tls.AuthenticateAsServer(cert)
                wrap.Passthrough = True
                ' The LOGIN7 message is read but its contents are never checked, so any login
                ' succeeds, whereas SQL Server checks the credentials and refuses a bad login with
                ' an error.
                ReadMessage(tls, type)
                Dim m As New MemoryStream, w As New BinaryWriter(m)
                Dim name = Encoding.Unicode.GetBytes("SQLEXPRESS")
                w.Write(CByte(&HAD)) : w.Write(CShort(10 + name.Length)) : w.Write(New Byte() {1, &H74, 0, 0, 4, name.Length \ 2})
                w.Write(name) : w.Write(New Byte() {&H10, 0, 3, &HE8})
                Done(w, 0, 0, 0)
                Send(tls, m.ToArray())
                Do
                    Dim payload = ReadMessage(tls, type)
                    ' Only SQL batches are run; a message of any other type, such as an RPC call,
                    ' gets a bare DONE with no result, whereas SQL Server would execute it.
                    If type = 1 Then
                        Send(tls, Batch(payload))
                    Else
                        m.SetLength(0)
                        Done(w, 0, 0, 0)
                        Send(tls, m.ToArray())
                    End If
                Loop
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is Authentication.AuthenticationException
            ' The client has closed the connection.
        End Try
    End Sub

    Function ReadMessage(s As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            s.ReadExactly(header, 0, 8)
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            s.ReadExactly(body, 0, body.Length)
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ' Sends a reply (type 04), split over packets of at most 4096 bytes.
    Sub Send(s As Stream, payload As Byte())
        Dim offset = 0, id = 1
        Do
            Dim size = Math.Min(4088, payload.Length - offset)
            Dim packet(size + 7) As Byte
            packet(0) = 4 : packet(1) = If(offset + size = payload.Length, 1, 0)
            packet(2) = (size + 8) >> 8 : packet(3) = (size + 8) And 255 : packet(6) = id And 255
            Array.Copy(payload, offset, packet, 8, size)
            s.Write(packet, 0, packet.Length)
            offset += size : id += 1
        Loop Until offset = payload.Length
        s.Flush()
    End Sub

    Sub Done(w As BinaryWriter, status As Short, command As Short, count As Long)
        w.Write(CByte(&HFD)) : w.Write(status) : w.Write(command) : w.Write(count)
    End Sub

    Function Batch(payload As Byte()) As Byte()
        Dim headers = BitConverter.ToInt32(payload, 0)
        Dim sql = Encoding.Unicode.GetString(payload, headers, payload.Length - headers)
        Dim m As New MemoryStream, w As New BinaryWriter(m)
        Try
            SyncLock db
                Using cmd As New SqliteCommand(ToSqlite(sql), db), r = cmd.ExecuteReader()
                    Do
                        If r.FieldCount > 0 Then Result(w, r)
                    Loop While r.NextResult()
                End Using
            End SyncLock
            Done(w, 0, 0, 0)
        Catch ex As SqliteException
            m.SetLength(0)
            Dim text = Encoding.Unicode.GetBytes(ex.Message)
            ' Every SQLite failure goes out with one fixed error number, state and severity and
            ' with SQLite's own message, whereas SQL Server errors each carry their own number and
            ' text.
            w.Write(CByte(&HAA)) : w.Write(CShort(14 + text.Length)) : w.Write(50000) : w.Write(New Byte() {1, 16})
            w.Write(CShort(text.Length \ 2)) : w.Write(text) : w.Write(New Byte() {0, 0}) : w.Write(1)
            Done(w, 2, 0, 0)
        End Try
        Return m.ToArray()
    End Function

    ' A result set: integer columns (all values Long or NULL) as BIGINT, the rest as NVARCHAR.
    Sub Result(w As BinaryWriter, r As SqliteDataReader)
        Dim rows As New List(Of Object())
        While r.Read()
            Dim row(r.FieldCount - 1) As Object
            r.GetValues(row)
            rows.Add(row)
        End While
        Dim number(r.FieldCount - 1) As Boolean
        w.Write(CByte(&H81)) : w.Write(CShort(r.FieldCount))
        For i = 0 To r.FieldCount - 1
            Dim column = i
            ' The type comes from the values alone, so a column that is empty or all NULL is sent
            ' as BIGINT; a query returning no rows types even a text column as BIGINT, whereas SQL
            ' Server sends the declared type.
            number(i) = rows.All(Function(row) TypeOf row(column) Is Long OrElse IsDBNull(row(column)))
            w.Write(0) : w.Write(CShort(1))
            w.Write(If(number(i), New Byte() {&H26, 8}, New Byte() {&HE7, &H40, &H1F, &H11, 4, &HD0, 0, 0}))
            w.Write(CByte(r.GetName(i).Length)) : w.Write(Encoding.Unicode.GetBytes(r.GetName(i)))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To row.Length - 1
                If number(i) Then
                    w.Write(CByte(If(IsDBNull(row(i)), 0, 8)))
                    If Not IsDBNull(row(i)) Then w.Write(CLng(row(i)))
                ElseIf IsDBNull(row(i)) Then
                    w.Write(CShort(-1))
                Else
                    Dim text = Encoding.Unicode.GetBytes(Convert.ToString(row(i), CultureInfo.InvariantCulture))
                    w.Write(CShort(text.Length)) : w.Write(text)
                End If
            Next
        Next
        Done(w, &H11, &HC1, rows.Count)
    End Sub

    ' T-SQL to SQLite, outside string literals: N'…' becomes '…', the type of TRY_CONVERT is quoted
    ' and a + next to a string literal becomes ||.
    Function ToSqlite(sql As String) As String
        Return Regex.Replace(sql, "(?<!\w)N?('(?:[^']|'')*')|(?<=TRY_CONVERT\(\s*)(\w+)(?=\s*,)|\+(?=\s*N?')|(?<='\s*)\+",
                             Function(m) If(m.Groups(1).Success, m.Groups(1).Value, If(m.Groups(2).Success, $"'{m.Value}'", "||")),
                             RegexOptions.IgnoreCase)
    End Function
End Module

' Carries the TLS handshake inside TDS packets (type 12), then passes bytes through untouched.
Class TdsTlsStream
    Inherits Stream
    ReadOnly inner As Stream
    Dim left As Integer
    Public Passthrough As Boolean

    Sub New(inner As Stream)
        Me.inner = inner
    End Sub

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        If Passthrough Then Return inner.Read(buffer, offset, count)
        If left = 0 Then
            Dim header(7) As Byte
            inner.ReadExactly(header, 0, 8)
            left = header(2) * 256 + header(3) - 8
        End If
        Dim n = inner.Read(buffer, offset, Math.Min(count, left))
        left -= n
        Return n
    End Function

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        If Not Passthrough Then inner.Write(New Byte() {&H12, 1, (count + 8) >> 8, (count + 8) And 255, 0, 0, 0, 0}, 0, 8)
        inner.Write(buffer, offset, count)
    End Sub

    Public Overrides Sub Flush()
        inner.Flush()
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean = True
    Public Overrides ReadOnly Property CanSeek As Boolean = False
    Public Overrides ReadOnly Property CanWrite As Boolean = True
    Public Overrides ReadOnly Property Length As Long
    Public Overrides Property Position As Long

    Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException()
    End Sub
End Class
