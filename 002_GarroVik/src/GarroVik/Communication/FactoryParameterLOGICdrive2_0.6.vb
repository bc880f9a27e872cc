Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GarroVik.Communication
Partial Public Class FactoryParameterLOGICdrive2_0

#Region "Convert Helper Functions"


#End Region

#Region "Nested types"

#End Region 'Nested Types

#Region "Fields"

#End Region

#Region "Properties"

#End Region

#Region "Constructors"

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Builds the layout for firmware 0.4.0 and stores it under that version in four dictionaries:
    ''' image size, flat definitions, nested definitions and base-value IDs. Synchronized locks on
    ''' this instance, so two calls on the same object cannot interleave their remove-and-add steps
    ''' or the temporary change to iDefaultDebugLevel. With lazyLoad set, only the image size is
    ''' registered and no definitions are built or replaced.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Sub BuildParameterStructure040(Optional lazyLoad As Boolean = False)
        ' Top-level key for the entry being built. It is set just before each new definition and
        ' then used twice: as the key in oSortedParameters.Add and, as a matching literal, as
        ' PCOrder. The keys run from 0 to 193 with gaps (0, 10, 11, 12, 16 … 190 to 193). A new
        ' entry only needs an unused number between its neighbours, and the existing entries do
        ' not have to be renumbered.
        Dim iParameter As Integer
        ' Key inside the bit list of the complex parameter currently open. The values continue
        ' from the parent's own key: 0 is followed by 1 to 5, 50 by 51 and 52, and 170 by 171 to
        ' 180. In each of the three bit lists the keys therefore sort in the same order as the
        ' Bitoffset values they carry, lowest bit first.
        Dim iBitElement As Integer
        ' Holds the top-level definition being filled. Every plain entry follows the order New,
        ' assign properties, oSortedParameters.Add under iParameter. For the three complex
        ' entries, oParam is created first and stays open while its elements are built in
        ' oBitElement. It is only added after its ParameterList, widths and texts are set in the
        ' finalize block.
        Dim oParam As SParameterDefinition
        ' Holds the bit element being filled. It is used only between a complex parent's creation
        ' and that parent's finalize block. Each element ends with oBitElements.Add under
        ' iBitElement, never with oSortedParameters.Add, so elements reach the sorted layout only
        ' through their parent's ParameterList.
        Dim oBitElement As SParameterDefinition
        ' Points at the bit list of the complex parameter currently open. It is handed to the
        ' parent's ParameterList in each finalize block. Between two complex entries it still
        ' points at the previous parent's list, but nothing is added to it there; the next complex
        ' entry replaces it with a new SortedList first.
        Dim oBitElements As SortedList(Of Integer, SParameterDefinition)
        ' Collects absolute parameter IDs for the base-value dictionary. It is assigned only
        ' inside the full-build branch. With lazyLoad set it stays Nothing and no code in this
        ' method reads it.
        Dim ParameterBaseFWCalculationList As List(Of Integer)
        ' Every ParameterID below is this offset plus a small number, for example 7100 + 92 =
        ' 7192. The combobox step and the base-value lists at the end match on absolute hex IDs,
        ' not on this constant, so changing the offset or any entry's added number breaks those
        ' matches without an error.
        Dim C_ID_OFFSET As Integer = 7100
        ' All four dictionaries are keyed by this Version. A builder for another firmware version
        ' needs its own Version, or it would replace these definitions and be skipped for the
        ' image size.
        Dim firmwareVersion As New Version(0, 4, 0)

        '1. Add the image size for this version
        '-------------------------------------------------------------------------
        If Not dictFactoryImageSizes.ContainsKey(firmwareVersion) Then dictFactoryImageSizes.Add(firmwareVersion, C_FACTORY_IMAGE_SIZE)


        '2. Add the Parametersets
        '-------------------------------------------------------------------------
        'HER FW INHALT
        Dim oSortedParameters As SortedList(Of Integer, SParameterDefinition) = Nothing
        ' The image size above is registered even in lazy mode, and only on the first call for
        ' this version; later calls never change it. The definition dictionaries below are
        ' replaced on every full build.
        If Not lazyLoad Then

            ' A new list for each full build, because the list object itself is stored in
            ' ParameterBaseFWCalculation at the end.
            ParameterBaseFWCalculationList = New List(Of Integer)
            ' Keys of this SortedList set the order of the entries and must be unique, since
            ' SortedList.Add throws ArgumentException on a repeated key. They are not byte
            ' positions: productionInfo_28-31 at key 40 is 32 bits wide, yet the next key is 41.
            ' Every entry sets PCOrder to the same number as its key.
            oSortedParameters = New SortedList(Of Integer, SParameterDefinition)

            '<Complex 7100> app_firmware_identity
            iParameter = 0
            ' Each entry starts from a new definition. Properties not assigned for that entry,
            ' such as the help texts here and on the padding entries, therefore keep their initial
            ' values instead of the previous entry's.
            oParam = New SParameterDefinition
            ' The complex parent takes C_ID_OFFSET + 0 and its five bit elements take + 1 to + 5,
            ' so the identity word occupies one contiguous block of IDs.
            oParam.ParameterID = C_ID_OFFSET + 0
            ' The identity parent is built in two halves. Its name, classification and type are
            ' set here. Then the code leaves oParam open while the five elements are created, and
            ' fills its remaining properties only in the finalize block, just before it is added
            ' under key 0.
            oParam.Description = "app_firmware_identity"
            ' PARAMETER, like most entries. Only the thirteen entries listed at voltageMin use
            ' FW_PARAMETER, and none of the three complex parents or any of their bit elements are
            ' among them.
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            ' COMPLEX marks a definition whose value is split into the bit elements placed in
            ' ParameterList. For this parent, ParameterList is assigned only after all five
            ' elements have been added. Plain PARAMETER entries instead set ParameterList to
            ' Nothing directly after their type.
            oParam.ParameterTypeEn = EnumFWParameterType.COMPLEX
            ' A new SortedList for each complex parameter. The parent keeps a reference to this
            ' list in ParameterList, so sharing one list between two complex parameters would
            ' merge their bit elements.
            oBitElements = New SortedList(Of Integer, SParameterDefinition)


            '<Bit Element 0>productVariant
            iBitElement = 1
            ' Bit element keys live in the parent's own list and do not collide with top-level
            ' keys; as at top level, PCOrder repeats the key.
            oBitElement = New SParameterDefinition
            ' ID 7101. Here the element keys (1 to 5) and the element IDs (7101 to 7105) happen to
            ' share the same small numbers, but the two are unrelated. In the flush-timeout word,
            ' key 51 goes with ID 7175.
            oBitElement.ParameterID = C_ID_OFFSET + 1
            oBitElement.Description = "productVariant"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            ' Every BITELEMENT in this layout sets ParameterList to Nothing, and only COMPLEX
            ' parents hold a list, so the nesting is exactly one level deep.
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            ' Unsigned, like every bit element in this layout. The signed entries are all
            ' top-level: the four ampere entries, the speed, angle and acceleration entries,
            ' rotationsTillSlidingFriction, initialOffset and the four calibration bytes.
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            oBitElement.Bitcount = 4
            ' productVariant occupies bits 0 to 3 of the 32-bit identity word; 4 bits hold 0 to
            ' 15.
            oBitElement.Bitoffset = 0
            ' Min and Max stay 0 on all five identity elements and on their parent, as they do on
            ' most entries. Explicit ranges appear only on a minority, such as maxAcceleration,
            ' csaGain, numberOfPolePairs and the mon_settings trigger levels.
            oBitElement.Min = 0
            oBitElement.Max = 0
            ' Scaling 0, Multiplier 0 and no convert delegates. The identity fields carry plain
            ' integers, and there is no conversion function to call in either direction.
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            ' READ_WRITE access with NO_ACCESS customer visibility. Every definition built in this
            ' method, top-level or bit element, sets CustomerVisibility to NO_ACCESS.
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            ' TextEnglish and TextGerman hold the same English string here, as they do on every
            ' entry in this layout. The help texts, where set, follow the same pattern, and every
            ' GroupNameEnglish and GroupNameGerman is an empty string.
            oBitElement.TextEnglish = "Product Variant"
            oBitElement.TextGerman = "Product Variant"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.PCOrder = 1
            ' A COMBOBOX with a one-item list: STANDARD is the only member offered for the
            ' variant. DefaultValue below is written as the number 0, not as an enum member.
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            oBitElement.ComboboxElements = New List(Of System.Enum) From {enInternalProductVariant_Standard.STANDARD}
            ' EnableComboboxValueInput is True only on the four identity comboboxes. Every other
            ' combobox in this layout sets it to False, and the reserved identity element, a
            ' textbox, leaves it unassigned.
            oBitElement.EnableComboboxValueInput = True
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            oBitElement.DefaultValue = 0
            oBitElements.Add(iBitElement, oBitElement)


            '<Bit Element 1>productType
            iBitElement = 2
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 2
            oBitElement.Description = "productType"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            oBitElement.Bitcount = 12
            ' productType occupies bits 4 to 15; 12 bits hold 0 to 4095.
            oBitElement.Bitoffset = 4
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "Product Type"
            oBitElement.TextGerman = "Product Type"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.PCOrder = 2
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            ' Five productType members: UNKNOWN first, then four DMS members. ComboboxElements is
            ' a List(Of System.Enum), so members of different enum types can fill the same
            ' property on different entries, as the next two elements show.
            oBitElement.ComboboxElements = New List(Of System.Enum) From {enInternalProductType.UNKNOWN,
                                                                          enInternalProductType.DMS_GENERIC,
                                                                          enInternalProductType.DMS_DMD500,
                                                                          enInternalProductType.DMS_DMD660,
                                                                          enInternalProductType.DMS_DMG90}
            oBitElement.EnableComboboxValueInput = True
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' The default of 13 is a raw field value and needs only 4 of the 12 bits available.
            oBitElement.DefaultValue = 13
            oBitElements.Add(iBitElement, oBitElement)


            '<Bit Element 2>firmwareType
            iBitElement = 3
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 3
            oBitElement.Description = "firmwareType"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            oBitElement.Bitcount = 8
            ' firmwareType occupies bits 16 to 23; 8 bits hold 0 to 255.
            oBitElement.Bitoffset = 16
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "Firmware Type"
            oBitElement.TextGerman = "Firmware Type"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.PCOrder = 3
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            ' Six EnumFWPlatformType members for an 8-bit field. As with every combobox list in
            ' this layout, the list holds enum members, while the DefaultValue below is a plain
            ' number.
            oBitElement.ComboboxElements = New List(Of System.Enum) From {Communication.EnumFWPlatformType.UNKNOWN,
                                                                          Communication.EnumFWPlatformType.OFFICE,
                                                                          Communication.EnumFWPlatformType.OFFICE_MODULEKIT,
                                                                          Communication.EnumFWPlatformType.HOME_CARE,
                                                                          Communication.EnumFWPlatformType.HOME_MODULEKIT,
                                                                          Communication.EnumFWPlatformType.HANDSET}
            oBitElement.EnableComboboxValueInput = True
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' The default of 2 is a raw value well inside the 8-bit field.
            oBitElement.DefaultValue = 2
            oBitElements.Add(iBitElement, oBitElement)


            '<Bit Element 3>productLine
            iBitElement = 4
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 4
            oBitElement.Description = "productLine"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            oBitElement.Bitcount = 4
            ' productLine occupies bits 24 to 27; 4 bits hold 0 to 15.
            oBitElement.Bitoffset = 24
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "Product Line"
            oBitElement.TextGerman = "Product Line"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.PCOrder = 4
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            ' Four EnumProductLine members for a 4-bit field, which can hold up to sixteen raw
            ' values.
            oBitElement.ComboboxElements = New List(Of System.Enum) From {Communication.EnumProductLine.UNKNOWN,
                                                                          Communication.EnumProductLine.OFFICE,
                                                                          Communication.EnumProductLine.HOME_CARE,
                                                                          Communication.EnumProductLine.HANDSET}
            oBitElement.EnableComboboxValueInput = True
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' The default of 1 is a raw value inside the 4-bit field.
            oBitElement.DefaultValue = 1
            oBitElements.Add(iBitElement, oBitElement)


            '<Bit Element 4>reserved
            iBitElement = 5
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 5
            ' Although its Description marks it reserved, this element still gets its own ID
            ' (7105), READ_WRITE access and a default of 0, just like the named fields.
            oBitElement.Description = "reserved/unused"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            oBitElement.Bitcount = 4
            ' The reserved nibble at bits 28 to 31 completes the word. Without it, the parent's 32
            ' bits would be only partly described by elements.
            oBitElement.Bitoffset = 28
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "Reserved/Unused"
            oBitElement.TextGerman = "Reserved/Unused"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.PCOrder = 5
            ' The only identity element that is a TEXTBOX rather than a COMBOBOX.
            oBitElement.InputControl = EnumInputControl.TEXTBOX
            ' An empty list rather than Nothing. Every definition built in this method sets
            ' ComboboxElements to a list, including textboxes and checkboxes. That is what lets
            ' the combobox loop at the end call AddRange on an entry's list without checking for
            ' Nothing.
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            oBitElement.DefaultValue = 0
            oBitElements.Add(iBitElement, oBitElement)

            'finalize the complex parameter
            oParam.ParameterList = oBitElements
            ' The parent is unsigned like its elements; its own Min, Max and scaling stay at zero
            ' below.
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' The parent width must equal the span of its elements: 4 + 12 + 8 + 4 + 4 = 32, with
            ' each Bitoffset equal to the previous offset plus its Bitcount.
            oParam.Bitcount = 32
            ' Every top-level entry uses Bitoffset 0. Non-zero offsets appear only on bit
            ' elements, where they are measured inside the parent's word.
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = ""
            oParam.TextGerman = ""
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' The parent has PCOrder 0 and empty display texts; only its elements carry labels.
            oParam.PCOrder = 0
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' The parent's DefaultValue of 0 is not derived from its elements' defaults (0, 13, 2,
            ' 1, 0); each element keeps its own.
            oParam.DefaultValue = 0
            ' Key 0 is the lowest key, so the identity word sorts first in oSortedParameters.
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 1> serial
            iParameter = 10
            oParam = New SParameterDefinition
            ' serial takes C_ID_OFFSET + 6, the next number after the identity block. Beyond this
            ' point IDs no longer follow key order; hardwareRevision at key 11 uses + 73.
            oParam.ParameterID = C_ID_OFFSET + 6
            oParam.Description = "serial"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            ' Unsigned 32 bits give 0 to 4294967295. Summing widths in key order, serial takes
            ' bytes 4 to 7, right after the 4-byte identity word.
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            ' The convert delegates are always paired in this layout. An entry either leaves both
            ' Nothing, as here, or points both at ScaleToFWFunction and ScaleToPCFunction; no
            ' entry sets only one.
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Serial"
            oParam.TextGerman = "Serial"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' A multi-line string literal. Its line breaks and the leading spaces of the
            ' continuation lines are part of the stored help text.
            oParam.HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
            oParam.HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
            oParam.PCOrder = 10
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' The default of 0 is the unused state that the help text allows.
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 2> hardwareRevision 
            iParameter = 11
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 73
            oParam.Description = "hardwareRevision"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte. In key order it sits at byte 8, so the 32 bytes of productionInfo start at
            ' the odd offset 9, and the padding byte at key 41 follows them.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Hardware Revision"
            oParam.TextGerman = "Hardware Revision"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' HelpTextGerman is assigned before HelpTextEnglish here. The two are separate
            ' properties holding the same text, so the order makes no difference.
            oParam.HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
            oParam.HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
            oParam.PCOrder = 11
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' Defaults to revision 1 rather than 0.
            oParam.DefaultValue = 1
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 3> productionInfo_0-3
            iParameter = 12
            ' Eight 32-bit entries at keys 12 to 40, in steps of 4, together hold the 32 bytes
            ' named 0-3 through 28-31. Their IDs step by 4 as well (+7, +11, +15 … +35), so
            ' numbers such as + 8 to + 10 are not assigned anywhere in this method.
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 7
            ' Subtracting 12 from the key gives the first byte named in the Description: key 12 is
            ' 0-3, key 16 is 4-7, and so on up to key 40 for 28-31.
            oParam.Description = "productionInfo_0-3"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Summing widths in key order, the eight words cover bytes 9 to 40: 0-3 at 9 to 12,
            ' 4-7 at 13 to 16, and so on up to 28-31 at 37 to 40. Unlike the other 32-bit entries,
            ' these words do not start on multiples of 4.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            ' The productionInfo entries are the only top-level entries in this version with ACL
            ' READ instead of READ_WRITE.
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_0-3"
            oParam.TextGerman = "ProductionInfo_0-3"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' All eight productionInfo entries carry this same help text, and each has a default
            ' of 0.
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.PCOrder = 12
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 4> productionInfo_4-7
            iParameter = 16
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 11
            oParam.Description = "productionInfo_4-7"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Summing widths in key order, this word spans bytes 13 to 16. Each following
            ' productionInfo word starts four bytes later.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_4-7"
            oParam.TextGerman = "ProductionInfo_4-7"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.PCOrder = 16
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 5> productionInfo_8-11
            iParameter = 20
            oParam = New SParameterDefinition
            ' ID 7115, four above the previous word's 7111, like every step in this run.
            oParam.ParameterID = C_ID_OFFSET + 15
            oParam.Description = "productionInfo_8-11"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 17 to 20 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_8-11"
            oParam.TextGerman = "ProductionInfo_8-11"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.PCOrder = 20
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 6> productionInfo_12-15
            iParameter = 24
            oParam = New SParameterDefinition
            ' ID 7119.
            oParam.ParameterID = C_ID_OFFSET + 19
            oParam.Description = "productionInfo_12-15"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 21 to 24 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_12-15"
            oParam.TextGerman = "ProductionInfo_12-15"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.PCOrder = 24
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 7> productionInfo_16-19
            iParameter = 28
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 23
            oParam.Description = "productionInfo_16-19"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 25 to 28 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_16-19"
            oParam.TextGerman = "ProductionInfo_16-19"
            ' From this entry on, the help texts are assigned before the group names. Each
            ' assignment sets a separate property, so the order has no effect.
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 28
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 8> productionInfo_20-23
            iParameter = 32
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 27
            oParam.Description = "productionInfo_20-23"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 29 to 32 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_20-23"
            oParam.TextGerman = "ProductionInfo_20-23"
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 32
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 9> productionInfo_24-27
            iParameter = 36
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 31
            oParam.Description = "productionInfo_24-27"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 33 to 36 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_24-27"
            oParam.TextGerman = "ProductionInfo_24-27"
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 36
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 10> productionInfo_28-31
            iParameter = 40
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 35
            oParam.Description = "productionInfo_28-31"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 37 to 40. This word ends the 32-byte productionInfo run, so the next entry
            ' starts at the odd byte 41.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "ProductionInfo_28-31"
            oParam.TextGerman = "ProductionInfo_28-31"
            oParam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 40
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Padding> Unused
            iParameter = 41
            ' Summing widths in key order gives 4 + 4 + 1 + 32 = 41 bytes before this entry. This
            ' byte brings the following 16-bit billOfMaterialRevision to 42, a multiple of 2.
            oParam = New SParameterDefinition
            ' ID 7178, one above the BOM revision's 7177, even though this padding comes first in
            ' key order.
            oParam.ParameterID = C_ID_OFFSET + 78
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            ' Every padding entry in this layout uses READ_WRITE, the text "Unused/Padding", no
            ' convert delegates and a default of 0. Only the width (8 or 16 bits), the ID and the
            ' key differ.
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 41
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 11> billOfMaterialRevision
            iParameter = 44
            oParam = New SParameterDefinition
            ' 16 bits hold 0 to 65535. Min and Max of 0 give no range of their own;
            ' SetMinMaxDataTypeLimits near the end is the only later step in this method that
            ' touches Min and Max.
            oParam.ParameterID = C_ID_OFFSET + 77
            oParam.Description = "billOfMaterialRevision"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' In key order this 16-bit field takes bytes 42 and 43, the even offset the padding
            ' byte before it provides.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Bill Of Material Rev"
            oParam.TextGerman = "Bill Of Material Rev"
            ' Help text is set, but no range: Min and Max stay 0.
            oParam.HelpTextEnglish = "Bill Of Material (BOM) Number of Product"
            oParam.HelpTextGerman = "Bill Of Material (BOM) Number of Product"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 44
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Complex 7101/7102> flashWriteAutoFlushTimeout
            iParameter = 50
            oParam = New SParameterDefinition
            ' The flush-timeout word takes ID + 74 for the parent and + 75 and + 76 for its two
            ' elements.
            oParam.ParameterID = C_ID_OFFSET + 74
            oParam.Description = "flashWriteAutoFlushTimeout"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            ' COMPLEX again, with a new bit list. The identity word's list, already held by the
            ' parent stored at key 0, is left as it is.
            oParam.ParameterTypeEn = EnumFWParameterType.COMPLEX
            oBitElements = New SortedList(Of Integer, SParameterDefinition)


            '<Bit Element 0>AutoFlushTimeout
            iBitElement = 51
            oBitElement = New SParameterDefinition
            ' ID 7175. This word's element keys 51 and 52 continue from the parent's key 50.
            oBitElement.ParameterID = C_ID_OFFSET + 75
            oBitElement.Description = "AutoFlushTimeout"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Bits 0 to 14, so the timeout ranges from 0 to 32767 ms. Per the help text, 0 turns
            ' write-back buffering off.
            oBitElement.Bitcount = 15
            oBitElement.Bitoffset = 0
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "AutoFlushTimeout"
            oBitElement.TextGerman = "AutoFlushTimeout"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
            oBitElement.HelpTextGerman = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)"
            oBitElement.PCOrder = 51
            oBitElement.InputControl = EnumInputControl.TEXTBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            ' Unit ms, entered in a textbox with no decimals (NumericPrecision 0).
            oBitElement.Unit = "ms"
            oBitElement.NumericPrecision = 0
            ' The default of 0 is the off state the help text describes. The override flag below
            ' also defaults to 0, and per the help text the timeout only takes effect once that
            ' flag is set.
            oBitElement.DefaultValue = 0
            oBitElements.Add(iBitElement, oBitElement)


            '<Bit Element 1>AutoFlushTimeout Override
            iBitElement = 52
            oBitElement = New SParameterDefinition
            ' ID 7176, the last of the three consecutive IDs 7174 to 7176 used by this word.
            oBitElement.ParameterID = C_ID_OFFSET + 76
            oBitElement.Description = "AutoFlushTimeout Override"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' The override flag is the top bit, bit 15, shown as a checkbox over a single bit.
            oBitElement.Bitcount = 1
            oBitElement.Bitoffset = 15
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "AutoFlushTimeout Override"
            oBitElement.TextGerman = "AutoFlushTimeout Override"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect."
            oBitElement.HelpTextGerman = "A boolean flag that must be set in order for the override to take effect."
            oBitElement.PCOrder = 52
            ' A CHECKBOX over a single bit, so the flag can only be 0 or 1.
            oBitElement.InputControl = EnumInputControl.CHECKBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' Off by default, which leaves the timeout above without effect.
            oBitElement.DefaultValue = 0
            oBitElements.Add(iBitElement, oBitElement)

            'finalize the complex parameter
            oParam.ParameterList = oBitElements
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' 15 + 1 = 16 bits; the parent width must match its elements.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = ""
            oParam.TextGerman = ""
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' PCOrder 50 matches key 50, like every parent and element in this method.
            oParam.PCOrder = 50
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            ' Added under key 50. In key order the 16-bit word takes bytes 44 and 45, after the
            ' 2-byte BOM revision.
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 55
            ' Summed in key order, the widths before this entry come to 46 bytes. These 2 bytes
            ' bring the 32-bit dcAcConversionFactor to 48, a multiple of 4.
            oParam = New SParameterDefinition
            ' ID 7186. The next 16-bit padding, at key 62, uses 7187, so the two paddings have
            ' consecutive IDs even though other entries sit between them in key order.
            oParam.ParameterID = C_ID_OFFSET + 86
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 55
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 19> DC_AC_CONVERSION_FACTOR
            iParameter = 60
            oParam = New SParameterDefinition
            ' ID 7153 (&H1BF1) is listed in three base-value lists at the end, so the added number
            ' 53 must not change.
            oParam.ParameterID = C_ID_OFFSET + 53
            oParam.Description = "dcAcConversionFactor"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' 32 bits unsigned at bytes 48 to 51 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            ' Scaling -16 is shared by the six 32-bit resistance and factor entries and by three
            ' 16-bit entries (motorVoltageConstant and the two motor angles). All of them convert
            ' through the same delegate pair.
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            ' The definition stores delegates to the two shared methods. The same pair is attached
            ' to every scaled entry in this layout, so entries differ only in the Scaling,
            ' Multiplier and width they declare.
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "DC/AC Conversion Factor"
            oParam.TextGerman = "DC/AC Conversion Factor"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' The help text names 2·√2 as the default; the literal below holds it at two decimals.
            oParam.HelpTextEnglish = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)"
            oParam.HelpTextGerman = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)"
            oParam.PCOrder = 60
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 2
            ' 2·√2 ≈ 2.8284; the default keeps two decimals, matching NumericPrecision 2.
            oParam.DefaultValue = 2.82D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 60> MinCurrentSlowDrive
            iParameter = 61
            oParam = New SParameterDefinition
            ' ID 7179 (&H1C0B) appears in the base-value lists, so the added number 79 must not
            ' change.
            oParam.ParameterID = C_ID_OFFSET + 79
            oParam.Description = "minCurrentSlowDrive"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            ' All four ampere entries (minCurrentSlowDrive, currentForMaxAcceleration,
            ' additionalCurrentForStartDriving and startingCurrent) are signed 16-bit fields with
            ' Scaling -9.
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 52 and 53 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -9
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Min Current Slow Drive"
            oParam.TextGerman = "Min Current Slow Drive"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Current needed to make the motor in the column at least turn without load"
            oParam.HelpTextGerman = "Current needed to make the motor in the column at least turn without load"
            oParam.PCOrder = 61
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            ' Unit A with two decimals; every ampere entry uses NumericPrecision 2.
            oParam.Unit = "A"
            oParam.NumericPrecision = 2
            ' A default of 0.8 A, below currentForMaxAcceleration's 1.2 A.
            oParam.DefaultValue = 0.8D
            oSortedParameters.Add(iParameter, oParam)


            '<Padding> Unused
            iParameter = 62
            ' Widths before this entry sum to 54 bytes. These 2 bytes bring the 32-bit
            ' clampToCoilResistanceFactor to 56, a multiple of 4.
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 87
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 62
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 20> clampToCoilResistanceFactor
            iParameter = 63
            oParam = New SParameterDefinition
            ' ID 7180 (&H1C0C) appears in five of the base-value lists.
            oParam.ParameterID = C_ID_OFFSET + 80
            oParam.Description = "clampToCoilResistanceFactor"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 56 to 59 in key order, a multiple of 4 thanks to the padding at key 62.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Clamp To Coil Resistance Factor"
            oParam.TextGerman = "Clamp To Coil Resistance Factor"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' This factor converts the clamp resistances below into the coil resistances at keys
            ' 73 and 74.
            oParam.HelpTextEnglish = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology"
            oParam.HelpTextGerman = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology"
            oParam.PCOrder = 63
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 2
            ' 0.667 is about 2/3; with NumericPrecision 2 it is shown as 0.67.
            oParam.DefaultValue = 0.667D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 21> Motor DC Clamp Resistance
            iParameter = 64
            oParam = New SParameterDefinition
            ' ID 7181 (&H1C0D) appears in the base-value lists alongside the clamp factor.
            oParam.ParameterID = C_ID_OFFSET + 81
            oParam.Description = "motorDcClampResistance"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 60 to 63 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Motor DC Clamp Resistancer"
            oParam.TextGerman = "Motor DC Clamp Resistancer"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "DC Resistance measured between two motor clamps"
            oParam.HelpTextGerman = "DC Resistance measured between two motor clamps"
            oParam.PCOrder = 64
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            ' Unit Ω, shown with two decimals.
            oParam.Unit = "Ω"
            oParam.NumericPrecision = 2
            ' motorDcCoilResistance's default of 0.4355 is a separate literal equal to this value
            ' times 0.67. If this default changes, that one does not follow on its own.
            oParam.DefaultValue = 0.65D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 22> Motor AC Clamp Resistance
            iParameter = 65
            oParam = New SParameterDefinition
            ' ID 7182 (&H1C0E) appears in the base-value lists alongside the clamp factor.
            oParam.ParameterID = C_ID_OFFSET + 82
            oParam.Description = "motorAcClampResistance"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 64 to 67 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Motor AC Clamp Resistancer"
            oParam.TextGerman = "Motor AC Clamp Resistancer"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' The help text gives the measurement formula; the stored value is a single
            ' resistance, scaled like the DC clamp resistance.
            oParam.HelpTextEnglish = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )"
            oParam.HelpTextGerman = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )"
            oParam.PCOrder = 65
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Ω"
            oParam.NumericPrecision = 2
            ' motorAcCoilResistance's default of 0.335 is a separate literal equal to this value
            ' times 0.67, and it does not change if this one does.
            oParam.DefaultValue = 0.5D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 9> CURRENT_FOR_MAX_ACCELERATION
            iParameter = 66
            oParam = New SParameterDefinition
            ' ID 7151 (&H1BEF) appears in one base-value list, together with dcAcConversionFactor,
            ' the clamp factor and the AC clamp resistance.
            oParam.ParameterID = C_ID_OFFSET + 51
            oParam.Description = "currentForMaxAcceleration"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 68 and 69 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -9
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Current for Max Acceleration"
            oParam.TextGerman = "Current for Max Acceleration"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 66
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "A"
            oParam.NumericPrecision = 2
            ' A default of 1.2 A; unlike most entries here, no help text is set.
            oParam.DefaultValue = 1.2D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 23> Additional Current for Starting
            iParameter = 67
            oParam = New SParameterDefinition
            ' ID 7183 (&H1C0F) appears in one base-value list, together with dcAcConversionFactor,
            ' the clamp factor and the DC clamp resistance.
            oParam.ParameterID = C_ID_OFFSET + 83
            oParam.Description = "additionalCurrentForStartDriving"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 70 and 71 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -9
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Additional Current for Start Driving"
            oParam.TextGerman = "Additional Current for Start Driving"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 67
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "A"
            oParam.NumericPrecision = 2
            ' A default of 0.5 A; like currentForMaxAcceleration, this entry sets no help text.
            oParam.DefaultValue = 0.5D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 24> inner Motor Voltage TipTip
            iParameter = 68
            oParam = New SParameterDefinition
            ' ID 7147 (&H1BEB) forms a base-value pair with innerMotorVoltageSpeed. Per the help
            ' texts, the 17.5 V default was measured at that entry's 93 Rev/s, so the two defaults
            ' belong together.
            oParam.ParameterID = C_ID_OFFSET + 47
            oParam.Description = "innerMotorVoltageTipTip"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 72 and 73 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            ' Scaling -10 is shared by every volt entry: this one, voltageMin,
            ' voltageRequiredForAcceleration, upperVccLimit and lowerVccLimit. All are unsigned
            ' 16-bit fields.
            oParam.Scaling = -10
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Inner Motor Voltage TipTip"
            oParam.TextGerman = "Inner Motor Voltage TipTip"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'."
            oParam.HelpTextGerman = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'."
            oParam.PCOrder = 68
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "V"
            oParam.NumericPrecision = 2
            oParam.DefaultValue = 17.5D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 25> inner Motor Voltage Speed
            iParameter = 69
            oParam = New SParameterDefinition
            ' ID 7139 (&H1BE3) is the speed half of the pair listed with innerMotorVoltageTipTip.
            oParam.ParameterID = C_ID_OFFSET + 39
            oParam.Description = "innerMotorVoltageSpeed"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            ' Signed, like the other rotor-speed entries (maxAllowedMotorSpeed and
            ' lowerSpeedLimitForVoltageCalculation).
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 74 and 75 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            ' Scaling -6 is shared by the three Rev/s entries, by maxAcceleration and by the
            ' 32-bit rotationsTillSlidingFriction.
            oParam.Scaling = -6
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Inner Motor VoltageSpeed"
            oParam.TextGerman = "Inner Motor VoltageSpeed"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined."
            oParam.HelpTextGerman = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined."
            oParam.PCOrder = 69
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Rev/s"
            oParam.NumericPrecision = 2
            ' A default of 93 Rev/s, written as an integer literal although the entry shows two
            ' decimals.
            oParam.DefaultValue = 93
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 70> maxAllowedMotorSpeed
            iParameter = 70
            oParam = New SParameterDefinition
            ' ID 7199. In key order it follows 7139, so ParameterID order and key order diverge
            ' here again.
            oParam.ParameterID = C_ID_OFFSET + 99
            oParam.Description = "maxAllowedMotorSpeed"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 76 and 77 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -6
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Max Motor Speed"
            oParam.TextGerman = "Max Motor Speed"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Maximum allowed rotor frequency"
            oParam.HelpTextGerman = "Maximum allowed rotor frequency"
            oParam.PCOrder = 70
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Rev/s"
            oParam.NumericPrecision = 2
            ' A default of 103 Rev/s, 10 above the 93 Rev/s default of innerMotorVoltageSpeed.
            oParam.DefaultValue = 103
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 71> voltageMin
            iParameter = 71
            oParam = New SParameterDefinition
            ' ID 7142.
            oParam.ParameterID = C_ID_OFFSET + 42
            oParam.Description = "voltageMin"
            ' Thirteen entries use FW_PARAMETER: IDs + 42, + 48, + 49, + 52, + 58, + 62, + 65, +
            ' 68, + 71, + 84, + 85, + 93 and + 95. All other entries use PARAMETER.
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 78 and 79 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -10
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Voltage Min"
            oParam.TextGerman = "Voltage Min"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Minimum Voltage used to start turning the motor."
            oParam.HelpTextGerman = "Minimum Voltage used to start turning the motor."
            oParam.PCOrder = 71
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "V"
            oParam.NumericPrecision = 2
            ' With NumericPrecision 2 the default of 0.98249 is shown as 0.98; the extra digits
            ' are kept in the stored default.
            oParam.DefaultValue = 0.98249D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 73> Motor DC Coil Resistance
            iParameter = 73
            oParam = New SParameterDefinition
            ' ID 7184, one above additionalCurrentForStartDriving's 7183.
            oParam.ParameterID = C_ID_OFFSET + 84
            oParam.Description = "motorDcCoilResistance"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 80 to 83 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Motor DC Coil Resistance"
            oParam.TextGerman = "Motor DC Coil Resistance"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Calculated DC Resistance"
            oParam.HelpTextGerman = "Calculated DC Resistance"
            oParam.PCOrder = 73
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Ω"
            oParam.NumericPrecision = 2
            ' 0.4355 = 0.65 × 0.67, the DC clamp default times the clamp factor at its displayed
            ' two decimals. Both inputs appear together as {&H1C0C, &H1C0D} in the base-value
            ' lists.
            oParam.DefaultValue = 0.4355D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 74> Motor AC Coil Resistance
            iParameter = 74
            oParam = New SParameterDefinition
            ' ID 7185, directly after the DC coil resistance's 7184.
            oParam.ParameterID = C_ID_OFFSET + 85
            oParam.Description = "motorAcCoilResistance"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 84 to 87 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Motor AC Coil Resistance"
            oParam.TextGerman = "Motor AC Coil Resistance"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Calculated AC Resistance"
            oParam.HelpTextGerman = "Calculated AC Resistance"
            oParam.PCOrder = 74
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Ω"
            oParam.NumericPrecision = 2
            ' 0.335 = 0.5 × 0.67, the AC clamp default times the clamp factor at two decimals.
            ' Both inputs appear together as {&H1C0C, &H1C0E}.
            oParam.DefaultValue = 0.335D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 75> voltageRequiredForAcceleration
            iParameter = 75
            oParam = New SParameterDefinition
            ' ID 7149.
            oParam.ParameterID = C_ID_OFFSET + 49
            oParam.Description = "voltageRequiredForAcceleration"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 88 and 89 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -10
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Voltage Required For Acceleration"
            oParam.TextGerman = "Voltage Required For Acceleration"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Voltage used for acceleration of actuator"
            oParam.HelpTextGerman = "Voltage used for acceleration of actuator"
            oParam.PCOrder = 75
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "V"
            oParam.NumericPrecision = 2
            ' 1.8817 equals ten times motorVoltageConstant's default of 0.18817. The two are
            ' separate literals, so changing one leaves the other as is.
            oParam.DefaultValue = 1.8817D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 76> MotorVoltageConstant
            iParameter = 76
            oParam = New SParameterDefinition
            ' ID 7148, one below voltageRequiredForAcceleration's 7149, which comes first in key
            ' order.
            oParam.ParameterID = C_ID_OFFSET + 48
            oParam.Description = "motorVoltageConstant"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 90 and 91 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            ' Scaling -16 on a 16-bit unsigned field, the same scaling the 32-bit resistance
            ' entries use.
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Motor Voltage Constant"
            oParam.TextGerman = "Motor Voltage Constant"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Motor voltage constant"
            oParam.HelpTextGerman = "Motor voltage constant"
            oParam.PCOrder = 76
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Vs/Rev"
            ' NumericPrecision 5, so the default of 0.18817 is shown in full.
            oParam.NumericPrecision = 5
            oParam.DefaultValue = 0.18817D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 77> StartingCurrent
            iParameter = 77
            oParam = New SParameterDefinition
            ' ID 7152, FW_PARAMETER.
            oParam.ParameterID = C_ID_OFFSET + 52
            oParam.Description = "startingCurrent"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 92 and 93 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -9
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Starting Current"
            oParam.TextGerman = "Starting Current"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Voltage used for acceleration of actuator"
            oParam.HelpTextGerman = "Voltage used for acceleration of actuator"
            oParam.PCOrder = 77
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "A"
            oParam.NumericPrecision = 2
            ' A default of 0.614 A.
            oParam.DefaultValue = 0.614D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 78> LowerSpeedLimitForVoltageCalculation
            iParameter = 78
            oParam = New SParameterDefinition
            ' ID 7145.
            oParam.ParameterID = C_ID_OFFSET + 45
            oParam.Description = "lowerSpeedLimitForVoltageCalculation"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 94 and 95 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = -6
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            ' The displayed label differs from the Description; searching for either name finds
            ' this entry.
            oParam.TextEnglish = "Speed Limit For Constant PWM"
            oParam.TextGerman = "Speed Limit For Constant PWM"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit."
            oParam.HelpTextGerman = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit."
            oParam.PCOrder = 78
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Rev/s"
            oParam.NumericPrecision = 2
            ' A default of 30 Rev/s.
            oParam.DefaultValue = 30
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 79> MAX_ACCELERATION
            iParameter = 79
            oParam = New SParameterDefinition
            ' ID 7156.
            oParam.ParameterID = C_ID_OFFSET + 56
            oParam.Description = "maxAcceleration"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 96 and 97 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            ' One of the few entries with an explicit range, 0.2 to 512; the default of 0.625 lies
            ' inside it.
            oParam.Min = 0.2D
            oParam.Max = 512
            oParam.Scaling = -6
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Max Acceleration"
            oParam.TextGerman = "Max Acceleration"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice)."
            oParam.HelpTextGerman = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice)."
            oParam.PCOrder = 79
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "Rev/s*ms"
            ' Three decimals, so the default of 0.625 is shown without rounding.
            oParam.NumericPrecision = 3
            oParam.DefaultValue = 0.625D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 80> Optimal Motor Angle
            iParameter = 80
            oParam = New SParameterDefinition
            ' ID 7157, next after maxAcceleration's 7156.
            oParam.ParameterID = C_ID_OFFSET + 57
            oParam.Description = "optimalMotorAngle"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 98 and 99 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' The range 0 to 359.9 stays below a full 360° turn; the default of 13.73292 lies
            ' inside it.
            oParam.Max = 359.9D
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Optimal Motor Angle"
            oParam.TextGerman = "Optimal Motor Angle"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference."
            oParam.HelpTextGerman = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference."
            oParam.PCOrder = 80
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "°"
            ' Three decimals for degrees, so 13.73292 is shown as 13.733.
            oParam.NumericPrecision = 3
            oParam.DefaultValue = 13.73292D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 81> Additional Motor Angle
            iParameter = 81
            oParam = New SParameterDefinition
            ' ID 7198.
            oParam.ParameterID = C_ID_OFFSET + 98
            oParam.Description = "additionalMotorAngleForLowSpeed"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 100 and 101 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' The same 0 to 359.9 range as optimalMotorAngle; the default of 65.88 lies inside it.
            oParam.Max = 359.9D
            oParam.Scaling = -16
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Additional LowSpd Motor Angle"
            oParam.TextGerman = "Additional LowSpd Motor Angle"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in from controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed"
            oParam.HelpTextGerman = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in from controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed"
            oParam.PCOrder = 81
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "°"
            oParam.NumericPrecision = 3
            ' Per the help text, one third of this angle (21.96° with the default) applies from
            ' two thirds of the desired speed and then fades out.
            oParam.DefaultValue = 65.88D
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 82
            oParam = New SParameterDefinition
            ' Widths before this entry sum to 102 bytes. These 2 bytes bring the 32-bit
            ' rotationsTillSlidingFriction to 104, a multiple of 4.
            oParam.ParameterID = C_ID_OFFSET + 124
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 82
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 115> rotationsTillSlidingFriction
            iParameter = 83
            oParam = New SParameterDefinition
            ' ID 7200.
            oParam.ParameterID = C_ID_OFFSET + 100
            oParam.Description = "rotationsTillSlidingFriction"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Signed 32 bits at bytes 104 to 107 in key order.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' The range is 0 to 200 revolutions; the default of 3 lies inside it.
            oParam.Max = 200
            oParam.Scaling = -6
            ' One of only two entries with a non-zero Multiplier; the other is bdrvDeadTime with
            ' 10.
            oParam.Multiplier = 1000
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "rotationsTillSlidingFriction"
            oParam.TextGerman = "rotationsTillSlidingFriction"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Maximum allowed rotor frequency"
            oParam.HelpTextGerman = "Maximum allowed rotor frequency"
            oParam.PCOrder = 83
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            ' Unit rev with no decimals.
            oParam.Unit = "rev"
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 3
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 136> csaGain
            iParameter = 90
            oParam = New SParameterDefinition
            ' ID 7158 (&H1BF6) appears in all four factor lists at the end. The explicit range 10
            ' to 20 covers the default of 20.
            oParam.ParameterID = C_ID_OFFSET + 58
            oParam.Description = "csaGain"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 108 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 10
            oParam.Max = 20
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Csa Gain"
            oParam.TextGerman = "Csa Gain"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Gain for current sense amplifier"
            oParam.HelpTextGerman = "Gain for current sense amplifier"
            oParam.PCOrder = 90
            ' A combobox of two EnumCSAGainValues members, matching the explicit Min 10 and Max
            ' 20.
            oParam.InputControl = EnumInputControl.COMBOBOX
            ' False here, as on every combobox outside the identity word.
            oParam.EnableComboboxValueInput = False
            oParam.ComboboxElements = New List(Of System.Enum) From {EnumCSAGainValues.Gain_10, EnumCSAGainValues.Gain_20}
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' The default of 20 is the upper end of the range.
            oParam.DefaultValue = 20
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 91
            oParam = New SParameterDefinition
            ' Widths before this entry sum to 109 bytes. This byte brings the 16-bit initialOffset
            ' to 110, a multiple of 2.
            oParam.ParameterID = C_ID_OFFSET + 59
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 91
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 92> initialOffset
            iParameter = 92
            oParam = New SParameterDefinition
            ' ID 7160.
            oParam.ParameterID = C_ID_OFFSET + 60
            oParam.Description = "initialOffset"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' Bytes 110 and 111 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Signed 16-bit storage with a percentage range of 0 to 100; the default is 40.
            oParam.Max = 100
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Initial Offset"
            oParam.TextGerman = "Initial Offset"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Initial offset value of current sense amplifier."
            oParam.HelpTextGerman = "Initial offset value of current sense amplifier."
            oParam.PCOrder = 92
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            ' Unit %, no decimals.
            oParam.Unit = "%"
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 40
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 93> shuntValueCalibration
            iParameter = 93
            oParam = New SParameterDefinition
            ' ID 7161 (&H1BF9) appears in every factor list and again on its own in the last one.
            oParam.ParameterID = C_ID_OFFSET + 61
            oParam.Description = "shuntValueCalibration"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 112 and 113 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 20
            ' Scaling -12; no other entry in this layout uses it.
            oParam.Scaling = -12
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Shunt Value Calibration"
            oParam.TextGerman = "Shunt Value Calibration"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
            oParam.HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors."
            oParam.PCOrder = 93
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            ' Unit mΩ with five decimals.
            oParam.Unit = "mΩ"
            oParam.NumericPrecision = 5
            ' A default of 3.5 within the 0 to 20 range.
            oParam.DefaultValue = 3.5D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 94> factorIDc_numerator
            iParameter = 94
            oParam = New SParameterDefinition
            ' ID 7162. Each numerator pairs with the denominator one ID above it: 7162/7163,
            ' 7165/7166, 7168/7169 and 7171/7172. The base-value lists at the end contain the four
            ' denominators but none of the numerators.
            oParam.ParameterID = C_ID_OFFSET + 62
            oParam.Description = "factorIDc_numerator"
            ' FW_PARAMETER, like all four numerators; all four denominators are PARAMETER.
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 114 and 115 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            ' The numerators have convert delegates despite Scaling 0 and Multiplier 0, while
            ' their denominators have none.
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "FactorIDc Numerator"
            oParam.TextGerman = "FactorIDc Numerator"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current."
            oParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current."
            oParam.PCOrder = 94
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' Per the help text of the paired denominator, the factor is 292 / 2^13 = 292 / 8192 ≈
            ' 0.0356 with the defaults.
            oParam.DefaultValue = 292
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 95> factorIDc_denominator
            iParameter = 95
            oParam = New SParameterDefinition
            ' The stored 8-bit value is an exponent, per the help text: 13 means a denominator of
            ' 8192. ID 7163 (&H1BFB) appears in a base-value list.
            oParam.ParameterID = C_ID_OFFSET + 63
            oParam.Description = "factorIDc_denominator"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 116 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            ' No convert delegates; like the other denominators, the stored byte is used as is.
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "FactorIDc Denominator"
            oParam.TextGerman = "FactorIDc Denominator"
            oParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 95
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 13
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 96
            oParam = New SParameterDefinition
            ' Widths before this entry sum to 117 bytes. This byte brings the 16-bit
            ' factor_numerator to 118, a multiple of 2.
            oParam.ParameterID = C_ID_OFFSET + 64
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 96
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 89> factor_numerator
            iParameter = 97
            oParam = New SParameterDefinition
            ' ID 7165.
            oParam.ParameterID = C_ID_OFFSET + 65
            oParam.Description = "factor_numerator"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 118 and 119 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Factor Numerator"
            oParam.TextGerman = "Factor Numerator"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
            oParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
            oParam.PCOrder = 97
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' With the defaults the factor is 285 / 2^3 = 35.625.
            oParam.DefaultValue = 285
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 90> factor_denominator
            iParameter = 98
            oParam = New SParameterDefinition
            ' ID 7166 (&H1BFE) appears in a base-value list with csaGain and
            ' shuntValueCalibration.
            oParam.ParameterID = C_ID_OFFSET + 66
            oParam.Description = "factor_denominator"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 120 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Factor Denominator"
            oParam.TextGerman = "Factor Denominator"
            oParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 98
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' Per the help text the stored 3 means 2^3 = 8. Changing it to 2 would double the
            ' factor from 35.625 to 71.25 with the default numerator of 285.
            oParam.DefaultValue = 3
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 99
            oParam = New SParameterDefinition
            ' Widths before this entry sum to 121 bytes. This byte brings the 16-bit
            ' factor1_numerator to 122.
            oParam.ParameterID = C_ID_OFFSET + 67
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 99
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 89> factor1_numerator
            iParameter = 100
            oParam = New SParameterDefinition
            ' ID 7168.
            oParam.ParameterID = C_ID_OFFSET + 68
            oParam.Description = "factor1_numerator"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 122 and 123 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Factor1 Numerator"
            oParam.TextGerman = "Factor1 Numerator"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
            oParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere."
            oParam.PCOrder = 100
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' With the defaults the factor is 4464 / 2^6 = 69.75.
            oParam.DefaultValue = 4464
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 90> factor1_denominator
            iParameter = 101
            oParam = New SParameterDefinition
            ' ID 7169 (&H1C01) appears in a base-value list with csaGain and
            ' shuntValueCalibration.
            oParam.ParameterID = C_ID_OFFSET + 69
            oParam.Description = "factor1_denominator"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 124 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Factor1 Denominator"
            oParam.TextGerman = "Factor1 Denominator"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.PCOrder = 101
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' 6 means 2^6 = 64. Raising it to 7 would halve the factor from 69.75 to 34.875 with
            ' the default numerator of 4464.
            oParam.DefaultValue = 6
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 102
            oParam = New SParameterDefinition
            ' Widths before this entry sum to 125 bytes. This byte brings the 16-bit
            ' factor2_numerator to 126.
            oParam.ParameterID = C_ID_OFFSET + 70
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 102
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 89> factor2_numerator
            iParameter = 103
            oParam = New SParameterDefinition
            ' ID 7171.
            oParam.ParameterID = C_ID_OFFSET + 71
            oParam.Description = "factor2_numerator"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 126 and 127 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Factor2 Numerator"
            oParam.TextGerman = "Factor2 Numerator"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
            oParam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS."
            oParam.PCOrder = 103
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' With the defaults the factor is 1578 / 2^5 = 49.3125.
            oParam.DefaultValue = 1578
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 90> factor2_denominator
            iParameter = 104
            oParam = New SParameterDefinition
            ' ID 7172 (&H1C04) appears in a base-value list with csaGain and
            ' shuntValueCalibration.
            oParam.ParameterID = C_ID_OFFSET + 72
            oParam.Description = "factor2_denominator"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 128 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Factor2 Denominator"
            oParam.TextGerman = "Factor2 Denominator"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
            oParam.PCOrder = 104
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' 5 means 2^5 = 32, giving 1578 / 32 = 49.3125 with the default numerator.
            oParam.DefaultValue = 5
            oSortedParameters.Add(iParameter, oParam)

            ' <Padding> Unused
            iParameter = 105
            oParam = New SParameterDefinition
            ' ID 7190.
            oParam.ParameterID = C_ID_OFFSET + 90
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 129. Summing widths in key order, it brings numberOfPolePairs to
            ' byte 130, where a run of single-byte fields begins.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 105
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 110> Number of Pole Pairs
            iParameter = 110
            oParam = New SParameterDefinition
            ' ID 7191.
            oParam.ParameterID = C_ID_OFFSET + 91
            oParam.Description = "numberOfPolePairs"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 130 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 1
            ' Min 1 keeps zero pole pairs out; Max 255 is the top of an unsigned 8-bit value.
            oParam.Max = 255
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Number Of Pole Pairs"
            oParam.TextGerman = "Number Of Pole Pairs"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Number of pole pairs of rotor of the motor."
            oParam.HelpTextGerman = "Number of pole pairs of rotor of the motor."
            oParam.PCOrder = 110
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' A default of 2 pole pairs, inside the 1 to 255 range.
            oParam.DefaultValue = 2
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 120> bdrvChargeCurrent_bdrvIchargeTrimSelector
            iParameter = 120
            oParam = New SParameterDefinition
            ' ID 7192 (&H1C18) is what the combobox loop and the first base-value line match on,
            ' so the added number 92 must not change.
            oParam.ParameterID = C_ID_OFFSET + 92
            oParam.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 131 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Max 59 bounds the raw selector byte, well below the 255 the byte could hold.
            oParam.Max = 59
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Bridge Driver Charge Current"
            oParam.TextGerman = "Bridge Driver Charge Current"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
            oParam.HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
            oParam.PCOrder = 120
            oParam.InputControl = EnumInputControl.COMBOBOX
            ' EnableComboboxValueEnter and DisableComboboxShowValue appear only on the two
            ' bridge-driver selectors in this layout, as does ComboboxTextFormat.
            oParam.EnableComboboxValueInput = False
            oParam.EnableComboboxValueEnter = True
            oParam.DisableComboboxShowValue = True
            ' "Current_" is removed before underscores become the decimal separator; in the other
            ' order, the underscore after "Current" would turn into a separator too. A name such
            ' as Current_1_5mA becomes 1.5 or 1,5, depending on NumberFormatInfo.CurrentInfo,
            ' which is read each time the lambda runs, not when this layout is built.
            oParam.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            ' Left empty here; the loop after the last entry adds every EnumChargeDischargeCurrent
            ' value by matching ID 7192.
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "mA"
            oParam.NumericPrecision = 0
            ' A default of 25, the same as the discharge selector.
            oParam.DefaultValue = 25
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 121> bdrvIchargeFullRange
            iParameter = 121
            oParam = New SParameterDefinition
            ' ID 7193, FW_PARAMETER.
            oParam.ParameterID = C_ID_OFFSET + 93
            oParam.Description = "bdrvChargeCurrent_bdrvIchargeFullRange"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 132 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' A full-range flag of 0 or 1 kept in a whole byte.
            oParam.Max = 1
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "bdrvIchargeFullRange"
            oParam.TextGerman = "bdrvIchargeFullRange"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' The help texts are set explicitly to empty strings, only here and on the discharge
            ' full-range flag. Other entries without help text leave the properties unassigned.
            oParam.HelpTextEnglish = ""
            oParam.HelpTextGerman = ""
            oParam.PCOrder = 121
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 122> bdrvDischargeCurrent_bdrvIdischargeTrimSelector
            iParameter = 122
            oParam = New SParameterDefinition
            ' ID 7194 (&H1C1A) is matched by the combobox loop and the second base-value line, so
            ' the added number 94 must not change.
            oParam.ParameterID = C_ID_OFFSET + 94
            oParam.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 133 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Max 59, the same bound as the charge selector.
            oParam.Max = 59
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Bridge Driver Discharge Current"
            oParam.TextGerman = "Bridge Driver Discharge Current"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
            oParam.HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
            oParam.PCOrder = 122
            oParam.InputControl = EnumInputControl.COMBOBOX
            ' The same combobox flags as the charge selector, so the two lists behave alike.
            oParam.EnableComboboxValueInput = False
            oParam.EnableComboboxValueEnter = True
            oParam.DisableComboboxShowValue = True
            ' Same formatting as the charge selector; keep the two lambdas identical so both lists
            ' read alike.
            oParam.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
            ' Filled by the loop after the last entry, which matches ID 7194.
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = "mA"
            oParam.NumericPrecision = 0
            ' A default of 25, matching the charge selector.
            oParam.DefaultValue = 25
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 123> bdrvIdischargeFullRange
            iParameter = 123
            oParam = New SParameterDefinition
            ' ID 7195, FW_PARAMETER like the charge full-range flag at 7193.
            oParam.ParameterID = C_ID_OFFSET + 95
            oParam.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange"
            oParam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 134 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 1
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "bdrvIdischargeFullRange"
            oParam.TextGerman = "bdrvIdischargeFullRange"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = ""
            oParam.HelpTextGerman = ""
            oParam.PCOrder = 123
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 124> bdrvDeadTime
            iParameter = 124
            oParam = New SParameterDefinition
            ' ID 7196.
            oParam.ParameterID = C_ID_OFFSET + 96
            oParam.Description = "bdrvDeadTime"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 135 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' 25.5 × 10 = 255, the largest unsigned 8-bit value; the default of 3.6 corresponds to
            ' 36 on the same multiplier.
            oParam.Max = 25.5D
            oParam.Scaling = 0
            ' One of only two non-zero Multiplier values; here it is 10, and
            ' rotationsTillSlidingFriction uses 1000.
            oParam.Multiplier = 10
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Dead Time"
            oParam.TextGerman = "Dead Time"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
            oParam.HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment."
            oParam.PCOrder = 124
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            ' The unit string is shown as written.
            oParam.Unit = "0.5µs"
            ' One decimal place, matching the 0.1 steps that Multiplier 10 allows in a byte.
            oParam.NumericPrecision = 1
            oParam.DefaultValue = 3.6D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 130> production test mode
            iParameter = 130
            oParam = New SParameterDefinition
            ' ID 7197.
            oParam.ParameterID = C_ID_OFFSET + 97
            oParam.Description = "productionTestMode"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 136 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Max 255 allows every value of the unsigned byte.
            oParam.Max = 255
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Production Test Mode"
            oParam.TextGerman = "Production Test Mode"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)"
            oParam.HelpTextGerman = "Selects specific production test mode (0 to disable production test support)"
            oParam.PCOrder = 130
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' Per the help text, the default of 0 disables production test support.
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 131
            oParam = New SParameterDefinition
            ' ID 7188, between the IDs of the 16-bit paddings (7186, 7187) and the bridge-driver
            ' run.
            oParam.ParameterID = C_ID_OFFSET + 88
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 137. In key order it brings sensorType and invertSensor to bytes
            ' 138 and 139, so speedFactorSlow starts at 140.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 131
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 140> sensorType
            iParameter = 140
            oParam = New SParameterDefinition
            ' ID 7201.
            oParam.ParameterID = C_ID_OFFSET + 101
            oParam.Description = "sensorType"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 138 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 255
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Sensor Type"
            oParam.TextGerman = "Sensor Type"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
            oParam.HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero)."
            oParam.PCOrder = 140
            oParam.InputControl = EnumInputControl.COMBOBOX
            ' Three EnumSensorType members: NONE, SINGLE and DUAL.
            oParam.ComboboxElements = New List(Of System.Enum) From {EnumSensorType.NONE, EnumSensorType.SINGLE, EnumSensorType.DUAL}
            oParam.EnableComboboxValueInput = False
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' A raw default of 2.
            oParam.DefaultValue = 2
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 141> invertSensor
            iParameter = 141
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 102
            oParam.Description = "invertSensor"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 139 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' A checkbox over an 8-bit field; Max 1 limits it to 0 and 1.
            oParam.Max = 1
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Invert Sensor"
            oParam.TextGerman = "Invert Sensor"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
            oParam.HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa."
            oParam.PCOrder = 141
            ' A checkbox for 0 or 1 stored in a whole byte.
            oParam.InputControl = EnumInputControl.CHECKBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' Enabled by default.
            oParam.DefaultValue = 1
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 142> speedFactorSlow
            iParameter = 142
            oParam = New SParameterDefinition
            ' ID 7203.
            oParam.ParameterID = C_ID_OFFSET + 103
            oParam.Description = "speedFactorSlow"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 140 and 141 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 100
            ' Scaling -7 is shared with factFromLastSpeed1Imp and factFromLastSpeed2Imp.
            oParam.Scaling = -7
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Speed Factor Slow Mode"
            oParam.TextGerman = "Speed Factor Slow Mode"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
            oParam.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
            oParam.PCOrder = 142
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            ' EnableComboboxValueInput is set to False on this textbox, as on most of the entries
            ' that follow.
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "%"
            oParam.NumericPrecision = 3
            oParam.DefaultValue = 0.95D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 143> speedFactorFast
            iParameter = 143
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 104
            oParam.Description = "speedFactorFast"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 142 and 143 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 100
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Speed Factor Fast Mode"
            oParam.TextGerman = "Speed Factor Fast Mode"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
            oParam.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode."
            oParam.PCOrder = 143
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "%"
            oParam.NumericPrecision = 3
            ' A default of 0.95, the same as speedFactorSlow.
            oParam.DefaultValue = 0.95D
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 144> impulseTimeoutInTicks
            iParameter = 144
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 105
            oParam.Description = "impulseTimeoutInTicks"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 144 and 145 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Max 1000 is well below the 65535 the 16-bit field can hold.
            oParam.Max = 1000
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Impulse Timeout"
            oParam.TextGerman = "Impulse Timeout"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
            oParam.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
            oParam.PCOrder = 144
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "ms"
            oParam.NumericPrecision = 2
            ' A default of 800, inside the 0 to 1000 range.
            oParam.DefaultValue = 800
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 145> impulseTimeoutAfterStartInTicks
            iParameter = 145
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 106
            oParam.Description = "impulseTimeoutAfterStartInTicks"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 146 and 147 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Max 65535 is the full unsigned 16-bit range.
            oParam.Max = 65535
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Impulse Timeout After Start"
            oParam.TextGerman = "Impulse Timeout After Start"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
            oParam.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected."
            oParam.PCOrder = 145
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "ms"
            oParam.NumericPrecision = 2
            oParam.DefaultValue = 1200
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 146> directionMismatchTimeoutInTicks
            iParameter = 146
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 107
            oParam.Description = "directionMismatchTimeoutInTicks"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 148 and 149 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 65535
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Direction Mismatch Timeout"
            oParam.TextGerman = "Direction Mismatch Timeout"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Direction mismatch timeout"
            oParam.HelpTextGerman = "Direction mismatch timeout"
            oParam.PCOrder = 146
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "ms"
            oParam.NumericPrecision = 2
            ' A default of 3000.
            oParam.DefaultValue = 3000
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 147> factAdaptiveTimeoutOn
            iParameter = 147
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 108
            oParam.Description = "factAdaptiveTimeoutOn"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 150 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 1
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Adaptive Timeout"
            oParam.TextGerman = "Adaptive Timeout"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
            oParam.HelpTextGerman = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'."
            oParam.PCOrder = 147
            ' A checkbox with Max 1.
            oParam.InputControl = EnumInputControl.CHECKBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' Enabled by default, so per the help text the adaptive threshold applies.
            oParam.DefaultValue = 1
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 148> factAdaptiveTimeout
            iParameter = 148
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 109
            oParam.Description = "factAdaptiveTimeout"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 151 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' With 8 bits and Scaling -3, Max 31.87 lies just below 255 / 2^3 = 31.875.
            oParam.Max = 31.87D
            oParam.Scaling = -3
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Factor Adaptive Timeout"
            oParam.TextGerman = "Factor Adaptive Timeout"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
            oParam.HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed."
            oParam.PCOrder = 148
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "ms"
            oParam.NumericPrecision = 3
            ' A default of 2, inside the 0 to 31.87 range.
            oParam.DefaultValue = 2
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 149> minSpeedFastMode
            iParameter = 149
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 110
            oParam.Description = "minSpeedFastMode"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 152 and 153 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Max 255 on a 16-bit field, so the range is narrower than the width.
            oParam.Max = 255
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Min Speed Fast Mode"
            oParam.TextGerman = "Min Speed Fast Mode"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
            oParam.HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1)."
            oParam.PCOrder = 149
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "imp/s"
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 25
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 150> factFromLastSpeed1
            iParameter = 150
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 111
            ' The Description ends in Imp; the label says 1st Imp.
            oParam.Description = "factFromLastSpeed1Imp"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 154 and 155 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 100
            oParam.Scaling = -7
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Fact From Last Speed - 1st Imp"
            oParam.TextGerman = "Fact From Last Speed - 1st Imp"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
            oParam.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen."
            oParam.PCOrder = 150
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "%"
            oParam.NumericPrecision = 2
            ' A default of 10; the second-impulse factor defaults to 25.
            oParam.DefaultValue = 10
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 151> factFromLastSpeed2
            iParameter = 151
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 112
            oParam.Description = "factFromLastSpeed2Imp"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 156 and 157 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 100
            oParam.Scaling = -7
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Fact From Last Speed - 2nd Imp"
            oParam.TextGerman = "Fact From Last Speed - 2nd Imp"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
            oParam.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration"
            oParam.PCOrder = 151
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "%"
            oParam.NumericPrecision = 2
            ' A default of 25.
            oParam.DefaultValue = 25
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 152> sleepModeSampleDelay
            iParameter = 152
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 113
            oParam.Description = "sleepModeSampleDelay"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 158 and 159 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Sleep Mode Sample Delay"
            oParam.TextGerman = "Sleep Mode Sample Delay"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
            oParam.HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied."
            oParam.PCOrder = 152
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "µs"
            oParam.NumericPrecision = 0
            ' A default of 2001 µs.
            oParam.DefaultValue = 2001
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 153> impulsesPerMechanicalRevolution
            iParameter = 153
            oParam = New SParameterDefinition
            oParam.ParameterID = C_ID_OFFSET + 114
            oParam.Description = "impulsesPerMechanicalRevolution"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 160 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Impulses per Mech Rev"
            oParam.TextGerman = "Impulses per Mech Rev"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Conversion factor from impulses to motor revolutions"
            oParam.HelpTextGerman = "Conversion factor from impulses to motor revolutions"
            oParam.PCOrder = 153
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "imp/rev"
            oParam.NumericPrecision = 0
            ' A default of 2 impulses per revolution.
            oParam.DefaultValue = 2
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 154
            oParam = New SParameterDefinition
            ' Widths before this entry sum to 161 bytes. This byte and the 16-bit padding after it
            ' bring the total to 164.
            oParam.ParameterID = C_ID_OFFSET + 115
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 154
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Padding> Unused
            iParameter = 155
            oParam = New SParameterDefinition
            ' From 164 bytes, the four 8-bit calibration entries end at 168, so the 32-bit
            ' mon_settings word starts at a multiple of 4.
            oParam.ParameterID = C_ID_OFFSET + 136
            oParam.Description = "Unused/Padding"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 162 and 163. Its ID, 7236 (7100 + 136), is the highest ID used in this layout.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Unused/Padding"
            oParam.TextGerman = "Unused/Padding"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.PCOrder = 155
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 160> calibrationValuesVcp.offset
            iParameter = 160
            oParam = New SParameterDefinition
            ' ID 7216. The four calibration bytes take 7216 to 7219, and the entries after
            ' mon_settings take 7220 to 7223.
            oParam.ParameterID = C_ID_OFFSET + 116
            oParam.Description = "calibrationValuesVcp.offset"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            ' Signed 8 bits hold -128 to 127; a default of 0 applies no correction.
            oParam.SignedEn = EnumSigned.SIGNED
            ' One byte at byte 164 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "VCP Offset"
            oParam.TextGerman = "VCP Offset"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement"
            oParam.HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement"
            oParam.PCOrder = 160
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 161> calibrationValuesVcp.gain
            iParameter = 161
            oParam = New SParameterDefinition
            ' ID 7217.
            oParam.ParameterID = C_ID_OFFSET + 117
            oParam.Description = "calibrationValuesVcp.gain"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' One byte at byte 165 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "VCP Gain"
            oParam.TextGerman = "VCP Gain"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement"
            oParam.HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement"
            oParam.PCOrder = 161
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 162> calibrationValuesVmon.offset
            iParameter = 162
            oParam = New SParameterDefinition
            ' ID 7218.
            oParam.ParameterID = C_ID_OFFSET + 118
            oParam.Description = "calibrationValuesVmon.offset"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' One byte at byte 166 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Vmon Offset"
            oParam.TextGerman = "Vmon Offset"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement"
            oParam.HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement"
            oParam.PCOrder = 162
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 163> calibrationValuesVmon.gain
            iParameter = 163
            oParam = New SParameterDefinition
            ' ID 7219.
            oParam.ParameterID = C_ID_OFFSET + 119
            oParam.Description = "calibrationValuesVmon.gain"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.SIGNED
            ' One byte at byte 167 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Vmon Gain"
            oParam.TextGerman = "Vmon Gain"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement"
            oParam.HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement"
            oParam.PCOrder = 163
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            ' A default of 0, like the other three calibration bytes.
            oParam.DefaultValue = 0
            oSortedParameters.Add(iParameter, oParam)

            '<Complex 366> mcalmeasurementcore_mon_settings
            iParameter = 170
            oParam = New SParameterDefinition
            ' mon_settings takes ID + 125 for the parent and + 126 to + 135 for its ten elements.
            oParam.ParameterID = C_ID_OFFSET + 125
            ' The Description names the register word. As with the other parents, the display
            ' texts set in the finalize block are empty.
            oParam.Description = "mcalmeasurementcore_mon_settings"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            ' COMPLEX, with a new bit list for the ten elements.
            oParam.ParameterTypeEn = EnumFWParameterType.COMPLEX
            oBitElements = New SortedList(Of Integer, SParameterDefinition)


            '<Bit Element 0> calibEnable
            iBitElement = 171
            oBitElement = New SParameterDefinition
            ' ID 7226.
            oBitElement.ParameterID = C_ID_OFFSET + 126
            oBitElement.Description = "calibEnable"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' One bit.
            oBitElement.Bitcount = 1
            ' calibEnable is bit 0 of the 32-bit word.
            oBitElement.Bitoffset = 0
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "calibEnable"
            oBitElement.TextGerman = "calibEnable"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel."
            oBitElement.PCOrder = 171
            ' A checkbox over one bit.
            oBitElement.InputControl = EnumInputControl.CHECKBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' Enabled by default.
            oBitElement.DefaultValue = 1
            oBitElements.Add(iBitElement, oBitElement)


            '<Bit Element 1> outputFilterSelect
            iBitElement = 172
            oBitElement = New SParameterDefinition
            ' ID 7227.
            oBitElement.ParameterID = C_ID_OFFSET + 127
            oBitElement.Description = "outputFilterSelect"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            oBitElement.Bitcount = 1
            ' outputFilterSelect is bit 1.
            oBitElement.Bitoffset = 1
            oBitElement.Min = 0
            oBitElement.Max = 0
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "outputFilterSelect"
            oBitElement.TextGerman = "outputFilterSelect"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel."
            oBitElement.PCOrder = 172
            oBitElement.InputControl = EnumInputControl.CHECKBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' Enabled by default.
            oBitElement.DefaultValue = 1
            oBitElements.Add(iBitElement, oBitElement)


            '<Bit Element 2> lowerTriggerLevel
            iBitElement = 173
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 128
            oBitElement.Description = "lowerTriggerLevel"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Eight bits inside the 32-bit word.
            oBitElement.Bitcount = 8
            ' Bits 2 to 9. The range 24 to 226 is narrower than the 0 to 255 the field can hold,
            ' and the default of 115 lies inside it.
            oBitElement.Bitoffset = 2
            oBitElement.Min = 24
            oBitElement.Max = 226
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "lowerTriggerLevel"
            oBitElement.TextGerman = "lowerTriggerLevel"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            ' The continuation lines of this literal start at column 0, so unlike the indented
            ' help literals they add no leading spaces.
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
            oBitElement.PCOrder = 173
            oBitElement.InputControl = EnumInputControl.TEXTBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            oBitElement.DefaultValue = 115
            oBitElements.Add(iBitElement, oBitElement)

            '<Bit Element 3> upperTriggerLevel
            iBitElement = 174
            oBitElement = New SParameterDefinition
            ' ID 7229.
            oBitElement.ParameterID = C_ID_OFFSET + 129
            oBitElement.Description = "upperTriggerLevel"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            oBitElement.Bitcount = 8
            ' Bits 10 to 17, with the same 24 to 226 range. The default of 145 sits above the
            ' lower trigger's 115.
            oBitElement.Bitoffset = 10
            oBitElement.Min = 24
            ' The same 24 to 226 range as the lower trigger level.
            oBitElement.Max = 226
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "upperTriggerLevel"
            oBitElement.TextGerman = "upperTriggerLevel"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
            oBitElement.PCOrder = 174
            oBitElement.InputControl = EnumInputControl.TEXTBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            oBitElement.DefaultValue = 145
            oBitElements.Add(iBitElement, oBitElement)

            '<Bit Element 4> filterCoefficients
            iBitElement = 175
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 130
            oBitElement.Description = "filterCoefficients"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Two bits.
            oBitElement.Bitcount = 2
            ' Bits 18 and 19; two bits give exactly the four weights listed.
            oBitElement.Bitoffset = 18
            oBitElement.Min = 0
            oBitElement.Max = 3
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "filterCoefficients"
            oBitElement.TextGerman = "filterCoefficients"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal."
            oBitElement.PCOrder = 175
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            ' Four EnumFilterCoefficientsWeights members, one for each value of the two-bit field.
            oBitElement.ComboboxElements = New List(Of System.Enum) From {EnumFilterCoefficientsWeights.ONE_HALF, EnumFilterCoefficientsWeights.ONE_QUARTER, EnumFilterCoefficientsWeights.ONE_EIGHTH, EnumFilterCoefficientsWeights.ONE_SIXTEENTH}
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' A raw default of 2.
            oBitElement.DefaultValue = 2
            oBitElements.Add(iBitElement, oBitElement)

            '<Bit Element 5> lowerTriggerTime
            iBitElement = 176
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 131
            oBitElement.Description = "lowerTriggerTime"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Three bits.
            oBitElement.Bitcount = 3
            ' Bits 20 to 22. Three bits hold 0 to 7, matching Max, and 1 << 7 = 128 samples.
            oBitElement.Bitoffset = 20
            oBitElement.Min = 0
            oBitElement.Max = 7
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "lowerTriggerTime"
            oBitElement.TextGerman = "lowerTriggerTime"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
            oBitElement.PCOrder = 176
            oBitElement.InputControl = EnumInputControl.TEXTBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' Per the help text, 0 means one sample.
            oBitElement.DefaultValue = 0
            oBitElements.Add(iBitElement, oBitElement)

            '<Bit Element 6> lowerHysteresis
            iBitElement = 177
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 132
            oBitElement.Description = "lowerHysteresis"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Two bits.
            oBitElement.Bitcount = 2
            ' Bits 23 and 24; four hysteresis choices fit two bits.
            oBitElement.Bitoffset = 23
            oBitElement.Min = 0
            oBitElement.Max = 3
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "lowerHysteresis"
            oBitElement.TextGerman = "lowerHysteresis"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold"
            oBitElement.PCOrder = 177
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            ' Four EnumHysteresis members for the two-bit field.
            oBitElement.ComboboxElements = New List(Of System.Enum) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' A raw default of 1.
            oBitElement.DefaultValue = 1
            oBitElements.Add(iBitElement, oBitElement)

            '<Bit Element 7> upperTriggerTime
            iBitElement = 178
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 133
            oBitElement.Description = "upperTriggerTime"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Three bits.
            oBitElement.Bitcount = 3
            ' Bits 25 to 27, 0 to 7 like the lower trigger time.
            oBitElement.Bitoffset = 25
            oBitElement.Min = 0
            oBitElement.Max = 7
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "upperTriggerTime"
            oBitElement.TextGerman = "upperTriggerTime"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)"
            oBitElement.PCOrder = 178
            oBitElement.InputControl = EnumInputControl.TEXTBOX
            oBitElement.ComboboxElements = New List(Of System.Enum)
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' Per the help text, 0 means one sample.
            oBitElement.DefaultValue = 0
            oBitElements.Add(iBitElement, oBitElement)

            '<Bit Element 8> upperHysteresis
            iBitElement = 179
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 134
            oBitElement.Description = "upperHysteresis"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Two bits.
            oBitElement.Bitcount = 2
            ' Bits 28 and 29.
            oBitElement.Bitoffset = 28
            oBitElement.Min = 0
            oBitElement.Max = 3
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "upperHysteresis"
            oBitElement.TextGerman = "upperHysteresis"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold"
            oBitElement.PCOrder = 179
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            oBitElement.ComboboxElements = New List(Of System.Enum) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' A raw default of 1, matching lowerHysteresis.
            oBitElement.DefaultValue = 1
            oBitElements.Add(iBitElement, oBitElement)

            '<Bit Element 9> measurementMode
            iBitElement = 180
            oBitElement = New SParameterDefinition
            oBitElement.ParameterID = C_ID_OFFSET + 135
            oBitElement.Description = "measurementMode"
            oBitElement.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oBitElement.ParameterTypeEn = EnumFWParameterType.BITELEMENT
            oBitElement.ParameterList = Nothing
            oBitElement.SignedEn = EnumSigned.UNSIGNED
            ' Two bits.
            oBitElement.Bitcount = 2
            ' Bits 30 and 31. Max 2 keeps the raw value 3 out, and the list offers three modes.
            oBitElement.Bitoffset = 30
            oBitElement.Min = 0
            oBitElement.Max = 2
            oBitElement.Scaling = 0
            oBitElement.Multiplier = 0
            oBitElement.ACL = EnumAccessControl.READ_WRITE
            oBitElement.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oBitElement.ConvertFunctionToFW = Nothing
            oBitElement.ConvertFunctionToPC = Nothing
            oBitElement.TextEnglish = "measurementMode"
            oBitElement.TextGerman = "measurementMode"
            oBitElement.GroupNameEnglish = ""
            oBitElement.GroupNameGerman = ""
            oBitElement.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
            oBitElement.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal"
            oBitElement.PCOrder = 180
            oBitElement.InputControl = EnumInputControl.COMBOBOX
            ' Three EnumMeasurementMode members.
            oBitElement.ComboboxElements = New List(Of System.Enum) From {EnumMeasurementMode.UPPER_LOWER_VOLT_LMT, EnumMeasurementMode.LOWER_VOLT_LIMIT, EnumMeasurementMode.UPPER_VOLT_LIMIT}
            oBitElement.EnableComboboxValueInput = False
            oBitElement.Unit = ""
            oBitElement.NumericPrecision = 0
            ' A raw default of 0.
            oBitElement.DefaultValue = 0
            oBitElements.Add(iBitElement, oBitElement)

            'finalize the complex parameter
            oParam.ParameterList = oBitElements
            ' Unsigned, like the other two parents.
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' 1 + 1 + 8 + 8 + 2 + 3 + 2 + 3 + 2 + 2 = 32, so the elements tile the word with no
            ' gaps or overlaps.
            oParam.Bitcount = 32
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 0
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = ""
            oParam.TextGerman = ""
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            ' PCOrder 170 matches key 170.
            oParam.PCOrder = 170
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.Unit = ""
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 0
            ' Summing widths in key order, the word takes bytes 168 to 171.
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 190> upperVccLimit
            iParameter = 190
            oParam = New SParameterDefinition
            ' ID 7220.
            oParam.ParameterID = C_ID_OFFSET + 120
            oParam.Description = "upperVccLimit"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 172 and 173 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            ' The range 0 to 100 V covers the default of 31 here and of 15 on the lower limit.
            oParam.Min = 0
            oParam.Max = 100
            ' Scaling -10, like the other volt entries.
            oParam.Scaling = -10
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Upper Vcc Limit"
            oParam.TextGerman = "Upper Vcc Limit"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Upper VCC voltage limit for fault triggering. It's used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]"
            oParam.HelpTextGerman = "Upper VCC voltage limit for fault triggering. It's used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]"
            oParam.PCOrder = 190
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "V"
            ' NumericPrecision 0, while the other volt entries use 2.
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 31
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 191> lowerVccLimit
            iParameter = 191
            oParam = New SParameterDefinition
            ' ID 7221.
            oParam.ParameterID = C_ID_OFFSET + 121
            oParam.Description = "lowerVccLimit"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 174 and 175 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            oParam.Max = 100
            oParam.Scaling = -10
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "Lower Vcc Limit"
            oParam.TextGerman = "Lower Vcc Limit"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Lower VCC voltage limit for fault triggering. It's the lower limit for a working microcontroller."
            oParam.HelpTextGerman = "Lower VCC voltage limit for fault triggering. It's the lower limit for a working microcontroller."
            oParam.PCOrder = 191
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "V"
            oParam.NumericPrecision = 0
            ' A default of 15 V, below the upper limit's 31 V.
            oParam.DefaultValue = 15
            oSortedParameters.Add(iParameter, oParam)

            '<Parameter 192> boot Error Detection Timeout
            iParameter = 192
            oParam = New SParameterDefinition
            ' ID 7222.
            oParam.ParameterID = C_ID_OFFSET + 122
            oParam.Description = "bootErrorDetectionTimeout"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' Bytes 176 and 177 in key order.
            oParam.Bitcount = 16
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' Max 10000 ms stays under the 65535 a 16-bit field can hold; the default is 5000.
            oParam.Max = 10000
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            ' No convert delegates.
            oParam.ConvertFunctionToFW = Nothing
            oParam.ConvertFunctionToPC = Nothing
            oParam.TextEnglish = "Boot Error Detection Time"
            oParam.TextGerman = "Boot Error Detection Time"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage."
            oParam.HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage."
            oParam.PCOrder = 192
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "ms"
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 5000
            oSortedParameters.Add(iParameter, oParam)


            '<Parameter 193> lockInAmpMaxAmplitude
            iParameter = 193
            oParam = New SParameterDefinition
            ' ID 7223.
            oParam.ParameterID = C_ID_OFFSET + 123
            oParam.Description = "lockInAmpMaxAmplitude"
            oParam.ParamClassificationEn = EnumParameterClassification.PARAMETER
            oParam.ParameterTypeEn = EnumFWParameterType.PARAMETER
            oParam.ParameterList = Nothing
            oParam.SignedEn = EnumSigned.UNSIGNED
            ' One byte at byte 178 in key order.
            oParam.Bitcount = 8
            oParam.Bitoffset = 0
            oParam.Min = 0
            ' A percentage from 0 to 100 kept in 8 bits; the default is 14.
            oParam.Max = 100
            oParam.Scaling = 0
            oParam.Multiplier = 0
            oParam.ACL = EnumAccessControl.READ_WRITE
            oParam.CustomerVisibility = EnumAccessControl.NO_ACCESS
            ' Convert delegates are attached here even though Scaling and Multiplier are both 0.
            oParam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
            oParam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
            oParam.TextEnglish = "lockInAmpMaxAmplitude"
            oParam.TextGerman = "lockInAmpMaxAmplitude"
            oParam.GroupNameEnglish = ""
            oParam.GroupNameGerman = ""
            oParam.HelpTextEnglish = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
            oParam.HelpTextGerman = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering."
            oParam.PCOrder = 193
            oParam.InputControl = EnumInputControl.TEXTBOX
            oParam.ComboboxElements = New List(Of System.Enum)
            oParam.EnableComboboxValueInput = False
            oParam.Unit = "%"
            oParam.NumericPrecision = 0
            oParam.DefaultValue = 14
            ' The last entry. Summing widths in key order, the layout covers 179 bytes, 0 to 178.
            oSortedParameters.Add(iParameter, oParam)

            'set combobox elements
            For Each kvp In oSortedParameters
                ' Fills the two COMBOBOX entries that were left with empty lists, matched by
                ' absolute ID. &H1C18 = 7192 = C_ID_OFFSET + 92,
                ' bdrvChargeCurrent_bdrvIchargeTrimSelector at key 120. &H1C1A = 7194 =
                ' C_ID_OFFSET + 94, the discharge selector at key 122. Only top-level entries are
                ' searched, so a combobox inside a complex parameter would never match here. If
                ' either entry's added number changes, the loop finds nothing, raises no error and
                ' leaves an empty combobox.
                If kvp.Value.ParameterID = &H1C18I Or kvp.Value.ParameterID = &H1C1AI Then
                    ' Enum.GetValues returns an untyped Array, hence the Cast before ToList; the
                    ' values come in ascending order of their underlying numbers. The target lists
                    ' are created new on every full build, so repeated builds do not stack
                    ' duplicate items.
                    kvp.Value.ComboboxElements.AddRange(System.Enum.GetValues(GetType(EnumChargeDischargeCurrent)).Cast(Of System.Enum).ToList)
                End If
            Next

            'add values which have a base fw value assigned for the categorization of the category summary
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1C18I})).Where(Function(param As Integer) True))
            ' The first two lines add 7192 and 7194, the two bridge-driver trim selectors. The
            ' split into separate AddRange calls is lost once Distinct runs; only membership and
            ' first-occurrence order survive. Across all the lines, 33 IDs go in and 17 distinct
            ' IDs come out. Every literal here is an absolute ID, so renumbering an entry above
            ' means updating its hex value in these lists as well.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1C1AI})).Where(Function(param As Integer) True))

            ' 7153 dcAcConversionFactor, 7179 minCurrentSlowDrive, 7180
            ' clampToCoilResistanceFactor, 7181 motorDcClampResistance.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF1I, &H1C0BI, &H1C0CI, &H1C0DI})).Where(Function(param As Integer) True))
            ' 7180 clampToCoilResistanceFactor and 7181 motorDcClampResistance; both IDs are
            ' already in the list from the line above.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1C0CI, &H1C0DI})).Where(Function(param As Integer) True))
            ' 7180 clampToCoilResistanceFactor and 7182 motorAcClampResistance.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1C0CI, &H1C0EI})).Where(Function(param As Integer) True))
            ' 7153 dcAcConversionFactor, 7151 currentForMaxAcceleration, 7180
            ' clampToCoilResistanceFactor, 7182 motorAcClampResistance.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF1I, &H1BEFI, &H1C0CI, &H1C0EI})).Where(Function(param As Integer) True))
            ' 7147 innerMotorVoltageTipTip and 7139 innerMotorVoltageSpeed, the measured voltage
            ' and the speed it was taken at.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BEBI, &H1BE3I})).Where(Function(param As Integer) True))
            ' 7153 dcAcConversionFactor, 7183 additionalCurrentForStartDriving, 7180
            ' clampToCoilResistanceFactor, 7181 motorDcClampResistance.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF1I, &H1C0FI, &H1C0CI, &H1C0DI})).Where(Function(param As Integer) True))
            ' 7158 csaGain, 7161 shuntValueCalibration, 7163 factorIDc_denominator. csaGain and
            ' the shunt value recur in the next three lines, and each line pairs them with a
            ' different denominator.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF6I, &H1BF9I, &H1BFBI})).Where(Function(param As Integer) True))
            ' 7166 factor_denominator together with csaGain and shuntValueCalibration.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF6I, &H1BF9I, &H1BFEI})).Where(Function(param As Integer) True))
            ' 7169 factor1_denominator together with csaGain and shuntValueCalibration.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF6I, &H1BF9I, &H1C01I})).Where(Function(param As Integer) True))
            ' 7172 factor2_denominator together with csaGain and shuntValueCalibration.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF6I, &H1BF9I, &H1C04I})).Where(Function(param As Integer) True))
            ' 7161 shuntValueCalibration is already present from the lines above, so after
            ' Distinct this line changes nothing.
            ParameterBaseFWCalculationList.AddRange((New List(Of Integer)({&H1BF9I})).Where(Function(param As Integer) True))

            'remove duplicates
            ParameterBaseFWCalculationList = ParameterBaseFWCalculationList.Distinct.ToList

            'assign min/max values due to the defined data type
            oSortedParameters = SetMinMaxDataTypeLimits(oSortedParameters, True)

            'add the flat parameter structure
            Dim oldDebugLevel = iDefaultDebugLevel
            ' The level is forced to 1 only around GetFlatParameterStructure. The restore is not
            ' in a Finally block, so if flattening throws, the level stays at 1. In that case the
            ' flat entry for this version has also already been removed, while the nested entry
            ' and base-value list still hold the previous build.
            iDefaultDebugLevel = 1
            ' Removing first lets the Add on the next line store the new build when this version
            ' is already present, so a full rebuild always replaces the earlier definitions. The
            ' image size, by contrast, is only ever added once.
            If oParameterSetDefinitionsDict.ContainsKey(firmwareVersion) Then oParameterSetDefinitionsDict.Remove(firmwareVersion)
            ' Flattening receives the list returned by SetMinMaxDataTypeLimits, so the flat
            ' structure sees the limits assigned by that pass and not the raw zeros written above.
            oParameterSetDefinitionsDict.Add(firmwareVersion, GetFlatParameterStructure(oSortedParameters, firmwareVersion))

            'restore standard debug level
            iDefaultDebugLevel = oldDebugLevel

            'add the old structure to the list
            If oParameterSetDefinitions.ContainsKey(firmwareVersion) Then oParameterSetDefinitions.Remove(firmwareVersion)
            ' The nested structure stored here is the same list object that was just flattened, so
            ' the flat and nested forms describe the same build.
            oParameterSetDefinitions.Add(firmwareVersion, oSortedParameters)

            'update the base fw value structures
            If ParameterBaseFWCalculation.ContainsKey(firmwareVersion) Then ParameterBaseFWCalculation.Remove(firmwareVersion)
            ' Stores the deduplicated list. A new list is created on every full build, so entries
            ' stored for earlier builds are never altered.
            ParameterBaseFWCalculation.Add(firmwareVersion, ParameterBaseFWCalculationList)

        End If
    End Sub


#End Region 'Methods

#Region "Events"

#End Region 'Events

End Class
End Namespace
