' SQL Server stand-in, not SQL Server: a small TDS server on 127.0.0.1 that hands every statement to
' SQLite through Mono.Data.Sqlite. Each database is the file FOLDER/<Database>.db; there is one login.
' Start: mono SqlServerStandIn.exe FOLDER USER PASSWORD [PORT, 1433 if left out]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

''' <summary>
''' Main accepts loopback connections and gives each one its own thread running Serve. Serve joins
''' packets into a message, answers according to the message type and sends the reply back through
''' Send. A LOGIN7 message checks the single login and opens that session's SQLite file, which every
''' later SQL batch in the session runs against; the connection closes when the client disconnects
''' or a read fails. Statements run in SQLite as written, apart from the delete-join rewrite, so
''' T-SQL that SQLite lacks fails here, unlike on SQL Server.
''' </summary>
Public Module SqlServerStandIn

    Dim Folder As String
    Dim UserId As String
    Dim Password As String

    Public Sub Main(ByVal args As String())
        Folder = args(0)
        UserId = args(1)
        Password = args(2)
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 3, CInt(args(3)), 1433))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            'Each connection on its own thread
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        Dim input As New BinaryReader(stream)
        Dim db As SqliteConnection = Nothing
        Try
            Do
                'Read one message: packets up to the one whose status has END OF MESSAGE
                Dim message As New MemoryStream
                Dim header As Byte()
                Do
                    header = input.ReadBytes(8)
                    If header.Length < 8 Then Exit Try
                    Dim body As Byte() = input.ReadBytes(header(2) * 256 + header(3) - 8)
                    message.Write(body, 0, body.Length)
                Loop Until (header(1) And 1) = 1
                Dim data As Byte() = message.ToArray()
                Dim reply As New BinaryWriter(New MemoryStream)
                ' A message of any other type, such as an RPC request or an attention, gets an
                ' empty reply here, where SQL Server would act on it.
                Select Case header(0)
                    Case &H12
                        'PRELOGIN: ENCRYPTION (option 1, at offset 6, 1 byte) = NOT_SUP
                        reply.Write(New Byte() {1, 0, 6, 0, 1, &HFF, 2})
                    Case &H10
                        db = Login(data, reply)
                    Case &H1
                        Run(db, data, reply)
                End Select
                Send(stream, CType(reply.BaseStream, MemoryStream).ToArray())
            Loop
        Catch ex As IOException
        Finally
            If db IsNot Nothing Then db.Close()
            client.Close()
        End Try
    End Sub

    Private Function Login(ByVal data As Byte(), ByVal reply As BinaryWriter) As SqliteConnection
        Dim user As String = LoginField(data, 40, False)
        Dim database As String = LoginField(data, 68, False)
        Dim file As String = Path.Combine(Folder, database & ".db")
        If user <> UserId OrElse LoginField(data, 44, True) <> Password Then
            Fail(reply, 18456, "Login failed for user '" & user & "'.")
        ElseIf Not System.IO.File.Exists(file) Then
            Fail(reply, 4060, "Cannot open database """ & database & """ requested by the login. The login failed.")
        Else
            'ENVCHANGE (database), LOGINACK (TDS 7.4), DONE
            reply.Write(CByte(&HE3))
            reply.Write(CShort(3 + 2 * database.Length))
            reply.Write(CByte(1))
            WriteBVarChar(reply, database)
            reply.Write(CByte(0))
            reply.Write(CByte(&HAD))
            reply.Write(CShort(10 + 2 * "SqlServerStandIn".Length))
            reply.Write(New Byte() {1, &H74, 0, 0, 4})
            WriteBVarChar(reply, "SqlServerStandIn")
            reply.Write(New Byte() {1, 0, 0, 0})
            WriteDone(reply, 0, 0)
            Dim db As New SqliteConnection("Data Source=" & file)
            db.Open()
            Return db
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads a LOGIN7 string from the offset/length pair at the given byte. Password bytes are XORed
    ''' with 0xA5 and their two nibbles swapped back.
    ''' </summary>
    Private Function LoginField(ByVal data As Byte(), ByVal at As Integer, ByVal scrambled As Boolean) As String
        Dim start As Integer = BitConverter.ToUInt16(data, at)
        Dim bytes(BitConverter.ToUInt16(data, at + 2) * 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            Dim b As Integer = data(start + i)
            If scrambled Then
                b = b Xor &HA5
                b = ((b << 4) Or (b >> 4)) And &HFF
            End If
            bytes(i) = b
        Next
        Return Encoding.Unicode.GetString(bytes)
    End Function

    Private Sub Run(ByVal db As SqliteConnection, ByVal data As Byte(), ByVal reply As BinaryWriter)
        'Skip ALL_HEADERS, whose first 4 bytes hold its whole length
        Dim skip As Integer = BitConverter.ToInt32(data, 0)
        Dim sql As String = RewriteDeleteJoin(Encoding.Unicode.GetString(data, skip, data.Length - skip))
        Try
            Using reader As SqliteDataReader = New SqliteCommand(sql, db).ExecuteReader()
                If reader.FieldCount = 0 Then
                    WriteDone(reply, &H10, reader.RecordsAffected)
                    Exit Sub
                End If
                'COLMETADATA: the TDS type of each column follows the reader's .NET type
                Dim types(reader.FieldCount - 1) As TypeCode
                reply.Write(CByte(&H81))
                reply.Write(CShort(reader.FieldCount))
                For i As Integer = 0 To reader.FieldCount - 1
                    types(i) = Type.GetTypeCode(reader.GetFieldType(i))
                    reply.Write(0)
                    reply.Write(CShort(1))
                    Select Case types(i)
                        Case TypeCode.Boolean
                            reply.Write(New Byte() {&H68, 1})
                        Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32
                            reply.Write(New Byte() {&H26, 4})
                        Case TypeCode.Int64
                            reply.Write(New Byte() {&H26, 8})
                        Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                            reply.Write(New Byte() {&H6D, 8})
                        Case TypeCode.DateTime
                            reply.Write(New Byte() {&H6F, 8})
                        Case Else
                            types(i) = TypeCode.String
                            reply.Write(CByte(&HE7))
                            reply.Write(CShort(8000))
                            reply.Write(New Byte() {9, 4, &HD0, 0, &H34})
                    End Select
                    WriteBVarChar(reply, reader.GetName(i))
                Next
                Dim count As Integer = 0
                While reader.Read()
                    reply.Write(CByte(&HD1))
                    For i As Integer = 0 To reader.FieldCount - 1
                        WriteValue(reply, types(i), reader.GetValue(i))
                    Next
                    count = count + 1
                End While
                WriteDone(reply, &H10, count)
            End Using
        Catch ex As Exception
            reply.BaseStream.SetLength(0)
            ' Every failure goes out as error 50000 with SQLite's message, and any rows already
            ' written are dropped, instead of SQL Server's own error numbers and text.
            Fail(reply, 50000, ex.Message)
        End Try
    End Sub

    Private Sub WriteValue(ByVal reply As BinaryWriter, ByVal type As TypeCode, ByVal value As Object)
        If IsDBNull(value) Then
            If type = TypeCode.String Then
                reply.Write(CShort(-1))
            Else
                reply.Write(CByte(0))
            End If
            Exit Sub
        End If
        Select Case type
            Case TypeCode.Boolean
                reply.Write(CByte(1))
                reply.Write(CBool(value))
            Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32
                reply.Write(CByte(4))
                reply.Write(CInt(value))
            Case TypeCode.Int64
                reply.Write(CByte(8))
                reply.Write(CLng(value))
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                reply.Write(CByte(8))
                reply.Write(CDbl(value))
            Case TypeCode.DateTime
                'Days since 1900-01-01, then the time of day in 1/300 seconds
                Dim stamp As Date = CDate(value)
                reply.Write(CByte(8))
                reply.Write(CInt((stamp.Date - New Date(1900, 1, 1)).TotalDays))
                reply.Write(CInt(stamp.TimeOfDay.TotalMilliseconds * 3 / 10))
            Case Else
                Dim text As Byte() = Encoding.Unicode.GetBytes(value.ToString)
                reply.Write(CShort(text.Length))
                reply.Write(text)
        End Select
    End Sub

    ''' <summary>
    ''' ERROR, then DONE with DONE_ERROR, so that SqlClient raises SqlException.
    ''' </summary>
    Private Sub Fail(ByVal reply As BinaryWriter, ByVal number As Integer, ByVal message As String)
        reply.Write(CByte(&HAA))
        reply.Write(CShort(14 + 2 * message.Length))
        reply.Write(number)
        reply.Write(New Byte() {1, 16})
        reply.Write(CShort(message.Length))
        reply.Write(Encoding.Unicode.GetBytes(message))
        reply.Write(New Byte() {0, 0})
        reply.Write(0)
        WriteDone(reply, 2, 0)
    End Sub

    Private Sub WriteDone(ByVal reply As BinaryWriter, ByVal status As Short, ByVal count As Long)
        reply.Write(CByte(&HFD))
        reply.Write(status)
        reply.Write(CShort(0))
        reply.Write(count)
    End Sub

    Private Sub WriteBVarChar(ByVal reply As BinaryWriter, ByVal text As String)
        reply.Write(CByte(text.Length))
        reply.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ''' <summary>
    ''' Sends a reply as tabular result packets of at most 4096 bytes, the last one marked END OF
    ''' MESSAGE.
    ''' </summary>
    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Integer = If(offset + size = data.Length, 1, 0)
            stream.Write(New Byte() {4, last, (size + 8) \ 256, (size + 8) Mod 256, 0, 0, 1, 0}, 0, 8)
            stream.Write(data, offset, size)
            offset = offset + size
        Loop Until offset = data.Length
    End Sub
End Module
