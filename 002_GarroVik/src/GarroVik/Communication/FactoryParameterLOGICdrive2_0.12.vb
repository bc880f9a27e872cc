Imports System.ComponentModel
Imports Lipowsky.Diagnostics.Logging
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices

Namespace GarroVik.Communication
    Partial Public Class FactoryParameterLOGICdrive2_0
        Implements IFactoryParameter

#Region "Parameter Structure"

        ''' <summary>
        ''' Enthält die definiton der FactoryParameter
        ''' </summary>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Sub BuildParameterStructure150(Optional ByVal lazyLoad As Boolean = False)

            'Set version
            Dim structVersion As New Version(1, 5, 0)
            Dim ParamSet As Integer = 7100

            If Not dictFactoryImageSizes.ContainsKey(structVersion) Then
                dictFactoryImageSizes.Add(structVersion, C_FACTORY_IMAGE_SIZE)
            End If

            Dim oStruct As SortedList(Of Integer, SParameterDefinition)

            If Not lazyLoad Then
#Region "FWParameterSet 150"
                'Werte verändern
                'Rename ParameterSet ID from 2000 to 7000. Added new parameter customer visibility (no changes in values of existing parameters)
                'FWPARAMETERSET 7100
                'Parameter: productTypeApplicable verändert, productTypeBits (4bit) entfernt,  firmwareType (8bit) und productLine (4bit) eingefügt
                'FWPARAMETERSET 7150
                'Parameter: csaGain umbenannt, minSpeedFactorHall (2x uint8) => MinSpeedFactorSlowMode, MinSpeedFactorFastMode (2x f16) umbenannt, 
                'currentSampleShift hinzugefügt.

                Dim ParameterBaseFWCalculation_150 As New List(Of Integer)
#Region "App Firmware Identity"
                oStruct = New SortedList(Of Integer, SParameterDefinition)

                'productVariant
                Dim structParameterVariant As New SortedList(Of Integer, SParameterDefinition)
                structParameterVariant.Add(1, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 1,
                                                    .Description = "productVariant",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 4,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Product Variant",
                                                    .TextGerman = "Product Variant",
                                                    .HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.",
                                                    .HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 1,
                                                    .InputControl = EnumInputControl.COMBOBOX,
                                                    .ComboboxElements = New List(Of System.Enum) From {
                                                    enInternalProductVariant_Standard.STANDARD
                                                    },
                                                    .EnableComboboxValueInput = True,
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })

                'productType
                structParameterVariant.Add(2, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 2,
                                                    .Description = "productType",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 12,
                                                    .Bitoffset = 4,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Product Type",
                                                    .TextGerman = "Product Type",
                                                    .HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.",
                                                    .HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 2,
                                                    .InputControl = EnumInputControl.COMBOBOX,
                                                    .ComboboxElements = New List(Of System.Enum) From {
                                                    enInternalProductType.UNKNOWN,
                                                    enInternalProductType.DMS_GENERIC,
                                                    enInternalProductType.DMS_DMD500,
                                                    enInternalProductType.DMS_DMD660,
                                                    enInternalProductType.DMS_DMG90
                                                    },
                                                    .EnableComboboxValueInput = True,
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 13
                                                })

                'firmwareType
                structParameterVariant.Add(3, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 3,
                                                    .Description = "firmwareType",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 16,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Firmware Type",
                                                    .TextGerman = "Firmware Type",
                                                    .HelpTextEnglish = "Firmware Type",
                                                    .HelpTextGerman = "Firmware Type",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 3,
                                                    .InputControl = EnumInputControl.COMBOBOX,
                                                    .ComboboxElements = New List(Of System.Enum) From {
                                                    Communication.EnumFWPlatformType.UNKNOWN,
                                                    Communication.EnumFWPlatformType.OFFICE,
                                                    Communication.EnumFWPlatformType.OFFICE_MODULEKIT,
                                                    Communication.EnumFWPlatformType.HOME_CARE,
                                                    Communication.EnumFWPlatformType.HOME_MODULEKIT,
                                                    Communication.EnumFWPlatformType.HANDSET
                                                    },
                                                    .EnableComboboxValueInput = True,
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 2
                                                })

                'productLine
                structParameterVariant.Add(4, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 4,
                                                    .Description = "productLine",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 4,
                                                    .Bitoffset = 24,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Product Line",
                                                    .TextGerman = "Product Line",
                                                    .HelpTextEnglish = "Product Line",
                                                    .HelpTextGerman = "Product Line",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 4,
                                                    .InputControl = EnumInputControl.COMBOBOX,
                                                    .ComboboxElements = New List(Of System.Enum) From {
                                                    Communication.EnumProductLine.UNKNOWN,
                                                    Communication.EnumProductLine.OFFICE,
                                                    Communication.EnumProductLine.HOME_CARE,
                                                    Communication.EnumProductLine.HANDSET
                                                    },
                                                    .EnableComboboxValueInput = True,
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 1
                                                })

                structParameterVariant.Add(5, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 151,
                                                    .Description = "productVariantApplicable",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 1,
                                                    .Bitoffset = 28,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "productVariantApplicable",
                                                    .TextGerman = "productVariantApplicable",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)",
                                                    .HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)",
                                                    .PCOrder = 5,
                                                    .InputControl = EnumInputControl.CHECKBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })

                structParameterVariant.Add(6, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 152,
                                                    .Description = "productTypeApplicable",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 1,
                                                    .Bitoffset = 29,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "productTypeApplicable",
                                                    .TextGerman = "productTypeApplicable",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks).",
                                                    .HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks).",
                                                    .PCOrder = 6,
                                                    .InputControl = EnumInputControl.CHECKBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })

                structParameterVariant.Add(7, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 153,
                                                    .Description = "firmwareTypeApplicable",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 1,
                                                    .Bitoffset = 30,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "firmwareTypeApplicable",
                                                    .TextGerman = "firmwareTypeApplicable",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks).",
                                                    .HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks).",
                                                    .PCOrder = 7,
                                                    .InputControl = EnumInputControl.CHECKBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })

                structParameterVariant.Add(8, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 154,
                                                    .Description = "productLineApplicable",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 1,
                                                    .Bitoffset = 31,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "productLineApplicable",
                                                    .TextGerman = "productLineApplicable",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks).",
                                                    .HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks).",
                                                    .PCOrder = 8,
                                                    .InputControl = EnumInputControl.CHECKBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })

                oStruct.Add(0,
                            New SParameterDefinition With {
                                                        .ParameterID = ParamSet + 0,
                                                        .Description = "app_firmware_identity",
                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                        .ParameterTypeEn = EnumFWParameterType.COMPLEX,
                                                        .ParameterList = structParameterVariant,
                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                        .Bitcount = 32,
                                                        .Bitoffset = 0,
                                                        .Min = 0,
                                                        .Max = 0,
                                                        .Scaling = 0,
                                                        .Multiplier = 0,
                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                        .ConvertFunctionToFW = Nothing,
                                                        .ConvertFunctionToPC = Nothing,
                                                        .TextEnglish = "",
                                                        .TextGerman = "",
                                                        .GroupNameEnglish = "",
                                                        .GroupNameGerman = "",
                                                        .PCOrder = 0,
                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                        .Unit = "",
                                                        .NumericPrecision = 0,
                                                        .DefaultValue = 0
                                                 })

#End Region

#Region "serial"
                'serial
                oStruct.Add(10,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 6,
                                                            .Description = "serial",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Serial",
                                                            .TextGerman = "Serial",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID).",
                                                            .HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID).",
                                                            .PCOrder = 10,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                    })

#End Region
#Region "hardwareRevision"
                'hardwareRevision
                oStruct.Add(11,
                            New SParameterDefinition With {
                                                        .ParameterID = ParamSet + 73,
                                                        .Description = "hardwareRevision",
                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                        .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                        .ParameterList = Nothing,
                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                        .Bitcount = 8,
                                                        .Bitoffset = 0,
                                                        .Min = 0,
                                                        .Max = 0,
                                                        .Scaling = 0,
                                                        .Multiplier = 0,
                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                        .ConvertFunctionToFW = Nothing,
                                                        .ConvertFunctionToPC = Nothing,
                                                        .TextEnglish = "Hardware Revision",
                                                        .TextGerman = "Hardware Revision",
                                                        .GroupNameEnglish = "",
                                                        .GroupNameGerman = "",
                                                        .HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)",
                                                        .HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)",
                                                        .PCOrder = 11,
                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                        .Unit = "",
                                                        .NumericPrecision = 0,
                                                        .DefaultValue = 1
                                                    })

#End Region
#Region "productionInfo_0-3"
                'productionInfo_0-3
                oStruct.Add(12,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 7,
                                                            .Description = "productionInfo_0-3",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_0-3",
                                                            .TextGerman = "ProductionInfo_0-3",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .PCOrder = 12,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "productionInfo_4-7"
                'productionInfo_4-7
                oStruct.Add(16,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 11,
                                                            .Description = "productionInfo_4-7",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_4-7",
                                                            .TextGerman = "ProductionInfo_4-7",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .PCOrder = 16,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "productionInfo_8-11"
                'productionInfo_8-11
                oStruct.Add(20,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 15,
                                                            .Description = "productionInfo_8-11",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_8-11",
                                                            .TextGerman = "ProductionInfo_8-11",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .PCOrder = 20,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "productionInfo_12-15"
                'productionInfo_12-15
                oStruct.Add(24,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 19,
                                                            .Description = "productionInfo_12-15",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_12-15",
                                                            .TextGerman = "ProductionInfo_12-15",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .PCOrder = 24,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "productionInfo_16-19"
                'productionInfo_16-19
                oStruct.Add(28,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 23,
                                                            .Description = "productionInfo_16-19",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_16-19",
                                                            .TextGerman = "ProductionInfo_16-19",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 28,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "productionInfo_20-23"
                'productionInfo_20-23
                oStruct.Add(32,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 27,
                                                            .Description = "productionInfo_20-23",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_20-23",
                                                            .TextGerman = "ProductionInfo_20-23",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 32,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "productionInfo_24-27"
                'productionInfo_24-27
                oStruct.Add(36,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 31,
                                                            .Description = "productionInfo_24-27",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_24-27",
                                                            .TextGerman = "ProductionInfo_24-27",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 36,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "productionInfo_28-31"
                'productionInfo_28-31
                oStruct.Add(40,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 35,
                                                            .Description = "productionInfo_28-31",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 32,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "ProductionInfo_28-31",
                                                            .TextGerman = "ProductionInfo_28-31",
                                                            .HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 40,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region
#Region "defaultNodeId"
                'defaultNodeId
                oStruct.Add(41,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 163,
                                                            .Description = "t defaultNodeId",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = -128,
                                                            .Max = 127,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Default Node ID",
                                                            .TextGerman = "Default Node ID",
                                                            .GroupNameEnglish = "Developer Feature",
                                                            .GroupNameGerman = "Developer Feature",
                                                            .HelpTextEnglish = "Developer feature for ISP Tune firmware",
                                                            .HelpTextGerman = "Developer feature for ISP Tune firmware",
                                                            .PCOrder = 1000,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region
#Region "billOfMaterialRevision"
                'billOfMaterialRevision
                oStruct.Add(44,
                            New SParameterDefinition With {
                                                        .ParameterID = ParamSet + 77,
                                                        .Description = "billOfMaterialRevision",
                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                        .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                        .ParameterList = Nothing,
                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                        .Bitcount = 16,
                                                        .Bitoffset = 0,
                                                        .Min = 0,
                                                        .Max = 0,
                                                        .Scaling = 0,
                                                        .Multiplier = 0,
                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                        .ConvertFunctionToFW = Nothing,
                                                        .ConvertFunctionToPC = Nothing,
                                                        .TextEnglish = "Bill Of Material Rev",
                                                        .TextGerman = "Bill Of Material Rev",
                                                        .HelpTextEnglish = "Bill Of Material (BOM) Number of Product",
                                                        .HelpTextGerman = "Bill Of Material (BOM) Number of Product",
                                                        .GroupNameEnglish = "",
                                                        .GroupNameGerman = "",
                                                        .PCOrder = 44,
                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                        .Unit = "",
                                                        .NumericPrecision = 0,
                                                        .DefaultValue = 0
                                                    })

#End Region
#Region "flashWriteAutoFlushTimeout"
                'flashWriteAutoFlushTimeout

                Dim oStruct74 As New SortedList(Of Integer, SParameterDefinition)
                oStruct74.Add(51,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 75,
                                                                        .Description = "AutoFlushTimeout",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 15,
                                                                        .Bitoffset = 0,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "AutoFlushTimeout",
                                                                        .TextGerman = "AutoFlushTimeout",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)",
                                                                        .HelpTextGerman = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                    A value of zero means the function is deactivated entirely (no write-back buffering)",
                                                                        .PCOrder = 51,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                                        .Unit = "ms",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct74.Add(52,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 76,
                                                                        .Description = "AutoFlushTimeout Override",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 15,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "AutoFlushTimeout Override",
                                                                        .TextGerman = "AutoFlushTimeout Override",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect.",
                                                                        .HelpTextGerman = "A boolean flag that must be set in order for the override to take effect.",
                                                                        .PCOrder = 52,
                                                                        .InputControl = EnumInputControl.CHECKBOX,
                                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct.Add(50,
                            New SParameterDefinition With {
                                                        .ParameterID = ParamSet + 74,
                                                        .Description = "flashWriteAutoFlushTimeout",
                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                        .ParameterTypeEn = EnumFWParameterType.COMPLEX,
                                                        .ParameterList = oStruct74,
                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                        .Bitcount = 16,
                                                        .Bitoffset = 0,
                                                        .Min = 0,
                                                        .Max = 0,
                                                        .Scaling = 0,
                                                        .Multiplier = 0,
                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                        .ConvertFunctionToFW = Nothing,
                                                        .ConvertFunctionToPC = Nothing,
                                                        .TextEnglish = "",
                                                        .TextGerman = "",
                                                        .GroupNameEnglish = "",
                                                        .GroupNameGerman = "",
                                                        .PCOrder = 50,
                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                        .Unit = "",
                                                        .NumericPrecision = 0,
                                                        .DefaultValue = 0
                                                    })

#End Region

#Region "csaGain"
                'csaGain
                oStruct.Add(90,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 58,
                                                            .Description = "csaGain",
                                                            .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 10,
                                                            .Max = 20,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Csa Gain",
                                                            .TextGerman = "Csa Gain",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Gain for current sense amplifier",
                                                            .HelpTextGerman = "Gain for current sense amplifier",
                                                            .PCOrder = 90,
                                                            .InputControl = EnumInputControl.COMBOBOX,
                                                            .EnableComboboxValueInput = False,
                                                            .ComboboxElements = New List(Of System.Enum) From {
                                                                EnumCSAGainValues.Gain_10,
                                                                EnumCSAGainValues.Gain_20
                                                                },
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 20
                                                        })

#End Region

#Region "Padding"
                oStruct.Add(91, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 59,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 91,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })
#End Region

#Region "initialOffset"
                'initialOffset
                oStruct.Add(92,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 60,
                                                            .Description = "initialOffset",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 100,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Initial Offset",
                                                            .TextGerman = "Initial Offset",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Initial offset value of current sense amplifier.",
                                                            .HelpTextGerman = "Initial offset value of current sense amplifier.",
                                                            .PCOrder = 92,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "%",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 40
                                                        })

#End Region
#Region "shuntValueCalibration"
                'shuntValueCalibration
                oStruct.Add(93,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 61,
                                                            .Description = "shuntValueCalibration",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 20,
                                                            .Scaling = -12,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Shunt Value Calibration",
                                                            .TextGerman = "Shunt Value Calibration",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.",
                                                            .HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.",
                                                            .PCOrder = 93,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "mΩ",
                                                            .NumericPrecision = 5,
                                                            .DefaultValue = 3.5
                                                        })
#End Region
#Region "factorIDc_numerator"
                'factorIDc_numerator
                oStruct.Add(94,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 62,
                                                            .Description = "factorIDc_numerator",
                                                            .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "FactorIDc Numerator",
                                                            .TextGerman = "FactorIDc Numerator",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current.",
                                                            .HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current.",
                                                            .PCOrder = 94,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 292
                                                        })

#End Region
#Region "factorIDc_denominator"
                'factorIDc_denominator
                oStruct.Add(95,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 63,
                                                            .Description = "factorIDc_denominator",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "FactorIDc Denominator",
                                                            .TextGerman = "FactorIDc Denominator",
                                                            .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 95,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 13
                                                        })

#End Region

#Region "Padding"
                oStruct.Add(96, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 64,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 96,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })
#End Region
#Region "factor_numerator"
                'factor_numerator
                oStruct.Add(97,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 65,
                                                            .Description = "factor_numerator",
                                                            .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Factor Numerator",
                                                            .TextGerman = "Factor Numerator",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere.",
                                                            .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere.",
                                                            .PCOrder = 97,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 285
                                                        })

#End Region
#Region "factor_denominator"
                'factor_denominator
                oStruct.Add(98,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 66,
                                                            .Description = "factor_denominator",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Factor Denominator",
                                                            .TextGerman = "Factor Denominator",
                                                            .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 98,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 3
                                                        })

#End Region

#Region "Padding"
                oStruct.Add(99, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 67,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 99,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })
#End Region


#Region "factor1_numerator"
                'factor1_numerator
                oStruct.Add(100,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 68,
                                                            .Description = "factor1_numerator",
                                                            .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Factor1 Numerator",
                                                            .TextGerman = "Factor1 Numerator",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.",
                                                            .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.",
                                                            .PCOrder = 100,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 4464
                                                        })

#End Region
#Region "factor1_denominator"
                'factor1_denominator
                oStruct.Add(101,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 69,
                                                            .Description = "factor1_denominator",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Factor1 Denominator",
                                                            .TextGerman = "Factor1 Denominator",
                                                            .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 101,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 6
                                                        })

#End Region

#Region "Padding"
                oStruct.Add(102, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 70,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 102,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })
#End Region

#Region "factor2_numerator"

                'factor2_numerator
                oStruct.Add(103,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 71,
                                                            .Description = "factor2_numerator",
                                                            .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Factor2 Numerator",
                                                            .TextGerman = "Factor2 Numerator",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.",
                                                            .HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.",
                                                            .PCOrder = 103,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 1578
                                                        })

#End Region
#Region "factor2_denominator"
                'factor2_denominator
                oStruct.Add(104,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 72,
                                                            .Description = "factor2_denominator",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Factor2 Denominator",
                                                            .TextGerman = "Factor2 Denominator",
                                                            .HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .PCOrder = 104,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 5
                                                        })
#End Region

#Region "Padding"
                oStruct.Add(105, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 160,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 105,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })

#End Region

#Region "currentSampleShift"
                'currentSampleShift
                oStruct.Add(106,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 159,
                                                            .Description = "currentSampleShift",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = -128,
                                                            .Max = 127,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "currentSampleShift",
                                                            .TextGerman = "currentSampleShift",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Offset for current sampling point, in 20 MHz clock ticks",
                                                            .HelpTextGerman = "Offset for current sampling point, in 20 MHz clock ticks",
                                                            .PCOrder = 106,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "Padding"
                oStruct.Add(107, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 161,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 107,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })

#End Region


#Region "numberOfPolePairs"
                'numberOfPolePairs
                oStruct.Add(110,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 91,
                                                            .Description = "numberOfPolePairs",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 1,
                                                            .Max = 255,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Number Of Pole Pairs",
                                                            .TextGerman = "Number Of Pole Pairs",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Number of pole pairs of rotor of the motor.",
                                                            .HelpTextGerman = "Number of pole pairs of rotor of the motor.",
                                                            .PCOrder = 110,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 2
                                                        })
#End Region
#Region "bdrvChargeCurrent_bdrvIchargeTrimSelector"
                'bdrvChargeCurrent_bdrvIchargeTrimSelector
                oStruct.Add(120,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 92,
                                                            .Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 59,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Bridge Driver Charge Current",
                                                            .TextGerman = "Bridge Driver Charge Current",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
                                                            .HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
                                                            .PCOrder = 120,
                                                            .InputControl = EnumInputControl.COMBOBOX,
                                                            .EnableComboboxValueInput = False,
                                                            .EnableComboboxValueEnter = True,
                                                            .DisableComboboxShowValue = True,
                                                            .ComboboxTextFormat = Function(value) value.Replace("Current_", "").Replace("mA", "").Replace("_", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString),
                                                            .ComboboxElements = New List(Of System.Enum),
                                                            .Unit = "mA",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 25
                                                        })
#End Region

#Region "bdrvDischargeCurrent_bdrvIdischargeTrimSelector"
                'bdrvDischargeCurrent_bdrvIdischargeTrimSelector
                oStruct.Add(121,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 94,
                                                            .Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 59,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Bridge Driver Discharge Current",
                                                            .TextGerman = "Bridge Driver Discharge Current",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
                                                            .HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
                                                            .PCOrder = 122,
                                                            .InputControl = EnumInputControl.COMBOBOX,
                                                            .EnableComboboxValueInput = False,
                                                            .EnableComboboxValueEnter = True,
                                                            .DisableComboboxShowValue = True,
                                                            .ComboboxTextFormat = Function(value) value.Replace("Current_", "").Replace("mA", "").Replace("_", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString),
                                                            .ComboboxElements = New List(Of System.Enum),
                                                            .Unit = "mA",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 25
                                                        })
#End Region

#Region "bdrvIchargeDischargeFullRange"

                'bdrvIchargeDischargeFullRange
                Dim oStruct122 As New SortedList(Of Integer, SParameterDefinition)
                oStruct122.Add(123,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 93,
                                                                        .Description = "bdrvChargeCurrent_bdrvIchargeFullRange",
                                                                        .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 0,
                                                                        .Min = 0,
                                                                        .Max = 1,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                                        .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                                        .TextEnglish = "bdrvIchargeFullRange",
                                                                        .TextGerman = "bdrvIchargeFullRange",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "",
                                                                        .HelpTextGerman = "",
                                                                        .PCOrder = 123,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct122.Add(124,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 95,
                                                                        .Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange",
                                                                        .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 1,
                                                                        .Min = 0,
                                                                        .Max = 1,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                                        .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                                        .TextEnglish = "bdrvIdischargeFullRange",
                                                                        .TextGerman = "bdrvIdischargeFullRange",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "",
                                                                        .HelpTextGerman = "",
                                                                        .PCOrder = 124,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct.Add(122,
                            New SParameterDefinition With {
                                                        .ParameterID = ParamSet + 162,
                                                        .Description = "bdrvIchargeDischargeFullRange",
                                                        .ParamClassificationEn = EnumParameterClassification.FW_PARAMETER,
                                                        .ParameterTypeEn = EnumFWParameterType.COMPLEX,
                                                        .ParameterList = oStruct122,
                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                        .Bitcount = 8,
                                                        .Bitoffset = 0,
                                                        .Min = 0,
                                                        .Max = 0,
                                                        .Scaling = 0,
                                                        .Multiplier = 0,
                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                        .ConvertFunctionToFW = Nothing,
                                                        .ConvertFunctionToPC = Nothing,
                                                        .TextEnglish = "",
                                                        .TextGerman = "",
                                                        .GroupNameEnglish = "",
                                                        .GroupNameGerman = "",
                                                        .PCOrder = 122,
                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                        .Unit = "",
                                                        .NumericPrecision = 0,
                                                        .DefaultValue = 0
                                                    })

#End Region

#Region "bdrvDeadTime"
                'bdrvDeadTime
                oStruct.Add(125,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 96,
                                                            .Description = "bdrvDeadTime",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = CDec(12.75R),
                                                            .Scaling = 0,
                                                            .Multiplier = 20,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Dead Time",
                                                            .TextGerman = "Dead Time",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.",
                                                            .HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.",
                                                            .PCOrder = 125,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "µs",
                                                            .NumericPrecision = 2,
                                                            .DefaultValue = 1.8
                                                        })
#End Region

#Region "chargePumpStartupTimeMs"
                'chargePumpStartupTimeMs
                oStruct.Add(126,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 137,
                                                            .Description = "chargePumpStartupTimeMs",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 255,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Charge Pump ON Time",
                                                            .TextGerman = "Charge Pump ON Time",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.",
                                                            .HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.",
                                                            .PCOrder = 126,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "ms",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 30
                                                        })
#End Region

#Region "drain_source_mon_settings"
                'drain_source_mon_settings
                Dim oStruct138 As New SortedList(Of Integer, SParameterDefinition)
                oStruct138.Add(128,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 139,
                                                                        .Description = "bdrvDsmonOverrideEnabled",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 0,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Bridge Drv Drain-Source Mon",
                                                                        .TextGerman = "Bridge Drv Drain-Source Mon",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring.",
                                                                        .HelpTextGerman = "Enable override values for bridge driver drain-source monitoring.",
                                                                        .PCOrder = 128,
                                                                        .InputControl = EnumInputControl.CHECKBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(129,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 140,
                                                                        .Description = "bdrvDsmonHSFilterTime",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 1,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Drain-Source Mon High Side Filter Time",
                                                                        .TextGerman = "Drain-Source Mon High Side Filter Time",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection.",
                                                                        .HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection.",
                                                                        .PCOrder = 129,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(130,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 141,
                                                                        .Description = "bdrvDsmonLSFilterTime",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 3,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Drain-Source Mon Low Side Filter Time",
                                                                        .TextGerman = "Drain-Source Mon Low Side Filter Time",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection.",
                                                                        .HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection.",
                                                                        .PCOrder = 130,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(131,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 142,
                                                                        .Description = "bdrvDsmonBlankingTime",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 5,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Drain-Source Mon Blanking Time",
                                                                        .TextGerman = "Drain-Source Mon Blanking Time",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection.",
                                                                        .HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection.",
                                                                        .PCOrder = 131,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(132,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 143,
                                                                        .Description = "bdrvDsmonVThresh",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 3,
                                                                        .Bitoffset = 7,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Drain-Source Mon Voltage Threshold",
                                                                        .TextGerman = "Drain-Source Mon Voltage Threshold",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection.",
                                                                        .HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection.",
                                                                        .PCOrder = 132,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(133,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 144,
                                                                        .Description = "bdrvCcpOverrideEnabled",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 10,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Cross-Current Protection Override",
                                                                        .TextGerman = "Cross-Current Protection Override",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver cross-current protection override enable.",
                                                                        .HelpTextGerman = "Bridge driver cross-current protection override enable.",
                                                                        .PCOrder = 133,
                                                                        .InputControl = EnumInputControl.CHECKBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(134,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 145,
                                                                        .Description = "bdrvCcpDisable",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 11,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Disable Cross-Current Protection",
                                                                        .TextGerman = "Disable Cross-Current Protection",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver cross-current protection disable.",
                                                                        .HelpTextGerman = "Bridge driver cross-current protection disable.",
                                                                        .PCOrder = 134,
                                                                        .InputControl = EnumInputControl.CHECKBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(135,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 146,
                                                                        .Description = "bdrvCcpTimsel",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 12,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Cross-Current Prot Time",
                                                                        .TextGerman = "Cross-Current Prot Time",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver cross-current protection time selection.",
                                                                        .HelpTextGerman = "Bridge driver cross-current protection time selection.",
                                                                        .PCOrder = 135,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })
                oStruct138.Add(136,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 147,
                                                                        .Description = "bdrvCcpTimmul",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 14,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "Cross-Current Prot Time Multiplier",
                                                                        .TextGerman = "Cross-Current Prot Time Multiplier",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection.",
                                                                        .HelpTextGerman = "Bridge driver cross-current protection time multiplier selection.",
                                                                        .PCOrder = 136,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct.Add(127,
                            New SParameterDefinition With {
                                                        .ParameterID = ParamSet + 138,
                                                        .Description = "drain_source_mon_settings",
                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                        .ParameterTypeEn = EnumFWParameterType.COMPLEX,
                                                        .ParameterList = oStruct138,
                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                        .Bitcount = 16,
                                                        .Bitoffset = 0,
                                                        .Min = 0,
                                                        .Max = 0,
                                                        .Scaling = 0,
                                                        .Multiplier = 0,
                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                        .ConvertFunctionToFW = Nothing,
                                                        .ConvertFunctionToPC = Nothing,
                                                        .TextEnglish = "",
                                                        .TextGerman = "",
                                                        .GroupNameEnglish = "",
                                                        .GroupNameGerman = "",
                                                        .PCOrder = 127,
                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                        .Unit = "",
                                                        .NumericPrecision = 0,
                                                        .DefaultValue = 0
                                                    })

#End Region

#Region "productionTestMode"
                'productionTestMode
                oStruct.Add(140,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 97,
                                                            .Description = "productionTestMode",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 255,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Production Test Mode",
                                                            .TextGerman = "Production Test Mode",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)",
                                                            .HelpTextGerman = "Selects specific production test mode (0 to disable production test support)",
                                                            .PCOrder = 140,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

#Region "Padding"
                oStruct.Add(141, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 88,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 141,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })
#End Region


#Region "sensorType"
                'sensorType
                oStruct.Add(150,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 101,
                                                            .Description = "sensorType",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 255,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Sensor Type",
                                                            .TextGerman = "Sensor Type",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).",
                                                            .HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).",
                                                            .PCOrder = 150,
                                                            .InputControl = EnumInputControl.COMBOBOX,
                                                            .ComboboxElements = New List(Of System.Enum) From {
                                                                                        EnumSensorType.NONE,
                                                                                        EnumSensorType.SINGLE,
                                                                                        EnumSensorType.DUAL
                                                                                    },
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 2
                                                        })

#End Region

#Region "invertSensor"
                'invertSensor
                oStruct.Add(151,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 102,
                                                            .Description = "invertSensor",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 1,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Invert Sensor",
                                                            .TextGerman = "Invert Sensor",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.",
                                                            .HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.",
                                                            .PCOrder = 151,
                                                            .InputControl = EnumInputControl.CHECKBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 1
                                                        })

#End Region

#Region "speedFactorSlow"
                'speedFactorSlow
                oStruct.Add(152,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 103,
                                                            .Description = "speedFactorSlow",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 100,
                                                            .Scaling = -7,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Speed Factor Slow Mode",
                                                            .TextGerman = "Speed Factor Slow Mode",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                                                            .HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                                                            .PCOrder = 152,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "%",
                                                            .NumericPrecision = 3,
                                                            .DefaultValue = 0.95
                                                        })

#End Region

#Region "speedFactorFast"
                'speedFactorFast
                oStruct.Add(153,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 104,
                                                            .Description = "speedFactorFast",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 100,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Speed Factor Fast Mode",
                                                            .TextGerman = "Speed Factor Fast Mode",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                                                            .HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed from pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                                                            .PCOrder = 153,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "%",
                                                            .NumericPrecision = 3,
                                                            .DefaultValue = 0.95
                                                        })

#End Region

#Region "impulseTimeoutInTicks"
                'impulseTimeoutInTicks
                oStruct.Add(154,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 105,
                                                            .Description = "impulseTimeoutInTicks",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 1000,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Impulse Timeout",
                                                            .TextGerman = "Impulse Timeout",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                                                            .HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                                                            .PCOrder = 154,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "ms",
                                                            .NumericPrecision = 2,
                                                            .DefaultValue = 800
                                                        })

#End Region

#Region "impulseTimeoutAfterStartInTicks"
                'impulseTimeoutAfterStartInTicks
                oStruct.Add(155,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 106,
                                                            .Description = "impulseTimeoutAfterStartInTicks",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 65535,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Impulse Timeout After Start",
                                                            .TextGerman = "Impulse Timeout After Start",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                                                            .HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                                                            .PCOrder = 155,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "ms",
                                                            .NumericPrecision = 2,
                                                            .DefaultValue = 1200
                                                        })
#End Region

#Region "directionMismatchTimeoutInTicks"
                'directionMismatchTimeoutInTicks
                oStruct.Add(156,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 107,
                                                            .Description = "directionMismatchTimeoutInTicks",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 65535,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Direction Mismatch Timeout",
                                                            .TextGerman = "Direction Mismatch Timeout",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Direction mismatch timeout",
                                                            .HelpTextGerman = "Direction mismatch timeout",
                                                            .PCOrder = 156,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "ms",
                                                            .NumericPrecision = 2,
                                                            .DefaultValue = 3000
                                                        })
#End Region

#Region "factAdaptiveTimeoutOn"
                'factAdaptiveTimeoutOn
                oStruct.Add(157,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 108,
                                                            .Description = "factAdaptiveTimeoutOn",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 1,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Adaptive Timeout",
                                                            .TextGerman = "Adaptive Timeout",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'.",
                                                            .HelpTextGerman = "If enabled, the actual timeout threshold while moving will be 'Fact Adaptive Timeout' times the last hall time. If disabled, the timeout threshold is always the fixed threshold 'Pulse Timeout'.",
                                                            .PCOrder = 157,
                                                            .InputControl = EnumInputControl.CHECKBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 1
                                                        })
#End Region

#Region "factAdaptiveTimeout"
                'factAdaptiveTimeout
                oStruct.Add(158,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 109,
                                                            .Description = "factAdaptiveTimeout",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = CDec(31.87R),
                                                            .Scaling = -3,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Factor Adaptive Timeout",
                                                            .TextGerman = "Factor Adaptive Timeout",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.",
                                                            .HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.",
                                                            .PCOrder = 158,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "ms",
                                                            .NumericPrecision = 3,
                                                            .DefaultValue = 2
                                                        })
#End Region

#Region "minSpeedFastMode"
                'minSpeedFastMode
                oStruct.Add(159,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 110,
                                                            .Description = "minSpeedFastMode",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 255,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Min Speed Fast Mode",
                                                            .TextGerman = "Min Speed Fast Mode",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).",
                                                            .HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).",
                                                            .PCOrder = 159,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "imp/s",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 25
                                                        })
#End Region

#Region "factFromLastSpeed1Imp"
                'factFromLastSpeed1Imp
                oStruct.Add(160,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 111,
                                                            .Description = "factFromLastSpeed1Imp",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 100,
                                                            .Scaling = -7,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Fact From Last Speed - 1st Imp",
                                                            .TextGerman = "Fact From Last Speed - 1st Imp",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.",
                                                            .HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.",
                                                            .PCOrder = 160,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "%",
                                                            .NumericPrecision = 2,
                                                            .DefaultValue = 10
                                                        })
#End Region

#Region "factFromLastSpeed2Imp"
                'factFromLastSpeed2Imp
                oStruct.Add(161,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 112,
                                                            .Description = "factFromLastSpeed2Imp",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 100,
                                                            .Scaling = -7,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Fact From Last Speed - 2nd Imp",
                                                            .TextGerman = "Fact From Last Speed - 2nd Imp",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration",
                                                            .HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together with 'Factor from Last Speed - 1st Pulse', this is a cheap and simple model for the expected acceleration",
                                                            .PCOrder = 161,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "%",
                                                            .NumericPrecision = 2,
                                                            .DefaultValue = 25
                                                        })
#End Region

#Region "sleepModeSampleDelay"
                'sleepModeSampleDelay
                oStruct.Add(162,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 113,
                                                            .Description = "sleepModeSampleDelay",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Sleep Mode Sample Delay",
                                                            .TextGerman = "Sleep Mode Sample Delay",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.",
                                                            .HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.",
                                                            .PCOrder = 162,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "µs",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 2001
                                                        })
#End Region

#Region "impulsesPerMechanicalRevolution"
                'impulsesPerMechanicalRevolution
                oStruct.Add(163,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 114,
                                                            .Description = "impulsesPerMechanicalRevolution",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Impulses per Mech Rev",
                                                            .TextGerman = "Impulses per Mech Rev",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Conversion factor from impulses to motor revolutions",
                                                            .HelpTextGerman = "Conversion factor from impulses to motor revolutions",
                                                            .PCOrder = 163,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "imp/rev",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 2
                                                        })
#End Region

#Region "Padding"
                oStruct.Add(164, New SParameterDefinition With {
                                                    .ParameterID = ParamSet + 115,
                                                    .Description = "Unused/Padding",
                                                    .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                    .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                    .ParameterList = Nothing,
                                                    .SignedEn = EnumSigned.UNSIGNED,
                                                    .Bitcount = 8,
                                                    .Bitoffset = 0,
                                                    .Min = 0,
                                                    .Max = 0,
                                                    .Scaling = 0,
                                                    .Multiplier = 0,
                                                    .ACL = EnumAccessControl.READ_WRITE,
                                                    .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                    .ConvertFunctionToFW = Nothing,
                                                    .ConvertFunctionToPC = Nothing,
                                                    .TextEnglish = "Unused/Padding",
                                                    .TextGerman = "Unused/Padding",
                                                    .GroupNameEnglish = "",
                                                    .GroupNameGerman = "",
                                                    .PCOrder = 164,
                                                    .InputControl = EnumInputControl.TEXTBOX,
                                                    .ComboboxElements = New List(Of System.Enum)(),
                                                    .Unit = "",
                                                    .NumericPrecision = 0,
                                                    .DefaultValue = 0
                                                })
#End Region
#Region "calibrationValuesVcp_offset"
                'calibrationValuesVcp_offset
                oStruct.Add(170,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 116,
                                                            .Description = "calibrationValuesVcp.offset",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "VCP Offset",
                                                            .TextGerman = "VCP Offset",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .PCOrder = 170,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 127
                                                        })
#End Region

#Region "calibrationValuesVcp_gain"
                'calibrationValuesVcp_gain
                oStruct.Add(171,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 117,
                                                            .Description = "calibrationValuesVcp.gain",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "VCP Gain",
                                                            .TextGerman = "VCP Gain",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .PCOrder = 171,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 127
                                                        })
#End Region

#Region "calibrationValuesVmon_offset"
                'calibrationValuesVmon_offset
                oStruct.Add(172,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 118,
                                                            .Description = "calibrationValuesVmon.offset",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Vmon Offset",
                                                            .TextGerman = "Vmon Offset",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .PCOrder = 172,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 127
                                                        })
#End Region

#Region "calibrationValuesVmon_gain"
                'calibrationValuesVmon_gain
                oStruct.Add(173,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 119,
                                                            .Description = "calibrationValuesVmon.gain",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Vmon Gain",
                                                            .TextGerman = "Vmon Gain",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used.",
                                                            .PCOrder = 173,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 127
                                                        })
#End Region

#Region "mcalmeasurementcore_mon_settings"
                'mcalmeasurementcore_mon_settings

                Dim oStruct180 As New SortedList(Of Integer, SParameterDefinition)
                oStruct180.Add(181,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 126,
                                                                        .Description = "calibEnable",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 0,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "calibEnable",
                                                                        .TextGerman = "calibEnable",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.",
                                                                        .PCOrder = 181,
                                                                        .InputControl = EnumInputControl.CHECKBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 1
                                                                    })

                oStruct180.Add(182,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 127,
                                                                        .Description = "outputFilterSelect",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 1,
                                                                        .Bitoffset = 1,
                                                                        .Min = 0,
                                                                        .Max = 0,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "outputFilterSelect",
                                                                        .TextGerman = "outputFilterSelect",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.",
                                                                        .PCOrder = 182,
                                                                        .InputControl = EnumInputControl.CHECKBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 1
                                                                    })

                oStruct180.Add(183,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 128,
                                                                        .Description = "lowerTriggerLevel",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 8,
                                                                        .Bitoffset = 2,
                                                                        .Min = 24,
                                                                        .Max = 226,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "lowerTriggerLevel",
                                                                        .TextGerman = "lowerTriggerLevel",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                                                                        .PCOrder = 183,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 115
                                                                    })

                oStruct180.Add(184,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 129,
                                                                        .Description = "upperTriggerLevel",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 8,
                                                                        .Bitoffset = 10,
                                                                        .Min = 24,
                                                                        .Max = 226,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "upperTriggerLevel",
                                                                        .TextGerman = "upperTriggerLevel",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                                                                        .PCOrder = 184,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 145
                                                                    })

                oStruct180.Add(185,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 130,
                                                                        .Description = "filterCoefficients",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 18,
                                                                        .Min = 0,
                                                                        .Max = 3,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "filterCoefficients",
                                                                        .TextGerman = "filterCoefficients",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.",
                                                                        .PCOrder = 185,
                                                                        .InputControl = EnumInputControl.COMBOBOX,
                                                                        .ComboboxElements = New List(Of System.Enum) From {
                                                                                EnumFilterCoefficientsWeights.ONE_HALF,
                                                                                EnumFilterCoefficientsWeights.ONE_QUARTER,
                                                                                EnumFilterCoefficientsWeights.ONE_EIGHTH,
                                                                                EnumFilterCoefficientsWeights.ONE_SIXTEENTH
                                                                            },
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 2
                                                                    })

                oStruct180.Add(186,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 131,
                                                                        .Description = "lowerTriggerTime",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 3,
                                                                        .Bitoffset = 20,
                                                                        .Min = 0,
                                                                        .Max = 7,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "lowerTriggerTime",
                                                                        .TextGerman = "lowerTriggerTime",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                                                                        .PCOrder = 186,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct180.Add(187,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 132,
                                                                        .Description = "lowerHysteresis",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 23,
                                                                        .Min = 0,
                                                                        .Max = 3,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "lowerHysteresis",
                                                                        .TextGerman = "lowerHysteresis",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold",
                                                                        .PCOrder = 187,
                                                                        .InputControl = EnumInputControl.COMBOBOX,
                                                                        .ComboboxElements = New List(Of System.Enum) From {
                                                                                EnumHysteresis.OFF,
                                                                                EnumHysteresis.FOUR,
                                                                                EnumHysteresis.EIGHT,
                                                                                EnumHysteresis.SIXTEEN
                                                                            },
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 1
                                                                    })

                oStruct180.Add(188,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 133,
                                                                        .Description = "upperTriggerTime",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 3,
                                                                        .Bitoffset = 25,
                                                                        .Min = 0,
                                                                        .Max = 7,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "upperTriggerTime",
                                                                        .TextGerman = "upperTriggerTime",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                                                                        .PCOrder = 188,
                                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                                        .ComboboxElements = New List(Of System.Enum),
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct180.Add(189,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 134,
                                                                        .Description = "upperHysteresis",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 28,
                                                                        .Min = 0,
                                                                        .Max = 3,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "upperHysteresis",
                                                                        .TextGerman = "upperHysteresis",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold",
                                                                        .PCOrder = 189,
                                                                        .InputControl = EnumInputControl.COMBOBOX,
                                                                        .ComboboxElements = New List(Of System.Enum) From {
                                                                                EnumHysteresis.OFF,
                                                                                EnumHysteresis.FOUR,
                                                                                EnumHysteresis.EIGHT,
                                                                                EnumHysteresis.SIXTEEN
                                                                            },
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 1
                                                                    })

                oStruct180.Add(190,
                                            New SParameterDefinition With {
                                                                        .ParameterID = ParamSet + 135,
                                                                        .Description = "measurementMode",
                                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                                        .ParameterTypeEn = EnumFWParameterType.BITELEMENT,
                                                                        .ParameterList = Nothing,
                                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                                        .Bitcount = 2,
                                                                        .Bitoffset = 30,
                                                                        .Min = 0,
                                                                        .Max = 2,
                                                                        .Scaling = 0,
                                                                        .Multiplier = 0,
                                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                                        .ConvertFunctionToFW = Nothing,
                                                                        .ConvertFunctionToPC = Nothing,
                                                                        .TextEnglish = "measurementMode",
                                                                        .TextGerman = "measurementMode",
                                                                        .GroupNameEnglish = "",
                                                                        .GroupNameGerman = "",
                                                                        .HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal",
                                                                        .HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal",
                                                                        .PCOrder = 190,
                                                                        .InputControl = EnumInputControl.COMBOBOX,
                                                                        .ComboboxElements = New List(Of System.Enum) From {
                                                                                EnumMeasurementMode.UPPER_LOWER_VOLT_LMT,
                                                                                EnumMeasurementMode.LOWER_VOLT_LIMIT,
                                                                                EnumMeasurementMode.UPPER_VOLT_LIMIT
                                                                            },
                                                                        .EnableComboboxValueInput = False,
                                                                        .Unit = "",
                                                                        .NumericPrecision = 0,
                                                                        .DefaultValue = 0
                                                                    })

                oStruct.Add(180,
                            New SParameterDefinition With {
                                                        .ParameterID = ParamSet + 125,
                                                        .Description = "mcalmeasurementcore_mon_settings",
                                                        .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                        .ParameterTypeEn = EnumFWParameterType.COMPLEX,
                                                        .ParameterList = oStruct180,
                                                        .SignedEn = EnumSigned.UNSIGNED,
                                                        .Bitcount = 32,
                                                        .Bitoffset = 0,
                                                        .Min = 0,
                                                        .Max = 0,
                                                        .Scaling = 0,
                                                        .Multiplier = 0,
                                                        .ACL = EnumAccessControl.READ_WRITE,
                                                        .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                        .ConvertFunctionToFW = Nothing,
                                                        .ConvertFunctionToPC = Nothing,
                                                        .TextEnglish = "",
                                                        .TextGerman = "",
                                                        .GroupNameEnglish = "",
                                                        .GroupNameGerman = "",
                                                        .PCOrder = 180,
                                                        .InputControl = EnumInputControl.TEXTBOX,
                                                        .ComboboxElements = New List(Of System.Enum)(),
                                                        .Unit = "",
                                                        .NumericPrecision = 0,
                                                        .DefaultValue = 0
                                                    })

#End Region
#Region "upperVsLimit"
                'upperVsLimit
                oStruct.Add(200,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 120,
                                                            .Description = "upperVsLimit",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 100,
                                                            .Scaling = -10,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Upper VS Limit",
                                                            .TextGerman = "Upper VS Limit",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.",
                                                            .HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.",
                                                            .PCOrder = 200,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "V",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 31
                                                        })

#End Region

#Region "lowerVsLimit"
                'lowerVsLimit
                oStruct.Add(201,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 121,
                                                            .Description = "lowerVsLimit",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 100,
                                                            .Scaling = -10,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "Lower VS Limit",
                                                            .TextGerman = "Lower VS Limit",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.",
                                                            .HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.",
                                                            .PCOrder = 201,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "V",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 15
                                                        })

#End Region

#Region "bootErrorDetectionTimeout"
                'bootErrorDetectionTimeout
                oStruct.Add(202,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 122,
                                                            .Description = "bootErrorDetectionTimeout",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 10000,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Boot Error Detection Time",
                                                            .TextGerman = "Boot Error Detection Time",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage.",
                                                            .HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage.",
                                                            .PCOrder = 202,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "ms",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 5000
                                                        })

#End Region

#Region "lockInAmpQuadraticCoefficient"
                'lockInAmpQuadraticCoefficient
                oStruct.Add(205,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 148,
                                                            .Description = "lockInAmpQuadraticCoefficient",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = -0.0015D,
                                                            .Max = 0.0015D,
                                                            .Scaling = -15,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "lockInAmpQuadraticCoefficient",
                                                            .TextGerman = "lockInAmpQuadraticCoefficient",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.",
                                                            .HelpTextGerman = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.",
                                                            .PCOrder = 205,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 4,
                                                            .DefaultValue = 0.0
                                                        })

#End Region


#Region "lockInAmpLinearCoefficient"
                'lockInAmpLinearCoefficient
                oStruct.Add(206,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 149,
                                                            .Description = "lockInAmpLinearCoefficient",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = -7,
                                                            .Max = 7,
                                                            .Scaling = -12,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = AddressOf ScaleToFWFunction,
                                                            .ConvertFunctionToPC = AddressOf ScaleToPCFunction,
                                                            .TextEnglish = "lockInAmpLinearCoefficient",
                                                            .TextGerman = "lockInAmpLinearCoefficient",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.",
                                                            .HelpTextGerman = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.",
                                                            .PCOrder = 206,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 4,
                                                            .DefaultValue = 1.0
                                                        })

#End Region


#Region "lockInAmpConstant"
                'lockInAmpConstant
                oStruct.Add(207,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 150,
                                                            .Description = "lockInAmpConstant",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.SIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "lockInAmpConstant",
                                                            .TextGerman = "lockInAmpConstant",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Constant term for quadratic polynomial calculation.",
                                                            .HelpTextGerman = "Constant term for quadratic polynomial calculation.",
                                                            .PCOrder = 207,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region
#Region "brokenSensorAbsLimit"
                'brokenSensorAbsLimit
                oStruct.Add(208,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 155,
                                                            .Description = "brokenSensorAbsLimit",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 32767,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "brokenSensorAbsLimit",
                                                            .TextGerman = "brokenSensorAbsLimit",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.",
                                                            .HelpTextGerman = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.",
                                                            .PCOrder = 208,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 29490
                                                        })
#End Region
#Region "brokenSensorDeltaLimit"
                'brokenSensorDeltaLimit
                oStruct.Add(209,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 156,
                                                            .Description = "brokenSensorDeltaLimit",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 32767,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "brokenSensorDeltaLimit",
                                                            .TextGerman = "brokenSensorDeltaLimit",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.",
                                                            .HelpTextGerman = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.",
                                                            .PCOrder = 209,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 9830
                                                        })
#End Region
#Region "brokenSensorHighpassFilterLimit"
                'brokenSensorHighpassFilterLimit
                oStruct.Add(210,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 157,
                                                            .Description = "brokenSensorHighpassFilterLimit",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 16,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 32767,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "brokenSensorHighpassFilterLimit",
                                                            .TextGerman = "brokenSensorHighpassFilterLimit",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.",
                                                            .HelpTextGerman = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.",
                                                            .PCOrder = 210,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 1500
                                                        })
#End Region
#Region "brokenSensorHighpassFilterFactor"
                'brokenSensorHighpassFilterFactor
                oStruct.Add(211,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 158,
                                                            .Description = "brokenSensorHighpassFilterFactor ",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 1,
                                                            .Max = 16,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "brokenSensorHighpassFilterFactor ",
                                                            .TextGerman = "brokenSensorHighpassFilterFactor ",
                                                            .GroupNameEnglish = "",
                                                            .GroupNameGerman = "",
                                                            .HelpTextEnglish = "Filter factor of the 1. order high-pass filter for the broken sensor detection.",
                                                            .HelpTextGerman = "Filter factor of the 1. order high-pass filter for the broken sensor detection.",
                                                            .PCOrder = 211,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .EnableComboboxValueInput = False,
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 1
                                                        })
#End Region

#Region "defaultNumberOfNodesInNetwork"
                'defaultNumberOfNodesInNetwork
                oStruct.Add(212,
                                New SParameterDefinition With {
                                                            .ParameterID = ParamSet + 164,
                                                            .Description = "defaultNumberOfNodesInNetwork",
                                                            .ParamClassificationEn = EnumParameterClassification.PARAMETER,
                                                            .ParameterTypeEn = EnumFWParameterType.PARAMETER,
                                                            .ParameterList = Nothing,
                                                            .SignedEn = EnumSigned.UNSIGNED,
                                                            .Bitcount = 8,
                                                            .Bitoffset = 0,
                                                            .Min = 0,
                                                            .Max = 0,
                                                            .Scaling = 0,
                                                            .Multiplier = 0,
                                                            .ACL = EnumAccessControl.READ_WRITE,
                                                            .CustomerVisibility = EnumAccessControl.NO_ACCESS,
                                                            .ConvertFunctionToFW = Nothing,
                                                            .ConvertFunctionToPC = Nothing,
                                                            .TextEnglish = "Default Num of Network Nodes",
                                                            .TextGerman = "Default Num of Network Nodes",
                                                            .GroupNameEnglish = "Developer Feature",
                                                            .GroupNameGerman = "Developer Feature",
                                                            .HelpTextEnglish = "Developer feature for ISP Tune firmware",
                                                            .HelpTextGerman = "Developer feature for ISP Tune firmware",
                                                            .PCOrder = 1001,
                                                            .InputControl = EnumInputControl.TEXTBOX,
                                                            .ComboboxElements = New List(Of System.Enum)(),
                                                            .Unit = "",
                                                            .NumericPrecision = 0,
                                                            .DefaultValue = 0
                                                        })

#End Region

                '■■■ Katalog-Spezifische Definitionen: BEGIN ■■■
                For Each tParameter In oStruct
                    'Ja ja, kann man auch schöner erledigen...
                    ' Interpretation des als 'ParameterList' angegebenen Enum über die vorgesehenen Klassen macht die GUI überflüssig.
                    If tParameter.Value.ParameterID = ParamSet + 92 Or tParameter.Value.ParameterID = ParamSet + 94 Then
                        tParameter.Value.ComboboxElements.AddRange(System.Enum.GetValues(GetType(EnumChargeDischargeCurrent)).Cast(Of System.Enum).ToList)
                    End If
                Next
                '■■■ Katalog-Spezifische Definitionen: ENDE ■■■

                'Hier wird die Liste der Parameter, die 2-Byte-Felder belegen aufgebaut.
                ParameterBaseFWCalculation_150.AddRange(From vParamID As Integer In {ParamSet + 92} Where Not ParameterBaseFWCalculation_150.Contains(vParamID))
                ParameterBaseFWCalculation_150.AddRange(From vParamID As Integer In {ParamSet + 94} Where Not ParameterBaseFWCalculation_150.Contains(vParamID))
                ParameterBaseFWCalculation_150.AddRange(From vParamID As Integer In {ParamSet + 58, ParamSet + 61, ParamSet + 63} Where Not ParameterBaseFWCalculation_150.Contains(vParamID))
                ParameterBaseFWCalculation_150.AddRange(From vParamID As Integer In {ParamSet + 58, ParamSet + 61, ParamSet + 66} Where Not ParameterBaseFWCalculation_150.Contains(vParamID))
                ParameterBaseFWCalculation_150.AddRange(From vParamID As Integer In {ParamSet + 58, ParamSet + 61, ParamSet + 69} Where Not ParameterBaseFWCalculation_150.Contains(vParamID))
                ParameterBaseFWCalculation_150.AddRange(From vParamID As Integer In {ParamSet + 58, ParamSet + 61, ParamSet + 72} Where Not ParameterBaseFWCalculation_150.Contains(vParamID))
                ParameterBaseFWCalculation_150.AddRange(From vParamID As Integer In {ParamSet + 61} Where Not ParameterBaseFWCalculation_150.Contains(vParamID))
                ParameterBaseFWCalculation_150 = ParameterBaseFWCalculation_150.Distinct.ToList

                'Rekursives Setzen von Min/Max
                oStruct = SetMinMaxDataTypeLimits(oStruct, True)

#End Region

                ' Flache Definition erzeugen
                Dim debugLevel As Integer = iDefaultDebugLevel
                iDefaultDebugLevel = 1
                If oParameterSetDefinitionsDict.ContainsKey(structVersion) Then
                    oParameterSetDefinitionsDict.Remove(structVersion)
                End If
                oParameterSetDefinitionsDict.Add(structVersion, GetFlatParameterStructure(oStruct, structVersion))
                iDefaultDebugLevel = debugLevel

                ' Komplexe Definition erzeugen
                If oParameterSetDefinitions.ContainsKey(structVersion) Then
                    oParameterSetDefinitions.Remove(structVersion)
                End If

                oParameterSetDefinitions.Add(structVersion, oStruct)

                'Ab hier folgt die Sammlung der Parameter, die in die Ziel-Faktory verschoben werden sollen
                If ParameterBaseFWCalculation.ContainsKey(structVersion) Then
                    ParameterBaseFWCalculation.Remove(structVersion)
                End If
                ParameterBaseFWCalculation.Add(structVersion, ParameterBaseFWCalculation_150)

            End If
        End Sub

#End Region

    End Class

End Namespace
