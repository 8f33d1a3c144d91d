' Stands in for Microsoft SQL Server as System.Data.SqlClient (Mono's, TDS 7.4 over TCP) reaches it
' from SysaLix.DataAccess: answers PRELOGIN (no encryption), LOGIN7 (any login) and SQL batches, runs
' each batch for real on SQLite (Mono.Data.Sqlite) and sends back the rows, the row count or SQLite's error.
' Start: mono SqlServer.exe PORT [DATABASE_FILE]  (listens on 127.0.0.1:PORT; default: one database in memory)
Imports Mono.Data.Sqlite

Module SqlServer
    Private Const PacketSize As Integer = 4096 ' TDS packets sent, header included
    Private db As SqliteConnection
    Private ReadOnly dbLock As New Object

    Sub Main(args As String())
        db = New SqliteConnection("Data Source=" & If(args.Length > 1, args(1), ":memory:"))
        db.Open()
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client))
            session.IsBackground = True
            session.Start()
        Loop
    End Sub

    ' One client connection: each request message gets one reply message, until the client closes.
    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message As Byte() = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Dim reply As New MemoryStream
                    Dim w As New BinaryWriter(reply)
                    Select Case type
                        Case &H12 ' PRELOGIN: VERSION 11.0.0.0, ENCRYPTION 2 (not supported)
                            w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7: any login is taken; LOGINACK (TDS 7.4), then DONE
                            Dim ack As New MemoryStream
                            Dim a As New BinaryWriter(ack)
                            a.Write(New Byte() {1, &H74, 0, 0, 4})
                            WriteBVarChar(a, "SQLite")
                            a.Write(New Byte() {11, 0, 0, 0})
                            w.Write(CByte(&HAD)) : w.Write(CUShort(ack.Length)) : w.Write(ack.ToArray())
                            WriteDone(w, 0, 0)
                        Case 1 ' SQL batch: ALL_HEADERS (its length first), then the text in UTF-16
                            Dim skip As Integer = BitConverter.ToInt32(message, 0)
                            RunBatch(Encoding.Unicode.GetString(message, skip, message.Length - skip), w)
                        Case Else
                            Exit Do
                    End Select
                    SendMessage(stream, reply.ToArray())
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' Runs the batch on SQLite: each result set goes back as COLMETADATA, ROWs and DONE with its row
    ' count; a last DONE carries the count of changed rows. A failure sends ERROR with SQLite's message.
    Private Sub RunBatch(sql As String, w As BinaryWriter)
        SyncLock dbLock
            Try
                Using command As New SqliteCommand(sql, db), reader As SqliteDataReader = command.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then WriteRows(reader, w)
                    Loop While reader.NextResult()
                    WriteDone(w, If(reader.RecordsAffected >= 0, &H10, 0), Math.Max(reader.RecordsAffected, 0))
                End Using
            Catch ex As Exception
                w.BaseStream.SetLength(0)
                Dim body As New MemoryStream
                Dim b As New BinaryWriter(body)
                b.Write(If(TypeOf ex Is SqliteException, CInt(DirectCast(ex, SqliteException).ErrorCode), 0))
                b.Write(New Byte() {1, 16}) ' state, class 16: a user error, SqlClient throws it
                b.Write(CUShort(ex.Message.Length)) : b.Write(Encoding.Unicode.GetBytes(ex.Message))
                WriteBVarChar(b, "SQLite") : WriteBVarChar(b, "") : b.Write(1)
                w.Write(CByte(&HAA)) : w.Write(CUShort(body.Length)) : w.Write(body.ToArray())
                WriteDone(w, 2, 0)
            End Try
        End SyncLock
    End Sub

    ' A column goes as integer (INTN 8), floating point (FLTN 8) or text (NVARCHAR(MAX)), by the
    ' widest of the values it holds; a column of only NULLs (or no rows) by its declared type.
    Private Sub WriteRows(reader As SqliteDataReader, w As BinaryWriter)
        Dim kinds(reader.FieldCount - 1) As Integer ' -1 none yet, 0 integer, 1 floating point, 2 text
        For i As Integer = 0 To kinds.Length - 1
            kinds(i) = -1
        Next
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(kinds.Length - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
            For i As Integer = 0 To kinds.Length - 1
                kinds(i) = Math.Max(kinds(i), KindOf(row(i).GetType()))
                ' a REAL column comes as Single; SQLite keeps a double
                If KindOf(row(i).GetType()) = 1 Then row(i) = reader.GetDouble(i)
            Next
        End While
        w.Write(CByte(&H81)) : w.Write(CUShort(kinds.Length))
        For i As Integer = 0 To kinds.Length - 1
            If kinds(i) < 0 Then kinds(i) = Math.Max(KindOf(reader.GetFieldType(i)), 0)
            w.Write(0) : w.Write(CUShort(1)) ' user type; flags: nullable
            Select Case kinds(i)
                Case 0 : w.Write(New Byte() {&H26, 8})
                Case 1 : w.Write(New Byte() {&H6D, 8})
                Case Else : w.Write(New Byte() {&HE7, &HFF, &HFF, 9, 4, &HD0, 0, &H34}) ' with a collation
            End Select
            WriteBVarChar(w, reader.GetName(i))
        Next
        For Each row As Object() In rows
            w.Write(CByte(&HD1))
            For i As Integer = 0 To kinds.Length - 1
                If kinds(i) = 2 Then ' PLP: total length, chunks (length, bytes), a zero length
                    If row(i) Is DBNull.Value Then
                        w.Write(ULong.MaxValue)
                    Else
                        Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(row(i), Globalization.CultureInfo.InvariantCulture))
                        w.Write(CLng(text.Length))
                        If text.Length > 0 Then w.Write(text.Length) : w.Write(text)
                        w.Write(0)
                    End If
                ElseIf row(i) Is DBNull.Value Then
                    w.Write(CByte(0))
                Else
                    w.Write(CByte(8))
                    If kinds(i) = 0 Then w.Write(Convert.ToInt64(row(i))) Else w.Write(Convert.ToDouble(row(i)))
                End If
            Next
        Next
        WriteDone(w, &H11, rows.Count) ' DONE_MORE, DONE_COUNT
    End Sub

    Private Function KindOf(t As Type) As Integer
        Select Case Type.GetTypeCode(t)
            Case TypeCode.DBNull : Return -1
            Case TypeCode.Boolean, TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64 : Return 0
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return 1
            Case Else : Return 2
        End Select
    End Function

    Private Sub WriteDone(w As BinaryWriter, status As Integer, count As Long)
        w.Write(CByte(&HFD)) : w.Write(CUShort(status)) : w.Write(CUShort(0)) : w.Write(count)
    End Sub

    Private Sub WriteBVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ' A message is one or more packets: 8-byte header (type, status with bit 1 on the last packet,
    ' big-endian length with the header, SPID, packet number, window), then the data.
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(stream, header) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(stream, body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Private Function ReadFull(stream As Stream, buffer As Byte()) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    Private Sub SendMessage(stream As Stream, data As Byte())
        Dim offset As Integer = 0, packet As Integer = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            stream.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, CByte(packet And 255), 0}, 0, 8)
            stream.Write(data, offset, size)
            offset += size : packet += 1
        Loop Until offset = data.Length
    End Sub
End Module
