' Defines persistable parameter data objects whose storage mapping is declared through class,
' field and foreign-key descriptor attributes, and which turn themselves into XML through
' clsXmlHelper. clsPCCDummy is a single flat record. clsPCDefaultValue and clsPCListOfValueElement
' implement IBuildNr: every property reads and writes through a private field o, which starts as
' the instance itself and can be redirected to a build object held in a clsBuildListHelper. On
' those two classes, builds must be supplied with addBuildToSL or setBuildsList before a build is
' activated or toXML is called, because both dereference the helper. The typed default and list
' values keep a parallel string copy that serves as the fallback when the resolved type matches
' none of the typed fields.
Imports System.ComponentModel
Imports Garrovik.SQLDBXMLStore
Imports System.Text

Namespace ObjectData

    ''' <summary>
    ''' Record mapped to the PCCDummy table that holds only an ID. Its two shared foreign-key fields
    ''' are never assigned in this class; their XML-scoped descriptors declare relations to a
    ''' control box and to a parent parameter group.
    ''' </summary>
    <Serializable()> _
<SQLDBXMLStore.clsClassDescriptorAttribut(enTableNames.PCCDummy)> _
    Public Class clsPCCDummy
        Implements SQLDBXMLStore.ISerializationInterface

#Region "Declarations PrivatA FK's"
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.XML, "FK_ControlBoxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, True, "ID")> Private Shared oFKControlbox
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.XML, "ParentID", enTableNames.PCParameterGroup, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, True, "ID")> Private Shared oParentParamGroup
#End Region

#Region " Declarations Private "
        Private intID As Integer
#End Region

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.PCParameterDefinition, True)> _
        Public Property ID() As Integer
            Get
                Return Me.intID
            End Get
            Set(ByVal value As Integer)
                Me.intID = value
            End Set
        End Property

        ''' <summary>
        ''' The helper renders this single instance, and the closing tag for the runtime type is
        ''' appended after it. Unlike toXML in the build-aware classes below, the last helper flag
        ''' is False and no builds list is consulted.
        ''' </summary>
        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim retSb As New System.Text.StringBuilder
            retSb.Append(clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False))
            retSb.Append(clsXmlHelper.getClosingTagFromObject(Me.GetType))
            Return retSb.ToString
        End Function
    End Class
    ''' <summary>
    ''' Repräsentiert einen DefaultValue eines Parameters der PC's.
    ''' </summary>
    <Serializable()> _
<SQLDBXMLStore.clsClassDescriptorAttribut(enTableNames.PCParameterDefaultValue)> _
    Public Class clsPCDefaultValue
        Implements SQLDBXMLStore.ISerializationInterface, IBuildNr

#Region "Declarations PrivatA FK's"
        ''' <summary>
        ''' Shared fields that are never assigned and hold no per-instance data. Their ANY-scope
        ''' descriptors declare FK_FirmwareID as referring to Firmware.ID and FK_Parameter_extID as
        ''' referring to the extended parameter table's ID.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_FirmwareID
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Parameter_extID", enTableNames.PCParameterExtended, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_Parameter_extID
#End Region

#Region "Declaration private"
        Private intID As Integer
        ''' <summary>
        ''' An empty nullable means that typed form was never assigned, which
        ''' getCalculatedDefaultValueType relies on to infer a type. The field behind the "Byte"
        ''' form is a UInteger.
        ''' </summary>
        Private decDefaultValue As Nullable(Of Decimal)
        Private bDefaultValue As Nullable(Of Boolean)
        Private btDefaultValue As Nullable(Of UInteger)
        Private intArrayIndex As Integer
        Private intArrayIndex_X As Integer
        Private intArrayIndex_Y As Integer

        Private intOrder As Integer
        Private intFK_Parameter_extID As Nullable(Of Integer)
        Private oPCParameterGeneric As clsPCParameterGeneric
        ''' <summary>
        ''' String copy of the last typed default set through one of the three typed setters. It is
        ''' returned by the string and object getters when the resolved type is none of Boolean,
        ''' Byte or Decimal.
        ''' </summary>
        Private strDefaultValue As String = ""
#End Region

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DefaultValue, True)> _
        Public Property ID() As Integer Implements IBuildNr.ID
            Get
                ' Goes through o, so this reads and writes the active build's ID, which is not
                ' necessarily this instance's own field.
                Return Me.o.intID
            End Get
            Set(ByVal value As Integer)
                Me.o.intID = value
            End Set
        End Property

        <clsFieldDescriptor("DefaultValue_Dec", GetType(Decimal), Nothing, False, enTableNames.DefaultValue, False)> _
        Public Property DefaultValueDec() As Decimal
            Get
                ' An unset decimal reads as 0, so an explicit zero cannot be told apart from no
                ' value through this property.
                If Me.o.decDefaultValue.HasValue Then
                    Return Me.o.decDefaultValue.Value
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Decimal)
                ' Setting keeps the string copy in step: 12.5D stores 12.5 in the nullable and its
                ' culture-formatted text in strDefaultValue. The other typed fields are left
                ' untouched, so several forms can hold values at once, and the type inference then
                ' picks by priority.
                Me.o.decDefaultValue = value
                Me.o.strDefaultValue = value.ToString
            End Set
        End Property

        <clsFieldDescriptor("DefaultValue_Bool", GetType(Boolean), Nothing, False, enTableNames.DefaultValue, False)> _
        Public Property DefaultValueBool() As Boolean
            Get
                If Me.o.bDefaultValue.HasValue Then
                    Return Me.o.bDefaultValue.Value
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                ' Same pattern as the decimal setter: True is stored in the nullable and "True" in
                ' the string copy.
                Me.o.bDefaultValue = value
                Me.o.strDefaultValue = value.ToString
            End Set
        End Property

        <clsFieldDescriptor("DefaultValue_Byte", GetType(UInteger), Nothing, False, enTableNames.DefaultValue, False)> _
        Public Property DefaultValueByte() As UInteger
            Get
                If Me.o.btDefaultValue.HasValue Then
                    Return Me.o.btDefaultValue.Value
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As UInteger)
                ' Same pattern for the UInteger form: 7 becomes "7" in strDefaultValue.
                Me.o.btDefaultValue = value
                Me.o.strDefaultValue = value.ToString
            End Set
        End Property

        <clsFieldDescriptor("ArrayIndex", GetType(Integer), -1, False, enTableNames.DefaultValue)> _
   Public Property ArrayIndex() As Integer
            Get
                Return Me.o.intArrayIndex
            End Get
            Set(ByVal value As Integer)
                Me.o.intArrayIndex = value
            End Set
        End Property

        ''' <summary>
        ''' X and Y are stored independently of ArrayIndex; nothing here keeps the three consistent.
        ''' </summary>
        <clsFieldDescriptor("ArrayIndex_X", GetType(Integer), -1, False, enTableNames.DefaultValue)> _
        Public Property ArrayIndex_X() As Integer
            Get
                Return Me.o.intArrayIndex_X
            End Get
            Set(ByVal value As Integer)
                Me.o.intArrayIndex_X = value
            End Set
        End Property

        <clsFieldDescriptor("ArrayIndex_Y", GetType(Integer), -1, False, enTableNames.DefaultValue)> _
        Public Property ArrayIndex_Y() As Integer
            Get
                Return Me.o.intArrayIndex_Y
            End Get
            Set(ByVal value As Integer)
                Me.o.intArrayIndex_Y = value
            End Set
        End Property

        <clsFieldDescriptor("ArrayIndex", GetType(Integer), -1, False, enTableNames.DefaultValue)> _
        Private Property Order() As Integer
            Get
                Return Me.o.intOrder
            End Get
            Set(ByVal value As Integer)
                Me.o.intOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Property über welche die Parameter Extensions im XML über Index zugewiesen werden können
        ''' </summary>
        ''' <remarks>Integer</remarks>
        <clsFieldDescriptor("FK_Parameter_extID", GetType(Integer), -1, False, enTableNames.DefaultValue, True)> _
        Public Property FK_Parameter_extID() As Integer
            Get
                ' Must be assigned before it is read. Value on an empty Nullable throws
                ' InvalidOperationException, and the field starts empty on a new instance.
                Return Me.o.intFK_Parameter_extID.Value
            End Get
            Set(ByVal value As Integer)
                Me.o.intFK_Parameter_extID = value
            End Set
        End Property


        ''' <summary>
        ''' Referenz auf Parameterdefinition in FundamentalObjekt beim Erstellen im XML
        ''' </summary>
        Public Property PCParameterGeneric() As clsPCParameterGeneric
            Get
                ' Plain object reference with no field descriptor, unlike the mapped properties.
                ' When set, it decides DefaultValueType instead of the stored values.
                Return Me.o.oPCParameterGeneric
            End Get
            Set(ByVal value As clsPCParameterGeneric)
                Me.o.oPCParameterGeneric = value
            End Set
        End Property


        ''' <summary>
        ''' Wird nur noch benötigt,solange dass Paradegroupdialog alles mit "ALTEM" System arbeitet
        ''' </summary>
        Public ReadOnly Property DefaultValueType() As Type
            Get
                ' A linked parameter definition wins, so its PCValueType is used even if the
                ' stored typed fields disagree. Only when there is no link is the type inferred
                ' from which nullable holds a value.
                If Not Me.PCParameterGeneric Is Nothing Then
                    Return Me.PCParameterGeneric.PCValueType
                Else
                    Return getCalculatedDefaultValueType()
                End If

            End Get
        End Property

        ''' <summary>
        ''' Wird nur noch benötigt,solange dass Paradegroupdialog alles mit "ALTEM" System arbeitet
        ''' </summary>
        Private Function getCalculatedDefaultValueType() As Type

            ' Checks run in a fixed order when several forms are set: decimal first, then the
            ' UInteger field (reported as Byte), then Boolean. For example, decDefaultValue = 3
            ' together with bDefaultValue = True yields Decimal. With none set the result is
            ' Object, which sends callers to the string copy.
            If Me.o.decDefaultValue.HasValue Then
                Return GetType(Decimal)
            End If
            If Me.o.btDefaultValue.HasValue Then
                Return GetType(Byte)
            End If
            If Me.o.bDefaultValue.HasValue Then
                Return GetType(Boolean)
            End If
            Return GetType(Object)
        End Function

        ''' <summary>
        ''' Gibt den Lovvalue in der Typkompatiblen Art aus
        ''' </summary>
        Public Function getDefaultValueAsString() As String
            ' Dispatches on the resolved type. A PCValueType other than Boolean, Byte or Decimal,
            ' such as Integer, falls through to strDefaultValue. Unset typed fields format as
            ' their getter fallbacks, for example "0" or "False".
            Dim ojType = Me.DefaultValueType
            If ojType Is GetType(Boolean) Then
                Return Me.o.DefaultValueBool.ToString
            End If
            If ojType Is GetType(Byte) Then
                Return Me.o.DefaultValueByte.ToString
            End If
            If ojType Is GetType(Decimal) Then
                Return Me.o.DefaultValueDec.ToString
            End If
            Return Me.o.strDefaultValue
        End Function

        ''' <summary>
        ''' gibt den DefaultValue als Objekt zurück
        ''' </summary>
        Public Function getDefaultValueAsObject() As Object
            ' Same dispatch as the string getter, but returns boxed values. On the Byte branch the
            ' boxed value is a UInteger, not a Byte, which matters to callers that inspect the
            ' runtime type of the result.
            Dim ojType = Me.DefaultValueType
            If ojType Is GetType(Boolean) Then
                Return Me.o.DefaultValueBool
            End If
            If ojType Is GetType(Byte) Then
                Return Me.o.DefaultValueByte
            End If
            If ojType Is GetType(Decimal) Then
                Return Me.o.DefaultValueDec
            End If
            Return Me.o.strDefaultValue
        End Function


#Region " Interface IBuildNr "

        ''' <summary>
        ''' Build number of the active build object. The backing field starts at 0 on every new
        ''' instance.
        ''' </summary>
        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, True, enTableNames.DefaultValue)> _
        Public Property BuildNr() As Integer Implements IBuildNr.BuildNr
            Get
                Return Me.o.intBuildNr
            End Get
            Set(value As Integer)
                Me.o.intBuildNr = value
            End Set
        End Property
        ''' <summary>
        ''' Creates the helper on first use. Besides setBuildsList, this is the only call that gives
        ''' the activation methods and toXML a helper to work with.
        ''' </summary>
        Public Sub addBuildToSL(oObject As IBuildNr) Implements IBuildNr.addBuildToSL
            If Me.oBuildNrListHelper Is Nothing Then
                Me.oBuildNrListHelper = New clsBuildListHelper
            End If
            Me.oBuildNrListHelper.addBuildToSL(oObject)
        End Sub
        Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
            ' Without a helper there are no builds, so clearing and removing silently do nothing.
            If Me.oBuildNrListHelper IsNot Nothing Then Me.oBuildNrListHelper.clearBuildsSL()
        End Sub
        Public Sub removeBuildFromSL(oObject As IBuildNr) Implements IBuildNr.removeBuildFromSL
            If Me.oBuildNrListHelper IsNot Nothing Then Me.oBuildNrListHelper.removeBuildFromSL(oObject)
        End Sub
        Public Sub setBuildsList(oSL As System.Collections.Generic.SortedList(Of Integer, IBuildNr)) Implements IBuildNr.setBuildsList
            ' Always replaces the helper with a new one, so builds added earlier through
            ' addBuildToSL are no longer reachable from this object. Only the passed sorted list
            ' is handed to the new helper.
            Me.oBuildNrListHelper = New clsBuildListHelper
            Me.oBuildNrListHelper.setBuildsList(oSL)
        End Sub
#End Region

#Region " Declarations Private "

        ''' <summary>
        ''' Last build fetched by an activation method. It is kept alongside o, which is the
        ''' reference the properties actually use.
        ''' </summary>
        Private oActualBuildObject As clsPCDefaultValue
        Private oBuildNrListHelper As clsBuildListHelper
        Private intBuildNr As Integer = 0

        ''' <summary>
        ''' Indirection target for every property accessor. It starts as Me, so a fresh instance
        ''' reads and writes its own fields. After activation it points to the chosen build, and
        ''' writes made through this object then change that build's fields, not this instance's.
        ''' </summary>
        Private o As clsPCDefaultValue = Me
#End Region


        ''' <summary>
        ''' Requires the helper to exist, otherwise it throws a NullReferenceException. The build
        ''' returned by getBuild becomes the target of all later property access. Because this
        ''' method is private, outside code reaches it through update or through an IBuildNr
        ''' reference.
        ''' </summary>
        Private Sub setActiveBaseObject(intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
            Me.oActualBuildObject = Me.oBuildNrListHelper.getBuild(intBuildNr)
            Me.o = Me.oActualBuildObject
        End Sub
        Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
            ' Same effect as setActiveBaseObject, but the helper chooses the build instead of the
            ' caller passing a number.
            Me.oActualBuildObject = Me.oBuildNrListHelper.getLastBuild()
            Me.o = Me.oActualBuildObject
        End Sub
        Public Sub update(intBuildNr As Integer) Implements IBuildNr.update
            Me.setActiveBaseObject(intBuildNr)
        End Sub

        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim retSb As New System.Text.StringBuilder

            ' Emits one XML fragment per stored build, in the helper's sorted-list order,
            ' regardless of which build is active. The For Each cast assumes every stored IBuildNr
            ' is a clsPCDefaultValue and fails at run time otherwise. An empty list returns an
            ' empty string, and no closing tag is appended.
            For Each oActualObject As clsPCDefaultValue In Me.oBuildNrListHelper.getBuildsList.Values
                retSb.Append(clsXmlHelper.getXmlStringFromObject(oActualObject, Nothing, Nothing, Nothing, False, True))
            Next
            Return retSb.ToString

        End Function


    End Class
    ''' <summary>
    ''' Liste aller verfügbaren Parameterlayouts der PCCs,Boards
    ''' </summary>
    <Serializable()> _
<SQLDBXMLStore.clsClassDescriptorAttribut(enTableNames.ListOfValue)> _
    Public Class clsPCListOfValueElement
        Implements SQLDBXMLStore.ISerializationInterface, IBuildNr

        ''' <summary>
        ''' Shared field that is never assigned. Its descriptor declares L_PairID as referring to
        ''' LOVPairID in the extended parameter table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "L_PairID", enTableNames.PCParameterExtended, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "LOVPairID")> Private Shared oFK_LOVPairID

#Region "Declaration Private"
        Private intID As Integer
        Private strName As String = ""
        Private strShortname As String = ""
        ''' <summary>
        ''' Unlike in clsPCDefaultValue, the value properties here expose these nullables directly,
        ''' so an unset value reads as Nothing rather than 0 or False.
        ''' </summary>
        Private decValue As Nullable(Of Decimal)
        Private bValue As Nullable(Of Boolean)
        Private btValue As Nullable(Of UInteger)
        Private intPairID As Integer


        Private intOrder As Integer
        Private intFK_Parameter_extID As Integer
        Private strDefaultValue As String = ""

#End Region

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.ListOfValue, True)> _
        Public Property ID() As Integer Implements IBuildNr.ID
            Get
                ' Reads and writes the active build's fields through o, exactly as in
                ' clsPCDefaultValue.
                Return Me.o.intID
            End Get
            Set(ByVal value As Integer)
                Me.o.intID = value
            End Set
        End Property

        <clsFieldDescriptor("L_Name", GetType(String), "", False, enTableNames.ListOfValue)> _
        Public Property Name() As String
            Get
                Return Me.o.strName
            End Get
            Set(ByVal value As String)
                Me.o.strName = value
            End Set
        End Property

        <clsFieldDescriptor("L_Shortname", GetType(String), "", False, enTableNames.ListOfValue)> _
        Public Property ShortName() As String
            Get
                Return Me.o.strShortname
            End Get
            Set(ByVal value As String)
                Me.o.strShortname = value
            End Set
        End Property

        <clsFieldDescriptor("L_Value_Dec", GetType(Decimal), Nothing, False, enTableNames.ListOfValue)> _
        Public Property ValueDec() As Nullable(Of Decimal)
            Get
                If Me.o.decValue.HasValue Then
                    Return CType(Me.o.decValue.Value, Nullable(Of Decimal))
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                Me.o.decValue = value
                ' Only a non-empty assignment refreshes the string copy. Assigning Nothing clears
                ' the typed field but keeps the previous text: setting 4 and then Nothing leaves
                ' ValueDec empty and strDefaultValue as "4".
                If value.HasValue Then
                    Me.o.strDefaultValue = value.ToString
                End If
            End Set
        End Property


        <clsFieldDescriptor("L_Value_Bool", GetType(Boolean), Nothing, False, enTableNames.ListOfValue)> _
        Public Property ValueBool() As Nullable(Of Boolean)
            Get
                If Me.o.bValue.HasValue Then
                    Return CType(Me.o.bValue.Value, Nullable(Of Boolean))
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                Me.o.bValue = value
                ' Same rule as ValueDec: assigning Nothing leaves the string copy unchanged.
                If value.HasValue Then
                    Me.o.strDefaultValue = value.ToString
                End If
            End Set
        End Property
        <clsFieldDescriptor("L_Value_Byte", GetType(UInteger), Nothing, False, enTableNames.ListOfValue)> _
        Public Property ValueByte() As Nullable(Of UInteger)
            Get
                If Me.o.btValue.HasValue Then
                    Return CType(Me.o.btValue.Value, Nullable(Of UInteger))
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Nullable(Of UInteger))
                Me.o.btValue = value
                ' Same rule as ValueDec, applied to the UInteger field.
                If value.HasValue Then
                    Me.o.strDefaultValue = value.ToString
                End If
            End Set
        End Property


        ''' <summary>
        ''' Property über welche die Parameter Extensions im XML über Index zugewiesen werden können
        ''' </summary>
        ''' <remarks>Integer</remarks>
        <clsFieldDescriptor("L_PairID", GetType(Integer), -1, True, enTableNames.ListOfValue, True)> _
        Public Property PairID() As Integer
            Get
                Return Me.o.intPairID
            End Get
            Set(ByVal value As Integer)
                Me.o.intPairID = value
            End Set
        End Property

        <clsFieldDescriptor("L_Order", GetType(Integer), -1, False, enTableNames.ListOfValue, True)> _
        Public Property Order() As Integer
            Get
                Return Me.o.intOrder
            End Get
            Set(ByVal value As Integer)
                Me.o.intOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt anhand der bestückten Properties den Typ zurück
        ''' </summary>
        Public Function getCalculatedLOVValueType() As Type
            ' The check order differs from clsPCDefaultValue: decimal first, then Boolean, then
            ' the UInteger field reported as Byte. For example, bValue = False with btValue = 7
            ' gives Boolean, because a False value still counts as set.
            If Me.o.decValue.HasValue Then
                Return GetType(Decimal)
            End If
            If Me.o.bValue.HasValue Then
                Return GetType(Boolean)
            End If
            If Me.o.btValue.HasValue Then
                Return GetType(Byte)
            End If
            Return GetType(Object)
        End Function

        ''' <summary>
        ''' Gibt den Lovvalue in der Typkompatiblen Art aus
        ''' </summary>
        Public Function getLOVValueAsString(oLOVType As Type) As String
            ' Formats by the caller-supplied type rather than the element's own, so a whole list
            ' can be rendered with one type. If the matching typed value is empty,
            ' Nullable.ToString yields an empty string. For example, passing Decimal for an
            ' element that has only bValue set returns "". Any other type returns the string copy.
            If oLOVType Is GetType(Boolean) Then
                Return Me.o.ValueBool.ToString
            End If
            If oLOVType Is GetType(Decimal) Then
                Return Me.o.ValueDec.ToString
            End If
            If oLOVType Is GetType(Byte) Then
                Return Me.o.ValueByte.ToString
            End If
            Return Me.o.strDefaultValue
        End Function

        ''' <summary>
        ''' Gibt den Lovvalue in der Typkompatiblen Art aus
        ''' </summary>
        Private Function getLOVValueAsString() As String
            ' Same formatting, but with the type inferred from this element's own values. An
            ' element with only btValue = 7 returns "7".
            Dim ojType = Me.getCalculatedLOVValueType
            If ojType Is GetType(Boolean) Then
                Return Me.o.ValueBool.ToString
            End If
            If ojType Is GetType(Decimal) Then
                Return Me.o.ValueDec.ToString
            End If
            If ojType Is GetType(Byte) Then
                Return Me.o.ValueByte.ToString
            End If
            Return Me.o.strDefaultValue
        End Function

        ''' <summary>
        ''' Build number of the active build, stored in the ListOfValue table. The backing field
        ''' starts at 0.
        ''' </summary>
        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, True, enTableNames.ListOfValue)> _
        Public Property BuildNr() As Integer Implements IBuildNr.BuildNr
            Get
                Return Me.o.intBuildNr
            End Get
            Set(value As Integer)
                Me.o.intBuildNr = value
            End Set
        End Property
        ''' <summary>
        ''' Same build-list handling as in clsPCDefaultValue: the helper is created on first add,
        ''' and clear and remove do nothing without one.
        ''' </summary>
        Public Sub addBuildToSL(oObject As IBuildNr) Implements IBuildNr.addBuildToSL
            If Me.oBuildNrListHelper Is Nothing Then
                Me.oBuildNrListHelper = New clsBuildListHelper
            End If
            Me.oBuildNrListHelper.addBuildToSL(oObject)
        End Sub
        Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
            If Me.oBuildNrListHelper IsNot Nothing Then Me.oBuildNrListHelper.clearBuildsSL()
        End Sub
        Public Sub removeBuildFromSL(oObject As IBuildNr) Implements IBuildNr.removeBuildFromSL
            If Me.oBuildNrListHelper IsNot Nothing Then Me.oBuildNrListHelper.removeBuildFromSL(oObject)
        End Sub
        Public Sub setBuildsList(oSL As System.Collections.Generic.SortedList(Of Integer, IBuildNr)) Implements IBuildNr.setBuildsList
            ' Discards any helper filled earlier and keeps only the passed list.
            Me.oBuildNrListHelper = New clsBuildListHelper
            Me.oBuildNrListHelper.setBuildsList(oSL)
        End Sub


#Region " Declarations Private "

        Private oActualBuildObject As clsPCListOfValueElement
        Private oBuildNrListHelper As clsBuildListHelper
        Private intBuildNr As Integer = 0

        ''' <summary>
        ''' Starts as Me and is redirected to the activated build, so every accessor above follows
        ''' the active build.
        ''' </summary>
        Private o As clsPCListOfValueElement = Me
#End Region


        ''' <summary>
        ''' Requires the helper to exist. The fetched build becomes the target of all later property
        ''' access.
        ''' </summary>
        Private Sub setActiveBaseObject(intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
            Me.oActualBuildObject = Me.oBuildNrListHelper.getBuild(intBuildNr)
            Me.o = Me.oActualBuildObject
        End Sub
        Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
            Me.oActualBuildObject = Me.oBuildNrListHelper.getLastBuild()
            Me.o = Me.oActualBuildObject
        End Sub
        Public Sub update(intBuildNr As Integer) Implements IBuildNr.update
            Me.setActiveBaseObject(intBuildNr)
        End Sub

        ''' <summary>
        ''' Gibt den kurznamen zurück
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Returns the active build's short name, so anything that renders the element through
            ' ToString shows ShortName. That is an empty string until a value is assigned.
            Return Me.o.ShortName
        End Function

        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim retSb As New System.Text.StringBuilder

            ' One fragment per stored build, in sorted-list order. Every stored item must be a
            ' clsPCListOfValueElement for the cast to succeed, and a helper must exist before this
            ' is called.
            For Each oActualObject As clsPCListOfValueElement In Me.oBuildNrListHelper.getBuildsList.Values
                retSb.Append(clsXmlHelper.getXmlStringFromObject(oActualObject, Nothing, Nothing, Nothing, False, True))
            Next
            Return retSb.ToString

        End Function

    End Class

End Namespace
