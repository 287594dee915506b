Imports System.Net.Http
Imports System.Text

''' <summary>A client of the channel's binary message format (see stubs/RemObjects.SDK.vb).</summary>
Public Class RemoteClient
    ''' <summary>
    ''' One HttpClient serves every instance, and each call blocks on .Result until the reply is in.
    ''' </summary>
    Private Shared ReadOnly FHttp As New HttpClient()
    Private ReadOnly FUrl As String
    ''' <summary>
    ''' A new Guid per client, sent as the first 16 bytes of each request.
    ''' </summary>
    Public ReadOnly ClientID As Guid = Guid.NewGuid()

    Public Sub New(ByVal aPort As Integer)
        FUrl = String.Format("http://127.0.0.1:{0}/bin", aPort)
    End Sub

    ''' <summary>Sends one message: values are strings, Integers or Booleans, in order.</summary>
    Public Function [Call](ByVal strService As String, ByVal strMethod As String, ParamArray aValues As Object()) As Response
        ' The request is laid out as 16 ID bytes, the service and method names as strings, then
        ' each value in order: an Integer as four bytes, a Boolean as one byte, anything else
        ' through CStr as a string.
        Using buffer As New MemoryStream(), writer As New BinaryWriter(buffer)
            writer.Write(ClientID.ToByteArray())
            WriteString(writer, strService)
            WriteString(writer, strMethod)
            For Each value As Object In aValues
                If TypeOf value Is Integer Then
                    writer.Write(CInt(value))
                ElseIf TypeOf value Is Boolean Then
                    writer.Write(CBool(value))
                Else
                    WriteString(writer, CStr(value))
                End If
            Next
            ' The writer is flushed before ToArray so that every written byte is in the buffer.
            writer.Flush()
            Dim reply As HttpResponseMessage = FHttp.PostAsync(FUrl, New ByteArrayContent(buffer.ToArray())).Result
            ' A call with an empty service name is read without a header, which is how GetEvents
            ' gets its raw list.
            Return New Response(CInt(reply.StatusCode), reply.Content.ReadAsByteArrayAsync().Result, strService <> "")
        End Using
    End Function

    ''' <summary>The events queued for this client, each as a reader past its client ID.</summary>
    Public Function GetEvents() As List(Of Response)
        ' The reply is an Int32 count followed by each event as an Int32 length and that many
        ' bytes; each event is wrapped as a 200 response with a header, so its interface and
        ' message names are read off.
        Dim reply As Response = [Call]("", "GetEvents")
        Dim events As New List(Of Response)
        Dim count As Integer = reply.Reader.ReadInt32()
        For i As Integer = 1 To count
            events.Add(New Response(200, reply.Reader.ReadBytes(reply.Reader.ReadInt32()), True))
        Next
        Return events
    End Function

    Private Shared Sub WriteString(ByVal aWriter As BinaryWriter, ByVal aValue As String)
        ' The prefix is the UTF-8 byte count, not the character count: "abc" is written as the
        ' Int32 3 followed by three bytes, seven bytes in all.
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(aValue)
        aWriter.Write(bytes.Length)
        aWriter.Write(bytes)
    End Sub

    Public Class Response
        Public ReadOnly StatusCode As Integer
        Public ReadOnly Body As Byte()
        Public ReadOnly Reader As BinaryReader
        Public ReadOnly InterfaceName As String
        Public ReadOnly MessageName As String

        ''' <summary>
        ''' A header is 16 bytes of client ID followed by the interface and message names; an empty
        ''' body skips it and leaves both names Nothing, as with the empty SendMessage reply.
        ''' </summary>
        Public Sub New(ByVal aStatusCode As Integer, ByVal aBody As Byte(), ByVal bHasHeader As Boolean)
            StatusCode = aStatusCode
            Body = aBody
            Reader = New BinaryReader(New MemoryStream(aBody))
            If bHasHeader AndAlso aBody.Length > 0 Then
                Reader.ReadBytes(16)
                InterfaceName = ReadString()
                MessageName = ReadString()
            End If
        End Sub

        ''' <summary>
        ''' An Int32 length comes first; a negative length gives Nothing, so a null string can be
        ''' told apart from an empty one.
        ''' </summary>
        Public Function ReadString() As String
            Dim length As Integer = Reader.ReadInt32()
            Return If(length < 0, Nothing, Encoding.UTF8.GetString(Reader.ReadBytes(length)))
        End Function
    End Class
End Class
