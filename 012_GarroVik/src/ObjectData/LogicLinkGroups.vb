' Holds one logic-link group record: its ID, UUID, display name, byte size, ACL flag, parent group
' name and a list of sub-group IDs. The class attribute and the field descriptors on the persisted
' properties tie them to the LogicLinkGroup table. Sub-group IDs are kept in memory as integers
' but are exposed to storage and XML as a single colon-separated string through SubGroups, which
' converts on every get and set. toXML serializes the whole object through an XML helper, and the
' parameterless constructor lets XML serialization create instances.
Imports Garrovik.SQLDBXMLStore
Imports System.Xml.Serialization

Namespace ObjectData

    <clsClassDescriptorAttribut(enTableNames.LogicLinkGroup)> _
    Public Class LogicLinkGroups
        Implements ISerializationInterface

#Region "Members"
        Private iID As Integer
        Private iUUID As Integer
        Private sShowName As String
        ''' <summary>
        ''' Nothing stands for "no sub-groups". SubGroupCount and ConvertListToString treat Nothing
        ''' as empty, and AddIDToSubGroups creates the list on first use.
        ''' </summary>
        Private liSubGroups As List(Of Integer)
        Private iSizeInBytes As Integer
        Private bIsACLGroup As Boolean
        ''' <summary>
        ''' The parent is stored as a string, unlike sub-groups, which are integer IDs.
        ''' </summary>
        Private sParentGroup As String
#End Region

#Region "Properties"
        <clsFieldDescriptor("ID", GetType(System.Int32), -1, False, enTableNames.LogicLinkGroup, False)> _
        Public Property ID As Integer
            Get
                Return iID
            End Get
            Set(value As Integer)
                iID = value
            End Set
        End Property

        <clsFieldDescriptor("UUID", GetType(System.Int32), -1, False, enTableNames.LogicLinkGroup, False)> _
        Public Property UUID As Integer
            Get
                Return iUUID
            End Get
            Set(value As Integer)
                iUUID = value
            End Set
        End Property

        <clsFieldDescriptor("ShowName", GetType(System.String), "", False, enTableNames.LogicLinkGroup, False)> _
        Public Property ShowName As String
            Get
                Return sShowName
            End Get
            Set(value As String)
                sShowName = value
            End Set
        End Property

        ''' <summary>
        ''' The getter rebuilds the string on every call, so the list {3, 7, 12} reads as "3:7:12".
        ''' Setting "" or Nothing stores Nothing. If any part fails CInt, the setter throws before
        ''' assigning, so the previous list is kept.
        ''' </summary>
        <clsFieldDescriptor("SubGroups", GetType(System.String), Nothing, False, enTableNames.LogicLinkGroup, False)> _
        Public Property SubGroups As String
            Get
                Return ConvertListToString(liSubGroups)
            End Get
            Set(value As String)
                liSubGroups = ParseStringToList(value)
            End Set
        End Property

        <clsFieldDescriptor("SizeInBytes", GetType(System.Int32), -1, False, enTableNames.LogicLinkGroup, False)> _
        Public Property SizeInBytes As Integer
            Get
                Return iSizeInBytes
            End Get
            Set(value As Integer)
                iSizeInBytes = value
            End Set
        End Property

        <clsFieldDescriptor("ACL_Group", GetType(System.Boolean), False, False, enTableNames.LogicLinkGroup, False)> _
        Public Property ACL_Group As Boolean
            Get
                Return bIsACLGroup
            End Get
            Set(value As Boolean)
                bIsACLGroup = value
            End Set
        End Property

        <clsFieldDescriptor("ParentGroup", GetType(String), Nothing, False, enTableNames.LogicLinkGroup, False)> _
        Public Property ParentGroup As String
            Get
                Return sParentGroup
            End Get
            Set(value As String)
                sParentGroup = value
            End Set
        End Property
#End Region

        ''' <summary>Default constructor for Xml-Serialization</summary>
        Sub New()
            ' standardconstructor needed for serialization!!!
        End Sub

        ''' <summary>Constructor</summary>
        Sub New(ByVal iID As Integer, ByVal iUUID As Integer, ByVal sShowName As String, ByVal iSizeInBytes As Integer, Optional ByVal bIsACLGroup As Boolean = False)
            Me.iID = iID
            Me.iUUID = iUUID
            Me.sShowName = sShowName
            Me.iSizeInBytes = iSizeInBytes
            ' The constructor leaves sub-groups and ParentGroup unset, so a new group reports zero
            ' sub-groups.
            Me.liSubGroups = Nothing
            Me.bIsACLGroup = bIsACLGroup
        End Sub


        '#####################################################################################################################################################
        '############################################################### --- Methods --- ######################################################################
        '#####################################################################################################################################################

        ''' <summary>Returns the SubGroupList</summary>
        <XmlIgnore()> _
        Public ReadOnly Property ListOfSubGroups As List(Of Integer)
            Get
                ' Returns the field itself, which may be Nothing. Additions made through it skip
                ' the duplicate check in AddIDToSubGroups. Both this property and SubGroupCount
                ' are XmlIgnore, so XML carries sub-groups only through SubGroups.
                Return liSubGroups
            End Get
        End Property

        ''' <summary>Returns the number of subgroups</summary>
        <XmlIgnore()> _
        Public ReadOnly Property SubGroupCount As Integer
            Get
                If (liSubGroups Is Nothing) Then Return 0
                Return liSubGroups.Count
            End Get
        End Property

        ''' <summary>Parses a string with : as seperators to a list of IDs</summary>
        Private Function ParseStringToList(ByVal aInfos As String) As List(Of Integer)
            Dim liToConvert As List(Of Integer) = Nothing

            ' Empty input gives Nothing rather than an empty list. An empty list therefore
            ' round-trips through SubGroups as Nothing.
            If (aInfos Is Nothing) OrElse (aInfos.Length < 1) Then
                Return Nothing
            End If

            ' Empty segments are not skipped: "5::6" yields an empty part, and CInt on it throws.
            ' Duplicates such as "4:4" are kept here, unlike in AddIDToSubGroups.
            Dim arrSubGroups() As String = aInfos.Split((New Char() {":"c}))
            For Each strSubGroup As String In arrSubGroups
                ' The input is non-empty at this point and Split returns at least one part, so the
                ' returned list is never Nothing.
                If (liToConvert Is Nothing) Then
                    liToConvert = New List(Of Integer)()
                End If
                liToConvert.Add(CInt(strSubGroup))
            Next
            Return liToConvert
        End Function

        ''' <summary>Returns the class as XML string</summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim strContent As String = Nothing
            Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, strContent, False, True)
        End Function

        ''' <summary>Append a ID to sub-group-list</summary>
        Public Function AddIDToSubGroups(ByVal iSubGroup As Integer) As Boolean
            ' The first added ID creates the list, so callers need not initialise it.
            If (liSubGroups Is Nothing) Then
                liSubGroups = New List(Of Integer)()
                liSubGroups.Add(iSubGroup)
                Return True
            End If
            ' A linear scan rejects duplicates without changing the list. With {4, 9}, adding 9
            ' returns False, while adding 2 gives {4, 9, 2} and True.
            For Each iExistingSubGroup As Integer In liSubGroups
                If (iExistingSubGroup = iSubGroup) Then
                    Return False
                End If
            Next
            liSubGroups.Add(iSubGroup)
            Return True
        End Function

        ''' <summary>Returns given List as string with : as seperators</summary>
        Private Function ConvertListToString(ByVal liToConvert As List(Of Integer)) As String
            Dim res As New System.Text.StringBuilder

            ' Nothing maps to an empty string, which ParseStringToList maps back to Nothing.
            If (liToConvert Is Nothing) Then
                Return String.Empty
            End If
            For i As Integer = 0 To liToConvert.Count - 1
                res.Append(liToConvert(i))
                ' The separator is written only between items. {5} gives "5" and {5, 8} gives
                ' "5:8", with no trailing colon for the parser to misread.
                If (i <> (liToConvert.Count - 1)) Then
                    res.Append(":"c)
                End If
            Next
            Return res.ToString
        End Function

    End Class

End Namespace
