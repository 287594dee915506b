' Converts objects to and from XML text with XmlSerializer, passing through UTF-8 bytes held in a
' MemoryStream. SerializeObject writes through an XmlTextWriter and decodes the bytes with
' UTF8ByteArrayToString. DeserializeObject encodes the string with StringToUTF8ByteArray and reads
' it back, so the two form a round trip for the same type T.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Public Class GenericXmlSerializer

    Public Shared Function UTF8ByteArrayToString(ByVal characters As Byte()) As String
        Dim encoding As New System.Text.UTF8Encoding()
        Return encoding.GetString(characters)
    End Function

    Public Shared Function StringToUTF8ByteArray(ByVal pXmlString As String) As Byte()
        Dim encoding As New System.Text.UTF8Encoding()
        Return encoding.GetBytes(pXmlString)
    End Function

    ' Serialize an object into an XML string
    Public Shared Function SerializeObject(Of T)(ByVal obj As T) As String
        ' Any failure, such as a type XmlSerializer cannot handle, is caught and yields an empty
        ' string, so callers see empty output rather than an exception.
        Try
            Dim xmlString As String = Nothing
            Dim memoryStream As MemoryStream = New MemoryStream()
            Dim xs As XmlSerializer = New XmlSerializer(GetType(T))
            Dim xmlTextWriter As XmlTextWriter = New XmlTextWriter(memoryStream, System.Text.Encoding.UTF8)
            xs.Serialize(xmlTextWriter, obj)
            memoryStream = DirectCast(xmlTextWriter.BaseStream, MemoryStream)
            xmlString = UTF8ByteArrayToString(memoryStream.ToArray())
            memoryStream.Dispose()
            Return xmlString
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ' Deserialize an XML string into an object
    Public Shared Function DeserializeObject(Of T)(ByVal xml As String) As T
        ' There is no catch here, so malformed XML or a mismatched root element throws from
        ' Deserialize to the caller.
        Dim xs As XmlSerializer = New XmlSerializer(GetType(T))
        Dim memoryStream As MemoryStream = New MemoryStream(StringToUTF8ByteArray(xml))
        Dim obj As T = CType(xs.Deserialize(memoryStream), T)
        memoryStream.Dispose()
        Return obj
    End Function
End Class

Public Class SerializeFileForm
    Public Property RemoteDataset() As DataSet
End Class
