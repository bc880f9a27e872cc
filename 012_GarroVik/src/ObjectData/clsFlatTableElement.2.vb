' Holds one row of the BigFlatTable as a single flat object that combines PC-parameter columns,
' firmware-parameter columns and mapping or calculation columns. Attributes on each property link
' it to a table column, a display slot, or a sort and filter option. Most properties simply wrap a
' field. The exceptions are code and enum pairs whose setters keep each other in step,
' default-value pairs with a GUI twin, and index properties that convert a stored ID into a
' position in a list held by SessionData. ChangeLog records whether the row is new, and
' setPrimaryKey moves a row to NotChanged once its ID is known. SessionData must be assigned
' before any index property is read or written.
Imports System.ComponentModel
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.GUICommunication

Namespace ObjectData
''' <summary>
''' This Element represents the whole information an Parameter consists of
''' </summary>
<Serializable()>
<clsClassDescriptorAttribut(enTableNames.BigFlatTable)>
Public Class clsFlatTableElement
    Implements IChangeLogInterface
    'NOTES
    'Tablename    BigFlatTable

    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFK_FirmwareID As Object 'this variable is used to make the relation between from and too table
#Region "Properties"
#Region "PrimaryKey no Userfriendly"
    ''' <summary>
    ''' The ID setter also marks new rows. Assigning -1 sets ChangeLog to NewEntry. Any other value
    ''' leaves ChangeLog as it was, so assigning a real ID while loading a row does not flag it as
    ''' changed.
    ''' </summary>
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.BigFlatTable, True)>
    <clsFieldDescriptorUserfriendlyExtended("ID", 22, GetType(Integer), "", "General", enDisplayRegion.Right, False, "", "", 0, 0, True)>
    Public Property ID As Integer
        Get
            Return intID
        End Get
        Set(ByVal value As Integer)
            intID = value
            ' Only -1 sets the NewEntry mark. ChangeLog's own setter then ignores any later
            ' ChangedValue request, so the row stays NewEntry until setPrimaryKey or an explicit
            ' NotChanged assignment clears it.
            If value = -1 Then
                ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
            End If
        End Set
    End Property
    <clsFieldDescriptor("Comment", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Comment", 23, GetType(String), "", "General", enDisplayRegion.Right, False, "", "", 450, 215)>
    Public Property Comment As String
        Get
            Return strComment
        End Get
        Set(ByVal value As String)
            strComment = value
        End Set
    End Property
    ''' <summary>
    ''' This property has a column descriptor but, unlike Comment and BuildNr, no userfriendly
    ''' descriptor. It is a plain integer holder with -1 as the descriptor's default.
    ''' </summary>
    <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
    Public Property FirmwareID As Integer
        Get
            Return intFirmwareID
        End Get
        Set(ByVal value As Integer)
            intFirmwareID = value
        End Set
    End Property
    <clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("BuildNr", 24, GetType(Integer), "", "General", enDisplayRegion.Right)>
    Public Property BuildNr As Integer
        Get
            Return intBuildNr
        End Get
        Set(ByVal value As Integer)
            intBuildNr = value
        End Set
    End Property
#End Region
#Region "MAPPING Attributes"
    ''' <summary>
    ''' The integer form of the mapping type, kept equal to MappingTypeEnum. Each setter writes its
    ''' own field first and calls the other setter only when the values disagree, so the exchange
    ''' ends after one round trip. Example: MappingType = 3 with the enum at 0 stores 3, finds 3
    ''' &lt;&gt; 0, and sets MappingTypeEnum = 3. That setter stores 3, finds MappingType already
    ''' equal to 3, and returns.
    ''' </summary>
    <clsFieldDescriptor("Mapping_Type", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
    Public Property MappingType() As Integer
        Get
            Return CType(intMappingType, Integer)
        End Get
        Set(ByVal value As Integer)
            intMappingType = value
            ' The comparison sets the integer against the enum's numeric value. This guard,
            ' together with the matching one in MappingTypeEnum, stops the two setters from
            ' calling each other forever and overflowing the stack.
            If value <> MappingTypeEnum Then
                MappingTypeEnum = CType(value, enCalcDirection)
            End If

        End Set
    End Property
    ''' <summary>
    ''' The column descriptor sits on MappingType, while the display and sort-filter descriptors sit
    ''' here. Because the two setters mirror each other, writes made through either property end up
    ''' in both fields.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("MappingType", 25, GetType(Integer), "0", "Calculation", enDisplayRegion.Right, True, "EnumMappingTypeAL", "FWParameter=0|2;FWParameter type=0|2;FWParameter-Group=0|2;FWParameter struct=0|2;PCParameter=0|3;PCParameter DefaultValue=0|3;PCParameter Security=0|3;PCParameter-Group=0|3;PCParameter Description=0|3;Formular=0|1;Scaling=0;Multiplier=0;ArgumentCount=0|1", 175, 175)>
    <clsFieldDescriptorSortFilter(True, False)>
    Public Property MappingTypeEnum() As enCalcDirection
        Get
            Return CType(enMappingType, enCalcDirection)
        End Get
        Set(ByVal value As enCalcDirection)


            enMappingType = value
            If MappingType <> value Then
                MappingType = value
            End If

        End Set
    End Property
    <clsFieldDescriptor("Formular", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Formular", 26, GetType(String), "", "Calculation", enDisplayRegion.Right, False, "", "", 450, 215)>
    Public Property Formula As String
        Get
            Return strFormula
        End Get
        Set(ByVal value As String)
            strFormula = value
        End Set
    End Property
    ''' <summary>
    ''' When HasValue is False, returning Nothing yields an empty Nullable. Both branches therefore
    ''' return exactly what decScaling holds, and a missing scaling factor is passed on as Nothing
    ''' rather than 0.
    ''' </summary>
    <clsFieldDescriptor("Scaling", GetType(Nullable(Of Decimal)), Nothing, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Scaling", 27, GetType(Nullable(Of Decimal)), "", "Calculation", enDisplayRegion.Right)>
    Public Property Scaling As Nullable(Of Decimal)
        Get
            If decScaling.HasValue Then
                Return decScaling
            Else
                Return Nothing
            End If
        End Get
        Set(value As Nullable(Of Decimal))
            decScaling = value
        End Set
    End Property
    ''' <summary>
    ''' This is the same nullable pass-through as Scaling. An unset multiplier reads as Nothing, so
    ''' callers must handle the empty case before doing arithmetic.
    ''' </summary>
    <clsFieldDescriptor("Mulitplier", GetType(Nullable(Of Decimal)), Nothing, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Mulitplier", 28, GetType(Nullable(Of Decimal)), "", "Calculation", enDisplayRegion.Right)>
    Public Property Multiplier As Nullable(Of Decimal)
        Get
            If decMultiplier.HasValue Then
                Return decMultiplier
            Else
                Return Nothing
            End If
        End Get
        Set(value As Nullable(Of Decimal))
            decMultiplier = value
        End Set
    End Property

#End Region
#Region "P_Attributes"
    <clsFieldDescriptor("P_Unit", GetType(String), " ", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Unit", 5, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 10, 150)>
    Public Property Unit() As String
        Get
            Return strUnit
        End Get
        Set(ByVal value As String)
            strUnit = value

        End Set
    End Property
    ''' <summary>
    ''' Holds the stored ID of the referenced PC parameter entry. PCParameterDefIndex works out its
    ''' list position from this field each time it is read, so the ID, not the index, is what
    ''' persists between lookups.
    ''' </summary>
    Public Property PCParameterDefID As Integer
        Get
            Return intPCdefID
        End Get
        Set(ByVal value As Integer)
            intPCdefID = value

        End Set
    End Property
    ''' <summary>
    ''' The getter scans SessionData.BigFlatTable.PCParameterCommons for the first entry whose ID
    ''' equals intPCdefID and caches that entry's position. If no entry matches, the cached index
    ''' from an earlier read or write is returned unchanged, which is 0 on a fresh object. Example:
    ''' list IDs 7, 9 and 12 with intPCdefID 9 give index 1.
    ''' </summary>
    Public Property PCParameterDefIndex As Integer
        Get
            For Each dgPC As clsPCParamCommon In SessionData.BigFlatTable.PCParameterCommons
                If dgPC.ID = intPCdefID Then
                    intPCdefIndex = SessionData.BigFlatTable.PCParameterCommons.IndexOf(dgPC)
                    Exit For
                End If
            Next

            Return intPCdefIndex
        End Get
        Set(ByVal value As Integer)
            ' The setter works in the opposite direction: it stores the index, then reads the ID
            ' of the element at that position. The index must point at an existing element of
            ' PCParameterCommons. The cached index is overwritten before the lookup, so a failed
            ' lookup leaves the index and the ID out of step.
            intPCdefIndex = value
            intPCdefID = SessionData.BigFlatTable.PCParameterCommons.Item(intPCdefIndex).ID
        End Set
    End Property
    <clsFieldDescriptor("P_Description", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("PCParameter Description", 7, GetType(String), "", "PCParameter", enDisplayRegion.Left, False, "", "", 450, 215)>
    Public Property PCParameterDescription() As String
        Get
            Return strPCDescription
        End Get
        Set(ByVal value As String)
            strPCDescription = value

        End Set
    End Property
    ''' <summary>
    ''' The integer form of the PC parameter type used for the column. It shares oParamType directly
    ''' with PCParameterTypeEnum, so unlike the MappingType pair no mirroring code is needed.
    ''' </summary>
    <clsFieldDescriptor("P_GUI_Type", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
    Public Property ParameterType As Integer
        Get
            Return CType(oParamType, Integer)
        End Get
        Set(ByVal value As Integer)
            oParamType = CType(value, enDatatypes)
        End Set
    End Property
    ''' <summary>
    ''' The type chosen here decides which of DefaultValueDec, DefaultValueBool and DefaultValueByte
    ''' returns its stored value. The other two read as Nothing even when they hold a value.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("ParameterType", 8, GetType(Integer), "", "PCParameter", enDisplayRegion.Left, True, "EnumPCParameterTypeAL", "DefaultValueDecGUI=0|2|3|4;DefaultValueBoolGUI=0|1|3|4;DefaultValueByteGUI=0|1|2|4", 175, 175)>
    <clsFieldDescriptorSortFilter(True, True)>
    Public Property PCParameterTypeEnum As enDatatypes
        Get
            Return oParamType
        End Get
        Set(ByVal value As enDatatypes)
            oParamType = value
        End Set
    End Property

    <clsFieldDescriptor("DecimalPlaces", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("DecimalPlaces", 9, GetType(Integer), "", "PCParameter", enDisplayRegion.Left)>
    Public Property DecimalPlaces As Integer
        Get
            Return intDecimalPlaces
        End Get
        Set(ByVal value As Integer)
            intDecimalPlaces = value
        End Set
    End Property

    <clsFieldDescriptor("Minvalue", GetType(Nullable(Of Decimal)), Nothing, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Minvalue", 10, GetType(Nullable(Of Decimal)), "", "PCParameter", enDisplayRegion.Left)>
    Public Property MinValue As Nullable(Of Decimal)
        Get
            Return decMinValue
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            decMinValue = value
        End Set
    End Property
    <clsFieldDescriptor("Maxvalue", GetType(Nullable(Of Decimal)), Nothing, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Maxvalue", 11, GetType(Nullable(Of Decimal)), "", "PCParameter", enDisplayRegion.Left)>
    Public Property MaxValue As Nullable(Of Decimal)
        Get
            Return decMaxValue
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            decMaxValue = value
        End Set
    End Property
    <clsFieldDescriptor("LOVPairID", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("ListOfValuesID", 12, GetType(Integer), "", "PCParameter", enDisplayRegion.Left)>
    Public Property ListOfValuesID As Integer
        Get
            Return intLOVPairID
        End Get
        Set(ByVal value As Integer)
            intLOVPairID = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the stored PC group ID. P_GroupMappingIndex converts it to and from a position in
    ''' SessionData.BigFlatTable.PCParameterGroups.
    ''' </summary>
    <clsFieldDescriptor("FK_P_group_mappingID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
    <clsFieldDescriptorSortFilter(False, False, enFilterGroupScope.PCGroups)>
    Public Property FK_P_GroupMappingID() As Integer
        Get
            Return intFKPGroupMappingID
        End Get
        Set(ByVal value As Integer)
            intFKPGroupMappingID = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same ID-to-position lookup as PCParameterDefIndex, but against PCParameterGroups.
    ''' If no group's ID matches, the getter returns the last cached position. The display
    ''' descriptor is on this index property, while the column descriptor is on FK_P_GroupMappingID.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("PCParametergroup", 16, GetType(Integer), "", "PCParameter-Group", enDisplayRegion.Left, True, "PCParameterGroups", "PCOrder=0", 175, 235)>
    Public Property P_GroupMappingIndex As Integer
        Get
            For Each PCtg As clsPCParameterGroup In SessionData.BigFlatTable.PCParameterGroups
                If PCtg.ID = intFKPGroupMappingID Then
                    intPGroupMappingIndex = SessionData.BigFlatTable.PCParameterGroups.IndexOf(PCtg)
                    Exit For
                End If
            Next

            Return intPGroupMappingIndex
        End Get
        Set(ByVal value As Integer)
            intPGroupMappingIndex = value
            ' Writing the index rewrites the stored group ID from the element at that position. An
            ' index into a list that has since been reordered therefore points the row at
            ' whichever group now occupies that slot.
            intFKPGroupMappingID = SessionData.BigFlatTable.PCParameterGroups.Item(intPGroupMappingIndex).ID
        End Set
    End Property

    <clsFieldDescriptorUserfriendlyExtended("Order", 17, GetType(Integer), "", "PCParameter-Group", enDisplayRegion.Left)>
    <clsFieldDescriptor("P_Group_Mapping_Order", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorSortFilter(True, True)>
    Public Property PCOrder As Integer
        Get
            Return intPCOrder
        End Get
        Set(ByVal value As Integer)
            intPCOrder = value
        End Set
    End Property


    ''' <summary>
    ''' The column-facing default value, filtered by type. It returns the stored decimal only when
    ''' PCParameterTypeEnum is DECIMAL, and Nothing otherwise. Example: with type BOOLEAN and
    ''' decDefaultValue set to 5, this property reads Nothing while DefaultValueDecGUI still reads
    ''' 5.
    ''' </summary>
    <clsFieldDescriptor("DefVal_Dec", GetType(Decimal), Nothing, False, enTableNames.BigFlatTable, False)>
    Public Property DefaultValueDec As Nullable(Of Decimal)
        Get
            If decDefaultValue.HasValue Then
                If PCParameterTypeEnum = enDatatypes.DECIMAL Then
                    Return decDefaultValue
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            ' The setter writes both the column field and the GUI field, and DefaultValueDecGUI's
            ' setter does the same, so the two fields always hold the same value. Only the getters
            ' differ.
            decDefaultValue = Value
            decDefaultValueGUI = Value
        End Set
    End Property
    ''' <summary>
    ''' The unfiltered twin of DefaultValueDec. It returns the stored value whatever the parameter
    ''' type, so a value entered while another type is selected is kept and reappears in
    ''' DefaultValueDec once the type becomes DECIMAL.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("DefaultValue (dec)", 18, GetType(Nullable(Of Decimal)), "", "PCParameter DefaultValue", enDisplayRegion.Left)>
    Public Property DefaultValueDecGUI As Nullable(Of Decimal)
        Get
            If decDefaultValueGUI.HasValue Then
                Return decDefaultValueGUI
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As Nullable(Of Decimal))
            decDefaultValueGUI = Value
            decDefaultValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Same filtering as DefaultValueDec, but keyed on BOOLEAN. Both setters of the pair write
    ''' bDefaultValue and bDefaultValueGUI together.
    ''' </summary>
    <clsFieldDescriptor("DefVal_Bool", GetType(Boolean), False, False, enTableNames.BigFlatTable, False)>
    Public Property DefaultValueBool As Nullable(Of Boolean)
        Get
            If bDefaultValue.HasValue Then
                If PCParameterTypeEnum = enDatatypes.BOOLEAN Then
                    Return bDefaultValue
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If


        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            bDefaultValue = Value
            bDefaultValueGUI = Value
        End Set
    End Property
    ''' <summary>
    ''' The unfiltered boolean twin. It returns bDefaultValueGUI regardless of PCParameterTypeEnum.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("DefaultValue (bool)", 19, GetType(Nullable(Of Boolean)), "", "PCParameter DefaultValue", enDisplayRegion.Left)>
    Public Property DefaultValueBoolGUI As Nullable(Of Boolean)
        Get
            If bDefaultValueGUI.HasValue Then
                Return bDefaultValueGUI
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            bDefaultValueGUI = Value
            bDefaultValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same twin pattern as the other GUI defaults, writing both char fields on every
    ''' assignment. It carries no descriptor attributes.
    ''' </summary>
    Public Property DefaultValueCharGUI As Nullable(Of Char)
        Get
            If chrDefaultValueGUI.HasValue Then
                Return chrDefaultValueGUI
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As Nullable(Of Char))
            chrDefaultValueGUI = Value
            chrDefaultValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Same filtering as DefaultValueDec, but keyed on BYTE. The value is held as a Nullable(Of
    ''' UInteger), and both setters of the pair write both fields.
    ''' </summary>
    <clsFieldDescriptor("DefVal_Byte", GetType(UInteger), 0UI, False, enTableNames.BigFlatTable, False)>
    Public Property DefaultValueByte As Nullable(Of UInteger)
        Get
            If btDefaultValue.HasValue Then
                If PCParameterTypeEnum = enDatatypes.BYTE Then
                    Return btDefaultValue
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If


        End Get
        Set(ByVal Value As Nullable(Of UInteger))
            btDefaultValue = Value
            btDefaultValueGUI = Value
        End Set
    End Property
    ''' <summary>
    ''' The unfiltered byte twin. It returns btDefaultValueGUI regardless of PCParameterTypeEnum.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("DefaultValue (byte)", 20, GetType(Nullable(Of UInteger)), "", "PCParameter DefaultValue", enDisplayRegion.Left)>
    Public Property DefaultValueByteGUI As Nullable(Of UInteger)
        Get
            If btDefaultValueGUI.HasValue Then
                Return btDefaultValueGUI
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal Value As Nullable(Of UInteger))
            btDefaultValueGUI = Value
            btDefaultValue = Value
        End Set
    End Property

    <clsFieldDescriptor("P_Sec_Visible", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Visible", 21, GetType(String), "", "PCParameter Security", enDisplayRegion.Left, False, "", "", 255, 215)>
    Public Property SecVisible() As String
        Get
            Return strSecVisible
        End Get
        Set(ByVal value As String)
            strSecVisible = value

        End Set
    End Property
    <clsFieldDescriptor("P_Sec_Editable", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Editable", 22, GetType(String), "", "PCParameter Security", enDisplayRegion.Left, False, "", "", 255, 215)>
    Public Property SecEditable() As String
        Get
            Return strSecEditable
        End Get
        Set(ByVal value As String)
            strSecEditable = value

        End Set
    End Property

    <clsFieldDescriptor("H_Short_Text", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("ShortText", 1, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 80, 215, False)>
    <clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, "", GetType(String))>
    Public Property Shorttext As String
        Get
            Return strShorttext
        End Get
        Set(ByVal value As String)
            strShorttext = value
        End Set
    End Property
    <clsFieldDescriptor("H_Long_Text", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("LongText", 2, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 450, 215, False)>
    <clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, "", GetType(String))>
    Public Property Longtext As String
        Get
            Return strLongtext
        End Get
        Set(ByVal value As String)
            strLongtext = value
        End Set
    End Property
    <clsFieldDescriptor("Textarea", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Textarea", 3, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 450, 215, False)>
    <clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, "", GetType(String))>
    Public Property Textarea As String
        Get
            Return strTextarea
        End Get
        Set(ByVal value As String)
            strTextarea = value
        End Set
    End Property
    <clsFieldDescriptor("Tooltip", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("ToolTip", 4, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 80, 215)>
    Public Property Toottip As String
        Get
            Return strToottip
        End Get
        Set(ByVal value As String)
            strToottip = value
        End Set
    End Property
#End Region
#Region "F_Attributes"
    ''' <summary>
    ''' Holds the stored firmware-parameter ID. FWParameterIndex looks up its position in
    ''' SessionData.BigFlatTable.FWParameterCommons from this field.
    ''' </summary>
    Public Property FWParameterID As Integer
        Get
            Return intFWID
        End Get
        Set(ByVal value As Integer)
            intFWID = value

        End Set
    End Property
    ''' <summary>
    ''' Uses the same ID-to-position scan as PCParameterDefIndex, against FWParameterCommons. If
    ''' nothing matches, the getter returns the cached position left by the last lookup or
    ''' assignment.
    ''' </summary>
    Public Property FWParameterIndex As Integer
        Get
            For Each dgFW As clsFWParamCommon In SessionData.BigFlatTable.FWParameterCommons
                If dgFW.ID = intFWID Then
                    intFWIndex = SessionData.BigFlatTable.FWParameterCommons.IndexOf(dgFW)
                    Exit For
                End If
            Next


            Return intFWIndex
        End Get
        Set(ByVal value As Integer)
            intFWIndex = value
            ' Sets the stored firmware-parameter ID from the element at the given position. The
            ' index must lie within FWParameterCommons, and intFWIndex is already overwritten
            ' before the element is read.
            intFWID = SessionData.BigFlatTable.FWParameterCommons.Item(intFWIndex).ID
        End Set
    End Property
    <clsFieldDescriptor("F_Description", GetType(String), "", False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("FWParameter Description", 5, GetType(String), "", "FWParameter", enDisplayRegion.Right, False, "", "", 450, 215)>
    Public Property Description() As String
        Get
            Return strFWDescription
        End Get
        Set(ByVal value As String)
            strFWDescription = value

        End Set
    End Property

    ''' <summary>
    ''' A character code for the firmware parameter kind, mirrored into DatatypeEn: 'C' maps to
    ''' COMPLEX, and 'S' or any other character maps to SIMPLE. The getter uses GetValueOrDefault,
    ''' so if no code was ever set it returns the default Char, Chr(0), instead of throwing.
    ''' </summary>
    <clsFieldDescriptor("Type", GetType(Char), "S"c, False, enTableNames.BigFlatTable, False)>
    Public Property DatatypeChar As Char
        Get
            Return chrDatatype.GetValueOrDefault()

        End Get
        Set(ByVal value As Char)
            chrDatatype = value
            ' Example: setting 'C' while DatatypeEn is SIMPLE stores 'C' and switches DatatypeEn
            ' to COMPLEX. That setter finds DatatypeChar already 'C' and stops. The equality
            ' checks in each branch are what end the mutual calls.
            Select Case value
                Case "C"c
                    If DatatypeEn = enFWParameterType.COMPLEX Then

                    Else
                        DatatypeEn = enFWParameterType.COMPLEX
                    End If

                Case "S"c
                    If DatatypeEn = enFWParameterType.SIMPLE Then

                    Else
                        DatatypeEn = enFWParameterType.SIMPLE
                    End If

                ' Any character other than 'C' or 'S' maps the enum to SIMPLE. If the enum was not
                ' already SIMPLE, its setter then rewrites the stored code to 'S'.
                Case Else
                    If DatatypeEn = enFWParameterType.SIMPLE Then

                    Else
                        DatatypeEn = enFWParameterType.SIMPLE
                    End If

            End Select

        End Set
    End Property
    ''' <summary>
    ''' The enum form of DatatypeChar. COMPLEX writes back 'C', and SIMPLE or any unlisted value
    ''' writes back 'S'.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("Datatype", 6, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, True, "EnumFWParameterTypeAL", "SignedEn=0;Bitcount=0;Bitoffset=0;Bitfeld=0;ContainerSize=0;ArrayEn=0", 175, 175)>
    Public Property DatatypeEn As enFWParameterType
        Get
            Return oDatatype
        End Get
        Set(ByVal value As enFWParameterType)
            ' Same ordering as DatatypeChar: the field is set first, then the code is synced.
            oDatatype = value
            Select Case value
                Case enFWParameterType.SIMPLE
                    If DatatypeChar = "S"c Then

                    Else
                        DatatypeChar = "S"c
                    End If
                Case enFWParameterType.COMPLEX
                    If DatatypeChar = "C"c Then

                    Else
                        DatatypeChar = "C"c
                    End If

                ' Unlisted enum values are treated like SIMPLE on the character side.
                Case Else
                    If DatatypeChar = "S"c Then

                    Else
                        DatatypeChar = "S"c
                    End If


            End Select

        End Set
    End Property
    ''' <summary>
    ''' A nullable character code mirrored into SignedEn. Matching uses value.ToString, so 'S' and
    ''' 'U' are compared as one-character strings, and an unset value matches neither case and falls
    ''' to Case Else.
    ''' </summary>
    <clsFieldDescriptor("Signed_Number", GetType(Char), "S"c, False, enTableNames.BigFlatTable, False)>
    Public Property SignedChr As Nullable(Of Char)
        Get
            Return chrSigned

        End Get
        Set(ByVal value As Nullable(Of Char))
            chrSigned = value
            Select Case value.ToString
                ' Example: SignedChr = 'U' while SignedEn is SIGNED stores 'U' and sets SignedEn
                ' to UNSIGNED. That setter sees SignedChr already reads "U" and returns without
                ' writing again.
                Case "S"
                    If SignedEn = enSigned.SIGNED Then

                    Else
                        SignedEn = enSigned.SIGNED
                    End If
                Case "U"
                    If SignedEn = enSigned.UNSIGNED Then

                    Else
                        SignedEn = enSigned.UNSIGNED
                    End If
                Case Else
                    If SignedEn = enSigned.NOT_SPECIFIED Then

                    Else
                        SignedEn = enSigned.NOT_SPECIFIED
                    End If
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The enum form of SignedChr. SIGNED writes 'S' and UNSIGNED writes 'U'. Each branch compares
    ''' through ToString, so an unset SignedChr never counts as equal and is always overwritten.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("Signed", 7, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, True, "EnumSignedAL", "", 175, 175)>
    Public Property SignedEn As enSigned
        Get
            Return oSigned
        End Get
        Set(ByVal value As enSigned)
            oSigned = value
            Select Case value
                Case enSigned.SIGNED
                    If SignedChr.ToString = "S" Then

                    Else
                        SignedChr = "S"c

                    End If

                Case enSigned.UNSIGNED
                    If SignedChr.ToString = "U" Then

                    Else
                        SignedChr = "U"c
                    End If


                ' Any other enum value, NOT_SPECIFIED included, writes 'U' into SignedChr unless
                ' it already reads "U".
                Case Else
                    If SignedChr.ToString = "U" Then

                    Else
                        SignedChr = "U"c
                    End If

            End Select
        End Set
    End Property


    ''' <summary>
    ''' Stored as a Nullable(Of Integer) but exposed as Integer. An unset bit count reads as 0, and
    ''' any write stores a real value, so the field cannot return to unset through this property.
    ''' </summary>
    <clsFieldDescriptor("Bitcount", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Bitcount", 8, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right)>
    Public Property Bitcount As Integer
        Get
            Return intBitcount.GetValueOrDefault()
        End Get
        Set(ByVal value As Integer)
            intBitcount = value
        End Set
    End Property

    ''' <summary>
    ''' Same nullable-backed pattern as Bitcount: reading an unset offset returns 0.
    ''' </summary>
    <clsFieldDescriptor("Bitoffset", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Bitoffset", 9, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right)>
    Public Property Bitoffset As Integer
        Get
            Return intBitoffset.GetValueOrDefault()
        End Get
        Set(ByVal value As Integer)
            intBitoffset = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike Bitcount and Bitoffset, this stays nullable from end to end, so an unset container
    ''' size is passed on as Nothing rather than 0.
    ''' </summary>
    <clsFieldDescriptor("Container_Size", GetType(Nullable(Of Integer)), Nothing, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Container Size", 11, GetType(Nullable(Of Integer)), "", "FWParameter type", enDisplayRegion.Right)>
    Public Property ContainerSize As Nullable(Of Integer)
        Get
            Return intContainerSize
        End Get
        Set(ByVal value As Nullable(Of Integer))
            intContainerSize = value
        End Set
    End Property

    ''' <summary>
    ''' A character code for the array kind, mirrored into ArrayEn. C, G, D, H, E, I, V, O and N
    ''' each map to their own member, and any other character maps to NUMERIC, like 'O'. The getter
    ''' reads chrArray.Value, which requires the field to hold a value; otherwise the call raises
    ''' InvalidOperationException.
    ''' </summary>
    <clsFieldDescriptor("Array", GetType(Char), "N"c, False, enTableNames.BigFlatTable, False)>
    Public Property ArrayChar As Char
        Get
            Return chrArray.Value

        End Get
        Set(ByVal value As Char)
            chrArray = value
            ' Example: ArrayChar = 'G' while ArrayEn is NONE stores 'G' and sets ArrayEn to
            ' MOTORGROUP. That setter finds ArrayChar already 'G', which ends the exchange.
            Select Case value.ToString
                Case "C"
                    If ArrayEn = enParameterarray.MOTORCHANNEL Then

                    Else
                        ArrayEn = enParameterarray.MOTORCHANNEL
                    End If

                Case "G"
                    If ArrayEn = enParameterarray.MOTORGROUP Then

                    Else
                        ArrayEn = enParameterarray.MOTORGROUP
                    End If

                Case "D"
                    If ArrayEn = enParameterarray.MFCHANNEL Then

                    Else
                        ArrayEn = enParameterarray.MFCHANNEL
                    End If


                Case "H"
                    If ArrayEn = enParameterarray.MFGROUP Then

                    Else
                        ArrayEn = enParameterarray.MFGROUP
                    End If

                Case "E"
                    If ArrayEn = enParameterarray.PWMCHANNEL Then

                    Else
                        ArrayEn = enParameterarray.PWMCHANNEL
                    End If

                Case "I"
                    If ArrayEn = enParameterarray.PWMGROUP Then

                    Else
                        ArrayEn = enParameterarray.PWMGROUP
                    End If

                Case "V"
                    If ArrayEn = enParameterarray.ACTUATORVARIANT Then

                    Else
                        ArrayEn = enParameterarray.ACTUATORVARIANT
                    End If

                Case "O"
                    If ArrayEn = enParameterarray.NUMERIC Then

                    Else
                        ArrayEn = enParameterarray.NUMERIC
                    End If

                Case "N"
                    If ArrayEn = enParameterarray.NONE Then

                    Else
                        ArrayEn = enParameterarray.NONE
                    End If

                ' Unknown characters map to NUMERIC. If ArrayEn was not already NUMERIC, its
                ' setter then replaces the stored character with 'O'.
                Case Else
                    If ArrayEn = enParameterarray.NUMERIC Then

                    Else
                        ArrayEn = enParameterarray.NUMERIC
                    End If

            End Select
        End Set
    End Property
    ''' <summary>
    ''' The enum form of ArrayChar. Each listed member writes back its letter, and the comparisons
    ''' before each write stop the setters from calling each other again once both sides agree.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("Arraytype", 12, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, True, "EnumParameterarrayAL", "", 175, 175)>
    Public Property ArrayEn As enParameterarray
        Get
            Return oArray
        End Get
        Set(ByVal value As enParameterarray)
            oArray = value
            Select Case value
                Case enParameterarray.MOTORCHANNEL
                    If ArrayChar = "C"c Then

                    Else
                        ArrayChar = "C"c
                    End If

                Case enParameterarray.MOTORGROUP
                    If ArrayChar = "G"c Then

                    Else
                        ArrayChar = "G"c
                    End If


                Case enParameterarray.MFCHANNEL
                    If ArrayChar = "D"c Then

                    Else
                        ArrayChar = "D"c
                    End If

                Case enParameterarray.MFGROUP
                    If ArrayChar = "H"c Then

                    Else
                        ArrayChar = "H"c
                    End If


                Case enParameterarray.PWMCHANNEL
                    If ArrayChar = "E"c Then

                    Else
                        ArrayChar = "E"c
                    End If

                Case enParameterarray.PWMGROUP
                    If ArrayChar = "I"c Then

                    Else
                        ArrayChar = "I"c
                    End If

                Case enParameterarray.ACTUATORVARIANT
                    If ArrayChar = "V"c Then

                    Else
                        ArrayChar = "V"c
                    End If


                Case enParameterarray.NUMERIC
                    If ArrayChar = "O"c Then

                    Else
                        ArrayChar = "O"c
                    End If

                Case enParameterarray.NONE
                    If ArrayChar = "N"c Then

                    Else
                        ArrayChar = "N"c
                    End If


                ' An unlisted enum value writes 'O'. If the character changes, ArrayChar's setter
                ' then sets the enum to NUMERIC.
                Case Else
                    If ArrayChar = "O"c Then

                    Else
                        ArrayChar = "O"c
                    End If


            End Select
        End Set
    End Property
    ''' <summary>
    ''' The display descriptor points this struct ID at a lookup list while the column descriptor
    ''' keeps the raw ID. No index translation is done here, unlike the group and common-entry IDs.
    ''' </summary>
    <clsFieldDescriptor("FK_StructID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
    <clsFieldDescriptorUserfriendlyExtended("Struct", 13, GetType(Integer), "", "FWParameter struct", enDisplayRegion.Right, True, "Structs", "SignedEn>0;Bitcount>0", 175, 175)>
    Public Property FKStructID As Integer
        Get
            Return intFKStructID
        End Get
        Set(ByVal value As Integer)
            intFKStructID = value
        End Set
    End Property
    <clsFieldDescriptor("F_ParentID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
    <clsFieldDescriptorUserfriendlyExtended("ParentID", 14, GetType(Integer), "", "FWParameter struct", enDisplayRegion.Right)>
    Public Property FWParentID As Integer
        Get
            Return intFWParentID
        End Get
        Set(ByVal value As Integer)
            intFWParentID = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the stored firmware group ID. FWParametergroupIndex converts it to and from a position
    ''' in SessionData.BigFlatTable.FWParameterGroups.
    ''' </summary>
    <clsFieldDescriptor("FK_ParametergroupID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
    <clsFieldDescriptorSortFilter(False, False, enFilterGroupScope.FWGroups)>
    Public Property FK_ParametergroupID As Integer
        Get
            Return intFKParametergroupID
        End Get
        Set(ByVal value As Integer)
            intFKParametergroupID = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same first-match scan as the other index properties, against FWParameterGroups. If
    ''' no group's ID matches, the getter returns the last cached position.
    ''' </summary>
    <clsFieldDescriptorUserfriendlyExtended("FWParametergroup", 15, GetType(Integer), "", "FWParameter-Group", enDisplayRegion.Right, True, "FWParameterGroups", "FWOrder=0", 175, 235)>
    Public Property FWParametergroupIndex As Integer
        Get
            For Each dgtg As clsFWParametergroup In SessionData.BigFlatTable.FWParameterGroups
                If dgtg.ID = intFKParametergroupID Then
                    intFWParametergroupIndex = SessionData.BigFlatTable.FWParameterGroups.IndexOf(dgtg)
                    Exit For
                End If
            Next
            Return intFWParametergroupIndex
        End Get
        Set(ByVal value As Integer)
            intFWParametergroupIndex = value
            ' The index must address an existing group. The stored foreign key is then taken from
            ' whichever group sits at that position.
            intFKParametergroupID = SessionData.BigFlatTable.FWParameterGroups.Item(intFWParametergroupIndex).ID
        End Set
    End Property
    <clsFieldDescriptor("P_Order", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
    <clsFieldDescriptorUserfriendlyExtended("Order", 16, GetType(Integer), "", "FWParameter-Group", enDisplayRegion.Right)>
    <clsFieldDescriptorSortFilter(True, True)>
    Public Property FWOrder As Integer
        Get
            Return intFWOrder
        End Get
        Set(ByVal value As Integer)
            intFWOrder = value
        End Set
    End Property
    ''' <summary>
    ''' The integer and enum forms share oFWParameterCType directly, as ParameterType does, so the
    ''' column value and the display value cannot drift apart.
    ''' </summary>
    <clsFieldDescriptor("FK_F_Parameter_Type", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
    Public Property FWParameterCType As Integer
        Get
            Return CType(oFWParameterCType, Integer)
        End Get
        Set(ByVal value As Integer)
            oFWParameterCType = CType(value, enParameterDataType)
        End Set
    End Property
    <clsFieldDescriptorUserfriendlyExtended("ParameterType", 17, GetType(Integer), "", "FWParameter", enDisplayRegion.Right, True, "EnumFWParameterCTypeAL", "", 175, 175)>
    <clsFieldDescriptorSortFilter(True, True)>
    Public Property FWParameterCTypeEnum As enParameterDataType
        Get
            Return oFWParameterCType
        End Get
        Set(ByVal value As enParameterDataType)
            oFWParameterCType = value
        End Set
    End Property
    <clsFieldDescriptor("FK_P_LocalParamID", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
    Public Property FK_P_LocalParamID As Integer
        Get
            Return intFK_P_LocalParamID
        End Get
        Set(ByVal value As Integer)
            intFK_P_LocalParamID = value
        End Set
    End Property
    ''' <summary>
    ''' A plain boolean column value with no display descriptor. Its default in the descriptor is
    ''' False, matching the field's own default.
    ''' </summary>
    <clsFieldDescriptor("LocalParamReadonly", GetType(Boolean), False, False, enTableNames.BigFlatTable, False)>
    Public Property IsLocalParamReadonly As Boolean
        Get
            Return bLocalParamReadonly
        End Get
        Set(ByVal value As Boolean)
            bLocalParamReadonly = value
        End Set
    End Property

#End Region
#End Region
#Region "Methods"
    ''' <summary>
    ''' Assigns the known ID through the ID property, so an ID of -1 briefly marks the row NewEntry,
    ''' and then forces ChangeLog to NotChanged. The order matters: NotChanged is written last and
    ''' is not blocked by ChangeLog's guard, so the row always ends up NotChanged whatever ID is
    ''' passed.
    ''' </summary>
    Public Sub setPrimaryKey(intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
        ID = intNewID
        ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
    End Sub

    ''' <summary>
    ''' The setter guard ignores a ChangedValue request while the row is NewEntry, so editing a new
    ''' row keeps it new. Every other transition, including NewEntry to NotChanged, goes through.
    ''' Example: NewEntry followed by ChangedValue stays NewEntry, while NotChanged followed by
    ''' ChangedValue becomes ChangedValue.
    ''' </summary>
    Public Property ChangeLog As IChangeLogInterface.enChangeLog
        Get
            Return oChangeLog
        End Get
        Set(ByVal value As IChangeLogInterface.enChangeLog)
            If Not (value = IChangeLogInterface.enChangeLog.ChangedValue And ChangeLog = IChangeLogInterface.enChangeLog.NewEntry) Then
                oChangeLog = value
            End If
        End Set
    End Property
#End Region
#Region "Constructor"

#End Region
#Region "Variables"
    ''' <summary>
    ''' A fresh object starts with ID 0 and ChangeLog NotChanged. It is marked NewEntry only once -1
    ''' is assigned to ID.
    ''' </summary>
    Private intID As Integer
    Private strComment As String
    Private intFirmwareID As Integer
    Private intFKParametergroupID As Integer
    ''' <summary>
    ''' The index fields here and below are caches written by the index getters and setters. They
    ''' hold the last lookup result and are not columns.
    ''' </summary>
    Private intFWParametergroupIndex As Integer
    Private intFKPGroupMappingID As Integer
    Private intPGroupMappingIndex As Integer
    Private intBuildNr As Integer
    Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged
    'PCParameterCommon
    Private intPCdefID As Integer
    Private intPCdefIndex As Integer
    Private strPCDescription As String
    ''' <summary>
    ''' New rows get two decimal places unless DecimalPlaces is assigned.
    ''' </summary>
    Private intDecimalPlaces As Integer = 2
    Private intPCOrder As Integer
    Private decMinValue As Nullable(Of Decimal)
    Private decMaxValue As Nullable(Of Decimal)

    Private strUnit As String = ""

    ''' <summary>
    ''' Each default value has a column field and a GUI field. The paired setters always write both,
    ''' and only the column-facing getters filter by PCParameterTypeEnum.
    ''' </summary>
    Private decDefaultValue As Nullable(Of Decimal)
    Private bDefaultValue As Nullable(Of Boolean)
    Private chrDefaultValue As Nullable(Of Char)
    Private btDefaultValue As Nullable(Of UInteger)
    Private decDefaultValueGUI As Nullable(Of Decimal)
    Private bDefaultValueGUI As Nullable(Of Boolean)
    Private chrDefaultValueGUI As Nullable(Of Char)
    Private btDefaultValueGUI As Nullable(Of UInteger)

    Private oParamType As enDatatypes
    Private strSecVisible As String
    Private strSecEditable As String
    Private intLOVPairID As Integer
    'FWParameterCommon
    Private intFWID As Integer
    Private intFWIndex As Integer
    Private strFWDescription As String

    ''' <summary>
    ''' Nullable storage lets an unset state exist internally, although Bitcount and Bitoffset
    ''' convert it to 0 when read.
    ''' </summary>
    Private intBitcount As Nullable(Of Integer)
    Private intBitoffset As Nullable(Of Integer)
    Private intContainerSize As Nullable(Of Integer)

    Private intFWOrder As Integer
    ''' <summary>
    ''' Nullable so that DatatypeChar can return the default Char before any code has been assigned.
    ''' </summary>
    Private chrDatatype As Nullable(Of Char)
    Private oDatatype As enFWParameterType
    Private chrArray As Nullable(Of Char) = New Nullable(Of Char)(CChar(""))
    Private oArray As enParameterarray
    Private chrSigned As Nullable(Of Char)
    Private oSigned As enSigned
    Private intFWParentID As Integer
    Private intFKStructID As Integer
    Private oFWParameterCType As enParameterDataType
    Private strShorttext As String
    Private strLongtext As String
    Private strTextarea As String
    Private strToottip As String
    ''' <summary>
    ''' These two fields back the MappingType and MappingTypeEnum pair, and the two setters keep
    ''' them equal.
    ''' </summary>
    Private intMappingType As Integer
    Private enMappingType As enCalcDirection
    Private strFormula As String
    Private decScaling As Nullable(Of Decimal)
    Private decMultiplier As Nullable(Of Decimal)
    Private intFK_P_LocalParamID As Integer
    Private bLocalParamReadonly As Boolean
    ''' <summary>
    ''' A per-instance reference to the session's lookup lists. Every index property dereferences
    ''' SessionData.BigFlatTable, so using any of them while this is Nothing raises
    ''' NullReferenceException.
    ''' </summary>
    Private _SessionData As ISessionData
    Public Property SessionData As ISessionData
        Get
            Return _SessionData
        End Get
        Set(ByVal value As ISessionData)
            _SessionData = value
        End Set
    End Property
#End Region

End Class
End Namespace
