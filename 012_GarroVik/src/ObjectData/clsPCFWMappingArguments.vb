' Defines a persistable mapping-argument record: attributes on its properties map them to table
' columns, and shared fields carry foreign-key descriptors to the mapping, rules and firmware
' tables. Each mapped property reads and writes through the field o, which starts as Me but can be
' pointed at another build instance, so one object shows whichever build is active. Builds live in
' a clsBuildListHelper, created by addBuildToSL or setBuildsList; that helper must exist before a
' build is selected or toXML is called. toXML joins the XML of all stored builds.
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData


    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.PCFWMappingArgument)> _
    Public Class clsPCFWMappingArguments
        Implements ISerializationInterface, IBuildNr


#Region "Foreign Keys"

        ''' <summary>
        ''' These shared fields are not read or written here; each carries a foreign-key descriptor
        ''' naming the column, the referenced table and its ID column.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_PC_FW_MappingID", enTableNames.PCFWMapping, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKParameter_ext As Object

        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_P_RulesID", enTableNames.Rules, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFK_FWParameter As Object

        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFK_Firmware As Object

#End Region

#Region "Declarations"

        Private intID As Integer
        Private intArgumentID As Integer
        Private intOrder As Integer
        Private oFWParameterSetDetail As clsParameterSetDetail

#End Region

#Region "Propterties"

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.PCFWMappingArgument, True)> _
        Public Property ID() As Integer Implements IBuildNr.ID
            Get
                Return o.intID
            End Get
            Set(ByVal value As Integer)
                o.intID = value
            End Set
        End Property

        <clsFieldDescriptor("A_Parameter_argID", GetType(Integer), -1, False, enTableNames.PCFWMappingArgument, True)> _
        Public Property ArgumentID() As Integer
            Get
                Return o.intArgumentID
            End Get
            Set(ByVal value As Integer)
                o.intArgumentID = value
            End Set
        End Property

        <clsFieldDescriptor("A_Order", GetType(Integer), -1, False, enTableNames.PCFWMappingArgument, False)> _
        Public Property Order() As Integer
            Get
                Return o.intOrder
            End Get
            Set(ByVal value As Integer)
                o.intOrder = value
            End Set
        End Property

        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.PCFWMapping, True)> _
        Public Property FK_FirmwareID() As Integer
            Get
                Return o.intFK_FirmwareID
            End Get
            Set(ByVal value As Integer)
                o.intFK_FirmwareID = value
            End Set
        End Property

        Private _oArgument As Object
        Private _oArgumentType As Type


        Private intFK_FirmwareID As Integer


#Region "Build infrastructure"

        Private oActualBuildObject As clsPCFWMappingArguments


        'SL for changeing btween different builds of this object
        Private oBuildNrListHelper As clsBuildListHelper
        Private intBuildNr As Integer = 0

#End Region

        ''' <summary>
        ''' Redirection target for every mapped property; setActiveBaseObject and
        ''' setActiveBaseObjectLastBuildNr replace it with the chosen build, after which gets and
        ''' sets touch that build's fields instead of this instance's.
        ''' </summary>
        Private o As clsPCFWMappingArguments = Me

#End Region

#Region "Functions"

        ''' <summary>
        ''' Stores GetType(T), the compile-time type argument, not the runtime type, so
        ''' setArgument(Of Object)(5) records Object while setArgument(5) records Int32; these
        ''' fields are used directly on Me, not through o, so switching builds leaves them
        ''' unchanged.
        ''' </summary>
        Public Sub setArgument(Of T)(ByVal oArgument As T)

            _oArgument = oArgument
            _oArgumentType = GetType(T)

        End Sub

        Public Function getArgumentType() As Type
            Return _oArgumentType
        End Function

        Public Function getArgument() As Object
            Return _oArgument
        End Function

#Region "Build Nr Functions"

        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, True, enTableNames.PCFWMappingArgument, False)> _
        Public Property BuildNr() As Integer Implements IBuildNr.BuildNr
            Get
                Return o.intBuildNr
            End Get
            Set(ByVal value As Integer)
                o.intBuildNr = value
            End Set
        End Property

        ''' <summary>
        ''' Creates the helper on first use, so builds can be added to a fresh object without
        ''' calling setBuildsList first.
        ''' </summary>
        Public Sub addBuildToSL(ByVal oObject As IBuildNr) Implements IBuildNr.addBuildToSL
            If oBuildNrListHelper Is Nothing Then
                oBuildNrListHelper = New clsBuildListHelper
            End If
            oBuildNrListHelper.addBuildToSL(oObject)
        End Sub

        ''' <summary>
        ''' Does nothing when no helper has been created yet.
        ''' </summary>
        Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
            If oBuildNrListHelper IsNot Nothing Then
                oBuildNrListHelper.clearBuildsSL()
            End If
        End Sub

        Public Sub removeBuildFromSL(ByVal oObject As ObjectData.IBuildNr) Implements IBuildNr.removeBuildFromSL
            If oBuildNrListHelper IsNot Nothing Then
                oBuildNrListHelper.removeBuildFromSL(oObject)
            End If
        End Sub

        ''' <summary>
        ''' Always builds a new helper, so builds added earlier through addBuildToSL are dropped in
        ''' favour of the supplied list.
        ''' </summary>
        Public Sub setBuildsList(ByVal oSL As System.Collections.Generic.SortedList(Of Integer, ObjectData.IBuildNr)) Implements ObjectData.IBuildNr.setBuildsList
            oBuildNrListHelper = New clsBuildListHelper
            oBuildNrListHelper.setBuildsList(oSL)
        End Sub

        'Build infrastructure----------------------------------
        Private Sub setActiveBaseObject(ByVal intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
            ' Looks the build up in the helper and makes it the target of all property access.
            oActualBuildObject = oBuildNrListHelper.getBuild(intBuildNr)
            o = oActualBuildObject
        End Sub
        'Build infrastructure----------------------------------

        Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
            ' Same as setActiveBaseObject but takes the helper's last build instead of a numbered
            ' one.
            oActualBuildObject = oBuildNrListHelper.getLastBuild()
            o = oActualBuildObject
        End Sub

        ''' <summary>
        ''' Updating only switches the active build; no field values are copied.
        ''' </summary>
        Public Sub update(ByVal intBuildNr As Integer) Implements IBuildNr.update
            setActiveBaseObject(intBuildNr)
        End Sub

#End Region


        Public Function toXML() As String Implements ISerializationInterface.toXML

            Dim _strXmlHistoryFile As String = ""

            ' Walks every build in the helper's list; with an empty list the result is an empty
            ' string.
            For Each oDevice As clsPCFWMappingArguments In Me.oBuildNrListHelper.getBuildsList().Values

                ' Each build is serialized on its own and appended, so the result is a sequence of
                ' XML fragments with no shared root element.
                _strXmlHistoryFile &= clsXmlHelper.getXmlStringFromObject(oDevice, Nothing, Nothing, Nothing, False, True)

            Next

            Return _strXmlHistoryFile
        End Function


#End Region

    End Class

End Namespace
