' Drives a control box on a serial port through the connect, transfer and unlock helpers of its
' XCP base class, and holds lookup tables that tie product types, product variants and identifier
' strings to device enums. The constructor fills those tables and the default connect limits once
' per instance. Presence checks go through the private IsAlive overload. It resets the port,
' lowers the shared timeout and retry settings, can raise DTR and repeat the connect frame as a
' burst, calls XCPConnect, and then puts the settings back. TransferData frames each request as a
' length byte, a payload and a checksum, and checks the reply the same way. ReadRawXCPPacket reads
' a reply by taking its length byte first.
Imports Garrovik.Communication

Namespace Garrovik.Communication
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class UnknownXCPControlbox
        Inherits ControlBoxXCP

        ''' <summary>
        ''' Burst length in milliseconds used by SendBurst. The private IsAlive turns it into a
        ''' number of repeated connect frames. At 115200 baud with 10 bits per byte, 52 ms is about
        ''' 599 byte times.
        ''' </summary>
        Protected Const BURST_DURATION As Integer = 52
        ''' <summary>
        ''' Device enum that the public constructor passes to the base class. Subclasses that call
        ''' the protected constructor pass their own enum instead.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.UnknownXCP
        ''' <summary>
        ''' Device class that every constructor path hands to the base constructor. It is the same
        ''' class GetVersion writes into the version info.
        ''' </summary>
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.XCPDevices

        ''' <summary>
        ''' Seed bytes passed to the base unlock helper together with the standard seed type. The
        ''' array is shared, so changing it affects every instance of this class.
        ''' </summary>
        Friend Shared SEED_PATTERN() As Byte = {&H0, &H0, &H0, &H0}

        ''' <summary>
        ''' Sets the maximum command and data transfer object sizes to 18 and stores them in
        ''' SConnectInfo. The private IsAlive passes SConnectInfo to XCPConnect, so the constructor
        ''' runs this before any connect attempt can happen.
        ''' </summary>
        Private Sub initSConnectInfoDefault()
            Dim SConnectInfoDefault As ControlBoxXCP.StructConnectInfo = New ControlBoxXCP.StructConnectInfo
            SConnectInfoDefault.MaxCommandTransferObjectSize = 18
            SConnectInfoDefault.MaxDataTransferObjectSize = 18
            SConnectInfo = SConnectInfoDefault
        End Sub
        ''' <summary>
        ''' Uses the UnknownXCP enum and the name "Unknown". The protected constructor then builds
        ''' the same tables as for any subclass.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, "Unknown")
        End Sub

        ''' <summary>
        ''' Stores the port wrapper, sets the connect defaults, then builds three lookups: product
        ''' type to variant to display entries, device enum to product info, and identifier string
        ''' to device enum. Subclasses call this to get the same tables under their own enum and
        ''' name.
        ''' </summary>
        Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, oCBType As EnumDevice, ByVal sCBName As String)
            MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)
            oSerial = oSerialInterfaceInstance
            Me.initSConnectInfoDefault()

            ' A fresh dictionary is assigned before each product block. This way every product
            ' type owns its own variant table instead of sharing one object that later blocks
            ' would overwrite.
            Dim tblDeviceDisplayNames As Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))

            ' Outer table keyed by product type. Each value maps a product variant to the display
            ' entries for that variant, and each entry holds a device enum and two identifier
            ' strings.
            SupportedDeviceTypeDeviceVariantDisplayNames = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            ' Products with only one form list just the STANDARD variant, with the same identifier
            ' passed in both identifier slots.
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.BasicS, BasicS.C_CONTROLBOX_IDENTIFIER, BasicS.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.BasicS, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.CBCRenlatix, CBCRenlatix.C_CONTROLBOX_IDENTIFIER, CBCRenlatix.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.CBCSUSPA, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            ' FLEXComfort appears under three variants. Each variant keeps the main identifier in
            ' the second slot and changes only the first one, so the product info pass below
            ' collects three variants for this one enum.
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.FLEXComfort, FlexComfort.C_CONTROLBOX_IDENTIFIER, FlexComfort.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.FLEXComfort, FlexComfort.C_CONTROLBOX_TP_IDENTIFIER, FlexComfort.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.FLEXComfort, FlexComfort.C_CONTROLBOX_MERCURY_IDENTIFIER, FlexComfort.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.Flex_C, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.CBCLAZBOY, CBCLAZBOY.C_CONTROLBOX_IDENTIFIER, CBCLAZBOY.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.Flex_LAZ, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.FLEXBasic, FlexBasic.C_CONTROLBOX_IDENTIFIER, FlexBasic.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.Flex_B, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            ' COMPACT_3 lists four variants, and COMPACT_SINGLE_HALL reuses the STANDARD
            ' identifier. The product info pass therefore records all four variants for the
            ' COMPACT_3 enum.
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_ECO_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.COMPACT_3, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            ' Same four-variant layout as COMPACT_3, built from the CompactBasic identifiers under
            ' the COMPACT_2 enum.
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_ECO_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.COMPACT_2, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            ' CBCKB has no COMPACT_SINGLE_HALL entry, so its product info ends with three
            ' variants.
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.CBCKB, CBCKB.C_CONTROLBOX_IDENTIFIER, CBCKB.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.CBCKB, CBCKB.C_CONTROLBOX_ECO_IDENTIFIER, CBCKB.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.CBCKB, CBCKB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, CBCKB.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.CBCKB, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            ' Under the SMART_2 product type, the COMPACT_ECO_PLUS and COMPACT_SINGLE_HALL
            ' variants point to the SMART_2_KB enum. One product type thus yields two device
            ' enums, matching the two SMART_2 rows in SupportedDevices.
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.SMART_2, SMART2.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, SMART2.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.SMART_2, SMART2.C_CONTROLBOX_ECO_IDENTIFIER, SMART2.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.SMART_2_KB, SMART2KB.C_CONTROLBOX_ECO_IDENTIFIER, SMART2KB.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            tblDeviceDisplayNames.Add(enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.SMART_2_KB, SMART2KB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, SMART2KB.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.SMART_2, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.LIBERTY, LIBERTY.C_CONTROLBOX_IDENTIFIER, LIBERTY.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.LIBERTY, tblDeviceDisplayNames)

            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
            tblDeviceDisplayNames.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                New IControlBox.SDeviceDisplay(EnumDevice.SIMPLICITYframe, SimplicityFrame.C_CONTROLBOX_IDENTIFIER, SimplicityFrame.C_CONTROLBOX_IDENTIFIER) 'Single
            })
            SupportedDeviceTypeDeviceVariantDisplayNames.Add(enInternalProductType.SIMPLICITYframe, tblDeviceDisplayNames)

            ' Each variant here holds two entries whose extra argument is 1 or 2, placed ahead of
            ' the identifiers. STANDARD and COMPACT_ECO use SMARTneo, COMPACT_ECO_PLUS uses
            ' SMARTneoKB, and COMPACT_SINGLE_HALL uses SMARTneoSga.
            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneo, 1, SMARTneo.C_CONTROLBOX_1_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneo, 2, SMARTneo.C_CONTROLBOX_2_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneo, 1, SMARTneo.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneo, 2, SMARTneo.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKB, 1, SMARTneoKB.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKB.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKB, 2, SMARTneoKB.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKB.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoSga, 1, SMARTneoSga.C_CONTROLBOX_1_IDENTIFIER, SMARTneoSga.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoSga, 2, SMARTneoSga.C_CONTROLBOX_2_IDENTIFIER, SMARTneoSga.C_CONTROLBOX_IDENTIFIER)}}}
            ' These four tables go into dicSupportedCBVariantName, not into
            ' SupportedDeviceTypeDeviceVariantDisplayNames. The product info pass and the
            ' NotDefined/UNKNOWN removal below walk only the latter, so they do not touch these
            ' entries.
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO, tblDeviceDisplayNames)

            ' The COMPACT_SINGLE_HALL entries use the SGA identifiers but keep the SMARTneoPro
            ' enum. Only COMPACT_ECO_PLUS switches to SMARTneoKBPro.
            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoPro, 1, SMARTneoPro.C_CONTROLBOX_1_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoPro, 2, SMARTneoPro.C_CONTROLBOX_2_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoPro, 1, SMARTneoPro.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoPro, 2, SMARTneoPro.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKBPro, 1, SMARTneoKBPro.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKBPro.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKBPro, 2, SMARTneoKBPro.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKBPro.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoPro, 1, SMARTneoPro.C_CONTROLBOX_1_SGA_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoPro, 2, SMARTneoPro.C_CONTROLBOX_2_SGA_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER)}}}
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO_PRO, tblDeviceDisplayNames)

            ' Same two-entry layout for the V2 product type, using the V2 enums with KB and Sga
            ' counterparts.
            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoV2, 1, SMARTneoV2.C_CONTROLBOX_1_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoV2, 2, SMARTneoV2.C_CONTROLBOX_2_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoV2, 1, SMARTneoV2.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoV2, 2, SMARTneoV2.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKBV2, 1, SMARTneoKBV2.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKBV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKBV2, 2, SMARTneoKBV2.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKBV2.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoSgaV2, 1, SMARTneoSgaV2.C_CONTROLBOX_1_IDENTIFIER, SMARTneoSgaV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoSgaV2, 2, SMARTneoSgaV2.C_CONTROLBOX_2_IDENTIFIER, SMARTneoSgaV2.C_CONTROLBOX_IDENTIFIER)}}}
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO_V2, tblDeviceDisplayNames)

            ' Same two-entry layout for the Pro V2 product type, with SGA identifiers under
            ' COMPACT_SINGLE_HALL.
            tblDeviceDisplayNames = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoProV2, 1, SMARTneoProV2.C_CONTROLBOX_1_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoProV2, 2, SMARTneoProV2.C_CONTROLBOX_2_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoProV2, 1, SMARTneoProV2.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoProV2, 2, SMARTneoProV2.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKBProV2, 1, SMARTneoKBProV2.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKBProV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoKBProV2, 2, SMARTneoKBProV2.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKBProV2.C_CONTROLBOX_IDENTIFIER)}},
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of IControlBox.SDeviceDisplay) From {
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoProV2, 1, SMARTneoProV2.C_CONTROLBOX_1_SGA_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER),
                    New IControlBox.SDeviceDisplay(EnumDevice.SMARTneoProV2, 2, SMARTneoProV2.C_CONTROLBOX_2_SGA_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER)}}}
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO_PRO_V2, tblDeviceDisplayNames)

            'Gather Device Classification Products from DeviceVariantDisplayNames
            SupportedCBType2ProdInfo = New Dictionary(Of EnumDevice, IControlBox.SProduct)
            ' For each device enum found in the display table, this records the product type under
            ' which the enum is first met and appends every variant whose list contains it.
            ' Example: COMPACT_3 gets product COMPACT_3 with STANDARD, COMPACT_ECO,
            ' COMPACT_ECO_PLUS and COMPACT_SINGLE_HALL. SMART_2_KB gets product SMART_2 with
            ' COMPACT_ECO_PLUS and COMPACT_SINGLE_HALL.
            For Each tblDeviceDisplay As KeyValuePair(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))) In SupportedDeviceTypeDeviceVariantDisplayNames
                For Each tblDeviceVariant As KeyValuePair(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) In tblDeviceDisplay.Value
                    For Each DeviceDisplayPart As IControlBox.SDeviceDisplay In tblDeviceVariant.Value
                        ' The first sighting of an enum creates its entry with an empty variant
                        ' list. Later sightings under another product type only add variants and
                        ' do not change the recorded product type.
                        If Not SupportedCBType2ProdInfo.ContainsKey(DeviceDisplayPart.DeviceType) Then SupportedCBType2ProdInfo.Add(DeviceDisplayPart.DeviceType, New IControlBox.SProduct(tblDeviceDisplay.Key, New List(Of enInternalProductVariant)))
                        If SupportedCBType2ProdInfo.ContainsKey(DeviceDisplayPart.DeviceType) Then
                            ' The variant list is a reference held in the entry, so adding to it
                            ' through the dictionary lookup updates the stored product info.
                            SupportedCBType2ProdInfo(DeviceDisplayPart.DeviceType).ProductVariants.Add(tblDeviceVariant.Key)
                        End If
                    Next
                Next
            Next

            ' Maps identifier strings to device enums, including alternative identifiers that have
            ' no display entry. Each ContainsKey guard means a string that appears twice keeps its
            ' first enum, and no duplicate-key exception is raised.
            SupportedDeviceNameEnums = New Dictionary(Of String, EnumDevice)
            If Not SupportedDeviceNameEnums.ContainsKey(BasicS.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(BasicS.C_CONTROLBOX_IDENTIFIER, EnumDevice.BasicS)
            If Not SupportedDeviceNameEnums.ContainsKey(CBCRenlatix.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CBCRenlatix.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBCRenlatix)
            If Not SupportedDeviceNameEnums.ContainsKey(FlexComfort.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(FlexComfort.C_CONTROLBOX_IDENTIFIER, EnumDevice.FLEXComfort)
            If Not SupportedDeviceNameEnums.ContainsKey(FlexComfort.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER) Then SupportedDeviceNameEnums.Add(FlexComfort.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER, EnumDevice.FLEXComfort)
            If Not SupportedDeviceNameEnums.ContainsKey(FlexComfort.C_CONTROLBOX_TP_IDENTIFIER) Then SupportedDeviceNameEnums.Add(FlexComfort.C_CONTROLBOX_TP_IDENTIFIER, EnumDevice.FLEXComfort)
            If Not SupportedDeviceNameEnums.ContainsKey(FlexComfort.C_CONTROLBOX_MERCURY_IDENTIFIER) Then SupportedDeviceNameEnums.Add(FlexComfort.C_CONTROLBOX_MERCURY_IDENTIFIER, EnumDevice.FLEXComfort)
            If Not SupportedDeviceNameEnums.ContainsKey(CBCLAZBOY.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CBCLAZBOY.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBCLAZBOY)
            If Not SupportedDeviceNameEnums.ContainsKey(CBCLAZBOY.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CBCLAZBOY.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER, EnumDevice.CBCLAZBOY)
            If Not SupportedDeviceNameEnums.ContainsKey(FlexBasic.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(FlexBasic.C_CONTROLBOX_IDENTIFIER, EnumDevice.FLEXBasic)
            If Not SupportedDeviceNameEnums.ContainsKey(CompactComfort.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CompactComfort.C_CONTROLBOX_IDENTIFIER, EnumDevice.COMPACT_3)
            If Not SupportedDeviceNameEnums.ContainsKey(CompactComfort.C_CONTROLBOX_ECO_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CompactComfort.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.COMPACT_3)
            If Not SupportedDeviceNameEnums.ContainsKey(CompactComfort.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CompactComfort.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.COMPACT_3)
            If Not SupportedDeviceNameEnums.ContainsKey(CompactBasic.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CompactBasic.C_CONTROLBOX_IDENTIFIER, EnumDevice.COMPACT_2)
            If Not SupportedDeviceNameEnums.ContainsKey(CompactBasic.C_CONTROLBOX_ECO_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CompactBasic.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.COMPACT_2)
            If Not SupportedDeviceNameEnums.ContainsKey(CompactBasic.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CompactBasic.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.COMPACT_2)
            If Not SupportedDeviceNameEnums.ContainsKey(CBCKB.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CBCKB.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBCKB)
            If Not SupportedDeviceNameEnums.ContainsKey(CBCKB.C_CONTROLBOX_ECO_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CBCKB.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.CBCKB)
            If Not SupportedDeviceNameEnums.ContainsKey(CBCKB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then SupportedDeviceNameEnums.Add(CBCKB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.CBCKB)
            If Not SupportedDeviceNameEnums.ContainsKey(SMART2.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMART2.C_CONTROLBOX_IDENTIFIER, EnumDevice.SMART_2)
            If Not SupportedDeviceNameEnums.ContainsKey(SMART2.C_CONTROLBOX_ECO_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMART2.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.SMART_2)
            If Not SupportedDeviceNameEnums.ContainsKey(SMART2.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMART2.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.SMART_2)
            If Not SupportedDeviceNameEnums.ContainsKey(SMART2KB.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMART2KB.C_CONTROLBOX_IDENTIFIER, EnumDevice.SMART_2_KB)
            If Not SupportedDeviceNameEnums.ContainsKey(SMART2KB.C_CONTROLBOX_ECO_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMART2KB.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.SMART_2_KB)
            If Not SupportedDeviceNameEnums.ContainsKey(SMART2KB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMART2KB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.SMART_2_KB)
            If Not SupportedDeviceNameEnums.ContainsKey(LIBERTY.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(LIBERTY.C_CONTROLBOX_IDENTIFIER, EnumDevice.LIBERTY)
            If Not SupportedDeviceNameEnums.ContainsKey(SimplicityFrame.C_CONTROLBOX_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SimplicityFrame.C_CONTROLBOX_IDENTIFIER, EnumDevice.SIMPLICITYframe)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneo.C_CONTROLBOX_1_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneo.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneo)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneo.C_CONTROLBOX_2_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneo.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneo)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneo.C_CONTROLBOX_OV1_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneo.C_CONTROLBOX_OV1_IDENTIFIER, EnumDevice.SMARTneo)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneo.C_CONTROLBOX_OV2_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneo.C_CONTROLBOX_OV2_IDENTIFIER, EnumDevice.SMARTneo)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoKB.C_CONTROLBOX_KB1_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoKB.C_CONTROLBOX_KB1_IDENTIFIER, EnumDevice.SMARTneoKB)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoKB.C_CONTROLBOX_KB2_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoKB.C_CONTROLBOX_KB2_IDENTIFIER, EnumDevice.SMARTneoKB)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoPro.C_CONTROLBOX_1_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoPro.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoPro.C_CONTROLBOX_2_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoPro.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoPro.C_CONTROLBOX_OV1_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoPro.C_CONTROLBOX_OV1_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoPro.C_CONTROLBOX_OV2_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoPro.C_CONTROLBOX_OV2_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoKBPro.C_CONTROLBOX_KB1_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoKBPro.C_CONTROLBOX_KB1_IDENTIFIER, EnumDevice.SMARTneoKBPro)
            If Not SupportedDeviceNameEnums.ContainsKey(SMARTneoKBPro.C_CONTROLBOX_KB2_IDENTIFIER) Then SupportedDeviceNameEnums.Add(SMARTneoKBPro.C_CONTROLBOX_KB2_IDENTIFIER, EnumDevice.SMARTneoKBPro)

            ' Makes sure the product type table ends with no NotDefined or UNKNOWN key. This runs
            ' after SupportedCBType2ProdInfo has been built, so it does not change that map.
            If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.NotDefined) Then SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.NotDefined)
            If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.UNKNOWN) Then SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.UNKNOWN)

        End Sub

        ''' <summary>
        ''' Shared, and builds a new list on every read, so callers can change the result without
        ''' affecting later reads. Each row pairs a product type with a device enum, product line
        ''' and firmware platform. Product types that have a KB device appear once per enum, and
        ''' rows are split between OFFICE and HOME_CARE lines.
        ''' </summary>
        Public Overloads Shared ReadOnly Property SupportedDevices() As List(Of IControlBox.SDeviceClassification)
            Get

                Return New List(Of IControlBox.SDeviceClassification) From {
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.BasicS, EnumDevice.BasicS, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.CBCSUSPA, EnumDevice.CBCRenlatix, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.COMPACT_2, EnumDevice.COMPACT_2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.COMPACT_3, EnumDevice.COMPACT_3, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.CBCKB, EnumDevice.CBCKB, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_2, EnumDevice.SMART_2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_2, EnumDevice.SMART_2_KB, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.Flex_B, EnumDevice.FLEXBasic, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.Flex_C, EnumDevice.FLEXComfort, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.Flex_LAZ, EnumDevice.CBCLAZBOY, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.LIBERTY, EnumDevice.LIBERTY, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SIMPLICITYframe, EnumDevice.SIMPLICITYframe, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO, EnumDevice.SMARTneo, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO, EnumDevice.SMARTneoKB, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO, EnumDevice.SMARTneoPro, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO, EnumDevice.SMARTneoKBPro, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_V2, EnumDevice.SMARTneoV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_V2, EnumDevice.SMARTneoKBV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO_V2, EnumDevice.SMARTneoProV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO_V2, EnumDevice.SMARTneoKBProV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False)}
            End Get
        End Property

        ''' <summary>
        ''' The instance override forwards to the shared property, so the same bootloader class is
        ''' available with or without an instance.
        ''' </summary>
        Public Overrides ReadOnly Property SupportedBootloader() As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        ''' <summary>
        ''' Fixed bootloader class for every device this class handles.
        ''' </summary>
        Public Overloads Shared ReadOnly Property SupportedBootloaderStatic() As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
            End Get
        End Property

#Region "Device Communication Driver Settings"

        ''' <summary>
        ''' Resets the port to 115200 baud, 8 data bits, no parity, one stop bit, with DTR low and
        ''' both buffers emptied, and takes timeouts from iTimeoutRead and iTimeoutWrite. Returns 0,
        ''' or -10 if any step throws. The private IsAlive calls it before each connect attempt, so
        ''' burst mode must raise DTR after this call.
        ''' </summary>
        Public Overrides Function InitSerialInterface() As Integer
            Try
                With oSerial
                    ' Emptying both buffers first drops stale bytes, so the next reply read starts
                    ' on a fresh length byte.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    .DtrEnable = False
                    .BaudRate = 115200
                    .Parity = SerialPortWrapper.EParity.None
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One
                    .ReadTimeout = iTimeoutRead 'Driver Level Timeout
                    .WriteTimeout = iTimeoutWrite 'Driver Level Timeout
                End With
            Catch ex As Exception
                Return -10
            End Try
            Return 0
        End Function


        ''' <summary>
        ''' Burst presence check. Passes the 52 ms burst length with default retry and timeout
        ''' values. The burst branch of IsAlive sets data retries to 0, so the repeated connect
        ''' frames go out in a single attempt.
        ''' </summary>
        Public Overrides Function SendBurst() As Boolean
            Dim iBurstDurationMS As Integer = BURST_DURATION

            If IsAlive(True, iBurstDurationMS) Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Presence check without burst: 5 data retries, which is 6 attempts, at the default read
        ''' timeout of 100.
        ''' </summary>
        Public Overrides Function IsOnline() As Boolean
            If IsAlive(False, -1, 5) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Parameterless override that always takes the burst path.
        ''' </summary>
        Public Overrides Function IsAlive() As Boolean
            Return IsAlive(True)
        End Function

        ''' <summary>
        ''' With a burst, it tries a single quick probe first, then a 52 ms burst, then a 200 ms
        ''' pause followed by a probe with 25 retries at a read timeout of 50, which is up to 26
        ''' attempts. Without a burst, only the single quick probe is made. Returns True at the
        ''' first success.
        ''' </summary>
        Public Overloads Function IsAlive(ByVal bSendBurst As Boolean) As Boolean
            Dim dtmStart As Date = Date.Now

            If bSendBurst Then
                If IsAlive(False, -1, 0) Then
                    Return True
                ElseIf SendBurst() Then
                    Return True
                Else
                    System.Threading.Thread.Sleep(200)
                    If IsAlive(False, -1, 25, 50) Then Return True
                End If
            Else
                Return IsAlive(False, -1, 0)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Core probe. Resets the port, saves the timeout and retry settings, applies probe values,
        ''' optionally raises DTR and computes how many connect frames to send, calls XCPConnect,
        ''' then restores DTR and the saved settings. Returns True only when XCPConnect reports a
        ''' non-negative result.
        ''' </summary>
        Private Overloads Function IsAlive(ByVal bSendBurst As Boolean, ByVal intBurstLength As Integer, Optional ByVal intNumberOfRetries As Integer = -1, Optional ByVal intTimeout As Integer = -1) As Boolean

            Dim iErr As Integer = InitSerialInterface()

            If iErr < 0 Then Return False

            ' These values are saved because TransferData and ReadRawXCPPacket read the same retry
            ' properties. Leaving the probe values in place would change every later transfer on
            ' this instance.
            Dim OldTimeout As Integer = ReadTimeout
            Dim iOldTransferTriesRawPacket As Integer = TransferRetriesRawPacket
            Dim iOldTransferTriesData As Integer = TransferRetriesData
            Dim bOldTransferRetriesDataOnErrorReturn As Boolean = TransferRetriesDataOnErrorReturn

            Try
                ' A timeout of 0 or more is used as given, and a negative one selects 100. If the
                ' assignment throws, the method returns False before any retry setting has
                ' changed.
                If intTimeout >= 0 Then
                    ReadTimeout = intTimeout
                Else
                    ReadTimeout = 100
                End If
            Catch ex As Exception
                Return False
            End Try

            ' Raw packet retries of 0 make ReadRawXCPPacket stop at its first failed wait. Data
            ' retries default to 5, which is 6 attempts, and error packets are retried rather than
            ' ending the transfer.
            TransferRetriesRawPacket = 0
            If intNumberOfRetries >= 0 Then
                TransferRetriesData = intNumberOfRetries
            Else
                TransferRetriesData = 5
            End If

            TransferRetriesDataOnErrorReturn = True

            ' DTR is raised only for a burst, because InitSerialInterface has just set it low.
            If bSendBurst Then
                oSerial.DtrEnable = True
            End If

            Dim intBCount As Integer
            If bSendBurst And intBurstLength > 0 Then

                ' Frame size counted for the burst: the connect command bytes plus three more
                ' bytes.
                Dim intByteCount As Integer = 1 + (CMD_CONNECT.Length) + 1 + 1

                'Berechne die Bytezahl, die der Timeout counter abwarten muss
                Dim brPort As Integer = oSerial.BaudRate
                Try
                    ' Burst count is ceil(baud / 1000 × burst ms / 10 / frame bytes), which is the
                    ' number of 10-bit byte times in the burst divided by the frame size. Example:
                    ' 115200 baud and 52 ms give 599.04 byte times; with a 5-byte frame that is
                    ' 119.8, rounded up to 120 copies. Data retries then drop to 0 so the burst is
                    ' sent once.
                    intBCount = System.Math.Ceiling(Math.Abs(brPort / 1000 * intBurstLength / 10 / intByteCount))
                    TransferRetriesData = 0
                Catch
                    ' If the computation throws, a single frame is used.
                    intBCount = 1
                End Try

            Else
                ' Without a burst, or with a burst length of 0 or less, one connect frame is sent.
                intBCount = 1
            End If

            'connect to the XCP
            iErr = XCPConnect(EConnectMode, SConnectInfo, intBCount)

            'Aufheben der Aenderung falls es nicht geklappt hat
            If bSendBurst Then
                ' DTR goes low again whatever XCPConnect returned, so the port is left as
                ' InitSerialInterface set it.
                oSerial.DtrEnable = False
            End If
            Try
                ReadTimeout = OldTimeout
            Catch ex As Exception
                Return False
            End Try
            ' Raw retries, data retries and the error-retry switch are put back, so later
            ' transfers use the caller's settings again.
            TransferRetriesRawPacket = iOldTransferTriesRawPacket
            TransferRetriesData = iOldTransferTriesData
            TransferRetriesDataOnErrorReturn = bOldTransferRetriesDataOnErrorReturn

            ' Only the sign of the XCPConnect result counts; any value of 0 or more means the box
            ' answered.
            If iErr < 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        'Simulate the burst of the basic boxes.
        Public Function SendBurstZendavex(ByVal iBurstDuration As Integer, ByRef aBurstData() As Byte) As Integer
            ' Counts the bits in one character: start bit, data bits, an optional parity bit and
            ' the stop bits. For 8N1 that is 1 + 8 + 0 + 1 = 10.
            Dim intBitCount As Integer = 0

            'Begin Bit
            intBitCount = intBitCount + 1

            'Datenbits
            intBitCount = intBitCount + oSerial.DataBits

            'Parity
            If oSerial.Parity <> 0 Then
                ' Any parity value other than 0 adds one bit.
                intBitCount += 1
            End If

            'Stopbits
            If oSerial.StopBits = SerialPortWrapper.EStopBits.Two Then
                ' Two stop bits count as 2, and any other stop bit setting counts as 1.
                intBitCount += 2
            Else
                intBitCount += 1
            End If

            'Dauer eines Bits:
            Dim dblBitDuration As Double = 1 / oSerial.BaudRate * intBitCount

            'BurstLEN:
            Dim intBurstLen As Integer = System.Math.Ceiling(CInt(iBurstDuration / 1000 / dblBitDuration) / aBurstData.Length)

            ' intBurstLen is the number of copies of the pattern. One character lasts bits / baud
            ' seconds. The burst time divided by that gives a whole number of characters, which is
            ' divided by the pattern length and rounded up. Example: 115200 baud 8N1, 52 ms and a
            ' 4-byte pattern give 86.8 µs per character, 599 characters, 149.75, so 150 copies and
            ' 600 bytes. An empty pattern makes the division infinite, and the Integer conversion
            ' throws.
            Dim aBdat = New List(Of Byte)
            For i = 0 To intBurstLen - 1
                aBdat.AddRange(aBurstData)
            Next

            'Senden
            Dim aBDat2(0) As Byte
            ' All copies go out in one raw transfer with an expected reply length of 0, so nothing
            ' is waited for. The method returns 0 in every case that does not throw.
            TransferRawPacket(aBdat.ToArray, aBdat.Count, aBDat2, 0)

            Return 0
        End Function

        ''' <summary>
        ''' Reads one reply frame: a length byte first, then that many data bytes plus one checksum
        ''' byte. Example: a first byte of 3 leads to a 4-byte read, giving a 5-byte buffer and a
        ''' return of 5. Returns -1 on an exception and -7 on a wait timeout. In every case the
        ''' Finally block leaves aPacketToReceiveBuf holding the bytes gathered so far.
        ''' </summary>
        Friend Overrides Function ReadRawXCPPacket(ByRef aPacketToReceiveBuf() As Byte) As Integer


            Dim rcvPacket As New List(Of Byte)

            Dim iReceivedTotally As Integer = 0
            Dim bReceiveTimeout As Boolean = False
            Dim iReceiveBytes As Integer = 1

            Try
                Dim intLoopCounter As Integer = 0

                ' The loop ends once a complete frame has been read, which sets the request size
                ' to 0, or once the wait has failed too often.
                While iReceiveBytes > 0 And Not bReceiveTimeout

                    Dim bPacketReceiveBuf(iReceiveBytes - 1) As Byte

                    ' A negative result from WaitForBytesReceived counts as one failed wait and
                    ' reads nothing.
                    If WaitForBytesReceived(iReceiveBytes) >= 0 Then
                        iReceivedTotally = oSerial.Read(bPacketReceiveBuf, 0, iReceiveBytes)
                        ' Only a read that returns the full requested count is kept and moves the
                        ' state on. A short read leaves the request size unchanged, so the next
                        ' pass asks for the same count again.
                        If iReceivedTotally = iReceiveBytes Then
                            ' The first complete 1-byte read is the length byte, and the next
                            ' request is that value plus 1 for the checksum. Any later complete
                            ' read finishes the frame. A length byte of 255 asks for 256 more
                            ' bytes.
                            If rcvPacket.Count = 0 And iReceivedTotally = 1 Then
                                iReceiveBytes = bPacketReceiveBuf(0) + 1
                            Else
                                iReceiveBytes = 0
                            End If
                            rcvPacket.AddRange(bPacketReceiveBuf)
                        End If

                    Else
                        ' The counter is compared before it is incremented. With
                        ' TransferRetriesRawPacket at 0, the first failed wait ends the read; with
                        ' N, the read ends on the N+1th failure.
                        bReceiveTimeout = (intLoopCounter >= TransferRetriesRawPacket)
                        intLoopCounter += 1
                    End If
                End While

            Catch ex As Exception
                Return -1
            Finally
                aPacketToReceiveBuf = rcvPacket.ToArray
            End Try

            If bReceiveTimeout Then
                Return -7
            Else
                ' On success the count includes the length byte and the checksum byte.
                Return aPacketToReceiveBuf.Length
            End If
        End Function

#End Region

        ''' <summary>
        ''' Frames and optionally repeats a request, sends it, and checks the reply, retrying as
        ''' configured. Returns the number of data bytes copied, or 0 when no reply is expected.
        ''' Error codes are -5 or -6 for counts out of range, -1 for an incomplete reply, -2 for a
        ''' wrong length byte, -3 for a checksum mismatch and -254 for an error packet.
        ''' aDataToReceive must hold at least iDataBytesToReceive bytes.
        ''' </summary>
        Friend Overrides Function TransferData(ByRef aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer, ByVal intBurstCount As Integer) As Integer
            Dim iError As Integer
            Dim oPacketToSend As Byte()
            Dim aReceiveBuffer() As Byte
            Dim bErrorPacketDetected As Boolean = False
            Dim bnoResponsePacketDetected As Boolean = False
            Dim bOKPacketWithUnexpectedByteCount As Boolean = False
            Dim bOKPacketWithUnexpectedCheckSum As Boolean = False

            ' A burst count of 0 or less becomes a single copy.
            If intBurstCount <= 0 Then intBurstCount = 1

            'Check parameters
            If iDataBytesToSend < 0 Or iDataBytesToSend > 255 Then Return -5
            ' The send count must fit in the single length byte, 0 to 255. The receive limit of
            ' 254 keeps the expected reply, with its length and checksum bytes, at 256 bytes or
            ' fewer.
            If iDataBytesToReceive < 0 Or iDataBytesToReceive > 254 Then Return -6

            Dim iRcvBytes As Integer 'aReceivedPacket length total

            'create receive buffer and define bytes to receive
            If iDataBytesToReceive <= 0 Then
                iRcvBytes = 0
                aReceiveBuffer = Nothing
            Else
                ' The expected reply is the length byte, the data and the checksum. For example, 6
                ' data bytes give an 8-byte buffer.
                iRcvBytes = iDataBytesToReceive + 2
                ReDim aReceiveBuffer(iRcvBytes - 1)
            End If

            'Build packet to send
            ReDim oPacketToSend(iDataBytesToSend + 1)
            ' The frame is the length byte, the payload, and a checksum over everything before it.
            ' A 3-byte payload makes a 5-byte frame whose checksum covers the first 4 bytes.
            oPacketToSend(0) = CByte(iDataBytesToSend)
            Array.Copy(aDataToSend, 0, oPacketToSend, 1, iDataBytesToSend)
            'Checksum on last position
            oPacketToSend(oPacketToSend.Length - 1) = CalculateCheckSum(oPacketToSend, oPacketToSend.Length - 1)

            If intBurstCount > 0 Then
                Dim arr(intBurstCount * oPacketToSend.Length - 1) As Byte

                For i = 0 To intBurstCount - 1
                    Array.Copy(oPacketToSend, 0, arr, i * oPacketToSend.Length, oPacketToSend.Length)
                Next

                oPacketToSend = arr
            End If

            ' When RaiseDoEvents is set, the Windows Forms message queue is processed once before
            ' the transfer loop, not once per attempt.
            If RaiseDoEvents Then System.Windows.Forms.Application.DoEvents()

            ' Makes TransferRetriesData + 1 attempts. The private IsAlive lowers this value while
            ' probing.
            For TransferTries As Integer = 0 To TransferRetriesData
                Dim oErrorPacketInstance As ControlBox.SErrorPacket = New ControlBox.SErrorPacket
                ' ErrorPacketInfo is cleared on each attempt, so after the loop it holds an error
                ' packet only if the last attempt received one.
                ErrorPacketInfo = New ControlBox.SErrorPacket

                iError = TransferRawPacket(oPacketToSend, oPacketToSend.Length, aReceiveBuffer, iRcvBytes, oErrorPacketInstance)

                ' When no reply is expected, the first send ends the call with 0, whatever the raw
                ' transfer returned.
                If iRcvBytes = 0 Then
                    'No answer expected
                    Return 0
                ElseIf oErrorPacketInstance.PacketType = ControlBox.EnumPacketType.ERROR_MESSAGE Then
                    'handle error packet
                    Dim iErrorByte As Byte = CByte(oErrorPacketInstance.ErrorCode)
                    bErrorPacketDetected = True
                    ErrorPacketInfo = oErrorPacketInstance
                    ' With TransferRetriesDataOnErrorReturn set, an error packet leads to another
                    ' attempt. Otherwise the loop stops, and -254 is returned unless a
                    ' higher-priority flag was set by an earlier attempt.
                    If TransferRetriesDataOnErrorReturn Then
                        'Retry
                    Else
                        Exit For
                    End If
                Else
                    'reset error packet detected flag
                    bErrorPacketDetected = False

                    ' The reply counts as complete only when the raw transfer returned exactly the
                    ' expected frame length.
                    If iError = iRcvBytes Then
                        'reset receive error flag
                        bnoResponsePacketDetected = False

                        ' The reply's length byte must equal the number of data bytes requested.
                        If aReceiveBuffer(0) = iDataBytesToReceive Then
                            'reset flag, byte count is OK
                            bOKPacketWithUnexpectedByteCount = False

                            ' The checksum is compared with CalculateCheckSum over all bytes but
                            ' the last, matching how the send frame is built.
                            If aReceiveBuffer(aReceiveBuffer.Length - 1) = CalculateCheckSum(aReceiveBuffer, aReceiveBuffer.Length - 1) Then
                                'reset checksum error flag, since the checksum is ok
                                bOKPacketWithUnexpectedCheckSum = False
                                'copy buffer to output buffer aDataToReceive
                                Array.Copy(aReceiveBuffer, 1, aDataToReceive, 0, iError - 2) 'minus startbyte at byte 0, minus checksum at last position
                                'Return number of data bytes copied to aDataToReceive
                                Return iError - 2 'minus startbyte at byte 0, minus checksum at last position
                            Else
                                'cechsum not OK
                                bOKPacketWithUnexpectedCheckSum = True
                            End If
                        Else
                            ' Failure flags are cleared only when a later attempt gets past that
                            ' particular check, so flags from different attempts can add up. The
                            ' priority order below then decides the result. Example: a wrong
                            ' length byte followed by an incomplete reply returns -1.
                            bOKPacketWithUnexpectedByteCount = True

                            Dim strReceiveString As String = ""
                            For i As Integer = 0 To aReceiveBuffer.Length - 1
                                strReceiveString += Format(aReceiveBuffer(i), "X2") + " "
                            Next

                        End If
                    Else

                        'error - receive buffer not complete
                        bnoResponsePacketDetected = True

                        Dim strReceiveString As String = ""
                        For i As Integer = 0 To aReceiveBuffer.Length - 1
                            strReceiveString += Format(aReceiveBuffer(i), "X2") + " "
                        Next

                    End If

                End If

            Next

            ' Priority order: incomplete reply, then wrong length byte, then checksum mismatch,
            ' then error packet.
            If bnoResponsePacketDetected Then
                Return -1 'no response byte detected

            ElseIf bOKPacketWithUnexpectedByteCount Then
                Return -2

            ElseIf bOKPacketWithUnexpectedCheckSum Then
                Return -3

            ElseIf bErrorPacketDetected Then
                Return -254
            End If

            ' Reached only when no failure flag is set, and returns the last raw transfer result
            ' held in iError.
            Return iError 'Byteanzahl empfangen

        End Function

        ''' <summary>
        ''' Unlocks through the base helper with the shared seed bytes and the standard seed type,
        ''' and returns the helper's result unchanged.
        ''' </summary>
        Friend Overrides Function UnlockProtectedRessource(ByVal ERessourceToUnlock As ControlBoxXCP.EnumRESOURCES) As Integer
            Return XCPUnlockProtectedRessource(ERessourceToUnlock, SEED_PATTERN, EnumSeedType.STANDARDXCP)
        End Function


        ''' <summary>
        ''' Subclasses cannot change this. On success (0) it stamps the XCP device class and a
        ''' CANDevice value of False into the version info; any other result is returned without
        ''' changes.
        ''' </summary>
        Public NotOverridable Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
            Dim iError As Integer = GetVersionInternal(SVersionInfo)
            If iError = 0 Then

                SVersionInfo.DeviceClass = EnumDeviceClass.XCPDevices
                SVersionInfo.CANDevice = False

            End If
            Return iError
        End Function

        ''' <summary>
        ''' Returns 0 without sending anything, so callers always see success.
        ''' </summary>
        Public Overrides Function SendS0ResetCommand() As Integer
            Return 0
        End Function

        ''' <summary>
        ''' Returns 0 without sending anything, the same as the reset command.
        ''' </summary>
        Public Overrides Function SendS0ReloadDefault() As Integer
            Return 0
        End Function
    End Class

End Namespace
