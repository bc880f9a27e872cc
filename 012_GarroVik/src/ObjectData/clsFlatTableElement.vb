' Holds one row of the big flat table as a serializable object: the field attributes on each
' property carry the metadata that the storage and display layers read, and the object itself
' keeps paired views of the same value consistent. Several values exist twice: as the raw
' persisted form (integer or char) and as an enum or GUI form, with each setter writing its own
' field and then updating its partner only when they differ, so the pair settles after one round
' trip. The index properties translate stored foreign-key IDs into positions within lists reached
' through SessionData, so SessionData must be assigned before any of them is read or written.
' ChangeLog tracks the row's edit state: setting ID to -1 marks it as a new entry, and
' setPrimaryKey later installs the real key and resets the state to NotChanged.
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.GUICommunication

Namespace ObjectData
	<Serializable()> <clsClassDescriptor(enTableNames.BigFlatTable)>
	Public Class clsFlatTableElement
		Implements IChangeLogInterface

		''' <summary>
		''' Primary key of the row; assigning it also feeds the change log, so a caller that builds
		''' a new element must assign -1 to get it tracked as a new entry.
		''' </summary>
		<clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.BigFlatTable, True)>
		<clsFieldDescriptorUserfriendlyExtended("ID", 22, GetType(Integer), "", "General", enDisplayRegion.Right, False, "", "", 0, 0, True)>
		Public Property ID As Integer
			Get
				ID = intID
			End Get
			Set(value As Integer)
				intID = value
				' Only the value -1 touches ChangeLog; any other ID, such as one loaded from
				' stored data, leaves the current state as it is.
				If value = -1 Then ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
			End Set
		End Property
		Private intID As Integer

		<clsFieldDescriptor("Comment", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Comment", 23, GetType(String), "", "General", enDisplayRegion.Right, False, "", "", 450, 215, False)>
		Public Property Comment As String
			Get
				Comment = strComment
			End Get
			Set(value As String)
				strComment = value
			End Set
		End Property
		Private strComment As String

		''' <summary>
		''' Shared field that only exists to carry the foreign-key attribute relating the
		''' FK_FirmwareID column of this table to the ID column of the firmware table.
		''' </summary>
		<clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
		Private Shared oFK_FirmwareID As Object
		<clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
		Public Property FirmwareID As Integer
			Get
				FirmwareID = intFirmwareID
			End Get
			Set(value As Integer)
				intFirmwareID = value
			End Set
		End Property
		Private intFirmwareID As Integer

		<clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("BuildNr", 24, GetType(Integer), "", "General", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		Public Property BuildNr As Integer
			Get
				BuildNr = intBuildNr
			End Get
			Set(value As Integer)
				intBuildNr = value
			End Set
		End Property
		Private intBuildNr As Integer

		''' <summary>
		''' Starts as NotChanged, so an element filled with a non-negative ID and ordinary property
		''' values is not flagged for any change until ChangeLog is set explicitly.
		''' </summary>
		Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged
		Public Property ChangeLog As IChangeLogInterface.enChangeLog
			Get
				ChangeLog = oChangeLog
			End Get
			Set(value As IChangeLogInterface.enChangeLog)
				' Blocks exactly one transition, ChangedValue over NewEntry, so editing a row that
				' has not been stored yet keeps its new-entry mark. Example: state NewEntry, set
				' ChangedValue, state stays NewEntry; state NotChanged, set ChangedValue, state
				' becomes ChangedValue. Any other assignment, including NewEntry to NotChanged as
				' done in setPrimaryKey, is accepted.
				If Not (value = IChangeLogInterface.enChangeLog.ChangedValue And ChangeLog = IChangeLogInterface.enChangeLog.NewEntry) Then
					oChangeLog = value
				End If
			End Set
		End Property

#Region "Calculation"

		''' <summary>
		''' MappingType and MappingTypeEnum hold the same number in two fields, as Integer and as
		''' enCalcDirection. Example: setting MappingType to 2 stores 2, sees MappingTypeEnum
		''' differs and sets it to 2, whose setter then finds MappingType already 2 and stops, so
		''' the mutual calls never recurse further.
		''' </summary>
		<clsFieldDescriptor("Mapping_Type", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
		Public Property MappingType As Integer
			Get
				MappingType = intMappingType
			End Get
			Set(value As Integer)
				intMappingType = value
				If MappingTypeEnum <> value Then MappingTypeEnum = value
			End Set
		End Property
		Private intMappingType As Integer

		''' <summary>
		''' Only the enum view carries the display and sort/filter attributes, while the integer
		''' view carries the storage attribute; both read the same value once either is set.
		''' </summary>
		<clsFieldDescriptorUserfriendlyExtended("MappingType", 25, GetType(Integer), "0", "Calculation", enDisplayRegion.Right, True, "EnumMappingTypeAL", "FWParameter=0|2;FWParameter type=0|2;FWParameter-Group=0|2;FWParameter struct=0|2;PCParameter=0|3;PCParameter DefaultValue=0|3;PCParameter Security=0|3;PCParameter-Group=0|3;PCParameter Description=0|3;Formular=0|1;Scaling=0;Multiplier=0;ArgumentCount=0|1", 175, 175, False)>
		<clsFieldDescriptorSortFilter(True, False, enFilterGroupScope.NOT_SPECIFIED, -1, GetType(Integer))>
		Public Property MappingTypeEnum As enCalcDirection
			Get
				MappingTypeEnum = enMappingType
			End Get
			Set(value As enCalcDirection)
				enMappingType = value
				If MappingType <> value Then MappingType = value
			End Set
		End Property
		Private enMappingType As enCalcDirection

		<clsFieldDescriptor("Formular", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Formular", 26, GetType(String), "", "Calculation", enDisplayRegion.Right, False, "", "", 450, 215, False)>
		Public Property Formula As String
			Get
				Formula = strFormula
			End Get
			Set(value As String)
				strFormula = value
			End Set
		End Property
		Private strFormula As String

		''' <summary>
		''' Scaling and Multiplier are nullable so that an unset value stays distinct from zero;
		''' both getters return the stored value or Nothing without any conversion.
		''' </summary>
		<clsFieldDescriptor("Scaling", GetType(Decimal?), Nothing, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Scaling", 27, GetType(Decimal?), "", "Calculation", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		Public Property Scaling As Decimal?
			Get
				If Not decScaling Is Nothing Then
					Scaling = decScaling
				Else
					Scaling = Nothing
				End If
			End Get
			Set(value As Decimal?)
				decScaling = value
			End Set
		End Property
		Private decScaling As Decimal?

		<clsFieldDescriptor("Mulitplier", GetType(Decimal?), Nothing, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Mulitplier", 28, GetType(Decimal?), "", "Calculation", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		Public Property Multiplier As Decimal?
			Get
				If Not decMultiplier Is Nothing Then
					Multiplier = decMultiplier
				Else
					Multiplier = Nothing
				End If
			End Get
			Set(value As Decimal?)
				decMultiplier = value
			End Set
		End Property
		Private decMultiplier As Decimal?

#End Region

#Region "PCParameter Description"

		<clsFieldDescriptor("P_Unit", GetType(String), " ", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Unit", 5, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 10, 150, False)>
		Public Property Unit As String
			Get
				Unit = strUnit
			End Get
			Set(value As String)
				strUnit = value
			End Set
		End Property
		''' <summary>
		''' Initialised to an empty string so a fresh element reports an empty Unit rather than
		''' Nothing until a value is assigned.
		''' </summary>
		Private strUnit As String = ""

		''' <summary>
		''' ID of an entry in SessionData.BigFlatTable.PCParameterCommons; it has no storage
		''' attribute and is normally reached through PCParameterDefIndex.
		''' </summary>
		Public Property PCParameterDefID As Integer
			Get
				PCParameterDefID = intPCdefID
			End Get
			Set(value As Integer)
				intPCdefID = value
			End Set
		End Property
		Private intPCdefID As Integer

		Public Property PCParameterDefIndex As Integer
			Get
				' Linear search for the first common entry whose ID matches intPCdefID; its
				' position is cached in intPCdefIndex. Example: IDs [5, 9, 12] with intPCdefID 9
				' gives index 1. When no ID matches, the last cached index is returned unchanged,
				' which is 0 on a fresh element.
				For Each oPCParamCommon As clsPCParamCommon In SessionData.BigFlatTable.PCParameterCommons
					If oPCParamCommon.ID = intPCdefID Then
						intPCdefIndex = SessionData.BigFlatTable.PCParameterCommons.IndexOf(oPCParamCommon)
						Exit For
					End If
				Next
				PCParameterDefIndex = intPCdefIndex
			End Get
			Set(value As Integer)
				' The index must be a valid position in PCParameterCommons; the ID found there
				' becomes the new intPCdefID. Example: IDs [5, 9, 12] and index 2 store ID 12.
				intPCdefIndex = value
				intPCdefID = SessionData.BigFlatTable.PCParameterCommons(intPCdefIndex).ID
			End Set
		End Property
		Private intPCdefIndex As Integer

		<clsFieldDescriptor("P_Description", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("PCParameter Description", 7, GetType(String), "", "PCParameter", enDisplayRegion.Left, False, "", "", 450, 215, False)>
		Public Property PCParameterDescription As String
			Get
				PCParameterDescription = strPCDescription
			End Get
			Set(value As String)
				strPCDescription = value
			End Set
		End Property
		Private strPCDescription As String

		''' <summary>
		''' ParameterType and PCParameterTypeEnum share the single field oParamType, so unlike the
		''' mapping pair no syncing step is needed; the integer view is the persisted column and the
		''' enDatatypes view carries the display and sort/filter attributes.
		''' </summary>
		<clsFieldDescriptor("P_GUI_Type", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
		Public Property ParameterType As Integer
			Get
				ParameterType = oParamType
			End Get
			Set(value As Integer)
				oParamType = value
			End Set
		End Property

		<clsFieldDescriptorUserfriendlyExtended("ParameterType", 8, GetType(Integer), "", "PCParameter", enDisplayRegion.Left, True, "EnumPCParameterTypeAL", "DefaultValueDecGUI=0|2|3|4;DefaultValueBoolGUI=0|1|3|4;DefaultValueByteGUI=0|1|2|4", 175, 175, False)>
		<clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, -1, GetType(Integer))>
		Public Property PCParameterTypeEnum As enDatatypes
			Get
				PCParameterTypeEnum = oParamType
			End Get
			Set(value As enDatatypes)
				oParamType = value
			End Set
		End Property
		Private oParamType As enDatatypes

		<clsFieldDescriptor("DecimalPlaces", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("DecimalPlaces", 9, GetType(Integer), "", "PCParameter", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		Public Property DecimalPlaces As Integer
			Get
				DecimalPlaces = intDecimalPlaces
			End Get
			Set(value As Integer)
				intDecimalPlaces = value
			End Set
		End Property
		''' <summary>
		''' A fresh element reports two decimal places until a value is assigned.
		''' </summary>
		Private intDecimalPlaces As Integer = 2

		<clsFieldDescriptor("Minvalue", GetType(Decimal?), Nothing, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Minvalue", 10, GetType(Decimal?), "", "PCParameter", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		Public Property MinValue As Decimal?
			Get
				MinValue = decMinValue
			End Get
			Set(value As Decimal?)
				decMinValue = value
			End Set
		End Property
		Private decMinValue As Decimal?

		<clsFieldDescriptor("Maxvalue", GetType(Decimal?), Nothing, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Maxvalue", 11, GetType(Decimal?), "", "PCParameter", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		Public Property MaxValue As Decimal?
			Get
				MaxValue = decMaxValue
			End Get
			Set(value As Decimal?)
				decMaxValue = value
			End Set
		End Property
		Private decMaxValue As Decimal?

		<clsFieldDescriptor("LOVPairID", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("ListOfValuesID", 12, GetType(Integer), "", "PCParameter", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		Public Property ListOfValuesID As Integer
			Get
				ListOfValuesID = intLOVPairID
			End Get
			Set(value As Integer)
				intLOVPairID = value
			End Set
		End Property
		Private intLOVPairID As Integer

#End Region

#Region "PCParameter-Group"

		''' <summary>
		''' Stored ID of the PC parameter group this row belongs to; P_GroupMappingIndex converts it
		''' to and from a position in the session's group list.
		''' </summary>
		<clsFieldDescriptor("FK_P_group_mappingID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
		<clsFieldDescriptorSortFilter(False, False, enFilterGroupScope.PCGroups, -1, GetType(Integer))>
		Public Property FK_P_GroupMappingID As Integer
			Get
				FK_P_GroupMappingID = intFKPGroupMappingID
			End Get
			Set(value As Integer)
				intFKPGroupMappingID = value
			End Set
		End Property
		Private intFKPGroupMappingID As Integer

		<clsFieldDescriptorUserfriendlyExtended("PCParametergroup", 16, GetType(Integer), "", "PCParameter-Group", enDisplayRegion.Left, True, "PCParameterGroups", "PCOrder=0", 175, 235, False)>
		Public Property P_GroupMappingIndex As Integer
			Get
				' Same lookup as PCParameterDefIndex, against PCParameterGroups: the first group
				' whose ID matches sets the cached index, and no match keeps the previous one.
				For Each oGroup As clsPCParameterGroup In SessionData.BigFlatTable.PCParameterGroups
					If oGroup.ID = intFKPGroupMappingID Then
						intPGroupMappingIndex = SessionData.BigFlatTable.PCParameterGroups.IndexOf(oGroup)
						Exit For
					End If
				Next
				P_GroupMappingIndex = intPGroupMappingIndex
			End Get
			Set(value As Integer)
				intPGroupMappingIndex = value
				' The index must be a valid position in PCParameterGroups; the group found there
				' supplies the new foreign-key ID.
				intFKPGroupMappingID = SessionData.BigFlatTable.PCParameterGroups(intPGroupMappingIndex).ID
			End Set
		End Property
		Private intPGroupMappingIndex As Integer

		''' <summary>
		''' Position of the row inside its PC parameter group; it is persisted and offered for
		''' sorting and filtering.
		''' </summary>
		<clsFieldDescriptorUserfriendlyExtended("Order", 17, GetType(Integer), "", "PCParameter-Group", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		<clsFieldDescriptor("P_Group_Mapping_Order", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, -1, GetType(Integer))>
		Public Property PCOrder As Integer
			Get
				PCOrder = intPCOrder
			End Get
			Set(value As Integer)
				intPCOrder = value
			End Set
		End Property
		Private intPCOrder As Integer

#End Region

#Region "DefaultValue"

		''' <summary>
		''' DefaultValueDec and DefaultValueDecGUI hold the same value in two fields, and each
		''' setter writes both. The persisted getter only reports it when PCParameterTypeEnum is
		''' DECIMAL. Example: with type BOOLEAN and 3.5 stored, DefaultValueDec returns Nothing
		''' while DefaultValueDecGUI still returns 3.5.
		''' </summary>
		<clsFieldDescriptor("DefVal_Dec", GetType(Decimal), Nothing, False, enTableNames.BigFlatTable, False)>
		Public Property DefaultValueDec As Decimal?
			Get
				If Not decDefaultValue Is Nothing Then
					If PCParameterTypeEnum = enDatatypes.DECIMAL Then
						DefaultValueDec = decDefaultValue
					Else
						DefaultValueDec = Nothing
					End If
				Else
					DefaultValueDec = Nothing
				End If
			End Get
			Set(value As Decimal?)
				decDefaultValue = value
				decDefaultValueGUI = value
			End Set
		End Property
		Private decDefaultValue As Decimal?

		<clsFieldDescriptorUserfriendlyExtended("DefaultValue (dec)", 18, GetType(Decimal?), "", "PCParameter DefaultValue", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		Public Property DefaultValueDecGUI As Decimal?
			Get
				' The GUI view returns the stored value whatever the parameter type, so the
				' display keeps showing it after the type changes.
				If Not decDefaultValueGUI Is Nothing Then
					DefaultValueDecGUI = decDefaultValueGUI
				Else
					DefaultValueDecGUI = Nothing
				End If
			End Get
			Set(value As Decimal?)
				decDefaultValueGUI = value
				decDefaultValue = value
			End Set
		End Property
		Private decDefaultValueGUI As Decimal?

		''' <summary>
		''' Same scheme as the decimal default: both fields are written together, and the persisted
		''' getter returns the value only when PCParameterTypeEnum is BOOLEAN, otherwise Nothing.
		''' </summary>
		<clsFieldDescriptor("DefVal_Bool", GetType(Boolean), False, False, enTableNames.BigFlatTable, False)>
		Public Property DefaultValueBool As Boolean?
			Get
				If Not bDefaultValue Is Nothing Then
					If PCParameterTypeEnum = enDatatypes.BOOLEAN Then
						DefaultValueBool = bDefaultValue
					Else
						DefaultValueBool = Nothing
					End If
				Else
					DefaultValueBool = Nothing
				End If
			End Get
			Set(value As Boolean?)
				bDefaultValue = value
				bDefaultValueGUI = value
			End Set
		End Property
		Private bDefaultValue As Boolean?

		<clsFieldDescriptorUserfriendlyExtended("DefaultValue (bool)", 19, GetType(Boolean?), "", "PCParameter DefaultValue", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		Public Property DefaultValueBoolGUI As Boolean?
			Get
				If Not bDefaultValueGUI Is Nothing Then
					DefaultValueBoolGUI = bDefaultValueGUI
				Else
					DefaultValueBoolGUI = Nothing
				End If
			End Get
			Set(value As Boolean?)
				bDefaultValueGUI = value
				bDefaultValue = value
			End Set
		End Property
		Private bDefaultValueGUI As Boolean?

		''' <summary>
		''' The char default has only this GUI view; it writes both char fields but has no
		''' type-filtered getter and no storage or display attribute.
		''' </summary>
		Public Property DefaultValueCharGUI As Char?
			Get
				If Not chrDefaultValueGUI Is Nothing Then
					DefaultValueCharGUI = chrDefaultValueGUI
				Else
					DefaultValueCharGUI = Nothing
				End If
			End Get
			Set(value As Char?)
				chrDefaultValueGUI = value
				chrDefaultValue = value
			End Set
		End Property
		Private chrDefaultValue As Char?
		Private chrDefaultValueGUI As Char?

		''' <summary>
		''' Same scheme as the decimal default, held as UInt32?: the persisted getter returns the
		''' value only when PCParameterTypeEnum is BYTE.
		''' </summary>
		<clsFieldDescriptor("DefVal_Byte", GetType(UInt32), CType(0, UInt32), False, enTableNames.BigFlatTable, False)>
		Public Property DefaultValueByte As UInt32?
			Get
				If Not btDefaultValue Is Nothing Then
					If PCParameterTypeEnum = enDatatypes.BYTE Then
						DefaultValueByte = btDefaultValue
					Else
						DefaultValueByte = Nothing
					End If
				Else
					DefaultValueByte = Nothing
				End If
			End Get
			Set(value As UInt32?)
				btDefaultValue = value
				btDefaultValueGUI = value
			End Set
		End Property
		Private btDefaultValue As UInt32?

		<clsFieldDescriptorUserfriendlyExtended("DefaultValue (byte)", 20, GetType(UInt32?), "", "PCParameter DefaultValue", enDisplayRegion.Left, False, "", "", 0, 0, False)>
		Public Property DefaultValueByteGUI As UInt32?
			Get
				' Returns the stored value regardless of the parameter type, so a value kept from
				' an earlier type stays visible here.
				If Not btDefaultValueGUI Is Nothing Then
					DefaultValueByteGUI = btDefaultValueGUI
				Else
					DefaultValueByteGUI = Nothing
				End If
			End Get
			Set(value As UInt32?)
				btDefaultValueGUI = value
				btDefaultValue = value
			End Set
		End Property
		Private btDefaultValueGUI As UInt32?

#End Region

#Region "PCParameter Security"

		''' <summary>
		''' Visibility and edit rights are kept as plain strings; nothing in this class parses or
		''' checks their content.
		''' </summary>
		<clsFieldDescriptor("P_Sec_Visible", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Visible", 21, GetType(String), "", "PCParameter Security", enDisplayRegion.Left, False, "", "", 255, 215, False)>
		Public Property SecVisible As String
			Get
				SecVisible = strSecVisible
			End Get
			Set(value As String)
				strSecVisible = value
			End Set
		End Property
		Private strSecVisible As String

		<clsFieldDescriptor("P_Sec_Editable", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Editable", 22, GetType(String), "", "PCParameter Security", enDisplayRegion.Left, False, "", "", 255, 215, False)>
		Public Property SecEditable As String
			Get
				SecEditable = strSecEditable
			End Get
			Set(value As String)
				strSecEditable = value
			End Set
		End Property
		Private strSecEditable As String

#End Region

#Region "PCParameter Description"

		''' <summary>
		''' The four text fields are plain persisted strings; the short text, long text and text
		''' area also carry sort/filter attributes, while the tooltip does not.
		''' </summary>
		<clsFieldDescriptor("H_Short_Text", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("ShortText", 1, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 80, 215, False)>
		<clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, "", GetType(String))>
		Public Property Shorttext As String
			Get
				Shorttext = strShorttext
			End Get
			Set(value As String)
				strShorttext = value
			End Set
		End Property
		Private strShorttext As String

		<clsFieldDescriptor("H_Long_Text", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("LongText", 2, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 450, 215, False)>
		<clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, "", GetType(String))>
		Public Property Longtext As String
			Get
				Longtext = strLongtext
			End Get
			Set(value As String)
				strLongtext = value
			End Set
		End Property
		Private strLongtext As String

		<clsFieldDescriptor("Textarea", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Textarea", 3, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 450, 215, False)>
		<clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, "", GetType(String))>
		Public Property Textarea As String
			Get
				Textarea = strTextarea
			End Get
			Set(value As String)
				strTextarea = value
			End Set
		End Property
		Private strTextarea As String

		<clsFieldDescriptor("Tooltip", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("ToolTip", 4, GetType(String), "", "PCParameter Description", enDisplayRegion.Left, False, "", "", 80, 215, False)>
		Public Property Toottip As String
			Get
				Toottip = strToottip
			End Get
			Set(value As String)
				strToottip = value
			End Set
		End Property
		Private strToottip As String

#End Region

#Region "FWParameter Description"

		''' <summary>
		''' ID of an entry in SessionData.BigFlatTable.FWParameterCommons, without a storage
		''' attribute, reached through FWParameterIndex.
		''' </summary>
		Public Property FWParameterID As Integer
			Get
				FWParameterID = intFWID
			End Get
			Set(value As Integer)
				intFWID = value
			End Set
		End Property
		Private intFWID As Integer

		Public Property FWParameterIndex As Integer
			Get
				' Finds the position of the first firmware common entry whose ID matches intFWID;
				' without a match, the previously cached index is returned.
				For Each oFWParamCommon As clsFWParamCommon In SessionData.BigFlatTable.FWParameterCommons
					If oFWParamCommon.ID = intFWID Then
						intFWIndex = SessionData.BigFlatTable.FWParameterCommons.IndexOf(oFWParamCommon)
						Exit For
					End If
				Next
				FWParameterIndex = intFWIndex
			End Get
			Set(value As Integer)
				intFWIndex = value
				' The index must be a valid position in FWParameterCommons; the ID stored there
				' becomes the new intFWID.
				intFWID = SessionData.BigFlatTable.FWParameterCommons(intFWIndex).ID
			End Set
		End Property
		Private intFWIndex As Integer

		<clsFieldDescriptor("F_Description", GetType(String), "", False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("FWParameter Description", 5, GetType(String), "", "FWParameter", enDisplayRegion.Right, False, "", "", 450, 215, False)>
		Public Property Description As String
			Get
				Description = strFWDescription
			End Get
			Set(value As String)
				strFWDescription = value
			End Set
		End Property
		Private strFWDescription As String

		''' <summary>
		''' DatatypeChar and DatatypeEn pair a persisted char with an enFWParameterType: 'S' maps to
		''' SIMPLE and 'C' to COMPLEX.
		''' </summary>
		<clsFieldDescriptor("Type", GetType(Char), "S"c, False, enTableNames.BigFlatTable, False)>
		Public Property DatatypeChar As Char
			Get
				' Before any assignment the nullable field holds Nothing, and GetValueOrDefault
				' then yields the char with code zero.
				DatatypeChar = chrDatatype.GetValueOrDefault()
			End Get
			Set(value As Char)
				chrDatatype = value
				Select Case value
					Case "S"c
						If DatatypeEn <> enFWParameterType.SIMPLE Then DatatypeEn = enFWParameterType.SIMPLE
					Case "C"c
						If DatatypeEn <> enFWParameterType.COMPLEX Then DatatypeEn = enFWParameterType.COMPLEX
					' An unrecognised char maps to SIMPLE. If the enum was not SIMPLE yet, the
					' enum setter writes 'S' back, so the char is replaced; if it already was
					' SIMPLE, no call is made and the unrecognised char is kept as given.
					Case Else
						If DatatypeEn <> enFWParameterType.SIMPLE Then DatatypeEn = enFWParameterType.SIMPLE
				End Select
			End Set
		End Property
		Private chrDatatype As Char?

		<clsFieldDescriptorUserfriendlyExtended("Datatype", 6, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, True, "EnumFWParameterTypeAL", "SignedEn=0;Bitcount=0;Bitoffset=0;Bitfeld=0;ContainerSize=0;ArrayEn=0", 175, 175, False)>
		Public Property DatatypeEn As enFWParameterType
			Get
				DatatypeEn = oDatatype
			End Get
			Set(value As enFWParameterType)
				oDatatype = value
				Select Case value
					Case enFWParameterType.SIMPLE
						If DatatypeChar <> "S"c Then DatatypeChar = "S"c
					Case enFWParameterType.COMPLEX
						If DatatypeChar <> "C"c Then DatatypeChar = "C"c
					' Any enum value other than SIMPLE and COMPLEX writes 'S' through
					' DatatypeChar, whose setter then finds the enum already set and stops.
					Case Else
						If DatatypeChar <> "S"c Then DatatypeChar = "S"c
				End Select
			End Set
		End Property
		Private oDatatype As enFWParameterType

		''' <summary>
		''' SignedChr and SignedEn pair a persisted nullable char with enSigned: 'S' maps to SIGNED
		''' and 'U' to UNSIGNED.
		''' </summary>
		<clsFieldDescriptor("Signed_Number", GetType(Char), "S"c, False, enTableNames.BigFlatTable, False)>
		Public Property SignedChr As Char?
			Get
				SignedChr = chrSigned
			End Get
			Set(value As Char?)
				chrSigned = value
				' The nullable char is compared through ToString, which gives an empty string for
				' Nothing, so Nothing falls into Case Else with other unknown chars.
				Select Case value.ToString
					Case "S" : If Not SignedEn = enSigned.SIGNED Then SignedEn = enSigned.SIGNED
					Case "U" : If Not SignedEn = enSigned.UNSIGNED Then SignedEn = enSigned.UNSIGNED
					' Here Nothing compares against the enum's zero value; only when SignedEn
					' differs from it is NOT_SPECIFIED set. That value then reaches the Case Else
					' below, which writes 'U' back and ends with UNSIGNED and 'U'.
					Case Else : If SignedEn <> Nothing Then SignedEn = enSigned.NOT_SPECIFIED
				End Select
			End Set
		End Property
		Private chrSigned As Char?

		<clsFieldDescriptorUserfriendlyExtended("Signed", 7, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, True, "EnumSignedAL", "", 175, 175, False)>
		Public Property SignedEn As enSigned
			Get
				SignedEn = oSigned
			End Get
			Set(value As enSigned)
				oSigned = value
				' SIGNED writes 'S' and UNSIGNED writes 'U' to the char; every other enum value
				' writes 'U', which the char setter maps back to UNSIGNED.
				Select Case value
					Case enSigned.SIGNED
						If Not SignedChr.ToString = "S" Then SignedChr = "S"c
					Case enSigned.UNSIGNED
						If Not SignedChr.ToString = "U" Then SignedChr = "U"c
					Case Else
						If Not SignedChr.ToString = "U" Then SignedChr = "U"c
				End Select
			End Set
		End Property
		Private oSigned As enSigned

		<clsFieldDescriptor("Bitcount", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Bitcount", 8, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		Public Property Bitcount As Integer
			Get
				' Kept as Integer? but exposed as Integer; an unset bit count reads as 0 through
				' GetValueOrDefault, and the same holds for Bitoffset below.
				Bitcount = intBitcount.GetValueOrDefault()
			End Get
			Set(value As Integer)
				intBitcount = value
			End Set
		End Property
		Private intBitcount As Integer?

		<clsFieldDescriptor("Bitoffset", GetType(Integer), 0, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Bitoffset", 9, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		Public Property Bitoffset As Integer
			Get
				Bitoffset = intBitoffset.GetValueOrDefault()
			End Get
			Set(value As Integer)
				intBitoffset = value
			End Set
		End Property
		Private intBitoffset As Integer?

		''' <summary>
		''' Stays nullable all the way through, so an unset container size reaches callers and
		''' storage as Nothing rather than 0.
		''' </summary>
		<clsFieldDescriptor("Container_Size", GetType(Integer?), Nothing, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Container Size", 11, GetType(Integer?), "", "FWParameter type", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		Public Property ContainerSize As Integer?
			Get
				ContainerSize = intContainerSize
			End Get
			Set(value As Integer?)
				intContainerSize = value
			End Set
		End Property
		Private intContainerSize As Integer?

		<clsFieldDescriptor("Array", GetType(Char), "N"c, False, enTableNames.BigFlatTable, False)>
		Public Property ArrayChar As Char
			Get
				ArrayChar = chrArray
			End Get
			Set(value As Char)
				chrArray = value
				' Maps the persisted array char to enParameterarray: C, G, D, H, E, I, V, O and N
				' each select one member. Any other char selects NUMERIC, and if the enum was not
				' NUMERIC before, the round trip replaces the char with 'O'.
				Select Case value.ToString()
					Case "C" : If ArrayEn <> enParameterarray.MOTORCHANNEL Then ArrayEn = enParameterarray.MOTORCHANNEL
					Case "G" : If ArrayEn <> enParameterarray.MOTORGROUP Then ArrayEn = enParameterarray.MOTORGROUP
					Case "D" : If ArrayEn <> enParameterarray.MFCHANNEL Then ArrayEn = enParameterarray.MFCHANNEL
					Case "H" : If ArrayEn <> enParameterarray.MFGROUP Then ArrayEn = enParameterarray.MFGROUP
					Case "E" : If ArrayEn <> enParameterarray.PWMCHANNEL Then ArrayEn = enParameterarray.PWMCHANNEL
					Case "I" : If ArrayEn <> enParameterarray.PWMGROUP Then ArrayEn = enParameterarray.PWMGROUP
					Case "V" : If ArrayEn <> enParameterarray.ACTUATORVARIANT Then ArrayEn = enParameterarray.ACTUATORVARIANT
					Case "O" : If ArrayEn <> enParameterarray.NUMERIC Then ArrayEn = enParameterarray.NUMERIC
					Case "N" : If ArrayEn <> enParameterarray.NONE Then ArrayEn = enParameterarray.NONE
					Case Else : If ArrayEn <> enParameterarray.NUMERIC Then ArrayEn = enParameterarray.NUMERIC
				End Select
			End Set
		End Property
		Private chrArray As Char? = ""

		<clsFieldDescriptorUserfriendlyExtended("Arraytype", 12, GetType(Integer), "", "FWParameter type", enDisplayRegion.Right, True, "EnumParameterarrayAL", "", 175, 175, False)>
		Public Property ArrayEn As enParameterarray
			Get
				ArrayEn = oArray
			End Get
			Set(value As enParameterarray)
				oArray = value
				' Inverse table of ArrayChar; an enum value outside the listed ones writes 'O',
				' the same char used for NUMERIC.
				Select Case value
					Case enParameterarray.MOTORCHANNEL : If ArrayChar <> "C"c Then ArrayChar = "C"c
					Case enParameterarray.MOTORGROUP : If ArrayChar <> "G"c Then ArrayChar = "G"c
					Case enParameterarray.MFCHANNEL : If ArrayChar <> "D"c Then ArrayChar = "D"c
					Case enParameterarray.MFGROUP : If ArrayChar <> "H"c Then ArrayChar = "H"c
					Case enParameterarray.PWMCHANNEL : If ArrayChar <> "E"c Then ArrayChar = "E"c
					Case enParameterarray.PWMGROUP : If ArrayChar <> "I"c Then ArrayChar = "I"c
					Case enParameterarray.ACTUATORVARIANT : If ArrayChar <> "V"c Then ArrayChar = "V"c
					Case enParameterarray.NUMERIC : If ArrayChar <> "O"c Then ArrayChar = "O"c
					Case enParameterarray.NONE : If ArrayChar <> "N"c Then ArrayChar = "N"c
					Case Else : If ArrayChar <> "O"c Then ArrayChar = "O"c
				End Select
			End Set
		End Property
		Private oArray As enParameterarray

		''' <summary>
		''' Stored ID of the struct this firmware parameter uses; the display attribute offers it as
		''' a choice from the structs list.
		''' </summary>
		<clsFieldDescriptor("FK_StructID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
		<clsFieldDescriptorUserfriendlyExtended("Struct", 13, GetType(Integer), "", "FWParameter struct", enDisplayRegion.Right, True, "Structs", "SignedEn>0;Bitcount>0", 175, 175, False)>
		Public Property FKStructID As Integer
			Get
				FKStructID = intFKStructID
			End Get
			Set(value As Integer)
				intFKStructID = value
			End Set
		End Property
		Private intFKStructID As Integer

		''' <summary>
		''' Stored parent ID within a struct; no lookup or check against other rows happens here.
		''' </summary>
		<clsFieldDescriptor("F_ParentID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
		<clsFieldDescriptorUserfriendlyExtended("ParentID", 14, GetType(Integer), "", "FWParameter struct", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		Public Property FWParentID As Integer
			Get
				FWParentID = intFWParentID
			End Get
			Set(value As Integer)
				intFWParentID = value
			End Set
		End Property
		Private intFWParentID As Integer

#End Region

#Region "FWParameter-Group"

		''' <summary>
		''' Stored ID of the firmware parameter group; FWParametergroupIndex converts it to and from
		''' a list position.
		''' </summary>
		<clsFieldDescriptor("FK_ParametergroupID", GetType(Integer), -1, False, enTableNames.BigFlatTable, True)>
		<clsFieldDescriptorSortFilter(False, False, enFilterGroupScope.FWGroups, -1, GetType(Integer))>
		Public Property FK_ParametergroupID As Integer
			Get
				FK_ParametergroupID = intFKParametergroupID
			End Get
			Set(value As Integer)
				intFKParametergroupID = value
			End Set
		End Property
		Private intFKParametergroupID As Integer

		<clsFieldDescriptorUserfriendlyExtended("FWParametergroup", 15, GetType(Integer), "", "FWParameter-Group", enDisplayRegion.Right, True, "FWParameterGroups", "FWOrder=0", 175, 235, False)>
		Public Property FWParametergroupIndex As Integer
			Get
				' Same lookup pattern against FWParameterGroups: the first group with a matching
				' ID sets the cached index, and no match leaves the previous index in place.
				For Each oGroup As clsFWParametergroup In SessionData.BigFlatTable.FWParameterGroups
					If oGroup.ID = intFKParametergroupID Then
						intFWParametergroupIndex = SessionData.BigFlatTable.FWParameterGroups.IndexOf(oGroup)
						Exit For
					End If
				Next
				FWParametergroupIndex = intFWParametergroupIndex
			End Get
			Set(value As Integer)
				intFWParametergroupIndex = value
				' The index must be a valid position in FWParameterGroups; the group found there
				' supplies the new foreign-key ID.
				intFKParametergroupID = SessionData.BigFlatTable.FWParameterGroups(intFWParametergroupIndex).ID
			End Set
		End Property
		Private intFWParametergroupIndex As Integer

		''' <summary>
		''' Position of the row inside its firmware parameter group, persisted and offered for
		''' sorting and filtering.
		''' </summary>
		<clsFieldDescriptor("P_Order", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
		<clsFieldDescriptorUserfriendlyExtended("Order", 16, GetType(Integer), "", "FWParameter-Group", enDisplayRegion.Right, False, "", "", 0, 0, False)>
		<clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, -1, GetType(Integer))>
		Public Property FWOrder As Integer
			Get
				FWOrder = intFWOrder
			End Get
			Set(value As Integer)
				intFWOrder = value
			End Set
		End Property
		Private intFWOrder As Integer

#End Region

		''' <summary>
		''' FWParameterCType and FWParameterCTypeEnum share the field oFWParameterCType, so the
		''' persisted integer and the enParameterDataType view always read the same value.
		''' </summary>
		<clsFieldDescriptor("FK_F_Parameter_Type", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
		Public Property FWParameterCType As Integer
			Get
				FWParameterCType = oFWParameterCType
			End Get
			Set(value As Integer)
				oFWParameterCType = value
			End Set
		End Property

		<clsFieldDescriptorUserfriendlyExtended("ParameterType", 17, GetType(Integer), "", "FWParameter", enDisplayRegion.Right, True, "EnumFWParameterCTypeAL", "", 175, 175, False)>
		<clsFieldDescriptorSortFilter(True, True, enFilterGroupScope.NOT_SPECIFIED, -1, GetType(Integer))>
		Public Property FWParameterCTypeEnum As enParameterDataType
			Get
				FWParameterCTypeEnum = oFWParameterCType
			End Get
			Set(value As enParameterDataType)
				oFWParameterCType = value
			End Set
		End Property
		Private oFWParameterCType As enParameterDataType

		''' <summary>
		''' Stored reference to a local PC parameter, used as given; no lookup is done for it in
		''' this class.
		''' </summary>
		<clsFieldDescriptor("FK_P_LocalParamID", GetType(Integer), -1, False, enTableNames.BigFlatTable, False)>
		Public Property FK_P_LocalParamID As Integer
			Get
				FK_P_LocalParamID = intFK_P_LocalParamID
			End Get
			Set(value As Integer)
				intFK_P_LocalParamID = value
			End Set
		End Property
		Private intFK_P_LocalParamID As Integer

		''' <summary>
		''' Persisted flag kept as given; this class reads it nowhere else.
		''' </summary>
		<clsFieldDescriptor("LocalParamReadonly", GetType(Boolean), False, False, enTableNames.BigFlatTable, False)>
		Public Property IsLocalParamReadonly As Boolean
			Get
				IsLocalParamReadonly = bLocalParamReadonly
			End Get
			Set(value As Boolean)
				bLocalParamReadonly = value
			End Set
		End Property
		Private bLocalParamReadonly As Boolean

#Region "IChangeLogInterface"
		''' <summary>
		''' Assigns the key through the ID property, so -1 would first mark the row NewEntry, and
		''' then forces NotChanged; the ChangeLog setter allows that step because it only blocks
		''' ChangedValue over NewEntry. Example: a new row with ID -1 and NewEntry becomes ID 57 and
		''' NotChanged after setPrimaryKey(57).
		''' </summary>
		Public Sub setPrimaryKey(intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
			ID = intNewID
			ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
		End Sub
#End Region

#Region "ISessionData"
		''' <summary>
		''' Session reference that every index property dereferences to reach the shared lists;
		''' while it is Nothing, reading or writing those properties throws a
		''' NullReferenceException.
		''' </summary>
		Public Property SessionData As ISessionData
			Get
				SessionData = _SessionData
			End Get
			Set(value As ISessionData)
				_SessionData = value
			End Set
		End Property
		Private _SessionData As ISessionData
#End Region
	End Class
End Namespace
