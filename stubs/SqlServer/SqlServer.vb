' Stand-in for a SQL Server, which does not run on these machines: a small server that listens on
' 127.0.0.1 at the port it is given and answers Mono's SqlClient over TDS (Microsoft's published
' MS-TDS specification) just far enough for SmartIMSService.CompressDataToFile and
' CompressDataToRecord: pre-login without encryption, login, a SQL batch whose rows come from the
' SQLite database it is given, and an RPC (sp_executesql) with NVARCHAR, binary and datetime
' parameters, run on that same database.
' Start it with: mono SqlServer.exe <port> <SQLite database file>

Imports System.Data.Common
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Accepts loopback TCP clients on the given port, one background thread each, and answers their
''' TDS messages with tokens built by TokenWriter. Each batch or sp_executesql call opens its own
''' SQLite connection to the given file, so unlike SQL Server no session state (temp tables, SET
''' options, open transactions) carries from one request to the next. Main prints one line once it
''' is listening.
''' </summary>
Module SqlServer
    Private FDatabase As String

    Sub Main(ByVal args As String())
        FDatabase = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    ''' <summary>Answers one connection's messages until the client closes it.</summary>
    Private Sub Serve(ByVal aClient As TcpClient)
        Using stream As NetworkStream = aClient.GetStream()
            Try
                Dim messageType As Byte
                Dim message As Byte() = ReadMessage(stream, messageType)
                Do While message IsNot Nothing
                    Dim reply As New TokenWriter()
                    Select Case messageType
                        Case &H12 : reply.PreLogin()
                        Case &H10 : reply.LoginAck()
                        Case &H1 : RunBatch(Encoding.Unicode.GetString(message, HeadersLength(message), message.Length - HeadersLength(message)), reply)
                        Case &H3 : RunRpc(message, reply)
                    End Select
                    WriteMessage(stream, reply.ToArray())
                    message = ReadMessage(stream, messageType)
                Loop
            Catch ex As IOException
            End Try
        End Using
        aClient.Close()
    End Sub

    ''' <summary>Reads the packets of one message: an 8-byte header (type, status, big-endian
    ''' length, ...) each; status bit 1 ends the message.</summary>
    Private Function ReadMessage(ByVal aStream As Stream, ByRef aType As Byte) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim header As Byte() = ReadExactly(aStream, 8)
            If header Is Nothing Then Return Nothing
            aType = header(0)
            Dim length As Integer = header(2) * 256 + header(3)
            body.Write(ReadExactly(aStream, length - 8), 0, length - 8)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(ByVal aStream As Stream, ByVal aCount As Integer) As Byte()
        Dim buffer(aCount - 1) As Byte
        Dim offset As Integer = 0
        Do While offset < aCount
            Dim read As Integer = aStream.Read(buffer, offset, aCount - offset)
            If read = 0 Then Return Nothing
            offset += read
        Loop
        Return buffer
    End Function

    ''' <summary>Sends a tabular result in packets of at most 4096 bytes.</summary>
    Private Sub WriteMessage(ByVal aStream As Stream, ByVal aBody As Byte())
        Dim offset As Integer = 0
        Dim packetID As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, aBody.Length - offset)
            Dim last As Boolean = offset + size = aBody.Length
            Dim header As Byte() = {&H4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, packetID, 0}
            aStream.Write(header, 0, 8)
            aStream.Write(aBody, offset, size)
            offset += size
            packetID = CByte((packetID + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>The length of the ALL_HEADERS that starts a batch or RPC.</summary>
    Private Function HeadersLength(ByVal aMessage As Byte()) As Integer
        Return BitConverter.ToInt32(aMessage, 0)
    End Function

    Private Function OpenDatabase() As DbConnection
        Dim connection As DbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection()
        connection.ConnectionString = "Data Source=" & FDatabase
        connection.Open()
        Return connection
    End Function

    ''' <summary>Runs a batch on the database: its rows, or the count of rows it changed.</summary>
    Private Sub RunBatch(ByVal strSQL As String, ByVal aReply As TokenWriter)
        Using connection As DbConnection = OpenDatabase(), command As DbCommand = connection.CreateCommand()
            command.CommandText = strSQL
            Run(command, aReply, False)
        End Using
    End Sub

    Private Sub Run(ByVal aCommand As DbCommand, ByVal aReply As TokenWriter, ByVal bInProc As Boolean)
        Try
            Using reader As DbDataReader = aCommand.ExecuteReader()
                If reader.FieldCount > 0 Then
                    aReply.Rows(reader)
                Else
                    aReply.Done(If(bInProc, &HFF, &HFD), reader.RecordsAffected)
                End If
            End Using
        Catch ex As DbException
            aReply.ErrorMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>Runs sp_executesql: the statement, the parameter list, then the named values.</summary>
    Private Sub RunRpc(ByVal aMessage As Byte(), ByVal aReply As TokenWriter)
        Dim reader As New BinaryReader(New MemoryStream(aMessage))
        reader.ReadBytes(HeadersLength(aMessage))
        If reader.ReadUInt16() = &HFFFF Then reader.ReadUInt16() Else reader.ReadBytes(reader.ReadUInt16() * 2)
        reader.ReadUInt16()
        Using connection As DbConnection = OpenDatabase(), command As DbCommand = connection.CreateCommand()
            Dim index As Integer = 0
            Do While reader.BaseStream.Position < reader.BaseStream.Length
                Dim strName As String = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2))
                reader.ReadByte()
                Dim value As Object = ReadValue(reader)
                If index = 0 Then
                    command.CommandText = CStr(value)
                ElseIf index > 1 Then
                    Dim param As DbParameter = command.CreateParameter()
                    param.ParameterName = strName
                    param.Value = If(value, DBNull.Value)
                    command.Parameters.Add(param)
                End If
                index += 1
            Loop
            Run(command, aReply, True)
        End Using
        aReply.ReturnStatus()
        aReply.Done(&HFE, 0)
    End Sub

    ''' <summary>Reads a parameter's TYPE_INFO and its value.</summary>
    Private Function ReadValue(ByVal aReader As BinaryReader) As Object
        Dim type As Byte = aReader.ReadByte()
        Select Case type
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim maxLength As Integer = aReader.ReadUInt16()
                If type = &HE7 OrElse type = &HEF OrElse type = &HA7 OrElse type = &HAF Then aReader.ReadBytes(5)
                Dim bytes As Byte()
                If maxLength = &HFFFF Then
                    bytes = ReadPlp(aReader)
                Else
                    Dim length As Integer = aReader.ReadUInt16()
                    bytes = If(length = &HFFFF, Nothing, aReader.ReadBytes(length))
                End If
                If bytes Is Nothing OrElse type = &HA5 OrElse type = &HAD Then Return bytes
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode.GetString(bytes), Encoding.UTF8.GetString(bytes))
            Case &H6F
                aReader.ReadByte()
                If aReader.ReadByte() = 0 Then Return Nothing
                Dim days As Integer = aReader.ReadInt32()
                Dim ticks As UInteger = aReader.ReadUInt32()
                ' Datetime parameters reach SQLite as text in the yyyy-MM-dd HH:mm:ss form, which
                ' drops the milliseconds the TDS value carries, whereas SQL Server keeps them as
                ' datetime.
                Return New Date(1900, 1, 1).AddDays(days).AddMilliseconds(ticks * 10 / 3).ToString("yyyy-MM-dd HH:mm:ss")
            Case &H26
                aReader.ReadByte()
                Select Case aReader.ReadByte()
                    Case 0 : Return Nothing
                    Case 1 : Return CLng(aReader.ReadByte())
                    Case 2 : Return CLng(aReader.ReadInt16())
                    Case 4 : Return CLng(aReader.ReadInt32())
                    Case Else : Return aReader.ReadInt64()
                End Select
        End Select
        Throw New NotSupportedException(String.Format("Parameter type 0x{0:X2}", type))
    End Function

    Private Function ReadPlp(ByVal aReader As BinaryReader) As Byte()
        If aReader.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim chunk As Integer = aReader.ReadInt32()
            If chunk = 0 Then Return data.ToArray()
            data.Write(aReader.ReadBytes(chunk), 0, chunk)
        Loop
    End Function

    ''' <summary>Writes the tokens of a tabular result, little-endian.</summary>
    Private Class TokenWriter
        Private ReadOnly FBuffer As New MemoryStream()
        Private ReadOnly FWriter As New BinaryWriter(FBuffer)
        Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

        Public Function ToArray() As Byte()
            FWriter.Flush()
            Return FBuffer.ToArray()
        End Function

        ''' <summary>The pre-login answer: version, no encryption, default instance, no MARS.</summary>
        Public Sub PreLogin()
            FWriter.Write(New Byte() {&H0, 0, 21, 0, 6, &H1, 0, 27, 0, 1, &H2, 0, 28, 0, 1, &H4, 0, 29, 0, 1, &HFF})
            FWriter.Write(New Byte() {14, 0, 0, 0, 0, 0, &H2, &H0, &H0})
        End Sub

        ''' <summary>Accepts any login: the collation and database, then LOGINACK for TDS 7.4.</summary>
        Public Sub LoginAck()
            FWriter.Write(CByte(&HE3))
            FWriter.Write(CUShort(1 + 1 + Collation.Length + 1))
            FWriter.Write(New Byte() {7, CByte(Collation.Length)})
            FWriter.Write(Collation)
            FWriter.Write(CByte(0))
            Dim database As Byte() = Encoding.Unicode.GetBytes("master")
            FWriter.Write(CByte(&HE3))
            FWriter.Write(CUShort(1 + 1 + database.Length + 1))
            FWriter.Write(New Byte() {1, CByte(database.Length \ 2)})
            FWriter.Write(database)
            FWriter.Write(CByte(0))
            Dim name As Byte() = Encoding.Unicode.GetBytes("SqlServer")
            FWriter.Write(CByte(&HAD))
            FWriter.Write(CUShort(1 + 4 + 1 + name.Length + 4))
            FWriter.Write(New Byte() {1, &H74, 0, 0, 4, CByte(name.Length \ 2)})
            FWriter.Write(name)
            FWriter.Write(New Byte() {14, 0, 0, 0})
            Done(&HFD, 0)
        End Sub

        ''' <summary>COLMETADATA then a ROW for each row: integers as BIGINT, reals as FLOAT,
        ''' blobs as VARBINARY, the rest as NVARCHAR.</summary>
        Public Sub Rows(ByVal aReader As DbDataReader)
            Dim kinds As New List(Of Byte)
            FWriter.Write(CByte(&H81))
            FWriter.Write(CUShort(aReader.FieldCount))
            For i As Integer = 0 To aReader.FieldCount - 1
                Dim fieldType As Type = aReader.GetFieldType(i)
                FWriter.Write(0UI)
                FWriter.Write(CUShort(1))
                If fieldType Is GetType(Long) OrElse fieldType Is GetType(Integer) Then
                    kinds.Add(&H26)
                    FWriter.Write(New Byte() {&H26, 8})
                ElseIf fieldType Is GetType(Double) Then
                    kinds.Add(&H6D)
                    FWriter.Write(New Byte() {&H6D, 8})
                ElseIf fieldType Is GetType(Byte()) Then
                    kinds.Add(&HA5)
                    FWriter.Write(CByte(&HA5))
                    FWriter.Write(CUShort(8000))
                Else
                    ' Dates, decimals and every other type not matched above go out as NVARCHAR
                    ' text, where SQL Server would send the column's own type.
                    kinds.Add(&HE7)
                    FWriter.Write(CByte(&HE7))
                    FWriter.Write(CUShort(8000))
                    FWriter.Write(Collation)
                End If
                Dim name As Byte() = Encoding.Unicode.GetBytes(aReader.GetName(i))
                FWriter.Write(CByte(name.Length \ 2))
                FWriter.Write(name)
            Next
            Dim count As Integer = 0
            Do While aReader.Read()
                FWriter.Write(CByte(&HD1))
                For i As Integer = 0 To aReader.FieldCount - 1
                    Dim isNull As Boolean = aReader.IsDBNull(i)
                    Select Case kinds(i)
                        Case &H26, &H6D
                            FWriter.Write(CByte(If(isNull, 0, 8)))
                            If Not isNull AndAlso kinds(i) = &H26 Then FWriter.Write(Convert.ToInt64(aReader.GetValue(i)))
                            If Not isNull AndAlso kinds(i) = &H6D Then FWriter.Write(Convert.ToDouble(aReader.GetValue(i)))
                        Case Else
                            Dim bytes As Byte() = If(isNull, Nothing, If(kinds(i) = &HA5, CType(aReader.GetValue(i), Byte()), Encoding.Unicode.GetBytes(Convert.ToString(aReader.GetValue(i), Globalization.CultureInfo.InvariantCulture))))
                            FWriter.Write(CUShort(If(isNull, &HFFFF, bytes.Length)))
                            If Not isNull Then FWriter.Write(bytes)
                    End Select
                Next
                count += 1
            Loop
            Done(&HFD, count)
        End Sub

        ''' <summary>DONE, DONEPROC or DONEINPROC with its row count.</summary>
        Public Sub Done(ByVal aToken As Integer, ByVal aCount As Integer)
            FWriter.Write(CByte(aToken))
            ' DONE_COUNT is set only for counts above zero, whereas SQL Server also sets it for a
            ' valid count of zero, so a statement that changed no rows reads as having no count.
            FWriter.Write(CUShort(If(aCount > 0, &H10, 0)))
            FWriter.Write(CUShort(0))
            FWriter.Write(CLng(Math.Max(aCount, 0)))
        End Sub

        Public Sub ReturnStatus()
            FWriter.Write(CByte(&H79))
            FWriter.Write(0)
        End Sub

        ''' <summary>An ERROR token (severity 16) and a DONE that reports it.</summary>
        Public Sub ErrorMessage(ByVal strMessage As String)
            Dim text As Byte() = Encoding.Unicode.GetBytes(strMessage)
            Dim server As Byte() = Encoding.Unicode.GetBytes("SqlServer")
            FWriter.Write(CByte(&HAA))
            FWriter.Write(CUShort(4 + 1 + 1 + 2 + text.Length + 1 + server.Length + 1 + 4))
            ' Every error is reported as number 50000, state 1, severity 16, carrying the SQLite
            ' message, where SQL Server gives each error its own number and state.
            FWriter.Write(50000)
            FWriter.Write(New Byte() {1, 16})
            FWriter.Write(CUShort(text.Length \ 2))
            FWriter.Write(text)
            FWriter.Write(CByte(server.Length \ 2))
            FWriter.Write(server)
            FWriter.Write(CByte(0))
            FWriter.Write(0)
            FWriter.Write(CByte(&HFD))
            FWriter.Write(CUShort(2))
            FWriter.Write(CUShort(0))
            FWriter.Write(0L)
        End Sub
    End Class
End Module
