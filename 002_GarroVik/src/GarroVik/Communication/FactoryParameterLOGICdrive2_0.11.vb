#Region "Imports"

Imports System.ComponentModel
Imports System.Threading
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices

Imports GarroVik.DriveConfig.error_detection

#End Region

Namespace GarroVik.Communication

    Partial Public Class FactoryParameterLOGICdrive2_0
        Implements IFactoryParameter

#Region "Constructors and Destructors"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Builds the factory parameter layout for firmware 1.4.0. It stores three per-version
        ''' results: the nested definition, its flattened form, and the list of IDs for the base
        ''' calculation. Synchronized on an instance method locks the instance, so two calls on the
        ''' same object run one after the other and never interleave their Remove and Add calls on
        ''' those tables.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Sub BuildParameterStructure140(Optional lazyLoad As Boolean = False)
            ' Define the version first
            Dim FWVersionToBuild As New Version(1, 4, 0)
            ' Every ParameterID in this method is this offset plus a small number. Further down,
            ' IDs are matched by literal value: 7192 and 7194 in the combobox loop, and 7158 to
            ' 7194 in the base calculation list. Changing the offset, or the +n of one of those
            ' fields, leaves the literal pointing at nothing or at a different field.
            Dim iIDOffset As Integer = 7100

            ' The image size for this version is registered on every call, also when lazyLoad is
            ' True. The ContainsKey check lets the method run again for the same version without
            ' adding the key a second time.
            If dictFactoryImageSizes.ContainsKey(FWVersionToBuild) = False Then
                ' Dictionary keys of type Version compare by value on Major, Minor, Build and
                ' Revision. New Version(1, 4, 0) leaves Revision at -1, so it matches the key
                ' stored by an earlier call with the same three numbers, but not a Version(1, 4,
                ' 0, 0), whose Revision is 0. The same three-part key is used for all four
                ' per-version tables in this method, so a lookup must also build its Version from
                ' three parts to find them.
                dictFactoryImageSizes.Add(FWVersionToBuild, C_FACTORY_IMAGE_SIZE)
            End If

            ' First determine the rough parameter structure
            Dim oParameterSetDefinition As SortedList(Of Integer, SParameterDefinition)
            ' Keys of the top-level SortedList only set the order of entries; gaps between keys
            ' such as 50 to 90 or 164 to 170 add no bits. SortedList.Add throws on a key that is
            ' already present, so each key can be used once. In key order the top-level Bitcounts
            ' add up to 1056 bits, which is 132 bytes. Adding, removing or resizing a field
            ' changes that total and the running byte count of every later field.
            Dim valueParameterWordIndex As Integer
            ' This variable only ever holds the header of the identity word at key 0. Every later
            ' top-level entry, complex or plain, goes through oParameterSetDefinitionCurrent
            ' instead. Like valueParameterWordIndex, it is declared outside the If but assigned
            ' only inside it, so on the lazyLoad path neither variable is read or written.
            Dim oProductVariantParameterDefinition As SParameterDefinition

            ' With lazyLoad True the whole definition is skipped, and the three per-version tables
            ' at the end keep whatever they held before. Only the image size above is registered
            ' on that path.
            If lazyLoad = False Then
                ' The list is created anew on each full build and is filled only by the Where
                ' calls after the structure is complete. The list stored for this version is
                ' removed and replaced near the end, so IDs from an earlier build never merge with
                ' new ones. The stored list therefore reflects how the checks answer during this
                ' call.
                Dim lstParameterBaseFWCalculation As New List(Of Integer)()
                ' START OF THE PARAMETER STRUCTURE DEFINITION                
                oParameterSetDefinition = New SortedList(Of Integer, SParameterDefinition)()

                ' Application Firmware Identity
                valueParameterWordIndex = 0
                ' Complex parameters are built in three steps. First a header gets ID,
                ' description, classification and type. Then the list of bit elements is filled.
                ' Only then are width, access, display properties and the child list set on the
                ' header. Every property is set before the entry goes to Add, so nothing depends
                ' on changing an entry after it has been stored.
                oProductVariantParameterDefinition = New SParameterDefinition()
                ' The header's own ID, iIDOffset + 0 = 7100, names the whole 32-bit word. The
                ' eight children carry 7101 to 7104 and 7251 to 7254 and can be reached only
                ' through ParameterList. A scan that visits top-level entries only, like the
                ' combobox loop near the end, sees 7100 and none of the children.
                With oProductVariantParameterDefinition
                    .ParameterID = iIDOffset + 0
                    .Description = "app_firmware_identity"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    ' COMPLEX marks an entry whose content is given by a child list instead of one
                    ' value, and its children are typed BITELEMENT. The five complex words in this
                    ' method, at keys 0, 50, 122, 127 and 180, all use this pair of types. All
                    ' five set their Bitcount only after their children are listed.
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                End With
                ' Keys of a bit-element list, 1 to 8 here, only order the children. Where a child
                ' sits inside the 32-bit word comes from its Bitoffset and Bitcount, not from its
                ' key.
                Dim oAppFWComplexParameter As New SortedList(Of Integer, SParameterDefinition)

                ' This counter is the child key for every complex word in the method. It is
                ' reassigned before each Add, so no value carries over from one word to the next.
                ' Only this word starts its children at 1. The later complex words give their
                ' children keys equal to their PCOrder, such as 51 and 52 or 181 to 190. Keys only
                ' need to be unique within one child list.
                Dim valueBitelementIndex As Integer = 1
                ' Each child starts from New SParameterDefinition before its With block fills it.
                ' Children that were already added therefore keep their values when this variable
                ' is refilled for the next one, whether Add keeps a reference or a copy. Every
                ' block in the method, plain or child, follows this pattern.
                Dim oBitelementDefinition As New SParameterDefinition()
                With oBitelementDefinition
                    ' productVariant takes ID 7101, one above the word it belongs to. The four
                    ' identity fields use 7101 to 7104 in the same order as their bit offsets 0,
                    ' 4, 16 and 24, so ID order and bit order agree for them.
                    .ParameterID = iIDOffset + 1
                    .Description = "productVariant"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    ' A bit element has no children of its own. Every BITELEMENT in this method
                    ' sets ParameterList to Nothing, so nesting never goes deeper than one complex
                    ' word and its bit elements.
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' The four identity fields take 4 + 12 + 8 + 4 bits at offsets 0, 4, 16 and
                    ' 24. The four Applicable flags take bits 28 to 31. Together they fill the
                    ' 32-bit word with no gap and no overlap, and productVariant can hold 0 to 15.
                    .Bitcount = 4
                    .Bitoffset = 0
                    ' Min and Max are both 0, as on most entries that state no range. The finished
                    ' list goes through SetMinMaxDataTypeLimits with True before anything is
                    ' stored, and the stored tables hold what that call returns. The limits seen
                    ' later are therefore settled there, not by these two lines alone.
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    ' READ_WRITE lets the identity fields be written, while CustomerVisibility
                    ' stays NO_ACCESS. Every entry and child in this method uses NO_ACCESS for
                    ' CustomerVisibility; no other value of that property appears anywhere in the
                    ' build.
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' Both conversion delegates are Nothing here. Across the method,
                    ' ConvertFunctionToFW and ConvertFunctionToPC are always set as a pair: both
                    ' Nothing, or both pointing to ScaleToFWFunction and ScaleToPCFunction. To
                    ' keep that pairing, change the two together when adding or removing
                    ' conversion on a field.
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    ' The English and German texts are identical on every entry and child in this
                    ' method, help texts included. A translation therefore only has to change the
                    ' German properties and can leave the English ones as they are.
                    .TextEnglish = "Product Variant"
                    .TextGerman = "Product Variant"
                    .HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later."
                    .HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    ' PCOrder equals the SortedList key on every entry and child in this method,
                    ' here 1 for child key 1. When a field is inserted, giving it a matching key
                    ' and PCOrder keeps the two orders aligned, as they are now.
                    .PCOrder = 1
                    .InputControl = EnumInputControl.COMBOBOX
                    ' One member is listed for a 4-bit field that could hold 16 values.
                    ' EnableComboboxValueInput is True only on the four identity comboboxes; every
                    ' other combobox in the method sets it to False. The default 0 below is a
                    ' plain number, not a member of this list.
                    .ComboboxElements = New List(Of [Enum])() From {
                        enInternalProductVariant_Standard.STANDARD
                    }
                    .EnableComboboxValueInput = True
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 1 must not already be in this child list, because SortedList.Add throws
                ' ArgumentException on a duplicate key. Such an exception ends the method before
                ' any of the Remove calls near the end has run. The tables stored by an earlier
                ' build of this version then stay exactly as they were.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 2

                ' The second child starts from a fresh instance as well. Without this New, the
                ' With block below would rewrite the same object that already holds
                ' productVariant.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' productType has ID 7102. With 12 bits it is the widest of the four identity
                    ' fields, three times the width of productVariant.
                    .ParameterID = iIDOffset + 2
                    .Description = "productType"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 12 bits at offset 4 cover bits 4 to 15 and hold 0 to 4095; the default of 13
                    ' fits.
                    .Bitcount = 12
                    .Bitoffset = 4
                    ' As on productVariant, Min and Max are 0 and 0, so only the 12-bit width, 0
                    ' to 4095, limits the value until SetMinMaxDataTypeLimits runs over the list.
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
                    .HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later."
                    .HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 2
                    .InputControl = EnumInputControl.COMBOBOX
                    ' Five product types are listed for a field that could hold 4096 values. The
                    ' default 13 is written as a plain number. Whether 13 corresponds to a listed
                    ' member depends on the enum's underlying values; this list does not settle
                    ' it.
                    .ComboboxElements = New List(Of [Enum])() From {
                        enInternalProductType.UNKNOWN,
                        enInternalProductType.DMS_GENERIC,
                        enInternalProductType.DMS_DMD500,
                        enInternalProductType.DMS_DMD660,
                        enInternalProductType.DMS_DMG90
                    }
                    .EnableComboboxValueInput = True
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 13
                End With
                ' Key 2 in the child list. Keys 1 to 8 run in the same order as PCOrder and as the
                ' bit offsets 0, 4, 16, 24, 28, 29, 30 and 31, so key order and bit order agree
                ' for this word.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 3

                ' firmwareType also starts from a fresh instance, so the two children already
                ' added keep their values.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' ID 7103 belongs to firmwareType, the third identity field in key, ID and bit
                    ' order.
                    .ParameterID = iIDOffset + 3
                    .Description = "firmwareType"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 8 bits at offset 16 cover bits 16 to 23, directly below productLine at bit
                    ' 24.
                    .Bitcount = 8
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
                    .HelpTextEnglish = "Firmware Type"
                    .HelpTextGerman = "Firmware Type"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 3
                    .InputControl = EnumInputControl.COMBOBOX
                    ' Six platform types are listed for a field that can hold 0 to 255. As with
                    ' productType, the default 2 below is a plain number stored next to this list,
                    ' not one of its members.
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumFWPlatformType.UNKNOWN,
                        EnumFWPlatformType.OFFICE,
                        EnumFWPlatformType.OFFICE_MODULEKIT,
                        EnumFWPlatformType.HOME_CARE,
                        EnumFWPlatformType.HOME_MODULEKIT,
                        EnumFWPlatformType.HANDSET
                    }
                    .EnableComboboxValueInput = True
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Three of the four identity fields start nonzero: firmwareType 2, productType
                    ' 13 and productLine 1. All four Applicable flags start at 0.
                    .DefaultValue = 2
                End With
                ' Key 3 keeps firmwareType third in the child list, matching its PCOrder of 3.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)


                valueBitelementIndex = 4

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' productLine has ID 7104, the last of the consecutive identity IDs. The
                    ' Applicable flags that follow jump to 7251, so the identity word's IDs are
                    ' not one contiguous run.
                    .ParameterID = iIDOffset + 4
                    .Description = "productLine"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 4 bits at offset 24 cover bits 24 to 27 and hold 0 to 15. The field ends
                    ' directly below the first Applicable flag at bit 28.
                    .Bitcount = 4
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
                    .HelpTextEnglish = "Product Line"
                    .HelpTextGerman = "Product Line"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 4
                    .InputControl = EnumInputControl.COMBOBOX
                    ' Four product lines are listed, and the default 1 below is stored as a plain
                    ' number.
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumProductLine.UNKNOWN,
                        EnumProductLine.OFFICE,
                        EnumProductLine.HOME_CARE,
                        EnumProductLine.HANDSET
                    }
                    .EnableComboboxValueInput = True
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 1
                End With
                ' Key 4 completes the four identity fields. Keys 5 to 8 hold the four 1-bit flags.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 5

                ' First of the four Applicable flags. Each flag starts from a fresh instance like
                ' the fields above it.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' The four Applicable flags use IDs 151 to 154 instead of following on from 4.
                    .ParameterID = iIDOffset + 151
                    ' The Description names the field this flag belongs to. For all four flags,
                    ' TextEnglish and TextGerman repeat the Description unchanged.
                    .Description = "productVariantApplicable"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' One bit holds only 0 or 1, so Min and Max of 0 add no further limit here.
                    .Bitcount = 1
                    ' The flags are in the same order as the fields they mark: bit 28 for
                    ' productVariant, 29 for productType, 30 for firmwareType and 31 for
                    ' productLine.
                    .Bitoffset = 28
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "productVariantApplicable"
                    .TextGerman = "productVariantApplicable"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)"
                    .HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)"
                    .PCOrder = 5
                    ' The four Applicable flags are the only children of the identity word shown
                    ' with CHECKBOX; the four fields before them use COMBOBOX.
                    .InputControl = EnumInputControl.CHECKBOX
                    ' Checkbox and textbox entries still receive an empty list, not Nothing. Every
                    ' entry and child in this method gets a ComboboxElements list, so code that
                    ' reads it, such as the AddRange loop near the end, never finds Nothing on an
                    ' entry built here.
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The four Applicable flags are the only entries whose default is written with
                    ' CByte. Every other default in the method is a plain Integer or Double
                    ' literal.
                    .DefaultValue = CByte(0)
                End With
                ' Key 5. This flag at bit 28 sits directly above productLine, which ends at bit
                ' 27.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 6

                ' Second flag, for productType, built from a fresh instance like the one before
                ' it.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' ID 7252, the second of the four consecutive flag IDs 7251 to 7254.
                    .ParameterID = iIDOffset + 152
                    .Description = "productTypeApplicable"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 29, one above the productVariant flag, matching productType's place as
                    ' the second identity field.
                    .Bitoffset = 29
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "productTypeApplicable"
                    .TextGerman = "productTypeApplicable"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks)."
                    .HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks)."
                    .PCOrder = 6
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = CByte(0)
                End With
                ' Key 6 places the productType flag sixth in the child list.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 7

                ' Third flag, for firmwareType.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' ID 7253.
                    .ParameterID = iIDOffset + 153
                    .Description = "firmwareTypeApplicable"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 30, one below the top bit of the word.
                    .Bitoffset = 30
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "firmwareTypeApplicable"
                    .TextGerman = "firmwareTypeApplicable"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks)."
                    .HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks)."
                    .PCOrder = 7
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = CByte(0)
                End With
                ' Key 7 places the firmwareType flag seventh in the child list.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 8

                ' Fourth and last flag, for productLine.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' ID 7254, the highest ID in the identity word.
                    .ParameterID = iIDOffset + 154
                    .Description = "productLineApplicable"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 31 is the top bit of the 32-bit word, so no further child fits in this
                    ' word without widening the parent.
                    .Bitoffset = 31
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "productLineApplicable"
                    .TextGerman = "productLineApplicable"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks)."
                    .HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks)."
                    .PCOrder = 8
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = CByte(0)
                End With
                ' Key 8 is the last child, and the child list now holds eight entries. The
                ' parent's remaining properties are set only after this Add.
                oAppFWComplexParameter.Add(valueBitelementIndex, oBitelementDefinition)

                ' The parent gets its width only after all eight children are in. Bitcount 32
                ' covers the highest child bit, 31 + 1 = 32, so a child that reaches past bit 31
                ' needs a wider parent.
                oProductVariantParameterDefinition.ParameterList = oAppFWComplexParameter
                ' The parent is unsigned, like each of its eight children.
                oProductVariantParameterDefinition.SignedEn = EnumSigned.UNSIGNED
                oProductVariantParameterDefinition.Bitcount = 32
                oProductVariantParameterDefinition.Bitoffset = 0
                oProductVariantParameterDefinition.Min = 0
                oProductVariantParameterDefinition.Max = 0
                oProductVariantParameterDefinition.Scaling = 0
                oProductVariantParameterDefinition.Multiplier = 0
                ' The header is READ_WRITE, the same as each child.
                oProductVariantParameterDefinition.ACL = EnumAccessControl.READ_WRITE
                oProductVariantParameterDefinition.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oProductVariantParameterDefinition.ConvertFunctionToFW = Nothing
                oProductVariantParameterDefinition.ConvertFunctionToPC = Nothing
                ' The header has empty texts and PCOrder 0. The visible labels live on the eight
                ' children, and the header sets no HelpTextEnglish or HelpTextGerman at all.
                oProductVariantParameterDefinition.TextEnglish = ""
                oProductVariantParameterDefinition.TextGerman = ""
                oProductVariantParameterDefinition.GroupNameEnglish = ""
                oProductVariantParameterDefinition.GroupNameGerman = ""
                oProductVariantParameterDefinition.PCOrder = 0
                ' TEXTBOX is set on the header even though its content is given by the children.
                ' Every complex header in this method, at keys 0, 50, 122, 127 and 180, uses
                ' TEXTBOX.
                oProductVariantParameterDefinition.InputControl = EnumInputControl.TEXTBOX
                oProductVariantParameterDefinition.ComboboxElements = New List(Of [Enum])()
                oProductVariantParameterDefinition.Unit = ""
                oProductVariantParameterDefinition.NumericPrecision = 0
                ' The header default is 0, although productType, firmwareType and productLine
                ' default to 13, 2 and 1. Packed by their offsets, the child defaults would give
                ' 13 × 2^4 + 2 × 2^16 + 1 × 2^24 = 208 + 131072 + 16777216 = 16908496. No such
                ' number is derived here; the header keeps 0.
                oProductVariantParameterDefinition.DefaultValue = 0
                ' The identity word has key 0, so it is always the first entry in sorted order, at
                ' running byte 0.
                oParameterSetDefinition.Add(valueParameterWordIndex, oProductVariantParameterDefinition)

                ' Used for every top-level entry after the identity word, including the headers of
                ' the later complex words. Between such a header's With block and the lines that
                ' finish it, only oBitelementDefinition may be reassigned. Pointing this variable
                ' at a new instance in between would leave the header unfinished and set width and
                ' access on the wrong object.
                Dim oParameterSetDefinitionCurrent As SParameterDefinition

                ' Serial
                valueParameterWordIndex = 10
                ' Serial is the first plain entry. Like each one after it, it gets its own New
                ' before its With block.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7106. ID 7105 is not used anywhere in this method.
                    .ParameterID = iIDOffset + 6
                    .Description = "serial"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    ' PARAMETER marks a plain value with no child list. ParameterList is set to
                    ' Nothing to match, as on every plain entry here.
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' Serial is a full 32-bit unsigned value at running byte 4. Its help text
                    ' allows 0 to mean "unused".
                    .Bitcount = 32
                    .Bitoffset = 0
                    ' No range is given, so only the 32-bit unsigned width, 0 to 4294967295,
                    ' bounds the value here.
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
                    ' The literal runs over three source lines, so its line breaks and the leading
                    ' spaces of the continuation lines become part of the help text. The German
                    ' text repeats the same literal with the same whitespace.
                    .HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                    .HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                    .PCOrder = 10
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 0 is the value the help text allows for a serial that is not
                    ' used.
                    .DefaultValue = 0
                End With
                ' Key 10 puts serial right after the identity word; keys 1 to 9 are not used at
                ' top level.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Hardware Revision
                valueParameterWordIndex = 11
                ' hardwareRevision is a single byte following the two 32-bit words.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' hardwareRevision uses ID 73 while its neighbours use 6 and 7. IDs follow no
                    ' order of their own, so find a field by its ID, not by its position.
                    .ParameterID = iIDOffset + 73
                    .Description = "hardwareRevision"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 8 bits hold revisions 0 to 255. In the running byte count this field is byte
                    ' 8, right after serial's bytes 4 to 7.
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
                    ' Here the German help text is assigned before the English one. Order inside a
                    ' With block does not matter, because nothing reads the entry until it is
                    ' added. Like the serial help, this literal spans several source lines and
                    ' keeps their breaks and indentation.
                    .HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                    .HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                    .PCOrder = 11
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default revision 1; Min and Max stay 0 and 0.
                    .DefaultValue = 1
                End With
                ' Key 11 follows serial at 10 with no gap.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 0-3
                valueParameterWordIndex = 12
                ' First of the eight productionInfo words, which together carry 32 bytes in
                ' four-byte pieces.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' The eight productionInfo blocks use IDs 7, 11, 15 and so on up to 35,
                    ' stepping by 4 like their keys 12, 16 up to 40. The IDs in between, 8 to 10,
                    ' 12 to 14 and so on, are not used in this method.
                    .ParameterID = iIDOffset + 7
                    .Description = "productionInfo_0-3"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' Eight blocks of one 32-bit word each give 8 × 4 = 32 bytes, running bytes 9
                    ' to 40. They start right after the single hardwareRevision byte.
                    .Bitcount = 32
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    ' The eight productionInfo blocks, 32 bytes labelled 0-3 to 28-31, are the
                    ' only top-level entries here with ACL READ instead of READ_WRITE.
                    .ACL = EnumAccessControl.READ
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "ProductionInfo_0-3"
                    .TextGerman = "ProductionInfo_0-3"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    ' This block and the seven after it all use the same single-line help text.
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .PCOrder = 12
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' All eight blocks default to 0.
                    .DefaultValue = 0
                End With
                ' Key 12. The next blocks use keys 16, 20, 24, 28, 32, 36 and 40. The gaps between
                ' those keys add nothing to the layout.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 4-7
                valueParameterWordIndex = 16
                ' Second block, labelled 4-7, at running bytes 13 to 16.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7111, four above the first block's 7107.
                    .ParameterID = iIDOffset + 11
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
                    ' READ, like every productionInfo block.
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
                    .PCOrder = 16
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 16, four above the first block's key.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 8-11
                valueParameterWordIndex = 20
                ' Third block, labelled 8-11, at running bytes 17 to 20.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7115.
                    .ParameterID = iIDOffset + 15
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 20.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 12-15
                valueParameterWordIndex = 24
                ' Fourth block, labelled 12-15, at running bytes 21 to 24.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7119.
                    .ParameterID = iIDOffset + 19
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 24.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 16-19
                valueParameterWordIndex = 28
                ' Fifth block, labelled 16-19, at running bytes 25 to 28.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7123.
                    .ParameterID = iIDOffset + 23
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
                    ' From this block on, the help text lines come before the GroupName lines.
                    ' Order inside the With block has no effect on the entry that is added.
                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 28
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 28.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 20-23
                valueParameterWordIndex = 32
                ' Sixth block, labelled 20-23, at running bytes 29 to 32.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7127.
                    .ParameterID = iIDOffset + 27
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 32.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 24-27
                valueParameterWordIndex = 36
                ' Seventh block, labelled 24-27, at running bytes 33 to 36.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7131.
                    .ParameterID = iIDOffset + 31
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 36.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Production info 28-31
                valueParameterWordIndex = 40
                ' Eighth and last block, labelled 28-31, at running bytes 37 to 40.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7135 ends the stride-4 run 7107, 7111 up to 7135.
                    .ParameterID = iIDOffset + 35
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 40. The next key, 41, is a pad.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 41
                ' A pad entry is built like any plain field, from a fresh instance.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' The last productionInfo block ends at running byte 40. This pad byte at 41
                    ' makes billOfMaterialRevision start at byte 42, an even count; without the
                    ' pad it would start at 41.
                    .ParameterID = iIDOffset + 78
                    ' Every pad in this method has the Description and texts Unused/Padding,
                    ' Bitcount 8, default 0, READ_WRITE and no help text. Their IDs are scattered
                    ' (78, 59, 64, 67, 70, 160, 161, 88, 115 and 124 above the offset), so a pad
                    ' is told apart by its Description, not by an ID range.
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
                    .PCOrder = 41
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 41 keeps the pad between productionInfo_28-31 at key 40 and the bill of
                ' material field at key 44.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Bill of Material Revision
                valueParameterWordIndex = 44
                ' Bill of material revision is the first 16-bit field in the layout.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7177 sits close to the flash timeout IDs 7174 to 7176, not next to the
                    ' IDs of its neighbours by key.
                    .ParameterID = iIDOffset + 77
                    .Description = "billOfMaterialRevision"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 16 bits hold 0 to 65535 and take running bytes 42 and 43.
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 0, with no range set.
                    .DefaultValue = 0
                End With
                ' Key 44; keys 42 and 43 stay unused.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Flash Write Auto Flush Timeout/Debouncer
                valueParameterWordIndex = 50
                ' This 16-bit word is split into a 15-bit timeout at bits 0 to 14 and the override
                ' flag at bit 15.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                ' Header of the flash word. Its ID 7174 and the children's 7175 and 7176 are
                ' consecutive.
                With oParameterSetDefinitionCurrent
                    .ParameterID = iIDOffset + 74
                    .Description = "flashWriteAutoFlushTimeout"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    ' The word is built in the same three steps as the identity word: header, then
                    ' child list, then width and the remaining properties.
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                End With

                ' Auto Flush Timeout Complex
                Dim oAutoFlushTimeoutComplexList As New SortedList(Of Integer, SParameterDefinition)

                ' Child keys 51 and 52 follow the parent key 50. They live in their own
                ' SortedList, so they cannot clash with the top-level keys or with a key in any
                ' other child list.
                valueBitelementIndex = 51

                ' Fresh instance for the timeout child.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 75
                    .Description = "AutoFlushTimeout"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 15 bits hold 0 to 32767 ms, about 32.8 s. Per the help text, 0 turns
                    ' write-back buffering off, and the value only counts when the override bit at
                    ' 15 is set.
                    .Bitcount = 15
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = "ms"
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 51, the first child.
                oAutoFlushTimeoutComplexList.Add(valueBitelementIndex, oBitelementDefinition)

                ' Next child key, 52.
                valueBitelementIndex = 52

                ' Fresh instance for the override flag, so the timeout just added keeps its
                ' values.
                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' ID 7176, the last of the three flash IDs.
                    .ParameterID = iIDOffset + 76
                    .Description = "AutoFlushTimeout Override"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 15 is the top bit of the 16-bit word, directly above the 15-bit timeout.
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
                    ' The override flag is a checkbox, while the timeout beside it is a textbox.
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Both children default to 0. The packed default of the whole word is
                    ' therefore 0 as well, matching the header default set below.
                    .DefaultValue = 0
                End With
                ' Key 52, the second and last child.
                oAutoFlushTimeoutComplexList.Add(valueBitelementIndex, oBitelementDefinition)

                ' Process it as a complex parameter
                oParameterSetDefinitionCurrent.ParameterList = oAutoFlushTimeoutComplexList
                ' The header is unsigned, like both of its children.
                oParameterSetDefinitionCurrent.SignedEn = EnumSigned.UNSIGNED
                ' 16 = 15 + 1, the widths of the two children. Widening the timeout needs a wider
                ' word.
                oParameterSetDefinitionCurrent.Bitcount = 16
                oParameterSetDefinitionCurrent.Bitoffset = 0
                oParameterSetDefinitionCurrent.Min = 0
                oParameterSetDefinitionCurrent.Max = 0
                oParameterSetDefinitionCurrent.Scaling = 0
                oParameterSetDefinitionCurrent.Multiplier = 0
                oParameterSetDefinitionCurrent.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDefinitionCurrent.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDefinitionCurrent.ConvertFunctionToFW = Nothing
                oParameterSetDefinitionCurrent.ConvertFunctionToPC = Nothing
                oParameterSetDefinitionCurrent.TextEnglish = ""
                oParameterSetDefinitionCurrent.TextGerman = ""
                oParameterSetDefinitionCurrent.GroupNameEnglish = ""
                oParameterSetDefinitionCurrent.GroupNameGerman = ""
                ' PCOrder 50, the same as the key, as everywhere in the method.
                oParameterSetDefinitionCurrent.PCOrder = 50
                oParameterSetDefinitionCurrent.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDefinitionCurrent.ComboboxElements = New List(Of [Enum])()
                oParameterSetDefinitionCurrent.Unit = ""
                oParameterSetDefinitionCurrent.NumericPrecision = 0
                oParameterSetDefinitionCurrent.DefaultValue = 0
                ' Key 50; the word takes running bytes 44 and 45.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' CSA GAIN
                valueParameterWordIndex = 90
                ' csaGain is the first field after the flash word.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' csaGain is classed FW_PARAMETER, like the four numerators and the full-range
                    ' word; the denominators next to the numerators are plain PARAMETER. Min 10
                    ' and Max 20 match the two listed values Gain_10 and Gain_20.
                    .ParameterID = iIDOffset + 58
                    .Description = "csaGain"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 10
                    .Max = 20
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' csaGain is the first top-level entry with conversion delegates. Its ID 7158
                    ' is one of the two IDs named in all four DoesFrameworkAvailable arrays near
                    ' the end.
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
                    ' False here, as on every combobox outside the identity word.
                    .EnableComboboxValueInput = False
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumCSAGainValues.Gain_10,
                        EnumCSAGainValues.Gain_20
                    }
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 20 equals Max.
                    .DefaultValue = 20
                End With
                ' Key 90, running byte 46. Keys 51 to 89 are unused at top level.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 91
                ' csaGain takes running byte 46. This pad at 47 moves the 16-bit initialOffset to
                ' byte 48, shuntValueCalibration to 50 and factorIDc_numerator to 52, all even.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7159 sits between csaGain's 7158 and initialOffset's 7160, so unlike most
                    ' pads this one is numbered in sequence with its neighbours.
                    .ParameterID = iIDOffset + 59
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
                    .PCOrder = 91
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 91, running byte 47.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' initialOffset
                valueParameterWordIndex = 92
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7160.
                    .ParameterID = iIDOffset + 60
                    .Description = "initialOffset"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' The field is stored as signed 16-bit, but its allowed range here is 0 to 100
                    ' percent.
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 100
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' Converted through the same pair of delegates as csaGain.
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
                    .ComboboxElements = New List(Of [Enum])()
                    ' Percent, with NumericPrecision 0.
                    .Unit = "%"
                    .NumericPrecision = 0
                    ' The default 40 lies inside the 0 to 100 range.
                    .DefaultValue = 40
                End With
                ' Key 92, running bytes 48 and 49.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Shunt Value calibration
                valueParameterWordIndex = 93
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7161 appears in every array of the base calculation list. It is also the
                    ' only ID passed to IsImpulseDetectionDriverSupportAvailable.
                    .ParameterID = iIDOffset + 61
                    .Description = "shuntValueCalibration"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 20
                    ' Scaling -12 is the first nonzero Scaling in the method. Max 20 and the
                    ' default 3.5 are given in the unit mΩ set below.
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = "mΩ"
                    ' With NumericPrecision 5 and the default 3.5, this is the first entry in the
                    ' method with a fractional default.
                    .NumericPrecision = 5
                    .DefaultValue = 3.5
                End With
                ' Key 93, running bytes 50 and 51.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factorIDc numerator
                valueParameterWordIndex = 94
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7162 is the first of four FW_PARAMETER numerators, at 7162, 7165, 7168
                    ' and 7171.
                    .ParameterID = iIDOffset + 62
                    .Description = "factorIDc_numerator"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' The numerator has 16 bits, 0 to 65535, and its denominator exponent is an
                    ' 8-bit field one key later. The same pattern of 16 bits, 8 bits and a pad
                    ' byte repeats for factor, factor1 and factor2.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default numerator 292 pairs with the exponent 13 set on the denominator.
                    .DefaultValue = 292
                End With
                ' Key 94, running bytes 52 and 53.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factorIDc denominator
                valueParameterWordIndex = 95
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7163, named in the first DoesFrameworkAvailable array.
                    .ParameterID = iIDOffset + 63
                    .Description = "factorIDc_denominator"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' Unlike its numerator, the denominator is classed PARAMETER and has no
                    ' conversion delegates.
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
                    .TextEnglish = "FactorIDc Denominator"
                    .TextGerman = "FactorIDc Denominator"
                    .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .PCOrder = 95
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The denominator is an exponent of two. The default 13 gives 2^13 = 8192, so
                    ' with numerator 292 the factor is 292 / 8192 ≈ 0.0356.
                    .DefaultValue = 13
                End With
                ' Key 95, running byte 54.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 96
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' factorIDc_denominator takes running byte 54. This pad at 55 moves
                    ' factor_numerator to byte 56.
                    .ParameterID = iIDOffset + 64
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
                    .PCOrder = 96
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 96, running byte 55.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factor numerator
                valueParameterWordIndex = 97
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7165, the second numerator.
                    .ParameterID = iIDOffset + 65
                    .Description = "factor_numerator"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 285 pairs with exponent 3.
                    .DefaultValue = 285
                End With
                ' Key 97, running bytes 56 and 57.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factor denominator
                valueParameterWordIndex = 98
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7166, named in the second DoesFrameworkAvailable array.
                    .ParameterID = iIDOffset + 66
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Exponent 3 gives a divisor of 2^3 = 8, so with numerator 285 the factor is
                    ' 285 / 8 = 35.625.
                    .DefaultValue = 3
                End With
                ' Key 98, running byte 58.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 99
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' factor_denominator takes running byte 58. This pad at 59 moves
                    ' factor1_numerator to byte 60.
                    .ParameterID = iIDOffset + 67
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 99, running byte 59.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factor1 numerator
                valueParameterWordIndex = 100
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7168, the third numerator.
                    .ParameterID = iIDOffset + 68
                    .Description = "factor1_numerator"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 4464 fits in 16 bits, which reach 65535.
                    .DefaultValue = 4464
                End With
                ' Key 100, running bytes 60 and 61.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factor1 denominator
                valueParameterWordIndex = 101
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7169, named in the third DoesFrameworkAvailable array.
                    .ParameterID = iIDOffset + 69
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Exponent 6 gives a divisor of 2^6 = 64, so with numerator 4464 the factor is
                    ' 4464 / 64 = 69.75.
                    .DefaultValue = 6
                End With
                ' Key 101, running byte 62.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 102
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' factor1_denominator takes running byte 62. This pad at 63 moves
                    ' factor2_numerator to byte 64.
                    .ParameterID = iIDOffset + 70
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 102, running byte 63.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factor2 numerator
                valueParameterWordIndex = 103
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7171, the fourth numerator.
                    .ParameterID = iIDOffset + 71
                    .Description = "factor2_numerator"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default numerator 1578.
                    .DefaultValue = 1578
                End With
                ' Key 103, running bytes 64 and 65.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factor2 denominator
                valueParameterWordIndex = 104
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7172, named in the fourth DoesFrameworkAvailable array.
                    .ParameterID = iIDOffset + 72
                    .Description = "factor2_denominator"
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
                    .TextEnglish = "Factor2 Denominator"
                    .TextGerman = "Factor2 Denominator"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                    .PCOrder = 104
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Exponent 5 gives a divisor of 2^5 = 32, so with numerator 1578 the factor is
                    ' 1578 / 32 = 49.3125.
                    .DefaultValue = 5
                End With
                ' Key 104, running byte 66.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 105
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' factor2_denominator takes running byte 66. This pad at 67 moves
                    ' currentSampleShift to 68. Its ID of 160 does not follow the run of
                    ' neighbouring pad IDs.
                    .ParameterID = iIDOffset + 160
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
                    .PCOrder = 105
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 105, running byte 67.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' current Sample Shift
                valueParameterWordIndex = 106
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7259. The run 7259 to 7262 covers this field, the pads at keys 105 and
                    ' 107, and the full-range word at key 122.
                    .ParameterID = iIDOffset + 159
                    .Description = "currentSampleShift"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' Signed 8-bit, at running byte 68.
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    ' -128 to 127 is the full signed 8-bit range. At 20 MHz one tick is 50 ns, so
                    ' the shift spans -6.4 µs to +6.35 µs.
                    .Min = -128
                    .Max = 127
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "currentSampleShift"
                    .TextGerman = "currentSampleShift"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Offset for current sampling point, in 20 MHz clock ticks"
                    .HelpTextGerman = "Offset for current sampling point, in 20 MHz clock ticks"
                    .PCOrder = 106
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 0 means no shift.
                    .DefaultValue = 0
                End With
                ' Key 106.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 107
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' currentSampleShift takes running byte 68 and this pad 69. Counting the 8-bit
                    ' fields after it, drain_source_mon_settings, the next 16-bit word, then
                    ' starts at byte 76 instead of 75.
                    .ParameterID = iIDOffset + 161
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
                    .PCOrder = 107
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 107, running byte 69. Keys 108 and 109 stay unused.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Number Of Pole Pairs (of rotor of motor for phase-current feedforward to Field Oriented Torque filter)
                valueParameterWordIndex = 110
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7191.
                    .ParameterID = iIDOffset + 91
                    .Description = "numberOfPolePairs"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    ' Min 1 keeps zero pole pairs out; 255 is the top of the 8-bit field.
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
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default of 2 pole pairs, inside the range 1 to 255.
                    .DefaultValue = 2
                End With
                ' Key 110, running byte 70.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Bridge driver charge current
                valueParameterWordIndex = 120
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7192 is one of the two literals matched by the loop and the first ID in
                    ' the base calculation list.
                    .ParameterID = iIDOffset + 92
                    .Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 59 with Min 0 allows 60 trim selections.
                    .Max = 59
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Bridge Driver Charge Current"
                    .TextGerman = "Bridge Driver Charge Current"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                    .HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                    .PCOrder = 120
                    ' COMBOBOX with a list that is still empty at this point; it gets its members
                    ' only after the last entry.
                    .InputControl = EnumInputControl.COMBOBOX
                    .EnableComboboxValueInput = False
                    ' The two trim selectors are the only entries in the method that set
                    ' EnableComboboxValueEnter, DisableComboboxShowValue and ComboboxTextFormat.
                    .EnableComboboxValueEnter = True
                    .DisableComboboxShowValue = True
                    ' The lambda captures no local variable, so the delegate stored in
                    ' ComboboxTextFormat holds no state from this build. Each Replace acts on
                    ' every occurrence in the string, not only the first.
                    .ComboboxTextFormat = Function(value As String)
                                              ' "Current_" is removed before underscores are
                                              ' turned into the decimal separator; otherwise its
                                              ' own underscore would become a separator too. A
                                              ' name of the form Current_12_5mA shows as 12.5
                                              ' under an English culture and 12,5 under a German
                                              ' one, because the separator is read from the
                                              ' current culture each time the text is formatted.
                                              Return value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
                                          End Function
                    ' Left empty here. The loop after the last entry fills it with every
                    ' EnumChargeDischargeCurrent value by matching ID 7192.
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = "mA"
                    .NumericPrecision = 0
                    ' The default 25 is a plain number in mA, stored as given.
                    .DefaultValue = 25
                End With
                ' Key 120, running byte 71.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' bdrvDischargeCurrent
                valueParameterWordIndex = 121
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7194 is matched by the loop and passed to IsDeviceConfigCurrentMcd.
                    .ParameterID = iIDOffset + 94
                    .Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Same 0 to 59 range as the charge selector.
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
                    .PCOrder = 121
                    .InputControl = EnumInputControl.COMBOBOX
                    .EnableComboboxValueInput = False
                    .EnableComboboxValueEnter = True
                    .DisableComboboxShowValue = True
                    .ComboboxTextFormat = Function(value As String)
                                              ' Same formatting as the charge current above; the
                                              ' two lambdas must change together if the enum names
                                              ' change form.
                                              Return value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
                                          End Function
                    ' Left empty here. The loop after the last entry fills it by matching ID 7194.
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = "mA"
                    .NumericPrecision = 0
                    ' Same default of 25 as the charge current.
                    .DefaultValue = 25
                End With
                ' Key 121, running byte 72.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' complex parameter bdrvIchargeDischargeFullRange
                valueParameterWordIndex = 122
                ' In this byte, bit 0 is the charge current range and bit 1 the discharge current
                ' range; bits 2 to 7 carry no element. The word and both bits are FW_PARAMETER.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7262. Its two children use 7193 and 7195, which lie between the trim
                    ' selectors' 7192 and 7194.
                    .ParameterID = iIDOffset + 162
                    .Description = "bdrvIchargeDischargeFullRange"
                    ' FW_PARAMETER, on the header and on both bits.
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                End With

                ' This word has its own child list; its keys 123 and 124 follow the parent key.
                Dim oIchargeDischargeFullRangeList As New SortedList(Of Integer, SParameterDefinition)

                ' Child key 123.
                valueBitelementIndex = 123

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    ' IDs 93 and 95 pair with the trim selectors 92 and 94, although each range
                    ' bit lives in a separate word from its selector.
                    .ParameterID = iIDOffset + 93
                    .Description = "bdrvChargeCurrent_bdrvIchargeFullRange"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 1 matches the single bit.
                    .Max = 1
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    ' These 1-bit flags carry conversion delegates. The 1-bit flags of the other
                    ' complex words have none.
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "bdrvIchargeFullRange"
                    .TextGerman = "bdrvIchargeFullRange"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = ""
                    .HelpTextGerman = ""
                    .PCOrder = 123
                    ' TEXTBOX for a 1-bit flag, whereas the Applicable and override flags use
                    ' CHECKBOX.
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 123, the first child.
                oIchargeDischargeFullRangeList.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 124

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 95
                    .Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange"
                    .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 1, directly above the charge bit.
                    .Bitoffset = 1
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
                    .PCOrder = 124
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 124, the second and last child.
                oIchargeDischargeFullRangeList.Add(valueBitelementIndex, oBitelementDefinition)

                oParameterSetDefinitionCurrent.ParameterList = oIchargeDischargeFullRangeList
                oParameterSetDefinitionCurrent.SignedEn = EnumSigned.UNSIGNED
                ' The word is 8 bits wide although only bits 0 and 1 are defined.
                oParameterSetDefinitionCurrent.Bitcount = 8
                oParameterSetDefinitionCurrent.Bitoffset = 0
                oParameterSetDefinitionCurrent.Min = 0
                oParameterSetDefinitionCurrent.Max = 0
                oParameterSetDefinitionCurrent.Scaling = 0
                oParameterSetDefinitionCurrent.Multiplier = 0
                oParameterSetDefinitionCurrent.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDefinitionCurrent.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDefinitionCurrent.ConvertFunctionToFW = Nothing
                oParameterSetDefinitionCurrent.ConvertFunctionToPC = Nothing
                oParameterSetDefinitionCurrent.TextEnglish = ""
                oParameterSetDefinitionCurrent.TextGerman = ""
                oParameterSetDefinitionCurrent.GroupNameEnglish = ""
                oParameterSetDefinitionCurrent.GroupNameGerman = ""
                oParameterSetDefinitionCurrent.PCOrder = 122
                oParameterSetDefinitionCurrent.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDefinitionCurrent.ComboboxElements = New List(Of [Enum])()
                oParameterSetDefinitionCurrent.Unit = ""
                oParameterSetDefinitionCurrent.NumericPrecision = 0
                oParameterSetDefinitionCurrent.DefaultValue = 0
                ' Key 122, running byte 73.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' bdrvDeadTime
                valueParameterWordIndex = 125
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7196.
                    .ParameterID = iIDOffset + 96
                    .Description = "bdrvDeadTime"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 12.75
                    .Scaling = 0
                    ' Max 12.75 is 255 / 20, the top of the 8-bit field with Multiplier 20. One
                    ' raw step is therefore 1/20 µs, or 50 ns, and the default 1.8 µs is raw 36.
                    .Multiplier = 20
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Dead Time"
                    .TextGerman = "Dead Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal."
                    .HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal."
                    .PCOrder = 125
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = "µs"
                    .NumericPrecision = 2
                    ' Default 1.8 µs, with two decimals.
                    .DefaultValue = 1.8
                End With
                ' Key 125, running byte 74.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Charge Pump Start-Up Time
                valueParameterWordIndex = 126
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7237 opens the contiguous run 7237 to 7262 that the drain-source,
                    ' lock-in, flag, broken-sensor and pad IDs complete.
                    .ParameterID = iIDOffset + 137
                    .Description = "chargePumpStartupTimeMs"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 255 is the top of the 8-bit field.
                    .Max = 255
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "Charge Pump ON Time"
                    .TextGerman = "Charge Pump ON Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
                    .HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
                    .PCOrder = 126
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = "ms"
                    .NumericPrecision = 0
                    ' Default 30 ms.
                    .DefaultValue = 30
                End With
                ' Key 126, running byte 75.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' drain_source_mon_settings
                valueParameterWordIndex = 127
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7238. Its nine children take 7239 to 7247 in key order.
                    .ParameterID = iIDOffset + 138
                    .Description = "drain_source_mon_settings"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                End With

                ' The 16 bits are filled with no gap: override at bit 0, high-side filter at 1 to
                ' 2, low-side filter at 3 to 4, blanking at 5 to 6, threshold at 7 to 9,
                ' cross-current override at 10, disable at 11, time select at 12 to 13 and time
                ' multiplier at 14 to 15.
                Dim odrain_source_mon_settings As New SortedList(Of Integer, SParameterDefinition)

                ' Child keys 128 to 136 follow the parent key 127.
                valueBitelementIndex = 128

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 139
                    .Description = "bdrvDsmonOverrideEnabled"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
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
                    .TextEnglish = "Bridge Drv Drain-Source Mon"
                    .TextGerman = "Bridge Drv Drain-Source Mon"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring."
                    .HelpTextGerman = "Enable override values for bridge driver drain-source monitoring."
                    .PCOrder = 128
                    ' CHECKBOX for the 1-bit override flag; the 2-bit and 3-bit selections below
                    ' use TEXTBOX.
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 128.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 129

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 140
                    .Description = "bdrvDsmonHSFilterTime"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' The 2-bit selections in this word hold 0 to 3 and the 3-bit threshold holds
                    ' 0 to 7.
                    .Bitcount = 2
                    ' Bits 1 and 2.
                    .Bitoffset = 1
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Drain-Source Mon High Side Filter Time"
                    .TextGerman = "Drain-Source Mon High Side Filter Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection."
                    .HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection."
                    .PCOrder = 129
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 129.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 130

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 141
                    .Description = "bdrvDsmonLSFilterTime"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 3 and 4.
                    .Bitoffset = 3
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Drain-Source Mon Low Side Filter Time"
                    .TextGerman = "Drain-Source Mon Low Side Filter Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection."
                    .HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection."
                    .PCOrder = 130
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 130.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 131

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 142
                    .Description = "bdrvDsmonBlankingTime"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 5 and 6.
                    .Bitoffset = 5
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Drain-Source Mon Blanking Time"
                    .TextGerman = "Drain-Source Mon Blanking Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection."
                    .HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection."
                    .PCOrder = 131
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 131.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 132

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 143
                    .Description = "bdrvDsmonVThresh"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 3
                    ' Bits 7 to 9.
                    .Bitoffset = 7
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Drain-Source Mon Voltage Threshold"
                    .TextGerman = "Drain-Source Mon Voltage Threshold"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection."
                    .HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection."
                    .PCOrder = 132
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 132.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 133

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 144
                    .Description = "bdrvCcpOverrideEnabled"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 10.
                    .Bitoffset = 10
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Cross-Current Protection Override"
                    .TextGerman = "Cross-Current Protection Override"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver cross-current protection override enable."
                    .HelpTextGerman = "Bridge driver cross-current protection override enable."
                    .PCOrder = 133
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 133.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 134

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 145
                    .Description = "bdrvCcpDisable"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 11.
                    .Bitoffset = 11
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Disable Cross-Current Protection"
                    .TextGerman = "Disable Cross-Current Protection"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver cross-current protection disable."
                    .HelpTextGerman = "Bridge driver cross-current protection disable."
                    .PCOrder = 134
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 134.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 135

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 146
                    .Description = "bdrvCcpTimsel"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 12 and 13.
                    .Bitoffset = 12
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Cross-Current Prot Time"
                    .TextGerman = "Cross-Current Prot Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver cross-current protection time selection."
                    .HelpTextGerman = "Bridge driver cross-current protection time selection."
                    .PCOrder = 135
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 135.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 136

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 147
                    .Description = "bdrvCcpTimmul"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 14 and 15, the top of the word.
                    .Bitoffset = 14
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Cross-Current Prot Time Multiplier"
                    .TextGerman = "Cross-Current Prot Time Multiplier"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection."
                    .HelpTextGerman = "Bridge driver cross-current protection time multiplier selection."
                    .PCOrder = 136
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' All nine children default to 0, so the packed default is 0 as well, matching
                    ' the header default.
                    .DefaultValue = 0
                End With
                ' Key 136, the last child.
                odrain_source_mon_settings.Add(valueBitelementIndex, oBitelementDefinition)


                oParameterSetDefinitionCurrent.ParameterList = odrain_source_mon_settings
                oParameterSetDefinitionCurrent.SignedEn = EnumSigned.UNSIGNED
                ' 16 covers the highest child bit, 15 + 1. Any element past bit 15 needs a wider
                ' word.
                oParameterSetDefinitionCurrent.Bitcount = 16
                oParameterSetDefinitionCurrent.Bitoffset = 0
                oParameterSetDefinitionCurrent.Min = 0
                oParameterSetDefinitionCurrent.Max = 0
                oParameterSetDefinitionCurrent.Scaling = 0
                oParameterSetDefinitionCurrent.Multiplier = 0
                oParameterSetDefinitionCurrent.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDefinitionCurrent.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDefinitionCurrent.ConvertFunctionToFW = Nothing
                oParameterSetDefinitionCurrent.ConvertFunctionToPC = Nothing
                oParameterSetDefinitionCurrent.TextEnglish = ""
                oParameterSetDefinitionCurrent.TextGerman = ""
                oParameterSetDefinitionCurrent.GroupNameEnglish = ""
                oParameterSetDefinitionCurrent.GroupNameGerman = ""
                oParameterSetDefinitionCurrent.PCOrder = 127
                oParameterSetDefinitionCurrent.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDefinitionCurrent.ComboboxElements = New List(Of [Enum])()
                oParameterSetDefinitionCurrent.Unit = ""
                oParameterSetDefinitionCurrent.NumericPrecision = 0
                oParameterSetDefinitionCurrent.DefaultValue = 0
                ' Key 127, running bytes 76 and 77.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' productionTestMode
                valueParameterWordIndex = 140
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7197.
                    .ParameterID = iIDOffset + 97
                    .Description = "productionTestMode"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 255 is the top of the byte.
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
                    .PCOrder = 140
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Per the help text, the default 0 leaves production test support off.
                    .DefaultValue = 0
                End With
                ' Key 140, running byte 78.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 141
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' productionTestMode takes running byte 78. This pad at 79 means sensorType
                    ' and invertSensor take 80 and 81, and the 16-bit speedFactorSlow starts at
                    ' 82.
                    .ParameterID = iIDOffset + 88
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
                    .PCOrder = 141
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 141, running byte 79.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)


                ' sensor type
                valueParameterWordIndex = 150
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7201. IDs 7198 to 7200 are not used in this method.
                    .ParameterID = iIDOffset + 101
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
                    .PCOrder = 150
                    .InputControl = EnumInputControl.COMBOBOX
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumSensorType.NONE,
                        EnumSensorType.SINGLE,
                        EnumSensorType.DUAL
                    }
                    ' False, as on every combobox outside the identity word.
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 2.
                    .DefaultValue = 2
                End With
                ' Key 150, running byte 80.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' invertSensor
                valueParameterWordIndex = 151
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7202.
                    .ParameterID = iIDOffset + 102
                    .Description = "invertSensor"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' The flag takes a whole byte even though Max is 1 and it is shown as a
                    ' checkbox.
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
                    .PCOrder = 151
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 1.
                    .DefaultValue = 1
                End With
                ' Key 151, running byte 81.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' slowModeSpeedIIRFactor
                valueParameterWordIndex = 152
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7203.
                    .ParameterID = iIDOffset + 103
                    .Description = "speedFactorSlow"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 100
                    ' Scaling -7; both factFromLastSpeed fields use the same value.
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
                    .PCOrder = 152
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 3
                    .DefaultValue = 0.95
                End With
                ' Key 152, running bytes 82 and 83.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' fastModeSpeedIIRFactor
                valueParameterWordIndex = 153
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7204.
                    .ParameterID = iIDOffset + 104
                    .Description = "speedFactorFast"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 100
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
                    .PCOrder = 153
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 3
                    .DefaultValue = 0.95
                End With
                ' Key 153, running bytes 84 and 85.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' impulse timeout In Ticks
                valueParameterWordIndex = 154
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7205.
                    .ParameterID = iIDOffset + 105
                    .Description = "impulseTimeoutInTicks"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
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
                    ' Per the help text, 0 turns timeout detection off. Max is 1000 here, while
                    ' the after-start and direction-mismatch timeouts allow up to 65535.
                    .HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                    .HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
                    .PCOrder = 154
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 2
                    ' The default 800 lies below Max 1000.
                    .DefaultValue = 800
                End With
                ' Key 154, running bytes 86 and 87.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' impulse timeout after start
                valueParameterWordIndex = 155
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7206.
                    .ParameterID = iIDOffset + 106
                    .Description = "impulseTimeoutAfterStartInTicks"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 65535 is the full 16-bit range.
                    .Max = 65535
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
                    .PCOrder = 155
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 2
                    ' Default 1200.
                    .DefaultValue = 1200
                End With
                ' Key 155, running bytes 88 and 89.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' direction mismatch timeout in ticks
                valueParameterWordIndex = 156
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7207.
                    .ParameterID = iIDOffset + 107
                    .Description = "directionMismatchTimeoutInTicks"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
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
                    .PCOrder = 156
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 2
                    ' Default 3000.
                    .DefaultValue = 3000
                End With
                ' Key 156, running bytes 90 and 91.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Fact adaptive timeout on
                valueParameterWordIndex = 157
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7208.
                    .ParameterID = iIDOffset + 108
                    .Description = "factAdaptiveTimeoutOn"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 1, stored in a whole byte.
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
                    ' Per the help text, this flag chooses between the adaptive factor at key 158
                    ' and the fixed timeout at key 154.
                    .HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
                    .HelpTextGerman = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
                    .PCOrder = 157
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 1 turns the flag on.
                    .DefaultValue = 1
                End With
                ' Key 157, running byte 92.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Fact adaptive timeout
                valueParameterWordIndex = 158
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7209.
                    .ParameterID = iIDOffset + 109
                    .Description = "factAdaptiveTimeout"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 31.87 is 255 / 2^3 = 31.875 cut to two decimals, the top of the 8-bit
                    ' field with Scaling -3. One step is 0.125, so the default 2.000 is raw 16.
                    .Max = 31.87
                    .Scaling = -3
                    .Multiplier = 0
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
                    .PCOrder = 158
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 3
                    ' Default 2.000, with NumericPrecision 3.
                    .DefaultValue = 2.000
                End With
                ' Key 158, running byte 93.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Minimum Speed for entering/exiting FAST mode
                valueParameterWordIndex = 159
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7210.
                    .ParameterID = iIDOffset + 110
                    .Description = "minSpeedFastMode"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    ' The field is 16 bits wide, but Max limits input to 255 imp/s.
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
                    .PCOrder = 159
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "imp/s"
                    .NumericPrecision = 0
                    ' Default 25.
                    .DefaultValue = 25
                End With
                ' Key 159, running bytes 94 and 95.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factFromLastspeed 1IMP
                valueParameterWordIndex = 160
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7211.
                    .ParameterID = iIDOffset + 111
                    .Description = "factFromLastSpeed1Imp"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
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
                    .PCOrder = 160
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 2
                    ' Default 10, Max 100.
                    .DefaultValue = 10
                End With
                ' Key 160, running bytes 96 and 97.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' factFromLastspeed 2IMP
                valueParameterWordIndex = 161
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7212.
                    .ParameterID = iIDOffset + 112
                    .Description = "factFromLastSpeed2Imp"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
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
                    .PCOrder = 161
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "%"
                    .NumericPrecision = 2
                    ' Default 25.
                    .DefaultValue = 25
                End With
                ' Key 161, running bytes 98 and 99.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Sleep mode delay
                valueParameterWordIndex = 162
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7213.
                    .ParameterID = iIDOffset + 113
                    .Description = "sleepModeSampleDelay"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    ' 16 bits allow 0 to 65535 µs, about 65.5 ms. Min and Max stay 0 and 0.
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 0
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
                    .PCOrder = 162
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "µs"
                    .NumericPrecision = 0
                    ' Default 2001 µs.
                    .DefaultValue = 2001
                End With
                ' Key 162, running bytes 100 and 101.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' impulses per revolution
                valueParameterWordIndex = 163
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7214.
                    .ParameterID = iIDOffset + 114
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
                    .PCOrder = 163
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "imp/rev"
                    .NumericPrecision = 0
                    ' Default 2 impulses per revolution.
                    .DefaultValue = 2
                End With
                ' Key 163, running byte 102.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 164
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' impulsesPerMechanicalRevolution takes running byte 102. This pad at 103
                    ' makes the four calibration bytes start at 104 and the 32-bit mcal word start
                    ' at 108, a multiple of 4.
                    .ParameterID = iIDOffset + 115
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
                    .PCOrder = 164
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 164. Keys 165 to 169 are unused.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)


                ' calibrationValuesVcp.offset
                valueParameterWordIndex = 170
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7216. The four calibration bytes take 7216 to 7219 in key order.
                    .ParameterID = iIDOffset + 116
                    .Description = "calibrationValuesVcp.offset"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    ' Signed, with Min and Max left at 0.
                    .SignedEn = EnumSigned.SIGNED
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
                    .TextEnglish = "VCP Offset"
                    .TextGerman = "VCP Offset"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    ' The second line of this literal starts in column 1, so the help text
                    ' contains a line break followed directly by the next sentence.
                    .HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .PCOrder = 170
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The calibration bytes are signed 8-bit, -128 to 127. Their help text
                    ' reserves 127 for "use the device's stored default calibration", so 127
                    ' cannot also serve as a real correction, and the default selects that
                    ' fallback.
                    .DefaultValue = 127
                End With
                ' Key 170, running byte 104.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' calibrationValuesVcp.gain
                valueParameterWordIndex = 171
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7217.
                    .ParameterID = iIDOffset + 117
                    .Description = "calibrationValuesVcp.gain"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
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
                    .TextEnglish = "VCP Gain"
                    .TextGerman = "VCP Gain"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .PCOrder = 171
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 127
                End With
                ' Key 171, running byte 105.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' calibrationValuesVmon.offset
                valueParameterWordIndex = 172
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7218.
                    .ParameterID = iIDOffset + 118
                    .Description = "calibrationValuesVmon.offset"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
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
                    .TextEnglish = "Vmon Offset"
                    .TextGerman = "Vmon Offset"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .PCOrder = 172
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 127
                End With
                ' Key 172, running byte 106.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' calibrationValuesVmon.gain
                valueParameterWordIndex = 173
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7219.
                    .ParameterID = iIDOffset + 119
                    .Description = "calibrationValuesVmon.gain"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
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
                    .TextEnglish = "Vmon Gain"
                    .TextGerman = "Vmon Gain"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                    .PCOrder = 173
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 127
                End With
                ' Key 173, running byte 107.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' mcal_mon_settings
                valueParameterWordIndex = 180
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7225. Its ten children take 7226 to 7235 in key order.
                    .ParameterID = iIDOffset + 125
                    .Description = "mcalmeasurementcore_mon_settings"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.COMPLEX
                End With

                ' The 32 bits are filled with no gap: calibEnable at 0, outputFilterSelect at 1,
                ' lower level at 2 to 9, upper level at 10 to 17, filter coefficients at 18 to 19,
                ' lower trigger time at 20 to 22, lower hysteresis at 23 to 24, upper trigger time
                ' at 25 to 27, upper hysteresis at 28 to 29 and measurement mode at 30 to 31.
                Dim MonSettingsComplex As New SortedList(Of Integer, SParameterDefinition)

                ' Child keys 181 to 190.
                valueBitelementIndex = 181

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 126
                    .Description = "calibEnable"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 0.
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
                    .PCOrder = 181
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 1.
                    .DefaultValue = 1
                End With
                ' Key 181.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 182

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 127
                    .Description = "outputFilterSelect"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 1
                    ' Bit 1.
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
                    .PCOrder = 182
                    .InputControl = EnumInputControl.CHECKBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 1.
                    .DefaultValue = 1
                End With
                ' Key 182.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 183

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 128
                    .Description = "lowerTriggerLevel"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 2
                    ' 24 to 226 is narrower than the 0 to 255 the 8 bits could hold. The defaults,
                    ' 115 here and 145 for the upper level, keep the lower level below the upper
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
                    ' This literal spans three source lines, and the continuation lines start in
                    ' column 1.
                    .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                    .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                    .PCOrder = 183
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 115.
                    .DefaultValue = 115
                End With
                ' Key 183.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 184

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 129
                    .Description = "upperTriggerLevel"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    ' Bits 10 to 17.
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
                    .PCOrder = 184
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 145.
                    .DefaultValue = 145
                End With
                ' Key 184.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 185

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 130
                    .Description = "filterCoefficients"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 18 and 19.
                    .Bitoffset = 18
                    .Min = 0
                    ' 2 bits hold 0 to 3, the same count as the four weights listed.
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
                    .PCOrder = 185
                    .InputControl = EnumInputControl.COMBOBOX
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumFilterCoefficientsWeights.ONE_HALF,
                        EnumFilterCoefficientsWeights.ONE_QUARTER,
                        EnumFilterCoefficientsWeights.ONE_EIGHTH,
                        EnumFilterCoefficientsWeights.ONE_SIXTEENTH
                    }
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 2.
                    .DefaultValue = 2
                End With
                ' Key 185.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 186

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 131
                    .Description = "lowerTriggerTime"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 3
                    ' Bits 20 to 22.
                    .Bitoffset = 20
                    .Min = 0
                    ' The filter needs (1 << n) samples: 0 gives 1, 3 gives 8 and 7 gives 128. The
                    ' default 0 means a single sample.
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
                    .PCOrder = 186
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 186.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 187

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 132
                    .Description = "lowerHysteresis"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 23 and 24.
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
                    .PCOrder = 187
                    .InputControl = EnumInputControl.COMBOBOX
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumHysteresis.OFF,
                        EnumHysteresis.FOUR,
                        EnumHysteresis.EIGHT,
                        EnumHysteresis.SIXTEEN
                    }
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 1.
                    .DefaultValue = 1
                End With
                ' Key 187.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 188

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 133
                    .Description = "upperTriggerTime"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 3
                    ' Bits 25 to 27.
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
                    .PCOrder = 188
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 188.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 189

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 134
                    .Description = "upperHysteresis"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 28 and 29.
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
                    .PCOrder = 189
                    .InputControl = EnumInputControl.COMBOBOX
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumHysteresis.OFF,
                        EnumHysteresis.FOUR,
                        EnumHysteresis.EIGHT,
                        EnumHysteresis.SIXTEEN
                    }
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 1
                End With
                ' Key 189.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                valueBitelementIndex = 190

                oBitelementDefinition = New SParameterDefinition()
                With oBitelementDefinition
                    .ParameterID = iIDOffset + 135
                    .Description = "measurementMode"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 2
                    ' Bits 30 and 31.
                    .Bitoffset = 30
                    .Min = 0
                    ' 2 bits could hold 3, but Max 2 allows only the three modes listed.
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
                    .PCOrder = 190
                    .InputControl = EnumInputControl.COMBOBOX
                    .ComboboxElements = New List(Of [Enum])() From {
                        EnumMeasurementMode.UPPER_LOWER_VOLT_LMT,
                        EnumMeasurementMode.LOWER_VOLT_LIMIT,
                        EnumMeasurementMode.UPPER_VOLT_LIMIT
                    }
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 190, the tenth and last child.
                MonSettingsComplex.Add(valueBitelementIndex, oBitelementDefinition)

                oParameterSetDefinitionCurrent.ParameterList = MonSettingsComplex
                oParameterSetDefinitionCurrent.SignedEn = EnumSigned.UNSIGNED
                oParameterSetDefinitionCurrent.Bitcount = 32
                oParameterSetDefinitionCurrent.Bitoffset = 0
                oParameterSetDefinitionCurrent.Min = 0
                oParameterSetDefinitionCurrent.Max = 0
                oParameterSetDefinitionCurrent.Scaling = 0
                oParameterSetDefinitionCurrent.Multiplier = 0
                oParameterSetDefinitionCurrent.ACL = EnumAccessControl.READ_WRITE
                oParameterSetDefinitionCurrent.CustomerVisibility = EnumAccessControl.NO_ACCESS
                oParameterSetDefinitionCurrent.ConvertFunctionToFW = Nothing
                oParameterSetDefinitionCurrent.ConvertFunctionToPC = Nothing
                oParameterSetDefinitionCurrent.TextEnglish = ""
                oParameterSetDefinitionCurrent.TextGerman = ""
                oParameterSetDefinitionCurrent.GroupNameEnglish = ""
                oParameterSetDefinitionCurrent.GroupNameGerman = ""
                ' 32 covers the highest child bit, 31 + 1, so the word has no spare bit left.
                oParameterSetDefinitionCurrent.PCOrder = 180
                oParameterSetDefinitionCurrent.InputControl = EnumInputControl.TEXTBOX
                oParameterSetDefinitionCurrent.ComboboxElements = New List(Of [Enum])()
                oParameterSetDefinitionCurrent.Unit = ""
                oParameterSetDefinitionCurrent.NumericPrecision = 0
                ' The header default is 0. Packed by offset, the child defaults would give 1 + 1·2
                ' + 115·2^2 + 145·2^10 + 2·2^18 + 1·2^23 + 1·2^28 = 277497295; no such number is
                ' derived here.
                oParameterSetDefinitionCurrent.DefaultValue = 0
                ' Key 180, running bytes 108 to 111.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' upperVsLimit
                valueParameterWordIndex = 200
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7220.
                    .ParameterID = iIDOffset + 120
                    .Description = "upperVsLimit"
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
                    .TextEnglish = "Upper VS Limit"
                    .TextGerman = "Upper VS Limit"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
                    .HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
                    .PCOrder = 200
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "V"
                    .NumericPrecision = 0
                    ' The defaults put the lower limit at key 201, 15 V, below this upper one, 31
                    ' V.
                    .DefaultValue = 31
                End With
                ' Key 200, running bytes 112 and 113.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' lowerVsLimit
                valueParameterWordIndex = 201
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7221.
                    .ParameterID = iIDOffset + 121
                    .Description = "lowerVsLimit"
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
                    .TextEnglish = "Lower VS Limit"
                    .TextGerman = "Lower VS Limit"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
                    .HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
                    .PCOrder = 201
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "V"
                    .NumericPrecision = 0
                    ' Default 15.
                    .DefaultValue = 15
                End With
                ' Key 201, running bytes 114 and 115.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' bootErrorDetectionTimeout
                valueParameterWordIndex = 202
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7222. ID 7223 is not used in this method.
                    .ParameterID = iIDOffset + 122
                    .Description = "bootErrorDetectionTimeout"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    ' Max 10000 ms, that is 10 s, lies well inside the 65535 a 16-bit field holds.
                    .Max = 10000
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "Boot Error Detection Time"
                    .TextGerman = "Boot Error Detection Time"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage."
                    .HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage."
                    .PCOrder = 202
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = "ms"
                    .NumericPrecision = 0
                    ' Default 5000 ms.
                    .DefaultValue = 5000
                End With
                ' Key 202, running bytes 116 and 117. Keys 203 and 204 are unused.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' lock-In Amplifier Coefficients
                valueParameterWordIndex = 205
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7248. The three coefficients take 7248 to 7250, just below the Applicable
                    ' flag IDs 7251 to 7254.
                    .ParameterID = iIDOffset + 148
                    .Description = "lockInAmpQuadraticCoefficient"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    ' Taken as 2^-15 steps, a signed 16-bit field spans about -1 to +1, and the
                    ' limit 0.0015 is about 49 steps. With the defaults 0.0, 1.0 and 0, the
                    ' polynomial is 0·x² + 1·x + 0, which passes the raw value through, as the
                    ' help texts ask.
                    .Min = -0.0015
                    .Max = 0.0015
                    .Scaling = -15
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "lockInAmpQuadraticCoefficient"
                    .TextGerman = "lockInAmpQuadraticCoefficient"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated."
                    .HelpTextGerman = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated."
                    .PCOrder = 205
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 4
                    .DefaultValue = 0.0
                End With
                ' Key 205, running bytes 118 and 119.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                valueParameterWordIndex = 206
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7249.
                    .ParameterID = iIDOffset + 149
                    .Description = "lockInAmpLinearCoefficient"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    ' Taken as 2^-12 steps, a signed 16-bit field spans -8 to about 7.9998, so the
                    ' limits of ±7 lie inside it. The default 1.0 is raw 4096.
                    .Min = -7
                    .Max = 7
                    .Scaling = -12
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = AddressOf ScaleToFWFunction
                    .ConvertFunctionToPC = AddressOf ScaleToPCFunction
                    .TextEnglish = "lockInAmpLinearCoefficient"
                    .TextGerman = "lockInAmpLinearCoefficient"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0."
                    .HelpTextGerman = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0."
                    .PCOrder = 206
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 4
                    .DefaultValue = 1.0
                End With
                ' Key 206, running bytes 120 and 121.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                valueParameterWordIndex = 207
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7250.
                    .ParameterID = iIDOffset + 150
                    .Description = "lockInAmpConstant"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.SIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    ' No range, no scaling and no delegates, so only the signed 16-bit width,
                    ' -32768 to 32767, bounds the constant here.
                    .Min = 0
                    .Max = 0
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "lockInAmpConstant"
                    .TextGerman = "lockInAmpConstant"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Constant term for quadratic polynomial calculation."
                    .HelpTextGerman = "Constant term for quadratic polynomial calculation."
                    .PCOrder = 207
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 0.
                    .DefaultValue = 0
                End With
                ' Key 207, running bytes 122 and 123.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' brokenSensorLimit
                valueParameterWordIndex = 208
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7255. The broken-sensor fields take 7255 to 7258.
                    .ParameterID = iIDOffset + 155
                    .Description = "brokenSensorAbsLimit"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    ' 32767 is the top of a signed 16-bit value, although the field is unsigned.
                    ' The three broken-sensor limits share this cap.
                    .Max = 32767
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "brokenSensorAbsLimit"
                    .TextGerman = "brokenSensorAbsLimit"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected."
                    .HelpTextGerman = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected."
                    .PCOrder = 208
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' 29490 is about 90 % of 32767, since 32767 × 0.9 = 29490.3.
                    .DefaultValue = 29490
                End With
                ' Key 208, running bytes 124 and 125.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                valueParameterWordIndex = 209
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7256.
                    .ParameterID = iIDOffset + 156
                    .Description = "brokenSensorDeltaLimit"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 32767
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "brokenSensorDeltaLimit"
                    .TextGerman = "brokenSensorDeltaLimit"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected."
                    .HelpTextGerman = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected."
                    .PCOrder = 209
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' 9830 is about 30 % of 32767, since 32767 × 0.3 = 9830.1.
                    .DefaultValue = 9830
                End With
                ' Key 209, running bytes 126 and 127.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                valueParameterWordIndex = 210
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7257.
                    .ParameterID = iIDOffset + 157
                    .Description = "brokenSensorHighpassFilterLimit"
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 16
                    .Bitoffset = 0
                    .Min = 0
                    .Max = 32767
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "brokenSensorHighpassFilterLimit"
                    .TextGerman = "brokenSensorHighpassFilterLimit"
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected."
                    .HelpTextGerman = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected."
                    .PCOrder = 210
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' Default 1500.
                    .DefaultValue = 1500
                End With
                ' Key 210, running bytes 128 and 129.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                valueParameterWordIndex = 211
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7258. The trailing space in the Description is part of the string.
                    .ParameterID = iIDOffset + 158
                    .Description = "brokenSensorHighpassFilterFactor "
                    .ParamClassificationEn = EnumParameterClassification.PARAMETER
                    .ParameterTypeEn = EnumFWParameterType.PARAMETER
                    .ParameterList = Nothing
                    .SignedEn = EnumSigned.UNSIGNED
                    .Bitcount = 8
                    .Bitoffset = 0
                    ' Min 1 keeps a factor of zero out.
                    .Min = 1
                    .Max = 16
                    .Scaling = 0
                    .Multiplier = 0
                    .ACL = EnumAccessControl.READ_WRITE
                    .CustomerVisibility = EnumAccessControl.NO_ACCESS
                    .ConvertFunctionToFW = Nothing
                    .ConvertFunctionToPC = Nothing
                    .TextEnglish = "brokenSensorHighpassFilterFactor "
                    .TextGerman = "brokenSensorHighpassFilterFactor "
                    .GroupNameEnglish = ""
                    .GroupNameGerman = ""
                    .HelpTextEnglish = "Filter factor of the 1. order high-pass filter for the broken sensor detection."
                    .HelpTextGerman = "Filter factor of the 1. order high-pass filter for the broken sensor detection."
                    .PCOrder = 211
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .EnableComboboxValueInput = False
                    .Unit = ""
                    .NumericPrecision = 0
                    ' The default 1 equals Min.
                    .DefaultValue = 1
                End With
                ' Key 211.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' padding
                valueParameterWordIndex = 212
                ' brokenSensorHighpassFilterFactor takes running byte 130. This pad at 131 closes
                ' the layout at 132 bytes, a multiple of 4.
                oParameterSetDefinitionCurrent = New SParameterDefinition()
                With oParameterSetDefinitionCurrent
                    ' ID 7224.
                    .ParameterID = iIDOffset + 124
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
                    .PCOrder = 212
                    .InputControl = EnumInputControl.TEXTBOX
                    .ComboboxElements = New List(Of [Enum])()
                    .Unit = ""
                    .NumericPrecision = 0
                    .DefaultValue = 0
                End With
                ' Key 212 is the last top-level entry.
                oParameterSetDefinition.Add(valueParameterWordIndex, oParameterSetDefinitionCurrent)

                ' Only top-level entries are visited. That is enough because both trim selectors
                ' are top-level words, but a bit element with a matching ID would be skipped. The
                ' loop adds to the list the stored entry already holds instead of assigning a
                ' property, so the change reaches the entry inside the SortedList. Each build
                ' creates these lists with New, so running the method again does not add the enum
                ' values twice.
                For Each kvp In oParameterSetDefinition
                    ' 7192 is iIDOffset + 92, the charge current trim selector at key 120, and
                    ' 7194 is iIDOffset + 94, the discharge current trim selector at key 121. Both
                    ' are created with an empty ComboboxElements list, and this loop is the only
                    ' place they get their entries, namely every value of
                    ' EnumChargeDischargeCurrent. If either ID or the offset changes, that
                    ' combobox stays empty.
                    If kvp.Value.ParameterID = 7192 Or kvp.Value.ParameterID = 7194 Then
                        ' Enum.GetValues returns the members sorted by value, and Cast(Of
                        ' System.Enum) types each one as Enum so it fits the List(Of [Enum]). The
                        ' combobox therefore lists every member in value order, including any
                        ' member added to the enum later.
                        kvp.Value.ComboboxElements.AddRange(System.Enum.GetValues(GetType(EnumChargeDischargeCurrent)).Cast(Of System.Enum).ToList())
                    End If
                Next

                ' END OF THE PARAMETER STRUCTURE DEFINITION
                lstParameterBaseFWCalculation.AddRange(Enumerable.Where(New Integer() {7192}, AddressOf IsDeviceConfigMotor))
                ' Where is deferred, but AddRange enumerates it at once, so each check runs here,
                ' in the order of these lines, while this Synchronized method holds its lock.
                ' IsDeviceConfigCurrentMcd is called once, for 7194 alone.
                lstParameterBaseFWCalculation.AddRange(Enumerable.Where(New Integer() {7194}, AddressOf IsDeviceConfigCurrentMcd))

                ' Where calls the named check once per array element and keeps the IDs for which
                ' it returns True, so one ID in an array can pass while another fails. By the
                ' offset, 7158 is csaGain, 7161 is shuntValueCalibration, 7163 is
                ' factorIDc_denominator, 7166 is factor_denominator, 7169 is factor1_denominator
                ' and 7172 is factor2_denominator. The denominators are named here, not the
                ' FW_PARAMETER numerators next to them at 7162, 7165, 7168 and 7171.
                lstParameterBaseFWCalculation.AddRange(Enumerable.Where(New Integer() {7158, 7161, 7163}, AddressOf DoesFrameworkAvailable))
                ' Same first two IDs, with 7166 third. DoesFrameworkAvailable is asked again about
                ' 7158 and 7161 on each of the four calls, and Distinct keeps those two IDs once.
                lstParameterBaseFWCalculation.AddRange(Enumerable.Where(New Integer() {7158, 7161, 7166}, AddressOf DoesFrameworkAvailable))
                ' Third array, with 7169.
                lstParameterBaseFWCalculation.AddRange(Enumerable.Where(New Integer() {7158, 7161, 7169}, AddressOf DoesFrameworkAvailable))
                ' Fourth array, with 7172.
                lstParameterBaseFWCalculation.AddRange(Enumerable.Where(New Integer() {7158, 7161, 7172}, AddressOf DoesFrameworkAvailable))
                ' If this check passes for 7161 while every DoesFrameworkAvailable call fails for
                ' it, 7161 is still in the list.
                lstParameterBaseFWCalculation.AddRange(Enumerable.Where(New Integer() {7161}, AddressOf IsImpulseDetectionDriverSupportAvailable))
                ' 7158 and 7161 appear in all four DoesFrameworkAvailable arrays. If every check
                ' passes, the list holds 1 + 1 + 3 × 4 + 1 = 15 IDs before this line and 8 after
                ' it.
                lstParameterBaseFWCalculation = lstParameterBaseFWCalculation.Distinct().ToList()

                ' Set the Min and Max Values acc to datatype
                oParameterSetDefinition = SetMinMaxDataTypeLimits(oParameterSetDefinition, True)

                ' The list handed to GetFlatParameterStructure is the one returned by
                ' SetMinMaxDataTypeLimits just above, so all three stored tables see the adjusted
                ' limits. The saved debug level is restored right after, so only that one call
                ' runs at level 1.
                Dim iCurrentDebugLevel As Integer = iDefaultDebugLevel
                ' iDefaultDebugLevel is a member, not a local, so the change is visible to any
                ' reader of it until the restore after the Add.
                iDefaultDebugLevel = 1  ' Do not print the following scare "DEBUG" messages
                ' Removing before adding replaces an earlier build of this version instead of
                ' adding a second key. The two tables below follow the same pattern.
                If oParameterSetDefinitionsDict.ContainsKey(FWVersionToBuild) Then
                    ' The Remove happens before GetFlatParameterStructure is called, because the
                    ' call is the argument of the Add that follows.
                    oParameterSetDefinitionsDict.Remove(FWVersionToBuild)
                End If
                ' If GetFlatParameterStructure throws, this version has already been removed from
                ' this table and is not added back, the debug level stays at 1, and the later two
                ' tables keep their old entries.
                oParameterSetDefinitionsDict.Add(FWVersionToBuild, GetFlatParameterStructure(oParameterSetDefinition, FWVersionToBuild))
                ' Restores the saved level.
                iDefaultDebugLevel = iCurrentDebugLevel

                If oParameterSetDefinitions.ContainsKey(FWVersionToBuild) Then
                    ' Drops the nested list of an earlier build of this version.
                    oParameterSetDefinitions.Remove(FWVersionToBuild)
                End If
                ' This is the same list object that was flattened above, so the nested and flat
                ' tables come from one build.
                oParameterSetDefinitions.Add(FWVersionToBuild, oParameterSetDefinition)

                If ParameterBaseFWCalculation.ContainsKey(FWVersionToBuild) Then
                    ' Drops the ID list of an earlier build of this version.
                    ParameterBaseFWCalculation.Remove(FWVersionToBuild)
                End If
                ' The list is stored even when it is empty, which happens when no check above
                ' returned True.
                ParameterBaseFWCalculation.Add(FWVersionToBuild, lstParameterBaseFWCalculation)

            End If

        End Sub

#End Region
    End Class

#Region "Imports"


#End Region


End Namespace
