Imports GarroVik.Communication.BitfieldMetadata
Imports GarroVik.Communication.FlatBuffers.ParameterDefinitions
Imports GarroVik.Communication.Logger

Namespace GarroVik.Communication
    Partial Public Class FactoryParameterLOGICdrive2_0
        Implements IFactoryParameter

        ''' <summary>
        ''' Synchronized makes calls on the same instance run one at a time. The body removes and
        ''' re-adds entries in dictFactoryImageSizes, oParameterSetDefinitionsDict,
        ''' oParameterSetDefinitions and ParameterBaseFWCalculation, and it changes
        ''' iDefaultDebugLevel for a while. Two overlapping calls on one instance would otherwise
        ''' interleave those steps.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
        Private Sub BuildParameterStructure100(Optional lazyLoad As Boolean = False)
            ' This is assigned only on the full build. On the lazy path it stays unassigned and is
            ' never read.
            Dim beautiParam As List(Of Integer)
            ' Every ParameterID below is identity plus a fixed offset. With the offsets used, from
            ' 0 to 136, the IDs for this layout run from 7100 to 7236. The combobox check and the
            ' ID list near the end use literal IDs rather than identity plus an offset, so they
            ' follow identity only while it is 7100.
            Dim identity As Integer = 7100 'kind of identifier to select the correct parameterSet -> needed for firmware V1.00.00
            ' This Version object is the key for all four dictionaries written here.
            ' System.Version compares by value, so a separately created 1.0.0 finds the same
            ' entries.
            Dim version As New System.Version("1.0.0")
            ' The size is registered on both the lazy and the full path, and only once. If 1.0.0
            ' is already present, the stored size is kept even if C_FACTORY_IMAGE_SIZE differs.
            ' The top-level entries below have field widths that add up to 1432 bits, 179 bytes.
            ' The constant is not computed from them, so adding, removing or resizing an entry
            ' does not change it.
            If Not dictFactoryImageSizes.ContainsKey(version) Then
                ' The ContainsKey test keeps this Add from running a second time for 1.0.0, so a
                ' repeated call, lazy or full, does not hit the dictionary's duplicate-key Add.
                dictFactoryImageSizes.Add(version, C_FACTORY_IMAGE_SIZE)
            End If
            ' The outer layout. A SortedList enumerates in ascending sortKey order, whatever the
            ' order of the Add calls, and Add throws on a key already present. The gaps between
            ' sortKeys leave room to insert entries without renumbering.
            Dim parameterSet_V1_0_0 As SortedList(Of Integer, SParameterDefinition)
            ' Holds the outer key of the entry being built. Every top-level entry below sets its
            ' PCOrder to the same number as its sortKey, so the enumeration order of the set and
            ' the PCOrder values agree.
            Dim sortKey As Integer
            ' Each top-level entry reassigns this from New SParameterDefinition before any field
            ' is set. After the Add it is free for the next entry.
            Dim parameter As SParameterDefinition

            ' With lazyLoad True, nothing from here to the end runs. The three dictionaries then
            ' keep whatever they held before, which is nothing for this version if no full build
            ' has run yet.
            If Not lazyLoad Then
                ' A fresh list on every full build, so IDs gathered by an earlier call never reach
                ' this one. It stays empty until every entry has been built and the combobox lists
                ' have been filled.
                beautiParam = New List(Of Integer)

                ' A new set is built on every full call. At the end the stored dictionaries drop
                ' their old entry for this version and take this new object, so nothing an earlier
                ' call stored is edited in place.
                parameterSet_V1_0_0 = New SortedList(Of Integer, SParameterDefinition)
                ' The outer keys used below run from 0 to 193, with gaps between groups.
                sortKey = 0
                ' Each entry starts from New SParameterDefinition, so no field value carries over
                ' from the previous entry. A field that an entry does not set keeps the type's
                ' default.
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 0 is 7100, the lowest ParameterID in this set.
                    .ParameterID = identity + 0
                    .Description = "app_firmware_identity"
                    ' PARAMETER, as for every entry here except the FW_PARAMETER entries listed at
                    ' voltageMin.
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    ' COMPLEX marks a container. Its own Bitcount, set at the end of this block,
                    ' gives the width of the whole word, and the BITELEMENT children in
                    ' ParameterList describe its sub-fields.
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                    ' This is declared inside the With block, so each complex entry gets its own
                    ' child list. The bitSortKey values 1 to 5 below are keys in this child list
                    ' only and do not collide with the outer sortKeys.
                    Dim parameterListTemp As New SortedList(Of Integer, SParameterDefinition)
                    ' Reused for each child of this word. Each child gets a New instance before
                    ' its fields are set, so no two children share an object.
                    Dim parameterTemp As SParameterDefinition
                    ' The child-list key for the child being built. Its values, 1 to 5, are also
                    ' the PCOrder of the matching child.
                    Dim bitSortKey As Integer
                    ' Begin App Firmware Bitfield Definition
                    bitSortKey = 1
                    ' A new instance for the first child, so no field carries over from any other
                    ' definition.
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' Children take IDs from the same range as top-level entries (identity + 1
                        ' to + 5), so these offsets are not free for other parameters.
                        .ParameterID = identity + 1
                        .Description = "productVariant"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        ' BITELEMENT marks a sub-field of the enclosing COMPLEX word. Its
                        ' Bitoffset counts from bit 0 of that word, not from the start of the set.
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        ' A leaf field has no children of its own, so ParameterList stays Nothing.
                        .ParameterList = Nothing
                        ' UNSIGNED, so the four bits read as 0 to 15 with no sign bit.
                        .SignedEn = EnumSigned.UNSIGNED
                        ' The child fields of this word are 4 bits at 0, 12 at 4, 8 at 16, 4 at 24
                        ' and 4 at 28. Each Bitoffset equals the previous offset plus the previous
                        ' Bitcount, so the five fields cover bits 0 to 31 with no gap or overlap.
                        ' Widening one field means moving every later offset by the same amount.
                        .Bitcount = 4
                        ' Offset 0 puts productVariant in the lowest four bits of the word, bits 0
                        ' to 3.
                        .Bitoffset = 0
                        ' Min and Max are both 0 here, as on most entries in this set. The entries
                        ' that set a real range, such as maxAcceleration, csaGain or
                        ' numberOfPolePairs, use non-zero values.
                        .Min = 0
                        .Max = 0
                        ' Scaling and Multiplier are 0, and this child sets no conversion
                        ' delegates below, so ScaleToFWFunction and ScaleToPCFunction are not
                        ' attached to it.
                        .Scaling = 0
                        .Multiplier = 0
                        ' READ_WRITE, like every child of this word.
                        .ACL = EnumAccessControl.READ_WRITE
                        ' NO_ACCESS is the CustomerVisibility of every entry and child in this
                        ' set.
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        ' The English and German texts are identical here, as they are for every
                        ' entry in this set.
                        .TextEnglish = "Product Variant"
                        .TextGerman = "Product Variant"
                        ' Group names are empty. No entry in this set sets a non-empty group name.
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        ' PCOrder 1 matches bitSortKey 1. The five children of this word use
                        ' PCOrder 1 to 5 in offset order.
                        .PCOrder = 1
                        ' A combobox control whose choices come from ComboboxElements below.
                        .InputControl = EnumInputControl.COMBOBOX
                        ' A 4-bit field holds 0 to 15, while only STANDARD is listed as a named
                        ' value.
                        .ComboboxElements = New List(Of [Enum]) From {enInternalProductVariant_Standard.STANDARD}
                        ' True here and on the other three combobox children of this word.
                        ' csaGain, sensorType, filterCoefficients, both hysteresis fields,
                        ' measurementMode and both trim selectors set it False.
                        .EnableComboboxValueInput = True
                        .Unit = ""
                        ' Shown with no decimal places, as suits a whole-number code.
                        .NumericPrecision = 0
                        ' The default 0 fits the 4-bit range of 0 to 15.
                        .DefaultValue = 0
                    End With
                    ' Stored under child key 1, the first child in enumeration order.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 2 follows key 1, so productType enumerates second, matching its offset
                    ' order.
                    bitSortKey = 2
                    ' A new instance for the second child, so productVariant's fields do not carry
                    ' over.
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 2 is 7102.
                        .ParameterID = identity + 2
                        .Description = "productType"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' 12 bits hold 0 to 4095, starting right after the 4-bit productVariant.
                        .Bitcount = 12
                        ' 4 is productVariant's offset 0 plus its width 4, so this field covers
                        ' bits 4 to 15.
                        .Bitoffset = 4
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "Product Type"
                        .TextGerman = "Product Type"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        ' PCOrder 2 matches bitSortKey 2.
                        .PCOrder = 2
                        .InputControl = EnumInputControl.COMBOBOX
                        ' Five product types are named, while the 12-bit field itself allows any
                        ' value from 0 to 4095.
                        .ComboboxElements = New List(Of [Enum]) From {enInternalProductType.UNKNOWN, enInternalProductType.DMS_GENERIC, enInternalProductType.DMS_DMD500, enInternalProductType.DMS_DMD660, enInternalProductType.DMS_DMG90}
                        .EnableComboboxValueInput = True
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 13 fits easily within the 12-bit range of 0 to 4095.
                        .DefaultValue = 13
                    End With
                    ' Stored under child key 2.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    bitSortKey = 3
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 3 is 7103.
                        .ParameterID = identity + 3
                        .Description = "firmwareType"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' 8 bits at offset 16 hold 0 to 255 and end at bit 23, where productLine
                        ' starts.
                        .Bitcount = 8
                        ' 16 is productType's offset 4 plus its width 12.
                        .Bitoffset = 16
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "Firmware Type"
                        .TextGerman = "Firmware Type"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        ' PCOrder 3 matches bitSortKey 3.
                        .PCOrder = 3
                        .InputControl = EnumInputControl.COMBOBOX
                        ' Six platform types are named for this 8-bit field.
                        .ComboboxElements = New List(Of [Enum]) From {EnumFWPlatformType.UNKNOWN, EnumFWPlatformType.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, EnumFWPlatformType.HOME_CARE, EnumFWPlatformType.HOME_MODULEKIT, EnumFWPlatformType.HANDSET}
                        .EnableComboboxValueInput = True
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 2 fits the 8-bit range of 0 to 255.
                        .DefaultValue = 2
                    End With
                    ' Stored under child key 3.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    bitSortKey = 4
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 4 is 7104.
                        .ParameterID = identity + 4
                        .Description = "productLine"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' 4 bits hold 0 to 15.
                        .Bitcount = 4
                        ' 24 is firmwareType's offset 16 plus its width 8, so this field covers
                        ' bits 24 to 27.
                        .Bitoffset = 24
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "Product Line"
                        .TextGerman = "Product Line"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .PCOrder = 4
                        .InputControl = EnumInputControl.COMBOBOX
                        ' Four product lines are named for this 4-bit field.
                        .ComboboxElements = New List(Of [Enum]) From {EnumProductLine.UNKNOWN, EnumProductLine.OFFICE, EnumProductLine.HOME_CARE, EnumProductLine.HANDSET}
                        .EnableComboboxValueInput = True
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 1 fits the 4-bit range of 0 to 15.
                        .DefaultValue = 1
                    End With
                    ' Stored under child key 4.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    bitSortKey = 5
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' The parentheses do not change the value: identity + 5 is 7105, the last
                        ' ID of this word.
                        .ParameterID = (identity + 5)
                        ' The top nibble, bits 28 to 31, is kept as its own field so that the five
                        ' children together describe the full 32-bit word.
                        .Description = "reserved/unused"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        .Bitcount = 4
                        ' 28 is productLine's offset 24 plus its width 4. This field ends at bit
                        ' 31, the top of the word.
                        .Bitoffset = 28
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "Reserved/Unused"
                        .TextGerman = "Reserved/Unused"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .PCOrder = 5
                        ' TEXTBOX, the only child of this word that does not use a combobox.
                        .InputControl = EnumInputControl.TEXTBOX
                        ' An empty list, since this child shows no combobox choices.
                        .ComboboxElements = New List(Of [Enum])
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 0 fits the 4-bit range of 0 to 15.
                        .DefaultValue = 0
                    End With
                    ' Stored under child key 5, the last of the five.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' The child list is attached only after all five children are in it.
                    parameter.ParameterList = parameterListTemp
                    ' End App Firmware Bitfield Definition
                    parameter.SignedEn = EnumSigned.UNSIGNED
                    ' 32 is the sum of the child widths: 4 + 12 + 8 + 4 + 4.
                    parameter.Bitcount = 32
                    ' Every top-level entry here has Bitoffset 0. Non-zero offsets appear only on
                    ' bitfield children, where they count within their container word.
                    parameter.Bitoffset = 0
                    ' The container itself has no range, scaling or multiplier; those belong to
                    ' the children.
                    parameter.Min = 0
                    parameter.Max = 0
                    parameter.Scaling = 0
                    parameter.Multiplier = 0
                    ' The container is READ_WRITE, like each of its children.
                    parameter.ACL = EnumAccessControl.READ_WRITE
                    parameter.CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' No conversion delegates on the container. None of its children set any
                    ' either.
                    parameter.ConvertFunctionToFW = Nothing
                    parameter.ConvertFunctionToPC = Nothing
                    parameter.TextEnglish = ""
                    parameter.TextGerman = ""
                    parameter.GroupNameEnglish = ""
                    parameter.GroupNameGerman = ""
                    ' The container has no label of its own, with PCOrder 0 and empty texts. Its
                    ' children carry PCOrder 1 to 5.
                    parameter.PCOrder = 0
                    ' The container uses TEXTBOX, while its children carry their own controls.
                    parameter.InputControl = EnumInputControl.TEXTBOX
                    parameter.ComboboxElements = New List(Of [Enum])
                    parameter.Unit = ""
                    parameter.NumericPrecision = 0
                    ' The container default is 0. The children keep their own defaults: 0, 13, 2,
                    ' 1 and 0.
                    parameter.DefaultValue = 0
                End With
                ' sortKey 0 makes this word the first entry when the set is enumerated.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' sortKey jumps from 0 to 10, leaving keys 1 to 9 free at the top level.
                sortKey = 10
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 6 is 7106.
                    .ParameterID = identity + 6
                    .Description = "serial"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    ' PARAMETER type: a plain value with no child list, unlike the COMPLEX word
                    ' above.
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 32 bits unsigned hold 0 to 4294967295. The help text allows zero here,
                    ' meaning unused.
                    .Bitcount = 32
                    ' Bitoffset 0, as on every top-level entry.
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Serial"
                    .TextGerman = "Serial"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    ' This string literal spans several source lines. Visual Basic keeps the line
                    ' breaks and the leading spaces of each continuation line as part of the text.
                    .HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                    .HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                    ' PCOrder 10 matches sortKey 10.
                    .PCOrder = 10
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 0 is the value the help text calls unused.
                    .DefaultValue = 0
                End With
                ' Stored under outer key 10, second in enumeration order.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 11 places hardwareRevision directly after serial.
                sortKey = 11
                parameter = New SParameterDefinition
                With parameter
                    ' ID offsets are not tied to position. This entry at sortKey 11 uses offset
                    ' 73, while its neighbours use 6 and 7.
                    .ParameterID = identity + 73
                    .Description = "hardwareRevision"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 8 bits hold revisions 0 to 255; the default is 1.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Hardware Revision"
                    .TextGerman = "Hardware Revision"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    ' The German help text is assigned before the English one. Each line sets a
                    ' different field, so the order of assignments inside the With block has no
                    ' effect.
                    .HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                    .HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                    ' PCOrder 11 matches sortKey 11.
                    .PCOrder = 11
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 1
                End With
                ' After this Add the widths so far add up to 72 bits: 32 + 32 + 8.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 12 starts the eight productionInfo words.
                sortKey = 12
                parameter = New SParameterDefinition
                With parameter
                    ' The productionInfo IDs step by 4 (offsets 7, 11, 15 up to 35), as do their
                    ' sortKeys (12 to 40) and the byte ranges in their names. Each covers four
                    ' bytes of one 32-bit word.
                    .ParameterID = identity + 7
                    .Description = "productionInfo_0-3"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' Each of the eight words is 32 bits, so together they hold 32 bytes, the byte
                    ' range 0 to 31 named in their descriptions.
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    ' The eight productionInfo words are the only READ entries in this set. Every
                    ' other entry, bitfield children included, is READ_WRITE.
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_0-3"
                    .TextGerman = "ProductionInfo_0-3"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    ' All eight productionInfo words carry this same help text.
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    ' PCOrder 12 matches sortKey 12.
                    .PCOrder = 12
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 0 leaves these bytes zero until they are set.
                    .DefaultValue = 0
                End With
                ' Stored under outer key 12.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 16 is four above 12, following the first byte index in the description.
                sortKey = 16
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 11 is 7111.
                    .ParameterID = identity + 11
                    .Description = "productionInfo_4-7"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    ' READ, like the other seven productionInfo words.
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_4-7"
                    .TextGerman = "ProductionInfo_4-7"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    ' PCOrder 16 matches sortKey 16.
                    .PCOrder = 16
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 20, following byte index 8.
                sortKey = 20
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 15 is 7115.
                    .ParameterID = identity + 15
                    .Description = "productionInfo_8-11"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_8-11"
                    .TextGerman = "ProductionInfo_8-11"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .PCOrder = 20
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 24, following byte index 12.
                sortKey = 24
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 19 is 7119.
                    .ParameterID = identity + 19
                    .Description = "productionInfo_12-15"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_12-15"
                    .TextGerman = "ProductionInfo_12-15"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .PCOrder = 24
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 28, following byte index 16.
                sortKey = 28
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 23 is 7123.
                    .ParameterID = identity + 23
                    .Description = "productionInfo_16-19"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_16-19"
                    .TextGerman = "ProductionInfo_16-19"
                    ' Here the help texts are set before the group names. Each line writes a
                    ' different field, so the order does not matter.
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 28
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 32, following byte index 20.
                sortKey = 32
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 27 is 7127.
                    .ParameterID = identity + 27
                    .Description = "productionInfo_20-23"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_20-23"
                    .TextGerman = "ProductionInfo_20-23"
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 32
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 36, following byte index 24.
                sortKey = 36
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 31 is 7131.
                    .ParameterID = identity + 31
                    .Description = "productionInfo_24-27"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_24-27"
                    .TextGerman = "ProductionInfo_24-27"
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 36
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 40, following byte index 28, the last productionInfo word.
                sortKey = 40
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 35 is 7135, the last productionInfo ID.
                    .ParameterID = identity + 35
                    .Description = "productionInfo_28-31"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_28-31"
                    .TextGerman = "ProductionInfo_28-31"
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 40
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' After this Add the widths so far add up to 328 bits: 72 plus 8 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 41 directly follows the last productionInfo word.
                sortKey = 41
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 78 is 7178. It sits between IDs 7135 and 7177 in key order.
                    .ParameterID = identity + 78
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' With this byte, the widths from sortKey 0 up to billOfMaterialRevision add
                    ' up to 352 bits (32 + 32 + 8 + 8 × 32 + 8 + 16), a whole multiple of 32.
                    ' Removing or resizing it changes every running total after it.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    ' The padding is READ_WRITE, unlike the READ productionInfo words before it.
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 41
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 41.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 44 leaves 42 and 43 free.
                sortKey = 44
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 77 is 7177, one below the padding's 7178, although this entry
                    ' comes after it.
                    .ParameterID = identity + 77
                    .Description = "billOfMaterialRevision"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 16 bits hold revisions 0 to 65535.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Bill Of Material Rev"
                    .TextGerman = "Bill Of Material Rev"
                    .HelpTextEnglish = "Bill Of Material (BOM) Number of Product"
                    .HelpTextGerman = "Bill Of Material (BOM) Number of Product"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 44
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 44.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 50 starts the flash auto-flush word and leaves 45 to 49 free.
                sortKey = 50
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 74 is 7174.
                    .ParameterID = identity + 74
                    .Description = "flashWriteAutoFlushTimeout"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    ' A 16-bit container holding AutoFlushTimeout in bits 0 to 14 and the override
                    ' flag in bit 15.
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                    ' These names were also declared in the first bitfield's With block. Visual
                    ' Basic gives a Dim inside a With block block scope, so these are separate
                    ' variables with fresh values.
                    Dim parameterListTemp As SortedList(Of Integer, SParameterDefinition)
                    Dim parameterTemp As SParameterDefinition
                    Dim bitSortKey As Integer
                    ' Begin App Firmware Bitfield Definition
                    parameterListTemp = New SortedList(Of Integer, SParameterDefinition)
                    ' The child keys 51 and 52 match the children's PCOrder. They live in this
                    ' child list only and do not clash with the outer sortKeys 50 and 55.
                    bitSortKey = 51
                    ' A new instance for the 15-bit timeout child.
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 75 is 7175.
                        .ParameterID = identity + 75
                        .Description = "AutoFlushTimeout"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' 15 bits hold at most 32767 ms (2^15 − 1), about 32.8 seconds. Per the
                        ' help text, 0 turns write-back buffering off, and the value takes effect
                        ' only when the flag in bit 15 is set.
                        .Bitcount = 15
                        ' Offset 0 puts the timeout in the low 15 bits, 0 to 14.
                        .Bitoffset = 0
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "AutoFlushTimeout"
                        .TextGerman = "AutoFlushTimeout"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
                        .HelpTextGerman = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
                        .PCOrder = 51
                        .InputControl = EnumInputControl.TEXTBOX
                        .ComboboxElements = New List(Of [Enum])
                        ' Unit ms, matching the help text's milliseconds.
                        .Unit = "ms"
                        .NumericPrecision = 0
                        .DefaultValue = 0
                    End With
                    ' Stored under child key 51.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    bitSortKey = 52
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 76 is 7176.
                        .ParameterID = identity + 76
                        .Description = "AutoFlushTimeout Override"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' Bit 15 is the top bit of the 16-bit word, directly above the 15-bit
                        ' timeout.
                        .Bitcount = 1
                        .Bitoffset = 15
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "AutoFlushTimeout Override"
                        .TextGerman = "AutoFlushTimeout Override"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect."
                        .HelpTextGerman = "A boolean flag that must be set in order for the override to take effect."
                        .PCOrder = 52
                        ' A CHECKBOX suits the single bit, which holds only 0 or 1.
                        .InputControl = EnumInputControl.CHECKBOX
                        .ComboboxElements = New List(Of [Enum])
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 0 leaves the override flag clear. Per the help text, the
                        ' timeout default of 0 then has no effect, since the flag is not set.
                        .DefaultValue = 0
                    End With
                    ' Stored under child key 52.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' The child list is attached only after both children are in it.
                    parameter.ParameterList = parameterListTemp
                    ' End App Firmware Bitfield Definition
                    parameter.SignedEn = EnumSigned.UNSIGNED
                    ' 16 is 15 + 1, the widths of the two children.
                    parameter.Bitcount = 16
                    parameter.Bitoffset = 0
                    parameter.Min = 0
                    parameter.Max = 0
                    parameter.Scaling = 0
                    parameter.Multiplier = 0
                    parameter.ACL = EnumAccessControl.READ_WRITE
                    parameter.CustomerVisibility = EnumAccessControl.NO_ACCESS
                    parameter.ConvertFunctionToFW = Nothing
                    parameter.ConvertFunctionToPC = Nothing
                    parameter.TextEnglish = ""
                    parameter.TextGerman = ""
                    parameter.GroupNameEnglish = ""
                    parameter.GroupNameGerman = ""
                    ' PCOrder 50 puts the container just before its children's 51 and 52.
                    parameter.PCOrder = 50
                    parameter.InputControl = EnumInputControl.TEXTBOX
                    parameter.ComboboxElements = New List(Of [Enum])
                    parameter.Unit = ""
                    parameter.NumericPrecision = 0
                    ' The container default is 0. Its two children also default to 0.
                    parameter.DefaultValue = 0
                End With
                ' Stored under outer key 50.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 55 leaves 51 to 54 free at the top level. Those numbers are used only as
                ' child keys in the list above.
                sortKey = 55
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 86 is 7186.
                    .ParameterID = (identity + 86)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' flashWriteAutoFlushTimeout and this padding are 16 bits each, so together
                    ' they fill 32 bits. The running total up to here is 384 bits, 12 × 32.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 55
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 55.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 60 starts the motor parameters and leaves 56 to 59 free.
                sortKey = 60
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 53 is 7153. This is the first ID of the third beautiParam group
                    ' near the end.
                    .ParameterID = identity + 53
                    .Description = "dcAcConversionFactor"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' UNSIGNED, so the factor cannot be negative.
                    .SignedEn = EnumSigned.UNSIGNED
                    ' This is one of the 32-bit scaled entries; the others are
                    ' clampToCoilResistanceFactor, the two clamp resistances, the two coil
                    ' resistances and rotationsTillSlidingFriction.
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Every 32-bit scaled entry in this set uses Scaling -16, except
                    ' rotationsTillSlidingFriction, which uses -6.
                    .Scaling = -16
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' Every entry here with a non-zero Scaling or Multiplier carries this delegate
                    ' pair. Some Scaling-0 entries, such as the numerators and csaGain, carry it
                    ' as well.
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "DC/AC Conversion Factor"
                    .TextGerman = "DC/AC Conversion Factor"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)"
                    .HelpTextGerman = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)"
                    .PCOrder = 60
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 2  'more precisions does not make sens, because the factor differs for different motors +-0.01
                    ' The help text names 2*sqrt(2), about 2.8284. The default 2.82 is that value
                    ' cut to two decimals rather than rounded, which would give 2.83.
                    .DefaultValue = 2.82
                End With
                ' After this Add the widths so far add up to 416 bits, 13 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 61 directly follows dcAcConversionFactor.
                sortKey = 61
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 79 is 7179. It appears in the third beautiParam group.
                    .ParameterID = identity + 79
                    .Description = "minCurrentSlowDrive"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' The current entries are signed 16-bit values with Scaling -9, like
                    ' currentForMaxAcceleration, additionalCurrentForStartDriving and
                    ' startingCurrent.
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -9 is shared by the four signed 16-bit current entries.
                    .Scaling = -9
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Min Current Slow Drive"
                    .TextGerman = "Min Current Slow Drive"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Current needed to make the motor in the column at least turn without load"
                    .HelpTextGerman = "Current needed to make the motor in the column at least turn without load"
                    .PCOrder = 61
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    ' Unit A, as on the other current entries.
                    .Unit = "A"
                    .NumericPrecision = 2
                    ' The default 0.8 A lies between additionalCurrentForStartDriving's 0.5 A and
                    ' currentForMaxAcceleration's 1.2 A.
                    .DefaultValue = 0.8
                End With
                ' Stored under outer key 61.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 62 follows minCurrentSlowDrive directly.
                sortKey = 62
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 87 is 7187.
                    .ParameterID = (identity + 87)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' minCurrentSlowDrive and this padding are 16 bits each and fill 32 bits
                    ' together.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 62
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' After this Add the widths so far add up to 448 bits, 14 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 63 starts the resistance entries.
                sortKey = 63
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 80 is 7180. It appears in five beautiParam groups but is added
                    ' only once.
                    .ParameterID = identity + 80
                    .Description = "clampToCoilResistanceFactor"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -16, the same as the other 32-bit resistance entries.
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Clamp To Coil Resistance Factor"
                    .TextGerman = "Clamp To Coil Resistance Factor"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology"
                    .HelpTextGerman = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology"
                    .PCOrder = 63
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 2
                    ' 0.667 displays as 0.67 with NumericPrecision 2. The coil-resistance defaults
                    ' further down are computed with 0.67.
                    .DefaultValue = 0.667
                End With
                ' Stored under outer key 63.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 64 directly follows the clamp-to-coil factor.
                sortKey = 64
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 81 is 7181.
                    .ParameterID = identity + 81
                    .Description = "motorDcClampResistance"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Motor DC Clamp Resistancer"
                    .TextGerman = "Motor DC Clamp Resistancer"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "DC Resistance measured between two motor clamps"
                    .HelpTextGerman = "DC Resistance measured between two motor clamps"
                    .PCOrder = 64
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    ' Unit Ω. The two clamp and two coil resistances all use it.
                    .Unit = "Ω"
                    .NumericPrecision = 2
                    ' The default 0.65 Ω is the DC clamp value that the DC coil default below is
                    ' computed from.
                    .DefaultValue = 0.65
                End With
                ' Stored under outer key 64.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 65 places the AC clamp resistance after the DC one.
                sortKey = 65
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 82 is 7182.
                    .ParameterID = identity + 82
                    .Description = "motorAcClampResistance"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Motor AC Clamp Resistancer"
                    .TextGerman = "Motor AC Clamp Resistancer"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )"
                    .HelpTextGerman = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )"
                    .PCOrder = 65
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "Ω"
                    .NumericPrecision = 2
                    ' The default 0.5 Ω is the AC clamp value that the AC coil default below is
                    ' computed from.
                    .DefaultValue = 0.5
                End With
                ' Stored under outer key 65.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 66 directly follows the AC clamp resistance.
                sortKey = 66
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 51 is 7151.
                    .ParameterID = identity + 51
                    .Description = "currentForMaxAcceleration"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' SIGNED, like the other current entries.
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -9, as on the other current entries.
                    .Scaling = -9
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Current for Max Acceleration"
                    .TextGerman = "Current for Max Acceleration"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 66
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "A"
                    .NumericPrecision = 2
                    .DefaultValue = 1.2 'paths will be cut anyway, minimum speed time: 1.05 s motor idling in turn-mode
                End With
                ' Stored under outer key 66.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 67 directly follows currentForMaxAcceleration.
                sortKey = 67
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 83 is 7183.
                    .ParameterID = identity + 83
                    .Description = "additionalCurrentForStartDriving"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -9
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Additional Current for Start Driving"
                    .TextGerman = "Additional Current for Start Driving"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 67
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "A"
                    .NumericPrecision = 2
                    ' The default 0.5 A is the smallest of the four current defaults.
                    .DefaultValue = 0.5
                End With
                ' Stored under outer key 67.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 68 starts the inner-voltage pair.
                sortKey = 68
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 47 is 7147.
                    .ParameterID = identity + 47
                    .Description = "innerMotorVoltageTipTip"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' UNSIGNED, while the speed entries next to it are SIGNED.
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -10 is shared by the voltage entries: this one, voltageMin,
                    ' voltageRequiredForAcceleration and both Vcc limits.
                    .Scaling = -10
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Inner Motor Voltage TipTip"
                    .TextGerman = "Inner Motor Voltage TipTip"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'."
                    .HelpTextGerman = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'."
                    .PCOrder = 68
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "V"
                    .NumericPrecision = 2
                    ' The default 17.5 V is the voltage measured at the speed given by
                    ' innerMotorVoltageSpeed.
                    .DefaultValue = 17.5
                End With
                ' Stored under outer key 68.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 69 keeps the speed next to the voltage it belongs to.
                sortKey = 69
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 39 is 7139.
                    .ParameterID = identity + 39
                    .Description = "innerMotorVoltageSpeed"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' SIGNED, like the other rotor speed entries.
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -6 is shared by the speed-related entries: this one,
                    ' maxAllowedMotorSpeed, lowerSpeedLimitForVoltageCalculation, maxAcceleration
                    ' and rotationsTillSlidingFriction.
                    .Scaling = -6
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Inner Motor VoltageSpeed"
                    .TextGerman = "Inner Motor VoltageSpeed"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined."
                    .HelpTextGerman = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined."
                    .PCOrder = 69
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "Rev/s"
                    .NumericPrecision = 2
                    ' The default speed of 93 Rev/s lies below the default maxAllowedMotorSpeed of
                    ' 103 Rev/s. This is the speed paired with the 17.5 V default of
                    ' innerMotorVoltageTipTip.
                    .DefaultValue = 93
                End With
                ' Stored under outer key 69.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 70 directly follows innerMotorVoltageSpeed.
                sortKey = 70
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 99 is 7199. This ID is not in the beautiParam list.
                    .ParameterID = identity + 99
                    .Description = "maxAllowedMotorSpeed"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -6
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Max Motor Speed"
                    .TextGerman = "Max Motor Speed"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Maximum allowed rotor frequency"
                    .HelpTextGerman = "Maximum allowed rotor frequency"
                    .PCOrder = 70
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "Rev/s"
                    .NumericPrecision = 2
                    ' The default 103 Rev/s is the highest speed default in this set.
                    .DefaultValue = 103
                End With
                ' Stored under outer key 70.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 71 directly follows maxAllowedMotorSpeed.
                sortKey = 71
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 42 is 7142.
                    .ParameterID = identity + 42
                    .Description = "voltageMin"
                    ' voltageMin is the first FW_PARAMETER entry in this set. The others are the
                    ' two coil resistances, voltageRequiredForAcceleration, motorVoltageConstant,
                    ' startingCurrent, csaGain, the four numerators and the two FullRange flags.
                    ' Everything else, including every denominator, is PARAMETER.
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -10, as on the other voltage entries.
                    .Scaling = -10
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Voltage Min"
                    .TextGerman = "Voltage Min"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Minimum Voltage used to start turning the motor."
                    .HelpTextGerman = "Minimum Voltage used to start turning the motor."
                    .PCOrder = 71
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "V"
                    .NumericPrecision = 2
                    ' NumericPrecision 2 displays this default as 0.98, while DefaultValue carries
                    ' five decimals.
                    .DefaultValue = 0.98249
                End With
                ' After this Add the widths so far add up to 640 bits, 20 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 73 skips 72, which no entry uses.
                sortKey = 73
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 84 is 7184.
                    .ParameterID = identity + 84
                    .Description = "motorDcCoilResistance"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -16, the same as the clamp resistances these defaults are derived
                    ' from.
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Motor DC Coil Resistance"
                    .TextGerman = "Motor DC Coil Resistance"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Calculated DC Resistance"
                    .HelpTextGerman = "Calculated DC Resistance"
                    .PCOrder = 73
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "Ω"
                    .NumericPrecision = 2
                    ' The coil defaults follow from the clamp defaults and
                    ' clampToCoilResistanceFactor at its two-decimal display value 0.67. For DC,
                    ' 0.67 × 0.65 = 0.4355. For AC, below, 0.67 × 0.5 = 0.335. If a clamp default
                    ' or the factor changes, these two defaults no longer match.
                    .DefaultValue = 0.4355
                End With
                ' Stored under outer key 73.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 74 places the AC coil resistance after the DC one.
                sortKey = 74
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 85 is 7185.
                    .ParameterID = identity + 85
                    .Description = "motorAcCoilResistance"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Motor AC Coil Resistance"
                    .TextGerman = "Motor AC Coil Resistance"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Calculated AC Resistance"
                    .HelpTextGerman = "Calculated AC Resistance"
                    .PCOrder = 74
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "Ω"
                    .NumericPrecision = 2
                    .DefaultValue = 0.335
                End With
                ' Stored under outer key 74.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 75 directly follows the coil resistances.
                sortKey = 75
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 49 is 7149.
                    .ParameterID = identity + 49
                    .Description = "voltageRequiredForAcceleration"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -10
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Voltage Required For Acceleration"
                    .TextGerman = "Voltage Required For Acceleration"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Voltage used for acceleration of actuator"
                    .HelpTextGerman = "Voltage used for acceleration of actuator"
                    .PCOrder = 75
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "V"
                    .NumericPrecision = 2
                    ' 1.8817 is ten times the motorVoltageConstant default of 0.18817.
                    .DefaultValue = 1.8817
                End With
                ' Stored under outer key 75.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 76 directly follows voltageRequiredForAcceleration.
                sortKey = 76
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 48 is 7148, one below voltageRequiredForAcceleration's 7149,
                    ' although it comes after it.
                    .ParameterID = identity + 48
                    .Description = "motorVoltageConstant"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    ' Scaling -16 on a 16-bit field, where the other 16-bit voltage entries use
                    ' -10.
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Motor Voltage Constant"
                    .TextGerman = "Motor Voltage Constant"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Motor voltage constant"
                    .HelpTextGerman = "Motor voltage constant"
                    .PCOrder = 76
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "Vs/Rev"
                    ' NumericPrecision 5 shows the default 0.18817 with all its digits.
                    .NumericPrecision = 5
                    .DefaultValue = 0.18817
                End With
                ' Stored under outer key 76.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 77 directly follows motorVoltageConstant.
                sortKey = 77
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 52 is 7152.
                    .ParameterID = identity + 52
                    .Description = "startingCurrent"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -9
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Starting Current"
                    .TextGerman = "Starting Current"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Voltage used for acceleration of actuator"
                    .HelpTextGerman = "Voltage used for acceleration of actuator"
                    .PCOrder = 77
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "A"
                    .NumericPrecision = 2
                    ' The default 0.614 A shows as 0.61 with NumericPrecision 2.
                    .DefaultValue = 0.614
                End With
                ' Stored under outer key 77.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 78 directly follows startingCurrent.
                sortKey = 78
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 45 is 7145.
                    .ParameterID = identity + 45
                    .Description = "lowerSpeedLimitForVoltageCalculation"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = -6
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    ' The display text differs from the Description, so a search by shown label
                    ' does not find this entry's Description.
                    .TextEnglish = "Speed Limit For Constant PWM"
                    .TextGerman = "Speed Limit For Constant PWM"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit."
                    .HelpTextGerman = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit."
                    .PCOrder = 78
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "Rev/s"
                    .NumericPrecision = 2
                    ' The default 30 Rev/s lies well below the 93 and 103 Rev/s speed defaults
                    ' above.
                    .DefaultValue = 30
                End With
                ' Stored under outer key 78.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 79 starts the acceleration and angle entries.
                sortKey = 79
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 56 is 7156.
                    .ParameterID = identity + 56
                    .Description = "maxAcceleration"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    ' Together with optimalMotorAngle it forms a 32-bit group. This is one of the
                    ' few entries here with a non-zero Min, and the default 0.625 lies inside 0.2
                    ' to 512.
                    .Min = 0.2D
                    .Max = 512
                    .Scaling = -6
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Max Acceleration"
                    .TextGerman = "Max Acceleration"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice)."
                    .HelpTextGerman = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice)."
                    .PCOrder = 79
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    ' Unit Rev/s*ms, following the help text's speed change per millisecond.
                    .Unit = "Rev/s*ms"
                    ' NumericPrecision 3 shows the default 0.625 in full.
                    .NumericPrecision = 3
                    .DefaultValue = 0.625   'this value should ensure a time(0->maxSpeed) which is realy comfortable. Because the electrical motor time constant is heigher than the mechanical time constant, it's not needed to consider motor acceleration.
                End With
                ' Stored under outer key 79.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 80 directly follows maxAcceleration.
                sortKey = 80
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 57 is 7157.
                    .ParameterID = identity + 57
                    .Description = "optimalMotorAngle"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' Both angle entries allow 0 to 359.9 degrees; the defaults are 13.73292 and
                    ' 65.88.
                    .Max = 359.9
                    ' Scaling -16, the same as the other angle entry.
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Optimal Motor Angle"
                    .TextGerman = "Optimal Motor Angle"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference."
                    .HelpTextGerman = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference."
                    .PCOrder = 80
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "°"
                    ' NumericPrecision 3 shows the default 13.73292 as 13.733.
                    .NumericPrecision = 3
                    .DefaultValue = 13.73292
                End With
                ' Stored under outer key 80.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 81 directly follows optimalMotorAngle.
                sortKey = 81
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 98 is 7198.
                    .ParameterID = identity + 98
                    .Description = "additionalMotorAngleForLowSpeed"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 359.9
                    .Scaling = -16
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Additional LowSpd Motor Angle"
                    .TextGerman = "Additional LowSpd Motor Angle"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in from controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed"
                    .HelpTextGerman = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in from controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed"
                    .PCOrder = 81
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "°"
                    .NumericPrecision = 3
                    ' Per the help text, one third of this angle is added from 2/3 of the desired
                    ' speed and fades out linearly to zero at full speed. With the default, that
                    ' is 65.88 / 3 = 21.96 degrees at 2/3 speed.
                    .DefaultValue = 65.88
                End With
                ' Stored under outer key 81.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 82 directly follows the low-speed angle.
                sortKey = 82
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 124 is 7224.
                    .ParameterID = (identity + 124)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' additionalMotorAngleForLowSpeed and this padding are 16 bits each. The
                    ' running total up to here is 832 bits, 26 × 32.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 82
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 83 directly follows the padding.
                sortKey = 83
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 100 is 7200.
                    .ParameterID = identity + 100
                    .Description = "rotationsTillSlidingFriction"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    ' This is the only entry in this set with both a negative Scaling and a
                    ' non-zero Multiplier.
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' The limit is 0 to 200 revolutions, and the default 3 lies inside it.
                    .Max = 200
                    .Scaling = -6
                    ' Multiplier 1000 is the largest Multiplier in this set; bdrvDeadTime uses 10,
                    ' and every other entry uses 0.
                    .Multiplier = 1000
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "rotationsTillSlidingFriction"
                    .TextGerman = "rotationsTillSlidingFriction"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Maximum allowed rotor frequency"
                    .HelpTextGerman = "Maximum allowed rotor frequency"
                    .PCOrder = 83
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "rev"
                    ' NumericPrecision 0 shows whole revolutions, matching the integer default 3.
                    .NumericPrecision = 0
                    .DefaultValue = 3
                End With
                ' After this Add the widths so far add up to 864 bits, 27 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                '<<<<<<< Bereich der neu einzutragenden Parameter uns hier festlegen!
                sortKey = 90
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 58 is 7158. It starts four beautiParam groups and is the one
                    ' FW_PARAMETER ID in that list.
                    .ParameterID = identity + 58
                    .Description = "csaGain"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    ' The range allows every integer from 10 to 20, while the listed values are
                    ' only Gain_10 and Gain_20. The default, 20, is the upper one.
                    .Min = 10
                    .Max = 20
                    ' Scaling 0, yet the conversion delegates are attached below.
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Csa Gain"
                    .TextGerman = "Csa Gain"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Gain for current sense amplifier"
                    .HelpTextGerman = "Gain for current sense amplifier"
                    .PCOrder = 90
                    .InputControl = EnumInputControl.COMBOBOX
                    ' False, unlike the four combobox children of the firmware identity word.
                    .EnableComboboxValueInput = False
                    .ComboboxElements = New List(Of [Enum]) From {EnumCSAGainValues.Gain_10, EnumCSAGainValues.Gain_20}
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 20 lies at the upper end of the 10 to 20 limit.
                    .DefaultValue = 20
                End With
                ' Stored under outer key 90.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 91 directly follows csaGain.
                sortKey = 91
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 59 is 7159.
                    .ParameterID = (identity + 59)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' csaGain (8 bits), this byte and initialOffset (16 bits) fill 32 bits.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 91
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 91.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 92 directly follows the padding byte.
                sortKey = 92
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 60 is 7160.
                    .ParameterID = identity + 60
                    .Description = "initialOffset"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' SIGNED, although the limit of 0 to 100 allows no negative values.
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' A signed 16-bit percentage, limited to 0 to 100, with a default of 40.
                    .Max = 100.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Initial Offset"
                    .TextGerman = "Initial Offset"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Initial offset value of current sense amplifier."
                    .HelpTextGerman = "Initial offset value of current sense amplifier."
                    .PCOrder = 92
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    ' Unit %, matching the 0 to 100 limit.
                    .Unit = "%"
                    .NumericPrecision = 0
                    .DefaultValue = 40
                End With
                ' Stored under outer key 92.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 93 directly follows initialOffset.
                sortKey = 93
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 61 is 7161. It appears in five beautiParam groups but is added
                    ' once.
                    .ParameterID = identity + 61
                    .Description = "shuntValueCalibration"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 20.0D
                    ' The limit is 0 to 20 mΩ with a default of 3.5. Per the help text, the
                    ' firmware does not use this value; it records a calibration result.
                    .Scaling = -12
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Shunt Value Calibration"
                    .TextGerman = "Shunt Value Calibration"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
                    .HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
                    .PCOrder = 93
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "mΩ"
                    ' NumericPrecision 5, the same as motorVoltageConstant.
                    .NumericPrecision = 5
                    .DefaultValue = 3.5
                End With
                ' Stored under outer key 93.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 94 starts the four numerator and denominator pairs.
                sortKey = 94
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 62 is 7162.
                    .ParameterID = identity + 62
                    .Description = "factorIDc_numerator"
                    ' Each numerator is FW_PARAMETER, while its denominator is PARAMETER.
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' The numerators are 16-bit unsigned values, 0 to 65535, and each pairs with
                    ' the 8-bit exponent that follows.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "FactorIDc Numerator"
                    .TextGerman = "FactorIDc Numerator"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current."
                    .HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current."
                    .PCOrder = 94
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 292 fits well inside the 16-bit range.
                    .DefaultValue = 292

                End With
                ' After this Add the widths so far add up to 928 bits, 29 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 95 places the exponent directly after its numerator.
                sortKey = 95
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 63 is 7163, the first denominator in the beautiParam list.
                    .ParameterID = identity + 63
                    .Description = "factorIDc_denominator"
                    ' PARAMETER, unlike its FW_PARAMETER numerator.
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' The stored value is an exponent, not the divisor. The divisor is 2^value, so
                    ' the value 13 stands for 8192.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' No conversion delegates, while each numerator carries ScaleToFWFunction and
                    ' ScaleToPCFunction.
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "FactorIDc Denominator"
                    .TextGerman = "FactorIDc Denominator"
                    .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 95
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' With numerator 292 and exponent 13, the factor is 292 / 2^13 = 292 / 8192 ≈
                    ' 0.0356.
                    .DefaultValue = 13
                End With
                ' Stored under outer key 95.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 96 directly follows factorIDc_denominator.
                sortKey = 96
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 64 is 7164.
                    .ParameterID = (identity + 64)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' factorIDc_denominator (8 bits), this byte and factor_numerator (16 bits)
                    ' fill 32 bits. The same 8 + 8 + 16 pattern repeats for the next two factor
                    ' pairs.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 96
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 96.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 97 starts the second numerator and denominator pair.
                sortKey = 97
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 65 is 7165.
                    .ParameterID = identity + 65
                    .Description = "factor_numerator"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Factor Numerator"
                    .TextGerman = "Factor Numerator"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
                    .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
                    .PCOrder = 97
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 285 fits well inside the 16-bit range.
                    .DefaultValue = 285
                End With
                ' Stored under outer key 97.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 98 places the exponent directly after its numerator.
                sortKey = 98
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 66 is 7166.
                    .ParameterID = identity + 66
                    .Description = "factor_denominator"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Factor Denominator"
                    .TextGerman = "Factor Denominator"
                    .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 98
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' With numerator 285 and exponent 3, the factor is 285 / 2^3 = 285 / 8 =
                    ' 35.625.
                    .DefaultValue = 3
                End With
                ' Stored under outer key 98.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 99 directly follows factor_denominator.
                sortKey = 99
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 67 is 7167.
                    .ParameterID = (identity + 67)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 99
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 99.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 100 starts the third numerator and denominator pair.
                sortKey = 100
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 68 is 7168.
                    .ParameterID = identity + 68
                    .Description = "factor1_numerator"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Factor1 Numerator"
                    .TextGerman = "Factor1 Numerator"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
                    .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
                    .PCOrder = 100
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 4464 fits well inside the 16-bit range of 0 to 65535.
                    .DefaultValue = 4464
                End With
                ' Stored under outer key 100.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 101 places the exponent directly after its numerator.
                sortKey = 101
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 69 is 7169.
                    .ParameterID = identity + 69
                    .Description = "factor1_denominator"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Factor1 Denominator"
                    .TextGerman = "Factor1 Denominator"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .PCOrder = 101
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' With numerator 4464 and exponent 6, the factor is 4464 / 2^6 = 4464 / 64 =
                    ' 69.75.
                    .DefaultValue = 6
                End With
                ' Stored under outer key 101.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 102 directly follows factor1_denominator.
                sortKey = 102
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 70 is 7170.
                    .ParameterID = (identity + 70)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 102
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 102.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 103 starts the fourth numerator and denominator pair.
                sortKey = 103
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 71 is 7171.
                    .ParameterID = identity + 71
                    .Description = "factor2_numerator"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Factor2 Numerator"
                    .TextGerman = "Factor2 Numerator"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
                    .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
                    .PCOrder = 103
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 1578 fits well inside the 16-bit range.
                    .DefaultValue = 1578
                End With
                ' After this Add the widths so far add up to 1024 bits, 32 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 104 places the exponent directly after its numerator.
                sortKey = 104
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 72 is 7172, the last ID added to beautiParam.
                    .ParameterID = identity + 72
                    .Description = "factor2_denominator"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    ' Min and Max are written as Decimal zeros here, where the other denominators
                    ' use Integer zeros. Both are zero.
                    .Min = 0.0D
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Factor2 Denominator"
                    .TextGerman = "Factor2 Denominator"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .PCOrder = 104
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' With numerator 1578 and exponent 5, the factor is 1578 / 2^5 = 1578 / 32 =
                    ' 49.3125.
                    .DefaultValue = 5
                End With
                ' Stored under outer key 104.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 105 directly follows factor2_denominator.
                sortKey = 105
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 90 is 7190.
                    .ParameterID = (identity + 90)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' factor2_denominator, this byte, numberOfPolePairs and the charge trim
                    ' selector are four 8-bit entries that fill 32 bits.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 105
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 105.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 110 leaves 106 to 109 free.
                sortKey = 110
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 91 is 7191.
                    .ParameterID = identity + 91
                    .Description = "numberOfPolePairs"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    ' Min 1 excludes zero pole pairs; Max 255 is the top of the 8-bit range.
                    .Min = 1
                    .Max = 255
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Number Of Pole Pairs"
                    .TextGerman = "Number Of Pole Pairs"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Number of pole pairs of rotor of the motor."
                    .HelpTextGerman = "Number of pole pairs of rotor of the motor."
                    .PCOrder = 110
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 2 lies inside the 1 to 255 limit.
                    .DefaultValue = 2

                End With
                ' Stored under outer key 110.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 120 starts the bridge driver entries and leaves 111 to 119 free.
                sortKey = 120
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 92 is 7192, the literal the combobox loop and the first
                    ' beautiParam group match.
                    .ParameterID = identity + 92
                    .Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector"
                    ' PARAMETER, while its FullRange flag next to it is FW_PARAMETER.
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' The trim selector is stored as an 8-bit number limited to 0 to 59. The
                    ' displayed choices come from EnumChargeDischargeCurrent and are added after
                    ' all entries are built.
                    .Max = 59
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' The conversion delegates are attached even though Scaling and Multiplier are
                    ' 0.
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Bridge Driver Charge Current"
                    .TextGerman = "Bridge Driver Charge Current"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                    .HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                    .PCOrder = 120
                    ' A combobox whose list stays empty until the loop after all entries are
                    ' built.
                    .InputControl = EnumInputControl.COMBOBOX
                    ' False, the same as on the discharge selector.
                    .EnableComboboxValueInput = False
                    ' Only the two trim selectors set EnableComboboxValueEnter.
                    .EnableComboboxValueEnter = True
                    ' Only the two trim selectors set DisableComboboxShowValue.
                    .DisableComboboxShowValue = True
                    ' Turns an enum name into the displayed number. "Current_" and "mA" are
                    ' removed first, then every remaining underscore becomes the current culture's
                    ' decimal separator. The order matters: replacing underscores first would also
                    ' turn the one in "Current_" into a separator. A name such as Current_12_5mA
                    ' shows as 12.5 under a culture that uses a point and as 12,5 under one that
                    ' uses a comma.
                    .ComboboxTextFormat = Function(value As String)
                                              Return value.Replace("Current_", "").Replace("mA", "").Replace("_", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
                                          End Function
                    ' This is left empty here and filled after all entries exist, by matching
                    ' ParameterID 7192.
                    .ComboboxElements = New List(Of [Enum])
                    ' Unit mA, which the text format removes from the enum names it shows.
                    .Unit = "mA"
                    .NumericPrecision = 0
                    ' The default 25 lies inside the 0 to 59 limit.
                    .DefaultValue = 25
                End With
                ' Stored under outer key 120.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 121 places the flag directly after its trim selector.
                sortKey = 121
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 93 is 7193.
                    .ParameterID = identity + 93
                    .Description = "bdrvChargeCurrent_bdrvIchargeFullRange"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Limited to 0 or 1 in an 8-bit field.
                    .Max = 1
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "bdrvIchargeFullRange"
                    .TextGerman = "bdrvIchargeFullRange"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    ' Both help texts are set empty, as on the discharge flag.
                    .HelpTextEnglish = ""
                    .HelpTextGerman = ""
                    .PCOrder = 121
                    ' TEXTBOX for a 0 or 1 value, while invertSensor uses CHECKBOX for the same
                    ' range.
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Per the trim selector's help text, the default 0 selects half range, in
                    ' which the selected charge current is halved.
                    .DefaultValue = 0
                End With
                ' Stored under outer key 121.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 122 starts the discharge pair.
                sortKey = 122
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 94 is 7194, the other literal the combobox loop and the second
                    ' beautiParam group match.
                    .ParameterID = identity + 94
                    .Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 59, the same limit as the charge selector.
                    .Max = 59
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Bridge Driver Discharge Current"
                    .TextGerman = "Bridge Driver Discharge Current"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
                    .HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
                    .PCOrder = 122
                    .InputControl = EnumInputControl.COMBOBOX
                    .EnableComboboxValueInput = False
                    .EnableComboboxValueEnter = True
                    .DisableComboboxShowValue = True
                    ' The same text format as the charge selector: "Current_" and "mA" are removed
                    ' first, then underscores become the current decimal separator.
                    .ComboboxTextFormat = Function(value As String)
                                              Return value.Replace("Current_", "").Replace("mA", "").Replace("_", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
                                          End Function
                    ' This is left empty here and filled after all entries exist, by matching
                    ' ParameterID 7194.
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = "mA"
                    .NumericPrecision = 0
                    ' The default 25 lies inside the 0 to 59 limit, the same as the charge
                    ' selector.
                    .DefaultValue = 25
                End With
                ' Stored under outer key 122.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 123 places the flag directly after its trim selector.
                sortKey = 123
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 95 is 7195.
                    .ParameterID = identity + 95
                    .Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 1
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "bdrvIdischargeFullRange"
                    .TextGerman = "bdrvIdischargeFullRange"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = ""
                    .HelpTextGerman = ""
                    .PCOrder = 123
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' As with the charge flag, the default 0 selects half range, in which the
                    ' selected discharge current is halved.
                    .DefaultValue = 0
                End With
                ' Stored under outer key 123.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 124 directly follows the discharge flag.
                sortKey = 124
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 96 is 7196.
                    .ParameterID = identity + 96
                    .Description = "bdrvDeadTime"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' Max 25.5 times Multiplier 10 gives 255, the largest 8-bit unsigned value.
                    ' Raising Max means the product no longer fits this 8-bit field.
                    .Max = 25.5
                    .Scaling = 0
                    ' Multiplier 10 is the only non-zero Multiplier here besides
                    ' rotationsTillSlidingFriction's 1000.
                    .Multiplier = 10
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Dead Time"
                    .TextGerman = "Dead Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
                    .HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
                    .PCOrder = 124
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    ' The unit 0.5µs is half of a microsecond.
                    .Unit = "0.5µs"
                    .NumericPrecision = 1
                    ' Worked through with the Multiplier 10 reading: 3.6 × 10 is 36 ticks. At 10
                    ' ticks per µs that is 3.6 µs, and the help text's halving gives 1.8 µs, which
                    ' is also 3.6 units of 0.5 µs.
                    .DefaultValue = 3.6   'reason at least for the RO: check currentRegulatorPeriod = 400Mhz/510*(1+bdrvDeadTime*0,5µs)
                End With
                ' After this Add the widths so far add up to 1088 bits, 34 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)

                ' Key 130 leaves 125 to 129 free.
                sortKey = 130
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 97 is 7197.
                    .ParameterID = (identity + 97)
                    .Description = "productionTestMode"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' Per the help text, 0 disables production test support and other values
                    ' select a mode.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 255
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Production Test Mode"
                    .TextGerman = "Production Test Mode"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)"
                    .HelpTextGerman = "Selects specific production test mode (0 to disable production test support)"
                    .PCOrder = 130
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 0 is the value the help text calls disabled.
                    .DefaultValue = 0
                End With
                ' Stored under outer key 130.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 131 directly follows productionTestMode.
                sortKey = 131
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 88 is 7188.
                    .ParameterID = (identity + 88)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' productionTestMode, this byte, sensorType and invertSensor are four 8-bit
                    ' entries that fill 32 bits.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 131
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 131.
                parameterSet_V1_0_0.Add(sortKey, parameter)

                ' Key 140 starts the impulse detection entries and leaves 132 to 139 free.
                sortKey = 140
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 101 is 7201.
                    .ParameterID = (identity + 101)
                    .Description = "sensorType"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 255
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Sensor Type"
                    .TextGerman = "Sensor Type"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
                    .HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
                    .PCOrder = 140
                    .InputControl = EnumInputControl.COMBOBOX
                    ' Three sensor types are listed for an 8-bit field that allows 0 to 255.
                    .ComboboxElements = New List(Of [Enum]) From {EnumSensorType.NONE, EnumSensorType.SINGLE, EnumSensorType.DUAL}
                    ' False, the same as csaGain and the trim selectors.
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 2
                End With
                ' Stored under outer key 140.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 141 directly follows sensorType.
                sortKey = 141
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 102 is 7202.
                    .ParameterID = (identity + 102)
                    .Description = "invertSensor"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' A checkbox flag stored in a full byte, limited to 0 or 1; the default 1
                    ' means inverted.
                    .Max = 1
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Invert Sensor"
                    .TextGerman = "Invert Sensor"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
                    .HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
                    .PCOrder = 141
                    ' CHECKBOX, matching the 0 or 1 limit.
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 1
                End With
                ' After this Add the widths so far add up to 1120 bits, 35 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 142 starts the two speed filter factors.
                sortKey = 142
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 103 is 7203.
                    .ParameterID = (identity + 103)
                    .Description = "speedFactorSlow"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 100
                    ' Scaling -7, while speedFactorFast below, with the same limit and default,
                    ' uses Scaling 0.
                    .Scaling = -7
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Speed Factor Slow Mode"
                    .TextGerman = "Speed Factor Slow Mode"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                    .HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                    .PCOrder = 142
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 3
                    ' The default 0.95 lies inside the 0 to 100 limit, with unit %.
                    .DefaultValue = 0.95
                End With
                ' Stored under outer key 142.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 143 directly follows speedFactorSlow.
                sortKey = 143
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 104 is 7204.
                    .ParameterID = (identity + 104)
                    .Description = "speedFactorFast"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 100
                    ' Scaling 0, unlike speedFactorSlow's -7.
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Speed Factor Fast Mode"
                    .TextGerman = "Speed Factor Fast Mode"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                    .HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                    .PCOrder = 143
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 3
                    .DefaultValue = 0.95
                End With
                ' After this Add the widths so far add up to 1152 bits, 36 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 144 starts the timeout entries.
                sortKey = 144
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 105 is 7205.
                    .ParameterID = (identity + 105)
                    .Description = "impulseTimeoutInTicks"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' Per the help text, 0 means no timeout is detected. The limit is 1000, with a
                    ' default of 800.
                    .Max = 1000
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Impulse Timeout"
                    .TextGerman = "Impulse Timeout"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                    .HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                    .PCOrder = 144
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 2
                    .DefaultValue = 800
                End With
                ' Stored under outer key 144.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 145 directly follows impulseTimeoutInTicks.
                sortKey = 145
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 106 is 7206.
                    .ParameterID = (identity + 106)
                    .Description = "impulseTimeoutAfterStartInTicks"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 65535   '.65535s timeout seems enough to get first impulse after start
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Impulse Timeout After Start"
                    .TextGerman = "Impulse Timeout After Start"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                    .HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                    .PCOrder = 145
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 2
                    ' The default 1200 is larger than impulseTimeoutInTicks's 800 and lies inside
                    ' the 0 to 65535 limit.
                    .DefaultValue = 1200
                End With
                ' Stored under outer key 145.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 146 directly follows the after-start timeout.
                sortKey = 146
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 107 is 7207.
                    .ParameterID = (identity + 107)
                    .Description = "directionMismatchTimeoutInTicks"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' Max 65535 is the top of the 16-bit unsigned range; the default is 3000.
                    .Max = 65535
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Direction Mismatch Timeout"
                    .TextGerman = "Direction Mismatch Timeout"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Direction mismatch timeout"
                    .HelpTextGerman = "Direction mismatch timeout"
                    .PCOrder = 146
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 2
                    .DefaultValue = 3000
                End With
                ' Stored under outer key 146.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 147 directly follows the direction mismatch timeout.
                sortKey = 147
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 108 is 7208.
                    .ParameterID = (identity + 108)
                    .Description = "factAdaptiveTimeoutOn"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' A checkbox flag stored in a byte, limited to 0 or 1. With
                    ' directionMismatchTimeout above (16 bits) and factAdaptiveTimeout below (8
                    ' bits), it fills 32 bits.
                    .Max = 1
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Adaptive Timeout"
                    .TextGerman = "Adaptive Timeout"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
                    .HelpTextGerman = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
                    .PCOrder = 147
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 1 switches the adaptive timeout on.
                    .DefaultValue = 1
                End With
                ' Stored under outer key 147.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 148 places the factor directly after its on flag.
                sortKey = 148
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 109 is 7209.
                    .ParameterID = (identity + 109)
                    .Description = "factAdaptiveTimeout"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' 255 × 2^-3 = 31.875, the largest value an 8-bit field reaches in the
                    ' power-of-two representation the help text names with Scaling -3. Max 31.87
                    ' stays just under it.
                    .Max = 31.87
                    .Scaling = -3
                    .Multiplier = 0.0D
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Factor Adaptive Timeout"
                    .TextGerman = "Factor Adaptive Timeout"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
                    .HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
                    .PCOrder = 148
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 3
                    ' Per the help text, with the adaptive timeout on, the threshold is this
                    ' factor times the last hall time. With the default 2, a last hall time of 10
                    ' ms gives 20 ms.
                    .DefaultValue = 2
                End With
                ' After this Add the widths so far add up to 1216 bits, 38 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 149 directly follows factAdaptiveTimeout.
                sortKey = 149
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 110 is 7210.
                    .ParameterID = (identity + 110)
                    .Description = "minSpeedFastMode"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' Max 255, although the 16-bit field would allow 65535. No conversion
                    ' functions are set.
                    .Max = 255
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Min Speed Fast Mode"
                    .TextGerman = "Min Speed Fast Mode"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
                    .HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
                    .PCOrder = 149
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "imp/s"
                    .NumericPrecision = 0
                    ' The default 25 lies inside the 0 to 255 limit.
                    .DefaultValue = 25
                End With
                ' Stored under outer key 149.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 150 starts the two start-up speed factors.
                sortKey = 150
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 111 is 7211.
                    .ParameterID = (identity + 111)
                    .Description = "factFromLastSpeed1Imp"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 100
                    .Scaling = -7
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Fact From Last Speed - 1st Imp"
                    .TextGerman = "Fact From Last Speed - 1st Imp"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
                    .HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
                    .PCOrder = 150
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 2
                    ' The default 10 % lies inside the 0 to 100 limit.
                    .DefaultValue = 10
                End With
                ' Stored under outer key 150.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 151 places the second factor directly after the first.
                sortKey = 151
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 112 is 7212.
                    .ParameterID = (identity + 112)
                    .Description = "factFromLastSpeed2Imp"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    .Max = 100
                    .Scaling = -7
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Fact From Last Speed - 2nd Imp"
                    .TextGerman = "Fact From Last Speed - 2nd Imp"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
                    .HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
                    .PCOrder = 151
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 2
                    ' The default 25 % is larger than the first-pulse factor's 10 %.
                    .DefaultValue = 25
                End With
                ' Stored under outer key 151.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 152 directly follows the two start-up factors.
                sortKey = 152
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 113 is 7213.
                    .ParameterID = (identity + 113)
                    .Description = "sleepModeSampleDelay"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' Written as a Double zero, where most entries use 0 or 0.0D. The value is
                    ' zero either way.
                    .Max = 0.0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Sleep Mode Sample Delay"
                    .TextGerman = "Sleep Mode Sample Delay"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
                    .HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
                    .PCOrder = 152
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "µs"
                    .NumericPrecision = 0
                    ' 16 bits hold up to 65535 µs; the default is 2001.
                    .DefaultValue = 2001
                End With
                ' After this Add the widths so far add up to 1280 bits, 40 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 153 directly follows sleepModeSampleDelay.
                sortKey = 153
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 114 is 7214.
                    .ParameterID = (identity + 114)
                    .Description = "impulsesPerMechanicalRevolution"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Impulses per Mech Rev"
                    .TextGerman = "Impulses per Mech Rev"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Conversion factor from impulses to motor revolutions"
                    .HelpTextGerman = "Conversion factor from impulses to motor revolutions"
                    .PCOrder = 153
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "imp/rev"
                    .NumericPrecision = 0
                    ' The default 2 fits the 8-bit field.
                    .DefaultValue = 2
                End With
                ' Stored under outer key 153.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 154 directly follows impulsesPerMechanicalRevolution.
                sortKey = 154
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 115 is 7215.
                    .ParameterID = (identity + 115)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' impulsesPerMechanicalRevolution (8 bits), this byte and the 16-bit padding
                    ' that follows fill 32 bits.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 154
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 154.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 155 directly follows the 8-bit padding.
                sortKey = 155
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 136 is 7236, the highest ParameterID in this set.
                    .ParameterID = (identity + 136)
                    .Description = "Unused/Padding"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' This padding brings the running total to 1312 bits, 41 × 32, before the
                    ' calibration bytes.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Unused/Padding"
                    .TextGerman = "Unused/Padding"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 155
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 155.
                parameterSet_V1_0_0.Add(sortKey, parameter)

                ' Key 160 starts the calibration bytes and leaves 156 to 159 free.
                sortKey = 160
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 116 is 7216.
                    .ParameterID = (identity + 116)
                    .Description = "calibrationValuesVcp.offset"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    ' The four calibration values are signed bytes, -128 to 127 each, and fill 32
                    ' bits together. All four default to 0.
                    .Bitcount = 8
                    .Bitoffset = 0
                    ' Min 0 and Max 0.0D, as on the other three calibration bytes, although the
                    ' field is signed.
                    .Min = 0
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "VCP Offset"
                    .TextGerman = "VCP Offset"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement"
                    .HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement"
                    .PCOrder = 160
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 160.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 161 places the Vcp gain after the Vcp offset.
                sortKey = 161
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 117 is 7217.
                    .ParameterID = (identity + 117)
                    .Description = "calibrationValuesVcp.gain"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "VCP Gain"
                    .TextGerman = "VCP Gain"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement"
                    .HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement"
                    .PCOrder = 161
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 161.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 162 starts the Vmon pair.
                sortKey = 162
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 118 is 7218.
                    .ParameterID = (identity + 118)
                    .Description = "calibrationValuesVmon.offset"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Vmon Offset"
                    .TextGerman = "Vmon Offset"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement"
                    .HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement"
                    .PCOrder = 162
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Stored under outer key 162.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 163 places the Vmon gain after the Vmon offset.
                sortKey = 163
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 119 is 7219.
                    .ParameterID = (identity + 119)
                    .Description = "calibrationValuesVmon.gain"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0.0D
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Vmon Gain"
                    .TextGerman = "Vmon Gain"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement"
                    .HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement"
                    .PCOrder = 163
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' After this Add the widths so far add up to 1344 bits, 42 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 170 leaves 164 to 169 free.
                sortKey = 170
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 125 is 7225. It lies between the padding's 7224 and the first
                    ' child's 7226.
                    .ParameterID = (identity + 125)
                    .Description = "mcalmeasurementcore_mon_settings"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    ' A 32-bit container for the MON channel settings. Its ten children are 1, 1,
                    ' 8, 8, 2, 3, 2, 3, 2 and 2 bits wide, and each starts where the previous one
                    ' ends, from bit 0 to bit 31.
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                    ' A third set of block-scoped variables with these names, separate from the
                    ' two earlier bitfields.
                    Dim parameterListTemp As SortedList(Of Integer, SParameterDefinition)
                    Dim parameterTemp As SParameterDefinition
                    Dim bitSortKey As Integer
                    ' Begin App Firmware Bitfield Definition
                    parameterListTemp = New SortedList(Of Integer, SParameterDefinition)
                    ' The child keys 171 to 180 match the children's PCOrder and live in this
                    ' child list only.
                    bitSortKey = 171
                    ' A new instance for the first of ten children.
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 126 is 7226. The ten children take 7226 to 7235 in order.
                        .ParameterID = (identity + 126)
                        .Description = "calibEnable"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' One bit, 0 or 1, shown as a checkbox.
                        .Bitcount = 1
                        .Bitoffset = 0
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "calibEnable"
                        .TextGerman = "calibEnable"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
                        .PCOrder = 171
                        ' CHECKBOX, matching the single bit.
                        .InputControl = EnumInputControl.CHECKBOX
                        .ComboboxElements = New List(Of [Enum])
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 1 sets the bit.
                        .DefaultValue = 1
                    End With
                    ' Stored under child key 171.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 172 follows 171.
                    bitSortKey = 172
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 127 is 7227.
                        .ParameterID = (identity + 127)
                        .Description = "outputFilterSelect"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        .Bitcount = 1
                        ' Offset 1 is the bit right after calibEnable.
                        .Bitoffset = 1
                        .Min = 0
                        .Max = 0
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "outputFilterSelect"
                        .TextGerman = "outputFilterSelect"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
                        .PCOrder = 172
                        .InputControl = EnumInputControl.CHECKBOX
                        .ComboboxElements = New List(Of [Enum])
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 1 sets the bit.
                        .DefaultValue = 1
                    End With
                    ' Stored under child key 172.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 173 starts the two trigger levels.
                    bitSortKey = 173
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 128 is 7228.
                        .ParameterID = (identity + 128)
                        .Description = "lowerTriggerLevel"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        .Bitcount = 8
                        ' Offset 2 follows the two 1-bit flags, so this level covers bits 2 to 9.
                        .Bitoffset = 2
                        ' Both trigger levels are limited to 24 to 226 within the 8-bit register
                        ' range. The defaults are 115 for the lower level and 145 for the upper
                        ' one.
                        .Min = 24
                        .Max = 226
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "lowerTriggerLevel"
                        .TextGerman = "lowerTriggerLevel"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                        .PCOrder = 173
                        .InputControl = EnumInputControl.TEXTBOX
                        .ComboboxElements = New List(Of [Enum])
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 115 lies inside the 24 to 226 limit.
                        .DefaultValue = 115
                    End With
                    ' Stored under child key 173.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 174 places the upper level after the lower one.
                    bitSortKey = 174
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 129 is 7229.
                        .ParameterID = (identity + 129)
                        .Description = "upperTriggerLevel"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        .Bitcount = 8
                        ' 10 is the lower level's offset 2 plus its width 8, so this level covers
                        ' bits 10 to 17.
                        .Bitoffset = 10
                        .Min = 24
                        .Max = 226
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "upperTriggerLevel"
                        .TextGerman = "upperTriggerLevel"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                        .PCOrder = 174
                        .InputControl = EnumInputControl.TEXTBOX
                        .ComboboxElements = New List(Of [Enum])
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 145 lies above the lower level's 115 and inside the 24 to
                        ' 226 limit.
                        .DefaultValue = 145
                    End With
                    ' Stored under child key 174.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 175 follows the trigger levels.
                    bitSortKey = 175
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 130 is 7230.
                        .ParameterID = (identity + 130)
                        .Description = "filterCoefficients"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' 2 bits give four values, one for each listed weight.
                        .Bitcount = 2
                        ' 18 is the upper level's offset 10 plus its width 8, so this field covers
                        ' bits 18 and 19.
                        .Bitoffset = 18
                        .Min = 0
                        .Max = 3
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "filterCoefficients"
                        .TextGerman = "filterCoefficients"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
                        .PCOrder = 175
                        .InputControl = EnumInputControl.COMBOBOX
                        .ComboboxElements = New List(Of [Enum]) From {EnumFilterCoefficientsWeights.ONE_HALF, EnumFilterCoefficientsWeights.ONE_QUARTER, EnumFilterCoefficientsWeights.ONE_EIGHTH, EnumFilterCoefficientsWeights.ONE_SIXTEENTH}
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 2 lies inside the 0 to 3 limit.
                        .DefaultValue = 2
                    End With
                    ' Stored under child key 175.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 176 starts the lower trigger time and hysteresis pair.
                    bitSortKey = 176
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 131 is 7231.
                        .ParameterID = (identity + 131)
                        .Description = "lowerTriggerTime"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' Per the help text, the sample count is 1 << value: 0 means 1 sample, 7
                        ' means 128. The 3-bit field holds exactly 0 to 7.
                        .Bitcount = 3
                        ' 20 is the filter field's offset 18 plus its width 2, so this field
                        ' covers bits 20 to 22.
                        .Bitoffset = 20
                        .Min = 0
                        .Max = 7
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "lowerTriggerTime"
                        .TextGerman = "lowerTriggerTime"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                        .PCOrder = 176
                        .InputControl = EnumInputControl.TEXTBOX
                        .ComboboxElements = New List(Of [Enum])
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 0 gives 1 << 0 = 1 sample.
                        .DefaultValue = 0
                    End With
                    ' Stored under child key 176.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 177 follows the lower trigger time.
                    bitSortKey = 177
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 132 is 7232.
                        .ParameterID = (identity + 132)
                        .Description = "lowerHysteresis"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        ' 2 bits give four values, matching the four listed hysteresis settings;
                        ' the default is 1.
                        .Bitcount = 2
                        ' 23 is the lower trigger time's offset 20 plus its width 3, so this field
                        ' covers bits 23 and 24.
                        .Bitoffset = 23
                        .Min = 0
                        .Max = 3
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "lowerHysteresis"
                        .TextGerman = "lowerHysteresis"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
                        .PCOrder = 177
                        .InputControl = EnumInputControl.COMBOBOX
                        .ComboboxElements = New List(Of [Enum]) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 1 lies inside the 0 to 3 limit.
                        .DefaultValue = 1
                    End With
                    ' Stored under child key 177.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 178 starts the upper trigger time and hysteresis pair.
                    bitSortKey = 178
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 133 is 7233.
                        .ParameterID = (identity + 133)
                        .Description = "upperTriggerTime"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        .Bitcount = 3
                        ' 25 is the lower hysteresis offset 23 plus its width 2, so this field
                        ' covers bits 25 to 27.
                        .Bitoffset = 25
                        .Min = 0
                        .Max = 7
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "upperTriggerTime"
                        .TextGerman = "upperTriggerTime"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                        .PCOrder = 178
                        .InputControl = EnumInputControl.TEXTBOX
                        .ComboboxElements = New List(Of [Enum])
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 0 gives 1 << 0 = 1 sample, and the limit 7 gives 1 << 7 =
                        ' 128 samples.
                        .DefaultValue = 0
                    End With
                    ' Stored under child key 178.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 179 follows the upper trigger time.
                    bitSortKey = 179
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 134 is 7234.
                        .ParameterID = (identity + 134)
                        .Description = "upperHysteresis"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        .Bitcount = 2
                        ' 28 is the upper trigger time's offset 25 plus its width 3, so this field
                        ' covers bits 28 and 29.
                        .Bitoffset = 28
                        .Min = 0
                        .Max = 3
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "upperHysteresis"
                        .TextGerman = "upperHysteresis"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
                        .PCOrder = 179
                        .InputControl = EnumInputControl.COMBOBOX
                        .ComboboxElements = New List(Of [Enum]) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 1 matches the lower hysteresis default.
                        .DefaultValue = 1
                    End With
                    ' Stored under child key 179.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' Key 180 is the last child key of this word.
                    bitSortKey = 180
                    parameterTemp = New SParameterDefinition
                    With parameterTemp
                        ' identity + 135 is 7235, the last child ID.
                        .ParameterID = (identity + 135)
                        .Description = "measurementMode"
                        .ParamClassificationEn = EnumParameterClassification.PARAMETER
                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                        .ParameterList = Nothing
                        .SignedEn = EnumSigned.UNSIGNED
                        .Bitcount = 2
                        ' 30 is the upper hysteresis offset 28 plus its width 2. This field covers
                        ' bits 30 and 31, the top of the word.
                        .Bitoffset = 30
                        .Min = 0
                        ' Max 2 leaves the fourth 2-bit value, 3, out of range. The combobox lists
                        ' three modes to match.
                        .Max = 2
                        .Scaling = 0
                        .Multiplier = 0
                        .ACL = EnumAccessControl.READ_WRITE
                        .CustomerVisibility = EnumAccessControl.NO_ACCESS
                        .ConvertFunctionToFW = Nothing
                        .ConvertFunctionToPC = Nothing
                        .TextEnglish = "measurementMode"
                        .TextGerman = "measurementMode"
                        .GroupNameEnglish = ""
                        .GroupNameGerman = ""
                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
                        .PCOrder = 180
                        .InputControl = EnumInputControl.COMBOBOX
                        .ComboboxElements = New List(Of [Enum]) From {EnumMeasurementMode.UPPER_LOWER_VOLT_LMT, EnumMeasurementMode.LOWER_VOLT_LIMIT, EnumMeasurementMode.UPPER_VOLT_LIMIT}
                        .EnableComboboxValueInput = False
                        .Unit = ""
                        .NumericPrecision = 0
                        ' The default 0 lies inside the 0 to 2 limit.
                        .DefaultValue = 0
                    End With
                    ' Stored under child key 180, the last of the ten.
                    parameterListTemp.Add(bitSortKey, parameterTemp)
                    ' The child list is attached only after all ten children are in it.
                    parameter.ParameterList = parameterListTemp
                    ' End App Firmware Bitfield Definition
                    parameter.SignedEn = EnumSigned.UNSIGNED
                    ' 32 is the sum of the ten child widths: 1 + 1 + 8 + 8 + 2 + 3 + 2 + 3 + 2 +
                    ' 2.
                    parameter.Bitcount = 32
                    parameter.Bitoffset = 0
                    parameter.Min = 0
                    parameter.Max = 0
                    parameter.Scaling = 0
                    parameter.Multiplier = 0
                    parameter.ACL = EnumAccessControl.READ_WRITE
                    parameter.CustomerVisibility = EnumAccessControl.NO_ACCESS
                    parameter.ConvertFunctionToFW = Nothing
                    parameter.ConvertFunctionToPC = Nothing
                    parameter.TextEnglish = ""
                    parameter.TextGerman = ""
                    parameter.GroupNameEnglish = ""
                    parameter.GroupNameGerman = ""
                    ' PCOrder 170 puts the container just before its children's 171 to 180.
                    parameter.PCOrder = 170
                    parameter.InputControl = EnumInputControl.TEXTBOX
                    parameter.ComboboxElements = New List(Of [Enum])
                    parameter.Unit = ""
                    parameter.NumericPrecision = 0
                    ' The container default is 0. The children carry their own defaults.
                    parameter.DefaultValue = 0
                End With
                ' After this Add the widths so far add up to 1376 bits, 43 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 190 leaves 181 to 189 free at the top level.
                sortKey = 190
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 120 is 7220, lower than the 7225 of the word before it.
                    .ParameterID = (identity + 120)
                    .Description = "upperVccLimit"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 100
                    ' Both Vcc limits are 16-bit unsigned with Scaling -10 and a limit of 0 to 100
                    ' V, and together they fill 32 bits.
                    .Scaling = -10
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Upper Vcc Limit"
                    .TextGerman = "Upper Vcc Limit"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Upper VCC voltage limit for fault triggering. It's used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]"
                    .HelpTextGerman = "Upper VCC voltage limit for fault triggering. It's used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]"
                    .PCOrder = 190
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "V"
                    .NumericPrecision = 0
                    ' 31 V lies above the 29.93 V upper end of the rated range quoted in the help
                    ' text. The lower limit's default of 15 V lies below that range.
                    .DefaultValue = 31
                End With
                ' Stored under outer key 190.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 191 places the lower limit after the upper one.
                sortKey = 191
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 121 is 7221.
                    .ParameterID = (identity + 121)
                    .Description = "lowerVccLimit"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 100
                    .Scaling = -10
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Lower Vcc Limit"
                    .TextGerman = "Lower Vcc Limit"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Lower VCC voltage limit for fault triggering. It's the lower limit for a working microcontroller."
                    .HelpTextGerman = "Lower VCC voltage limit for fault triggering. It's the lower limit for a working microcontroller."
                    .PCOrder = 191
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "V"
                    .NumericPrecision = 0
                    ' The default 15 V lies inside the 0 to 100 limit and below the upper limit's
                    ' 31 V.
                    .DefaultValue = 15
                End With
                ' After this Add the widths so far add up to 1408 bits, 44 × 32.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 192 directly follows the Vcc limits.
                sortKey = 192
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 122 is 7222.
                    .ParameterID = (identity + 122)
                    .Description = "bootErrorDetectionTimeout"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0.0D
                    ' 10000 ms fits well inside 16 bits; the default is 5000 ms.
                    .Max = 10000
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' No conversion delegates. Scaling and Multiplier are 0, and the value is in
                    ' plain milliseconds.
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Boot Error Detection Time"
                    .TextGerman = "Boot Error Detection Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage."
                    .HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage."
                    .PCOrder = 192
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 0
                    .DefaultValue = 5000
                End With
                ' Stored under outer key 192.
                parameterSet_V1_0_0.Add(sortKey, parameter)
                ' Key 193 is the highest outer key in this set.
                sortKey = 193
                parameter = New SParameterDefinition
                With parameter
                    ' identity + 123 is 7223.
                    .ParameterID = (identity + 123)
                    .Description = "lockInAmpMaxAmplitude"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' A percentage from 0 to 100 in one byte. With bootErrorDetectionTimeout (16
                    ' bits), the widths end at 1432 bits, 24 bits into a 32-bit word.
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 100
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "lockInAmpMaxAmplitude"
                    .TextGerman = "lockInAmpMaxAmplitude"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
                    .HelpTextGerman = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
                    .PCOrder = 193
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 0
                    ' The default 14 % lies inside the 0 to 100 limit.
                    .DefaultValue = 14
                End With
                ' The last of 87 top-level entries. Three of them are COMPLEX words, with 5, 2 and
                ' 10 children.
                parameterSet_V1_0_0.Add(sortKey, parameter)

                'override ParameterList
                For Each key As KeyValuePair(Of Integer, SParameterDefinition) In parameterSet_V1_0_0
                    ' The literals 7192 and 7194 are identity + 92 and identity + 94, the charge
                    ' and discharge trim selectors at sortKeys 120 and 122. They match only while
                    ' identity stays 7100. If identity or either offset changes, both combobox
                    ' lists stay empty and nothing reports it. Only top-level entries are visited
                    ' here, so an ID that sits inside a bitfield's ParameterList would never be
                    ' found by this check.
                    If key.Value.ParameterID = 7192 Or key.Value.ParameterID = 7194 Then
                        ' Both trim selectors were built with an empty ComboboxElements list, and
                        ' this fills them with every value of EnumChargeDischargeCurrent. Only the
                        ' List object is changed. A List is a reference type, so the change
                        ' reaches the stored entry even when key.Value is a copy. Each build
                        ' creates fresh empty lists for these two entries, so running the method
                        ' again does not add the values twice.
                        key.Value.ComboboxElements.AddRange(System.Enum.GetValues(GetType(EnumChargeDischargeCurrent)).Cast(Of [Enum]).ToList)
                    End If
                Next
                ' Each ID in these groups is identity plus the offset of an entry defined above.
                ' For example, 7153 is dcAcConversionFactor, 7180 is clampToCoilResistanceFactor
                ' and 7161 is shuntValueCalibration. Each call skips IDs already in beautiParam,
                ' so an ID keeps the position of its first mention and later groups can only
                ' append new ones. With the groups as written, the list ends as 7192, 7194, 7153,
                ' 7179, 7180, 7181, 7182, 7151, 7147, 7139, 7183, 7158, 7161, 7163, 7166, 7169,
                ' 7172. Editing an early group therefore changes the order of everything after it.
                beautiParam.AddRange((New Integer() {7192}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' A second single-ID group: 7194 is not yet in the list, so it lands right after
                ' 7192.
                beautiParam.AddRange((New Integer() {7194}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' This group brings in dcAcConversionFactor (7153), minCurrentSlowDrive (7179),
                ' clampToCoilResistanceFactor (7180) and motorDcClampResistance (7181). The next
                ' three groups repeat 7153, 7180 and 7181; of their IDs only 7182 and 7151 are
                ' appended.
                beautiParam.AddRange((New Integer() {7153, 7179, 7180, 7181}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Both IDs are already present, so this call appends nothing and does not affect
                ' the final order.
                beautiParam.AddRange((New Integer() {7180, 7181}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Only 7182 (motorAcClampResistance) is new here. It lands right after 7181
                ' because 7180 is skipped as a repeat.
                beautiParam.AddRange((New Integer() {7180, 7182}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Only 7151 (currentForMaxAcceleration) is new; 7153, 7180 and 7182 are skipped as
                ' repeats.
                beautiParam.AddRange((New Integer() {7153, 7151, 7180, 7182}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' 7147 and 7139 are innerMotorVoltageTipTip and innerMotorVoltageSpeed. They
                ' follow 7151 because this is their first mention.
                beautiParam.AddRange((New Integer() {7147, 7139}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Only 7183 (additionalCurrentForStartDriving) is new; the other three are already
                ' in the list.
                beautiParam.AddRange((New Integer() {7153, 7183, 7180, 7181}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' These four groups all start with csaGain (7158) and shuntValueCalibration
                ' (7161). After the first group only the last ID of each is new, so the four
                ' denominators 7163, 7166, 7169 and 7172 end the list in that order.
                beautiParam.AddRange((New Integer() {7158, 7161, 7163}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Only 7166, factor_denominator, is appended here.
                beautiParam.AddRange((New Integer() {7158, 7161, 7166}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Only 7169, factor1_denominator, is appended here.
                beautiParam.AddRange((New Integer() {7158, 7161, 7169}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Only 7172, factor2_denominator, is appended here; it ends the list.
                beautiParam.AddRange((New Integer() {7158, 7161, 7172}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' 7161 is already present from the groups above, so this call appends nothing.
                beautiParam.AddRange((New Integer() {7161}).Where(Function(identifier) Not beautiParam.Contains(identifier)))
                ' Distinct keeps the first occurrence of each ID. The filters above already
                ' prevent repeats, so this only guards against them and leaves the order
                ' unchanged.
                beautiParam = beautiParam.Distinct.ToList
                ' This runs after the trim selector comboboxes are filled and before either
                ' dictionary is written. Its return value replaces the local set, so the flat
                ' structure, the regular structure and anything read from them later all see what
                ' it returns.
                parameterSet_V1_0_0 = SetMinMaxDataTypeLimits(parameterSet_V1_0_0, True)

                ' Hash-Vergleich für abgeleitete Config-Arrays wegen Übertragbarkeit ausschalten
                Dim origDebugLevel As Integer = iDefaultDebugLevel
                ' The previous level is saved first and restored right after the flat structure is
                ' built, so only the flat build runs at level 1 and the regular set below is
                ' stored at the original level.
                iDefaultDebugLevel = 1

                ' Flat
                If oParameterSetDefinitionsDict.ContainsKey(version) Then oParameterSetDefinitionsDict.Remove(version)
                ' Built from the set returned by SetMinMaxDataTypeLimits, while iDefaultDebugLevel
                ' is 1.
                oParameterSetDefinitionsDict.Add(version, GetFlatParameterStructure(parameterSet_V1_0_0, version))

                ' There is no Try/Finally around the flat build. If GetFlatParameterStructure
                ' throws, this line does not run, iDefaultDebugLevel stays 1, and the flat entry
                ' for this version, already removed, is not re-added.
                iDefaultDebugLevel = origDebugLevel
                'regular
                If oParameterSetDefinitions.ContainsKey(version) Then oParameterSetDefinitions.Remove(version)
                ' The same set object passed to GetFlatParameterStructure is stored here. Any
                ' change made to it later is seen through this dictionary as well.
                oParameterSetDefinitions.Add(version, parameterSet_V1_0_0)

                '### FW-parameters needs to be written to FW in this Order ###
                ' processing ParameterBaseFwCalculation for parameterBase-FW installations
                If ParameterBaseFWCalculation.ContainsKey(version) Then ParameterBaseFWCalculation.Remove(version)
                ' The list is stored in the order built above, and the comment above requires that
                ' order when values are written to firmware. Moving an ID to an earlier group, or
                ' adding a new first-mention ID in the middle, changes the order for this version.
                ' Of the FW_PARAMETER entries in this set, only csaGain (7158) appears in this
                ' list.
                ParameterBaseFWCalculation.Add(version, beautiParam)
                ' End processing ParameterBaseFwCalculation
            End If
        End Sub

    End Class
End Namespace
