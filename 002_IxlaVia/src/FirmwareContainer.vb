' Packages a firmware hex text with creator, version and target-device metadata, and stores it as
' a file of two raw header bytes followed by Deflate-compressed, indented XML of the public
' properties. SaveToFile writes that layout. LoadFromFile and LoadFromStream skip the same two
' bytes, inflate and deserialize, so a change to the header must be made on both sides.
' ImportHexFile fills the file name and hex text before saving.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.IO.Compression

Public Class FirmwareContainer
    Public Property CreatorName As String
    Public Property CreationDate As Date
    Public Property CreationSoftware As String
    Public Property CreationSoftwareVersion As String

    Public Property ValidDeviceIDs As String 'Bsp. RD44-1.P; RD44-5.P
    Public Property StartChar As String
    Public Property MaxLineLenght As Integer
    Public Property MinUpdateVersion As String '1.24 heißt (nur) für ab 1.21 geeignet, zur 1.23

    Public Property FirmwareFileName As String
    Public Property FirmwareVersion As String
    Public Property FirmwareData As String

    ''' <summary>
    ''' Both start at -1, so a container that never received these values reports -1.
    ''' </summary>
    Public Property FlashAdress_Code As Integer = -1
    Public Property FlashAdress_Checksum As Integer = -1

    ''' <summary>
    ''' A missing path is ignored silently and leaves the previous name and data in place. The file
    ''' is kept whole as text and is not parsed.
    ''' </summary>
    Public Sub ImportHexFile(filename As String)
        If File.Exists(filename) Then

            Me.FirmwareFileName = Path.GetFileName(filename)
            Me.FirmwareData = File.ReadAllText(filename)
        End If
    End Sub

    Public Shared Function LoadFromFile(ByVal fileName As String) As FirmwareContainer
        ' The new instance only supplies the type for the serializer. A missing file gives
        ' Nothing, not an empty container.
        Return DeSerializeFromCompressedXML(fileName, New FirmwareContainer)
    End Function

    Public Shared Function LoadFromStream(ByVal data As Byte()) As FirmwareContainer
        Return DeSerializeFromCompressedXML(data, New FirmwareContainer)
    End Function

    Public Shared Sub SaveToFile(ByVal saveToFileName As String, firmware As FirmwareContainer)
        SerializeToCompressedXML(saveToFileName, firmware)
    End Sub

    ''' <summary>
    ''' The '_' and carriage-return bytes go straight to the FileStream before compression starts,
    ''' so they sit uncompressed at the start. FileMode.Create overwrites any existing file.
    ''' </summary>
    Private Shared Sub SerializeToCompressedXML(Of T)(ByVal fileName As String, ByVal instance As T)

        Dim stream As Stream

        stream = New FileStream(fileName, FileMode.Create)

        stream.WriteByte(Asc("_"))
        stream.WriteByte(13)

        ' From here the variable refers to the DeflateStream wrapping the file stream. Closing the
        ' XML writer closes this chain, which writes the final compressed block.
        stream = New DeflateStream(stream, CompressionMode.Compress)
        Dim serializer = New XmlSerializer(instance.GetType)
        Dim xmlWriter = New XmlTextWriter(stream, Nothing) With {
            .Formatting = System.Xml.Formatting.Indented,
            .Indentation = 4,
            .IndentChar = Chr(32)
        }
        serializer.Serialize(xmlWriter, instance)
        xmlWriter.Close()
        stream.Close()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file does not exist. The Finally closes the outermost stream even
    ''' when deserialization throws.
    ''' </summary>
    Private Shared Function DeSerializeFromCompressedXML(Of T)(ByVal fileName As String, ByVal defaultInstance As T) As T

        If File.Exists(fileName) Then
            Dim stream As Stream
            Dim xmlReader As XmlTextReader = Nothing

            'dito, zuerst dicht, dahier die zwei byte, die eine TextReader nicht mag...
            stream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            Try
            stream.ReadByte()
            stream.ReadByte()

            'und nun auch i.O.
            stream = New DeflateStream(stream, CompressionMode.Decompress)
            Dim serializer = New XmlSerializer(defaultInstance.GetType)
            xmlReader = New XmlTextReader(stream)
            ' With no resolver, external resources referenced by the document are not fetched.
            xmlReader.XmlResolver = Nothing
            DeSerializeFromCompressedXML = CType(serializer.Deserialize(xmlReader), T)
            xmlReader.Close()
            Finally
            If stream IsNot Nothing Then stream.Close()
            End Try

        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Uses the same layout as the file variant: the array must begin with the two header bytes,
    ''' which are read and discarded before inflating.
    ''' </summary>
    Private Shared Function DeSerializeFromCompressedXML(Of T)(ByVal data() As Byte, ByVal defaultInstance As T) As T

        Dim stream As Stream
        Dim xmlReader As XmlTextReader = Nothing

        'dito, zuerst dicht, dahier die zwei byte, die eine TextReader nicht mag...
        stream = New MemoryStream(data)
        stream.ReadByte()
        stream.ReadByte()

        'und nun auch i.O.
        stream = New DeflateStream(stream, CompressionMode.Decompress)
        Dim serializer = New XmlSerializer(defaultInstance.GetType)
        xmlReader = New XmlTextReader(stream)
        xmlReader.XmlResolver = Nothing
        DeSerializeFromCompressedXML = CType(serializer.Deserialize(xmlReader), T)
        xmlReader.Close()
        If stream IsNot Nothing Then stream.Close()

    End Function

End Class
