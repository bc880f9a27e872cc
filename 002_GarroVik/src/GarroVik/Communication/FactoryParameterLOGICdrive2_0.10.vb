#Region "Imports"
Imports System.IO
Imports System.Runtime.CompilerServices
#End Region

Namespace GarroVik.Communication

    Partial Public Class FactoryParameterLOGICdrive2_0

        Implements IFactoryParameter

#Region "Parameter structure build - 1.3.0"

        ''' <summary>
        ''' This builds the factory image layout for device version 1.3.0 and registers it under
        ''' that version in the image-size, flat-structure, nested-structure and base-FW-calculation
        ''' dictionaries. With lazyLoad True only the image size is registered. Synchronized on an
        ''' instance method locks on this object, so two builds on the same instance cannot
        ''' interleave their replacement of per-version entries or the temporary change of
        ''' iDefaultDebugLevel. It gives no protection against members of the class that are not
        ''' also Synchronized.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Sub BuildParameterStructure130(Optional ByVal lazyLoad As Boolean = False)

            ' iInstance is the SortedList key of each top-level entry and, for most entries, also
            ' its PCOrder. Within one list a key may be used only once.
            Dim iInstance As Integer
            ' iTmp has exactly one job: it saves iDefaultDebugLevel just before the flattening
            ' call near the end and gives it back right after. It is read nowhere else. When
            ' lazyLoad is True the non-lazy branch never runs, so iTmp is never assigned and
            ' iDefaultDebugLevel is never touched. Any new code placed between the save and the
            ' restore runs with the debug level forced to 1.
            Dim iTmp As Integer

            ' This collects absolute ParameterIDs. Duplicates are allowed while adding and are
            ' removed before the list is stored.
            Dim lBaseFwIDsToCalculate As New List(Of Integer)

            ' Every ParameterID in this method is this start address plus an offset; csaGain, for
            ' example, is 7100 + 58 = 7158. The offsets are identifiers, not positions: the four
            ' Applicable flags at 151 to 154 sit in the same 32-bit word as offsets 1 to 4, and
            ' padding 78 comes before billOfMaterialRevision 77. The hard-coded IDs near the end
            ' repeat 7100 + offset by hand.
            Dim iFactoryImageStartAddress As Integer = 7100
            ' oDeviceVersion is assigned once, to 1.3.0. That one Version object then serves as
            ' the key for the image size, the flat table, the nested table and the base-FW
            ' calculation list. All four per-version entries made by this method therefore agree
            ' on their version, as long as nothing reassigns this variable partway through.
            Dim oDeviceVersion As Version
            ' oParameterSetDef is reused for every top-level entry, and each block begins by
            ' assigning New. A property that a block does not set, such as
            ' EnableComboboxValueEnter outside the two trim selectors, therefore starts from the
            ' type's default and never inherits the previous entry's value. In the five COMPLEX
            ' blocks this variable keeps pointing at the unfinished set while its children are
            ' built. That is why the children go through oParameterDef and never through this
            ' variable.
            Dim oParameterSetDef As SParameterDefinition
            ' oParameterDef is used only for the BITELEMENT children of the COMPLEX sets. Each
            ' child is created with New, filled, and then added to its parent's own SortedList
            ' under a key equal to its PCOrder. No child is ever added directly to the top-level
            ' table oParameterSetDefinitions.
            Dim oParameterDef As SParameterDefinition

            ' All four per-version dictionaries are keyed by this Version. Version compares by
            ' value, so a later lookup with New Version(1, 3, 0) finds these entries.
            oDeviceVersion = New System.Version(1, 3, 0)

            ' Only the first size registered for this version is kept. A repeat call, lazy or not,
            ' leaves an existing size in place.
            If Not dictFactoryImageSizes.ContainsKey(oDeviceVersion) Then
                ' The registered size is the constant C_FACTORY_IMAGE_SIZE, not a sum over the
                ' table built below. Editing a Bitcount in this method therefore does not change
                ' the size stored here. A lazy call registers the size while building no table at
                ' all, so a caller can learn the 1.3.0 image size without paying for the full
                ' structure.
                dictFactoryImageSizes.Add(oDeviceVersion, C_FACTORY_IMAGE_SIZE)
            End If

            ' In lazy mode nothing below runs, so the structure, flat table and calculation list
            ' for 1.3.0 stay as they were, which may mean absent.
            If Not lazyLoad Then

                ' This holds the top-level entries keyed by iInstance. SortedList enumerates in
                ' key order, so the key sets the sequence, not the order of the Add calls, and an
                ' Add with a key already present throws ArgumentException. Summing the Bitcounts
                ' of all entries in key order gives 126 bytes for this version.
                Dim oParameterSetDefinitions As SortedList(Of Integer, SParameterDefinition) = New SortedList(Of Integer, SParameterDefinition)
                '******** begin base signals and parameters ********

                iInstance = 0

                ' This is a COMPLEX entry: its 32-bit word is described by the BITELEMENT children
                ' collected in oProductVariantByteBitPos0_31. The set's own width, ACL and other
                ' fields are assigned after the children, where the list is attached.
                oParameterSetDef = New SParameterDefinition
                ' The set takes offset 0, which gives ID 7100. Its children use 7101 to 7104 for
                ' the four fields and 7251 to 7254 for the four Applicable flags. Each flag's ID
                ' is therefore its field's ID plus 150; for example, productTypeApplicable is 7102
                ' + 150 = 7252. No other entry in this method reuses any of these eight child IDs
                ' or the set's own 7100.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 0
                oParameterSetDef.Description = "app_firmware_identity"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                ' Being COMPLEX, this entry carries its content in the child list attached further
                ' down and not in a single value of its own. The combobox loop near the end walks
                ' top-level entries only, so it never visits anything inside this set. The
                ' calculation list names none of the IDs 7100 to 7104 or 7251 to 7254.
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' Child keys 1 to 8 equal the children's PCOrder and lie between the parent key 0
                ' and the next top-level key 10. The other COMPLEX sets follow the same scheme
                ' (51-52, 123-124, 128-136, 181-190), and a new child should keep its key inside
                ' its parent's gap.
                Dim oProductVariantByteBitPos0_31 As SortedList(Of Integer, SParameterDefinition) = New SortedList(Of Integer, SParameterDefinition)

                ' Each child below follows the same sequence: New, set every field, then Add to
                ' oProductVariantByteBitPos0_31 under a key equal to its PCOrder. The keys 1 to 8
                ' rise in the same order as the Bitoffsets 0, 4, 16, 24, 28, 29, 30 and 31. In
                ' every COMPLEX set in this method, ascending child key likewise means ascending
                ' Bitoffset.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 1
                oParameterDef.Description = "productVariant"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                ' Every BITELEMENT child in this method has ParameterList Nothing, and only the
                ' five COMPLEX top-level entries get a list. Nesting therefore never goes deeper
                ' than one level: a top-level COMPLEX word and the bit fields inside it.
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' This field is 4 bits at offset 0, so it holds values 0 to 15.
                oParameterDef.Bitcount = 4
                oParameterDef.Bitoffset = 0
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                ' Every entry in this method is READ_WRITE except the eight productionInfo words,
                ' which are READ. The identity fields, the padding entries and all calibration
                ' values therefore carry the same access level as any ordinary parameter.
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                ' CustomerVisibility is NO_ACCESS on every entry in this method, top-level and
                ' child alike, with no exception. The table built here therefore marks no part of
                ' the 1.3.0 factory image as customer-visible. A new field meant to be visible
                ' would be the first one to use a different value.
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' No conversion delegates are attached to any child of the identity set. Among all
                ' BITELEMENT children in this method, only the two full-range bits under key 122
                ' carry ScaleToFWFunction and ScaleToPCFunction. Every other child leaves both
                ' delegates Nothing.
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Product Variant"
                ' TextGerman repeats TextEnglish here and on every entry in this method, and each
                ' HelpTextGerman that is set equals its HelpTextEnglish. This table holds no
                ' separate German wording, so a translated label or help text would have to be
                ' added entry by entry.
                oParameterDef.TextGerman = "Product Variant"
                oParameterDef.HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later."
                oParameterDef.HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later."
                ' GroupNameEnglish and GroupNameGerman are empty strings on every entry in this
                ' method, so this table defines no grouping of its own. Entries are distinguished
                ' only by key, PCOrder, texts and IDs.
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                ' PCOrder 1 is the same number as the key 1 used in the Add below. Every child of
                ' this set, and of the other COMPLEX sets, uses its key as its PCOrder. A
                ' maintainer who changes one of the two must change the other, or the child's
                ' place in the tool and its place in the list will no longer agree.
                oParameterDef.PCOrder = 1
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                ' Each member is cast to [Enum], so that members of different enum types can share
                ' the List(Of [Enum]) type that every entry uses. Here the list holds a single
                ' member. EnableComboboxValueInput is True on this entry and the three other
                ' identity combos, and False on every other COMBOBOX entry in this method.
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(enInternalProductVariant_Standard.STANDARD, [Enum])}
                oParameterDef.EnableComboboxValueInput = True
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                ' The default 0 takes the lowest value of the 4-bit range, which also leaves bits
                ' 0 to 3 of the default identity word clear.
                oParameterDef.DefaultValue = 0

                ' Add throws ArgumentException if key 1 is already present in this child list, so
                ' child keys must be unique within their own set. A child list is a separate
                ' SortedList object, so the same number could appear as a top-level key without a
                ' clash; in this method no child key coincides with a top-level key.
                oProductVariantByteBitPos0_31.Add(1, oParameterDef)

                oParameterDef = New SParameterDefinition
                ' productType uses ID 7102 and bits 4 to 15 of the identity word. Its applicable
                ' flag, productTypeApplicable, is 7252, the ID plus 150.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 2
                oParameterDef.Description = "productType"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' This field is 12 bits, from bit 4 to bit 15, so it holds values 0 to 4095. The
                ' default 13 must fit that width.
                oParameterDef.Bitcount = 12
                oParameterDef.Bitoffset = 4
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Product Type"
                oParameterDef.TextGerman = "Product Type"
                oParameterDef.HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later."
                oParameterDef.HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later."
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.PCOrder = 2
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                ' Five members of enInternalProductType are offered. They are given as enum
                ' members, while the default set at the end of this block is a plain number.
                ' EnableComboboxValueInput True at the next line is the same setting the other
                ' identity combos use.
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(enInternalProductType.UNKNOWN, [Enum]), CType(enInternalProductType.DMS_GENERIC, [Enum]), CType(enInternalProductType.DMS_DMD500, [Enum]), CType(enInternalProductType.DMS_DMD660, [Enum]), CType(enInternalProductType.DMS_DMG90, [Enum])}
                oParameterDef.EnableComboboxValueInput = True
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 13

                ' Key 2 is the second child. Its Bitoffset 4 starts right where productVariant's
                ' four bits end.
                oProductVariantByteBitPos0_31.Add(2, oParameterDef)

                oParameterDef = New SParameterDefinition
                ' firmwareType uses ID 7103 and bits 16 to 23 of the identity word; its flag at
                ' bit 30 has ID 7253.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 3
                oParameterDef.Description = "firmwareType"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' This field is 8 bits, from bit 16 to bit 23, so it holds values 0 to 255.
                oParameterDef.Bitcount = 8
                oParameterDef.Bitoffset = 16
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Firmware Type"
                oParameterDef.TextGerman = "Firmware Type"
                oParameterDef.HelpTextEnglish = "Firmware Type"
                oParameterDef.HelpTextGerman = "Firmware Type"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.PCOrder = 3
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                ' Six members of EnumFWPlatformType are offered here, each cast to [Enum] like the
                ' other identity choices.
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(Communication.EnumFWPlatformType.UNKNOWN, [Enum]), CType(Communication.EnumFWPlatformType.OFFICE, [Enum]), CType(Communication.EnumFWPlatformType.OFFICE_MODULEKIT, [Enum]), CType(Communication.EnumFWPlatformType.HOME_CARE, [Enum]), CType(Communication.EnumFWPlatformType.HOME_MODULEKIT, [Enum]), CType(Communication.EnumFWPlatformType.HANDSET, [Enum])}
                oParameterDef.EnableComboboxValueInput = True
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 2

                ' Key 3 keeps the rising order of keys and Bitoffsets: 0, 4, 16.
                oProductVariantByteBitPos0_31.Add(3, oParameterDef)

                oParameterDef = New SParameterDefinition
                ' productLine uses ID 7104 and bits 24 to 27, the last of the four value fields
                ' before the one-bit flags that complete the word.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 4
                oParameterDef.Description = "productLine"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' This field is 4 bits, from bit 24 to bit 27, so it holds values 0 to 15.
                oParameterDef.Bitcount = 4
                oParameterDef.Bitoffset = 24
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Product Line"
                oParameterDef.TextGerman = "Product Line"
                oParameterDef.HelpTextEnglish = "Product Line"
                oParameterDef.HelpTextGerman = "Product Line"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.PCOrder = 4
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                ' Four members of EnumProductLine are offered for this 4-bit field.
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(Communication.EnumProductLine.UNKNOWN, [Enum]), CType(Communication.EnumProductLine.OFFICE, [Enum]), CType(Communication.EnumProductLine.HOME_CARE, [Enum]), CType(Communication.EnumProductLine.HANDSET, [Enum])}
                oParameterDef.EnableComboboxValueInput = True
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 1

                ' Key 4 is the last value field; the keys 5 to 8 that follow hold the one-bit
                ' flags.
                oProductVariantByteBitPos0_31.Add(4, oParameterDef)

                oParameterDef = New SParameterDefinition
                ' The first Applicable flag takes ID 7251, which is productVariant's 7101 plus
                ' 150. The four flags keep that pairing in order: 7251 with 7101, 7252 with 7102,
                ' 7253 with 7103 and 7254 with 7104.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 151
                oParameterDef.Description = "productVariantApplicable"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' The four one-bit Applicable flags fill bits 28 to 31 and complete the word. With
                ' every default at 0, none of the four fields above is marked applicable by
                ' default.
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 28
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "productVariantApplicable"
                oParameterDef.TextGerman = "productVariantApplicable"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)"
                oParameterDef.HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)"
                oParameterDef.PCOrder = 5
                ' The four flags use CHECKBOX with an empty ComboboxElements list, unlike the
                ' COMBOBOX fields they qualify. EnableComboboxValueInput is not set on them, so it
                ' keeps the type's default.
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 5 places the first flag after all four value fields, both in key order and
                ' in bit order: bit 28 follows productLine's bits 24 to 27.
                oProductVariantByteBitPos0_31.Add(5, oParameterDef)

                oParameterDef = New SParameterDefinition
                ' productTypeApplicable: ID 7252 at bit 29, paired with productType's 7102.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 152
                oParameterDef.Description = "productTypeApplicable"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 29
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "productTypeApplicable"
                oParameterDef.TextGerman = "productTypeApplicable"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks)."
                oParameterDef.HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks)."
                oParameterDef.PCOrder = 6
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 6 sits between the other flags' keys 5 and 7, matching its bit 29 between 28
                ' and 30.
                oProductVariantByteBitPos0_31.Add(6, oParameterDef)

                oParameterDef = New SParameterDefinition
                ' firmwareTypeApplicable: ID 7253 at bit 30, paired with firmwareType's 7103.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 153
                oParameterDef.Description = "firmwareTypeApplicable"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 30
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "firmwareTypeApplicable"
                oParameterDef.TextGerman = "firmwareTypeApplicable"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks)."
                oParameterDef.HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks)."
                oParameterDef.PCOrder = 7
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                oProductVariantByteBitPos0_31.Add(7, oParameterDef)

                oParameterDef = New SParameterDefinition
                ' productLineApplicable: ID 7254, paired with productLine's 7104.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 154
                oParameterDef.Description = "productLineApplicable"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                ' Bitoffset 31 is the top bit of the 32-bit word. With Bitcount 1 this flag ends
                ' exactly at the set's width, so no further child can be added to this set without
                ' widening the word. Widening the word would in turn move every later top-level
                ' entry's byte position.
                oParameterDef.Bitoffset = 31
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "productLineApplicable"
                oParameterDef.TextGerman = "productLineApplicable"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks)."
                oParameterDef.HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks)."
                oParameterDef.PCOrder = 8
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 8 is the last child. Below the next top-level key 10, only key 9 is left
                ' free for another child of this set.
                oProductVariantByteBitPos0_31.Add(8, oParameterDef)


                ' The child list is attached only after all eight children have been added. The
                ' set's remaining fields are then set, and the set is added under key 0 at the end
                ' of this block.
                oParameterSetDef.ParameterList = oProductVariantByteBitPos0_31
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' 32 = 4 + 12 + 8 + 4 + 4 × 1, so the children cover every bit exactly once. If
                ' each child sits at its Bitoffset counted from bit 0, the defaults (0, 13, 2, 1
                ' and four zero flags) give 13 × 2^4 + 2 × 2^16 + 1 × 2^24 = 0x010200D0.
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = ""
                oParameterSetDef.TextGerman = ""
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                ' PCOrder 0 puts the identity word first in the tool. The set's own texts are
                ' empty; only the children carry labels.
                oParameterSetDef.PCOrder = iInstance
                ' All five COMPLEX sets in this method use TEXTBOX as their own InputControl. The
                ' COMBOBOX and CHECKBOX controls that describe the individual fields are set on
                ' the children.
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' The set's DefaultValue is 0, while its children hold the non-zero defaults 13, 2
                ' and 1. Every COMPLEX set in this method follows this pattern: set default 0,
                ' with any non-zero defaults only on the children.
                oParameterSetDef.DefaultValue = 0
                ' Key 0 is the smallest key in the table, so in key order this 32-bit word comes
                ' first and covers bytes 0 to 3. Every later byte position in this method is
                ' counted from the end of this word.
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' The jumps in iInstance (0, 10, 11, 12, 16 and so on) are gaps in the key space
                ' only. Just the Bitcount of each entry takes room in the image, so a gap adds no
                ' bytes.
                iInstance = 10

                ' serial uses key 10, which in key order puts it right after the 4-byte identity
                ' word, at bytes 4 to 7. Its ID 7106 leaves offset 5 unused. Since offsets are
                ' identifiers only, that unused number moves nothing.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 6
                oParameterSetDef.Description = "serial"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' An unsigned 32-bit field holds 0 to 4294967295, and Min and Max are both 0 here,
                ' so no narrower range is written for the serial number.
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Serial"
                oParameterSetDef.TextGerman = "Serial"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                ' This literal spans three source lines, so the stored help text contains the line
                ' breaks and the leading spaces of the continuation lines exactly as typed. The
                ' German text that follows repeats it character for character, spaces included.
                oParameterSetDef.HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                oParameterSetDef.HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' Per the help text, a zero serial is acceptable when the firmware has another
                ' source of a unique ID, and 0 is the default written here.
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 11

                ' hardwareRevision uses key 11 and the single byte at offset 8, directly after
                ' serial. Its ID 7173 lies far from its neighbours' IDs 7106 and 7107, which again
                ' shows that IDs do not follow byte order.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 73
                oParameterSetDef.Description = "hardwareRevision"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Hardware Revision"
                oParameterSetDef.TextGerman = "Hardware Revision"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                ' The German help text is assigned before the English one here, the reverse of the
                ' other entries. The order of these property assignments has no effect, and the
                ' two multi-line literals are identical.
                oParameterSetDef.HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                oParameterSetDef.HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' The default revision is 1, inside the 0 to 255 range of the unsigned 8-bit
                ' field.
                oParameterSetDef.DefaultValue = 1
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 12

                ' productionInfo is split into eight 32-bit entries covering bytes 0 to 31 of that
                ' block. Their keys (12 to 40) and ParameterIDs (7107 to 7135) both step by 4, one
                ' step per four bytes. All eight are READ rather than READ_WRITE.
                oParameterSetDef = New SParameterDefinition
                ' productionInfo_0-3 uses ID 7107. In key order it takes bytes 9 to 12, directly
                ' after hardwareRevision's byte 8, so the block starts at an odd offset.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 7
                oParameterSetDef.Description = "productionInfo_0-3"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                ' READ on this word and the seven that follow is the only place in this method
                ' where ACL differs from READ_WRITE.
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_0-3"
                oParameterSetDef.TextGerman = "ProductionInfo_0-3"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' The default 0 leaves these production bytes empty until a value is written into
                ' the image.
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 16

                ' productionInfo_4-7 uses key 16, ID 7111 and bytes 13 to 16. All eight
                ' productionInfo words share the same help text; only the range in Description and
                ' TextEnglish tells them apart.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 11
                oParameterSetDef.Description = "productionInfo_4-7"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_4-7"
                oParameterSetDef.TextGerman = "ProductionInfo_4-7"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 20

                ' productionInfo_8-11 uses key 20, ID 7115 and bytes 17 to 20.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 15
                oParameterSetDef.Description = "productionInfo_8-11"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_8-11"
                oParameterSetDef.TextGerman = "ProductionInfo_8-11"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 24

                ' productionInfo_12-15 uses key 24, ID 7119 and bytes 21 to 24.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 19
                oParameterSetDef.Description = "productionInfo_12-15"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_12-15"
                oParameterSetDef.TextGerman = "ProductionInfo_12-15"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 28

                ' productionInfo_16-19 uses key 28, ID 7123 and bytes 25 to 28. Its help texts are
                ' assigned before the group names, which has no effect on the result.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 23
                oParameterSetDef.Description = "productionInfo_16-19"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_16-19"
                oParameterSetDef.TextGerman = "ProductionInfo_16-19"
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 32

                ' productionInfo_20-23 uses key 32, ID 7127 and bytes 29 to 32.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 27
                oParameterSetDef.Description = "productionInfo_20-23"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_20-23"
                oParameterSetDef.TextGerman = "ProductionInfo_20-23"
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 36

                ' productionInfo_24-27 uses key 36, ID 7131 and bytes 33 to 36.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 31
                oParameterSetDef.Description = "productionInfo_24-27"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_24-27"
                oParameterSetDef.TextGerman = "ProductionInfo_24-27"
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 40

                ' productionInfo_28-31 is the last of the eight, with key 40, ID 7135 and bytes 37
                ' to 40. Eight words of four bytes give the 32 production bytes that the
                ' descriptions number 0 to 31.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 35
                oParameterSetDef.Description = "productionInfo_28-31"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 32
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "ProductionInfo_28-31"
                oParameterSetDef.TextGerman = "ProductionInfo_28-31"
                oParameterSetDef.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Key 41 follows key 40 directly. Key order alone places this padding between the
                ' last productionInfo word and billOfMaterialRevision; its ID plays no part in
                ' where it lands.
                iInstance = 41

                ' Summing Bitcounts in key order, productionInfo ends at byte 40. This filler byte
                ' sits at byte 41 and puts billOfMaterialRevision, a 16-bit field, at the even
                ' offset 42. It takes space like any real field, so dropping it would move every
                ' later field by one byte.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 78
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' Every padding entry in this method is 8 bits wide except the one at key 165,
                ' which is 16.
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                ' Padding entries are READ_WRITE and TEXTBOX like ordinary fields. They carry the
                ' label Unused/Padding and no help text, and nothing else in this method marks
                ' them apart from real fields.
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Key 44 skips 42 and 43. Skipped keys cost no bytes, so billOfMaterialRevision
                ' still starts right after the padding byte at 41.
                iInstance = 44

                ' billOfMaterialRevision uses key 44, ID 7177 and bytes 42 to 43. The unsigned
                ' 16-bit field holds 0 to 65535, and the default is 0.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 77
                oParameterSetDef.Description = "billOfMaterialRevision"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Bill Of Material Rev"
                oParameterSetDef.TextGerman = "Bill Of Material Rev"
                oParameterSetDef.HelpTextEnglish = "Bill Of Material (BOM) Number of Product"
                oParameterSetDef.HelpTextGerman = "Bill Of Material (BOM) Number of Product"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)


                ' Keys 45 to 49 stay free. In key order this 16-bit word takes bytes 44 to 45,
                ' directly after billOfMaterialRevision.
                iInstance = 50

                ' This is a COMPLEX 16-bit word made of the timeout and its override flag, with
                ' child keys 51 and 52 under parent key 50.
                oParameterSetDef = New SParameterDefinition
                ' The set's ID 7174 is followed by its children's IDs 7175 for the timeout and
                ' 7176 for the override flag. All three sit between hardwareRevision's 7173 and
                ' billOfMaterialRevision's 7177.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 74
                oParameterSetDef.Description = "flashWriteAutoFlushTimeout"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.COMPLEX

                Dim oFlashWriteAutoFlushTimeoutByteBitPos0_15 As SortedList(Of Integer, SParameterDefinition) = New SortedList(Of Integer, SParameterDefinition)

                ' **********************************************************************************************************************************
                ' Write Back Buffering Control (AKA Auto Flush Timeout)
                ' **********************************************************************************************************************************
                oParameterDef = New SParameterDefinition
                ' The timeout child uses key 51 and bits 0 to 14 of the word. Min and Max are both
                ' 0, so only the 15-bit width limits it.
                oParameterDef.ParameterID = iFactoryImageStartAddress + 75
                oParameterDef.Description = "AutoFlushTimeout"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' At 15 bits the timeout can hold at most 32767 ms, whatever maximum the firmware
                ' applies.
                oParameterDef.Bitcount = 15
                oParameterDef.Bitoffset = 0
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "AutoFlushTimeout"
                oParameterDef.TextGerman = "AutoFlushTimeout"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
                oParameterDef.HelpTextGerman = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
                oParameterDef.PCOrder = 51
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                ' The unit ms is set on the child that holds the number, not on the set, which
                ' keeps an empty unit.
                oParameterDef.Unit = "ms"
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 51 lies between the parent key 50 and the next top-level key 90, and it
                ' exists only inside this set's own list.
                oFlashWriteAutoFlushTimeoutByteBitPos0_15.Add(51, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 76
                oParameterDef.Description = "AutoFlushTimeout Override"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' Bit 15 completes the 16-bit word. Per the help texts, the timeout in bits 0 to
                ' 14 takes effect only when this bit is set, and a timeout of 0 turns write-back
                ' buffering off.
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 15
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "AutoFlushTimeout Override"
                oParameterDef.TextGerman = "AutoFlushTimeout Override"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect."
                oParameterDef.HelpTextGerman = "A boolean flag that must be set in order for the override to take effect."
                oParameterDef.PCOrder = 52
                ' The override flag is a CHECKBOX while the timeout is a TEXTBOX. The same split,
                ' CHECKBOX for single bits and TEXTBOX for numbers, appears in most COMPLEX sets
                ' here.
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 52 is the last child of this set; its bit 15 is the top bit of the 16-bit
                ' word.
                oFlashWriteAutoFlushTimeoutByteBitPos0_15.Add(52, oParameterDef)


                oParameterSetDef.ParameterList = oFlashWriteAutoFlushTimeoutByteBitPos0_15
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' 16 = 15 + 1, so both children fill the word. If the children sit at their
                ' Bitoffset from bit 0, the override set with 500 ms gives 0x8000 + 0x1F4 =
                ' 0x81F4.
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = ""
                oParameterSetDef.TextGerman = ""
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                ' PCOrder is written as the literal 50 here rather than as iInstance. The two are
                ' equal now, but changing iInstance above would not move this PCOrder with it.
                oParameterSetDef.PCOrder = 50
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                ' The set is added under key 50 only after its child list and all its own fields
                ' have been filled.
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' The jump from 50 to 90 leaves top-level keys 51 to 89 free. The numbers 51 and
                ' 52 are used only inside the flash set's own list.
                iInstance = 90

                ' csaGain uses key 90, ID 7158 and the single byte at offset 46 in key order,
                ' right after the 16-bit flash word.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 58
                oParameterSetDef.Description = "csaGain"

                ' Unlike most entries here, csaGain is an FW_PARAMETER with conversion delegates.
                ' Its ID 7158 is in the base-FW calculation list together with each factor
                ' denominator. The accepted range is 10 to 20, with default 20.
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 10
                oParameterSetDef.Max = 20
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Csa Gain"
                oParameterSetDef.TextGerman = "Csa Gain"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Gain for current sense amplifier"
                oParameterSetDef.HelpTextGerman = "Gain for current sense amplifier"
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.COMBOBOX
                oParameterSetDef.EnableComboboxValueInput = False
                ' Two EnumCSAGainValues members are listed. EnableComboboxValueInput is False for
                ' this entry, unlike the identity combos. The default 20 set at the end of this
                ' block equals the Max.
                oParameterSetDef.ComboboxElements = New List(Of [Enum]) From {CType(EnumCSAGainValues.Gain_10, [Enum]), CType(EnumCSAGainValues.Gain_20, [Enum])}
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 20
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 91

                ' This filler byte sits at offset 47 in the key-order sum and puts initialOffset,
                ' a 16-bit field, at 48.
                oParameterSetDef = New SParameterDefinition
                ' This padding, key 91, between csaGain at key 90 and initialOffset at key 92,
                ' uses ID 7159, one above csaGain's 7158.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 59
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 92

                ' initialOffset uses key 92, ID 7160 and bytes 48 to 49.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 60
                oParameterSetDef.Description = "initialOffset"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                ' SIGNED gives a 16-bit range of -32768 to 32767. The limits written below, 0 to
                ' 100, use only the non-negative part of it, and the default 40 lies inside them.
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' Scaling and Multiplier are both 0 here, yet the conversion delegates are still
                ' attached. The same holds for several other entries in this method, so attaching
                ' them does not depend on a non-zero Scaling.
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Initial Offset"
                oParameterSetDef.TextGerman = "Initial Offset"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Initial offset value of current sense amplifier."
                oParameterSetDef.HelpTextGerman = "Initial offset value of current sense amplifier."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = "%"
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 40
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 93

                ' shuntValueCalibration uses key 93, ID 7161 and bytes 50 to 51. Of all IDs in the
                ' calculation list, 7161 appears in the most groups.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 61
                oParameterSetDef.Description = "shuntValueCalibration"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 20
                ' If Scaling is a power-of-two exponent, which the factAdaptiveTimeout limit below
                ' bears out, the default 3.5 mΩ is stored as 3.5 × 2^12 = 14336. Its ID 7161 is in
                ' every denominator group of the calculation list.
                oParameterSetDef.Scaling = -12
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Shunt Value Calibration"
                oParameterSetDef.TextGerman = "Shunt Value Calibration"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
                oParameterSetDef.HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = "mΩ"
                oParameterSetDef.NumericPrecision = 5
                ' 3.5D is a Decimal literal. 3.5 is also exact in binary, so the default carries
                ' no rounding whichever numeric type it is held in.
                oParameterSetDef.DefaultValue = 3.5D
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 94

                ' Numerator and denominator form one factor. Per the denominator's help text the
                ' divisor is 2^denominator, so the defaults give 292 / 2^13 = 292 / 8192 ≈ 0.0356.
                ' The numerator carries FW_PARAMETER and conversion delegates; the denominator
                ' (7163) is the one listed for base-FW calculation.
                oParameterSetDef = New SParameterDefinition
                ' factorIDc_numerator uses key 94, ID 7162 and bytes 52 to 53, directly after the
                ' shunt value.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 62
                oParameterSetDef.Description = "factorIDc_numerator"

                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' The numerator carries conversion delegates while its denominator below carries
                ' none. All four factor pairs in this method share that split.
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "FactorIDc Numerator"
                oParameterSetDef.TextGerman = "FactorIDc Numerator"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current."
                oParameterSetDef.HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' 292 fits in the unsigned 16-bit range of 0 to 65535. Min and Max are both 0, so
                ' no narrower limit is written.
                oParameterSetDef.DefaultValue = 292
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 95

                ' factorIDc_denominator uses key 95 and the byte at offset 54.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 63
                oParameterSetDef.Description = "factorIDc_denominator"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' This 8-bit value is an exponent, so raising it by one halves the factor: 13 to
                ' 14 turns 292/8192 into 292/16384.
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' As an exponent, this value is given no conversion delegates; the same is true of
                ' the other three denominators.
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "FactorIDc Denominator"
                oParameterSetDef.TextGerman = "FactorIDc Denominator"
                oParameterSetDef.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' Default exponent 13. An 8-bit field could hold exponents up to 255, and Min and
                ' Max are both 0, so no narrower limit is written.
                oParameterSetDef.DefaultValue = 13
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 96

                ' This filler byte sits at offset 55; factor_numerator (16-bit) then starts at 56.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 64
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 97

                ' With the 2^denominator rule from the help text, the defaults give 285 / 2^3 =
                ' 285 / 8 = 35.625. The denominator's ID 7166 is in the calculation list.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 65
                oParameterSetDef.Description = "factor_numerator"
                ' Each of the four numerators is FW_PARAMETER while its denominator is PARAMETER.
                ' csaGain and the full-range set, together with its two bits, are the only other
                ' FW_PARAMETER entries in this method.
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Factor Numerator"
                oParameterSetDef.TextGerman = "Factor Numerator"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
                oParameterSetDef.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 285
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 98

                oParameterSetDef = New SParameterDefinition
                ' factor_denominator uses key 98, ID 7166 and the byte at offset 58, after its
                ' numerator's bytes 56 to 57.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 66
                oParameterSetDef.Description = "factor_denominator"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Factor Denominator"
                oParameterSetDef.TextGerman = "Factor Denominator"
                oParameterSetDef.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 3
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 99

                ' This filler byte sits at offset 59; factor1_numerator (16-bit) then starts at
                ' 60.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 67
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 100

                ' With the 2^denominator rule, the defaults give 4464 / 2^6 = 4464 / 64 = 69.75.
                ' The denominator's ID 7169 is in the calculation list.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 68
                oParameterSetDef.Description = "factor1_numerator"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Factor1 Numerator"
                oParameterSetDef.TextGerman = "Factor1 Numerator"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
                oParameterSetDef.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 4464
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 101

                oParameterSetDef = New SParameterDefinition
                ' factor1_denominator uses key 101, ID 7169 and the byte at offset 62.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 69
                oParameterSetDef.Description = "factor1_denominator"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Factor1 Denominator"
                oParameterSetDef.TextGerman = "Factor1 Denominator"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 6
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 102

                ' This filler byte sits at offset 63; factor2_numerator (16-bit) then starts at
                ' 64.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 70
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 103

                ' With the 2^denominator rule, the defaults give 1578 / 2^5 = 1578 / 32 = 49.3125.
                ' The denominator's ID 7172 is in the calculation list.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 71
                oParameterSetDef.Description = "factor2_numerator"

                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Factor2 Numerator"
                oParameterSetDef.TextGerman = "Factor2 Numerator"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
                oParameterSetDef.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 1578
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 104

                oParameterSetDef = New SParameterDefinition
                ' factor2_denominator uses key 104, ID 7172 and the byte at offset 66. It is the
                ' last of the four denominators named in the calculation list.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 72
                oParameterSetDef.Description = "factor2_denominator"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Factor2 Denominator"
                oParameterSetDef.TextGerman = "Factor2 Denominator"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 5
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 105

                ' This filler byte sits at offset 67. The six 8-bit fields after it run to byte
                ' 73, so drain_source_mon_settings (16-bit) starts at the even offset 74.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 90
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Keys jump from 105 to 110. The skip costs no bytes, so numberOfPolePairs takes
                ' offset 68, right after the padding at 67.
                iInstance = 110

                oParameterSetDef = New SParameterDefinition
                ' numberOfPolePairs uses ID 7191, one below the charge trim selector's 7192, which
                ' is matched by value further down.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 91
                oParameterSetDef.Description = "numberOfPolePairs"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                ' Min 1 keeps 0 out of the accepted range; 255 is the 8-bit maximum.
                oParameterSetDef.Min = 1
                oParameterSetDef.Max = 255
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Number Of Pole Pairs"
                oParameterSetDef.TextGerman = "Number Of Pole Pairs"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Number of pole pairs of rotor of the motor."
                oParameterSetDef.HelpTextGerman = "Number of pole pairs of rotor of the motor."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 2
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Key 120 starts the bridge-driver group: the two trim selectors at 120 and 121,
                ' the shared full-range byte at 122, then dead time at 125 and charge-pump time at
                ' 126.
                iInstance = 120

                ' The charge trim selector uses key 120 and the byte at offset 69. Its ID 7192 is
                ' the exact value that the combobox loop and the calculation list look for.
                ' Changing offset 92 here without changing those literals would cut this entry off
                ' from both.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 92
                oParameterSetDef.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                ' Max 59 applies to an 8-bit field. This entry's ID is 7192, the one the loop
                ' after the table matches to fill its choices.
                oParameterSetDef.Max = 59
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' The conversion delegates are attached although Scaling and Multiplier are both 0
                ' for this selector.
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Bridge Driver Charge Current"
                oParameterSetDef.TextGerman = "Bridge Driver Charge Current"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                oParameterSetDef.HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.COMBOBOX
                oParameterSetDef.EnableComboboxValueInput = False
                ' EnableComboboxValueEnter and DisableComboboxShowValue are set only on the two
                ' trim selectors in this method. On every other entry they keep the type's
                ' defaults.
                oParameterSetDef.EnableComboboxValueEnter = True
                oParameterSetDef.DisableComboboxShowValue = True
                ' This turns an enum member name into a number for display. "Current_" and "mA"
                ' are removed and every remaining underscore becomes the current culture's decimal
                ' separator. A name such as Current_1_5mA would show as 1.5 in an English culture
                ' and 1,5 in a German one. Replace acts on all occurrences, so a name with two
                ' underscores left over would show two separators.
                oParameterSetDef.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
                ' This list is still empty at this point. It is filled with
                ' EnumChargeDischargeCurrent by the loop over oParameterSetDefinitions further
                ' down.
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = "mA"
                oParameterSetDef.NumericPrecision = 0
                ' The default 25 lies inside the 0 to 59 range written above.
                oParameterSetDef.DefaultValue = 25
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 121

                ' The discharge trim selector uses key 121, ID 7194 and the byte at offset 70. It
                ' mirrors the charge selector field for field except for its ID, description,
                ' texts and PCOrder.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 94
                oParameterSetDef.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector"

                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 59
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Bridge Driver Discharge Current"
                oParameterSetDef.TextGerman = "Bridge Driver Discharge Current"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
                oParameterSetDef.HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
                oParameterSetDef.PCOrder = 122
                oParameterSetDef.InputControl = EnumInputControl.COMBOBOX
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.EnableComboboxValueEnter = True
                oParameterSetDef.DisableComboboxShowValue = True
                ' This uses the same display formatting as the charge current.
                oParameterSetDef.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
                ' This list is empty here and is filled by the same loop, which matches this entry
                ' by ID 7194.
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = "mA"
                oParameterSetDef.NumericPrecision = 0
                ' The discharge selector shares the default 25 with the charge selector.
                oParameterSetDef.DefaultValue = 25
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)


                iInstance = 122

                ' The full-range bits of both trim selectors share one byte: bit 0 for charge, bit
                ' 1 for discharge, bits 2 to 7 unused. Per the selectors' help texts a cleared bit
                ' halves the selected current, so the defaults of 0 select half range. The
                ' children's IDs 7193 and 7195 sit right after the selector IDs 7192 and 7194.
                oParameterSetDef = New SParameterDefinition
                ' In key order this byte is offset 71, right after the two selectors at 69 and 70.
                ' The set's own ID 7262 lies well above the range of its children's IDs.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 162
                oParameterSetDef.Description = "bdrvIchargeDischargeFullRange"

                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' Child keys 123 and 124 sit between the parent key 122 and the next top-level key
                ' 125, the same nesting scheme the other sets use.
                Dim oIchargeDischargeFullRangeByteBitPos0_7 As New SortedList(Of Integer, SParameterDefinition)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 93
                oParameterDef.Description = "bdrvChargeCurrent_bdrvIchargeFullRange"

                ' Both children of this set are FW_PARAMETER. They are the only BITELEMENT entries
                ' in this method with that classification.
                oParameterDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 0
                oParameterDef.Min = 0
                ' Max 1 matches the single bit. Most other one-bit children here leave Max at 0;
                ' these two write the range out.
                oParameterDef.Max = 1
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' These two children are the only BITELEMENT entries in this method with
                ' conversion delegates attached.
                oParameterDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterDef.TextEnglish = "bdrvIchargeFullRange"
                oParameterDef.TextGerman = "bdrvIchargeFullRange"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                ' Both full-range bits have empty help texts. Their meaning appears only in the
                ' two selectors' help texts.
                oParameterDef.HelpTextEnglish = ""
                oParameterDef.HelpTextGerman = ""
                oParameterDef.PCOrder = 123
                ' TEXTBOX is used for this one-bit value, whereas the other single-bit flags in
                ' this method use CHECKBOX.
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 123 is the charge bit at Bitoffset 0, matching the rising-key, rising-bit
                ' order of the other sets.
                oIchargeDischargeFullRangeByteBitPos0_7.Add(123, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 95
                oParameterDef.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange"

                oParameterDef.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                ' The discharge bit sits at Bitoffset 1. Bits 2 to 7 of this byte carry no child,
                ' so they stay outside every field definition.
                oParameterDef.Bitoffset = 1
                oParameterDef.Min = 0
                oParameterDef.Max = 1
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterDef.TextEnglish = "bdrvIdischargeFullRange"
                oParameterDef.TextGerman = "bdrvIdischargeFullRange"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = ""
                oParameterDef.HelpTextGerman = ""
                oParameterDef.PCOrder = 124
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 124 is the last child. Key 125 is already taken by the next top-level entry,
                ' so this set has no free key left for a third child.
                oIchargeDischargeFullRangeByteBitPos0_7.Add(124, oParameterDef)


                ' The two-child list is attached before the set's width and remaining fields are
                ' set and the set is added under key 122.
                oParameterSetDef.ParameterList = oIchargeDischargeFullRangeByteBitPos0_7
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' The set is 8 bits wide, but only the lowest two carry children.
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = ""
                oParameterSetDef.TextGerman = ""
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = 122
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 125

                ' bdrvDeadTime uses key 125, ID 7196 and the byte at offset 72.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 96
                oParameterSetDef.Description = "bdrvDeadTime"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                ' Max 25.5 × Multiplier 10 = 255, the largest 8-bit raw value. If the conversion
                ' multiplies by Multiplier, the default 3.6 is stored as 36 ticks. At 10 ticks per
                ' µs that is 3.6 µs, and the help text takes half of it, 1.8 µs, as the effective
                ' dead time.
                oParameterSetDef.Max = 25.5D
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 10
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Dead Time"
                oParameterSetDef.TextGerman = "Dead Time"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
                oParameterSetDef.HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = "0.5µs"
                oParameterSetDef.NumericPrecision = 1
                ' 3.6D is a Decimal literal. 3.6 has no exact binary form, so as a Decimal the
                ' default keeps the exact 3.6 rather than a close approximation.
                oParameterSetDef.DefaultValue = 3.6D
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 126

                ' chargePumpStartupTimeMs uses key 126, ID 7237 and the byte at offset 73. Its Max
                ' 255 is the top of the unsigned 8-bit range.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 137
                oParameterSetDef.Description = "chargePumpStartupTimeMs"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 255
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Charge Pump ON Time"
                oParameterSetDef.TextGerman = "Charge Pump ON Time"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
                oParameterSetDef.HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = "ms"
                oParameterSetDef.NumericPrecision = 0
                ' The default on-time is 30 ms, well inside the 0 to 255 range.
                oParameterSetDef.DefaultValue = 30
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 127

                ' drain_source_mon_settings uses key 127, ID 7238 and bytes 74 to 75. Its nine
                ' children use the consecutive IDs 7239 to 7247 in the same order as their bits.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 138
                oParameterSetDef.Description = "drain_source_mon_settings"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' The nine children fill the 16-bit word exactly: bit 0, bits 1-2, 3-4, 5-6, 7-9,
                ' 10, 11, 12-13 and 14-15. Another field would not fit in this width.
                Dim oBdrvDsmonSettingsByteBitPos0_15 As New SortedList(Of Integer, SParameterDefinition)

                ' The first child uses key 128 and bit 0. It is a single override bit shown as a
                ' CHECKBOX.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 139
                oParameterDef.Description = "bdrvDsmonOverrideEnabled"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 0
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Bridge Drv Drain-Source Mon"
                oParameterDef.TextGerman = "Bridge Drv Drain-Source Mon"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring."
                oParameterDef.HelpTextGerman = "Enable override values for bridge driver drain-source monitoring."
                oParameterDef.PCOrder = 128
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                oBdrvDsmonSettingsByteBitPos0_15.Add(128, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 140
                oParameterDef.Description = "bdrvDsmonHSFilterTime"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' Two bits allow the selections 0 to 3. Min and Max are both 0, so no narrower
                ' range is written.
                oParameterDef.Bitcount = 2
                oParameterDef.Bitoffset = 1
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Drain-Source Mon High Side Filter Time"
                oParameterDef.TextGerman = "Drain-Source Mon High Side Filter Time"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection."
                oParameterDef.HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection."
                oParameterDef.PCOrder = 129
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 129 is the second child, at bits 1 to 2.
                oBdrvDsmonSettingsByteBitPos0_15.Add(129, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 141
                oParameterDef.Description = "bdrvDsmonLSFilterTime"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                ' The low-side filter time takes bits 3 to 4, directly above the high-side filter
                ' bits.
                oParameterDef.Bitoffset = 3
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Drain-Source Mon Low Side Filter Time"
                oParameterDef.TextGerman = "Drain-Source Mon Low Side Filter Time"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection."
                oParameterDef.HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection."
                oParameterDef.PCOrder = 130
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 130, bits 3 to 4.
                oBdrvDsmonSettingsByteBitPos0_15.Add(130, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 142
                oParameterDef.Description = "bdrvDsmonBlankingTime"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                ' The blanking time takes bits 5 to 6.
                oParameterDef.Bitoffset = 5
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Drain-Source Mon Blanking Time"
                oParameterDef.TextGerman = "Drain-Source Mon Blanking Time"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection."
                oParameterDef.HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection."
                oParameterDef.PCOrder = 131
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 131, bits 5 to 6.
                oBdrvDsmonSettingsByteBitPos0_15.Add(131, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 143
                oParameterDef.Description = "bdrvDsmonVThresh"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                ' These 3 bits allow threshold selections 0 to 7.
                oParameterDef.Bitcount = 3
                oParameterDef.Bitoffset = 7
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Drain-Source Mon Voltage Threshold"
                oParameterDef.TextGerman = "Drain-Source Mon Voltage Threshold"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection."
                oParameterDef.HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection."
                oParameterDef.PCOrder = 132
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 132 holds the three threshold bits 7 to 9.
                oBdrvDsmonSettingsByteBitPos0_15.Add(132, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 144
                oParameterDef.Description = "bdrvCcpOverrideEnabled"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                ' Bit 10 holds the cross-current protection override, a single bit shown as a
                ' CHECKBOX.
                oParameterDef.Bitoffset = 10
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Cross-Current Protection Override"
                oParameterDef.TextGerman = "Cross-Current Protection Override"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver cross-current protection override enable."
                oParameterDef.HelpTextGerman = "Bridge driver cross-current protection override enable."
                oParameterDef.PCOrder = 133
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                oBdrvDsmonSettingsByteBitPos0_15.Add(133, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 145
                oParameterDef.Description = "bdrvCcpDisable"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                ' Bit 11 holds the cross-current protection disable bit, next to the override bit.
                oParameterDef.Bitoffset = 11
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Disable Cross-Current Protection"
                oParameterDef.TextGerman = "Disable Cross-Current Protection"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver cross-current protection disable."
                oParameterDef.HelpTextGerman = "Bridge driver cross-current protection disable."
                oParameterDef.PCOrder = 134
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                oBdrvDsmonSettingsByteBitPos0_15.Add(134, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 146
                oParameterDef.Description = "bdrvCcpTimsel"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                ' Bits 12 to 13 hold the cross-current protection time selection, values 0 to 3.
                oParameterDef.Bitoffset = 12
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Cross-Current Prot Time"
                oParameterDef.TextGerman = "Cross-Current Prot Time"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver cross-current protection time selection."
                oParameterDef.HelpTextGerman = "Bridge driver cross-current protection time selection."
                oParameterDef.PCOrder = 135
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                oBdrvDsmonSettingsByteBitPos0_15.Add(135, oParameterDef)

                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 147
                oParameterDef.Description = "bdrvCcpTimmul"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                ' Bits 14 to 15 are the top of the 16-bit word, so this multiplier selection is
                ' the last field that fits in it.
                oParameterDef.Bitoffset = 14
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "Cross-Current Prot Time Multiplier"
                oParameterDef.TextGerman = "Cross-Current Prot Time Multiplier"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection."
                oParameterDef.HelpTextGerman = "Bridge driver cross-current protection time multiplier selection."
                oParameterDef.PCOrder = 136
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 136 is the last child. The next top-level key is 140, so keys 137 to 139
                ' remain free for this set.
                oBdrvDsmonSettingsByteBitPos0_15.Add(136, oParameterDef)


                oParameterSetDef.ParameterList = oBdrvDsmonSettingsByteBitPos0_15
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' All 16 bits are used by the children above.
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = ""
                oParameterSetDef.TextGerman = ""
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                ' PCOrder is the literal 127, equal to the key, written without iInstance, as in
                ' the other COMPLEX sets except the identity word.
                oParameterSetDef.PCOrder = 127
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Key 140 follows 127. Top-level keys 128 to 139 are unused; those numbers appear
                ' only inside the dsmon set's own list.
                iInstance = 140

                ' productionTestMode uses key 140, ID 7197 and the byte at offset 76. Max 255 is
                ' the top of the 8-bit range.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 97
                oParameterSetDef.Description = "productionTestMode"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 255
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Production Test Mode"
                oParameterSetDef.TextGerman = "Production Test Mode"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                ' Per the help text, 0 disables production test support, and the default 0 is that
                ' setting.
                oParameterSetDef.HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)"
                oParameterSetDef.HelpTextGerman = "Selects specific production test mode (0 to disable production test support)"
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 141

                ' This filler byte sits at offset 77. After sensorType (78) and invertSensor (79)
                ' it keeps speedFactorSlow, the first 16-bit field of the sensor block, at the
                ' even offset 80.
                oParameterSetDef = New SParameterDefinition
                ' This padding's ID 7188 lies between the IDs of its neighbours in the image, 7197
                ' and 7201.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 88
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Keys 142 to 149 are skipped, so the sensor block starts at key 150 with no gap
                ' in bytes.
                iInstance = 150

                ' sensorType uses key 150, ID 7201 and the byte at offset 78.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 101
                oParameterSetDef.Description = "sensorType"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 255
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Sensor Type"
                oParameterSetDef.TextGerman = "Sensor Type"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
                oParameterSetDef.HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.COMBOBOX
                ' Three EnumSensorType members are offered, and EnableComboboxValueInput False is
                ' set at the next line. The default 2 is given as a plain number.
                oParameterSetDef.ComboboxElements = New List(Of [Enum]) From {CType(EnumSensorType.NONE, [Enum]), CType(EnumSensorType.SINGLE, [Enum]), CType(EnumSensorType.DUAL, [Enum])}
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 2
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 151

                ' invertSensor uses key 151, ID 7202 and the byte at offset 79. With it, the
                ' 16-bit fields that follow start at offset 80.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 102
                oParameterSetDef.Description = "invertSensor"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                ' The value is stored in 8 bits, though the checkbox and Max 1 produce only 0 or
                ' 1.
                oParameterSetDef.Max = 1
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Invert Sensor"
                oParameterSetDef.TextGerman = "Invert Sensor"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
                oParameterSetDef.HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.CHECKBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' The default 1 is the set state of this 0-or-1 value.
                oParameterSetDef.DefaultValue = 1
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 152

                ' speedFactorSlow uses key 152, ID 7203 and bytes 80 to 81.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 103
                oParameterSetDef.Description = "speedFactorSlow"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                ' If Scaling -7 means 2^-7, the default 0.95 becomes 0.95 × 128 = 121.6. An
                ' integer field cannot hold that exactly, so the stored factor differs slightly
                ' from 0.95. Max 100 gives 12800, which fits in 16 bits.
                oParameterSetDef.Scaling = -7
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Speed Factor Slow Mode"
                oParameterSetDef.TextGerman = "Speed Factor Slow Mode"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                oParameterSetDef.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "%"
                oParameterSetDef.NumericPrecision = 3
                oParameterSetDef.DefaultValue = 0.95D
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 153

                ' speedFactorFast uses key 153, ID 7204 and bytes 82 to 83. Its texts, range and
                ' default match speedFactorSlow's.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 104
                oParameterSetDef.Description = "speedFactorFast"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Speed Factor Fast Mode"
                oParameterSetDef.TextGerman = "Speed Factor Fast Mode"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                oParameterSetDef.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "%"
                oParameterSetDef.NumericPrecision = 3
                oParameterSetDef.DefaultValue = 0.95D
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 154

                ' impulseTimeoutInTicks uses key 154, ID 7205 and bytes 84 to 85.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 105
                oParameterSetDef.Description = "impulseTimeoutInTicks"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                ' Max 1000 is far below the 16-bit top of 65535, and the default 800 lies inside
                ' it.
                oParameterSetDef.Max = 1000
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Impulse Timeout"
                oParameterSetDef.TextGerman = "Impulse Timeout"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                oParameterSetDef.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "ms"
                oParameterSetDef.NumericPrecision = 2
                oParameterSetDef.DefaultValue = 800
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 155

                ' impulseTimeoutAfterStartInTicks uses key 155, ID 7206 and bytes 86 to 87. Its
                ' Max 65535 is the full unsigned 16-bit range.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 106
                oParameterSetDef.Description = "impulseTimeoutAfterStartInTicks"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 65535
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Impulse Timeout After Start"
                oParameterSetDef.TextGerman = "Impulse Timeout After Start"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                oParameterSetDef.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "ms"
                oParameterSetDef.NumericPrecision = 2
                ' The after-start default 1200 is 1.5 times the plain impulse timeout default of
                ' 800.
                oParameterSetDef.DefaultValue = 1200
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 156

                ' directionMismatchTimeoutInTicks uses key 156, ID 7207 and bytes 88 to 89.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 107
                oParameterSetDef.Description = "directionMismatchTimeoutInTicks"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 65535
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Direction Mismatch Timeout"
                oParameterSetDef.TextGerman = "Direction Mismatch Timeout"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Direction mismatch timeout"
                oParameterSetDef.HelpTextGerman = "Direction mismatch timeout"
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "ms"
                oParameterSetDef.NumericPrecision = 2
                ' The default 3000 lies inside the 0 to 65535 range written above.
                oParameterSetDef.DefaultValue = 3000
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 157

                ' factAdaptiveTimeoutOn uses key 157, ID 7208 and the byte at offset 90.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 108
                ' Per the help text, this switch chooses between the adaptive threshold
                ' (factAdaptiveTimeout times the last hall time) and the fixed impulse timeout.
                ' The default 1 selects adaptive.
                oParameterSetDef.Description = "factAdaptiveTimeoutOn"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                ' Max 1 with a CHECKBOX makes this byte an on/off switch, though the field is 8
                ' bits wide.
                oParameterSetDef.Max = 1
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Adaptive Timeout"
                oParameterSetDef.TextGerman = "Adaptive Timeout"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
                oParameterSetDef.HelpTextGerman = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.CHECKBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 1
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 158

                ' factAdaptiveTimeout uses key 158, ID 7209 and the byte at offset 91, directly
                ' after its on/off switch.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 109
                oParameterSetDef.Description = "factAdaptiveTimeout"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                ' Max 31.87 sits just under 255 / 8 = 31.875, the largest 8-bit raw value at
                ' Scaling -3 read as 2^-3. Raising Max to 32 would need raw 256.
                oParameterSetDef.Max = 31.87D
                oParameterSetDef.Scaling = -3
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Factor Adaptive Timeout"
                oParameterSetDef.TextGerman = "Factor Adaptive Timeout"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
                oParameterSetDef.HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "ms"
                oParameterSetDef.NumericPrecision = 3
                ' At 2^-3 the default 2 is stored as 16.
                oParameterSetDef.DefaultValue = 2
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 159

                ' minSpeedFastMode uses key 159, ID 7210 and bytes 92 to 93. Its Max 255 uses only
                ' part of the 16-bit field, and it carries no conversion delegates.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 110
                oParameterSetDef.Description = "minSpeedFastMode"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 255
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Min Speed Fast Mode"
                oParameterSetDef.TextGerman = "Min Speed Fast Mode"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
                oParameterSetDef.HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "imp/s"
                oParameterSetDef.NumericPrecision = 0
                ' The default 25 imp/s lies inside the 0 to 255 range.
                oParameterSetDef.DefaultValue = 25
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 160

                ' factFromLastSpeed1Imp uses key 160, ID 7211 and bytes 94 to 95.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 111
                oParameterSetDef.Description = "factFromLastSpeed1Imp"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                ' At 2^-7 the default 10 is stored as 1280, and Max 100 as 12800.
                oParameterSetDef.Scaling = -7
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Fact From Last Speed - 1st Imp"
                oParameterSetDef.TextGerman = "Fact From Last Speed - 1st Imp"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
                oParameterSetDef.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "%"
                oParameterSetDef.NumericPrecision = 2
                oParameterSetDef.DefaultValue = 10
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 161

                ' factFromLastSpeed2Imp uses key 161, ID 7212 and bytes 96 to 97. It shares
                ' Scaling -7 and Max 100 with the first-impulse factor.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 112
                oParameterSetDef.Description = "factFromLastSpeed2Imp"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                ' At 2^-7 the default 25 is stored as 3200.
                oParameterSetDef.Scaling = -7
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Fact From Last Speed - 2nd Imp"
                oParameterSetDef.TextGerman = "Fact From Last Speed - 2nd Imp"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
                oParameterSetDef.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "%"
                oParameterSetDef.NumericPrecision = 2
                oParameterSetDef.DefaultValue = 25
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 162

                ' sleepModeSampleDelay uses key 162, ID 7213 and bytes 98 to 99.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 113
                oParameterSetDef.Description = "sleepModeSampleDelay"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Sleep Mode Sample Delay"
                oParameterSetDef.TextGerman = "Sleep Mode Sample Delay"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
                oParameterSetDef.HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "µs"
                oParameterSetDef.NumericPrecision = 0
                ' The default 2001 µs fits easily in 16 bits. Min and Max are both 0, so no
                ' narrower range is written.
                oParameterSetDef.DefaultValue = 2001
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 163

                ' impulsesPerMechanicalRevolution uses key 163, ID 7214 and the byte at offset
                ' 100, the last field of the sensor block.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 114
                oParameterSetDef.Description = "impulsesPerMechanicalRevolution"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Impulses per Mech Rev"
                oParameterSetDef.TextGerman = "Impulses per Mech Rev"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Conversion factor from impulses to motor revolutions"
                oParameterSetDef.HelpTextGerman = "Conversion factor from impulses to motor revolutions"
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "imp/rev"
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 2
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Key 164 directly follows the last sensor entry.
                iInstance = 164

                ' This filler byte sits at 101. Together with the 16-bit filler at 102-103 it
                ' brings the four calibration bytes to offset 104 and the 32-bit MON settings word
                ' after them to 108, a multiple of 4.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 115
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Key 165 holds the second, 16-bit padding. It differs from the byte padding above
                ' only in Bitcount, and that width is what adds two bytes instead of one.
                iInstance = 165

                ' This padding's ID 7186 lies well below its neighbours' IDs 7215 and 7216.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 86
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Keys 166 to 169 are unused; the four calibration bytes start at key 170.
                iInstance = 170

                ' calibrationValuesVcp.offset uses key 170, ID 7216 and the byte at offset 104.
                ' Being SIGNED, the 8-bit field spans -128 to 127.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 116
                oParameterSetDef.Description = "calibrationValuesVcp.offset"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "VCP Offset"
                oParameterSetDef.TextGerman = "VCP Offset"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                ' This literal breaks after "measurement", and its second line starts at column
                ' one. The stored text therefore holds one line break and no indentation, unlike
                ' the serial help text.
                oParameterSetDef.HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                ' The default 127 is the largest signed 8-bit value. Per the help text, it is the
                ' marker for using the device's own default calibration instead of this byte, so
                ' 127 cannot serve as an actual correction. The same holds for the gain and for
                ' both Vmon entries below.
                oParameterSetDef.DefaultValue = 127
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 171

                ' calibrationValuesVcp.gain uses key 171, ID 7217 and the byte at offset 105. It
                ' is SIGNED and defaults to 127, like the offset.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 117
                oParameterSetDef.Description = "calibrationValuesVcp.gain"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "VCP Gain"
                oParameterSetDef.TextGerman = "VCP Gain"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 127
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 172

                ' calibrationValuesVmon.offset uses key 172, ID 7218 and the byte at offset 106.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 118
                oParameterSetDef.Description = "calibrationValuesVmon.offset"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Vmon Offset"
                oParameterSetDef.TextGerman = "Vmon Offset"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 127
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 173

                ' calibrationValuesVmon.gain uses key 173, ID 7219 and the byte at offset 107, the
                ' last of the four calibration bytes.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 119
                oParameterSetDef.Description = "calibrationValuesVmon.gain"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Vmon Gain"
                oParameterSetDef.TextGerman = "Vmon Gain"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 127
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Keys 174 to 179 are unused. Key 180 holds the 32-bit MON settings word.
                iInstance = 180

                ' mcalmeasurementcore_mon_settings uses key 180, ID 7225 and bytes 108 to 111. Its
                ' ten children use IDs 7226 to 7235 in bit order.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 125
                oParameterSetDef.Description = "mcalmeasurementcore_mon_settings"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' The ten children fill the 32-bit word exactly: bits 0, 1, 2-9, 10-17, 18-19,
                ' 20-22, 23-24, 25-27, 28-29 and 30-31.
                Dim oMCalMeasurementCoreMonSettings0_1C As New SortedList(Of Integer, SParameterDefinition)

                ' calibEnable uses key 181 and bit 0. Its default 1 sets that bit.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 126
                oParameterDef.Description = "calibEnable"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 0
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "calibEnable"
                oParameterDef.TextGerman = "calibEnable"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
                oParameterDef.PCOrder = 181
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 1

                oMCalMeasurementCoreMonSettings0_1C.Add(181, oParameterDef)

                ' outputFilterSelect uses key 182 and bit 1. Its default 1 sets that bit as well.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 127
                oParameterDef.Description = "outputFilterSelect"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 1
                oParameterDef.Bitoffset = 1
                oParameterDef.Min = 0
                oParameterDef.Max = 0
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "outputFilterSelect"
                oParameterDef.TextGerman = "outputFilterSelect"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
                oParameterDef.PCOrder = 182
                oParameterDef.InputControl = EnumInputControl.CHECKBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 1

                oMCalMeasurementCoreMonSettings0_1C.Add(182, oParameterDef)

                ' lowerTriggerLevel uses key 183 and bits 2 to 9. If placed at its Bitoffset, the
                ' default 115 contributes 115 × 4 = 460 to the word.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 128
                oParameterDef.Description = "lowerTriggerLevel"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 8
                oParameterDef.Bitoffset = 2
                ' Min 24 and Max 226 narrow the 8-bit register range 0 to 255. The defaults keep
                ' the lower level (115) below the upper level (145).
                oParameterDef.Min = 24
                oParameterDef.Max = 226
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "lowerTriggerLevel"
                oParameterDef.TextGerman = "lowerTriggerLevel"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                oParameterDef.PCOrder = 183
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 115

                oMCalMeasurementCoreMonSettings0_1C.Add(183, oParameterDef)

                ' upperTriggerLevel uses key 184 and bits 10 to 17. It shares the 24 to 226
                ' limits, and the default 145 contributes 145 × 1024 = 148480.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 129
                oParameterDef.Description = "upperTriggerLevel"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 8
                oParameterDef.Bitoffset = 10
                oParameterDef.Min = 24
                oParameterDef.Max = 226
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "upperTriggerLevel"
                oParameterDef.TextGerman = "upperTriggerLevel"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                oParameterDef.PCOrder = 184
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 145

                oMCalMeasurementCoreMonSettings0_1C.Add(184, oParameterDef)

                ' filterCoefficients uses key 185 and bits 18 to 19. Max 3 is the 2-bit maximum,
                ' four members are listed, and the default 2 contributes 2 × 262144 = 524288.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 130
                oParameterDef.Description = "filterCoefficients"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                oParameterDef.Bitoffset = 18
                oParameterDef.Min = 0
                oParameterDef.Max = 3
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "filterCoefficients"
                oParameterDef.TextGerman = "filterCoefficients"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
                oParameterDef.PCOrder = 185
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(EnumFilterCoefficientsWeights.ONE_HALF, [Enum]), CType(EnumFilterCoefficientsWeights.ONE_QUARTER, [Enum]), CType(EnumFilterCoefficientsWeights.ONE_EIGHTH, [Enum]), CType(EnumFilterCoefficientsWeights.ONE_SIXTEENTH, [Enum])}
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 2

                oMCalMeasurementCoreMonSettings0_1C.Add(185, oParameterDef)

                ' lowerTriggerTime uses key 186 and bits 20 to 22. The default 0 means one sample
                ' per the help text, and it contributes nothing to the word.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 131
                oParameterDef.Description = "lowerTriggerTime"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 3
                oParameterDef.Bitoffset = 20
                oParameterDef.Min = 0
                ' Per the help text the sample count is 1 << value, so each step doubles it: 3
                ' gives 8 samples and the top of the 3-bit range, 7, gives 128.
                oParameterDef.Max = 7
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "lowerTriggerTime"
                oParameterDef.TextGerman = "lowerTriggerTime"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                oParameterDef.PCOrder = 186
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                oMCalMeasurementCoreMonSettings0_1C.Add(186, oParameterDef)

                ' lowerHysteresis uses key 187 and bits 23 to 24. Four EnumHysteresis members are
                ' listed, and the default 1 contributes 2^23 = 8388608.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 132
                oParameterDef.Description = "lowerHysteresis"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                oParameterDef.Bitoffset = 23
                oParameterDef.Min = 0
                oParameterDef.Max = 3
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "lowerHysteresis"
                oParameterDef.TextGerman = "lowerHysteresis"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
                oParameterDef.PCOrder = 187
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(EnumHysteresis.OFF, [Enum]), CType(EnumHysteresis.FOUR, [Enum]), CType(EnumHysteresis.EIGHT, [Enum]), CType(EnumHysteresis.SIXTEEN, [Enum])}
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 1

                oMCalMeasurementCoreMonSettings0_1C.Add(187, oParameterDef)

                ' upperTriggerTime uses key 188 and bits 25 to 27. It shares Max 7 and the default
                ' 0 with lowerTriggerTime.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 133
                oParameterDef.Description = "upperTriggerTime"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 3
                oParameterDef.Bitoffset = 25
                oParameterDef.Min = 0
                oParameterDef.Max = 7
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "upperTriggerTime"
                oParameterDef.TextGerman = "upperTriggerTime"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
                oParameterDef.PCOrder = 188
                oParameterDef.InputControl = EnumInputControl.TEXTBOX
                oParameterDef.ComboboxElements = New List(Of [Enum])
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                oMCalMeasurementCoreMonSettings0_1C.Add(188, oParameterDef)

                ' upperHysteresis uses key 189 and bits 28 to 29. It uses the same four choices,
                ' and its default 1 contributes 2^28 = 268435456.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 134
                oParameterDef.Description = "upperHysteresis"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                oParameterDef.Bitoffset = 28
                oParameterDef.Min = 0
                oParameterDef.Max = 3
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "upperHysteresis"
                oParameterDef.TextGerman = "upperHysteresis"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
                oParameterDef.PCOrder = 189
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(EnumHysteresis.OFF, [Enum]), CType(EnumHysteresis.FOUR, [Enum]), CType(EnumHysteresis.EIGHT, [Enum]), CType(EnumHysteresis.SIXTEEN, [Enum])}
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 1

                oMCalMeasurementCoreMonSettings0_1C.Add(189, oParameterDef)

                ' measurementMode uses key 190 and bits 30 to 31, the top of the word. Its default
                ' 0 contributes nothing.
                oParameterDef = New SParameterDefinition
                oParameterDef.ParameterID = iFactoryImageStartAddress + 135
                oParameterDef.Description = "measurementMode"
                oParameterDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterDef.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                oParameterDef.ParameterList = Nothing
                oParameterDef.SignedEn = EnumSigned.UNSIGNED
                oParameterDef.Bitcount = 2
                oParameterDef.Bitoffset = 30
                oParameterDef.Min = 0
                ' Max 2 leaves the fourth 2-bit code, 3, outside the accepted range; only the
                ' three listed modes can be chosen.
                oParameterDef.Max = 2
                oParameterDef.Scaling = 0
                oParameterDef.Multiplier = 0
                oParameterDef.ACL = EnumAccessControl.READ_WRITE
                oParameterDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterDef.ConvertFunctionToFW = Nothing
                oParameterDef.ConvertFunctionToPC = Nothing
                oParameterDef.TextEnglish = "measurementMode"
                oParameterDef.TextGerman = "measurementMode"
                oParameterDef.GroupNameEnglish = ""
                oParameterDef.GroupNameGerman = ""
                oParameterDef.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
                oParameterDef.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
                oParameterDef.PCOrder = 190
                oParameterDef.InputControl = EnumInputControl.COMBOBOX
                oParameterDef.ComboboxElements = New List(Of [Enum]) From {CType(EnumMeasurementMode.UPPER_LOWER_VOLT_LMT, [Enum]), CType(EnumMeasurementMode.LOWER_VOLT_LIMIT, [Enum]), CType(EnumMeasurementMode.UPPER_VOLT_LIMIT, [Enum])}
                oParameterDef.EnableComboboxValueInput = False
                oParameterDef.Unit = ""
                oParameterDef.NumericPrecision = 0
                oParameterDef.DefaultValue = 0

                ' Key 190 is the last child. The next top-level key is 200, which leaves keys 191
                ' to 199 free.
                oMCalMeasurementCoreMonSettings0_1C.Add(190, oParameterDef)


                ' If each child sits at its Bitoffset from bit 0, the defaults sum to 1 + 2 + 460
                ' + 148480 + 524288 + 8388608 + 268435456 = 277497295, which is 0x108A45CF.
                oParameterSetDef.ParameterList = oMCalMeasurementCoreMonSettings0_1C
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                ' &H20 is 32 bits, the sum of the children's widths. The PCOrder &HB4 below is
                ' 180, the same as the key.
                oParameterSetDef.Bitcount = &H20
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = ""
                oParameterSetDef.TextGerman = ""
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = &HB4
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' Keys 181 to 199 are unused at top level, so the voltage limits start at key 200.
                iInstance = 200

                ' upperVsLimit uses key 200, ID 7220 and bytes 112 to 113.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 120
                oParameterSetDef.Description = "upperVsLimit"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                ' If Scaling -10 means 2^-10, the default 29 V is stored as 29696, and the lower
                ' limit's default 14 V below as 14336.
                oParameterSetDef.Scaling = -10
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Upper VS Limit"
                oParameterSetDef.TextGerman = "Upper VS Limit"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
                oParameterSetDef.HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "V"
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 29
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 201

                ' lowerVsLimit uses key 201, ID 7221 and bytes 114 to 115. It shares Scaling -10
                ' and Max 100 with the upper limit.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 121
                oParameterSetDef.Description = "lowerVsLimit"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                oParameterSetDef.Scaling = -10
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "Lower VS Limit"
                oParameterSetDef.TextGerman = "Lower VS Limit"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
                oParameterSetDef.HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "V"
                oParameterSetDef.NumericPrecision = 0
                ' The default lower limit 14 V is below the upper default of 29 V.
                oParameterSetDef.DefaultValue = 14
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 202

                ' bootErrorDetectionTimeout uses key 202, ID 7222 and bytes 116 to 117. It has no
                ' conversion delegates.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 122
                oParameterSetDef.Description = "bootErrorDetectionTimeout"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 10000
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Boot Error Detection Time"
                oParameterSetDef.TextGerman = "Boot Error Detection Time"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage."
                oParameterSetDef.HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "ms"
                oParameterSetDef.NumericPrecision = 0
                ' The default 5000 ms is half the Max of 10000, and both fit in 16 bits.
                oParameterSetDef.DefaultValue = 5000
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 203

                ' lockInAmpMaxAmplitude uses key 203, ID 7223 and the byte at offset 118.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 123
                oParameterSetDef.Description = "lockInAmpMaxAmplitude"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 100
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "lockInAmpMaxAmplitude"
                oParameterSetDef.TextGerman = "lockInAmpMaxAmplitude"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
                oParameterSetDef.HelpTextGerman = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = "%"
                oParameterSetDef.NumericPrecision = 0
                ' The default 14 % lies inside the 0 to 100 range.
                oParameterSetDef.DefaultValue = 14
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 204

                oParameterSetDef = New SParameterDefinition
                ' This filler byte sits at 119, and the three 16-bit polynomial coefficients then
                ' start at 120.
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 124
                oParameterSetDef.Description = "Unused/Padding"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDef.Bitcount = 8
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = Nothing
                oParameterSetDef.ConvertFunctionToPC = Nothing
                oParameterSetDef.TextEnglish = "Unused/Padding"
                oParameterSetDef.TextGerman = "Unused/Padding"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 0
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 205

                ' lockInAmpQuadraticCoefficient uses key 205, ID 7248 and bytes 120 to 121. It is
                ' SIGNED, so its 16-bit raw range is -32768 to 32767.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 148
                oParameterSetDef.Description = "lockInAmpQuadraticCoefficient"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                ' -0.0015D is a Decimal literal. This entry and the linear coefficient are the
                ' only ones in this method with a negative Min.
                oParameterSetDef.Min = -0.0015D
                oParameterSetDef.Max = 0.0015D
                ' At 2^-15 the limit 0.0015 is about 0.0015 × 32768 ≈ 49 raw, far inside the
                ' signed 16-bit range. Per the help text, 0 reduces the polynomial to a linear
                ' one.
                oParameterSetDef.Scaling = -15
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "lockInAmpQuadraticCoefficient"
                oParameterSetDef.TextGerman = "lockInAmpQuadraticCoefficient"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated."
                oParameterSetDef.HelpTextGerman = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 4
                oParameterSetDef.DefaultValue = 0
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 206

                ' lockInAmpLinearCoefficient uses key 206, ID 7249 and bytes 122 to 123.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 149
                oParameterSetDef.Description = "lockInAmpLinearCoefficient"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                ' At 2^-12, Max 7 is 28672 raw; 8 would need 32768, one more than a signed 16-bit
                ' field holds. The default 1.0 is 4096 raw. Per the help texts, together with the
                ' quadratic and constant defaults of 0 it passes raw lock-in readings through
                ' unchanged.
                oParameterSetDef.Min = -7
                oParameterSetDef.Max = 7
                oParameterSetDef.Scaling = -12
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "lockInAmpLinearCoefficient"
                oParameterSetDef.TextGerman = "lockInAmpLinearCoefficient"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0."
                oParameterSetDef.HelpTextGerman = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 4
                ' The default 1 sits inside the -7 to 7 range written above.
                oParameterSetDef.DefaultValue = 1
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                iInstance = 207

                ' lockInAmpConstant uses key 207, ID 7250 and bytes 124 to 125. As the last entry
                ' in key order, it ends the image at 126 bytes.
                oParameterSetDef = New SParameterDefinition
                oParameterSetDef.ParameterID = iFactoryImageStartAddress + 150
                oParameterSetDef.Description = "lockInAmpConstant"
                oParameterSetDef.ParamClassificationEn = EnumParameterClassification.PARAMETER
                oParameterSetDef.ParameterTypeEn = EnumFWParameterType.PARAMETER
                oParameterSetDef.ParameterList = Nothing
                oParameterSetDef.SignedEn = EnumSigned.SIGNED
                oParameterSetDef.Bitcount = 16
                oParameterSetDef.Bitoffset = 0
                oParameterSetDef.Min = 0
                oParameterSetDef.Max = 0
                oParameterSetDef.Scaling = 0
                oParameterSetDef.Multiplier = 0
                oParameterSetDef.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDef.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDef.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                oParameterSetDef.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                oParameterSetDef.TextEnglish = "lockInAmpConstant"
                oParameterSetDef.TextGerman = "lockInAmpConstant"
                oParameterSetDef.GroupNameEnglish = ""
                oParameterSetDef.GroupNameGerman = ""
                oParameterSetDef.HelpTextEnglish = "Constant term for quadratic polynomial calculation."
                oParameterSetDef.HelpTextGerman = "Constant term for quadratic polynomial calculation."
                oParameterSetDef.PCOrder = iInstance
                oParameterSetDef.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDef.ComboboxElements = New List(Of [Enum])
                oParameterSetDef.EnableComboboxValueInput = False
                oParameterSetDef.Unit = ""
                oParameterSetDef.NumericPrecision = 4
                oParameterSetDef.DefaultValue = 0
                ' This Add completes the top-level table: 68 entries with keys from 0 to 207, plus
                ' 31 children inside the five COMPLEX sets.
                oParameterSetDefinitions.Add(iInstance, oParameterSetDef)

                ' This runs only after every entry has been added, because it looks the selectors
                ' up among the finished top-level entries. The For Each visits top-level entries
                ' only, so the two selectors must stay outside any COMPLEX ParameterList to be
                ' found.
                For Each oKVP In oParameterSetDefinitions
                    ' This matches the two bridge-driver trim selectors by absolute ID: 7192 is
                    ' iFactoryImageStartAddress + 92 and 7194 is + 94. The literals do not follow
                    ' iFactoryImageStartAddress, so a change of the start address or of either
                    ' offset must be repeated here by hand.
                    If (oKVP.Value.ParameterID = 7192) Or (oKVP.Value.ParameterID = 7194) Then
                        ' This appends every member of EnumChargeDischargeCurrent to the list that
                        ' was created empty for those two entries. Only the lists held by the
                        ' entries change, not oParameterSetDefinitions itself, so doing it inside
                        ' the For Each does not disturb the enumeration. AddRange appends, so any
                        ' element put into the list earlier would stay in front.
                        oKVP.Value.ComboboxElements.AddRange([Enum].GetValues(GetType(EnumChargeDischargeCurrent)).Cast(Of [Enum]).ToList)
                    End If
                Next

                ' These are absolute IDs stored in ParameterBaseFWCalculation for this version.
                ' Checked against the definitions above: 7192 and 7194 are the charge and
                ' discharge trim selectors, 7158 is csaGain and 7161 is shuntValueCalibration.
                ' 7163, 7166, 7169 and 7172 are the denominators of factorIDc, factor, factor1 and
                ' factor2. Like the loop above, they are written out by hand as 7100 + offset.
                lBaseFwIDsToCalculate.AddRange(From nr As Integer In New Integer() {7192}
                                               Where (True)
                                               Select nr)

                ' After the final AddRange the raw list holds 15 entries: 7192 and 7194 once each,
                ' four groups of three, and a closing 7161. 7158 appears four times and 7161 five
                ' times.
                lBaseFwIDsToCalculate.AddRange(From nr As Integer In New Integer() {7194}
                                               Where (True)
                                               Select nr)

                ' Each factor denominator is listed together with csaGain (7158) and
                ' shuntValueCalibration (7161). The repeats of those two IDs across the groups are
                ' removed by Distinct below.
                lBaseFwIDsToCalculate.AddRange(From nr As Integer In New Integer() {7158, 7161, 7163}
                                               Where (True)
                                               Select nr)

                ' This group pairs factor_denominator (7166) with csaGain and
                ' shuntValueCalibration.
                lBaseFwIDsToCalculate.AddRange(From nr As Integer In New Integer() {7158, 7161, 7166}
                                               Where (True)
                                               Select nr)

                ' This group pairs factor1_denominator (7169) with the same two IDs.
                lBaseFwIDsToCalculate.AddRange(From nr As Integer In New Integer() {7158, 7161, 7169}
                                               Where (True)
                                               Select nr)

                ' This group pairs factor2_denominator (7172) with the same two IDs.
                lBaseFwIDsToCalculate.AddRange(From nr As Integer In New Integer() {7158, 7161, 7172}
                                               Where (True)
                                               Select nr)

                ' 7161 is added once more on its own. It already appears in each of the four
                ' groups above, so after Distinct this call changes nothing in the stored list.
                lBaseFwIDsToCalculate.AddRange(From nr As Integer In New Integer() {7161}
                                               Where (True)
                                               Select nr)

                ' This collapses the repeated 7158 and 7161, leaving eight distinct IDs.
                lBaseFwIDsToCalculate = lBaseFwIDsToCalculate.Distinct.ToList
                ' Limits are applied to the nested table before it is flattened and before it is
                ' stored, so the flat and nested forms for 1.3.0 carry the same Min and Max. The
                ' Min and Max written above are inputs to this step, not necessarily the values
                ' that end up stored.
                oParameterSetDefinitions = SetMinMaxDataTypeLimits(oParameterSetDefinitions, True)
                ' The debug level is forced to 1 only around the flattening call and restored from
                ' iTmp right after it. Anything that reads iDefaultDebugLevel in between sees 1.
                iTmp = iDefaultDebugLevel
                ' The forced level applies only to the single call on the flattening line below.
                iDefaultDebugLevel = 1
                ' Removing before Add lets a second build for the same version replace the entry,
                ' because the standard generic dictionaries throw ArgumentException when Add meets
                ' an existing key. The nested table and the calculation list below follow the same
                ' pattern.
                If oParameterSetDefinitionsDict.ContainsKey(oDeviceVersion) Then oParameterSetDefinitionsDict.Remove(oDeviceVersion)
                ' The Remove above has already run when this argument is evaluated. An exception
                ' from GetFlatParameterStructure therefore leaves 1.3.0 with no flat entry and
                ' iDefaultDebugLevel at 1. The nested table and calculation list then still hold
                ' whatever an earlier build stored.
                oParameterSetDefinitionsDict.Add(oDeviceVersion, GetFlatParameterStructure(oParameterSetDefinitions, oDeviceVersion))
                ' Restoring from iTmp puts back the level that was in force before the call,
                ' whatever value it had.
                iDefaultDebugLevel = iTmp
                ' Me. is needed here. The local oParameterSetDefinitions declared in the non-lazy
                ' branch shadows the field of the same name, and without the qualifier these three
                ' calls would go to the local SortedList keyed by Integer instead of the
                ' per-version field.
                If Me.oParameterSetDefinitions.ContainsKey(oDeviceVersion) Then Me.oParameterSetDefinitions.Remove(oDeviceVersion)
                ' The nested form, keyed by iInstance, is stored beside the flattened form that
                ' went into oParameterSetDefinitionsDict.
                Me.oParameterSetDefinitions.Add(oDeviceVersion, oParameterSetDefinitions)
                ' The same remove-then-add step applies to the calculation list, so a rebuild
                ' replaces the earlier list and does not merge with it.
                If ParameterBaseFWCalculation.ContainsKey(oDeviceVersion) Then ParameterBaseFWCalculation.Remove(oDeviceVersion)
                ' The list stored here is the new one produced by Distinct.ToList, not the list
                ' that the AddRange calls filled.
                ParameterBaseFWCalculation.Add(oDeviceVersion, lBaseFwIDsToCalculate)

            End If

        End Sub

#End Region

    End Class
End Namespace
