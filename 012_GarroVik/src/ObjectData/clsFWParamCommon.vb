' Holds one firmware parameter record and turns it into XML for the store. The record covers its
' database columns, its bit layout (sign, bit count, offset, alignment), its array kind and sizes,
' its child parameters and its padding per array index. Most stored values are read and written
' through the field o. That field starts as this instance, and setActiveBaseObject or
' setActiveBaseObjectLastBuildNr point it at another build object from the builds list, so one
' object can show whichever build is selected. The array kind and the sign each exist as a char
' and an enum, and their setters keep each pair in step. Setting Firmware recomputes ArraySize,
' and toXML writes out every build in the list together with its children.
Imports System.Text
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData

<Serializable()> _
<clsClassDescriptorAttribut(Garrovik.SQLDBXMLStore.enTableNames.FirmwareParameter)> _
Public Class clsFWParamCommon
    Implements SQLDBXMLStore.ISerializationInterface
    Implements IBuildNr
    Implements IArrayParameter

    'Descriptors for cascading XML-Serializing
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.Any, "FK_FirmwareID", SQLDBXMLStore.enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFK_FP_Firmware As Object 'empty intentionally for reflection cascaded XML-serialization
    ''' <summary>
    ''' The FK attributes on these shared fields carry the relation metadata: the local column, the
    ''' target table and the target key "ID". The field values themselves are never read.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.Any, "FK_ParametergroupID", SQLDBXMLStore.enTableNames.FWParameterGroup, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFKParamgroup As Object 'empty intentionally for reflection cascaded XML-serialization
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.Any, "ParentID", SQLDBXMLStore.enTableNames.FirmwareParameter, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oParentParamCommon As Object 'empty intentionally for reflection cascaded XML-serialization
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.Any, "FK_StructID", SQLDBXMLStore.enTableNames.FirmwareStruct, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFK_Struct_Firmware As Object 'empty intentionally for reflection cascaded XML-serialization

    ''' <summary>
    ''' The database columns below are reached through o, so after a build switch they belong to the
    ''' active build object and not to this instance.
    ''' </summary>
    Private intID As Integer
    Private intFWStructID As Integer
    Private intParentID As Integer
    Private strDescription As String
    Private intFK_FirmwareID As Integer

    Private oFirmware As clsFirmware = Nothing

    Private iParameterType As Integer
    Private intOrder As Integer
    ''' <summary>
    ''' Only stored and returned here. Nothing in this class uses it to compute sizes.
    ''' </summary>
    Private intContainer_Size As Integer 'Media 0 == HD, 1 == FPGA, 2 == FLASH, choosingthe size of the occupied memory: 2008, 1704, 1206
    ''' <summary>
    ''' When set, the getters of SignedChr, SignedEn and (except for BITVECTOR) Bitcount return the
    ''' struct's values instead of the local fields.
    ''' </summary>
    Private oStruct As clsFWStruct 'Structure-Information from Signed-/Unsigned-UnitWidth field

    '---Struct fields from clsFWStruct, defined here for BinarySerialization
    Private chrSigned As Char
    ''' <summary>
    ''' Kept as the enum twin of chrSigned. The two setters keep them matching.
    ''' </summary>
    Private oSignedEn As enSigned
    Private intBitcount As Integer
    Private intBitoffset As Integer
    Private intAlignment As Integer
    '---Struct fields End

    Private chrArray As Char = Nothing
    ''' <summary>
    ''' Enum twin of chrArray, kept in step by the ArrayChar and ArrayEn setters. These two fields
    ''' are accessed through Me, not o, so a build switch leaves them on this instance.
    ''' </summary>
    Private oArray As enParameterarray

    ''' <summary>
    ''' Written only by the Firmware setter, through getArraySizeForParameter.
    ''' </summary>
    Private intArraySize As Integer = 1
    ''' <summary>
    ''' Both dimensions default to 1, and their setters never store less than 1, so
    ''' IsMultiDimensional is false until one of them exceeds 1.
    ''' </summary>
    Private intArraySize_X As Integer = 1
    Private intArraySize_Y As Integer = 1
    ''' <summary>
    ''' Used as the element count for NUMERIC arrays and for unknown array kinds. The setter clamps
    ''' it to at least 1.
    ''' </summary>
    Private intArraySizeNumeric As Integer = 1

    ''' <summary>
    ''' Child parameters of a complex parameter. It may be Nothing, and every reader here checks for
    ''' that before use.
    ''' </summary>
    Private lstFWParamCommon As List(Of clsFWParamCommon)

    Private intFWMinValueOfDataDefinition As Long = 0
    Private intFWMaxValueOfDataDefinition As Long = 0
    Private oFWParamCommon As clsFWParamCommon

    '---for ISerializableInterface
    Private oActualBuildObject As clsFWParamCommon
    ''' <summary>
    ''' Created on the first addBuildToSL call or replaced by setBuildsList. The build-switching
    ''' methods and toXML need it to exist.
    ''' </summary>
    Private oBuildNrListHelper As clsBuildListHelper   'Helper class for buildnr-methods
    Private intBuildNr As Integer = 0

    ''' <summary>
    ''' Properties that go through o follow the active build, while members that use Me directly
    ''' (array kind and sizes, child list, padding) always stay on this instance.
    ''' </summary>
    Private o As clsFWParamCommon = Me 'Hilfsvariable fuer Build-Handling, verweist immer auf das aktuelle Build-Objekt
    '---

    Public Sub New()
        ' The field initializer has already created a dictionary, so this call only replaces it
        ' with another empty one.
        clearPaddingByteTable()
    End Sub

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, SQLDBXMLStore.enTableNames.FirmwareParameter, True)> _
    Public Property ID() As Integer Implements IBuildNr.ID
        Get
            Return o.intID
        End Get
        Set(ByVal value As Integer)
            o.intID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.FirmwareParameter, True)> _
    Public Property FK_FirmwareID() As Integer
        Get
            Return o.intFK_FirmwareID
        End Get
        Set(ByVal value As Integer)
            o.intFK_FirmwareID = value
        End Set
    End Property

    Public Property Firmware As clsFirmware 'Firmware Object reverse assigned at import
        Get
            Return o.oFirmware
        End Get
        Set(value As clsFirmware)
            o.oFirmware = value
            ' ArraySize is recomputed from this instance's ArrayEn using the firmware just stored.
            ' For firmware-dependent kinds such as MOTORGROUP the value must not be Nothing,
            ' because its counts are read directly.
            Me.ArraySize = Me.getArraySizeForParameter(Me.Firmware)
        End Set
    End Property 'reverse assigned

    <clsFieldDescriptor("Container_Size", GetType(Integer), -1, True, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property Container_Size() As Integer
        Get
            Return o.intContainer_Size
        End Get
        Set(ByVal value As Integer)
            o.intContainer_Size = value
        End Set
    End Property

    <clsFieldDescriptor("P_Description", GetType(String), "", False, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property Description() As String
        Get
            Return o.strDescription
        End Get
        Set(ByVal value As String)
            o.strDescription = value
        End Set
    End Property

    <clsFieldDescriptor("FK_StructID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.FirmwareParameter, True)> _
    Public Property FKStructID() As Integer
        Get
            Return o.intFWStructID
        End Get
        Set(ByVal value As Integer)
            o.intFWStructID = value
        End Set
    End Property


    <clsFieldDescriptor("ParentID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.FirmwareParameter, True)> _
    Public Property ParentID() As Integer
        Get
            Return o.intParentID
        End Get
        Set(ByVal value As Integer)
            o.intParentID = value
        End Set
    End Property
    Public ReadOnly Property IsChildrenOfComplexParameter As Boolean
        Get
            ' True for any ParentID other than -1 and 0, so both of those values mean a top-level
            ' parameter.
            Return Not Me.ParentID.Equals(-1) And Not Me.ParentID.Equals(0)
        End Get
    End Property

    '=== used by firmware-scan ===
    'in the next line 3 read-only - properties are defined, 
    'always take from the variable, if the Struct-property is defined, 
    'else take it from the member-variables, which contain the data 
    'before the struct-property was set.

    <clsFieldDescriptor("Signed_Number", GetType(Char), "U"c, False, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property SignedChr() As Char Implements IArrayParameter.SignedChr
        Get
            ' A stored chrSigned is hidden as long as a struct is attached, and it shows again if
            ' Struct is set back to Nothing.
            If o.oStruct Is Nothing Then
                Return o.chrSigned
            Else
                Return o.oStruct.SignedChr
            End If

        End Get
        Set(value As Char)
            ' SignedChr and SignedEn set each other. The inequality checks end the exchange as
            ' soon as the stored char matches. The match is case-sensitive: only "S"
            ' and "U" map to a sign, and any other char gives NOT_SPECIFIED.
            o.chrSigned = value
            Select Case value.ToString
                Case "S"
                    ' This compares with the SignedEn getter, which may report the struct's value.
                    ' In that case the setter still runs and updates oSignedEn.
                    If o.SignedEn <> enSigned.SIGNED Then
                        o.SignedEn = enSigned.SIGNED
                    End If
                Case "U"
                    If o.SignedEn <> enSigned.UNSIGNED Then
                        o.SignedEn = enSigned.UNSIGNED
                    End If
                Case Else
                    If Not enSigned.NOT_SPECIFIED = o.SignedEn Then
                        o.SignedEn = enSigned.NOT_SPECIFIED
                    End If
            End Select
        End Set
    End Property

    Public Property SignedEn() As enSigned Implements IArrayParameter.SignedEn
        Get
            If o.oStruct Is Nothing Then
                Return o.oSignedEn
            Else
                Return o.oStruct.SignedEn
            End If
        End Get
        Set(value As enSigned)
            o.oSignedEn = value
            Select Case value
                Case enSigned.SIGNED
                    If o.chrSigned <> "S" Then
                        o.SignedChr = "S"c
                    End If
                Case enSigned.UNSIGNED
                    If o.chrSigned <> "U" Then
                        o.SignedChr = "U"c
                    End If
                Case Else
                    ' Any enum value other than SIGNED or UNSIGNED normalizes the char to a space.
                    ' For example, setting SignedChr to "x" while oSignedEn is SIGNED switches the
                    ' enum to NOT_SPECIFIED, which then overwrites "x" with " ". If the enum was
                    ' already NOT_SPECIFIED, "x" stays.
                    If o.chrSigned.ToString <> " " Then
                        o.SignedChr = " "c
                    End If
            End Select
        End Set
    End Property

    <clsFieldDescriptor("Bitcount", GetType(Integer), 0, False, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property Bitcount() As Integer Implements IArrayParameter.Bitcount
        Get
            ' BITVECTOR parameters always use their own bit count, even with a struct attached.
            ' Other types use the struct's count when one exists.
            If o.ParameterTypeEn = enParameterDataType.BITVECTOR Then
                Return o.intBitcount
            ElseIf o.oStruct Is Nothing Then
                Return o.intBitcount
            Else
                Return o.oStruct.Bitcount
            End If

        End Get
        Set(ByVal value As Integer)
            ' Only the local field is written. For a non-BITVECTOR parameter with a struct, the
            ' getter keeps returning the struct's count.
            o.intBitcount = value
        End Set
    End Property

    <clsFieldDescriptor("Bitoffset", GetType(Integer), 0, False, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property Bitoffset() As Integer
        Get
            Return o.intBitoffset
        End Get
        Set(ByVal value As Integer)
            o.intBitoffset = value
        End Set
    End Property

    <clsFieldDescriptor("Alignment", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property Alignment() As Integer
        Get
            Return o.intAlignment
        End Get
        Set(ByVal value As Integer)
            o.intAlignment = value
        End Set
    End Property

    Public ReadOnly Property HasAlignment As Boolean
        Get
            ' GENERAL and BITFIELD report alignment wherever they sit. Other types report it only
            ' at top level. For example, a BITVECTOR with Alignment 4 and ParentID 7 gives False.
            Select Case Me.ParameterTypeEn
                Case enParameterDataType.GENERAL, enParameterDataType.BITFIELD
                    ' An alignment of 1 or less counts as no alignment, and that includes the
                    ' descriptor default of -1.
                    Return (Me.Alignment > 1)
                Case Else
                    If Me.IsChildrenOfComplexParameter Then
                        Return False
                    Else
                        Return Me.Alignment > 1
                    End If
            End Select
        End Get
    End Property
    '======================================

    <clsFieldDescriptor("FK_F_Parameter_Type", GetType(Integer), 0, False, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property ParameterType() As Integer
        Get
            Return o.iParameterType
        End Get
        Set(ByVal value As Integer)
            o.iParameterType = value
        End Set
    End Property

    'if the mapped enum of the variable is used in other projects
    Public Property ParameterTypeEn() As enParameterDataType
        Get
            ' The raw integer is cast without any check, so a stored number that has no enum
            ' member passes through unchanged.
            Return CType(o.iParameterType, enParameterDataType)
        End Get
        Set(ByVal value As enParameterDataType)
            o.iParameterType = value
        End Set
    End Property

    Public ReadOnly Property DatatypeEn() As enFWParameterType
        Get
            Select Case Me.ParameterTypeEn
                Case enParameterDataType.COMPLEX
                    Return enFWParameterType.COMPLEX
                ' COMPLEX maps to COMPLEX and these four bit and general types map to SIMPLE.
                ' Every other stored type number gives NOT_SPECIFIED.
                Case enParameterDataType.BITVECTOR, enParameterDataType.BITFIELD, enParameterDataType.GENERAL, enParameterDataType.BITFIELDCOMPOUND
                    Return enFWParameterType.SIMPLE
                Case Else
                    Return enFWParameterType.NOT_SPECIFIED
            End Select
        End Get
    End Property

    Public Property ArrayChar() As Char Implements IArrayParameter.ArrayParameter
        Get
            Return Me.chrArray
        End Get
        Set(value As Char)
            Me.chrArray = value
            ' The match ignores case, so "c" selects MOTORCHANNEL while the stored char stays
            ' lowercase, because the ArrayEn setter also compares in upper case.
            Select Case value.ToString.ToUpper
                Case "C"
                    If Me.ArrayEn <> enParameterarray.MOTORCHANNEL Then
                        Me.ArrayEn = enParameterarray.MOTORCHANNEL
                    End If
                Case "G"
                    If Me.ArrayEn <> enParameterarray.MOTORGROUP Then
                        Me.ArrayEn = enParameterarray.MOTORGROUP
                    End If
                Case "D"
                    If Me.ArrayEn <> enParameterarray.MFCHANNEL Then
                        Me.ArrayEn = enParameterarray.MFCHANNEL
                    End If
                Case "H"
                    If Me.ArrayEn <> enParameterarray.MFGROUP Then
                        Me.ArrayEn = enParameterarray.MFGROUP
                    End If
                Case "E"
                    If Me.ArrayEn <> enParameterarray.PWMCHANNEL Then
                        Me.ArrayEn = enParameterarray.PWMCHANNEL
                    End If
                Case "I"
                    If Me.ArrayEn <> enParameterarray.PWMGROUP Then
                        Me.ArrayEn = enParameterarray.PWMGROUP
                    End If
                Case "V"
                    If Me.ArrayEn <> enParameterarray.ACTUATORVARIANT Then
                        Me.ArrayEn = enParameterarray.ACTUATORVARIANT
                    End If
                Case "O"
                    If Me.ArrayEn <> enParameterarray.NUMERIC Then
                        Me.ArrayEn = enParameterarray.NUMERIC
                    End If
                Case "N"
                    If Me.ArrayEn <> enParameterarray.NONE Then
                        Me.ArrayEn = enParameterarray.NONE
                    End If
                Case Else
                    'Weitere Fehlbearbeitung abfangen
                    If Me.ArrayEn <> enParameterarray.NUMERIC Then
                        Me.ArrayEn = enParameterarray.NUMERIC
                    End If
            End Select
        End Set
    End Property

    Public Property ArrayEn() As enParameterarray Implements IArrayParameter.ArrayParameterEn
        Get
            Return Me.oArray
        End Get
        Set(value As enParameterarray)
            Me.oArray = value
            Select Case value
                Case enParameterarray.MOTORCHANNEL
                    ' The inequality checks stop the mutual calls between the two setters once the
                    ' char and the enum match.
                    If Me.ArrayChar.ToString.ToUpper <> "C" Then
                        Me.ArrayChar = "C"c
                    End If
                Case enParameterarray.MOTORGROUP
                    If Me.ArrayChar.ToString.ToUpper <> "G" Then
                        Me.ArrayChar = "G"c
                    End If
                Case enParameterarray.MFCHANNEL
                    If Me.ArrayChar.ToString.ToUpper <> "D" Then
                        Me.ArrayChar = "D"c
                    End If
                Case enParameterarray.MFGROUP
                    If Me.ArrayChar.ToString.ToUpper <> "H" Then
                        Me.ArrayChar = "H"c
                    End If
                Case enParameterarray.PWMCHANNEL
                    If Me.ArrayChar.ToString.ToUpper <> "E" Then
                        Me.ArrayChar = "E"c
                    End If
                Case enParameterarray.PWMGROUP
                    If Me.ArrayChar.ToString.ToUpper <> "I" Then
                        Me.ArrayChar = "I"c
                    End If
                Case enParameterarray.ACTUATORVARIANT
                    If Me.ArrayChar.ToString.ToUpper <> "V" Then
                        Me.ArrayChar = "V"c
                    End If
                Case enParameterarray.NUMERIC
                    If Me.ArrayChar.ToString.ToUpper <> "O" Then
                        Me.ArrayChar = "O"c
                    End If
                Case enParameterarray.NONE
                    If Me.ArrayChar.ToString.ToUpper <> "N" Then
                        Me.ArrayChar = "N"c
                    End If
                Case Else
                    ' Any enum value outside the listed kinds is written back as the char "O", the
                    ' same as NUMERIC.
                    If Me.ArrayChar.ToString.ToUpper <> "O" Then
                        Me.ArrayChar = "O"c
                    End If
            End Select
        End Set
    End Property

    Public Property ArraySizeNumeric() As Integer Implements IArrayParameter.ArraySizeNumeric
        Get
            Return Me.intArraySizeNumeric
        End Get
        Set(ByVal value As Integer)
            ' Zero and negative inputs are stored as 1. For example, -3 gives 1, so a NUMERIC
            ' array always has at least one element.
            If value > 0 Then
                Me.intArraySizeNumeric = value
            Else
                Me.intArraySizeNumeric = 1
            End If
        End Set
    End Property

    Public Property ArraySize() As Integer
        Get
            Return o.intArraySize
        End Get
        Private Set(ByVal value As Integer)
            o.intArraySize = value

        End Set
    End Property

    Public ReadOnly Property ArraySize(ByVal oFW As clsFirmware) As Integer
        Get
            ' Computes the size for the given firmware without storing it, unlike the Firmware
            ' setter.
            Return Me.getArraySizeForParameter(oFW)
        End Get
    End Property

    Public Property ArraySize_X() As Integer Implements IArrayParameter.ArraySize_X
        Get
            Return Me.intArraySize_X
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then
                Me.intArraySize_X = value
            Else
                Me.intArraySize_X = 1
            End If
        End Set
    End Property

    Public Property ArraySize_Y() As Integer Implements IArrayParameter.ArraySize_Y
        Get
            Return Me.intArraySize_Y
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then
                Me.intArraySize_Y = value
            Else
                Me.intArraySize_Y = 1
            End If
        End Set
    End Property

    Public ReadOnly Property IsMultiDimensional() As Boolean Implements IArrayParameter.IsMultiDimensional
        Get
            ' One dimension above 1 is enough. For example, X = 4 and Y = 1 gives True.
            If Me.intArraySize_X > 1 Or Me.intArraySize_Y > 1 Then Return True
            Return False
        End Get
    End Property
    <clsFieldDescriptor("P_Order", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property Order() As Integer
        Get
            Return o.intOrder
        End Get
        Set(ByVal value As Integer)
            o.intOrder = value
        End Set
    End Property

    Public Property Struct() As clsFWStruct
        Get
            Return o.oStruct
        End Get
        Set(ByVal value As clsFWStruct)
            o.oStruct = value
        End Set
    End Property

    Public Property FWParamCommonList() As List(Of clsFWParamCommon)
        Get
            Return Me.lstFWParamCommon
        End Get
        Set(ByVal value As List(Of clsFWParamCommon))
            Me.lstFWParamCommon = value
        End Set
    End Property

    Public ReadOnly Property IsStructOfBitField() As Boolean
        Get
            ' Only COMPLEX parameters qualify. A Nothing or empty child list gives False, and so
            ' does a single child of any type other than BITFIELD or BITFIELDCOMPOUND.
            If Me.DatatypeEn <> enFWParameterType.COMPLEX Then
                Return False
            End If
            If Not Me.FWParamCommonList Is Nothing AndAlso Me.FWParamCommonList.Count > 0 Then
                Dim bBitfield As Boolean = True
                For Each item As clsFWParamCommon In Me.FWParamCommonList
                    If Not item.ParameterTypeEn = enParameterDataType.BITFIELD Then
                        If Not item.ParameterTypeEn = enParameterDataType.BITFIELDCOMPOUND Then
                            bBitfield = False
                            Exit For
                        End If
                    End If
                Next
                Return bBitfield
            End If
            Return False
        End Get
    End Property

    Public Function hasPaddingBytes(ByVal iArrayIndex As Integer) As Boolean
        ' An empty table answers False without a key lookup.
        If Not Me.dicPaddingBytes Is Nothing AndAlso Me.dicPaddingBytes.Values.Count > 0 Then
            Return Me.dicPaddingBytes.ContainsKey(iArrayIndex)
        End If
        Return False
    End Function
    Private dicPaddingBytes As New Dictionary(Of Integer, Integer)

    Public Sub clearPaddingByteTable()
        Me.dicPaddingBytes = New Dictionary(Of Integer, Integer)
    End Sub
    ''' <summary>
    ''' Keyed by array index. A second call for the same index replaces the earlier count.
    ''' </summary>
    Public Sub setPaddingBytes(ByVal iArrayIndex As Integer, ByVal iPaddingBytes As Integer)
        If Me.dicPaddingBytes.ContainsKey(iArrayIndex) Then
            Me.dicPaddingBytes.Remove(iArrayIndex)
        End If
        Me.dicPaddingBytes.Add(iArrayIndex, iPaddingBytes) 'only used in binaryscan de- serialization
    End Sub
    Public Function getPaddingNumberOfBytes(ByVal iArrayIndex As Integer) As Integer
        Dim iPaddingNumberOfBytes As Integer = 0
        ' An index with no entry reports 0 padding bytes.
        If Me.dicPaddingBytes.ContainsKey(iArrayIndex) Then
            iPaddingNumberOfBytes = dicPaddingBytes.Item(iArrayIndex)
        End If
        Return iPaddingNumberOfBytes
    End Function

    Public Property FWMinValueOfDataDefinition() As Long
        Get
            Return o.intFWMinValueOfDataDefinition
        End Get
        Set(ByVal value As Long)
            o.intFWMinValueOfDataDefinition = value
        End Set
    End Property
    Public Property FWMaxValueOfDataDefinition() As Long
        Get
            Return o.intFWMaxValueOfDataDefinition
        End Get
        Set(ByVal value As Long)
            o.intFWMaxValueOfDataDefinition = value
        End Set
    End Property

    '============================== Build-defined Section ==============================
    Private Function getArraySizeForParameter(ByVal oFirmware As clsFirmware) As Integer

        Dim iArraySizeInt As Integer = 0
        ' The element count comes from this instance's ArrayEn. NUMERIC and unknown kinds use
        ' ArraySizeNumeric (at least 1), NONE uses 1, and every other kind reads the matching
        ' count from the given firmware.
        Select Case Me.ArrayEn
            Case enParameterarray.NUMERIC
                iArraySizeInt = Me.ArraySizeNumeric
            Case enParameterarray.MOTORGROUP
                iArraySizeInt = oFirmware.Motorgroup
            Case enParameterarray.MOTORCHANNEL
                iArraySizeInt = oFirmware.Motorchannel
            Case enParameterarray.PWMGROUP
                iArraySizeInt = oFirmware.PWMgroup
            Case enParameterarray.PWMCHANNEL
                iArraySizeInt = oFirmware.PWMchannel
            Case enParameterarray.MFGROUP
                iArraySizeInt = oFirmware.MFgroup
            Case enParameterarray.MFCHANNEL
                iArraySizeInt = oFirmware.MFchannel
            Case enParameterarray.ACTUATORVARIANT
                iArraySizeInt = oFirmware.ActuatorVariant
            Case enParameterarray.NONE
                iArraySizeInt = 1
            Case Else
                iArraySizeInt = Me.ArraySizeNumeric
        End Select
        Return iArraySizeInt

    End Function

    <clsFieldDescriptor("BuildNr", GetType(Integer), 0, True, SQLDBXMLStore.enTableNames.FirmwareParameter, False)> _
    Public Property BuildNr() As Integer Implements IBuildNr.BuildNr
        Get
            Return o.intBuildNr
        End Get
        Set(ByVal value As Integer)
            o.intBuildNr = value
        End Set
    End Property

    'Interface-Methods
    Public Overloads Sub addBuildToSL(ByVal oObject As IBuildNr) Implements IBuildNr.addBuildToSL
        ' The helper is created on first use, so builds can be added without calling setBuildsList
        ' first.
        If oBuildNrListHelper Is Nothing Then oBuildNrListHelper = New clsBuildListHelper
        oBuildNrListHelper.addBuildToSL(oObject)
    End Sub
    Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
        ' Before any helper exists, clearing or removing builds does nothing.
        If Not oBuildNrListHelper Is Nothing Then oBuildNrListHelper.clearBuildsSL()
    End Sub
    Public Sub removeBuildFromSL(ByVal oObject As IBuildNr) Implements IBuildNr.removeBuildFromSL
        If Not oBuildNrListHelper Is Nothing Then oBuildNrListHelper.removeBuildFromSL(oObject)
    End Sub
    Public Sub setBuildsList(ByVal oSL As Generic.SortedList(Of Integer, IBuildNr)) Implements IBuildNr.setBuildsList
        ' A new helper replaces any earlier one, so builds added before this call are dropped from
        ' this object.
        oBuildNrListHelper = New clsBuildListHelper
        oBuildNrListHelper.setBuildsList(oSL)
    End Sub
    Private Sub IBuildNr_setActiveBaseObject(ByVal intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
        ' The helper must already hold a list. After this call every o-based property reads and
        ' writes the chosen build object.
        Me.oActualBuildObject = DirectCast(Me.oBuildNrListHelper.getBuild(intBuildNr), clsFWParamCommon)
        Me.o = Me.oActualBuildObject
    End Sub
    Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
        Me.oActualBuildObject = DirectCast(Me.oBuildNrListHelper.getLastBuild, clsFWParamCommon)
        Me.o = Me.oActualBuildObject
    End Sub
    Public Sub update(ByVal intBuildNr As Integer) Implements IBuildNr.update
        ' Updating only switches the active build. No values are copied.
        Me.IBuildNr_setActiveBaseObject(intBuildNr)
    End Sub
    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML

        Dim sbXML As New StringBuilder
        ' A builds list is required here. The builds are visited in the sorted list's key order,
        ' and each one is serialized with its own child list before the strings are joined.
        Dim oEnumerator As IEnumerator(Of IBuildNr) = Me.oBuildNrListHelper.getBuildsList.Values.GetEnumerator()
        While oEnumerator.MoveNext()

            Dim oParameter As clsFWParamCommon = DirectCast(oEnumerator.Current, clsFWParamCommon)
            Dim lstChildren As New ArrayList
            ' Children are taken from each build object's own list, not from the list of the
            ' active build.
            If Not oParameter.lstFWParamCommon Is Nothing Then
                lstChildren.AddRange(oParameter.lstFWParamCommon.ToArray)
            End If
            sbXML.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsFWParamCommon)(oParameter, lstChildren, Nothing, Nothing, False, True))
        End While

        Return sbXML.ToString
    End Function

    Public Function getXmlStruct(ByVal strStruct As String) As String
        Dim strXmlStruct As String = ""
        Dim strXmlParameter As String = ""

        ' Without a struct, the input comes back unchanged and the children are not visited.
        ' strStruct must not be Nothing, because Contains is called on it.
        If Not o.oStruct Is Nothing Then
            strXmlStruct = SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsFWStruct)(o.oStruct, Nothing, Nothing, Nothing, False, True)
            ' A struct's XML is added only once, which prevents duplicates when several parameters
            ' share a struct.
            If Not strStruct.Contains(strXmlStruct) Then
                strStruct &= strXmlStruct
            End If
            If (Not o.lstFWParamCommon Is Nothing) AndAlso (o.lstFWParamCommon.Count > 0) Then
                'find Children
                For Each fwParam As clsFWParamCommon In o.lstFWParamCommon
                    ' Each child starts from the text collected so far and returns it either
                    ' unchanged or extended. A result that is not already contained replaces the
                    ' collected text, so the structs found under the children build up along the
                    ' recursion.
                    strXmlParameter = fwParam.getXmlStruct(strStruct)
                    If Not strStruct.Contains(strXmlParameter) Then
                        strStruct = strXmlParameter
                    End If
                Next
            Else
                Return strStruct
            End If
            Return strStruct
        End If
        Return strStruct
    End Function


    Public Overrides Function ToString() As String
        Dim strInfo As String = ""
        ' ID -1 gives only the short form. For example, ID 5, description "Speed", bit count 16,
        ' offset 0, sign "U", array "O", type COMPLEX and order 3 give "Speed (5)
        ' 16/0/U/O/COMPLEX/3 (cnt/off/sgd/arr/typ/ord)".
        If o.intID <> -1 Then
            strInfo = "{1} ({0}) {3}/{4}/{5}/{6}/{7}/{2} (cnt/off/sgd/arr/typ/ord)"
        Else
            strInfo = "{1} ({0})"
        End If
        ' These values are the raw fields of the active build, so the bit count and sign ignore
        ' any attached struct.
        Return String.Format(strInfo, o.intID, o.strDescription, _
                             o.intOrder, o.intBitcount, o.intBitoffset, o.chrSigned, o.chrArray, o.DatatypeEn.ToString)

    End Function

End Class
End Namespace
