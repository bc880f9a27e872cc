' Converts clsXMLLogfile objects to and from XML text. readFile and writeFile create a new
' serializer per call and report failure as an empty object or False instead of throwing. Writing
' goes from object to string, from string to XmlDocument, and then through clean, which strips the
' XML declaration and the xmlns:xsd attribute before the text is saved.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Namespace Logging
Public Class clsXmlLogFileSerializer

    ''' <summary>
    ''' Created in the constructor for reading; writerSerialize replaces it with a new instance on
    ''' every write.
    ''' </summary>
    Private oXMLSerializer As XmlSerializer = Nothing
    Private oType As Type = Nothing

    ''' <summary>
    ''' Serializing handler
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        oType = GetType(clsXMLLogfile)
        Me.oXMLSerializer = New XmlSerializer(oType)
    End Sub


    Public Function deserialize(ByVal xml As String) As clsXMLLogfile
        Dim oReader As TextReader = New StringReader(xml)
        Return deserialize(oReader)
    End Function

    Public Function deserialize(ByVal doc As XmlDocument) As clsXMLLogfile
        Dim oReader As TextReader = New StringReader(doc.OuterXml)
        Return deserialize(oReader)
    End Function

    ''' <summary>
    ''' Closes the reader it is given, including one passed in by a caller.
    ''' </summary>
    Public Function deserialize(ByVal oReader As TextReader) As clsXMLLogfile
        Dim value As clsXMLLogfile = DirectCast(Me.oXMLSerializer.Deserialize(oReader), clsXMLLogfile)
        oReader.Close()
        Return value
    End Function

    Public Function serialize(ByVal xmllogfile As clsXMLLogfile) As XmlDocument
        Dim strSerialized As String = stringSerialize(xmllogfile)
        Dim doc As New XmlDocument
        ' Keeps the serializer's indentation when the text is loaded.
        doc.PreserveWhitespace = True
        doc.LoadXml(strSerialized)
        doc = clean(doc)
        Return doc
    End Function

    Private Function stringSerialize(ByVal xmllogfile As clsXMLLogfile) As String
        Dim oWriter As TextWriter = writerSerialize(xmllogfile)
        Dim str As String = oWriter.ToString()
        oWriter.Close()

        Return str.Trim()
    End Function

    Private Function writerSerialize(ByVal xmllogfile As clsXMLLogfile) As TextWriter
        Dim oWriter As New StringWriter

        Me.oXMLSerializer = New XmlSerializer(Me.oType)
        Me.oXMLSerializer.Serialize(oWriter, xmllogfile)
        oWriter.Flush()

        Return oWriter
    End Function

    Private Function clean(ByVal doc As XmlDocument) As XmlDocument

        ' The first child is the declaration XmlSerializer writes. Through a StringWriter it names
        ' utf-16, which would not match the UTF-8 StreamWriter used in writeFile.
        doc.RemoveChild(doc.FirstChild)
        Dim oTheElement As XmlNode = doc.FirstChild

        ' Once the declaration is gone a whitespace node can come first, so the root is found as
        ' the first element node.
        For Each oElement As XmlNode In doc.ChildNodes
            If oElement.NodeType = XmlNodeType.Element Then
                oTheElement = oElement
                Exit For
            End If
        Next

        If oTheElement.Attributes IsNot Nothing Then
            Dim xmlns As XmlAttribute = Nothing
            xmlns = oTheElement.Attributes("xmlns:xsd")

            If xmlns IsNot Nothing Then
                oTheElement.Attributes.Remove(xmlns)
            End If
        End If


        ' Reloading the trimmed OuterXml drops that leading whitespace node.
        doc.LoadXml(doc.OuterXml.Trim())
        Return doc
    End Function

    ''' <summary>
    ''' Any failure, such as a missing file or malformed XML, yields a new clsXMLLogfile whose Logs
    ''' is Nothing.
    ''' </summary>
    Public Shared Function readFile(ByVal strFile As String) As clsXMLLogfile
        Dim o As clsXmlLogFileSerializer = New clsXmlLogFileSerializer()
        Try
            Dim strData As String = String.Empty
            Using reader As New StreamReader(strFile)
                strData = reader.ReadToEnd()
                reader.Close()
            End Using

            Return o.deserialize(strData)
        Catch
        End Try

        Return New clsXMLLogfile
    End Function

    Public Shared Function writeFile(ByVal strFile As String, ByVal config As clsXMLLogfile) As Boolean
        Dim blnResult As Boolean = False
        Dim o As clsXmlLogFileSerializer = New clsXmlLogFileSerializer()
        Try
            Dim strxml As String = o.serialize(config).OuterXml

            ' False overwrites any existing file.
            Using writer As New StreamWriter(strFile, False)
                writer.Write(strxml.Trim)
                writer.Flush()
                writer.Close()
            End Using
            blnResult = True
        Catch
        End Try

        Return blnResult
    End Function

End Class
End Namespace
