' SQL Server stand-in for vbADOdemo, not SQL Server: a small TDS 7.x server on 127.0.0.1:1433 that
' answers SELECT * FROM <table> WHERE <column>='<value>' from text files, read at each query:
' <data folder>/<database>/<table>.tsv, first line the column names, then one row a line, fields
' split by tabs. A column named "<name>:varbinary" holds the name of a file beside the table, sent
' as varbinary(max); the others are sent as nvarchar. Anything else is answered with an error.
' No login check and no encryption. Start: SqlServer.exe <data folder>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Module SqlServer
    Private dataDir As String
    Private ReadOnly rxSelect As New Regex("^\s*SELECT\s+\*\s+FROM\s+(\w+)\s+WHERE\s+(\w+)\s*=\s*'((?:[^']|'')*)'\s*;?\s*$", RegexOptions.IgnoreCase)

    Sub Main(args() As String)
        dataDir = args(0)
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:1433, data in " & dataDir)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ' One connection: PRELOGIN, LOGIN7, then SQL batches until the client goes.
    Private Sub Serve(client As TcpClient)
        Dim s = client.GetStream()
        Dim db = ""
        Try
            Do
                Dim type As Byte
                Dim msg = ReadMessage(s, type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Send(s, PreloginAnswer())
                    Case &H10
                        db = Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, 68), 2 * BitConverter.ToUInt16(msg, 70))
                        Send(s, LoginAnswer(db, msg))
                    Case &H1
                        Dim headers = BitConverter.ToInt32(msg, 0)
                        Send(s, BatchAnswer(db, Encoding.Unicode.GetString(msg, headers, msg.Length - headers)))
                    Case Else : Console.WriteLine("Packet type not handled: " & type)
                End Select
            Loop
        Catch ex As IOException
        Finally
            client.Close()
        End Try
    End Sub

    ' A message is one or more packets, each an 8-byte header (type, status with 1 on the last,
    ' big-endian length, spid, packet id, window) and its data. Returns Nothing at the end.
    Private Function ReadMessage(s As Stream, ByRef type As Byte) As Byte()
        Dim msg As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadAll(s, header) Then Return Nothing
            type = header(0)
            Dim data((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadAll(s, data) Then Return Nothing
            msg.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return msg.ToArray()
    End Function

    Private Function ReadAll(s As Stream, buffer() As Byte) As Boolean
        Dim done = 0
        While done < buffer.Length
            Dim n = s.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    ' Sends a reply (type 4) in packets of at most 4096 bytes, the size every client accepts.
    Private Sub Send(s As Stream, reply() As Byte)
        Dim id = 1
        Dim pos = 0
        Do
            Dim n = Math.Min(4088, reply.Length - pos)
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = If(pos + n = reply.Length, 1, 0)
            packet(2) = CByte((n + 8) >> 8)
            packet(3) = CByte((n + 8) And 255)
            packet(6) = CByte(id And 255)
            Array.Copy(reply, pos, packet, 8, n)
            s.Write(packet, 0, packet.Length)
            pos += n
            id += 1
        Loop While pos < reply.Length
    End Sub

    ' VERSION and ENCRYPTION = 2 (not supported), so the client sends everything in the clear.
    Private Function PreloginAnswer() As Byte()
        Return New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2}
    End Function

    Private Function LoginAnswer(db As String, login() As Byte) As Byte()
        Dim w As New BinaryWriter(New MemoryStream)
        Dim env As New BinaryWriter(New MemoryStream)
        env.Write(CByte(1))
        BVarchar(env, db)
        BVarchar(env, "")
        Token(w, &HE3, env)
        Dim ack As New BinaryWriter(New MemoryStream)
        ack.Write(CByte(1))
        ' The client's TDS version, sent back high byte first.
        ack.Write(New Byte() {login(7), login(6), login(5), login(4)})
        BVarchar(ack, "SQL Server stand-in")
        ack.Write(New Byte() {15, 0, 7, &HD0})
        Token(w, &HAD, ack)
        w.Write(Done(0, 0))
        Return CType(w.BaseStream, MemoryStream).ToArray()
    End Function

    Private Function BatchAnswer(db As String, sql As String) As Byte()
        Dim w As New BinaryWriter(New MemoryStream)
        Try
            Dim m = rxSelect.Match(sql)
            If Not m.Success Then Throw New InvalidOperationException("Statement not supported: " & sql)
            Dim table = Path.Combine(dataDir, db, m.Groups(1).Value & ".tsv")
            Dim lines = File.ReadAllLines(table)
            Dim columns = lines(0).Split(ControlChars.Tab)
            Dim binary = columns.Select(Function(c) c.EndsWith(":varbinary")).ToArray()
            Dim names = columns.Select(Function(c) c.Split(":"c)(0)).ToList()
            Dim key = names.IndexOf(m.Groups(2).Value)
            If key < 0 Then Throw New InvalidOperationException("Invalid column name '" & m.Groups(2).Value & "'.")
            Dim value = m.Groups(3).Value.Replace("''", "'")

            ' COLMETADATA: user type, flags (nullable), type info, name.
            w.Write(CByte(&H81))
            w.Write(CUShort(names.Count))
            For i = 0 To names.Count - 1
                w.Write(0UI)
                w.Write(CUShort(1))
                If binary(i) Then
                    w.Write(New Byte() {&HA5, &HFF, &HFF})
                Else
                    ' nvarchar(4000) with the collation Latin1_General_CI_AS.
                    w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
                End If
                BVarchar(w, names(i))
            Next
            Dim count = 0
            For Each line In lines.Skip(1)
                Dim fields = line.Split(ControlChars.Tab)
                If fields(key) <> value Then Continue For
                w.Write(CByte(&HD1))
                For i = 0 To names.Count - 1
                    If binary(i) Then
                        ' PLP: total length, one chunk, then a zero-length chunk.
                        Dim bytes = File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(table), fields(i)))
                        w.Write(CULng(bytes.Length))
                        If bytes.Length > 0 Then w.Write(bytes.Length) : w.Write(bytes)
                        w.Write(0)
                    Else
                        Dim bytes = Encoding.Unicode.GetBytes(fields(i))
                        w.Write(CUShort(bytes.Length))
                        w.Write(bytes)
                    End If
                Next
                count += 1
            Next
            w.Write(Done(&H10, count))
        Catch ex As Exception
            w.BaseStream.SetLength(0)
            Dim e As New BinaryWriter(New MemoryStream)
            e.Write(50000)
            e.Write(CByte(1))
            e.Write(CByte(16))
            e.Write(CUShort(ex.Message.Length))
            e.Write(Encoding.Unicode.GetBytes(ex.Message))
            BVarchar(e, "SQL Server stand-in")
            BVarchar(e, "")
            e.Write(1)
            Token(w, &HAA, e)
            w.Write(Done(2, 0))
        End Try
        Return CType(w.BaseStream, MemoryStream).ToArray()
    End Function

    ' DONE: status, current command (SELECT), row count.
    Private Function Done(status As UShort, count As Long) As Byte()
        Dim w As New BinaryWriter(New MemoryStream)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(&HC1))
        w.Write(count)
        Return CType(w.BaseStream, MemoryStream).ToArray()
    End Function

    Private Sub Token(w As BinaryWriter, type As Byte, body As BinaryWriter)
        Dim bytes = CType(body.BaseStream, MemoryStream).ToArray()
        w.Write(type)
        w.Write(CUShort(bytes.Length))
        w.Write(bytes)
    End Sub

    Private Sub BVarchar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub
End Module
