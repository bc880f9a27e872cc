Option Strict Off

Imports GarroVik.JTAG
Imports System.ComponentModel
Imports System.Globalization

Namespace GarroVik.Communication
Partial Public Class FactoryParameterLOGICdrive2_0
	Implements IFactoryParameter

#Region "Private methods"
	''' <summary>
	''' Builds ParameterFlashStructure.
	''' </summary>
	''' <param name="lazyLoad">When set, only the factory image size is registered and the parameter definitions are not built.</param>
	<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
	Private Sub BuildParameterStructure110(Optional lazyLoad As Boolean = False)
		' lstFWCalculationParameter and oParameterSetDefinition are assigned only inside the Not
		' lazyLoad branch, and nothing outside that branch reads them.
		Dim lstFWCalculationParameter As List(Of Integer)
		' Every ParameterID below is this base plus an offset. The offsets do not follow display
		' order; for example hardwareRevision is base + 73 but shown at position 11. The
		' calculation list at the end names entries by the same offsets, so changing an offset
		' here means changing it there as well. No two entries, including sub-entries, share an
		' offset in this set.
		Dim iFactoryBaseAddress As Integer = 7100
		' Every registration in this method is keyed by this Version. Changing it here moves the
		' image size, the set, the flat lookup and the calculation list together.
		Dim oExecuterVersion As New Version("1.1.0")
		' Holds only top-level entries, keyed by display position. The sub-entries of the four
		' COMPLEX words sit in their own SortedLists, reached through ParameterList. Iterating
		' this list, as the combobox fill near the end does, therefore never visits a sub-entry.
		Dim oParameterSetDefinition As SortedList(Of Integer, SParameterDefinition)
		' Reused for every top-level entry. Each block assigns a New definition, fills its
		' settings and ends with an Add under its display key. Nothing reads the variable between
		' one Add and the next New.
		Dim sParam As SParameterDefinition
		' Used only for the sub-entries of app_firmware_identity and flashWriteAutoFlushTimeout.
		' The bridge-driver flag byte and the MON settings word use subParam2 and subParam4, each
		' declared beside its own list further down.
		Dim subParam As SParameterDefinition

		' The image size is registered even when lazyLoad is set, and only if no entry exists yet.
		' A later call never overwrites it. System.Version compares by value, so this new
		' Version("1.1.0") instance still finds a key added by an earlier call.
		If Not dictFactoryImageSizes.ContainsKey(oExecuterVersion) Then
			' MethodImplOptions.Synchronized on this instance method holds a lock on the object
			' for the whole call. This ContainsKey and Add pair, like the remove-then-add pairs at
			' the end, therefore cannot interleave with another call of this method on the same
			' instance. The value stored for 1.1.0 is C_FACTORY_IMAGE_SIZE.
			dictFactoryImageSizes.Add(oExecuterVersion, C_FACTORY_IMAGE_SIZE)
		End If

		' With lazyLoad set, nothing below runs. Any set, flat structure or calculation list
		' already stored for 1.1.0 stays as it was.
		If Not lazyLoad Then
			' A new list is made on every full build, so ids gathered by an earlier build never
			' carry over. The list an earlier build stored in ParameterBaseFWCalculation is a
			' different object. It is replaced at the end, not modified.
			lstFWCalculationParameter = New List(Of Integer)

			' The key of this SortedList is the display position, and entries are kept in key
			' order whatever order the Add calls come in. SortedList.Add throws ArgumentException
			' for a key that is already present, so every key in one list has to be unique. The
			' same rule applies to each sub-entry list.
			oParameterSetDefinition = New SortedList(Of Integer, SParameterDefinition)

			' app_firmware_identity is a single 32-bit COMPLEX word split into the five bit fields
			' below. They are 4 + 12 + 8 + 4 + 4 = 32 bits wide at offsets 0, 4, 16, 24 and 28, so
			' they are contiguous and fill the word exactly. There is no spare bit, so a new field
			' can only take bits from an existing one.
			sParam = New SParameterDefinition
			' Offset 0 gives this COMPLEX parent id 7100 with the base of 7100. Its five
			' sub-fields take the next five offsets, base + 1 to base + 5, in the same order as
			' their bit positions inside the word.
			sParam.ParameterID = iFactoryBaseAddress + 0
			' Description holds the identifier-style name, and the text settings further down hold
			' the labels. On all four COMPLEX parents the English and German texts are empty
			' strings, so only the sub-entries carry labels.
			sParam.Description = "app_firmware_identity"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			' Only COMPLEX entries receive a ParameterList, and every BITELEMENT entry in this
			' method lives inside one. Four words are built this way: this one,
			' flashWriteAutoFlushTimeout, bdrvIchargeDischargeFullRange and
			' mcalmeasurementcore_mon_settings.
			sParam.ParameterTypeEn = EnumFWParameterType.COMPLEX

			' Sub-entries go into their own SortedList, keyed by their display position. On plain
			' entries ParameterList stays Nothing.
			Dim tempList As New SortedList(Of Integer, SParameterDefinition)

			' Each definition is created with New, so no setting from the previous one carries
			' over. This matters for optional settings such as help texts or combobox flags that
			' some entries never assign.
			subParam = New SParameterDefinition
			' base + 1 = 7101, the first of the five consecutive sub-field ids 7101 to 7105.
			subParam.ParameterID = iFactoryBaseAddress + 1
			' The lowest field of the word. With Bitoffset 0 its value occupies the four least
			' significant bits.
			subParam.Description = "productVariant"
			subParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			' BITELEMENT marks a slice of the parent word, placed by Bitcount and Bitoffset. Every
			' sub-entry in this method uses this type, and no top-level entry does.
			subParam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			' Sub-entries never nest further. Every BITELEMENT in this method sets ParameterList
			' to Nothing.
			subParam.ParameterList = Nothing
			subParam.SignedEn = EnumSigned.UNSIGNED
			' Bits 0-3 of the word, so at most 16 distinct values.
			subParam.Bitcount = 4
			subParam.Bitoffset = 0
			' Min and Max are both 0 here. Entries that define a real range set both values
			' explicitly, for example csaGain with 10 to 20 or numberOfPolePairs with 1 to 255.
			subParam.Min = 0
			subParam.Max = 0
			' Scaling and Multiplier are 0, and both converters are set to Nothing a few lines
			' below. No conversion function is attached to this field.
			subParam.Scaling = 0
			subParam.Multiplier = 0
			' Every entry and sub-entry in this set uses READ_WRITE, except the eight
			' productionInfo words, which use READ.
			subParam.ACL = EnumAccessControl.READ_WRITE
			' Every entry and sub-entry in this method uses NO_ACCESS here, whatever its ACL.
			subParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam.ConvertFunctionToFW = Nothing
			subParam.ConvertFunctionToPC = Nothing
			' On every entry in this set the English and German labels are the same string. Where
			' help texts exist, the German field likewise repeats the English text.
			subParam.TextEnglish = "Product Variant"
			subParam.TextGerman = "Product Variant"
			' Both group names are empty strings on every entry in this method, top-level and
			' sub-entries alike.
			subParam.GroupNameEnglish = ""
			subParam.GroupNameGerman = ""
			' PCOrder repeats the SortedList key used in the Add at the end of the block, here 1.
			' This holds for every entry in the method. The values also never repeat between
			' top-level and sub-entries: the flash word has 50, its sub-entries 51 and 52, and the
			' next padding 55.
			subParam.PCOrder = 1
			' The first three identity sub-fields are comboboxes with EnableComboboxValueInput set
			' to True. The reserved nibble at the end is a textbox.
			subParam.InputControl = EnumInputControl.COMBOBOX
			' Every entry in this set gets a fresh ComboboxElements list, including TEXTBOX and
			' CHECKBOX entries. Code reading it therefore never finds Nothing, only a list that
			' may be empty.
			subParam.ComboboxElements = New List(Of [Enum])
			' A single choice, STANDARD. A List keeps members in the order of the Add calls, so
			' each hand-filled combobox here shows its choices in the written order. The enum list
			' filled by the loop at the end is ordered differently.
			subParam.ComboboxElements.Add(EnInternalProductVariant_Standard.STANDARD)
			subParam.EnableComboboxValueInput = True
			subParam.Unit = ""
			subParam.NumericPrecision = 0
			' The default is the plain number 0, not an enum member, although the choices are enum
			' members.
			subParam.DefaultValue = 0
			' Key 1 in this word's own list. Keys 1 to 5 follow the bit order from the lowest
			' field to the highest.
			tempList.Add(1, subParam)

			subParam = New SParameterDefinition
			' base + 2 = 7102, the second sub-field id.
			subParam.ParameterID = iFactoryBaseAddress + 2
			subParam.Description = "productType"
			subParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam.ParameterList = Nothing
			subParam.SignedEn = EnumSigned.UNSIGNED
			' Bits 4-15. Twelve bits allow values 0 to 4095, which covers the default of 13.
			subParam.Bitcount = 12
			' Offset 4 = 0 + 4 places this field directly above productVariant's four bits, so it
			' spans bits 4 to 15.
			subParam.Bitoffset = 4
			subParam.Min = 0
			subParam.Max = 0
			subParam.Scaling = 0
			subParam.Multiplier = 0
			subParam.ACL = EnumAccessControl.READ_WRITE
			subParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam.ConvertFunctionToFW = Nothing
			subParam.ConvertFunctionToPC = Nothing
			subParam.TextEnglish = "Product Type"
			subParam.TextGerman = "Product Type"
			subParam.GroupNameEnglish = ""
			subParam.GroupNameGerman = ""
			subParam.PCOrder = 2
			subParam.InputControl = EnumInputControl.COMBOBOX
			subParam.ComboboxElements = New List(Of [Enum])
			' Five EnInternalProductType choices, shown in the order they are added here.
			subParam.ComboboxElements.Add(EnInternalProductType.UNKNOWN)
			subParam.ComboboxElements.Add(EnInternalProductType.DMS_GENERIC)
			subParam.ComboboxElements.Add(EnInternalProductType.DMS_DMD500)
			subParam.ComboboxElements.Add(EnInternalProductType.DMS_DMD660)
			subParam.ComboboxElements.Add(EnInternalProductType.DMS_DMG90)
			subParam.EnableComboboxValueInput = True
			subParam.Unit = ""
			subParam.NumericPrecision = 0
			subParam.DefaultValue = 13
			' Key 2, the second field in bit order.
			tempList.Add(2, subParam)

			subParam = New SParameterDefinition
			' base + 3 = 7103.
			subParam.ParameterID = iFactoryBaseAddress + 3
			subParam.Description = "firmwareType"
			subParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam.ParameterList = Nothing
			subParam.SignedEn = EnumSigned.UNSIGNED
			' Bits 16-23, values 0 to 255.
			subParam.Bitcount = 8
			' Offset 16 = 4 + 12 places this field directly above productType.
			subParam.Bitoffset = 16
			subParam.Min = 0
			subParam.Max = 0
			subParam.Scaling = 0
			subParam.Multiplier = 0
			subParam.ACL = EnumAccessControl.READ_WRITE
			subParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam.ConvertFunctionToFW = Nothing
			subParam.ConvertFunctionToPC = Nothing
			subParam.TextEnglish = "Firmware Type"
			subParam.TextGerman = "Firmware Type"
			subParam.GroupNameEnglish = ""
			subParam.GroupNameGerman = ""
			subParam.PCOrder = 3
			subParam.InputControl = EnumInputControl.COMBOBOX
			subParam.ComboboxElements = New List(Of [Enum])
			' Six EnumFWPlatformType choices, in the order added. The 8-bit field itself could
			' hold 256 distinct values.
			subParam.ComboboxElements.Add(EnumFWPlatformType.UNKNOWN)
			subParam.ComboboxElements.Add(EnumFWPlatformType.OFFICE)
			subParam.ComboboxElements.Add(EnumFWPlatformType.OFFICE_MODULEKIT)
			subParam.ComboboxElements.Add(EnumFWPlatformType.HOME_CARE)
			subParam.ComboboxElements.Add(EnumFWPlatformType.HOME_MODULEKIT)
			subParam.ComboboxElements.Add(EnumFWPlatformType.HANDSET)
			subParam.EnableComboboxValueInput = True
			subParam.Unit = ""
			subParam.NumericPrecision = 0
			' The default is the plain number 2.
			subParam.DefaultValue = 2
			' Key 3, the third field in bit order.
			tempList.Add(3, subParam)

			subParam = New SParameterDefinition
			' base + 4 = 7104.
			subParam.ParameterID = iFactoryBaseAddress + 4
			subParam.Description = "productLine"
			subParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam.ParameterList = Nothing
			subParam.SignedEn = EnumSigned.UNSIGNED
			' Bits 24-27, values 0 to 15.
			subParam.Bitcount = 4
			' Offset 24 = 16 + 8 places this field directly above firmwareType.
			subParam.Bitoffset = 24
			subParam.Min = 0
			subParam.Max = 0
			subParam.Scaling = 0
			subParam.Multiplier = 0
			subParam.ACL = EnumAccessControl.READ_WRITE
			subParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam.ConvertFunctionToFW = Nothing
			subParam.ConvertFunctionToPC = Nothing
			subParam.TextEnglish = "Product Line"
			subParam.TextGerman = "Product Line"
			subParam.GroupNameEnglish = ""
			subParam.GroupNameGerman = ""
			subParam.PCOrder = 4
			subParam.InputControl = EnumInputControl.COMBOBOX
			subParam.ComboboxElements = New List(Of [Enum])
			' Four EnumProductLine choices for a 4-bit field that could hold 16 values.
			subParam.ComboboxElements.Add(EnumProductLine.UNKNOWN)
			subParam.ComboboxElements.Add(EnumProductLine.OFFICE)
			subParam.ComboboxElements.Add(EnumProductLine.HOME_CARE)
			subParam.ComboboxElements.Add(EnumProductLine.HANDSET)
			subParam.EnableComboboxValueInput = True
			subParam.Unit = ""
			subParam.NumericPrecision = 0
			subParam.DefaultValue = 1
			' Key 4, the fourth field in bit order.
			tempList.Add(4, subParam)

			subParam = New SParameterDefinition
			' base + 5 = 7105, the last id belonging to this word.
			subParam.ParameterID = iFactoryBaseAddress + 5
			subParam.Description = "reserved/unused"
			subParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam.ParameterList = Nothing
			subParam.SignedEn = EnumSigned.UNSIGNED
			' Bits 28-31, the top nibble. It is kept as a field so that the five sub-fields
			' account for all 32 bits of the word.
			subParam.Bitcount = 4
			' Offset 28 = 24 + 4, and 28 + 4 = 32 ends the word exactly.
			subParam.Bitoffset = 28
			subParam.Min = 0
			subParam.Max = 0
			subParam.Scaling = 0
			subParam.Multiplier = 0
			subParam.ACL = EnumAccessControl.READ_WRITE
			subParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam.ConvertFunctionToFW = Nothing
			subParam.ConvertFunctionToPC = Nothing
			subParam.TextEnglish = "Reserved/Unused"
			subParam.TextGerman = "Reserved/Unused"
			subParam.GroupNameEnglish = ""
			subParam.GroupNameGerman = ""
			subParam.PCOrder = 5
			' A textbox, not a combobox. Like every textbox here, it still receives an empty
			' ComboboxElements list on the next line.
			subParam.InputControl = EnumInputControl.TEXTBOX
			subParam.ComboboxElements = New List(Of [Enum])
			subParam.Unit = ""
			subParam.NumericPrecision = 0
			subParam.DefaultValue = 0
			' Key 5, the highest key in this word's list.
			tempList.Add(5, subParam)

			' The parent's own settings are assigned after ParameterList. Nothing reads them
			' before the Add, so the order of these assignments has no effect.
			sParam.ParameterList = tempList

			' From here on the settings describe the whole 32-bit word. The per-field labels,
			' limits and combobox choices live on the five sub-entries.
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 32 bits, equal to the sum of the five sub-field widths above.
			sParam.Bitcount = 32
			' Every top-level entry in this set has Bitoffset 0. Non-zero offsets occur only on
			' sub-entries, where they place a field inside its parent word.
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			' An empty label, as on the other three COMPLEX parents.
			sParam.TextEnglish = ""
			sParam.TextGerman = ""
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 0 is the lowest value in the set, so this word sorts first.
			sParam.PCOrder = 0
			' All four COMPLEX parents are TEXTBOX entries. Only their sub-entries use comboboxes
			' or checkboxes.
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 0 is the smallest key used, so SortedList keeps this entry at index 0 whatever
			' is added later.
			oParameterSetDefinition.Add(0, sParam)

			sParam = New SParameterDefinition
			' base + 6 follows directly after the identity word's ids. The entry after it in
			' display order, hardwareRevision, jumps to base + 73.
			sParam.ParameterID = iFactoryBaseAddress + 6
			sParam.Description = "serial"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			' PARAMETER marks a standalone value: ParameterList stays Nothing and Bitoffset is 0.
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' Full 32-bit unsigned value. The help text allows 0 to mean the serial is unused.
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			' Min and Max are both 0 on this full 32-bit value.
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Serial"
			sParam.TextGerman = "Serial"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' A VB multi-line string literal keeps its line breaks and the leading spaces of each
			' continuation line. This help text therefore contains those newlines and runs of
			' indentation. The German text is an identical copy.
			sParam.HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
			sParam.HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
			' Display position 10 leaves top-level keys 1 to 9 unused. Those numbers appear only
			' as keys inside the identity word's sub-entry list.
			sParam.PCOrder = 10
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 10, the second top-level entry in sort order.
			oParameterSetDefinition.Add(10, sParam)

			sParam = New SParameterDefinition
			' base + 73 is far from the serial's base + 6 in id terms, yet its display key 11
			' directly follows the serial's 10.
			sParam.ParameterID = iFactoryBaseAddress + 73
			sParam.Description = "hardwareRevision"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 8 bits, the narrowest width any top-level value uses here. Widths of 1 to 4 bits
			' occur only on sub-entries.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Hardware Revision"
			sParam.TextGerman = "Hardware Revision"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' Same multi-line literal behaviour as the serial help text: the line breaks and
			' indentation are part of the string. Here the German text is assigned before the
			' English one, which has no effect.
			sParam.HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
			sParam.HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
			' PCOrder 11.
			sParam.PCOrder = 11
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			' 8-bit unsigned, so the revision ranges from 0 to 255. The default is 1.
			sParam.DefaultValue = 1
			' Key 11, the last key before the productionInfo words begin at 12.
			oParameterSetDefinition.Add(11, sParam)

			' The eight productionInfo entries are 32-bit words named by byte range, 0-3 through
			' 28-31, so together they cover 8 x 4 = 32 bytes. Their ids step by 4 (base + 7, 11,
			' ... 35) and so do their keys (12 to 40). They are the only entries in this set with
			' ACL READ instead of READ_WRITE.
			sParam = New SParameterDefinition
			' base + 7, the first of the eight productionInfo ids. Offsets between them, such as
			' base + 8 to base + 10, are used by no entry in this set.
			sParam.ParameterID = iFactoryBaseAddress + 7
			sParam.Description = "productionInfo_0-3"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 32 bits = 4 bytes, matching the four-byte range 0-3 in the description.
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			' READ on this word and the next seven only.
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_0-3"
			sParam.TextGerman = "ProductionInfo_0-3"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' The same help text is used for all eight productionInfo words.
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			' For these eight words, display key = id offset + 5. Key 12 belongs to base + 7, and
			' so on up to key 40 for base + 35.
			sParam.PCOrder = 12
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 12.
			oParameterSetDefinition.Add(12, sParam)

			sParam = New SParameterDefinition
			' base + 11 = 7 + 4, displayed at key 16 = 11 + 5.
			sParam.ParameterID = iFactoryBaseAddress + 11
			sParam.Description = "productionInfo_4-7"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			' READ, like the first productionInfo word.
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_4-7"
			sParam.TextGerman = "ProductionInfo_4-7"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.PCOrder = 16
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 16.
			oParameterSetDefinition.Add(16, sParam)

			sParam = New SParameterDefinition
			' base + 15, displayed at key 20 = 15 + 5.
			sParam.ParameterID = iFactoryBaseAddress + 15
			sParam.Description = "productionInfo_8-11"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_8-11"
			sParam.TextGerman = "ProductionInfo_8-11"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.PCOrder = 20
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 20.
			oParameterSetDefinition.Add(20, sParam)

			sParam = New SParameterDefinition
			' base + 19, displayed at key 24 = 19 + 5.
			sParam.ParameterID = iFactoryBaseAddress + 19
			sParam.Description = "productionInfo_12-15"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_12-15"
			sParam.TextGerman = "ProductionInfo_12-15"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.PCOrder = 24
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 24.
			oParameterSetDefinition.Add(24, sParam)

			sParam = New SParameterDefinition
			' base + 23, displayed at key 28 = 23 + 5.
			sParam.ParameterID = iFactoryBaseAddress + 23
			sParam.Description = "productionInfo_16-19"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_16-19"
			sParam.TextGerman = "ProductionInfo_16-19"
			' From this word on, the help texts are assigned before the group names. The settings
			' are independent fields, so the order has no effect.
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 28
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 28.
			oParameterSetDefinition.Add(28, sParam)

			sParam = New SParameterDefinition
			' base + 27, displayed at key 32 = 27 + 5.
			sParam.ParameterID = iFactoryBaseAddress + 27
			sParam.Description = "productionInfo_20-23"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_20-23"
			sParam.TextGerman = "ProductionInfo_20-23"
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 32
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 32.
			oParameterSetDefinition.Add(32, sParam)

			sParam = New SParameterDefinition
			' base + 31, displayed at key 36 = 31 + 5.
			sParam.ParameterID = iFactoryBaseAddress + 31
			sParam.Description = "productionInfo_24-27"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_24-27"
			sParam.TextGerman = "ProductionInfo_24-27"
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 36
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 36.
			oParameterSetDefinition.Add(36, sParam)

			sParam = New SParameterDefinition
			' base + 35, the last productionInfo id, displayed at key 40 = 35 + 5.
			sParam.ParameterID = iFactoryBaseAddress + 35
			sParam.Description = "productionInfo_28-31"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "ProductionInfo_28-31"
			sParam.TextGerman = "ProductionInfo_28-31"
			sParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 40 ends the run of keys 12 to 40 that steps by 4.
			sParam.PCOrder = 40
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 40. The run covers ids base + 7 to base + 35 and 8 x 32 = 256 bits in all.
			oParameterSetDefinition.Add(40, sParam)

			sParam = New SParameterDefinition
			' Padding entries are full definitions with their own id, key and width. They have no
			' converter and no help text.
			sParam.ParameterID = iFactoryBaseAddress + 78
			' Every padding entry uses this same Description and label. Twelve such entries appear
			' in the set, at keys 41, 55, 62, 82, 91, 96, 99, 102, 105, 131, 154 and 155.
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 8 bits wide.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 41, one above the last productionInfo key.
			sParam.PCOrder = 41
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 41. Keys 42 and 43 stay unused before billOfMaterialRevision at 44.
			oParameterSetDefinition.Add(41, sParam)

			sParam = New SParameterDefinition
			' base + 77, next to this padding's base + 78 in id terms.
			sParam.ParameterID = iFactoryBaseAddress + 77
			sParam.Description = "billOfMaterialRevision"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 16 bits, so the raw value ranges from 0 to 65535.
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Bill Of Material Rev"
			sParam.TextGerman = "Bill Of Material Rev"
			sParam.HelpTextEnglish = "Bill Of Material (BOM) Number of Product"
			sParam.HelpTextGerman = "Bill Of Material (BOM) Number of Product"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 44.
			sParam.PCOrder = 44
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 44.
			oParameterSetDefinition.Add(44, sParam)

			' flashWriteAutoFlushTimeout is a 16-bit COMPLEX word. It holds a 15-bit timeout in
			' bits 0-14 and the override flag in bit 15, so 15 + 1 = 16 bits and no bit is left
			' over.
			sParam = New SParameterDefinition
			' base + 74. Its two sub-fields take base + 75 and base + 76.
			sParam.ParameterID = iFactoryBaseAddress + 74
			sParam.Description = "flashWriteAutoFlushTimeout"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			' COMPLEX, like app_firmware_identity, but 16 bits wide with two fields instead of
			' five.
			sParam.ParameterTypeEn = EnumFWParameterType.COMPLEX

			' Keys 51 and 52 in this list sit just above the parent's display key 50 and below the
			' next top-level key, 55.
			Dim tempList3 As New SortedList(Of Integer, SParameterDefinition)

			subParam = New SParameterDefinition
			' base + 75.
			subParam.ParameterID = iFactoryBaseAddress + 75
			subParam.Description = "AutoFlushTimeout"
			subParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam.ParameterList = Nothing
			subParam.SignedEn = EnumSigned.UNSIGNED
			' Fifteen bits give at most 32767 ms. According to the help text, 0 turns write-back
			' buffering off, and the timeout is ignored unless the override bit is set.
			subParam.Bitcount = 15
			' Offset 0, so the timeout occupies bits 0 to 14.
			subParam.Bitoffset = 0
			subParam.Min = 0
			subParam.Max = 0
			subParam.Scaling = 0
			subParam.Multiplier = 0
			subParam.ACL = EnumAccessControl.READ_WRITE
			subParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam.ConvertFunctionToFW = Nothing
			subParam.ConvertFunctionToPC = Nothing
			subParam.TextEnglish = "AutoFlushTimeout"
			subParam.TextGerman = "AutoFlushTimeout"
			subParam.GroupNameEnglish = ""
			subParam.GroupNameGerman = ""
			' The two spaces after "implementation." remain in the string before the line break,
			' because they are part of the literal.
			subParam.HelpTextEnglish = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
			subParam.HelpTextGerman = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
			' PCOrder 51.
			subParam.PCOrder = 51
			subParam.InputControl = EnumInputControl.TEXTBOX
			subParam.ComboboxElements = New List(Of [Enum])
			' ms is the only unit set on any sub-entry in this method. All other sub-entries use
			' an empty unit.
			subParam.Unit = "ms"
			subParam.NumericPrecision = 0
			subParam.DefaultValue = 0
			' Key 51, the first field of the word.
			tempList3.Add(51, subParam)

			subParam = New SParameterDefinition
			' base + 76, the last id belonging to this word.
			subParam.ParameterID = iFactoryBaseAddress + 76
			subParam.Description = "AutoFlushTimeout Override"
			subParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam.ParameterList = Nothing
			subParam.SignedEn = EnumSigned.UNSIGNED
			' Bit 15, the top bit of the word. It is edited as a checkbox, so only 0 and 1 are
			' expected.
			subParam.Bitcount = 1
			' Offset 15 = 0 + 15 places the flag directly above the timeout bits.
			subParam.Bitoffset = 15
			subParam.Min = 0
			subParam.Max = 0
			subParam.Scaling = 0
			subParam.Multiplier = 0
			subParam.ACL = EnumAccessControl.READ_WRITE
			subParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam.ConvertFunctionToFW = Nothing
			subParam.ConvertFunctionToPC = Nothing
			subParam.TextEnglish = "AutoFlushTimeout Override"
			subParam.TextGerman = "AutoFlushTimeout Override"
			subParam.GroupNameEnglish = ""
			subParam.GroupNameGerman = ""
			subParam.HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect."
			subParam.HelpTextGerman = "A boolean flag that must be set in order for the override to take effect."
			subParam.PCOrder = 52
			' CHECKBOX. The set has five checkbox entries: this flag, invertSensor,
			' factAdaptiveTimeoutOn, calibEnable and outputFilterSelect.
			subParam.InputControl = EnumInputControl.CHECKBOX
			subParam.ComboboxElements = New List(Of [Enum])
			subParam.Unit = ""
			subParam.NumericPrecision = 0
			subParam.DefaultValue = 0
			' Key 52, the second and last field of the word.
			tempList3.Add(52, subParam)

			sParam.ParameterList = tempList3

			sParam.SignedEn = EnumSigned.UNSIGNED
			' 16 bits, equal to the 15-bit timeout plus the 1-bit flag.
			sParam.Bitcount = 16
			' Bitoffset 0, like every top-level entry.
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = ""
			sParam.TextGerman = ""
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 50.
			sParam.PCOrder = 50
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 50. Top-level keys 45 to 49 stay unused.
			oParameterSetDefinition.Add(50, sParam)

			sParam = New SParameterDefinition
			' base + 86. The next padding two blocks further on uses base + 87.
			sParam.ParameterID = iFactoryBaseAddress + 86
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 16 bits. In key order it follows the 16-bit flash word at key 50, and the two widths
			' add to 32.
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 55.
			sParam.PCOrder = 55
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 55. Keys 56 to 59 stay unused before dcAcConversionFactor at 60.
			oParameterSetDefinition.Add(55, sParam)

			sParam = New SParameterDefinition
			' base + 53, the third id in the calculation list, after the two bridge-driver
			' currents.
			sParam.ParameterID = iFactoryBaseAddress + 53
			sParam.Description = "dcAcConversionFactor"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			' Unsigned 32-bit. The other Scaling -16 entries share this shape, except
			' motorVoltageConstant, which is 16-bit.
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			' Thirty-two-bit unsigned field converted through ScaleToFWFunction and
			' ScaleToPCFunction with Scaling -16. The default 2.82 is the help text's 2*sqrt(2),
			' about 2.828, written to two decimals to match NumericPrecision 2.
			sParam.Scaling = -16
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' Entries with a non-zero Scaling or Multiplier, or with explicit limits, hook in both
			' converters. Entries whose converters are Nothing have no conversion set on them.
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "DC/AC Conversion Factor"
			sParam.TextGerman = "DC/AC Conversion Factor"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)"
			sParam.HelpTextGerman = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)"
			sParam.PCOrder = 60
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 2.82
			' Key 60.
			oParameterSetDefinition.Add(60, sParam)

			sParam = New SParameterDefinition
			' base + 79, which is part of the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 79
			sParam.Description = "minCurrentSlowDrive"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			' Signed 16-bit, so the raw field spans -32768 to 32767.
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			' Every ampere entry here uses Scaling -9: this one, currentForMaxAcceleration,
			' additionalCurrentForStartDriving and startingCurrent. All four are signed 16-bit
			' fields.
			sParam.Scaling = -9
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Min Current Slow Drive"
			sParam.TextGerman = "Min Current Slow Drive"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Current needed to make the motor in the column at least turn without load"
			sParam.HelpTextGerman = "Current needed to make the motor in the column at least turn without load"
			sParam.PCOrder = 61
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' Unit A, as on the other three Scaling -9 entries.
			sParam.Unit = "A"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.8
			' Key 61.
			oParameterSetDefinition.Add(61, sParam)

			sParam = New SParameterDefinition
			' base + 87.
			sParam.ParameterID = iFactoryBaseAddress + 87
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 16 bits. In key order it follows the 16-bit minCurrentSlowDrive at key 61, and the
			' two widths add to 32.
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 62
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 62.
			oParameterSetDefinition.Add(62, sParam)

			sParam = New SParameterDefinition
			' base + 80, the id named most often in the calculation groups: five times, kept once.
			sParam.ParameterID = iFactoryBaseAddress + 80
			sParam.Description = "clampToCoilResistanceFactor"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			' Scaling -16 is shared with dcAcConversionFactor, the four resistance entries and
			' motorVoltageConstant.
			sParam.Scaling = -16
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Clamp To Coil Resistance Factor"
			sParam.TextGerman = "Clamp To Coil Resistance Factor"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology"
			sParam.HelpTextGerman = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology"
			sParam.PCOrder = 63
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.667
			' Key 63.
			oParameterSetDefinition.Add(63, sParam)

			sParam = New SParameterDefinition
			' base + 81, named in three of the calculation groups.
			sParam.ParameterID = iFactoryBaseAddress + 81
			sParam.Description = "motorDcClampResistance"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -16
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Motor DC Clamp Resistancer"
			sParam.TextGerman = "Motor DC Clamp Resistancer"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "DC Resistance measured between two motor clamps"
			sParam.HelpTextGerman = "DC Resistance measured between two motor clamps"
			sParam.PCOrder = 64
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' Unit Ω, shared with the other three resistance entries at keys 65, 73 and 74.
			sParam.Unit = "Ω"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.65
			' Key 64.
			oParameterSetDefinition.Add(64, sParam)

			sParam = New SParameterDefinition
			' base + 82, named in two calculation groups, each together with base + 80.
			sParam.ParameterID = iFactoryBaseAddress + 82
			sParam.Description = "motorAcClampResistance"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -16
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Motor AC Clamp Resistancer"
			sParam.TextGerman = "Motor AC Clamp Resistancer"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' The help text describes a ratio: the difference of two tip-to-tip voltages over the
			' difference of two RMS currents, between a high-speed run and a low-speed run.
			sParam.HelpTextEnglish = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )"
			sParam.HelpTextGerman = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )"
			sParam.PCOrder = 65
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "Ω"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.5
			' Key 65.
			oParameterSetDefinition.Add(65, sParam)

			sParam = New SParameterDefinition
			' base + 51, named in one calculation group together with base + 53, 80 and 82.
			sParam.ParameterID = iFactoryBaseAddress + 51
			sParam.Description = "currentForMaxAcceleration"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -9
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Current for Max Acceleration"
			sParam.TextGerman = "Current for Max Acceleration"
			sParam.GroupNameEnglish = ""
			' No help text is assigned for this entry. additionalCurrentForStartDriving is the
			' same in this respect.
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 66
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "A"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 1.2
			' Key 66.
			oParameterSetDefinition.Add(66, sParam)

			sParam = New SParameterDefinition
			' base + 83, named in one calculation group together with base + 53, 80 and 81.
			sParam.ParameterID = iFactoryBaseAddress + 83
			sParam.Description = "additionalCurrentForStartDriving"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -9
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Additional Current for Start Driving"
			sParam.TextGerman = "Additional Current for Start Driving"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 67
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "A"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.5
			' Key 67.
			oParameterSetDefinition.Add(67, sParam)

			sParam = New SParameterDefinition
			' base + 47. It shares a calculation group with base + 39, the speed entry named in
			' its help text.
			sParam.ParameterID = iFactoryBaseAddress + 47
			sParam.Description = "innerMotorVoltageTipTip"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			' Every volt entry here uses Scaling -10: this one, voltageMin,
			' voltageRequiredForAcceleration, upperVsLimit and lowerVsLimit. All five are unsigned
			' 16-bit.
			sParam.Scaling = -10
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Inner Motor Voltage TipTip"
			sParam.TextGerman = "Inner Motor Voltage TipTip"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'."
			sParam.HelpTextGerman = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'."
			sParam.PCOrder = 68
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "V"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 17.5
			' Key 68.
			oParameterSetDefinition.Add(68, sParam)

			sParam = New SParameterDefinition
			' base + 39, the lowest id offset in the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 39
			sParam.Description = "innerMotorVoltageSpeed"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			' Scaling -6 is shared by the three rotor-speed entries in Rev/s and by
			' maxAcceleration. All four are signed 16-bit.
			sParam.Scaling = -6
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Inner Motor VoltageSpeed"
			sParam.TextGerman = "Inner Motor VoltageSpeed"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined."
			sParam.HelpTextGerman = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined."
			sParam.PCOrder = 69
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "Rev/s"
			sParam.NumericPrecision = 2
			' The default of 93 Rev/s is ten below maxAllowedMotorSpeed's default of 103.
			sParam.DefaultValue = 93
			' Key 69.
			oParameterSetDefinition.Add(69, sParam)

			sParam = New SParameterDefinition
			' base + 99. This id is not in the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 99
			sParam.Description = "maxAllowedMotorSpeed"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -6
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Max Motor Speed"
			sParam.TextGerman = "Max Motor Speed"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Maximum allowed rotor frequency"
			sParam.HelpTextGerman = "Maximum allowed rotor frequency"
			sParam.PCOrder = 70
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "Rev/s"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 103
			' Key 70.
			oParameterSetDefinition.Add(70, sParam)

			sParam = New SParameterDefinition
			' base + 42.
			sParam.ParameterID = iFactoryBaseAddress + 42
			sParam.Description = "voltageMin"
			' voltageMin is the first FW_PARAMETER entry in this set. Of all the FW_PARAMETER ids,
			' only base + 58 (csaGain) also appears in the calculation list at the end.
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -10
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Voltage Min"
			sParam.TextGerman = "Voltage Min"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Minimum Voltage used to start turning the motor."
			sParam.HelpTextGerman = "Minimum Voltage used to start turning the motor."
			sParam.PCOrder = 71
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "V"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.98249
			' Key 71. Key 72 stays unused before motorDcCoilResistance at 73.
			oParameterSetDefinition.Add(71, sParam)

			sParam = New SParameterDefinition
			' base + 84, a FW_PARAMETER entry whose id is not in the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 84
			sParam.Description = "motorDcCoilResistance"
			' FW_PARAMETER, like voltageMin before it and the next four entries.
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -16
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Motor DC Coil Resistance"
			sParam.TextGerman = "Motor DC Coil Resistance"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Calculated DC Resistance"
			sParam.HelpTextGerman = "Calculated DC Resistance"
			sParam.PCOrder = 73
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "Ω"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.4355
			' Key 73.
			oParameterSetDefinition.Add(73, sParam)

			sParam = New SParameterDefinition
			' base + 85, directly after the DC coil resistance id.
			sParam.ParameterID = iFactoryBaseAddress + 85
			sParam.Description = "motorAcCoilResistance"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -16
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Motor AC Coil Resistance"
			sParam.TextGerman = "Motor AC Coil Resistance"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Calculated AC Resistance"
			sParam.HelpTextGerman = "Calculated AC Resistance"
			sParam.PCOrder = 74
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "Ω"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.335
			' Key 74.
			oParameterSetDefinition.Add(74, sParam)

			sParam = New SParameterDefinition
			' base + 49.
			sParam.ParameterID = iFactoryBaseAddress + 49
			sParam.Description = "voltageRequiredForAcceleration"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -10
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Voltage Required For Acceleration"
			sParam.TextGerman = "Voltage Required For Acceleration"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Voltage used for acceleration of actuator"
			sParam.HelpTextGerman = "Voltage used for acceleration of actuator"
			sParam.PCOrder = 75
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "V"
			sParam.NumericPrecision = 2
			' The default 1.8817 is ten times motorVoltageConstant's default of 0.18817.
			sParam.DefaultValue = 1.8817
			' Key 75.
			oParameterSetDefinition.Add(75, sParam)

			sParam = New SParameterDefinition
			' base + 48.
			sParam.ParameterID = iFactoryBaseAddress + 48
			sParam.Description = "motorVoltageConstant"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			' Scaling -16 on a 16-bit field. Every other Scaling -16 entry is 32-bit.
			sParam.Scaling = -16
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Motor Voltage Constant"
			sParam.TextGerman = "Motor Voltage Constant"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Motor voltage constant"
			sParam.HelpTextGerman = "Motor voltage constant"
			sParam.PCOrder = 76
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "Vs/Rev"
			' Five decimals, matching the five decimals of the default 0.18817.
			sParam.NumericPrecision = 5
			sParam.DefaultValue = 0.18817
			' Key 76.
			oParameterSetDefinition.Add(76, sParam)

			sParam = New SParameterDefinition
			' base + 52.
			sParam.ParameterID = iFactoryBaseAddress + 52
			sParam.Description = "startingCurrent"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -9
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Starting Current"
			sParam.TextGerman = "Starting Current"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Voltage used for acceleration of actuator"
			sParam.HelpTextGerman = "Voltage used for acceleration of actuator"
			sParam.PCOrder = 77
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' Unit A, like the other signed Scaling -9 entries.
			sParam.Unit = "A"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 0.614
			' Key 77.
			oParameterSetDefinition.Add(77, sParam)

			sParam = New SParameterDefinition
			' base + 45.
			sParam.ParameterID = iFactoryBaseAddress + 45
			sParam.Description = "lowerSpeedLimitForVoltageCalculation"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = -6
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			' The label names a constant-PWM speed limit, while the Description names a lower
			' speed limit for voltage calculation. Both belong to this one entry.
			sParam.TextEnglish = "Speed Limit For Constant PWM"
			sParam.TextGerman = "Speed Limit For Constant PWM"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit."
			sParam.HelpTextGerman = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit."
			sParam.PCOrder = 78
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "Rev/s"
			sParam.NumericPrecision = 2
			sParam.DefaultValue = 30
			' Key 78.
			oParameterSetDefinition.Add(78, sParam)

			sParam = New SParameterDefinition
			' base + 56.
			sParam.ParameterID = iFactoryBaseAddress + 56
			sParam.Description = "maxAcceleration"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			' One of the few entries with a non-zero Min: the range is 0.2 to 512 Rev/s*ms, and
			' the default 0.625 lies inside it.
			sParam.Min = 0.2
			sParam.Max = 512
			sParam.Scaling = -6
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Max Acceleration"
			sParam.TextGerman = "Max Acceleration"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice)."
			sParam.HelpTextGerman = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice)."
			sParam.PCOrder = 79
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' Unit Rev/s*ms. This is one of the four Scaling -6 entries.
			sParam.Unit = "Rev/s*ms"
			sParam.NumericPrecision = 3
			sParam.DefaultValue = 0.625
			' Key 79.
			oParameterSetDefinition.Add(79, sParam)

			sParam = New SParameterDefinition
			' base + 124.
			sParam.ParameterID = iFactoryBaseAddress + 124
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 16 bits wide.
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 82
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 82. Keys 80 and 81 stay unused.
			oParameterSetDefinition.Add(82, sParam)

			sParam = New SParameterDefinition
			' base + 58. It is named in four calculation groups, each time together with base +
			' 61.
			sParam.ParameterID = iFactoryBaseAddress + 58
			sParam.Description = "csaGain"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			' The limits 10 and 20 match the two gain values listed, Gain_10 and Gain_20. The
			' default is 20.
			sParam.Min = 10
			sParam.Max = 20
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Csa Gain"
			sParam.TextGerman = "Csa Gain"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Gain for current sense amplifier"
			sParam.HelpTextGerman = "Gain for current sense amplifier"
			sParam.PCOrder = 90
			' A combobox over EnumCSAGainValues.
			sParam.InputControl = EnumInputControl.COMBOBOX
			' Value input is off here. It is on for the three identity sub-fields.
			sParam.EnableComboboxValueInput = False
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.ComboboxElements.Add(EnumCSAGainValues.Gain_10)
			sParam.ComboboxElements.Add(EnumCSAGainValues.Gain_20)
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 20
			' Key 90. Keys 83 to 89 stay unused.
			oParameterSetDefinition.Add(90, sParam)

			sParam = New SParameterDefinition
			' base + 59, directly after csaGain's base + 58.
			sParam.ParameterID = iFactoryBaseAddress + 59
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 8 bits. In key order it follows the 8-bit csaGain at key 90, and the two widths add
			' to 16.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 91
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 91.
			oParameterSetDefinition.Add(91, sParam)

			sParam = New SParameterDefinition
			' base + 60. This id is not in the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 60
			sParam.Description = "initialOffset"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			' Signed 16-bit, although the limits below are 0 to 100.
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 100
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Initial Offset"
			sParam.TextGerman = "Initial Offset"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Initial offset value of current sense amplifier."
			sParam.HelpTextGerman = "Initial offset value of current sense amplifier."
			sParam.PCOrder = 92
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' Unit %, matching the 0 to 100 limits. The default is 40.
			sParam.Unit = "%"
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 40
			' Key 92.
			oParameterSetDefinition.Add(92, sParam)

			sParam = New SParameterDefinition
			' base + 61. It is named in five calculation groups but added to the list only once.
			sParam.ParameterID = iFactoryBaseAddress + 61
			sParam.Description = "shuntValueCalibration"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Max 20 mΩ, with a default of 3.5.
			sParam.Max = 20
			' Scaling -12 is used by this entry only.
			sParam.Scaling = -12
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Shunt Value Calibration"
			sParam.TextGerman = "Shunt Value Calibration"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
			sParam.HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
			sParam.PCOrder = 93
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "mΩ"
			sParam.NumericPrecision = 5
			sParam.DefaultValue = 3.5
			' Key 93.
			oParameterSetDefinition.Add(93, sParam)

			' The matching denominator stores a power-of-two exponent (see its help text). With
			' the defaults the factor is 292 / 2^13 = 292 / 8192, about 0.0356.
			sParam = New SParameterDefinition
			' base + 62. Its denominator, base + 63, is in the calculation list; this numerator id
			' is not.
			sParam.ParameterID = iFactoryBaseAddress + 62
			sParam.Description = "factorIDc_numerator"
			' FW_PARAMETER, like the other three numerators at base + 65, 68 and 71. All four
			' denominators are PARAMETER.
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 16 bits, so the numerator can reach 65535.
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' Both converters are hooked in here, although Scaling, Multiplier, Min and Max are
			' all 0. The matching denominator has no converters.
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "FactorIDc Numerator"
			sParam.TextGerman = "FactorIDc Numerator"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current."
			sParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current."
			sParam.PCOrder = 94
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 292
			' Key 94.
			oParameterSetDefinition.Add(94, sParam)

			sParam = New SParameterDefinition
			' base + 63, the first of the four denominator ids in the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 63
			sParam.Description = "factorIDc_denominator"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' Holds the exponent, not the divisor: the default 13 means dividing by 8192. As an
			' 8-bit field the exponent can be at most 255.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' No converters, unlike the numerator.
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "FactorIDc Denominator"
			sParam.TextGerman = "FactorIDc Denominator"
			sParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 95
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 13
			' Key 95.
			oParameterSetDefinition.Add(95, sParam)

			sParam = New SParameterDefinition
			' base + 64.
			sParam.ParameterID = iFactoryBaseAddress + 64
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' In key order, numerator 16 + denominator 8 + this padding 8 = 32 bits. The same
			' pattern repeats for the next three factors.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 96
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 96.
			oParameterSetDefinition.Add(96, sParam)

			' With the denominator exponent 3, the default factor is 285 / 2^3 = 285 / 8 = 35.625.
			sParam = New SParameterDefinition
			' base + 65. Its denominator is at base + 66.
			sParam.ParameterID = iFactoryBaseAddress + 65
			sParam.Description = "factor_numerator"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Factor Numerator"
			sParam.TextGerman = "Factor Numerator"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
			sParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
			sParam.PCOrder = 97
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			' Default 285.
			sParam.DefaultValue = 285
			' Key 97.
			oParameterSetDefinition.Add(97, sParam)

			sParam = New SParameterDefinition
			' base + 66, which is in the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 66
			sParam.Description = "factor_denominator"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' Exponent of 2, not the divisor itself. The default 3 means dividing by 8.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Factor Denominator"
			sParam.TextGerman = "Factor Denominator"
			sParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 98
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 3
			' Key 98.
			oParameterSetDefinition.Add(98, sParam)

			sParam = New SParameterDefinition
			' base + 67, the padding that completes this factor's group.
			sParam.ParameterID = iFactoryBaseAddress + 67
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 99
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 99.
			oParameterSetDefinition.Add(99, sParam)

			' With the denominator exponent 6, the default factor is 4464 / 2^6 = 4464 / 64 =
			' 69.75.
			sParam = New SParameterDefinition
			' base + 68. Its denominator is at base + 69.
			sParam.ParameterID = iFactoryBaseAddress + 68
			sParam.Description = "factor1_numerator"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Factor1 Numerator"
			sParam.TextGerman = "Factor1 Numerator"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
			sParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
			sParam.PCOrder = 100
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 4464
			' Key 100.
			oParameterSetDefinition.Add(100, sParam)

			sParam = New SParameterDefinition
			' base + 69, which is in the calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 69
			sParam.Description = "factor1_denominator"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' Exponent of 2. The default 6 means dividing by 64.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Factor1 Denominator"
			sParam.TextGerman = "Factor1 Denominator"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.PCOrder = 101
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 6
			' Key 101.
			oParameterSetDefinition.Add(101, sParam)

			sParam = New SParameterDefinition
			' base + 70.
			sParam.ParameterID = iFactoryBaseAddress + 70
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 102
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 102.
			oParameterSetDefinition.Add(102, sParam)

			' With the denominator exponent 5, the default factor is 1578 / 2^5 = 1578 / 32 =
			' 49.3125.
			sParam = New SParameterDefinition
			' base + 71. Its denominator is at base + 72.
			sParam.ParameterID = iFactoryBaseAddress + 71
			sParam.Description = "factor2_numerator"
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Factor2 Numerator"
			sParam.TextGerman = "Factor2 Numerator"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
			sParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
			sParam.PCOrder = 103
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 1578
			' Key 103.
			oParameterSetDefinition.Add(103, sParam)

			sParam = New SParameterDefinition
			' base + 72, the last of the four denominators and the last id added to the
			' calculation list.
			sParam.ParameterID = iFactoryBaseAddress + 72
			sParam.Description = "factor2_denominator"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' Exponent of 2. The default 5 means dividing by 32.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Factor2 Denominator"
			sParam.TextGerman = "Factor2 Denominator"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
			sParam.PCOrder = 104
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 5
			' Key 104.
			oParameterSetDefinition.Add(104, sParam)

			sParam = New SParameterDefinition
			' base + 90, not base + 73, because that offset belongs to hardwareRevision. This
			' padding takes a free id further up.
			sParam.ParameterID = iFactoryBaseAddress + 90
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 8 bits, closing the last numerator, denominator and padding group at 32 bits.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 105
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 105. Keys 106 to 109 stay unused.
			oParameterSetDefinition.Add(105, sParam)

			sParam = New SParameterDefinition
			' base + 91.
			sParam.ParameterID = iFactoryBaseAddress + 91
			sParam.Description = "numberOfPolePairs"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			' Min 1 excludes zero pole pairs. 255 is the largest 8-bit unsigned value.
			sParam.Min = 1
			' Limits are set here, but no converters are hooked in. csaGain, by contrast, pairs
			' its limits with both converters.
			sParam.Max = 255
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Number Of Pole Pairs"
			sParam.TextGerman = "Number Of Pole Pairs"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Number of pole pairs of rotor of the motor."
			sParam.HelpTextGerman = "Number of pole pairs of rotor of the motor."
			sParam.PCOrder = 110
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 2
			' Key 110.
			oParameterSetDefinition.Add(110, sParam)

			sParam = New SParameterDefinition
			' base + 92. The ids interleave: base + 92 is the charge current, base + 93 its
			' full-range flag, base + 94 the discharge current and base + 95 its flag.
			sParam.ParameterID = iFactoryBaseAddress + 92
			sParam.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Max 59, inside the 8-bit range. The default is 25.
			sParam.Max = 59
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Bridge Driver Charge Current"
			sParam.TextGerman = "Bridge Driver Charge Current"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
			sParam.HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
			sParam.PCOrder = 120
			' The list of choices is empty here. It is filled from EnumChargeDischargeCurrent by
			' the loop after all entries are added, which finds this entry by its ParameterID.
			sParam.InputControl = EnumInputControl.COMBOBOX
			sParam.EnableComboboxValueInput = False
			' Only this entry and the discharge-current entry set EnableComboboxValueEnter and
			' DisableComboboxShowValue. They are also the only two with a ComboboxTextFormat.
			sParam.EnableComboboxValueEnter = True
			sParam.DisableComboboxShowValue = True
			' The display text is built from the enum member name. "Current_" is removed first, so
			' its underscore is already gone before the remaining underscore becomes the decimal
			' separator. Done in the other order, every text would start with a separator. For
			' example, a member named Current_12_5mA would read 12.5 under a culture that uses '.'
			' and 12,5 under one that uses ','. NumberFormatInfo.CurrentInfo is read each time the
			' lambda runs, so the separator follows the thread culture at display time, not at
			' build time.
			sParam.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
			' Left empty here and filled later by ParameterID. Choices added at this point would
			' sit in front of the enum values appended by the loop.
			sParam.ComboboxElements = New List(Of [Enum])
			' Unit mA, the same text that the format lambda removes from the member names.
			sParam.Unit = "mA"
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 25
			' Key 120.
			oParameterSetDefinition.Add(120, sParam)

			sParam = New SParameterDefinition
			' base + 94.
			sParam.ParameterID = iFactoryBaseAddress + 94
			sParam.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Max 59 and default 25, the same values as the charge current.
			sParam.Max = 59
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Bridge Driver Discharge Current"
			sParam.TextGerman = "Bridge Driver Discharge Current"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
			sParam.HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
			sParam.PCOrder = 121
			' Like the charge-current entry, this combobox receives its choices from the loop
			' after the set is built.
			sParam.InputControl = EnumInputControl.COMBOBOX
			sParam.EnableComboboxValueInput = False
			sParam.EnableComboboxValueEnter = True
			sParam.DisableComboboxShowValue = True
			' Same text formatting as the charge-current entry, so both current lists read alike.
			' Any change to the member-name pattern needs to be made in both lambdas.
			sParam.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "mA"
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 25
			' Key 121.
			oParameterSetDefinition.Add(121, sParam)

			' bdrvIchargeDischargeFullRange packs both full-range flags into one 8-bit COMPLEX
			' byte: the charge flag in bit 0 and the discharge flag in bit 1. Bits 2-7 have no
			' sub-entry. According to the help texts of the two current entries, a cleared flag
			' halves the selected current.
			sParam = New SParameterDefinition
			' base + 162, the highest id offset in the set.
			sParam.ParameterID = iFactoryBaseAddress + 162
			sParam.Description = "bdrvIchargeDischargeFullRange"
			' FW_PARAMETER. This is the only COMPLEX parent with that classification, and both its
			' sub-entries use it as well.
			sParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.COMPLEX

			' Keys 123 and 124, just above the parent's display key 122.
			Dim tempList4 As New SortedList(Of Integer, SParameterDefinition)
			' Separate variable from subParam, used the same way. The Nothing initialiser is
			' replaced on the next line.
			Dim subParam2 As SParameterDefinition = Nothing

			subParam2 = New SParameterDefinition
			' base + 93, between the two current entries' ids.
			subParam2.ParameterID = iFactoryBaseAddress + 93
			subParam2.Description = "bdrvChargeCurrent_bdrvIchargeFullRange"
			subParam2.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			subParam2.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam2.ParameterList = Nothing
			subParam2.SignedEn = EnumSigned.UNSIGNED
			' Bit 0 of the byte, 0 or 1.
			subParam2.Bitcount = 1
			subParam2.Bitoffset = 0
			subParam2.Min = 0
			' Max 1 is set explicitly here, while the flash override bit leaves its Max at 0.
			subParam2.Max = 1
			subParam2.Scaling = 0
			subParam2.Multiplier = 0
			subParam2.ACL = EnumAccessControl.READ_WRITE
			subParam2.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' Converters are hooked in on this 1-bit flag. The other three 1-bit sub-entries in
			' the set have none.
			subParam2.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			subParam2.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			subParam2.TextEnglish = "bdrvIchargeFullRange"
			subParam2.TextGerman = "bdrvIchargeFullRange"
			subParam2.GroupNameEnglish = ""
			subParam2.GroupNameGerman = ""
			' Empty help texts are assigned explicitly on both flags.
			subParam2.HelpTextEnglish = ""
			subParam2.HelpTextGerman = ""
			subParam2.PCOrder = 123
			subParam2.InputControl = EnumInputControl.TEXTBOX
			subParam2.ComboboxElements = New List(Of [Enum])
			subParam2.Unit = ""
			subParam2.NumericPrecision = 0
			subParam2.DefaultValue = 0
			' Key 123.
			tempList4.Add(123, subParam2)

			subParam2 = New SParameterDefinition
			' base + 95.
			subParam2.ParameterID = iFactoryBaseAddress + 95
			subParam2.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange"
			subParam2.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
			subParam2.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam2.ParameterList = Nothing
			subParam2.SignedEn = EnumSigned.UNSIGNED
			subParam2.Bitcount = 1
			' Bit 1 of the byte, directly above the charge flag.
			subParam2.Bitoffset = 1
			subParam2.Min = 0
			subParam2.Max = 1
			subParam2.Scaling = 0
			subParam2.Multiplier = 0
			subParam2.ACL = EnumAccessControl.READ_WRITE
			subParam2.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam2.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			subParam2.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			subParam2.TextEnglish = "bdrvIdischargeFullRange"
			subParam2.TextGerman = "bdrvIdischargeFullRange"
			subParam2.GroupNameEnglish = ""
			subParam2.GroupNameGerman = ""
			subParam2.HelpTextEnglish = ""
			subParam2.HelpTextGerman = ""
			subParam2.PCOrder = 124
			subParam2.InputControl = EnumInputControl.TEXTBOX
			subParam2.ComboboxElements = New List(Of [Enum])
			subParam2.Unit = ""
			subParam2.NumericPrecision = 0
			subParam2.DefaultValue = 0
			' Key 124.
			tempList4.Add(124, subParam2)

			sParam.ParameterList = tempList4

			sParam.SignedEn = EnumSigned.UNSIGNED
			' 8 bits, although the two flags use only the lowest two.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = ""
			sParam.TextGerman = ""
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 122 lies between the discharge current at 121 and the sub-entry keys 123 and
			' 124.
			sParam.PCOrder = 122
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 122.
			oParameterSetDefinition.Add(122, sParam)

			sParam = New SParameterDefinition
			' base + 96.
			sParam.ParameterID = iFactoryBaseAddress + 96
			sParam.Description = "bdrvDeadTime"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Max 25.5 x Multiplier 10 = 255, the top of the 8-bit unsigned range. The default 3.6
			' x 10 = 36.
			sParam.Max = 25.5
			sParam.Scaling = 0
			' The only entry in the set with a non-zero Multiplier.
			sParam.Multiplier = 10
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Dead Time"
			sParam.TextGerman = "Dead Time"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
			sParam.HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
			sParam.PCOrder = 125
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' The unit text gives half-microsecond steps. NumericPrecision 1 on the next line
			' allows one decimal, as in the default 3.6.
			sParam.Unit = "0.5µs"
			sParam.NumericPrecision = 1
			sParam.DefaultValue = 3.6
			' Key 125.
			oParameterSetDefinition.Add(125, sParam)

			sParam = New SParameterDefinition
			' base + 137.
			sParam.ParameterID = iFactoryBaseAddress + 137
			sParam.Description = "chargePumpStartupTimeMs"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' 255 is the top of the 8-bit field. The help text gives the value in milliseconds,
			' with a default of 30.
			sParam.Max = 255
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Charge Pump ON Time"
			sParam.TextGerman = "Charge Pump ON Time"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
			sParam.HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
			sParam.PCOrder = 126
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "ms"
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 30
			' Key 126.
			oParameterSetDefinition.Add(126, sParam)

			sParam = New SParameterDefinition
			' base + 97.
			sParam.ParameterID = iFactoryBaseAddress + 97
			sParam.Description = "productionTestMode"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			' The help text reserves 0 for production test support switched off. Values 1 to 255
			' select a mode.
			sParam.Min = 0
			sParam.Max = 255
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' No converters. The range 0 to 255 is carried by Min and Max only.
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Production Test Mode"
			sParam.TextGerman = "Production Test Mode"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)"
			sParam.HelpTextGerman = "Selects specific production test mode (0 to disable production test support)"
			sParam.PCOrder = 130
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 130. Keys 127 to 129 stay unused.
			oParameterSetDefinition.Add(130, sParam)

			sParam = New SParameterDefinition
			' base + 88.
			sParam.ParameterID = iFactoryBaseAddress + 88
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 8 bits. In key order it follows productionTestMode's 8 bits at key 130.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 131
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 131.
			oParameterSetDefinition.Add(131, sParam)

			sParam = New SParameterDefinition
			' base + 101.
			sParam.ParameterID = iFactoryBaseAddress + 101
			sParam.Description = "sensorType"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Max 255, although only three choices are listed.
			sParam.Max = 255
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Sensor Type"
			sParam.TextGerman = "Sensor Type"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
			sParam.HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
			sParam.PCOrder = 140
			sParam.InputControl = EnumInputControl.COMBOBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' Three choices: NONE, SINGLE and DUAL. The default is 2. According to the help text,
			' NONE stops all impulse handling for that motor group, so position and speed stay
			' zero.
			sParam.ComboboxElements.Add(EnumSensorType.NONE)
			sParam.ComboboxElements.Add(EnumSensorType.SINGLE)
			sParam.ComboboxElements.Add(EnumSensorType.DUAL)
			' Value input is off, as on csaGain and on the two current comboboxes.
			sParam.EnableComboboxValueInput = False
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 2
			' Key 140. Keys 132 to 139 stay unused.
			oParameterSetDefinition.Add(140, sParam)

			sParam = New SParameterDefinition
			' base + 102.
			sParam.ParameterID = iFactoryBaseAddress + 102
			sParam.Description = "invertSensor"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			' A full byte that holds only 0 or 1, edited as a checkbox. The default 1 means
			' inverted.
			sParam.Min = 0
			sParam.Max = 1
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Invert Sensor"
			sParam.TextGerman = "Invert Sensor"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
			sParam.HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
			sParam.PCOrder = 141
			' One of the five checkbox entries in the set.
			sParam.InputControl = EnumInputControl.CHECKBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 1
			' Key 141.
			oParameterSetDefinition.Add(141, sParam)

			sParam = New SParameterDefinition
			' base + 103.
			sParam.ParameterID = iFactoryBaseAddress + 103
			sParam.Description = "speedFactorSlow"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Max 100, with unit %.
			sParam.Max = 100
			' Scaling -7, shared with the two factFromLastSpeed entries.
			sParam.Scaling = -7
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Speed Factor Slow Mode"
			sParam.TextGerman = "Speed Factor Slow Mode"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
			sParam.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
			sParam.PCOrder = 142
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			' EnableComboboxValueInput False is set on this textbox and on many textbox and
			' checkbox entries after it. None of those entries has combobox choices.
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "%"
			sParam.NumericPrecision = 3
			sParam.DefaultValue = 0.95
			' Key 142.
			oParameterSetDefinition.Add(142, sParam)

			sParam = New SParameterDefinition
			' base + 104.
			sParam.ParameterID = iFactoryBaseAddress + 104
			sParam.Description = "speedFactorFast"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 100
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Speed Factor Fast Mode"
			sParam.TextGerman = "Speed Factor Fast Mode"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
			sParam.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
			sParam.PCOrder = 143
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "%"
			sParam.NumericPrecision = 3
			sParam.DefaultValue = 0.95
			' Key 143.
			oParameterSetDefinition.Add(143, sParam)

			sParam = New SParameterDefinition
			' base + 105.
			sParam.ParameterID = iFactoryBaseAddress + 105
			sParam.Description = "impulseTimeoutInTicks"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Max 1000, while the after-start and direction-mismatch timeouts allow up to 65535,
			' the top of their 16-bit fields. The help text says 0 means no timeout is detected.
			sParam.Max = 1000
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Impulse Timeout"
			sParam.TextGerman = "Impulse Timeout"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
			sParam.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
			sParam.PCOrder = 144
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "ms"
			sParam.NumericPrecision = 2
			' The default 800 lies inside the 0 to 1000 range.
			sParam.DefaultValue = 800
			' Key 144.
			oParameterSetDefinition.Add(144, sParam)

			sParam = New SParameterDefinition
			' base + 106.
			sParam.ParameterID = iFactoryBaseAddress + 106
			sParam.Description = "impulseTimeoutAfterStartInTicks"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 65535
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Impulse Timeout After Start"
			sParam.TextGerman = "Impulse Timeout After Start"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
			sParam.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
			sParam.PCOrder = 145
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "ms"
			sParam.NumericPrecision = 2
			' The default 1200 lies inside the 0 to 65535 range.
			sParam.DefaultValue = 1200
			' Key 145.
			oParameterSetDefinition.Add(145, sParam)

			sParam = New SParameterDefinition
			' base + 107.
			sParam.ParameterID = iFactoryBaseAddress + 107
			sParam.Description = "directionMismatchTimeoutInTicks"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 65535
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Direction Mismatch Timeout"
			sParam.TextGerman = "Direction Mismatch Timeout"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Direction mismatch timeout"
			sParam.HelpTextGerman = "Direction mismatch timeout"
			sParam.PCOrder = 146
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "ms"
			sParam.NumericPrecision = 2
			' The default 3000 lies inside the 0 to 65535 range.
			sParam.DefaultValue = 3000
			' Key 146.
			oParameterSetDefinition.Add(146, sParam)

			sParam = New SParameterDefinition
			' base + 108.
			sParam.ParameterID = iFactoryBaseAddress + 108
			sParam.Description = "factAdaptiveTimeoutOn"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' 0 or 1, edited as a checkbox. According to the help text, when it is off the fixed
			' timeout threshold applies instead of the adaptive factor below.
			sParam.Max = 1
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Adaptive Timeout"
			sParam.TextGerman = "Adaptive Timeout"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
			sParam.HelpTextGerman = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
			sParam.PCOrder = 147
			' A checkbox, default 1.
			sParam.InputControl = EnumInputControl.CHECKBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 1
			' Key 147.
			oParameterSetDefinition.Add(147, sParam)

			sParam = New SParameterDefinition
			' base + 109.
			sParam.ParameterID = iFactoryBaseAddress + 109
			sParam.Description = "factAdaptiveTimeout"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' The help text calls this value power-of-two scaled. With Scaling -3 on 8 bits the
			' steps are 1/8, and 255 / 8 = 31.875, which is the Max 31.87 to two decimals. The
			' default is 2.
			sParam.Max = 31.87
			' Scaling -3 is used by this entry only.
			sParam.Scaling = -3
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Factor Adaptive Timeout"
			sParam.TextGerman = "Factor Adaptive Timeout"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
			sParam.HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
			sParam.PCOrder = 148
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "ms"
			sParam.NumericPrecision = 3
			sParam.DefaultValue = 2
			' Key 148.
			oParameterSetDefinition.Add(148, sParam)

			sParam = New SParameterDefinition
			' base + 110.
			sParam.ParameterID = iFactoryBaseAddress + 110
			sParam.Description = "minSpeedFastMode"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			' A 16-bit field, but the limits allow only 0 to 255 imp/s. The default is 25.
			sParam.Max = 255
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' No converters. The range lives in Min and Max only.
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Min Speed Fast Mode"
			sParam.TextGerman = "Min Speed Fast Mode"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
			sParam.HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
			sParam.PCOrder = 149
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "imp/s"
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 25
			' Key 149.
			oParameterSetDefinition.Add(149, sParam)

			sParam = New SParameterDefinition
			' base + 111.
			sParam.ParameterID = iFactoryBaseAddress + 111
			sParam.Description = "factFromLastSpeed1Imp"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 100
			' Scaling -7, the same as speedFactorSlow.
			sParam.Scaling = -7
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Fact From Last Speed - 1st Imp"
			sParam.TextGerman = "Fact From Last Speed - 1st Imp"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
			sParam.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
			sParam.PCOrder = 150
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "%"
			sParam.NumericPrecision = 2
			' The default of 10 % lies within 0 to 100.
			sParam.DefaultValue = 10
			' Key 150.
			oParameterSetDefinition.Add(150, sParam)

			sParam = New SParameterDefinition
			' base + 112.
			sParam.ParameterID = iFactoryBaseAddress + 112
			sParam.Description = "factFromLastSpeed2Imp"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 100
			sParam.Scaling = -7
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Fact From Last Speed - 2nd Imp"
			sParam.TextGerman = "Fact From Last Speed - 2nd Imp"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
			sParam.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
			sParam.PCOrder = 151
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "%"
			sParam.NumericPrecision = 2
			' The default of 25 % lies within 0 to 100.
			sParam.DefaultValue = 25
			' Key 151.
			oParameterSetDefinition.Add(151, sParam)

			sParam = New SParameterDefinition
			' base + 113.
			sParam.ParameterID = iFactoryBaseAddress + 113
			sParam.Description = "sleepModeSampleDelay"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' Both converters are hooked in, although Scaling, Multiplier, Min and Max are all 0.
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Sleep Mode Sample Delay"
			sParam.TextGerman = "Sleep Mode Sample Delay"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
			sParam.HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
			sParam.PCOrder = 152
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "µs"
			sParam.NumericPrecision = 0
			' A 16-bit unsigned field, so the delay can be at most 65535 µs. Min and Max are both
			' 0 here. The default is 2001 µs.
			sParam.DefaultValue = 2001
			' Key 152.
			oParameterSetDefinition.Add(152, sParam)

			sParam = New SParameterDefinition
			' base + 114.
			sParam.ParameterID = iFactoryBaseAddress + 114
			sParam.Description = "impulsesPerMechanicalRevolution"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' No converters.
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Impulses per Mech Rev"
			sParam.TextGerman = "Impulses per Mech Rev"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Conversion factor from impulses to motor revolutions"
			sParam.HelpTextGerman = "Conversion factor from impulses to motor revolutions"
			sParam.PCOrder = 153
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = "imp/rev"
			sParam.NumericPrecision = 0
			' Default 2 impulses per revolution, stored as an 8-bit unsigned value.
			sParam.DefaultValue = 2
			' Key 153.
			oParameterSetDefinition.Add(153, sParam)

			sParam = New SParameterDefinition
			' base + 115.
			sParam.ParameterID = iFactoryBaseAddress + 115
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			' 8 bits. In key order it follows the 8-bit impulsesPerMechanicalRevolution at key
			' 153, and the 16-bit padding at key 155 comes next: 8 + 8 + 16 = 32.
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 154
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 154.
			oParameterSetDefinition.Add(154, sParam)

			sParam = New SParameterDefinition
			' base + 136.
			sParam.ParameterID = iFactoryBaseAddress + 136
			sParam.Description = "Unused/Padding"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Unused/Padding"
			sParam.TextGerman = "Unused/Padding"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.PCOrder = 155
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 155. Keys 156 to 159 stay unused.
			oParameterSetDefinition.Add(155, sParam)

			sParam = New SParameterDefinition
			' base + 116. The four calibration ids run from base + 116 to base + 119, and their
			' keys from 160 to 163.
			sParam.ParameterID = iFactoryBaseAddress + 116
			sParam.Description = "calibrationValuesVcp.offset"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			' The four Vcp and Vmon correction values are signed 8-bit, so each ranges from -128
			' to 127. All default to 0.
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			' Min and Max are 0 on this signed field.
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "VCP Offset"
			sParam.TextGerman = "VCP Offset"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement"
			sParam.HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement"
			sParam.PCOrder = 160
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 160.
			oParameterSetDefinition.Add(160, sParam)

			sParam = New SParameterDefinition
			' base + 117.
			sParam.ParameterID = iFactoryBaseAddress + 117
			sParam.Description = "calibrationValuesVcp.gain"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "VCP Gain"
			sParam.TextGerman = "VCP Gain"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement"
			sParam.HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement"
			sParam.PCOrder = 161
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 161.
			oParameterSetDefinition.Add(161, sParam)

			sParam = New SParameterDefinition
			' base + 118.
			sParam.ParameterID = iFactoryBaseAddress + 118
			sParam.Description = "calibrationValuesVmon.offset"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Vmon Offset"
			sParam.TextGerman = "Vmon Offset"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement"
			sParam.HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement"
			sParam.PCOrder = 162
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 162.
			oParameterSetDefinition.Add(162, sParam)

			sParam = New SParameterDefinition
			' base + 119, the last of the four calibration ids.
			sParam.ParameterID = iFactoryBaseAddress + 119
			sParam.Description = "calibrationValuesVmon.gain"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.SIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Vmon Gain"
			sParam.TextGerman = "Vmon Gain"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement"
			sParam.HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement"
			sParam.PCOrder = 163
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.EnableComboboxValueInput = False
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 163.
			oParameterSetDefinition.Add(163, sParam)

			' mcalmeasurementcore_mon_settings is a 32-bit COMPLEX word with ten sub-fields laid
			' end to end. The layout is: bit 0 calibEnable, bit 1 outputFilterSelect, bits 2-9
			' lowerTriggerLevel, bits 10-17 upperTriggerLevel, bits 18-19 filterCoefficients, bits
			' 20-22 lowerTriggerTime, bits 23-24 lowerHysteresis, bits 25-27 upperTriggerTime,
			' bits 28-29 upperHysteresis and bits 30-31 measurementMode. That adds up to
			' 1+1+8+8+2+3+2+3+2+2 = 32 bits, with no gaps and no spare bits.
			sParam = New SParameterDefinition
			' base + 125. The ten sub-field ids follow consecutively, from base + 126 to base +
			' 135.
			sParam.ParameterID = iFactoryBaseAddress + 125
			sParam.Description = "mcalmeasurementcore_mon_settings"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			' COMPLEX, and of the four words the one with the most sub-fields, ten.
			sParam.ParameterTypeEn = EnumFWParameterType.COMPLEX

			' Keys 171 to 180 in this list sit above the parent's display key 170 and below the
			' next top-level key, 190.
			Dim tempList5 As New SortedList(Of Integer, SParameterDefinition)

			' Separate variable for this word's sub-entries, used the same way as subParam. The
			' Nothing initialiser is replaced on the next line.
			Dim subParam4 As SParameterDefinition = Nothing
			subParam4 = New SParameterDefinition
			' base + 126.
			subParam4.ParameterID = iFactoryBaseAddress + 126
			subParam4.Description = "calibEnable"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			subParam4.Bitcount = 1
			' Offset 0, the lowest bit of the word.
			subParam4.Bitoffset = 0
			subParam4.Min = 0
			subParam4.Max = 0
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "calibEnable"
			subParam4.TextGerman = "calibEnable"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
			subParam4.PCOrder = 171
			' A checkbox, default 1.
			subParam4.InputControl = EnumInputControl.CHECKBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 1
			' Key 171.
			tempList5.Add(171, subParam4)

			subParam4 = New SParameterDefinition
			' base + 127.
			subParam4.ParameterID = iFactoryBaseAddress + 127
			subParam4.Description = "outputFilterSelect"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			subParam4.Bitcount = 1
			' Offset 1 = 0 + 1.
			subParam4.Bitoffset = 1
			subParam4.Min = 0
			subParam4.Max = 0
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "outputFilterSelect"
			subParam4.TextGerman = "outputFilterSelect"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
			subParam4.PCOrder = 172
			subParam4.InputControl = EnumInputControl.CHECKBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 1
			' Key 172.
			tempList5.Add(172, subParam4)

			subParam4 = New SParameterDefinition
			' base + 128.
			subParam4.ParameterID = iFactoryBaseAddress + 128
			subParam4.Description = "lowerTriggerLevel"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			subParam4.Bitcount = 8
			' Offset 2 = 1 + 1. With 8 bits the field spans bits 2 to 9.
			subParam4.Bitoffset = 2
			' Limits 24 to 226 lie inside the 8-bit range. The default 115 is within them. The
			' linear formula mentioned in the help text is not applied anywhere in this code; the
			' value entered is the register value.
			subParam4.Min = 24
			subParam4.Max = 226
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "lowerTriggerLevel"
			subParam4.TextGerman = "lowerTriggerLevel"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
			subParam4.PCOrder = 173
			subParam4.InputControl = EnumInputControl.TEXTBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 115
			' Key 173.
			tempList5.Add(173, subParam4)

			subParam4 = New SParameterDefinition
			' base + 129.
			subParam4.ParameterID = iFactoryBaseAddress + 129
			subParam4.Description = "upperTriggerLevel"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			subParam4.Bitcount = 8
			' Offset 10 = 2 + 8, so the field spans bits 10 to 17.
			subParam4.Bitoffset = 10
			' Same 24 to 226 limits as the lower level. The default 145 is above the lower level's
			' default of 115.
			subParam4.Min = 24
			subParam4.Max = 226
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "upperTriggerLevel"
			subParam4.TextGerman = "upperTriggerLevel"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
			subParam4.PCOrder = 174
			subParam4.InputControl = EnumInputControl.TEXTBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 145
			' Key 174.
			tempList5.Add(174, subParam4)

			subParam4 = New SParameterDefinition
			' base + 130.
			subParam4.ParameterID = iFactoryBaseAddress + 130
			subParam4.Description = "filterCoefficients"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			' Two bits give values 0 to 3, one for each of the four weights listed. The default is
			' 2.
			subParam4.Bitcount = 2
			' Offset 18 = 10 + 8.
			subParam4.Bitoffset = 18
			subParam4.Min = 0
			subParam4.Max = 3
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "filterCoefficients"
			subParam4.TextGerman = "filterCoefficients"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
			subParam4.PCOrder = 175
			subParam4.InputControl = EnumInputControl.COMBOBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			' Four choices for a 2-bit field, which holds exactly four values.
			subParam4.ComboboxElements.Add(EnumFilterCoefficientsWeights.ONE_HALF)
			subParam4.ComboboxElements.Add(EnumFilterCoefficientsWeights.ONE_QUARTER)
			subParam4.ComboboxElements.Add(EnumFilterCoefficientsWeights.ONE_EIGHTH)
			subParam4.ComboboxElements.Add(EnumFilterCoefficientsWeights.ONE_SIXTEENTH)
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 2
			' Key 175.
			tempList5.Add(175, subParam4)

			subParam4 = New SParameterDefinition
			' base + 131.
			subParam4.ParameterID = iFactoryBaseAddress + 131
			subParam4.Description = "lowerTriggerTime"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			' Three bits give values 0 to 7. According to the help text the sample count is 1 <<
			' value, so 0 gives 1 sample and 7 gives 1 << 7 = 128 samples.
			subParam4.Bitcount = 3
			' Offset 20 = 18 + 2, so the field spans bits 20 to 22.
			subParam4.Bitoffset = 20
			subParam4.Min = 0
			subParam4.Max = 7
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "lowerTriggerTime"
			subParam4.TextGerman = "lowerTriggerTime"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
			subParam4.PCOrder = 176
			subParam4.InputControl = EnumInputControl.TEXTBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 0
			' Key 176.
			tempList5.Add(176, subParam4)

			subParam4 = New SParameterDefinition
			' base + 132.
			subParam4.ParameterID = iFactoryBaseAddress + 132
			subParam4.Description = "lowerHysteresis"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			' Two bits give values 0 to 3, one for each of the four hysteresis choices. The
			' default is 1.
			subParam4.Bitcount = 2
			' Offset 23 = 20 + 3.
			subParam4.Bitoffset = 23
			subParam4.Min = 0
			subParam4.Max = 3
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "lowerHysteresis"
			subParam4.TextGerman = "lowerHysteresis"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
			subParam4.PCOrder = 177
			subParam4.InputControl = EnumInputControl.COMBOBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			' The same four EnumHysteresis choices, in the same order, are used for the upper
			' hysteresis.
			subParam4.ComboboxElements.Add(EnumHysteresis.OFF)
			subParam4.ComboboxElements.Add(EnumHysteresis.FOUR)
			subParam4.ComboboxElements.Add(EnumHysteresis.EIGHT)
			subParam4.ComboboxElements.Add(EnumHysteresis.SIXTEEN)
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 1
			' Key 177.
			tempList5.Add(177, subParam4)

			subParam4 = New SParameterDefinition
			' base + 133.
			subParam4.ParameterID = iFactoryBaseAddress + 133
			subParam4.Description = "upperTriggerTime"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			' Three bits, values 0 to 7. The sample count is 1 << value, as for the lower trigger
			' time.
			subParam4.Bitcount = 3
			' Offset 25 = 23 + 2, so the field spans bits 25 to 27.
			subParam4.Bitoffset = 25
			subParam4.Min = 0
			subParam4.Max = 7
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "upperTriggerTime"
			subParam4.TextGerman = "upperTriggerTime"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
			subParam4.PCOrder = 178
			subParam4.InputControl = EnumInputControl.TEXTBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 0
			' Key 178.
			tempList5.Add(178, subParam4)

			subParam4 = New SParameterDefinition
			' base + 134.
			subParam4.ParameterID = iFactoryBaseAddress + 134
			subParam4.Description = "upperHysteresis"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			' Two bits, four choices, as for the lower hysteresis. The default is 1.
			subParam4.Bitcount = 2
			' Offset 28 = 25 + 3.
			subParam4.Bitoffset = 28
			subParam4.Min = 0
			subParam4.Max = 3
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "upperHysteresis"
			subParam4.TextGerman = "upperHysteresis"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
			subParam4.PCOrder = 179
			subParam4.InputControl = EnumInputControl.COMBOBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.ComboboxElements.Add(EnumHysteresis.OFF)
			subParam4.ComboboxElements.Add(EnumHysteresis.FOUR)
			subParam4.ComboboxElements.Add(EnumHysteresis.EIGHT)
			subParam4.ComboboxElements.Add(EnumHysteresis.SIXTEEN)
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 1
			' Key 179.
			tempList5.Add(179, subParam4)

			subParam4 = New SParameterDefinition
			' base + 135, the last sub-field id of this word.
			subParam4.ParameterID = iFactoryBaseAddress + 135
			subParam4.Description = "measurementMode"
			subParam4.ParamClassificationEn = EnumParameterClassification.PARAMETER
			subParam4.ParameterTypeEn = EnumFWParameterType.BITELEMENT
			subParam4.ParameterList = Nothing
			subParam4.SignedEn = EnumSigned.UNSIGNED
			' Two bits could hold 0 to 3, but Max is 2 and only three modes are listed. The
			' default is 0.
			subParam4.Bitcount = 2
			' Offset 30 = 28 + 2. Bits 30 and 31 end the word.
			subParam4.Bitoffset = 30
			subParam4.Min = 0
			subParam4.Max = 2
			subParam4.Scaling = 0
			subParam4.Multiplier = 0
			subParam4.ACL = EnumAccessControl.READ_WRITE
			subParam4.CustomerVisibility = EnumAccessControl.NO_ACCESS
			subParam4.ConvertFunctionToFW = Nothing
			subParam4.ConvertFunctionToPC = Nothing
			subParam4.TextEnglish = "measurementMode"
			subParam4.TextGerman = "measurementMode"
			subParam4.GroupNameEnglish = ""
			subParam4.GroupNameGerman = ""
			subParam4.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
			subParam4.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
			subParam4.PCOrder = 180
			subParam4.InputControl = EnumInputControl.COMBOBOX
			subParam4.ComboboxElements = New List(Of [Enum])
			subParam4.ComboboxElements.Add(EnumMeasurementMode.UPPER_LOWER_VOLT_LMT)
			subParam4.ComboboxElements.Add(EnumMeasurementMode.LOWER_VOLT_LIMIT)
			subParam4.ComboboxElements.Add(EnumMeasurementMode.UPPER_VOLT_LIMIT)
			subParam4.EnableComboboxValueInput = False
			subParam4.Unit = ""
			subParam4.NumericPrecision = 0
			subParam4.DefaultValue = 0
			' Key 180, the last sub-entry key.
			tempList5.Add(180, subParam4)

			' Attaches all ten fields. The parent's own settings follow.
			sParam.ParameterList = tempList5

			sParam.SignedEn = EnumSigned.UNSIGNED
			' 32 bits, equal to the sum of the ten sub-field widths above.
			sParam.Bitcount = 32
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 0
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = ""
			sParam.TextGerman = ""
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			' PCOrder 170.
			sParam.PCOrder = 170
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = ""
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 0
			' Key 170. Keys 164 to 169 stay unused.
			oParameterSetDefinition.Add(170, sParam)

			sParam = New SParameterDefinition
			' base + 120.
			sParam.ParameterID = iFactoryBaseAddress + 120
			sParam.Description = "upperVsLimit"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			' Defaults are 31 V for the upper limit and 15 V for the lower one. The help text
			' places Vs about 5 V below the supply voltage Vcc.
			sParam.Max = 100
			' Scaling -10, like the other volt entries.
			sParam.Scaling = -10
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Upper VS Limit"
			sParam.TextGerman = "Upper VS Limit"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
			sParam.HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
			sParam.PCOrder = 190
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.EnableComboboxValueInput = False
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "V"
			' NumericPrecision 0 on this volt entry. The earlier volt entries use 2.
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 31
			' Key 190.
			oParameterSetDefinition.Add(190, sParam)

			sParam = New SParameterDefinition
			' base + 121.
			sParam.ParameterID = iFactoryBaseAddress + 121
			sParam.Description = "lowerVsLimit"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			sParam.Max = 100
			sParam.Scaling = -10
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "Lower VS Limit"
			sParam.TextGerman = "Lower VS Limit"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
			sParam.HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
			sParam.PCOrder = 191
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.EnableComboboxValueInput = False
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "V"
			sParam.NumericPrecision = 0
			' The default of 15 V is 16 below the upper limit's default of 31.
			sParam.DefaultValue = 15
			' Key 191.
			oParameterSetDefinition.Add(191, sParam)

			sParam = New SParameterDefinition
			' base + 122.
			sParam.ParameterID = iFactoryBaseAddress + 122
			sParam.Description = "bootErrorDetectionTimeout"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 16
			sParam.Bitoffset = 0
			sParam.Min = 0
			' 0 to 10000 ms with a default of 5000, stored unconverted in a 16-bit field.
			sParam.Max = 10000
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' No converters.
			sParam.ConvertFunctionToFW = Nothing
			sParam.ConvertFunctionToPC = Nothing
			sParam.TextEnglish = "Boot Error Detection Time"
			sParam.TextGerman = "Boot Error Detection Time"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage."
			sParam.HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage."
			sParam.PCOrder = 192
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.EnableComboboxValueInput = False
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "ms"
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 5000
			' Key 192.
			oParameterSetDefinition.Add(192, sParam)

			sParam = New SParameterDefinition
			' base + 123.
			sParam.ParameterID = iFactoryBaseAddress + 123
			sParam.Description = "lockInAmpMaxAmplitude"
			sParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
			sParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
			sParam.ParameterList = Nothing
			sParam.SignedEn = EnumSigned.UNSIGNED
			sParam.Bitcount = 8
			sParam.Bitoffset = 0
			sParam.Min = 0
			' 0 to 100 percent with a default of 14, stored in an 8-bit field.
			sParam.Max = 100
			sParam.Scaling = 0
			sParam.Multiplier = 0
			sParam.ACL = EnumAccessControl.READ_WRITE
			sParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
			' Converters are hooked in with Scaling and Multiplier at 0 and limits of 0 to 100.
			sParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
			sParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
			sParam.TextEnglish = "lockInAmpMaxAmplitude"
			sParam.TextGerman = "lockInAmpMaxAmplitude"
			sParam.GroupNameEnglish = ""
			sParam.GroupNameGerman = ""
			sParam.HelpTextEnglish = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
			sParam.HelpTextGerman = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
			sParam.PCOrder = 193
			sParam.InputControl = EnumInputControl.TEXTBOX
			sParam.EnableComboboxValueInput = False
			sParam.ComboboxElements = New List(Of [Enum])
			sParam.Unit = "%"
			sParam.NumericPrecision = 0
			sParam.DefaultValue = 14
			' Key 193, the highest top-level key, so this entry sorts last.
			oParameterSetDefinition.Add(193, sParam)

			' The two bridge-driver current entries get their choices only here, after the whole
			' set exists. They are matched on ParameterID (base + 92 and base + 94), not on their
			' SortedList key, so moving them to another display position does not affect this, but
			' changing either id offset does. Only top-level entries are visited. If either entry
			' were moved into a COMPLEX entry's ParameterList, it would no longer be found here
			' and its combobox would stay empty.
			For Each keyValue In oParameterSetDefinition
				' Base + 92 and base + 94 are the charge-current and discharge-current entries. Or
				' evaluates both comparisons, which makes no difference for two integer tests.
				If (keyValue.Value.ParameterID = iFactoryBaseAddress + 92) Or (keyValue.Value.ParameterID = iFactoryBaseAddress + 94) Then
					' Enum.GetValues returns the members sorted by their underlying value, not by
					' the order they are declared in, and the combobox shows them in that order.
					' Cast(Of [Enum]) boxes each member as System.Enum to match the List(Of
					' [Enum]) element type. AddRange changes the list object the entry already
					' holds, so the entry is not written back into the SortedList. Each build
					' starts from the empty lists created on the two charge-current entries, so
					' repeated builds do not stack duplicate choices.
					keyValue.Value.ComboboxElements.AddRange((System.Enum.GetValues(GetType(EnumChargeDischargeCurrent))).Cast(Of [Enum])().ToList())
				End If
			Next

			' Each AddRange adds one group of input ids and skips ids that are already in the
			' list. The Where clause is evaluated while AddRange enumerates, so it checks the list
			' as it stands at that moment. Across all thirteen groups only 17 distinct ids remain.
			' In first-seen order they are base + 92, 94, 53, 79, 80, 81, 82, 51, 47, 39, 83, 58,
			' 61, 63, 66, 69 and 72. Only those ids and their order are stored; the split into
			' separate statements is not kept anywhere.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 92}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' The second single-id group adds base + 94, the discharge-current entry. The list is
			' then [base + 92, base + 94], the same two ids whose comboboxes the loop above fills.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 94}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Base + 80 appears in five groups and base + 53 in three. The Where filter keeps only
			' the first copy, so naming an id again in a later group is harmless and does not move
			' it in the list.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 53, iFactoryBaseAddress + 79, iFactoryBaseAddress + 80, iFactoryBaseAddress + 81}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Both ids were added by the previous group, so the Where filter drops each one. The
			' list stays at six ids: offsets 92, 94, 53, 79, 80 and 81. The query enumerates the
			' integer array, not the list, so calling Contains on the list while AddRange grows it
			' is allowed.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 80, iFactoryBaseAddress + 81}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' base + 80 is already present. Only base + 82, the AC clamp resistance, is new, and
			' it becomes the seventh id.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 80, iFactoryBaseAddress + 82}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Of these four ids only base + 51, the current for maximum acceleration, is new. base
			' + 53, 80 and 82 are filtered out, leaving eight ids.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 53, iFactoryBaseAddress + 51, iFactoryBaseAddress + 80, iFactoryBaseAddress + 82}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Both ids are new: base + 47 and base + 39, the voltage and speed pair whose help
			' texts refer to each other. The list now holds ten ids.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 47, iFactoryBaseAddress + 39}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Only base + 83, the additional start current, is new, making eleven ids. After this
			' group the list reaches fourteen with the group of base + 58, 61 and 63.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 53, iFactoryBaseAddress + 83, iFactoryBaseAddress + 80, iFactoryBaseAddress + 81}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' These four groups share base + 58 and base + 61 and differ only in their last id:
			' 63, 66, 69 and 72, the four denominator entries. Base + 58 and base + 61 are
			' actually added only by the first of the four.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 58, iFactoryBaseAddress + 61, iFactoryBaseAddress + 63}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' base + 58 and base + 61 are filtered out as already present. base + 66, the factor
			' denominator, becomes the fifteenth id.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 58, iFactoryBaseAddress + 61, iFactoryBaseAddress + 66}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Adds only base + 69, the factor1 denominator, as the sixteenth id.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 58, iFactoryBaseAddress + 61, iFactoryBaseAddress + 69}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Adds only base + 72, the factor2 denominator, as the seventeenth and last id.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 58, iFactoryBaseAddress + 61, iFactoryBaseAddress + 72}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Base + 61 is already in the list from the groups above, so in the current data this
			' statement adds nothing.
			lstFWCalculationParameter.AddRange(
				(From item In New Integer() {iFactoryBaseAddress + 61}
				Where Not lstFWCalculationParameter.Contains(item)
				Select item))
			' Distinct keeps the first occurrence of each id and preserves order. With the Where
			' filters above it changes nothing in the current data. It still keeps the list free
			' of duplicates if a group is added without a filter.
			lstFWCalculationParameter = lstFWCalculationParameter.Distinct.ToList()

			' The set passes through SetMinMaxDataTypeLimits before anything is registered. Its
			' return value replaces the local variable, so the flat structure and the stored set
			' below are both built from that result rather than from the entries exactly as
			' written above. Many entries leave Min and Max at 0 and are handed over that way.
			oParameterSetDefinition = SetMinMaxDataTypeLimits(oParameterSetDefinition, True)
			' iDefaultDebugLevel is set to 1 only for the GetFlatParameterStructure call, and
			' tempVar holds the caller's level so it can be put back right afterwards. Any other
			' code that reads iDefaultDebugLevel during that call sees 1.
			Dim tempVar As Integer = iDefaultDebugLevel
			' The value 1 stays in force only while GetFlatParameterStructure runs. If that call
			' throws, control leaves before the restore below, and the level stays at 1.
			iDefaultDebugLevel = 1
			' The key is removed before Add so that a second full build for 1.1.0 replaces the
			' earlier flat structure. Calling Add on a standard Dictionary with a key already
			' present would throw instead. The two registrations below use the same
			' remove-then-add pattern.
			If oParameterSetDefinitionsDict.ContainsKey(oExecuterVersion) Then
				' Because the key is removed first, oParameterSetDefinitionsDict holds no 1.1.0
				' entry while GetFlatParameterStructure runs. If that call throws, the version is
				' left without a flat lookup, while the nested set and the calculation list keep
				' their values from an earlier build.
				oParameterSetDefinitionsDict.Remove(oExecuterVersion)
			End If
			' The flat lookup is built from the limit-adjusted, sorted set. It uses the same
			' Version key as the stored set and the calculation list, so all three describe the
			' same build.
			oParameterSetDefinitionsDict.Add(oExecuterVersion, GetFlatParameterStructure(oParameterSetDefinition, oExecuterVersion))

			' Restores the caller's level before the two remaining registrations, which only
			' update dictionaries.
			iDefaultDebugLevel = tempVar

			' Same replace pattern as for the flat lookup. After this Add, the nested set and the
			' flat lookup for 1.1.0 both come from the same SetMinMaxDataTypeLimits result.
			If oParameterSetDefinitions.ContainsKey(oExecuterVersion) Then
				' Removes the nested set stored by an earlier full build.
				oParameterSetDefinitions.Remove(oExecuterVersion)
			End If
			' Stores the nested set, with COMPLEX entries still holding their sub-entries in
			' ParameterList, under the same version key as the flat lookup.
			oParameterSetDefinitions.Add(oExecuterVersion, oParameterSetDefinition)

			' The calculation list is registered last. If an earlier registration throws, the
			' previous list for 1.1.0 stays in place.
			If ParameterBaseFWCalculation.ContainsKey(oExecuterVersion) Then
				' Removes the list stored by an earlier full build, so the Add below cannot fail
				' on a duplicate key.
				ParameterBaseFWCalculation.Remove(oExecuterVersion)
			End If
			' Stores the deduplicated id list for this version, replacing any list kept from an
			' earlier build.
			ParameterBaseFWCalculation.Add(oExecuterVersion, lstFWCalculationParameter)
		End If
	End Sub
#End Region
End Class
End Namespace
