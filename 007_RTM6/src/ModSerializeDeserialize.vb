Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Serializa y deserializa entre XML y objetos
''' </summary>
''' <remarks></remarks>

Module ModSerializeDeserialize
    Public Function SerializeObject(obj As clsDocuments) As String
        Try
            ' create a memory stream
            Dim ms As New MemoryStream()
            ' create a serializer
            Dim ser As New XmlSerializer(GetType(clsDocuments))
            ' create an XmlTextWriter
            Dim xtw As New XmlTextWriter(ms, Encoding.UTF8)
            ' serialize the documents object
            ser.Serialize(xtw, obj)
            ' reload the stream
            ms = DirectCast(xtw.BaseStream, MemoryStream)
            ' return bytes as string
            Dim cnv As New Converters
            Return cnv.ByteArrayToUTF8String(ms.ToArray)
        Catch
            Return ""
        End Try

    End Function

    Public Function DeserializeObject(xml As String) As clsDocuments

        ' create a serializer
        Dim ser As New XmlSerializer(GetType(clsDocuments))
        ' create a memory stream
        Dim cnv As New Converters
        Dim ms As New MemoryStream(cnv.StringToUTF8ByteArray(xml))
        ' create an XmlTextWriter
        Dim xtw As New XmlTextWriter(ms, Encoding.UTF8)
        ' deserialize without resolving DTDs or external entities
        Dim settings As New XmlReaderSettings()
        settings.DtdProcessing = DtdProcessing.Prohibit
        settings.XmlResolver = Nothing
        Using xr As XmlReader = XmlReader.Create(ms, settings)
            Return CType(ser.Deserialize(xr), clsDocuments)
        End Using

    End Function

End Module
