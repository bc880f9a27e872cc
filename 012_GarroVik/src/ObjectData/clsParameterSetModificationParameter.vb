' One change to a single parameter value in a parameter set: the parameter's common ID, up to
' three array indexes, the new value as text, and whether the change is optional. Each stored
' property carries a clsFieldDescriptor attribute giving a name, type and default value, and toXML
' hands the whole object to clsXmlHelper. The file class collects these objects and embeds their
' XML in its own.
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.ParamSetModificationParameter)> _
Public Class clsParameterSetModificationParameter
    Implements ISerializationInterface
    ''' <summary>
    ''' -1 marks an unset ID or index, matching the -1 defaults declared in the descriptors below.
    ''' </summary>
    Private intPCParamCommonID As Integer = -1
    Private strDescription As String = ""
    ''' <summary>
    ''' Unlike Description, the value starts as Nothing, the same default its descriptor declares.
    ''' </summary>
    Private strPCValue As String
    Private intArrayIndex As Integer = -1
    Private intArrayIndex_X As Integer = -1
    Private intArrayIndex_Y As Integer = -1
    Private bOptionalModification As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Chains to the five-argument constructor and then adds the description, so both overloads
    ''' fill the same fields.
    ''' </summary>
    Public Sub New(ByVal iPCCommonID As Integer, ByVal sParamDescription As String, ByVal iArrayIndex As Integer, ByVal iArrayIndexX As Integer, ByVal iArrayIndexY As Integer, ByVal strValue As String)
        Me.New(iPCCommonID, iArrayIndex, iArrayIndexX, iArrayIndexY, strValue)
        Me.Description = sParamDescription
    End Sub

    Public Sub New(ByVal iPCCommonID As Integer, ByVal iArrayIndex As Integer, ByVal iArrayIndexX As Integer, ByVal iArrayIndexY As Integer, ByVal strValue As String)
        Me.PCParamCommonID = iPCCommonID
        Me.ArrayIndex = iArrayIndex
        Me.ArrayIndex_X = iArrayIndexX
        Me.ArrayIndex_Y = iArrayIndexY
        Me.PCValue = strValue
    End Sub

    <clsFieldDescriptor("PCParameterCommonID", GetType(Integer), -1, True, enTableNames.ParamSetModificationParameter, True)> _
    Public Property PCParamCommonID() As Integer
        Get
            Return intPCParamCommonID
        End Get
        Set(ByVal value As Integer)
            intPCParamCommonID = value
        End Set
    End Property

    <clsFieldDescriptor("Description", GetType(String), "", False, enTableNames.ParamSetModificationParameter, False)> _
    Public Property Description() As String
        Get
            Return strDescription
        End Get
        Set(ByVal value As String)
            strDescription = value
        End Set
    End Property

    <clsFieldDescriptor("ArrayIndex", GetType(Integer), -1, False, enTableNames.ParamSetModificationParameter, False)> _
    Public Property ArrayIndex() As Integer
        Get
            Return intArrayIndex
        End Get
        Set(ByVal value As Integer)
            intArrayIndex = value
        End Set
    End Property

    <clsFieldDescriptor("ArrayIndex_X", GetType(Integer), -1, False, enTableNames.ParamSetModificationParameter, False)> _
    Public Property ArrayIndex_X() As Integer
        Get
            Return intArrayIndex_X
        End Get
        Set(ByVal value As Integer)
            intArrayIndex_X = value
        End Set
    End Property

    <clsFieldDescriptor("ArrayIndex_Y", GetType(Integer), -1, False, enTableNames.ParamSetModificationParameter, False)> _
    Public Property ArrayIndex_Y() As Integer
        Get
            Return intArrayIndex_Y
        End Get
        Set(ByVal value As Integer)
            intArrayIndex_Y = value
        End Set
    End Property

    ''' <summary>
    ''' The descriptor names this value P_Value rather than using the property name.
    ''' </summary>
    <clsFieldDescriptor("P_Value", GetType(String), Nothing, False, enTableNames.ParamSetModificationParameter, False)> _
       Public Property PCValue() As String
        Get
            Return strPCValue
        End Get
        Set(ByVal value As String)
            strPCValue = value
        End Set
    End Property

    <clsFieldDescriptor("OptionalModification", GetType(Boolean), False, False, enTableNames.ParamSetModificationParameter, False)> _
    Public Property IsParameterModificationOptional() As Boolean
        Get
            Return bOptionalModification
        End Get
        Set(ByVal value As Boolean)
            bOptionalModification = value
        End Set
    End Property

    ''' <summary>
    ''' Passes True as the last argument, where the file class passes False and closes its element
    ''' itself afterwards.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
    End Function

    ''' <summary>
    ''' Diagnostic text. ID 12, indexes -1, 3, -1 and description Gain give "PCParameterCommonID 12
    ''' (-1/3/-1) Gain"; unset indexes show as -1.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "PCParameterCommonID " & Me.PCParamCommonID.ToString & " (" & _
            Me.ArrayIndex.ToString & "/" & Me.ArrayIndex_X.ToString & _
            "/" & Me.ArrayIndex_Y.ToString & ") " & Me.Description
    End Function
End Class
End Namespace
