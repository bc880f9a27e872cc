' Holds one parameter-set modification file: its path, whether applying it is optional, and the
' single parameter changes it contains. toXML writes the file's own fields and then each contained
' clsParameterSetModificationParameter, all inside one ldpsmod element. This places the parameter
' elements inside the file element, before that element is closed.
Imports System.Text
Imports Garrovik.SQLDBXMLStore
Imports Tools
Imports Tools.CFileIO

Namespace ObjectData
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.ParamSetModificationFile)> _
Public Class clsParameterSetModificationFile
    Implements ISerializationInterface

    Private oPSModificationFilePath As SFilePath = Nothing
    Private lstParameterModificationParameter As List(Of clsParameterSetModificationParameter) = New List(Of clsParameterSetModificationParameter)
    Private bOptionalModification As Boolean = False

    Public Sub New()

    End Sub

    Public Property FilePath() As SFilePath
        Get
            Return oPSModificationFilePath
        End Get
        Set(ByVal value As SFilePath)
            oPSModificationFilePath = value
        End Set
    End Property

    Public Property ParameterModificationParameterList() As List(Of clsParameterSetModificationParameter)
        Get
            Return lstParameterModificationParameter
        End Get
        Set(ByVal value As List(Of clsParameterSetModificationParameter))
            lstParameterModificationParameter = value
        End Set
    End Property

    <clsFieldDescriptor("OptionalModification", GetType(Boolean), False, False, enTableNames.ParamSetModificationFile, False)> _
    Public Property IsParameterModificationOptional() As Boolean
        Get
            Return bOptionalModification
        End Get
        Set(ByVal value As Boolean)
            bOptionalModification = value
        End Set
    End Property

    ''' <summary>
    ''' Recreates the list if ParameterModificationParameterList was set to Nothing. Entries keep
    ''' insertion order, and duplicates are accepted.
    ''' </summary>
    Public Sub addParameterModificationParameter(ByVal oParam As clsParameterSetModificationParameter)
        If lstParameterModificationParameter Is Nothing Then
            lstParameterModificationParameter = New List(Of clsParameterSetModificationParameter)
        End If
        lstParameterModificationParameter.Add(oParam)
    End Sub

    ''' <summary>
    ''' Order matters here. The object's own XML is built with False as the last argument, and its
    ''' closing tag is appended only after the parameter XML, so the parameters end up inside it.
    ''' The ldpsmod tag wraps everything.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Dim sb As StringBuilder = New StringBuilder
        sb.Append(clsXmlHelper.getOpenXmlTag("ldpsmod"))

        Dim strParameterModificationParameters As String = String.Empty
        strParameterModificationParameters = clsXmlHelper.getXmlStringFromObjectArrayList(Of clsParameterSetModificationParameter)( _
            Me.ParameterModificationParameterList)

        Dim strXMLData As String = clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False)
        strXMLData = strXMLData & strParameterModificationParameters
        sb.Append(strXMLData)
        sb.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsParameterSetModificationFile)))
        sb.Append(clsXmlHelper.getClosingTag("ldpsmod"))
        Return sb.ToString
    End Function
End Class
End Namespace
