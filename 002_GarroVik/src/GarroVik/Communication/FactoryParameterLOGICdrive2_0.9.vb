' Builds and registers the parameter definitions for application version 1.2.0, as one private
' method of a partial class that implements IFactoryParameter. The factory image size for that
' version is recorded on every call. Unless lazyLoad is set, the method also assembles a
' SortedList tree of SParameterDefinition entries. Some entries are COMPLEX words whose BITELEMENT
' children split that word into bit fields. After building, it fills two comboboxes from an enum,
' gathers the IDs that CheckIfValueBaseFW accepts, and passes the tree through
' SetMinMaxDataTypeLimits. It then stores three results under the version key: a flattened
' structure, the tree itself and the base-FW ID list. The Synchronized attribute makes calls on
' one instance run one at a time, so two rebuilds cannot interleave their dictionary updates or
' the debug-level swap.
#Region " Imports "

Option Strict On
Option Explicit On
Option Infer Off


Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Globalization
Imports System.Runtime.CompilerServices

#End Region

Namespace GarroVik.Communication

    Partial Public Class FactoryParameterLOGICdrive2_0
        Implements IFactoryParameter


#Region "Private Functions"

        ''' <summary>
        ''' Build Parameter structure for Application 1.2.0 (Build: 7100)
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Private Sub BuildParameterStructure120(Optional lazyLoad As Boolean = False)

            ' Base for every ParameterID built below: each entry uses BUILD_NUMBER plus a fixed
            ' offset, so the IDs here run from 7100 (offset 0) to 7262 (offset 162), and no offset
            ' is used twice. The post-processing section writes IDs as literals such as 7192, 7194
            ' and 7139 to 7183 rather than deriving them from this variable, so changing the base
            ' would leave those lists pointing at IDs that no entry carries.
            Dim BUILD_NUMBER As Integer = 7100
            ' Key for all four per-version maps written by this method. The three-argument
            ' constructor leaves Revision at -1, so this key equals any other Version(1, 2, 0) by
            ' value but not Version(1, 2, 0, 0). Lookups elsewhere must therefore use a three-part
            ' version to find what is stored here.
            Dim CurrentApp As New System.Version(1, 2, 0)
            ' Runs before the lazyLoad test, so even a lazy call registers the image size for
            ' 1.2.0. The ContainsKey guard means a repeated call keeps the size recorded first and
            ' never tries to add the same key a second time.
            If Not dictFactoryImageSizes.ContainsKey(CurrentApp) Then dictFactoryImageSizes.Add(CurrentApp, C_FACTORY_IMAGE_SIZE)

            ' When lazyLoad is True the method ends here. No definitions are built, and anything
            ' already stored for 1.2.0 in the three definition maps stays untouched. With the
            ' default False, everything below is rebuilt from scratch and replaces the earlier
            ' entries.
            If lazyLoad = False Then
                ' Gathers the IDs from the candidate lists near the end that CheckIfValueBaseFW
                ' accepts. Repeats are allowed while filling and are removed by the Distinct step,
                ' and the finished list is stored per version in ParameterBaseFWCalculation.
                Dim baseFWParameterIds As New List(Of Integer)
                ' Top-level definition list for this version. SortedList enumerates by key, so the
                ' order of the Add calls below does not matter, and adding a key twice throws
                ' ArgumentException. Every key in this method equals its entry's PCOrder; the keys
                ' are positions, not ParameterIDs. The variable is later reassigned from
                ' SetMinMaxDataTypeLimits, and that returned list is what gets flattened and
                ' stored.
                Dim PSetDef As SortedList(Of Integer, SParameterDefinition)
                ' Holds the caller's iDefaultDebugLevel while the field is lowered to 1 around the
                ' flattening call, so it can be put back afterwards.
                Dim iDebugLevel As Integer

                ' The first entry (key 0, ID 7100) is a 32-bit COMPLEX word. Its five BITELEMENT
                ' children cover it without gaps: 4 bits at offset 0, 12 at 4, 8 at 16, 4 at 24
                ' and 4 at 28 (4+12+8+4+4 = 32). Placing the child defaults at those offsets gives
                ' 0 + 13·2^4 + 2·2^16 + 1·2^24 + 0 = 208 + 131072 + 16777216 = 16908496. The
                ' parent's own DefaultValue stays 0. Four children are comboboxes with
                ' EnableComboboxValueInput True, and the fifth is a plain textbox.
                PSetDef = New SortedList(Of Integer, SParameterDefinition)

                'Add New 
                PSetDef.Add(0, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 0, _
                                   .Description = "app_firmware_identity", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.COMPLEX, _
                                   .ParameterList = New SortedList(Of Integer, SParameterDefinition) From { _
                                          {1, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 1, _
                                                                   .Description = "productVariant", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 4, _
                                                                   .Bitoffset = 0, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Product Variant", _
                                                                   .TextGerman = "Product Variant", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .PCOrder = 1, _
                                                                   .InputControl = EnumInputControl.COMBOBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]) From {enInternalProductVariant_Standard.STANDARD}, _
                                                                   .EnableComboboxValueInput = True, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {2, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 2, _
                                                                   .Description = "productType", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 12, _
                                                                   .Bitoffset = 4, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Product Type", _
                                                                   .TextGerman = "Product Type", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .PCOrder = 2, _
                                                                   .InputControl = EnumInputControl.COMBOBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]) From {enInternalProductType.UNKNOWN, enInternalProductType.DMS_GENERIC, enInternalProductType.DMS_DMD500, enInternalProductType.DMS_DMD660, enInternalProductType.DMS_DMG90}, _
                                                                   .EnableComboboxValueInput = True, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 13}
                                          }, _
                                          {3, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 3, _
                                                                   .Description = "firmwareType", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 8, _
                                                                   .Bitoffset = 16, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Firmware Type", _
                                                                   .TextGerman = "Firmware Type", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .PCOrder = 3, _
                                                                   .InputControl = EnumInputControl.COMBOBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]) From {EnumFWPlatformType.UNKNOWN, EnumFWPlatformType.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, EnumFWPlatformType.HOME_CARE, EnumFWPlatformType.HOME_MODULEKIT, EnumFWPlatformType.HANDSET}, _
                                                                   .EnableComboboxValueInput = True, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 2}
                                          }, _
                                          {4, New SParameterDefinition With { _
                                                                  .ParameterID = BUILD_NUMBER + 4, _
                                                                  .Description = "productLine", _
                                                                  .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                  .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                  .ParameterList = Nothing, _
                                                                  .SignedEn = EnumSigned.UNSIGNED, _
                                                                  .Bitcount = 4, _
                                                                  .Bitoffset = 24, _
                                                                  .Min = 0, _
                                                                  .Max = 0, _
                                                                  .Scaling = 0, _
                                                                  .Multiplier = 0, _
                                                                  .ACL = EnumAccessControl.READ_WRITE, _
                                                                  .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                  .ConvertFunctionToFW = Nothing, _
                                                                  .ConvertFunctionToPC = Nothing, _
                                                                  .TextEnglish = "Product Line", _
                                                                  .TextGerman = "Product Line", _
                                                                  .GroupNameEnglish = "", _
                                                                  .GroupNameGerman = "", _
                                                                  .PCOrder = 4, _
                                                                  .InputControl = EnumInputControl.COMBOBOX, _
                                                                  .ComboboxElements = New List(Of [Enum]) From {EnumProductLine.UNKNOWN, EnumProductLine.OFFICE, EnumProductLine.HOME_CARE, EnumProductLine.HANDSET}, _
                                                                  .EnableComboboxValueInput = True, _
                                                                  .Unit = "", _
                                                                  .NumericPrecision = 0, _
                                                                  .DefaultValue = 1}
                                          }, _
                                          {5, New SParameterDefinition With { _
                                                                  .ParameterID = BUILD_NUMBER + 5, _
                                                                  .Description = "reserved/unused", _
                                                                  .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                  .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                  .ParameterList = Nothing, _
                                                                  .SignedEn = EnumSigned.UNSIGNED, _
                                                                  .Bitcount = 4, _
                                                                  .Bitoffset = 28, _
                                                                  .Min = 0, _
                                                                  .Max = 0, _
                                                                  .Scaling = 0, _
                                                                  .Multiplier = 0, _
                                                                  .ACL = EnumAccessControl.READ_WRITE, _
                                                                  .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                  .ConvertFunctionToFW = Nothing, _
                                                                  .ConvertFunctionToPC = Nothing, _
                                                                  .TextEnglish = "Reserved/Unused", _
                                                                  .TextGerman = "Reserved/Unused", _
                                                                  .GroupNameEnglish = "", _
                                                                  .GroupNameGerman = "", _
                                                                  .PCOrder = 5, _
                                                                  .InputControl = EnumInputControl.TEXTBOX, _
                                                                  .ComboboxElements = New List(Of [Enum]), _
                                                                  .Unit = "", _
                                                                  .NumericPrecision = 0, _
                                                                  .DefaultValue = 0}
                                          }
                                          }, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "", _
                                   .TextGerman = "", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 0, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 10, ID 7106. Offset 6 directly follows the five identity children (offsets 1
                ' to 5). This is a 32-bit unsigned PARAMETER with no converter functions and a
                ' default of 0. The help texts are joined with ControlChars.NewLine, and each
                ' continuation string begins with literal spaces, so those spaces become part of
                ' the stored text.
                PSetDef.Add(10, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 6, _
                                   .Description = "serial", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Serial", _
                                   .TextGerman = "Serial", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. " & ControlChars.NewLine & _
                                                    "                                It may be left unused (zero) in case the firmware supports another means of unique identification " & ControlChars.NewLine & _
                                                    "                                (such as falling back on a hardware-supplied device unique ID).", _
                                    .HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. " & ControlChars.NewLine & _
                                                    "                                It may be left unused (zero) in case the firmware supports another means of unique identification " & ControlChars.NewLine & _
                                                    "                                (such as falling back on a hardware-supplied device unique ID)." _
                                   , _
                                   .PCOrder = 10, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 11 but offset 73 (ID 7173). Offsets do not follow key order anywhere in this
                ' method, so a new entry needs an offset not yet taken rather than the next number
                ' after its neighbour. This is an 8-bit unsigned field with a default of 1, and
                ' both Min and Max are 0. HelpTextGerman is assigned before HelpTextEnglish;
                ' initializer order makes no difference because the two are independent
                ' properties.
                PSetDef.Add(11, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 73, _
                                   .Description = "hardwareRevision", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Hardware Revision", _
                                   .TextGerman = "Hardware Revision", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment." & ControlChars.NewLine & _
                                                    "                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware " & ControlChars.NewLine & _
                                                    "                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, " & ControlChars.NewLine & _
                                                    "                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)", _
                                   .HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment." & ControlChars.NewLine & _
                                                    "                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware " & ControlChars.NewLine & _
                                                    "                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, " & ControlChars.NewLine & _
                                                    "                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)" _
                                   , _
                                   .PCOrder = 11, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 1}
                               )

                ' First of eight production-information words. They use keys 12 to 40 in steps of
                ' 4 and offsets 7 to 35 in steps of 4, so key minus offset is 5 for all eight.
                ' These eight are the only definitions in this method with ACL READ; every other
                ' entry is READ_WRITE. The eight 32-bit words add up to 8 × 4 = 32 bytes, matching
                ' the byte ranges 0-3 to 28-31 in their descriptions.
                PSetDef.Add(12, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 7, _
                                   .Description = "productionInfo_0-3", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_0-3", _
                                   .TextGerman = "ProductionInfo_0-3", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                    .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                   , _
                                   .PCOrder = 12, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 16, ID 7111. Same shape as the previous word; only the ID, key, PCOrder and
                ' texts change. Keeping the step of four in both key and offset keeps each chunk's
                ' numbers in line with its byte range. A new entry between chunks would have to
                ' use a key from 13 to 15.
                PSetDef.Add(16, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 11, _
                                   .Description = "productionInfo_4-7", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_4-7", _
                                   .TextGerman = "ProductionInfo_4-7", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                 .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                   , _
                                   .PCOrder = 16, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 20, ID 7115, covering bytes 8 to 11. This is read-only, 32-bit unsigned,
                ' with no converters and a default of 0, like the other production-information
                ' words.
                PSetDef.Add(20, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 15, _
                                   .Description = "productionInfo_8-11", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_8-11", _
                                   .TextGerman = "ProductionInfo_8-11", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                 .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                   , _
                                   .PCOrder = 20, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 24, ID 7119, covering bytes 12 to 15. The field layout is the same as the
                ' neighbouring chunks; only the numbering and the texts differ.
                PSetDef.Add(24, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 19, _
                                   .Description = "productionInfo_12-15", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_12-15", _
                                   .TextGerman = "ProductionInfo_12-15", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                    .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                 .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                   , _
                                   .PCOrder = 24, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 28, ID 7123, covering bytes 16 to 19. The help texts are assigned before the
                ' group names here, unlike the earlier chunks. Object-initializer order has no
                ' effect because the properties are independent.
                PSetDef.Add(28, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 23, _
                                   .Description = "productionInfo_16-19", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_16-19", _
                                   .TextGerman = "ProductionInfo_16-19", _
                                   .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                  , _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 28, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 32, ID 7127, covering bytes 20 to 23. This is the same read-only 32-bit
                ' layout; offset 27 keeps the step of four after offset 23.
                PSetDef.Add(32, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 27, _
                                   .Description = "productionInfo_20-23", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_20-23", _
                                   .TextGerman = "ProductionInfo_20-23", _
                                   .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                  , _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 32, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 36, ID 7131, covering bytes 24 to 27. This is the seventh of the eight
                ' read-only words.
                PSetDef.Add(36, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 31, _
                                   .Description = "productionInfo_24-27", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_24-27", _
                                   .TextGerman = "ProductionInfo_24-27", _
                                   .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                  , _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 36, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 40, ID 7135, covering bytes 28 to 31, the last production-information word.
                ' Key 41 follows immediately with a padding entry, so the next free key in this
                ' range is 42.
                PSetDef.Add(40, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 35, _
                                   .Description = "productionInfo_28-31", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "ProductionInfo_28-31", _
                                   .TextGerman = "ProductionInfo_28-31", _
                                   .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", _
                                .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number." _
                                  , _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 40, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Padding entry, key 41, ID 7178. It is 8-bit unsigned, READ_WRITE, with no
                ' converters and a default of 0. Like every padding entry in this method it has
                ' its own ID, so removing it changes the set of definitions that are flattened and
                ' stored for 1.2.0.
                PSetDef.Add(41, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 78, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 41, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 44, ID 7177, a 16-bit unsigned value with a default of 0 and no converters.
                ' Its offset 77 is one below the padding entry just above (78), another case of
                ' IDs not following key order.
                PSetDef.Add(44, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 77, _
                                   .Description = "billOfMaterialRevision", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Bill Of Material Rev", _
                                   .TextGerman = "Bill Of Material Rev", _
                                   .HelpTextEnglish = "Bill Of Material (BOM) Number of Product", _
                                   .HelpTextGerman = "Bill Of Material (BOM) Number of Product", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 44, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 50, ID 7174, a 16-bit COMPLEX word with two children in its own SortedList.
                ' Key 51 (ID 7175) is 15 bits at offset 0, and key 52 (ID 7176) is 1 bit at offset
                ' 15, shown as a checkbox. 15 + 1 = 16, so the word is fully used, and the largest
                ' timeout the 15-bit field holds is 2^15 − 1 = 32767. A timeout of 1000 with the
                ' flag set packs to 1000 + 2^15 = 33768.
                PSetDef.Add(50, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 74, _
                                   .Description = "flashWriteAutoFlushTimeout", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.COMPLEX, _
                                   .ParameterList = New SortedList(Of Integer, SParameterDefinition) From { _
                                          {51, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 75, _
                                                                   .Description = "AutoFlushTimeout", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 15, _
                                                                   .Bitoffset = 0, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "AutoFlushTimeout", _
                                                                   .TextGerman = "AutoFlushTimeout", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  " & ControlChars.NewLine & _
                                                                                    "                                    A value of zero means the function is deactivated entirely (no write-back buffering)", _
                                                                    .HelpTextGerman = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  " & ControlChars.NewLine & _
                                                                                    "                                    A value of zero means the function is deactivated entirely (no write-back buffering)" _
                                                                   , _
                                                                   .PCOrder = 51, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .Unit = "ms", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {52, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 76, _
                                                                   .Description = "AutoFlushTimeout Override", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 15, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "AutoFlushTimeout Override", _
                                                                   .TextGerman = "AutoFlushTimeout Override", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect.", _
                                                                   .HelpTextGerman = "A boolean flag that must be set in order for the override to take effect." _
                                                                   , _
                                                                   .PCOrder = 52, _
                                                                   .InputControl = EnumInputControl.CHECKBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }
                                          }, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "", _
                                   .TextGerman = "", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 50, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Padding entry, key 55, ID 7186. It is 16-bit unsigned, unlike the 8-bit padding
                ' at key 41, with a default of 0 and no converters.
                PSetDef.Add(55, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 86, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 55, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 60, ID 7153, a 32-bit unsigned field with Scaling -16. It is the first
                ' top-level entry that names ScaleToFWFunction and ScaleToPCFunction, so the
                ' conversion of its value depends on those functions, which receive the Scaling
                ' value here. The default is 2.82D with NumericPrecision 2. ID 7153 appears in
                ' three of the base-FW candidate lists near the end.
                PSetDef.Add(60, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 53, _
                                   .Description = "dcAcConversionFactor", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -16, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "DC/AC Conversion Factor", _
                                   .TextGerman = "DC/AC Conversion Factor", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)", _
                                   .HelpTextGerman = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)", _
                                   .PCOrder = 60, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 2.82D}
                               )

                ' Key 61, ID 7179, the first SIGNED entry. It is 16 bits with Scaling -9, the same
                ' as the other current values at keys 66, 67 and 77. The default is 0.8 with unit
                ' A. ID 7179 appears in one base-FW candidate list, together with 7153, 7180 and
                ' 7181.
                PSetDef.Add(61, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 79, _
                                   .Description = "minCurrentSlowDrive", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -9, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Min Current Slow Drive", _
                                   .TextGerman = "Min Current Slow Drive", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Current needed to make the motor in the column at least turn without load", _
                                   .HelpTextGerman = "Current needed to make the motor in the column at least turn without load", _
                                   .PCOrder = 61, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "A", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.8D}
                               )

                ' Padding entry, key 62, ID 7187. It is 16-bit unsigned with a default of 0 and no
                ' converters.
                PSetDef.Add(62, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 87, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 62, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 63, ID 7180, a 32-bit unsigned field with Scaling -16 and a default of
                ' 0.667D. This ID is the most repeated in the base-FW candidates: it appears in
                ' five of the six motor lists, all except the one holding 7147 and 7139.
                PSetDef.Add(63, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 80, _
                                   .Description = "clampToCoilResistanceFactor", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -16, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Clamp To Coil Resistance Factor", _
                                   .TextGerman = "Clamp To Coil Resistance Factor", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology", _
                                   .HelpTextGerman = "Conversion from motor resistance measured between two clamps to single coil resistance of motor stator topology", _
                                   .PCOrder = 63, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.667D}
                               )


                ' Key 64, ID 7181, a 32-bit unsigned field with Scaling -16, unit Ω and a default
                ' of 0.65D. ID 7181 appears in three base-FW candidate lists, each time together
                ' with 7180.
                PSetDef.Add(64, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 81, _
                                   .Description = "motorDcClampResistance", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -16, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Motor DC Clamp Resistancer", _
                                   .TextGerman = "Motor DC Clamp Resistancer", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "DC Resistance measured between two motor clamps", _
                                   .HelpTextGerman = "DC Resistance measured between two motor clamps", _
                                   .PCOrder = 64, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Ω", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.65D}
                               )

                ' Key 65, ID 7182, with the same width and scaling as key 64 and a default of
                ' 0.5D. ID 7182 appears in two base-FW candidate lists, each time together with
                ' 7180.
                PSetDef.Add(65, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 82, _
                                   .Description = "motorAcClampResistance", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -16, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Motor AC Clamp Resistancer", _
                                   .TextGerman = "Motor AC Clamp Resistancer", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )", _
                                   .HelpTextGerman = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )", _
                                   .PCOrder = 65, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Ω", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.5D}
                               )

                ' Key 66, ID 7151, a signed 16-bit field with Scaling -9, unit A and a default of
                ' 1.2D. No help text is assigned, so both help properties keep whatever default
                ' SParameterDefinition gives them. ID 7151 appears in one base-FW list, with 7153,
                ' 7180 and 7182.
                PSetDef.Add(66, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 51, _
                                   .Description = "currentForMaxAcceleration", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -9, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Current for Max Acceleration", _
                                   .TextGerman = "Current for Max Acceleration", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 66, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "A", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 1.2D}
                               )


                ' Key 67, ID 7183, with the same signed 16-bit, Scaling -9 layout as key 66. It
                ' has no help text and a default of 0.5D. ID 7183 appears in one base-FW list,
                ' with 7153, 7180 and 7181.
                PSetDef.Add(67, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 83, _
                                   .Description = "additionalCurrentForStartDriving", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -9, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Additional Current for Start Driving", _
                                   .TextGerman = "Additional Current for Start Driving", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 67, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "A", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.5D}
                               )


                ' Key 68, ID 7147, a 16-bit unsigned field with Scaling -10, unit V and a default
                ' of 17.5D. It and key 69 (ID 7139) together form the only base-FW candidate list
                ' that does not contain 7180.
                PSetDef.Add(68, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 47, _
                                   .Description = "innerMotorVoltageTipTip", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -10, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Inner Motor Voltage TipTip", _
                                   .TextGerman = "Inner Motor Voltage TipTip", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'.", _
                                   .HelpTextGerman = "Induced peak to peak voltage measured at 'Inner Motor Voltage Speed'.", _
                                   .PCOrder = 68, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "V", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 17.5D}
                               )


                ' Key 69, ID 7139, signed 16 bits with Scaling -6, unit Rev/s and a default of 93.
                ' Keys 70 and 78 use the same scaling and unit. ID 7139 is the lowest offset among
                ' the base-FW candidates.
                PSetDef.Add(69, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 39, _
                                   .Description = "innerMotorVoltageSpeed", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -6, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Inner Motor VoltageSpeed", _
                                   .TextGerman = "Inner Motor VoltageSpeed", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined.", _
                                   .HelpTextGerman = "Rotor frequence where 'Inner Motor Voltage TipTip' was determined.", _
                                   .PCOrder = 69, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Rev/s", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 93}
                               )


                ' Key 70, ID 7199, signed 16 bits with Scaling -6, unit Rev/s and a default of
                ' 103. This default is above the 93 used by key 69. Offset 99 is not in any
                ' base-FW list.
                PSetDef.Add(70, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 99, _
                                   .Description = "maxAllowedMotorSpeed", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -6, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Max Motor Speed", _
                                   .TextGerman = "Max Motor Speed", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Maximum allowed rotor frequency", _
                                   .HelpTextGerman = "Maximum allowed rotor frequency", _
                                   .PCOrder = 70, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Rev/s", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 103}
                               )


                ' Key 71, ID 7142, the first entry classified FW_PARAMETER rather than PARAMETER.
                ' It is 16-bit unsigned with Scaling -10. The default 0.98249D has five decimals
                ' while NumericPrecision is 2. Key 72 is not used, so the next entry is key 73.
                PSetDef.Add(71, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 42, _
                                   .Description = "voltageMin", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -10, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Voltage Min", _
                                   .TextGerman = "Voltage Min", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Minimum Voltage used to start turning the motor.", _
                                   .HelpTextGerman = "Minimum Voltage used to start turning the motor.", _
                                   .PCOrder = 71, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "V", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.98249D}
                               )


                ' Key 73, ID 7184, an FW_PARAMETER with 32-bit unsigned width, Scaling -16, unit Ω
                ' and a default of 0.4355D. Its layout matches the clamp resistances at keys 64
                ' and 65, but it is classified FW_PARAMETER while those are PARAMETER.
                PSetDef.Add(73, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 84, _
                                   .Description = "motorDcCoilResistance", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -16, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Motor DC Coil Resistance", _
                                   .TextGerman = "Motor DC Coil Resistance", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Calculated DC Resistance", _
                                   .HelpTextGerman = "Calculated DC Resistance", _
                                   .PCOrder = 73, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Ω", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.4355D}
                               )


                ' Key 74, ID 7185, laid out like key 73: FW_PARAMETER, 32-bit, Scaling -16, with a
                ' default of 0.335D. IDs 7184 and 7185 follow directly after 7183 (key 67).
                PSetDef.Add(74, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 85, _
                                   .Description = "motorAcCoilResistance", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -16, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Motor AC Coil Resistance", _
                                   .TextGerman = "Motor AC Coil Resistance", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Calculated AC Resistance", _
                                   .HelpTextGerman = "Calculated AC Resistance", _
                                   .PCOrder = 74, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Ω", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.335D}
                               )


                ' Key 75, ID 7149, an FW_PARAMETER with 16-bit unsigned width, Scaling -10, unit V
                ' and a default of 0.18817D. The same default number appears on key 76, which has
                ' a different unit and scaling.
                PSetDef.Add(75, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 49, _
                                   .Description = "voltageRequiredForAcceleration", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -10, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Voltage Required For Acceleration", _
                                   .TextGerman = "Voltage Required For Acceleration", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Voltage used for acceleration of actuator", _
                                   .HelpTextGerman = "Voltage used for acceleration of actuator", _
                                   .PCOrder = 75, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "V", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.18817D}
                               )


                ' Key 76, ID 7148, an FW_PARAMETER with 16 bits and Scaling -16. It is the only
                ' 16-bit entry here that uses -16; the other -16 entries are 32 bits.
                ' NumericPrecision is 5, matching the five decimals of the default 0.18817D.
                PSetDef.Add(76, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 48, _
                                   .Description = "motorVoltageConstant", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -16, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Motor Voltage Constant", _
                                   .TextGerman = "Motor Voltage Constant", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Motor voltage constant", _
                                   .HelpTextGerman = "Motor voltage constant", _
                                   .PCOrder = 76, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Vs/Rev", _
                                   .NumericPrecision = 5, _
                                   .DefaultValue = 0.18817D}
                               )


                ' Key 77, ID 7152, an FW_PARAMETER that is signed 16-bit with Scaling -9 and unit
                ' A, like the other current entries. The default is 0.614D.
                PSetDef.Add(77, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 52, _
                                   .Description = "startingCurrent", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -9, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Starting Current", _
                                   .TextGerman = "Starting Current", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Voltage used for acceleration of actuator", _
                                   .HelpTextGerman = "Voltage used for acceleration of actuator", _
                                   .PCOrder = 77, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "A", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 0.614D}
                               )


                ' Key 78, ID 7145, signed 16 bits with Scaling -6 and a default of 30 Rev/s.
                ' Description and TextEnglish name this entry differently, so a search by the
                ' internal name will not match the label, and the reverse.
                PSetDef.Add(78, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 45, _
                                   .Description = "lowerSpeedLimitForVoltageCalculation", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = -6, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Speed Limit For Constant PWM", _
                                   .TextGerman = "Speed Limit For Constant PWM", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.", _
                                   .HelpTextGerman = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.", _
                                   .PCOrder = 78, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Rev/s", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 30}
                               )


                ' Key 79, ID 7156, signed 16 bits with Scaling -6. It is the only entry among keys
                ' 60 to 79 with a non-zero Min (0.2D); Max is 512, and the default 0.625D lies
                ' between them. NumericPrecision is 3 here rather than the 2 used by its
                ' neighbours. SetMinMaxDataTypeLimits receives these limits later.
                PSetDef.Add(79, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 56, _
                                   .Description = "maxAcceleration", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0.2D, _
                                   .Max = 512, _
                                   .Scaling = -6, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Max Acceleration", _
                                   .TextGerman = "Max Acceleration", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).", _
                                   .HelpTextGerman = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).", _
                                   .PCOrder = 79, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "Rev/s*ms", _
                                   .NumericPrecision = 3, _
                                   .DefaultValue = 0.625D}
                               )


                ' Padding entry, key 82, ID 7224. Offset 124 is the highest used by any padding
                ' entry. Keys 80 and 81 are not used, and the next key after this entry is 90.
                PSetDef.Add(82, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 124, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 82, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' 8 bits at byte 100, range 10-20, default 20. ComboboxElements lists Gain_10 and
                ' Gain_20, offered in a combobox. ID 7158 appears in four base-FW ID
                ' lists.
                PSetDef.Add(90, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 58, _
                                   .Description = "csaGain", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 10, _
                                   .Max = 20, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Csa Gain", _
                                   .TextGerman = "Csa Gain", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Gain for current sense amplifier", _
                                   .HelpTextGerman = "Gain for current sense amplifier", _
                                   .PCOrder = 90, _
                                   .InputControl = EnumInputControl.COMBOBOX, _
                                   .EnableComboboxValueInput = False, _
                                    .ComboboxElements = New List(Of [Enum]) From {EnumCSAGainValues.Gain_10, EnumCSAGainValues.Gain_20}, _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 20}
                               )

                ' Padding entry, key 91, ID 7159, 8-bit unsigned. It sits directly after the 8-bit
                ' csaGain entry and before the 16-bit entry at key 92.
                PSetDef.Add(91, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 59, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 91, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 92, ID 7160, signed 16 bits with Scaling 0, Max 100, unit % and a default of
                ' 40. The converter functions are named even though Scaling is 0, so any
                ' conversion that does not depend on Scaling still applies.
                PSetDef.Add(92, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 60, _
                                   .Description = "initialOffset", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Initial Offset", _
                                   .TextGerman = "Initial Offset", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Initial offset value of current sense amplifier.", _
                                   .HelpTextGerman = "Initial offset value of current sense amplifier.", _
                                   .PCOrder = 92, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "%", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 40}
                               )


                ' Key 93, ID 7161, 16-bit unsigned with Scaling -12, Max 20, unit mΩ and a default
                ' of 3.5D shown with NumericPrecision 5. ID 7161 appears in five base-FW lists:
                ' the four that pair it with csaGain and the single-ID list at the end.
                PSetDef.Add(93, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 61, _
                                   .Description = "shuntValueCalibration", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 20, _
                                   .Scaling = -12, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Shunt Value Calibration", _
                                   .TextGerman = "Shunt Value Calibration", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.", _
                                   .HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.", _
                                   .PCOrder = 93, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "mΩ", _
                                   .NumericPrecision = 5, _
                                   .DefaultValue = 3.5D}
                               )


                ' Key 94, ID 7162, an FW_PARAMETER numerator with 16-bit width, Scaling 0 and a
                ' default of 292. By the denominator rule stated in the next entry's help text
                ' (2^value), the two defaults give 292 / 2^13 = 292 / 8192 ≈ 0.0356.
                PSetDef.Add(94, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 62, _
                                   .Description = "factorIDc_numerator", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "FactorIDc Numerator", _
                                   .TextGerman = "FactorIDc Numerator", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current.", _
                                   .HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current.", _
                                   .PCOrder = 94, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 292}
                               )


                ' Key 95, ID 7163, classified PARAMETER while its numerator is FW_PARAMETER. It is
                ' 8-bit with no converters and a default of 13. ID 7163 appears in one base-FW
                ' list, together with 7158 (csaGain) and 7161 (shuntValueCalibration).
                PSetDef.Add(95, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 63, _
                                   .Description = "factorIDc_denominator", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "FactorIDc Denominator", _
                                   .TextGerman = "FactorIDc Denominator", _
                                   .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 95, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 13}
                               )

                ' Padding entry, key 96, ID 7164, 8-bit unsigned with a default of 0. Its offset
                ' 64 lies between the two factor pairs.
                PSetDef.Add(96, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 64, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 96, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 97, ID 7165, an FW_PARAMETER numerator with 16 bits and a default of 285.
                ' Using the next entry's default exponent 3, the factor is 285 / 2^3 = 285 / 8 =
                ' 35.625.
                PSetDef.Add(97, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 65, _
                                   .Description = "factor_numerator", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Factor Numerator", _
                                   .TextGerman = "Factor Numerator", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere.", _
                                   .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere.", _
                                   .PCOrder = 97, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 285}
                               )

                ' Key 98, ID 7166, an 8-bit PARAMETER denominator exponent with a default of 3 and
                ' no converters. ID 7166 appears in one base-FW list, together with 7158 and 7161.
                PSetDef.Add(98, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 66, _
                                   .Description = "factor_denominator", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Factor Denominator", _
                                   .TextGerman = "Factor Denominator", _
                                   .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 98, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 3}
                               )

                ' Padding entry, key 99, ID 7167, 8-bit unsigned with a default of 0.
                PSetDef.Add(99, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 67, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 99, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )

                ' Key 100, ID 7168, an FW_PARAMETER numerator with 16 bits and a default of 4464.
                ' Using the next entry's default exponent 6, the factor is 4464 / 2^6 = 4464 / 64
                ' = 69.75.
                PSetDef.Add(100, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 68, _
                                   .Description = "factor1_numerator", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Factor1 Numerator", _
                                   .TextGerman = "Factor1 Numerator", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.", _
                                   .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.", _
                                   .PCOrder = 100, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 4464}
                               )


                ' Key 101, ID 7169, an 8-bit PARAMETER denominator exponent with a default of 6.
                ' ID 7169 appears in one base-FW list, together with 7158 and 7161.
                PSetDef.Add(101, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 69, _
                                   .Description = "factor1_denominator", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Factor1 Denominator", _
                                   .TextGerman = "Factor1 Denominator", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .PCOrder = 101, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 6}
                               )

                ' Padding entry, key 102, ID 7170, 8-bit unsigned with a default of 0.
                PSetDef.Add(102, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 70, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 102, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 103, ID 7171, an FW_PARAMETER numerator with 16 bits and a default of 1578.
                ' Using the next entry's default exponent 5, the factor is 1578 / 2^5 = 1578 / 32
                ' = 49.3125.
                PSetDef.Add(103, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 71, _
                                   .Description = "factor2_numerator", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Factor2 Numerator", _
                                   .TextGerman = "Factor2 Numerator", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.", _
                                   .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.", _
                                   .PCOrder = 103, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 1578}
                               )


                ' Key 104, ID 7172, an 8-bit PARAMETER denominator exponent with a default of 5.
                ' ID 7172 appears in the last of the four csaGain/shunt base-FW lists.
                PSetDef.Add(104, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 72, _
                                   .Description = "factor2_denominator", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Factor2 Denominator", _
                                   .TextGerman = "Factor2 Denominator", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", _
                                   .PCOrder = 104, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 5}
                               )


                ' Padding entry, key 105, ID 7190, 8-bit unsigned. Keys 106 to 109 are unused, so
                ' the next entry is key 110.
                PSetDef.Add(105, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 90, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 105, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 110, ID 7191. Min 1 and Max 255 span every non-zero value of an unsigned
                ' 8-bit field. There are no converters, so the entered count passes through
                ' unchanged; the default is 2.
                PSetDef.Add(110, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 91, _
                                   .Description = "numberOfPolePairs", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 1, _
                                   .Max = 255, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Number Of Pole Pairs", _
                                   .TextGerman = "Number Of Pole Pairs", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Number of pole pairs of rotor of the motor.", _
                                   .HelpTextGerman = "Number of pole pairs of rotor of the motor.", _
                                   .PCOrder = 110, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 2}
                               )


                ' Key 120, ID 7192 (offset 92). The combobox list starts empty and is filled by
                ' the loop after the last entry, which looks for the literal 7192. If this offset
                ' changes, the loop no longer matches and the list stays empty. The format lambda
                ' removes "Current_" before turning the remaining underscores into the current
                ' culture's decimal separator, so the underscore inside the prefix is never
                ' converted. For example, an input of the form "Current_12_5mA" becomes "12.5"
                ' under a culture that uses a dot.
                PSetDef.Add(120, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 92, _
                                   .Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 59, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Bridge Driver Charge Current", _
                                   .TextGerman = "Bridge Driver Charge Current", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).", _
                                   .HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).", _
                                   .PCOrder = 120, _
                                   .InputControl = EnumInputControl.COMBOBOX, _
                                   .EnableComboboxValueInput = False, _
                                   .EnableComboboxValueEnter = True, _
                                   .DisableComboboxShowValue = True, _
                                   .ComboboxTextFormat = Function(value As String) (value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)), _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "mA", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 25}
                               )


                ' Key 121, ID 7194 (offset 94; offset 93 belongs to a child of key 122). It
                ' mirrors key 120: Max 59, a default of 25, and the same format lambda, which
                ' reads NumberFormatInfo.CurrentInfo each time it runs rather than when the entry
                ' is built. Its list is filled by the same post-processing loop through the
                ' literal 7194.
                PSetDef.Add(121, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 94, _
                                   .Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 59, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Bridge Driver Discharge Current", _
                                   .TextGerman = "Bridge Driver Discharge Current", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).", _
                                   .HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).", _
                                   .PCOrder = 121, _
                                   .InputControl = EnumInputControl.COMBOBOX, _
                                   .EnableComboboxValueInput = False, _
                                   .EnableComboboxValueEnter = True, _
                                   .DisableComboboxShowValue = True, _
                                   .ComboboxTextFormat = Function(value As String) (value.Replace("Current_", "").Replace("mA", "").Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)), _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "mA", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 25}
                               )

                ' Key 122, ID 7262. Offset 162 is the highest used in this method. This is an
                ' 8-bit COMPLEX FW_PARAMETER with two single-bit children: key 123 (ID 7193) at
                ' bit 0 and key 124 (ID 7195) at bit 1. Each child has Max 1 and is shown as a
                ' textbox rather than a checkbox. Bits 2 to 7 have no child, so with both flags
                ' set the word is 1 + 2 = 3.
                PSetDef.Add(122, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 162, _
                                   .Description = "bdrvIchargeDischargeFullRange", _
                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.COMPLEX, _
                                   .ParameterList = New SortedList(Of Integer, SParameterDefinition) From { _
                                          {123, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 93, _
                                                                   .Description = "bdrvChargeCurrent_bdrvIchargeFullRange", _
                                                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 0, _
                                                                   .Min = 0, _
                                                                   .Max = 1, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                                                   .TextEnglish = "bdrvIchargeFullRange", _
                                                                   .TextGerman = "bdrvIchargeFullRange", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "", _
                                                                   .HelpTextGerman = "", _
                                                                   .PCOrder = 123, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {124, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 95, _
                                                                   .Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange", _
                                                                   .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 1, _
                                                                   .Min = 0, _
                                                                   .Max = 1, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                                                   .TextEnglish = "bdrvIdischargeFullRange", _
                                                                   .TextGerman = "bdrvIdischargeFullRange", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "", _
                                                                   .HelpTextGerman = "", _
                                                                   .PCOrder = 124, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }
                                          }, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "", _
                                   .TextGerman = "", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 122, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 125, ID 7196, 8-bit unsigned. It is the only definition in this method with
                ' a non-zero Multiplier (10). Max 25.5 × 10 = 255, the largest unsigned 8-bit
                ' value, and the default 3.6 × 10 = 36. NumericPrecision is 1, matching the single
                ' decimal of both numbers.
                PSetDef.Add(125, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 96, _
                                   .Description = "bdrvDeadTime", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 25.5D, _
                                   .Scaling = 0, _
                                   .Multiplier = 10, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Dead Time", _
                                   .TextGerman = "Dead Time", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.", _
                                   .HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.", _
                                   .PCOrder = 125, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "0.5µs", _
                                   .NumericPrecision = 1, _
                                   .DefaultValue = 3.6D}
                               )


                ' Key 126, ID 7237, 8-bit unsigned with Max 255 (the full byte), unit ms and a
                ' default of 30. The converter functions are named even though Scaling is 0.
                PSetDef.Add(126, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 137, _
                                   .Description = "chargePumpStartupTimeMs", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 255, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Charge Pump ON Time", _
                                   .TextGerman = "Charge Pump ON Time", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.", _
                                   .HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.", _
                                   .PCOrder = 126, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "ms", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 30}
                               )

                ' Key 127, ID 7238, a 16-bit COMPLEX word. Its nine children (keys 128 to 136, IDs
                ' 7239 to 7247) cover it without gaps: 1 bit at 0, 2 at 1, 2 at 3, 2 at 5, 3 at 7,
                ' 1 at 10, 1 at 11, 2 at 12 and 2 at 14. Every child defaults to 0, so the default
                ' word is 0. Setting bit 0 and a threshold of 5 in the 3-bit field at offset 7
                ' gives 1 + 5·2^7 = 641. Min and Max are 0 on every child.
                PSetDef.Add(127, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 138, _
                                   .Description = "drain_source_mon_settings", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.COMPLEX, _
                                   .ParameterList = New SortedList(Of Integer, SParameterDefinition) From { _
                                          {128, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 139, _
                                                                   .Description = "bdrvDsmonOverrideEnabled", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 0, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Bridge Drv Drain-Source Mon", _
                                                                   .TextGerman = "Bridge Drv Drain-Source Mon", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring.", _
                                                                   .HelpTextGerman = "Enable override values for bridge driver drain-source monitoring.", _
                                                                   .PCOrder = 128, _
                                                                   .InputControl = EnumInputControl.CHECKBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {129, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 140, _
                                                                   .Description = "bdrvDsmonHSFilterTime", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 1, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Drain-Source Mon High Side Filter Time", _
                                                                   .TextGerman = "Drain-Source Mon High Side Filter Time", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection.", _
                                                                   .HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection.", _
                                                                   .PCOrder = 129, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {130, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 141, _
                                                                   .Description = "bdrvDsmonLSFilterTime", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 3, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Drain-Source Mon Low Side Filter Time", _
                                                                   .TextGerman = "Drain-Source Mon Low Side Filter Time", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection.", _
                                                                   .HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection.", _
                                                                   .PCOrder = 130, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {131, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 142, _
                                                                   .Description = "bdrvDsmonBlankingTime", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 5, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Drain-Source Mon Blanking Time", _
                                                                   .TextGerman = "Drain-Source Mon Blanking Time", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection.", _
                                                                   .HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection.", _
                                                                   .PCOrder = 131, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {132, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 143, _
                                                                   .Description = "bdrvDsmonVThresh", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 3, _
                                                                   .Bitoffset = 7, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Drain-Source Mon Voltage Threshold", _
                                                                   .TextGerman = "Drain-Source Mon Voltage Threshold", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection.", _
                                                                   .HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection.", _
                                                                   .PCOrder = 132, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {133, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 144, _
                                                                   .Description = "bdrvCcpOverrideEnabled", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 10, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Cross-Current Protection Override", _
                                                                   .TextGerman = "Cross-Current Protection Override", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver cross-current protection override enable.", _
                                                                   .HelpTextGerman = "Bridge driver cross-current protection override enable.", _
                                                                   .PCOrder = 133, _
                                                                   .InputControl = EnumInputControl.CHECKBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {134, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 145, _
                                                                   .Description = "bdrvCcpDisable", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 11, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Disable Cross-Current Protection", _
                                                                   .TextGerman = "Disable Cross-Current Protection", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver cross-current protection disable.", _
                                                                   .HelpTextGerman = "Bridge driver cross-current protection disable.", _
                                                                   .PCOrder = 134, _
                                                                   .InputControl = EnumInputControl.CHECKBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {135, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 146, _
                                                                   .Description = "bdrvCcpTimsel", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 12, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Cross-Current Prot Time", _
                                                                   .TextGerman = "Cross-Current Prot Time", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver cross-current protection time selection.", _
                                                                   .HelpTextGerman = "Bridge driver cross-current protection time selection.", _
                                                                   .PCOrder = 135, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {136, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 147, _
                                                                   .Description = "bdrvCcpTimmul", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 14, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "Cross-Current Prot Time Multiplier", _
                                                                   .TextGerman = "Cross-Current Prot Time Multiplier", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection.", _
                                                                   .HelpTextGerman = "Bridge driver cross-current protection time multiplier selection.", _
                                                                   .PCOrder = 136, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }
                                          }, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "", _
                                   .TextGerman = "", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 127, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 140, ID 7197, 8-bit unsigned with Max 255, no converters and a default of 0.
                ' Its help text gives 0 the meaning of switching the mode support off.
                PSetDef.Add(140, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 97, _
                                   .Description = "productionTestMode", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 255, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Production Test Mode", _
                                   .TextGerman = "Production Test Mode", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)", _
                                   .HelpTextGerman = "Selects specific production test mode (0 to disable production test support)", _
                                   .PCOrder = 140, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Padding entry, key 141, ID 7188, 8-bit unsigned with a default of 0.
                PSetDef.Add(141, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 88, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 141, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 150, ID 7201, an 8-bit combobox with three enum elements and
                ' EnableComboboxValueInput False. The default is 2 and Max is 255, so the byte's
                ' numeric range is wider than the three listed elements.
                PSetDef.Add(150, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 101, _
                                   .Description = "sensorType", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 255, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Sensor Type", _
                                   .TextGerman = "Sensor Type", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).", _
                                   .HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).", _
                                   .PCOrder = 150, _
                                   .InputControl = EnumInputControl.COMBOBOX, _
                                   .ComboboxElements = New List(Of [Enum]) From {EnumSensorType.NONE, EnumSensorType.SINGLE, EnumSensorType.DUAL}, _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 2}
                               )


                ' Key 151, ID 7202. This is a whole 8-bit field shown as a checkbox, with Max 1
                ' and a default of 1, unlike the single-bit BITELEMENT checkboxes inside the
                ' COMPLEX words.
                PSetDef.Add(151, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 102, _
                                   .Description = "invertSensor", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 1, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Invert Sensor", _
                                   .TextGerman = "Invert Sensor", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.", _
                                   .HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.", _
                                   .PCOrder = 151, _
                                   .InputControl = EnumInputControl.CHECKBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 1}
                               )


                ' Key 152, ID 7203, 16-bit unsigned with Scaling -7, Max 100, unit %, a default of
                ' 0.95D and NumericPrecision 3. Keys 160 and 161 use the same Scaling and Max.
                PSetDef.Add(152, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 103, _
                                   .Description = "speedFactorSlow", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = -7, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Speed Factor Slow Mode", _
                                   .TextGerman = "Speed Factor Slow Mode", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.", _
                                   .HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.", _
                                   .PCOrder = 152, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "%", _
                                   .NumericPrecision = 3, _
                                   .DefaultValue = 0.95D}
                               )


                ' Key 153, ID 7204. It matches key 152 field for field except for ID, key,
                ' PCOrder, texts and Scaling, which is 0 here instead of -7.
                PSetDef.Add(153, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 104, _
                                   .Description = "speedFactorFast", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Speed Factor Fast Mode", _
                                   .TextGerman = "Speed Factor Fast Mode", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.", _
                                   .HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.", _
                                   .PCOrder = 153, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "%", _
                                   .NumericPrecision = 3, _
                                   .DefaultValue = 0.95D}
                               )


                ' Key 154, ID 7205, 16-bit unsigned with Max 1000, unit ms and a default of 800.
                ' The converter functions are named with Scaling 0.
                PSetDef.Add(154, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 105, _
                                   .Description = "impulseTimeoutInTicks", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 1000, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Impulse Timeout", _
                                   .TextGerman = "Impulse Timeout", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.", _
                                   .HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.", _
                                   .PCOrder = 154, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "ms", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 800}
                               )


                ' Key 155, ID 7206. Max 65535 is 2^16 − 1, the full range of its unsigned 16-bit
                ' field. The default is 1200 ms.
                PSetDef.Add(155, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 106, _
                                   .Description = "impulseTimeoutAfterStartInTicks", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 65535, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Impulse Timeout After Start", _
                                   .TextGerman = "Impulse Timeout After Start", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.", _
                                   .HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.", _
                                   .PCOrder = 155, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "ms", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 1200}
                               )


                ' Key 156, ID 7207, with the same full 16-bit range (Max 65535) as key 155 and a
                ' default of 3000 ms.
                PSetDef.Add(156, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 107, _
                                   .Description = "directionMismatchTimeoutInTicks", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 65535, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Direction Mismatch Timeout", _
                                   .TextGerman = "Direction Mismatch Timeout", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Direction mismatch timeout", _
                                   .HelpTextGerman = "Direction mismatch timeout", _
                                   .PCOrder = 156, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "ms", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 3000}
                               )


                ' Key 157, ID 7208, an 8-bit field shown as a checkbox with Max 1 and a default of
                ' 1. Its help text ties it to the factor in key 158.
                PSetDef.Add(157, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 108, _
                                   .Description = "factAdaptiveTimeoutOn", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 1, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Adaptive Timeout", _
                                   .TextGerman = "Adaptive Timeout", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'.", _
                                   .HelpTextGerman = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'.", _
                                   .PCOrder = 157, _
                                   .InputControl = EnumInputControl.CHECKBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 1}
                               )


                ' Key 158, ID 7209, 8-bit unsigned with Scaling -3 and a default of 2. Max 31.87
                ' is just under 255 / 2^3 = 31.875, the largest byte value divided by 2 raised to
                ' this entry's Scaling magnitude. NumericPrecision is 3.
                PSetDef.Add(158, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 109, _
                                   .Description = "factAdaptiveTimeout", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 31.87D, _
                                   .Scaling = -3, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Factor Adaptive Timeout", _
                                   .TextGerman = "Factor Adaptive Timeout", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.", _
                                   .HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.", _
                                   .PCOrder = 158, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "ms", _
                                   .NumericPrecision = 3, _
                                   .DefaultValue = 2}
                               )


                ' Key 159, ID 7210. The field is 16 bits wide, but Max is 255 and there are no
                ' converters. The default is 25, with unit imp/s.
                PSetDef.Add(159, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 110, _
                                   .Description = "minSpeedFastMode", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 255, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Min Speed Fast Mode", _
                                   .TextGerman = "Min Speed Fast Mode", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).", _
                                   .HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).", _
                                   .PCOrder = 159, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "imp/s", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 25}
                               )


                ' Key 160, ID 7211, 16-bit unsigned with Scaling -7, Max 100, unit % and a default
                ' of 10.
                PSetDef.Add(160, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 111, _
                                   .Description = "factFromLastSpeed1Imp", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = -7, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Fact From Last Speed - 1st Imp", _
                                   .TextGerman = "Fact From Last Speed - 1st Imp", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.", _
                                   .HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.", _
                                   .PCOrder = 160, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "%", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 10}
                               )


                ' Key 161, ID 7212, laid out like key 160, with a default of 25.
                PSetDef.Add(161, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 112, _
                                   .Description = "factFromLastSpeed2Imp", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = -7, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Fact From Last Speed - 2nd Imp", _
                                   .TextGerman = "Fact From Last Speed - 2nd Imp", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration", _
                                   .HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration", _
                                   .PCOrder = 161, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "%", _
                                   .NumericPrecision = 2, _
                                   .DefaultValue = 25}
                               )


                ' Key 162, ID 7213, 16-bit unsigned with Min and Max 0, unit µs and a default of
                ' 2001. The converter functions are named with Scaling 0.
                PSetDef.Add(162, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 113, _
                                   .Description = "sleepModeSampleDelay", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Sleep Mode Sample Delay", _
                                   .TextGerman = "Sleep Mode Sample Delay", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.", _
                                   .HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.", _
                                   .PCOrder = 162, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "µs", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 2001}
                               )


                ' Key 163, ID 7214, 8-bit unsigned with no converters and a default of 2 imp/rev.
                PSetDef.Add(163, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 114, _
                                   .Description = "impulsesPerMechanicalRevolution", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Impulses per Mech Rev", _
                                   .TextGerman = "Impulses per Mech Rev", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Conversion factor from impulses to motor revolutions", _
                                   .HelpTextGerman = "Conversion factor from impulses to motor revolutions", _
                                   .PCOrder = 163, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "imp/rev", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 2}
                               )


                ' Padding entry, key 164, ID 7215, 8-bit unsigned. Keys 165 to 169 are unused.
                PSetDef.Add(164, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 115, _
                                   .Description = "Unused/Padding", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Unused/Padding", _
                                   .TextGerman = "Unused/Padding", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 164, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 170, ID 7216, signed 8 bits. The default 127 is 2^7 − 1, the largest value a
                ' signed byte holds, and the help text gives that value its own meaning. Min and
                ' Max are 0 and there are no converters.
                PSetDef.Add(170, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 116, _
                                   .Description = "calibrationValuesVcp.offset", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "VCP Offset", _
                                   .TextGerman = "VCP Offset", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .PCOrder = 170, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 127}
                               )


                ' Key 171, ID 7217, with the same signed 8-bit layout and default 127 as key 170.
                PSetDef.Add(171, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 117, _
                                   .Description = "calibrationValuesVcp.gain", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "VCP Gain", _
                                   .TextGerman = "VCP Gain", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .PCOrder = 171, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 127}
                               )


                ' Key 172, ID 7218. It repeats the signed 8-bit layout and default 127 of keys 170
                ' and 171.
                PSetDef.Add(172, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 118, _
                                   .Description = "calibrationValuesVmon.offset", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Vmon Offset", _
                                   .TextGerman = "Vmon Offset", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .PCOrder = 172, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 127}
                               )


                ' Key 173, ID 7219, the last of the four signed 8-bit calibration bytes, with a
                ' default of 127.
                PSetDef.Add(173, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 119, _
                                   .Description = "calibrationValuesVmon.gain", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.SIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Vmon Gain", _
                                   .TextGerman = "Vmon Gain", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement" & ControlChars.NewLine & _
                                                      "If set to 127, Infineon default calibration values from 100TP page are used.", _
                                   .PCOrder = 173, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 127}
                               )


                ' Key 180, ID 7225, a 32-bit COMPLEX word. Its ten children (keys 181 to 190, IDs
                ' 7226 to 7235) cover it without gaps: 1 bit at 0, 1 at 1, 8 at 2, 8 at 10, 2 at
                ' 18, 3 at 20, 2 at 23, 3 at 25, 2 at 28 and 2 at 30. Packing the child defaults
                ' gives 1 + 2 + 115·4 + 145·1024 + 2·2^18 + 1·2^23 + 1·2^28 = 277497295. The two
                ' 8-bit trigger levels have Min 24 and Max 226, inside 0 to 255.
                PSetDef.Add(180, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 125, _
                                   .Description = "mcalmeasurementcore_mon_settings", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.COMPLEX, _
                                   .ParameterList = New SortedList(Of Integer, SParameterDefinition) From { _
                                          {181, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 126, _
                                                                   .Description = "calibEnable", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 0, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "calibEnable", _
                                                                   .TextGerman = "calibEnable", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.", _
                                                                   .PCOrder = 181, _
                                                                   .InputControl = EnumInputControl.CHECKBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 1}
                                          }, _
                                          {182, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 127, _
                                                                   .Description = "outputFilterSelect", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 1, _
                                                                   .Bitoffset = 1, _
                                                                   .Min = 0, _
                                                                   .Max = 0, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "outputFilterSelect", _
                                                                   .TextGerman = "outputFilterSelect", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.", _
                                                                   .PCOrder = 182, _
                                                                   .InputControl = EnumInputControl.CHECKBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 1}
                                          }, _
                                          {183, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 128, _
                                                                   .Description = "lowerTriggerLevel", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 8, _
                                                                   .Bitoffset = 2, _
                                                                   .Min = 24, _
                                                                   .Max = 226, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "lowerTriggerLevel", _
                                                                   .TextGerman = "lowerTriggerLevel", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " & ControlChars.NewLine & _
                                                                   "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula." & ControlChars.NewLine & _
                                                                   "That's why the option of directly parameterizing the register value is provided.", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " & ControlChars.NewLine & _
                                                                   "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula." & ControlChars.NewLine & _
                                                                   "That's why the option of directly parameterizing the register value is provided.", _
                                                                   .PCOrder = 183, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 115}
                                          }, _
                                          {184, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 129, _
                                                                   .Description = "upperTriggerLevel", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 8, _
                                                                   .Bitoffset = 10, _
                                                                   .Min = 24, _
                                                                   .Max = 226, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "upperTriggerLevel", _
                                                                   .TextGerman = "upperTriggerLevel", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" & ControlChars.NewLine & _
                                                                   "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula." & ControlChars.NewLine & _
                                                                   "That's why the option of directly parameterizing the register value is provided.", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" & ControlChars.NewLine & _
                                                                   "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula." & ControlChars.NewLine & _
                                                                   "That's why the option of directly parameterizing the register value is provided.", _
                                                                   .PCOrder = 184, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 145}
                                          }, _
                                          {185, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 130, _
                                                                   .Description = "filterCoefficients", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 18, _
                                                                   .Min = 0, _
                                                                   .Max = 3, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "filterCoefficients", _
                                                                   .TextGerman = "filterCoefficients", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.", _
                                                                   .PCOrder = 185, _
                                                                   .InputControl = EnumInputControl.COMBOBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]) From {EnumFilterCoefficientsWeights.ONE_HALF, EnumFilterCoefficientsWeights.ONE_QUARTER, EnumFilterCoefficientsWeights.ONE_EIGHTH, EnumFilterCoefficientsWeights.ONE_SIXTEENTH}, _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 2}
                                          }, _
                                          {186, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 131, _
                                                                   .Description = "lowerTriggerTime", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 3, _
                                                                   .Bitoffset = 20, _
                                                                   .Min = 0, _
                                                                   .Max = 7, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "lowerTriggerTime", _
                                                                   .TextGerman = "lowerTriggerTime", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)", _
                                                                   .PCOrder = 186, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {187, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 132, _
                                                                   .Description = "lowerHysteresis", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 23, _
                                                                   .Min = 0, _
                                                                   .Max = 3, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "lowerHysteresis", _
                                                                   .TextGerman = "lowerHysteresis", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold", _
                                                                   .PCOrder = 187, _
                                                                   .InputControl = EnumInputControl.COMBOBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}, _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 1}
                                          }, _
                                          {188, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 133, _
                                                                   .Description = "upperTriggerTime", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 3, _
                                                                   .Bitoffset = 25, _
                                                                   .Min = 0, _
                                                                   .Max = 7, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "upperTriggerTime", _
                                                                   .TextGerman = "upperTriggerTime", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)", _
                                                                   .PCOrder = 188, _
                                                                   .InputControl = EnumInputControl.TEXTBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]), _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }, _
                                          {189, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 134, _
                                                                   .Description = "upperHysteresis", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 28, _
                                                                   .Min = 0, _
                                                                   .Max = 3, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "upperHysteresis", _
                                                                   .TextGerman = "upperHysteresis", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold", _
                                                                   .PCOrder = 189, _
                                                                   .InputControl = EnumInputControl.COMBOBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}, _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 1}
                                          }, _
                                          {190, New SParameterDefinition With { _
                                                                   .ParameterID = BUILD_NUMBER + 135, _
                                                                   .Description = "measurementMode", _
                                                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                                                   .ParameterTypeEn = EnumFWParameterType.BITELEMENT, _
                                                                   .ParameterList = Nothing, _
                                                                   .SignedEn = EnumSigned.UNSIGNED, _
                                                                   .Bitcount = 2, _
                                                                   .Bitoffset = 30, _
                                                                   .Min = 0, _
                                                                   .Max = 2, _
                                                                   .Scaling = 0, _
                                                                   .Multiplier = 0, _
                                                                   .ACL = EnumAccessControl.READ_WRITE, _
                                                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                                                   .ConvertFunctionToFW = Nothing, _
                                                                   .ConvertFunctionToPC = Nothing, _
                                                                   .TextEnglish = "measurementMode", _
                                                                   .TextGerman = "measurementMode", _
                                                                   .GroupNameEnglish = "", _
                                                                   .GroupNameGerman = "", _
                                                                   .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal", _
                                                                   .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal", _
                                                                   .PCOrder = 190, _
                                                                   .InputControl = EnumInputControl.COMBOBOX, _
                                                                   .ComboboxElements = New List(Of [Enum]) From {EnumMeasurementMode.UPPER_LOWER_VOLT_LMT, EnumMeasurementMode.LOWER_VOLT_LIMIT, EnumMeasurementMode.UPPER_VOLT_LIMIT}, _
                                                                   .EnableComboboxValueInput = False, _
                                                                   .Unit = "", _
                                                                   .NumericPrecision = 0, _
                                                                   .DefaultValue = 0}
                                          }
                                          }, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 32, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 0, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "", _
                                   .TextGerman = "", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .PCOrder = 180, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .Unit = "", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 0}
                               )


                ' Key 200, ID 7220, 16-bit unsigned with Scaling -10, Max 100, unit V and a
                ' default of 31 shown with NumericPrecision 0. Key 201 uses the same layout.
                PSetDef.Add(200, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 120, _
                                   .Description = "upperVsLimit", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = -10, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Upper VS Limit", _
                                   .TextGerman = "Upper VS Limit", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.", _
                                   .HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.", _
                                   .PCOrder = 200, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "V", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 31}
                               )


                ' Key 201, ID 7221, laid out like key 200, with a default of 15 V. That is below
                ' key 200's default of 31.
                PSetDef.Add(201, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 121, _
                                   .Description = "lowerVsLimit", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = -10, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "Lower VS Limit", _
                                   .TextGerman = "Lower VS Limit", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.", _
                                   .HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.", _
                                   .PCOrder = 201, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "V", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 15}
                               )


                ' Key 202, ID 7222, 16-bit unsigned with Max 10000, no converters and a default of
                ' 5000 ms.
                PSetDef.Add(202, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 122, _
                                   .Description = "bootErrorDetectionTimeout", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 16, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 10000, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = Nothing, _
                                   .ConvertFunctionToPC = Nothing, _
                                   .TextEnglish = "Boot Error Detection Time", _
                                   .TextGerman = "Boot Error Detection Time", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage.", _
                                   .HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage.", _
                                   .PCOrder = 202, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "ms", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 5000}
                               )


                ' Key 203, ID 7223, the highest key in the list. It is 8-bit unsigned with Max
                ' 100, unit % and a default of 14, and the converter functions are named with
                ' Scaling 0.
                PSetDef.Add(203, New SParameterDefinition With { _
                                   .ParameterID = BUILD_NUMBER + 123, _
                                   .Description = "lockInAmpMaxAmplitude", _
                                   .ParamClassificationEn = EnumParameterClassification.PARAMETER, _
                                   .ParameterTypeEn = EnumFWParameterType.PARAMETER, _
                                   .ParameterList = Nothing, _
                                   .SignedEn = EnumSigned.UNSIGNED, _
                                   .Bitcount = 8, _
                                   .Bitoffset = 0, _
                                   .Min = 0, _
                                   .Max = 100, _
                                   .Scaling = 0, _
                                   .Multiplier = 0, _
                                   .ACL = EnumAccessControl.READ_WRITE, _
                                   .CustomerVisibility = EnumAccessControl.NO_ACCESS, _
                                   .ConvertFunctionToFW = AddressOf ScaleToFWFunction, _
                                   .ConvertFunctionToPC = AddressOf ScaleToPCFunction, _
                                   .TextEnglish = "lockInAmpMaxAmplitude", _
                                   .TextGerman = "lockInAmpMaxAmplitude", _
                                   .GroupNameEnglish = "", _
                                   .GroupNameGerman = "", _
                                   .HelpTextEnglish = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.", _
                                   .HelpTextGerman = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.", _
                                   .PCOrder = 203, _
                                   .InputControl = EnumInputControl.TEXTBOX, _
                                   .ComboboxElements = New List(Of [Enum]), _
                                   .EnableComboboxValueInput = False, _
                                   .Unit = "%", _
                                   .NumericPrecision = 0, _
                                   .DefaultValue = 14}
                               )


                'Add ChargeDischarge current enumeration entries as special enumeration values
                For Each element As KeyValuePair(Of Integer, SParameterDefinition) In PSetDef
                    ' Only the top-level entries are walked, not the children inside
                    ' ParameterList, so this works only because both IDs sit at top level (keys
                    ' 120 and 121). The literals equal BUILD_NUMBER + 92 and BUILD_NUMBER + 94. Or
                    ' evaluates both comparisons every time, which costs nothing here.
                    If element.Value.ParameterID = 7192 Or element.Value.ParameterID = 7194 Then
                        ' Appends every EnumChargeDischargeCurrent value, in the order
                        ' Enum.GetValues returns them, cast to System.Enum to fit List(Of [Enum]).
                        ' The lists were created fresh by this call, so rebuilding never adds the
                        ' values twice. ComboboxElements is a List reference, so AddRange changes
                        ' the stored definition's list whether SParameterDefinition is a class or
                        ' a structure.
                        element.Value.ComboboxElements.AddRange(System.Enum.GetValues(GetType(EnumChargeDischargeCurrent)).Cast(Of System.Enum).ToList)
                    End If
                Next

                ' Candidate 7192, the charge trim selector at key 120. It is added only if
                ' CheckIfValueBaseFW returns True. The From…Where query runs when AddRange
                ' enumerates it.
                baseFWParameterIds.AddRange(From pId In {7192} Where CheckIfValueBaseFW(pId))
                ' Candidate 7194, the discharge trim selector at key 121. It is checked and added
                ' the same way as 7192.
                baseFWParameterIds.AddRange(From pId In {7194} Where CheckIfValueBaseFW(pId))

                ' Candidates 7153 (key 60), 7179 (key 61), 7180 (key 63) and 7181 (key 64). The
                ' filter tests each ID on its own, so this line can contribute any subset of the
                ' four.
                baseFWParameterIds.AddRange(From pId In {7153, 7179, 7180, 7181} Where CheckIfValueBaseFW(pId))
                ' Offers 7180 and 7181 again, both already in the previous candidate list. Any
                ' repeats are dropped by the Distinct step further down.
                baseFWParameterIds.AddRange(From pId In {7180, 7181} Where CheckIfValueBaseFW(pId))
                ' Candidates 7180 (key 63) and 7182 (key 65).
                baseFWParameterIds.AddRange(From pId In {7180, 7182} Where CheckIfValueBaseFW(pId))
                ' Candidates 7153 (key 60), 7151 (key 66), 7180 (key 63) and 7182 (key 65).
                baseFWParameterIds.AddRange(From pId In {7153, 7151, 7180, 7182} Where CheckIfValueBaseFW(pId))
                ' Candidates 7147 (key 68) and 7139 (key 69). This is the only motor list without
                ' 7180.
                baseFWParameterIds.AddRange(From pId In {7147, 7139} Where CheckIfValueBaseFW(pId))
                ' Candidates 7153 (key 60), 7183 (key 67), 7180 (key 63) and 7181 (key 64).
                baseFWParameterIds.AddRange(From pId In {7153, 7183, 7180, 7181} Where CheckIfValueBaseFW(pId))

                ' Candidates 7158 (csaGain, key 90), 7161 (shuntValueCalibration, key 93) and 7163
                ' (factorIDc denominator, key 95).
                baseFWParameterIds.AddRange(From pId In {7158, 7161, 7163} Where CheckIfValueBaseFW(pId))
                ' The same pair 7158 and 7161, with 7166 (key 98) as the third ID.
                baseFWParameterIds.AddRange(From pId In {7158, 7161, 7166} Where CheckIfValueBaseFW(pId))
                ' The same pair 7158 and 7161, with 7169 (key 101) as the third ID.
                baseFWParameterIds.AddRange(From pId In {7158, 7161, 7169} Where CheckIfValueBaseFW(pId))
                ' The same pair 7158 and 7161, with 7172 (key 104) as the third ID.
                baseFWParameterIds.AddRange(From pId In {7158, 7161, 7172} Where CheckIfValueBaseFW(pId))

                ' Offers 7161 alone, an ID the four lines above already offered.
                baseFWParameterIds.AddRange(From pId In {7161} Where CheckIfValueBaseFW(pId))
                ' The lines above offer 33 candidates in total but only 17 different IDs, so at
                ' most 17 remain after Distinct. ToList makes a new list, and that list is what
                ' gets stored at the end.
                baseFWParameterIds = baseFWParameterIds.Distinct.ToList

                ' Runs after the combobox fill and before flattening and storing, so the stored
                ' tree and the flat structure both come from the list this call returns, not from
                ' the one built above.
                PSetDef = SetMinMaxDataTypeLimits(PSetDef, True)

                ' Keeps the current level so it can be put back after GetFlatParameterStructure.
                iDebugLevel = iDefaultDebugLevel
                ' The field holds 1 only while the flat structure is built. Any code that reads it
                ' during that call sees 1.
                iDefaultDebugLevel = 1

                ' Removing first lets a rebuild replace an earlier 1.2.0 entry without a
                ' duplicate-key Add.
                If oParameterSetDefinitionsDict.ContainsKey(CurrentApp) Then oParameterSetDefinitionsDict.Remove(CurrentApp)
                ' Flattens the tree returned by SetMinMaxDataTypeLimits and stores the result
                ' under the same Version key.
                oParameterSetDefinitionsDict.Add(CurrentApp, GetFlatParameterStructure(PSetDef, CurrentApp))

                ' The saved level is put back only when GetFlatParameterStructure returns
                ' normally; an exception from it would skip this line.
                iDefaultDebugLevel = iDebugLevel

                ' Replaces any earlier tree for 1.2.0 so the Add below cannot meet an existing
                ' key.
                If oParameterSetDefinitions.ContainsKey(CurrentApp) Then
                    oParameterSetDefinitions.Remove(CurrentApp)
                End If
                ' Stores the tree itself next to its flat form. The three maps are updated one
                ' after another and match each other once the method returns.
                oParameterSetDefinitions.Add(CurrentApp, PSetDef)

                ' Clears the base-FW ID list stored by an earlier build of this version before the
                ' new one is added.
                If ParameterBaseFWCalculation.ContainsKey(CurrentApp) Then
                    ParameterBaseFWCalculation.Remove(CurrentApp)
                End If
                ' Stores the deduplicated ID list, which holds only the candidates
                ' CheckIfValueBaseFW accepted during this call.
                ParameterBaseFWCalculation.Add(CurrentApp, baseFWParameterIds)
            End If
        End Sub

#End Region

    End Class
End Namespace
