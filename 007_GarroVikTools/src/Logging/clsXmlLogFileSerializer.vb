' Converts clsXMLLogfile objects to and from XML text using XmlSerializer. Serializing goes from
' writerSerialize to stringSerialize to an XmlDocument that clean strips of the declaration and
' the xsd namespace; the shared readFile and writeFile wrap this for files and report errors only
' through their return values.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports Garrovik.Tools.Logging

Namespace Logging
Public Class clsXmlLogFileSerializer
  Private oXMLSerializer As XmlSerializer = Nothing
  Private oType As Type = Nothing

  Public Sub New()
    oType = GetType(clsXMLLogfile)
    oXMLSerializer = New XmlSerializer(oType)
  End Sub

  Public Function deserialize(ByVal xml As String) As clsXMLLogfile
    Dim oReader As TextReader = New StringReader(xml)
    Return deserialize(oReader)
  End Function

  Public Function deserialize(ByVal doc As XmlDocument) As clsXMLLogfile
    Dim oReader As TextReader = New StringReader(doc.OuterXml)
    Return deserialize(oReader)
  End Function

  Public Function deserialize(ByVal oReader As TextReader) As clsXMLLogfile
    Dim oConfig As clsXMLLogfile = CType(oXMLSerializer.Deserialize(oReader), clsXMLLogfile)
    ' The reader is closed here, so callers must not reuse it.
    oReader.Close()
    Return oConfig
  End Function

  Public Function serialize(ByVal xmllogfile As clsXMLLogfile) As XmlDocument
    Dim strXML As String = stringSerialize(xmllogfile)
    Dim doc As New XmlDocument
    doc.PreserveWhitespace = True
    doc.LoadXml(strXML)
    doc = clean(doc)
    Return doc
  End Function

  Private Function stringSerialize(ByVal xmllogfile As clsXMLLogfile) As String
    Dim oWriter As TextWriter = writerSerialize(xmllogfile)
    Dim strRet As String = oWriter.ToString
    oWriter.Close()
    Return strRet.Trim
  End Function

  Private Function writerSerialize(ByVal xmllogfile As clsXMLLogfile) As TextWriter
    Dim oWriter As TextWriter = New StringWriter
    oXMLSerializer = New XmlSerializer(oType)
    oXMLSerializer.Serialize(oWriter, xmllogfile)
    oWriter.Flush()
    Return oWriter
  End Function

  ''' <summary>
  ''' Removes the declaration XmlSerializer writes first; written through a StringWriter it names
  ''' utf-16, which would not match the file StreamWriter writes. Then drops the xmlns:xsd attribute
  ''' from the first element.
  ''' </summary>
  Private Function clean(ByVal doc As XmlDocument) As XmlDocument
    ' Remove the First xml-version Node
    doc.RemoveChild(doc.FirstChild)
    Dim root As XmlNode = doc.FirstChild
    ' With PreserveWhitespace set, a whitespace node may now come first, so the root is taken as
    ' the first element node.
    For Each node As XmlNode In doc.ChildNodes
      If node.NodeType = XmlNodeType.Element Then
        root = node
        Exit For
      End If
    Next
    If root.Attributes IsNot Nothing Then
      Dim delAttr As XmlAttribute = Nothing
      delAttr = root.Attributes("xmlns:xsd")
      If delAttr IsNot Nothing Then
        root.Attributes.Remove(delAttr)
      End If
    End If
    ' Reloading from trimmed text removes that leading whitespace node.
    doc.LoadXml(doc.OuterXml.Trim)
    Return doc
  End Function

  Shared Function readFile(ByVal strFile As String) As clsXMLLogfile
    Dim oSerializer As New clsXmlLogFileSerializer
    Try
      Dim strXML As String = String.Empty
      Using reader As New StreamReader(strFile)
        strXML = reader.ReadToEnd
        reader.Close()
      End Using
      Return oSerializer.deserialize(strXML)
    Catch

    End Try

    ' Any failure, including a missing file or invalid XML, lands here and yields a new logfile
    ' whose Logs is Nothing.
    Return New clsXMLLogfile

  End Function

  Shared Function writeFile(ByVal strFile As String, ByVal config As clsXMLLogfile) As Boolean
    Dim bSuccess As Boolean = False
    Dim oSerializer As New clsXmlLogFileSerializer
    Try
      Dim doc As XmlDocument = oSerializer.serialize(config)
      Dim strXml As String = doc.OuterXml
      ' False overwrites the whole file rather than appending.
      Using writer As New StreamWriter(strFile, False)
        writer.Write(strXml.Trim)
        writer.Flush()
        writer.Close()
      End Using
      bSuccess = True
    Catch

    End Try
    ' False when any step threw.
    Return bSuccess
  End Function
End Class
End Namespace
