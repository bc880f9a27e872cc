' Drives XCP control boxes over a serial-style port and publishes which device types, variants and
' identifier strings are accepted. The constructor sets timeouts, an 18-byte connect info and
' three lookup tables built by GetSupportedProducts. All liveness checks end in the private
' four-argument IsAlive, which reinitialises the port, swaps ReadTimeout and the retry settings,
' calls XCPConnect with a burst count and then restores them. TransferData frames a command with a
' count byte and checksum, may repeat it as a burst, and retries on error packets or malformed
' replies; ReadRawXCPPacket reads count-prefixed frames.
Imports GarroVik.Communication.ControlBoxXCP
Imports GarroVik.Communication.ControlBox
Imports GarroVik.Communication.IControlBox
Imports GarroVik.Communication.LinUartFlasher

Namespace GarroVik.Communication

    ''' <summary>
    ''' Base class for StandardXCP-controlboxes
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class UnknownXCPControlbox
        Inherits ControlBoxXCP

#Region "Debug/Diag-Message-Functionality"
        ''' <summary>
        ''' Tag passed as the first argument of every debug and trace call below, so output from
        ''' this class carries its own name. It is a Shared field, not a constant, so one assignment
        ''' changes the tag for all instances and derived classes alike.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "UNKNOWNXCP"
        ''' <summary>
        ''' Shadows the inherited helper of the same signature and forwards text and level to the
        ''' shared Communication routine with C_DEBUG_NAME prepended; this class passes level -1 for
        ''' most messages, 0 for receive timeouts and short reads, and 2 for a completed read.
        ''' </summary>
        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        ''' <summary>
        ''' Same forwarding as above, with a byte array carried along with the message text.
        ''' </summary>
        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        ''' <summary>
        ''' Exception form: the caught exception goes to the shared routine together with the
        ''' context text, as the catch blocks of InitSerialInterface and ReadRawXCPPacket use it.
        ''' </summary>
        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        ''' <summary>
        ''' Trace counterpart of the verbose helpers; it takes no debug level and passes only the
        ''' tag and the text.
        ''' </summary>
        Private Shared Shadows Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        ''' <summary>
        ''' Trace form with a byte array attached to the message.
        ''' </summary>
        Private Shared Shadows Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        ''' <summary>
        ''' Trace form for an exception plus context text.
        ''' </summary>
        Private Shared Shadows Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub
#End Region

        ''' <summary>
        ''' Builds a fresh StructConnectInfo with both maximum transfer-object sizes set to 18,
        ''' leaves every other field at its default value and then replaces SConnectInfo as a whole.
        ''' The constructor calls it so that the first XCPConnect issued by IsAlive already has
        ''' these sizes.
        ''' </summary>
        Private Sub InitSConnectInfoDefault()
            Dim sConnectInfoLast As StructConnectInfo = New StructConnectInfo()
            sConnectInfoLast.MaxCommandTransferObjectSize = 18
            sConnectInfoLast.MaxDataTransferObjectSize = 18
            Me.SConnectInfo = sConnectInfoLast
        End Sub

        ''' <summary>
        ''' Device enum used by the public constructor; a derived class supplies its own through the
        ''' protected constructor instead. Like C_DEVICECLASS_TYPE it is a Shared field that could
        ''' be reassigned, not a constant.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.UnknownXCP
        ''' <summary>
        ''' Device class handed to the base constructor on every construction path, so each
        ''' instance, derived or not, is registered as an XCP device; GetVersion stamps the same
        ''' class into the version info.
        ''' </summary>
        Friend Shared C_DEVICECLASS_TYPE As Communication.EnumDeviceClass = Communication.EnumDeviceClass.XCPDevices

        ''' <summary>
        ''' Seed bytes handed to XCPUnlockProtectedRessource by UnlockProtectedRessource. As a
        ''' Shared array its contents are one object for all instances and derived classes, so
        ''' changing an element affects every later unlock.
        ''' </summary>
        Protected Friend Shared SEED_PATTERN As Byte() = New Byte() {&H55, &HAA, &H55, &HAA}

        ''' <summary>
        ''' Default read timeout; the receive-timeout message of ReadRawXCPPacket prints the read
        ''' timeout in milliseconds.
        ''' </summary>
        Private Const TIMEOUT_READ As Integer = 100
        Private Const TIMEOUT_WRITE As Integer = 100
        ''' <summary>
        ''' Read timeout used for connection checks whenever IsAlive gets a negative timeout, as
        ''' SendBurst and IsOnline pass; it is stored in ConnectionCheckTimeout, so a later change
        ''' of that property takes precedence.
        ''' </summary>
        Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        ''' <summary>
        ''' Along with the commit and bootloader timeouts, only stored into base properties by the
        ''' constructor; nothing else in this class reads them.
        ''' </summary>
        Private Const TIMEOUT_BEGIN_PARAMETER_DOWNLOAD As Integer = 200
        Private Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000
        Private Const TIMEOUT_ENTER_BOOTLOADER As Integer = 500
        ''' <summary>
        ''' Data retry count for a connection check when IsAlive receives a negative retry count;
        ''' TransferData's loop runs 0 To TransferRetriesData, so 2 means up to three attempts.
        ''' </summary>
        Private Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 2

        ''' <summary>
        ''' Burst length in milliseconds that SendBurst passes to IsAlive, which turns this duration
        ''' into a number of repeated connect frames; the summary of SendBurst asks for more than 50
        ''' ms.
        ''' </summary>
        Private Const BURST_DURATION As Integer = 52

#Region "Constructors/Destructors"
        ''' <summary>
        ''' Public entry point: builds a plain box with C_CONTROLBOX_ENUM and the name "Unknown";
        ''' all setup happens in the protected constructor.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, "Unknown")
        End Sub

        ''' <summary>
        ''' Common setup for this class and derived boxes, which pass their own enum and name. The
        ''' base constructor runs first, then the port is stored and the timeouts, connect info and
        ''' product tables are filled. The port is only stored; its settings are applied by
        ''' InitSerialInterface, which IsAlive calls at the start of every check.
        ''' </summary>
        Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal oCBType As Communication.EnumDevice, ByVal sCBName As String)
            ' The base class receives the device class and the caller's enum and name before any
            ' property of this class is set.
            MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)
            Me.Serial = oSerialInterfaceInstance
            ' The six timeout properties come from this class's constants; a derived constructor
            ' can overwrite them once this one returns.
            Me.ReadTimeout = TIMEOUT_READ
            Me.WriteTimeout = TIMEOUT_WRITE
            Me.ParameterCommitTimeout = TIMEOUT_PARAMETER_COMMIT
            Me.BeginParameterDownloadTimeout = TIMEOUT_BEGIN_PARAMETER_DOWNLOAD
            Me.EnterBootloaderTimeout = TIMEOUT_ENTER_BOOTLOADER
            Me.ConnectionCheckTimeout = TIMEOUT_CONNECTION_CHECK
            ' Must run before any connect attempt, because IsAlive hands SConnectInfo to
            ' XCPConnect.
            Me.InitSConnectInfoDefault()
            ' Every instance gets its own tables, since GetSupportedProducts allocates new
            ' dictionaries on each call.
            Me.InitSupportedProducts()
        End Sub

        ''' <summary>
        ''' Allocates two empty dictionaries and passes them ByRef to GetSupportedProducts, which
        ''' replaces both with new ones; then stores the three results: per-device product info, the
        ''' identifier-to-device map and the product-type-to-variant display map.
        ''' </summary>
        Private Sub InitSupportedProducts()
            Dim dicSupportedCBNameEnumTmp As Dictionary(Of String, Communication.EnumDevice) = New Dictionary(Of String, Communication.EnumDevice)()
            Dim dicSupportedCBVariantNameEnumTmp As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))) = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay)))()
            ' The returned dictionary is keyed by device enum; the two ByRef arguments come back
            ' holding the identifier map and the variant map stored by the next two statements.
            Me.SupportedCBType2ProdInfo = UnknownXCPControlbox.GetSupportedProducts(dicSupportedCBNameEnumTmp, dicSupportedCBVariantNameEnumTmp)
            Me.SupportedDeviceNameEnums = dicSupportedCBNameEnumTmp
            Me.SupportedDeviceTypeDeviceVariantDisplayNames = dicSupportedCBVariantNameEnumTmp
        End Sub

        ''' <summary>
        ''' Builds three tables from one hard-coded list. dicSupportedCBVariantName maps each
        ''' product type to its variants and each variant to its display entries;
        ''' dicSupportedCBNameEnum maps identifier strings to a device enum; the return value maps
        ''' each device enum to an SProduct holding product type, platform, product line and
        ''' variants. Both ByRef arguments are overwritten, so anything the caller passes in is
        ''' discarded. Being Shared, it can be called without an instance.
        ''' </summary>
        Public Shared Function GetSupportedProducts(ByRef dicSupportedCBNameEnum As Dictionary(Of String, Communication.EnumDevice), ByRef dicSupportedCBVariantName As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay)))) As Dictionary(Of Communication.EnumDevice, SProduct)
            Dim hshProdInfoCore As Dictionary(Of Communication.EnumDevice, SProduct) = New Dictionary(Of Communication.EnumDevice, SProduct)()
            Dim hshProductVariantConfigurationTypeTmp As Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay)) = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))()
            ' A new outer dictionary replaces the caller's. Product types are added with Add, so
            ' listing the same product type twice would throw ArgumentException and abort the
            ' whole build.
            dicSupportedCBVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay)))()
            ' Each product type gets a new inner dictionary from variant to a list of
            ' SDeviceDisplay entries; every entry is built from a device enum and two identifier
            ' constants.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                        {
                            New SDeviceDisplay(Communication.EnumDevice.BasicS, BasicS.C_CONTROLBOX_IDENTIFIER, BasicS.C_CONTROLBOX_IDENTIFIER)
                        }
            }
            }
            ' BasicS has only the STANDARD variant, so the loop further down gives
            ' EnumDevice.BasicS a variant list of just STANDARD.
            dicSupportedCBVariantName.Add(enInternalProductType.BasicS, hshProductVariantConfigurationTypeTmp)
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.CBCRenlatix, CBCRenlatix.C_CONTROLBOX_IDENTIFIER, CBCRenlatix.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            ' Product type key and device enum need not share a name: the CBCSUSPA product type
            ' lists the CBCRenlatix device.
            dicSupportedCBVariantName.Add(enInternalProductType.CBCSUSPA, hshProductVariantConfigurationTypeTmp)
            ' FLEXComfort appears in three variants, each with its own identifier constant as
            ' second argument and the same FlexComfort identifier as third; the loop below
            ' therefore records STANDARD, COMPACT_ECO and COMPACT_ECO_PLUS for FLEXComfort.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.FLEXComfort, FlexComfort.C_CONTROLBOX_IDENTIFIER, FlexComfort.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.FLEXComfort, FlexComfort.C_CONTROLBOX_TP_IDENTIFIER, FlexComfort.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.FLEXComfort, FlexComfort.C_CONTROLBOX_MERCURY_IDENTIFIER, FlexComfort.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.Flex_C, hshProductVariantConfigurationTypeTmp)
            ' CBCLAZBOY is filed under the Flex_LAZ product type with a single STANDARD entry.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.CBCLAZBOY, CBCLAZBOY.C_CONTROLBOX_IDENTIFIER, CBCLAZBOY.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.Flex_LAZ, hshProductVariantConfigurationTypeTmp)
            ' FLEXBasic sits under Flex_B with a single STANDARD entry.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.FLEXBasic, FlexBasic.C_CONTROLBOX_IDENTIFIER, FlexBasic.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.Flex_B, hshProductVariantConfigurationTypeTmp)
            ' COMPACT_3 has four variants; COMPACT_SINGLE_HALL reuses the standard identifier
            ' constant, so two variants show the same identifier while remaining separate keys.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_ECO_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_3, CompactComfort.C_CONTROLBOX_IDENTIFIER, CompactComfort.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.COMPACT_3, hshProductVariantConfigurationTypeTmp)
            ' Same four-variant shape as COMPACT_3, using the CompactBasic constants for the
            ' COMPACT_2 device.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_ECO_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.COMPACT_2, CompactBasic.C_CONTROLBOX_IDENTIFIER, CompactBasic.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.COMPACT_2, hshProductVariantConfigurationTypeTmp)
            ' CBCKB has three variants and no COMPACT_SINGLE_HALL key, so a lookup of that variant
            ' under CBCKB finds nothing.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.CBCKB, CBCKB.C_CONTROLBOX_IDENTIFIER, CBCKB.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.CBCKB, CBCKB.C_CONTROLBOX_ECO_IDENTIFIER, CBCKB.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.CBCKB, CBCKB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, CBCKB.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.CBCKB, hshProductVariantConfigurationTypeTmp)
            ' Variants of the SMART_2 product type are split over two devices: STANDARD and
            ' COMPACT_ECO list SMART_2, while COMPACT_ECO_PLUS and COMPACT_SINGLE_HALL list
            ' SMART_2_KB. The loop below therefore gives each device its own SProduct, both with
            ' product type SMART_2 and two variants each.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.SMART_2, SMART2.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, SMART2.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.SMART_2, SMART2.C_CONTROLBOX_ECO_IDENTIFIER, SMART2.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.SMART_2_KB, SMART2KB.C_CONTROLBOX_ECO_IDENTIFIER, SMART2KB.C_CONTROLBOX_IDENTIFIER)
                    }
            },
                {
                enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.SMART_2_KB, SMART2KB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, SMART2KB.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_2, hshProductVariantConfigurationTypeTmp)
            ' LIBERTY has a single STANDARD entry.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.LIBERTY, LIBERTY.C_CONTROLBOX_IDENTIFIER, LIBERTY.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.LIBERTY, hshProductVariantConfigurationTypeTmp)
            ' SIMPLICITYframe has a single STANDARD entry; its platform is chosen separately in
            ' the Select Case below.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.SIMPLICITYframe, SimplicityFrame.C_CONTROLBOX_IDENTIFIER, SimplicityFrame.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.SIMPLICITYframe, hshProductVariantConfigurationTypeTmp)
            ' VICI_ABF has a single STANDARD entry.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                    {
                        New SDeviceDisplay(Communication.EnumDevice.VICI_ABF, VICI_ABF.C_CONTROLBOX_IDENTIFIER, VICI_ABF.C_CONTROLBOX_IDENTIFIER)
                    }
            }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.VICI_ABF, hshProductVariantConfigurationTypeTmp)
            ' From here each variant lists two entries for one device, built with the
            ' SDeviceDisplay overload that takes an extra number, 1 or 2, and a separate
            ' identifier for each. Because the loop below adds the variant once per entry,
            ' SMARTneo ends with ProductVariants STANDARD, STANDARD, COMPACT_ECO, COMPACT_ECO;
            ' SMARTneoKB gets COMPACT_ECO_PLUS twice and SMARTneoSga gets COMPACT_SINGLE_HALL
            ' twice.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneo, 1, SMARTneo.C_CONTROLBOX_1_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneo, 2, SMARTneo.C_CONTROLBOX_2_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneo, 1, SMARTneo.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneo, 2, SMARTneo.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneo.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKB, 1, SMARTneoKB.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKB.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKB, 2, SMARTneoKB.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKB.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoSga, 1, SMARTneoSga.C_CONTROLBOX_1_IDENTIFIER, SMARTneoSga.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoSga, 2, SMARTneoSga.C_CONTROLBOX_2_IDENTIFIER, SMARTneoSga.C_CONTROLBOX_IDENTIFIER)
                }
                }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO, hshProductVariantConfigurationTypeTmp)
            ' Like SMART_NEO, except that COMPACT_SINGLE_HALL stays on SMARTneoPro with its SGA
            ' identifiers; SMARTneoPro therefore collects six variant entries, two each of
            ' STANDARD, COMPACT_ECO and COMPACT_SINGLE_HALL, while SMARTneoKBPro collects
            ' COMPACT_ECO_PLUS twice.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoPro, 1, SMARTneoPro.C_CONTROLBOX_1_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoPro, 2, SMARTneoPro.C_CONTROLBOX_2_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoPro, 1, SMARTneoPro.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoPro, 2, SMARTneoPro.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKBPro, 1, SMARTneoKBPro.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKBPro.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKBPro, 2, SMARTneoKBPro.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKBPro.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoPro, 1, SMARTneoPro.C_CONTROLBOX_1_SGA_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoPro, 2, SMARTneoPro.C_CONTROLBOX_2_SGA_IDENTIFIER, SMARTneoPro.C_CONTROLBOX_IDENTIFIER)
                }
                }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO_PRO, hshProductVariantConfigurationTypeTmp)
            ' Counterpart of SMART_NEO for the V2 devices: the same split over a base, a KB and an
            ' Sga device, here SMARTneoV2, SMARTneoKBV2 and SMARTneoSgaV2.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoV2, 1, SMARTneoV2.C_CONTROLBOX_1_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoV2, 2, SMARTneoV2.C_CONTROLBOX_2_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoV2, 1, SMARTneoV2.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoV2, 2, SMARTneoV2.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKBV2, 1, SMARTneoKBV2.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKBV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKBV2, 2, SMARTneoKBV2.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKBV2.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoSgaV2, 1, SMARTneoSgaV2.C_CONTROLBOX_1_IDENTIFIER, SMARTneoSgaV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoSgaV2, 2, SMARTneoSgaV2.C_CONTROLBOX_2_IDENTIFIER, SMARTneoSgaV2.C_CONTROLBOX_IDENTIFIER)
                }
                }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO_2G, hshProductVariantConfigurationTypeTmp)
            ' Mirrors SMART_NEO_PRO for the V2 devices: SGA identifiers stay on SMARTneoProV2 and
            ' only COMPACT_ECO_PLUS moves to SMARTneoKBProV2.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoProV2, 1, SMARTneoProV2.C_CONTROLBOX_1_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoProV2, 2, SMARTneoProV2.C_CONTROLBOX_2_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoProV2, 1, SMARTneoProV2.C_CONTROLBOX_OV1_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoProV2, 2, SMARTneoProV2.C_CONTROLBOX_OV2_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_ECO_PLUS, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKBProV2, 1, SMARTneoKBProV2.C_CONTROLBOX_KB1_IDENTIFIER, SMARTneoKBProV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoKBProV2, 2, SMARTneoKBProV2.C_CONTROLBOX_KB2_IDENTIFIER, SMARTneoKBProV2.C_CONTROLBOX_IDENTIFIER)
                }
                },
                {enInternalProductVariant.COMPACT_SINGLE_HALL, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoProV2, 1, SMARTneoProV2.C_CONTROLBOX_1_SGA_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER),
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneoProV2, 2, SMARTneoProV2.C_CONTROLBOX_2_SGA_IDENTIFIER, SMARTneoProV2.C_CONTROLBOX_IDENTIFIER)
                }
                }
            }
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO_PRO_2G, hshProductVariantConfigurationTypeTmp)
            ' SMART_NEO_3G has one STANDARD entry whose third argument is the SMARTneoV2
            ' identifier constant rather than one of SMARTneo3G's own.
            hshProductVariantConfigurationTypeTmp = New Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay))() From
            {
                {
                enInternalProductVariant.STANDARD, New List(Of SDeviceDisplay)() From
                {
                    New SDeviceDisplay(Communication.EnumDevice.SMARTneo3G, SMARTneo3G.C_CONTROLBOX_IDENTIFIER, SMARTneoV2.C_CONTROLBOX_IDENTIFIER)
                }
                }
            }
            ' Last product type; everything the loop below derives comes from the entries added up
            ' to here.
            dicSupportedCBVariantName.Add(enInternalProductType.SMART_NEO_3G, hshProductVariantConfigurationTypeTmp)


            ' create applicative information per product & variant
            hshProdInfoCore = New Dictionary(Of Communication.EnumDevice, SProduct)()
            ' The loop walks product type, then variant, then display entry. A device's SProduct
            ' is created at the first entry seen for it and takes that entry's product type; later
            ' entries for the same device only append their variant. Each device here appears
            ' under one product type only, so the enumeration order of the outer dictionary does
            ' not change the result.
            Dim hshProdInfoPerProduct As KeyValuePair(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of SDeviceDisplay)))
            For Each hshProdInfoPerProduct In dicSupportedCBVariantName ' iterate among all products
                Dim hshProdInfoPerVariant As KeyValuePair(Of enInternalProductVariant, List(Of SDeviceDisplay))
                For Each hshProdInfoPerVariant In hshProdInfoPerProduct.Value ' iterate among all variants
                    ' Every display entry of a variant is visited, so a variant listing two
                    ' entries for one device is seen twice.
                    For Each sCBPrdInfo As SDeviceDisplay In hshProdInfoPerVariant.Value
                        ' First sighting of this device: platform and line start as UNKNOWN, are
                        ' set by the Select Case, and an SProduct with an empty variant list is
                        ' added.
                        If Not hshProdInfoCore.ContainsKey(sCBPrdInfo.DeviceType) Then
                            Dim enPlatformType As EnumFWPlatformType = EnumFWPlatformType.UNKNOWN
                            Dim enProductLine As EnumProductLine = EnumProductLine.UNKNOWN
                            ' Devices not named in a Case, such as CBCRenlatix, keep UNKNOWN as
                            ' platform and product line. This mapping is kept apart from
                            ' SupportedDevices, so a new device has to be entered in both.
                            Select Case sCBPrdInfo.DeviceType
                                ' Office platform and office product line for the compact, SMART,
                                ' KB and BasicS families.
                                Case EnumDevice.COMPACT_2, EnumDevice.COMPACT_3, EnumDevice.SMART_2, EnumDevice.SMART_2_KB, EnumDevice.SMARTneoV2, EnumDevice.SMARTneoProV2, EnumDevice.SMARTneoKBV2, EnumDevice.SMARTneoKBProV2, EnumDevice.SMARTneoSgaV2, EnumDevice.SMARTneo3G, EnumDevice.CBCKB, EnumDevice.BasicS, EnumDevice.SMARTneo, EnumDevice.SMARTneoKB, EnumDevice.SMARTneoPro, EnumDevice.SMARTneoKBPro, EnumDevice.SMARTneoSga
                                    enPlatformType = EnumFWPlatformType.OFFICE
                                    enProductLine = EnumProductLine.OFFICE
                                ' These home-care devices get HOME_CARE for both platform and
                                ' product line.
                                Case EnumDevice.FLEXBasic, EnumDevice.FLEXComfort, EnumDevice.CBCLAZBOY, EnumDevice.LIBERTY, EnumDevice.VICI_ABF
                                    enPlatformType = EnumFWPlatformType.HOME_CARE
                                    enProductLine = EnumProductLine.HOME_CARE
                                ' SIMPLICITYframe is the one device whose platform differs from
                                ' its product line: HOME_MODULEKIT platform, HOME_CARE line, the
                                ' same pair SupportedDevices gives it.
                                Case EnumDevice.SIMPLICITYframe
                                    enPlatformType = EnumFWPlatformType.HOME_MODULEKIT
                                    enProductLine = EnumProductLine.HOME_CARE
                            End Select
                            ' The SProduct keeps the outer loop's product type and a new, empty
                            ' variant list that the next check fills.
                            hshProdInfoCore.Add(sCBPrdInfo.DeviceType, New SProduct(hshProdInfoPerProduct.Key, New List(Of enInternalProductVariant), enPlatformType, enProductLine))
                        End If
                        ' This check always succeeds, since the entry was added just above if
                        ' missing, so every display entry appends its variant key; two entries for
                        ' the same variant, as in the SMART neo lists, append it twice.
                        If hshProdInfoCore.ContainsKey(sCBPrdInfo.DeviceType) Then
                            hshProdInfoCore(sCBPrdInfo.DeviceType).ProductVariants.Add(hshProdInfoPerVariant.Key)
                        End If
                    Next
                Next
            Next

            ' A new identifier-to-device map replaces the caller's. Every Add is guarded by
            ' ContainsKey, so if two constants held the same text the first registration would win
            ' and later ones would be skipped instead of throwing.
            dicSupportedCBNameEnum = New Dictionary(Of String, EnumDevice)
            If Not dicSupportedCBNameEnum.ContainsKey(BasicS.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(BasicS.C_CONTROLBOX_IDENTIFIER, EnumDevice.BasicS)
            If Not dicSupportedCBNameEnum.ContainsKey(CBCRenlatix.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CBCRenlatix.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBCRenlatix)
            If Not dicSupportedCBNameEnum.ContainsKey(FlexComfort.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(FlexComfort.C_CONTROLBOX_IDENTIFIER, EnumDevice.FLEXComfort)
            ' Alternative identifiers, this one for FLEXComfort and the one for CBCLAZBOY below,
            ' appear only in this map and not in the variant table, so a matching string resolves
            ' to a device without having a display entry of its own.
            If Not dicSupportedCBNameEnum.ContainsKey(FlexComfort.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER) Then dicSupportedCBNameEnum.Add(FlexComfort.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER, EnumDevice.FLEXComfort)
            ' The TP and MERCURY identifiers used for FLEXComfort's COMPACT_ECO and
            ' COMPACT_ECO_PLUS variants map back to the same device enum.
            If Not dicSupportedCBNameEnum.ContainsKey(FlexComfort.C_CONTROLBOX_TP_IDENTIFIER) Then dicSupportedCBNameEnum.Add(FlexComfort.C_CONTROLBOX_TP_IDENTIFIER, EnumDevice.FLEXComfort)
            If Not dicSupportedCBNameEnum.ContainsKey(FlexComfort.C_CONTROLBOX_MERCURY_IDENTIFIER) Then dicSupportedCBNameEnum.Add(FlexComfort.C_CONTROLBOX_MERCURY_IDENTIFIER, EnumDevice.FLEXComfort)
            If Not dicSupportedCBNameEnum.ContainsKey(CBCLAZBOY.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CBCLAZBOY.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBCLAZBOY)
            If Not dicSupportedCBNameEnum.ContainsKey(CBCLAZBOY.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CBCLAZBOY.C_CONTROLBOX_ALTERNATIVE_IDENTIFIER, EnumDevice.CBCLAZBOY)

            If Not dicSupportedCBNameEnum.ContainsKey(FlexBasic.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(FlexBasic.C_CONTROLBOX_IDENTIFIER, EnumDevice.FLEXBasic)

            ' All three CompactComfort identifiers resolve to COMPACT_3; the single-hall variant
            ' needs no extra key because it shares the standard identifier.
            If Not dicSupportedCBNameEnum.ContainsKey(CompactComfort.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CompactComfort.C_CONTROLBOX_IDENTIFIER, EnumDevice.COMPACT_3)
            If Not dicSupportedCBNameEnum.ContainsKey(CompactComfort.C_CONTROLBOX_ECO_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CompactComfort.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.COMPACT_3)
            If Not dicSupportedCBNameEnum.ContainsKey(CompactComfort.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CompactComfort.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.COMPACT_3)
            ' Same pattern for CompactBasic, whose three identifiers resolve to COMPACT_2.
            If Not dicSupportedCBNameEnum.ContainsKey(CompactBasic.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CompactBasic.C_CONTROLBOX_IDENTIFIER, EnumDevice.COMPACT_2)
            If Not dicSupportedCBNameEnum.ContainsKey(CompactBasic.C_CONTROLBOX_ECO_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CompactBasic.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.COMPACT_2)
            If Not dicSupportedCBNameEnum.ContainsKey(CompactBasic.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CompactBasic.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.COMPACT_2)
            ' The CBCKB identifiers for standard, ECO and ECO_PLUS all resolve to CBCKB.
            If Not dicSupportedCBNameEnum.ContainsKey(CBCKB.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CBCKB.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBCKB)
            If Not dicSupportedCBNameEnum.ContainsKey(CBCKB.C_CONTROLBOX_ECO_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CBCKB.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.CBCKB)
            If Not dicSupportedCBNameEnum.ContainsKey(CBCKB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then dicSupportedCBNameEnum.Add(CBCKB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.CBCKB)
            ' SMART2 and SMART2KB each register their standard, ECO and ECO_PLUS identifiers,
            ' resolving to SMART_2 and SMART_2_KB respectively.
            If Not dicSupportedCBNameEnum.ContainsKey(SMART2.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMART2.C_CONTROLBOX_IDENTIFIER, EnumDevice.SMART_2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMART2.C_CONTROLBOX_ECO_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMART2.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.SMART_2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMART2.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMART2.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.SMART_2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMART2KB.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMART2KB.C_CONTROLBOX_IDENTIFIER, EnumDevice.SMART_2_KB)
            If Not dicSupportedCBNameEnum.ContainsKey(SMART2KB.C_CONTROLBOX_ECO_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMART2KB.C_CONTROLBOX_ECO_IDENTIFIER, EnumDevice.SMART_2_KB)
            If Not dicSupportedCBNameEnum.ContainsKey(SMART2KB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMART2KB.C_CONTROLBOX_ECO_PLUS_IDENTIFIER, EnumDevice.SMART_2_KB)
            If Not dicSupportedCBNameEnum.ContainsKey(LIBERTY.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(LIBERTY.C_CONTROLBOX_IDENTIFIER, EnumDevice.LIBERTY)
            If Not dicSupportedCBNameEnum.ContainsKey(SimplicityFrame.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SimplicityFrame.C_CONTROLBOX_IDENTIFIER, EnumDevice.SIMPLICITYframe)
            If Not dicSupportedCBNameEnum.ContainsKey(VICI_ABF.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(VICI_ABF.C_CONTROLBOX_IDENTIFIER, EnumDevice.VICI_ABF)

            ' For the SMART neo families the numbered identifiers (1 and 2, OV1 and OV2, KB1 and
            ' KB2) are registered, while the plain C_CONTROLBOX_IDENTIFIER of each such class,
            ' used as third display argument above, is not added to this map.
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneo.C_CONTROLBOX_1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneo.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneo)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneo.C_CONTROLBOX_2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneo.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneo)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneo.C_CONTROLBOX_OV1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneo.C_CONTROLBOX_OV1_IDENTIFIER, EnumDevice.SMARTneo)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneo.C_CONTROLBOX_OV2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneo.C_CONTROLBOX_OV2_IDENTIFIER, EnumDevice.SMARTneo)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKB.C_CONTROLBOX_KB1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKB.C_CONTROLBOX_KB1_IDENTIFIER, EnumDevice.SMARTneoKB)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKB.C_CONTROLBOX_KB2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKB.C_CONTROLBOX_KB2_IDENTIFIER, EnumDevice.SMARTneoKB)
            ' SMARTneoSga keeps its own enum, matching the variant table where the
            ' first-generation single-hall entries list SMARTneoSga.
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoSga.C_CONTROLBOX_1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoSga.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneoSga)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoSga.C_CONTROLBOX_2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoSga.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneoSga)

            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoPro.C_CONTROLBOX_1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoPro.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoPro.C_CONTROLBOX_2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoPro.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoPro.C_CONTROLBOX_OV1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoPro.C_CONTROLBOX_OV1_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoPro.C_CONTROLBOX_OV2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoPro.C_CONTROLBOX_OV2_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKBPro.C_CONTROLBOX_KB1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKBPro.C_CONTROLBOX_KB1_IDENTIFIER, EnumDevice.SMARTneoKBPro)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKBPro.C_CONTROLBOX_KB2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKBPro.C_CONTROLBOX_KB2_IDENTIFIER, EnumDevice.SMARTneoKBPro)

            ' SGA identifiers of SMARTneoPro resolve to SMARTneoPro itself, matching the variant
            ' table where its single-hall variant keeps that device.
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoPro.C_CONTROLBOX_1_SGA_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoPro.C_CONTROLBOX_1_SGA_IDENTIFIER, EnumDevice.SMARTneoPro)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoPro.C_CONTROLBOX_2_SGA_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoPro.C_CONTROLBOX_2_SGA_IDENTIFIER, EnumDevice.SMARTneoPro)
            ' The V2 entries repeat the SMART neo pattern with their own constants, and
            ' SMARTneoSgaV2 keeps a separate enum as SMARTneoSga does.
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoV2.C_CONTROLBOX_1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoV2.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneoV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoV2.C_CONTROLBOX_2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoV2.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneoV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoV2.C_CONTROLBOX_OV1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoV2.C_CONTROLBOX_OV1_IDENTIFIER, EnumDevice.SMARTneoV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoV2.C_CONTROLBOX_OV2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoV2.C_CONTROLBOX_OV2_IDENTIFIER, EnumDevice.SMARTneoV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKBV2.C_CONTROLBOX_KB1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKBV2.C_CONTROLBOX_KB1_IDENTIFIER, EnumDevice.SMARTneoKBV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKBV2.C_CONTROLBOX_KB2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKBV2.C_CONTROLBOX_KB2_IDENTIFIER, EnumDevice.SMARTneoKBV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoSgaV2.C_CONTROLBOX_1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoSgaV2.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneoSgaV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoSgaV2.C_CONTROLBOX_2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoSgaV2.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneoSgaV2)

            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoProV2.C_CONTROLBOX_1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoProV2.C_CONTROLBOX_1_IDENTIFIER, EnumDevice.SMARTneoProV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoProV2.C_CONTROLBOX_2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoProV2.C_CONTROLBOX_2_IDENTIFIER, EnumDevice.SMARTneoProV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoProV2.C_CONTROLBOX_OV1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoProV2.C_CONTROLBOX_OV1_IDENTIFIER, EnumDevice.SMARTneoProV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoProV2.C_CONTROLBOX_OV2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoProV2.C_CONTROLBOX_OV2_IDENTIFIER, EnumDevice.SMARTneoProV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKBProV2.C_CONTROLBOX_KB1_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKBProV2.C_CONTROLBOX_KB1_IDENTIFIER, EnumDevice.SMARTneoKBProV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoKBProV2.C_CONTROLBOX_KB2_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoKBProV2.C_CONTROLBOX_KB2_IDENTIFIER, EnumDevice.SMARTneoKBProV2)

            ' As for SMARTneoPro, the SGA identifiers of SMARTneoProV2 resolve to SMARTneoProV2.
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoProV2.C_CONTROLBOX_1_SGA_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoProV2.C_CONTROLBOX_1_SGA_IDENTIFIER, EnumDevice.SMARTneoProV2)
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneoProV2.C_CONTROLBOX_2_SGA_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneoProV2.C_CONTROLBOX_2_SGA_IDENTIFIER, EnumDevice.SMARTneoProV2)

            ' SMARTneo3G registers its own identifier, although its display entry names the
            ' SMARTneoV2 identifier as third argument.
            If Not dicSupportedCBNameEnum.ContainsKey(SMARTneo3G.C_CONTROLBOX_IDENTIFIER) Then dicSupportedCBNameEnum.Add(SMARTneo3G.C_CONTROLBOX_IDENTIFIER, EnumDevice.SMARTneo3G)

            ' Drops NotDefined and UNKNOWN product types if present, so callers can enumerate the
            ' variant map without meeting placeholder types. None of the entries above adds them;
            ' and because removal happens after the SProduct loop, devices listed under such types
            ' would still remain in the returned map.
            If (dicSupportedCBVariantName.ContainsKey(enInternalProductType.NotDefined)) Then
                dicSupportedCBVariantName.Remove(enInternalProductType.NotDefined)
            End If
            If (dicSupportedCBVariantName.ContainsKey(enInternalProductType.UNKNOWN)) Then
                dicSupportedCBVariantName.Remove(enInternalProductType.UNKNOWN)
            End If

            ' Returns the device-to-SProduct map; the other two results travel through the ByRef
            ' arguments.
            Return hshProdInfoCore
        End Function


#End Region

#Region "Properties"
        ''' <summary>
        ''' List of supported standard-XCP Controlboxes
        ''' </summary>
        Public Shared ReadOnly Property SupportedDevices() As List(Of SDeviceClassification)
            Get
                ' Builds a new list on every read, so callers may change the returned list freely,
                ' while each read allocates again. Each entry pairs a device with its product
                ' type, product line and platform.
                Dim supportedCBs As New List(Of SDeviceClassification)
                ' BasicS: office product line on the office platform, the same pair
                ' GetSupportedProducts assigns it.
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.BasicS, Communication.EnumDevice.BasicS, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.CBCSUSPA, Communication.EnumDevice.CBCRenlatix, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.COMPACT_2, Communication.EnumDevice.COMPACT_2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.COMPACT_3, Communication.EnumDevice.COMPACT_3, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.CBCKB, Communication.EnumDevice.CBCKB, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_2, Communication.EnumDevice.SMART_2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                ' SMART_2_KB shares the SMART_2 product type with SMART_2, as in the variant
                ' table.
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_2, Communication.EnumDevice.SMART_2_KB, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))

                ' Home-care entries start here; all but SIMPLICITYframe use HOME_CARE for both
                ' product line and platform.
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.Flex_B, Communication.EnumDevice.FLEXBasic, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.Flex_C, Communication.EnumDevice.FLEXComfort, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.Flex_LAZ, Communication.EnumDevice.CBCLAZBOY, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.LIBERTY, Communication.EnumDevice.LIBERTY, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SIMPLICITYframe, Communication.EnumDevice.SIMPLICITYframe, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_MODULEKIT, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO, Communication.EnumDevice.SMARTneo, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                ' KB devices share the product type of their base device, as SMARTneoKB does with
                ' SMARTneo under SMART_NEO.
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO, Communication.EnumDevice.SMARTneoKB, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO, Communication.EnumDevice.SMARTneoPro, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))

                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO, Communication.EnumDevice.SMARTneoKBPro, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_2G, Communication.EnumDevice.SMARTneoV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_2G, Communication.EnumDevice.SMARTneoKBV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))

                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO_2G, Communication.EnumDevice.SMARTneoProV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_PRO_2G, Communication.EnumDevice.SMARTneoKBProV2, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                ' Entries come back in the order added; VICI_ABF, a home-care device, follows the
                ' office SMART neo entries.
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.VICI_ABF, Communication.EnumDevice.VICI_ABF, EnumProductLine.HOME_CARE, EnumFWPlatformType.HOME_CARE, False))

                ' SMART_NEO_3G closes the list with one device, classified OFFICE on both axes
                ' like the other SMART neo types.
                supportedCBs.Add(New SDeviceClassification(Communication.EnumDeviceClass.XCPDevices, enInternalProductType.SMART_NEO_3G, Communication.EnumDevice.SMARTneo3G, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
                Return supportedCBs
            End Get
        End Property

        ''' <summary>
        ''' Instance property required by the base class; it returns the shared value so the
        ''' bootloader class can also be read without constructing a box.
        ''' </summary>
        Public Overrides ReadOnly Property SupportedBootloader() As EnumBootloaderClass
            Get
                Return UnknownXCPControlbox.SupportedBootloaderStatic
            End Get
        End Property
        Public Shared ReadOnly Property SupportedBootloaderStatic() As EnumBootloaderClass
            Get
                ' The single bootloader class this driver reports; derived classes get the same
                ' value unless they override SupportedBootloader.
                Return EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Init Serial
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Default serial-config for standard-XCP-devices; can be overloaded, if it deviates from standard.</remarks>
        Public Overrides Function InitSerialInterface() As SCommunicationError
            ' Any exception from the port wrapper is logged and returned as a GENERAL error
            ' instead of propagating; IsAlive treats such an error as a failed check.
            Try
                With Me.Serial
                    ' Both buffers are emptied first so bytes left over from an earlier exchange
                    ' are not taken as part of the next reply.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    ' DTR is dropped here; IsAlive raises it only for the length of a burst
                    ' connect and lowers it again afterwards.
                    .DtrEnable = False
                    ' 115200 baud, no parity, 8 data bits, one stop bit: ten bits per byte, the
                    ' figure IsAlive divides by when sizing a burst and that SendBurstFritz
                    ' computes from these settings.
                    .BaudRate = 115200
                    .Parity = SerialPortWrapper.EParity.None
                    .DataBits = 8                                 '8
                    .StopBits = SerialPortWrapper.EStopBits.One     '1
                    ' Port timeouts are taken from iTimeoutRead and iTimeoutWrite at call time, so
                    ' values set afterwards reach the port only when this method runs again.
                    .ReadTimeout = Me.iTimeoutRead
                    .WriteTimeout = Me.iTimeoutWrite
                End With
            Catch excGeneral As Exception
                ShowVerboseDebugMessage(excGeneral, "InitSerialInterface()", -1)
                ' The exception travels inside the returned error, so callers can inspect it as
                ' well as the GENERAL code.
                Return New SCommunicationError(ECommunicationError.GENERAL, excGeneral)
            End Try
            Return New SCommunicationError(ECommunicationError.NONE)
        End Function

        ''' <summary>
        ''' Sends a xcp-burst (>50ms) within the xcp-connect-command.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function SendBurst() As Boolean
            ' Passes BURST_DURATION as burst length and -1 for retries and timeout, so the read
            ' timeout becomes ConnectionCheckTimeout; the retry count defaults to
            ' TRANSFER_RETRIES_CONNECTION_CHECK but is set to 0 once the burst count is computed,
            ' giving a single burst attempt.
            Dim BURST_MS As Integer
            BURST_MS = BURST_DURATION
            ShowVerboseDebugMessage("SendBurst(): send burst", -1)
            ' SendBurst succeeds exactly when that one burst connect reports no error.
            If Me.IsAlive(True, BURST_MS, -1, -1) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Checks communication with controlbox
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function IsOnline() As Boolean
            ' Checks without a burst: one connect frame, TransferRetriesData of 3 and
            ' ConnectionCheckTimeout as read timeout, which TransferData's loop reads as up to
            ' four attempts.
            If IsAlive(False, -1, 3, -1) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Checks if the controlbox is alive.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Function IsAlive() As Boolean
            ' The parameterless override always takes the burst path of IsAlive(Boolean).
            Return Me.IsAlive(True)
        End Function

        ''' <summary>
        ''' Checks if the controlbox is alive.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Overloads Function IsAlive(bSendBurst As Boolean) As Boolean
            ' With bSendBurst the checks escalate: a quick connect with no data retries, then
            ' SendBurst, then after a 160 ms pause a connect allowing 20 retries at a 40 ms read
            ' timeout; the first success returns True. Without it only the quick connect runs. The
            ' Finally logs the elapsed time on every path, early returns included.
            Dim dtStartTime As DateTime
            dtStartTime = Date.Now
            Try
                If bSendBurst Then
                    ' The quick check passes 0 retries and -1 timeout: one connect attempt at
                    ' ConnectionCheckTimeout, without a burst.
                    If (Me.IsAlive(False, -1, 0, -1)) Then Return True ' check ok, return with success!
                    ' Reached only if the quick check failed; DTR toggling and the settings swap
                    ' happen inside the private IsAlive.
                    If Me.SendBurst Then Return True 'burst sent successful
                    ' Blocks the calling thread for 160 ms before the final, more patient check.
                    System.Threading.Thread.Sleep(160)
                    ShowVerboseDebugMessage("IsAlive(): send alive", -1)
                    ' Final attempt: 20 data retries, which TransferData's loop reads as up to 21
                    ' attempts, each with a 40 ms read timeout and no burst.
                    If (Me.IsAlive(False, -1, 20, 40)) Then Return True ' check ok, return with success!
                Else
                    ' Non-burst path: the quick check alone decides the result.
                    Return Me.IsAlive(False, -1, 0, -1)
                End If
            Finally
                ' CInt rounds the elapsed time to whole milliseconds before it is logged.
                ShowVerboseDebugMessage("IsAlive(): Time [ms]: " + CInt(Date.Now.Subtract(dtStartTime).TotalMilliseconds).ToString, -1)
            End Try
            ' Reached only when all three checks of the burst path failed.
            Return False
        End Function

        ''' <summary>
        ''' Checks if the controlbox is alive.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Private Overloads Function IsAlive(bSendBurst As Boolean, intBurstLength As Integer, intNumberOfRetries As Integer, intTimeout As Integer) As Boolean
            ' Core connection check. intBurstLength is a duration in milliseconds (0 or less means
            ' a single connect frame), intNumberOfRetries a data retry count (negative takes
            ' TRANSFER_RETRIES_CONNECTION_CHECK) and intTimeout a read timeout (negative takes
            ' ConnectionCheckTimeout). ReadTimeout and the three retry settings are saved,
            ' overridden for the check and restored afterwards.
            Dim sCommErrTmp As New SCommunicationError(ECommunicationError.NONE)
            Dim iReadTimeoutTMP As Integer 'backup of the current read-timeout
            Dim iTransferRetriesRawPacketTemp As Integer 'backup of the current retry-settings
            Dim iTransferRetriesDataTemp As Integer
            Dim bTransferRetriesDataOnErrorReturnTemp As Boolean

            ' Reinitialises the port before each check, which also empties both buffers; on
            ' failure it returns before anything has been changed, so nothing needs restoring.
            If Me.InitSerialInterface.IsError Then Return False
            ' Backups of ReadTimeout and the retry settings are taken before any change, because
            ' the check overwrites all of them.
            iReadTimeoutTMP = Me.ReadTimeout
            '
            ' Set retry/rety-count to zero for connection check.
            '
            iTransferRetriesRawPacketTemp = Me.TransferRetriesRawPacket
            iTransferRetriesDataTemp = Me.TransferRetriesData
            bTransferRetriesDataOnErrorReturnTemp = Me.TransferRetriesDataOnErrorReturn
            ' Setting ReadTimeout is guarded by Try; if it throws, False is returned while the
            ' retry settings are still untouched.
            Try
                If intTimeout >= 0 Then
                    Me.ReadTimeout = intTimeout
                Else
                    ' Default read timeout for checks, TIMEOUT_CONNECTION_CHECK unless
                    ' ConnectionCheckTimeout was changed after construction.
                    Me.ReadTimeout = Me.ConnectionCheckTimeout
                End If
            Catch
                Return False
            End Try
            ' With TransferRetriesRawPacket at 0, ReadRawXCPPacket ends its loop at the first read
            ' timeout, so a silent box costs one timeout per attempt.
            Me.TransferRetriesRawPacket = 0 'we want to be fast; therefore: no retries
            If intNumberOfRetries >= 0 Then
                Me.TransferRetriesData = intNumberOfRetries
            Else
                Me.TransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK
            End If
            ' Setting TransferRetriesDataOnErrorReturn makes TransferData retry when the box
            ' answers with an error packet instead of leaving the loop at once.
            Me.TransferRetriesDataOnErrorReturn = True
            '
            ' Send burst (externally initiated burst or some bursts within xcp_connect-frame).
            '
            If bSendBurst Then Me.Serial.DtrEnable = True
            Dim intBurstCnt As Integer
            ' A single frame is used when no burst is requested or the burst length is not
            ' positive.
            If Not bSendBurst Or intBurstLength <= 0 Then
                intBurstCnt = 1
            Else
                ' Divisor for the frame count, CMD_CONNECT.Length plus 3; the /10 in the formula
                ' turns the bit count into bytes at ten bits per byte.
                Dim intBitsPerByte As Integer = (1 + CMD_CONNECT.Length + 1 + 1)
                ' The baud rate is read from the port, which InitSerialInterface set to 115200 at
                ' the start of this check.
                Dim iBaudRate As Integer = Me.Serial.BaudRate
                Try
                    ' Bytes that fit into the burst time, divided by that divisor and rounded up.
                    ' At 115200 baud and 52 ms, with a two-byte CMD_CONNECT the divisor is 5 and
                    ' the count is Ceiling(115.2 * 52 / 10 / 5) = Ceiling(119.808) = 120 frames.
                    intBurstCnt = CInt(Math.Ceiling(Math.Abs(iBaudRate / 1000 * intBurstLength / 10 / intBitsPerByte)))
                    ' A burst connect gets no data retries, so SendBurst makes exactly one burst
                    ' attempt.
                    Me.TransferRetriesData = 0
                Catch
                    ' If the count overflows Integer, CInt throws and a single frame is used;
                    ' TransferRetriesData then keeps the value set above.
                    intBurstCnt = 1
                End Try
            End If
            ' XCPConnect receives the connect mode, the connect info and the frame count; its
            ' error state alone decides the result of the check.
            sCommErrTmp = XCPConnect(Me.EConnectMode, Me.SConnectInfo, intBurstCnt)
            '
            ' Reset retry/retry-count after connection check.
            '
            If bSendBurst Then Me.Serial.DtrEnable = False
            Try
                ' Restoring ReadTimeout is guarded like the earlier change.
                Me.ReadTimeout = iReadTimeoutTMP
            Catch
                Return False
            End Try
            Me.TransferRetriesRawPacket = iTransferRetriesRawPacketTemp
            Me.TransferRetriesData = iTransferRetriesDataTemp
            Me.TransferRetriesDataOnErrorReturn = bTransferRetriesDataOnErrorReturnTemp
            ' Only IsError is examined; the kind of error is not passed on to callers of IsAlive.
            If sCommErrTmp.IsError Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' sends a burst transmission for iBurstDuration-milliseconds.
        ''' </summary>
        ''' <param name="iBurstDuration">duration of burst in milliseconds.</param>
        ''' <param name="aBurstData">burst-content in bytes</param>
        ''' <returns></returns>
        Public Function SendBurstFritz(ByVal iBurstDuration As Integer, ByRef aBurstData As Byte()) As SCommunicationError
            '
            ' Calculate number of bits transferred per byte:
            '
            Dim intBitsPerByte As Integer = 0
            ' Bits per byte follow the current port settings: start bit, data bits, an optional
            ' parity bit and the stop bits; at 8N1 that is 1 + 8 + 0 + 1 = 10.
            intBitsPerByte += 1 ' for start bit
            intBitsPerByte += Me.Serial.DataBits ' for data bits
            ' A parity bit of any kind adds one bit.
            If Me.Serial.Parity <> SerialPortWrapper.EParity.None Then intBitsPerByte += 1 ' for parity bit
            ' Two stop bits count as 2; every other StopBits value counts as 1.
            If Me.Serial.StopBits = SerialPortWrapper.EStopBits.Two Then
                intBitsPerByte += 2 ' for stop bit
            Else
                intBitsPerByte += 1
            End If
            '
            ' Calculate duration of one byte:
            '
            Dim breakDurationMax As Double = 1 / Me.Serial.BaudRate * intBitsPerByte
            '
            ' NoOfIBytes want to send.
            '
            Dim iActualBurstDuration As Integer = CInt(iBurstDuration / 1000 / breakDurationMax)
            ' Whole copies of aBurstData needed to cover that many bytes, rounded up: 599 bytes
            ' with a four-byte pattern give Ceiling(149.75) = 150 copies, 600 bytes in all. An
            ' empty aBurstData makes the quotient infinite and CInt throws OverflowException.
            Dim iNumberOfIBytes As Integer = CInt(Math.Ceiling(iActualBurstDuration / aBurstData.Length))
            Dim lstBurstData As New List(Of Byte)
            ' The pattern is appended whole each time, so the burst length is always a multiple of
            ' aBurstData.Length.
            For i_3 As Integer = 0 To iNumberOfIBytes - 1
                lstBurstData.AddRange(aBurstData)
            Next
            '
            ' Pseudo-transfer of burst-data (burst):
            '
            Dim aIBuf(0) As Byte
            ' Sends the whole burst as one raw packet with a receive count of 0 and a one-byte
            ' buffer, so no reply is awaited; the method returns NONE whatever the transfer
            ' reports.
            Me.TransferRawPacket(lstBurstData.ToArray(), lstBurstData.Count, aIBuf, 0)
            Return New SCommunicationError(ECommunicationError.NONE)
        End Function

        ''' <summary>
        ''' Reads a byte-frame. Starting with the number of data-bytes to follow (1 byte),
        ''' followed by the actual data and a checksum-byte (2..256 bytes).
        ''' Communication will either return with success and the ibuf with at least 2 ibytes,
        ''' or with an error not inspected yet (L_ERR_FUNC_RESULT // excRecieveException // L_ERR_HW_INIT // timeout // ...).
        ''' (In this case, Me.Serial-port may be locked!)
        ''' </summary>
        ''' <param name="aPacketToReceiveBuf">Buffer to store iBytes to</param>
        ''' <returns></returns>
        Friend Overrides Function ReadRawXCPPacket(ByRef aPacketToReceiveBuf As Byte()) As SCommunicationError
            ' Collects a frame in two reads: first the count byte, then that many data bytes plus
            ' the checksum. For a count byte of 3 the second read asks for 4 bytes and the
            ' finished packet holds 5. No checksum test is done here.
            Dim lstPacketToReceive As New List(Of Byte) 'complete byte-array, with header-byte, data and chk
            Dim iBytesReceived As Integer = 0 'number of bytes returned by interface-function (readbytes)
            Dim bLoopFinished As Boolean = False 'indicates that max number of xcp-receive-retries have been reached
            ' Starts at 1 so the first pass reads only the count byte; it drops to 0 when the
            ' packet is complete, which ends the loop.
            Dim iBytesToReceive As Integer = 1 'max number of bytes to be received in next receive-cycle
            Try
                ' Counts read timeouts across the whole packet; it is never reset after a good
                ' read.
                Dim iNoOfRetries As Integer = 0
                ' The loop ends either when the packet is complete or when timeouts have used up
                ' TransferRetriesRawPacket.
                Do While (iBytesToReceive > 0 And Not bLoopFinished)
                    ' A new buffer sized to the pending count on each pass; only complete reads
                    ' are appended to the packet.
                    Dim aByteBuf(iBytesToReceive - 1) As Byte
                    ' A non-negative result from WaitForBytesReceived is taken to mean the bytes
                    ' can be read; a negative one counts as a timeout.
                    If (Me.WaitForBytesReceived(iBytesToReceive) >= 0) Then
                        'read some bytes and timeout didn't occur:
                        iBytesReceived = Me.Serial.Read(aByteBuf, 0, iBytesToReceive)
                        ' A short read leaves both the packet list and the pending count
                        ' unchanged, so the next pass waits for the full count again; short reads
                        ' do not count as timeouts.
                        If iBytesReceived = iBytesToReceive Then
                            ' Only the very first one-byte read is a count byte; its value plus
                            ' one gives the rest, so a count byte of 255 asks for 256 more bytes.
                            If lstPacketToReceive.Count = 0 And iBytesReceived = 1 Then
                                'received first ibyte, which contains no. of following ibytes:
                                iBytesToReceive = CInt(aByteBuf(0)) + 1
                            Else
                                'received remaining ibytes after having received first ibyte with ibytes-count:
                                ShowVerboseDebugMessage("ReadRawXCPPacket(): ToRecieve: " & (iBytesToReceive + 1) & " / Received: " & (iBytesReceived + 1), 2)
                                ' A pending count of 0 ends the loop after this pass.
                                iBytesToReceive = 0
                            End If
                            ' The whole buffer is appended, count byte first, so the result keeps
                            ' count, data and checksum together.
                            lstPacketToReceive.AddRange(aByteBuf)
                        Else
                            'recieved some bytes, but not as many as expected:
                            'let's decide if we want to await some more timeout-ed ibytes or if we want to send back any nack:
                            'xcp-specification says:
                            '"using Time-Out recognition for reliability":
                            'The slave device shall detect a Time-Out condition and NAK the response to any command during
                            'the transfer. This means a receive-interruption for some longer time than T1.
                            '
                            'just await some more bytes, if connection is slow (using break to decrease speed):
                            'User preset, unless too great: max. break size
                            ShowVerboseDebugMessage("ReadRawXCPPacket(): iBytesReceived <> iBytesToReceive: ToRecieve: " & (iBytesToReceive + 1) & " / Received: " & (iBytesReceived + 1), 0)
                        End If
                    Else
                        'Timeout occured. Check if we should whether await more or if we want to signalize timeout:
                        'xcp-specification says:
                        '"using Time-Out recognition for reliability":
                        'The slave device shall detect a Time-Out condition and NAK the response to any command during
                        'the transfer. This means a receive-interruption for some longer time than T1.
                        '
                        'just await some more bytes, if connection is slow (using break to decrease speed):
                        'User preset, unless too great: max. break size
                        ShowVerboseDebugMessage("ReadRawXCPPacket(): Receive-timeout of " & Me.iTimeoutRead & "ms exceeded.", 0)
                        ' With TransferRetriesRawPacket at 0, as IsAlive sets it, the first
                        ' timeout ends the loop; with 2, the third timeout does.
                        bLoopFinished = iNoOfRetries >= Me.TransferRetriesRawPacket
                        iNoOfRetries += 1
                    End If
                Loop
            Catch excRecieveException As Exception
                ' Exceptions while waiting or reading end the method with a GENERAL error carrying
                ' the exception.
                ShowVerboseDebugMessage(excRecieveException, "ReadRawXCPPacket()", -1)
                Return New SCommunicationError(ECommunicationError.GENERAL, excRecieveException)
            Finally
                ' Runs on every exit, so aPacketToReceiveBuf always holds the bytes collected so
                ' far, possibly none, even when a timeout or exception is reported.
                aPacketToReceiveBuf = lstPacketToReceive.ToArray()
            End Try
            ' A timeout is reported even if part of the packet arrived; otherwise the count passed
            ' back includes count byte and checksum, e.g. 5 for a count byte of 3.
            If bLoopFinished Then
                Return New SCommunicationError(ECommunicationError.READ_TIMEOUT)
            Else
                Return New SCommunicationError(ECommunicationError.NONE, aPacketToReceiveBuf.Length)
            End If
        End Function

        ''' <summary>
        ''' Sends a xcp-command and reads the according response.
        ''' (communication will either return with success and at least two bytes as answer (response to '02 00 [Fx FF | FF]'),
        ''' or with an error not inspected yet (L_ERR_FUNC_RESULT // excRecieveException // L_ERR_HW_INIT // timeout // ...,
        ''' in which case the serial-port of the controlbox may be locked)
        ''' </summary>
        ''' <param name="aDataToSend">bytes to send (without header-byte, number-of-bytes-field or checksum)</param>
        ''' <param name="iDataBytesToSend">number of bytes to send (without header-byte, number-of-bytes-field or checksum)</param>
        ''' <param name="aDataToReceive">bytes to receive (without header-byte, number-of-bytes-field or checksum)</param>
        ''' <param name="iDataBytesToReceive">number of bytes to receive (without header-byte, number-of-bytes-field or checksum)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function TransferData(ByRef aDataToSend As Byte(), ByVal iDataBytesToSend As Integer, _
                                               ByRef aDataToReceive As Byte(), ByVal iDataBytesToReceive As Integer, _
                                               ByVal intBurstCount As Integer) As SCommunicationError
            ' Full reply size expected from TransferRawPacket: count byte, data and checksum, or 0
            ' when no reply is expected.
            Dim sRequestedNoOfIbytes As Integer
            Dim iDataBytesReceivedIncludingDataLength As Integer
            Dim aOSendData(), aOBurstData(), aIReceiveData() As Byte
            ' Four flags record why an unsuccessful reply was rejected. A flag is reset only when
            ' a later attempt passes that particular test, so one set earlier can survive a later
            ' failure of another kind. After the loop they are examined in the order error packet,
            ' frame size, length info, checksum: a checksum failure followed by a wrong frame size
            ' returns WRONG_FRAME_SIZE.
            Dim bResponseErrorRetried As Boolean = False
            Dim bFrameSizeWrongRetried As Boolean = False
            Dim bLengthInfoWrongRetried As Boolean = False
            Dim bChkErrRetried As Boolean = False
            Dim sCommErrReceiveData As New SCommunicationError(ECommunicationError.NONE)
            ' The burst count is at least 1, and forced to 1 for any port that is not a serial
            ' port or whose type cannot be read, so only serial ports receive repeated frames.
            If intBurstCount <= 0 Then intBurstCount = 1
            Try
                If (Me.Serial.PortType <> IPortWrapper.EPortType.SERIALPORT) Then intBurstCount = 1
            Catch ex As Exception
                intBurstCount = 1
            End Try
            '
            'check for viable data:
            '
            If iDataBytesToSend < 0 Or iDataBytesToSend > 255 Then
                Return New SCommunicationError(ECommunicationError.WRONG_RETURNVALS_OF_FUNCTION)
            End If
            '
            'check for viable data:
            '
            If iDataBytesToReceive < 0 Or iDataBytesToReceive > 254 Then
                Return New SCommunicationError(ECommunicationError.WRONG_RETURNVALS_OF_FUNCTION)
            End If
            '
            'prepare ostream:
            '
            If iDataBytesToReceive <= 0 Then 'Some xcp-connect-frames don't have an answer.
                sRequestedNoOfIbytes = 0 '<number of databytes of returned byte-frame (without boundary-bytes and chksum),
                aIReceiveData = Nothing '<empty buffer for receiving data.
            Else
                ' The reply buffer holds count byte, data and checksum, e.g. 5 bytes for 3 data
                ' bytes.
                sRequestedNoOfIbytes = iDataBytesToReceive + 2 '<maximum number of bytes that will be received (normal response sequence: iForwardCount frame|returnvals|chksum)
                ReDim aIReceiveData(sRequestedNoOfIbytes - 1) ' <empty buffer for receiving data.
            End If
            '
            'prepare os:
            '
            ReDim aOSendData(iDataBytesToSend + 1) '<1 byte for iForwardCount, iDataBytesToSend bytes for data to be sent (user-data), 1 byte for chk 
            ' The count byte holds the data length only, without the checksum; the range check
            ' above keeps CByte from overflowing.
            aOSendData(0) = CByte(iDataBytesToSend) '<no of bytes of useful data without chk
            ' aDataToSend must hold at least iDataBytesToSend bytes, otherwise Array.Copy throws
            ' ArgumentException, which is not caught here.
            Array.Copy(aDataToSend, 0, aOSendData, 1, iDataBytesToSend)
            ' CalculateCheckSum covers all but the last element, i.e. the count byte and the data.
            aOSendData(aOSendData.Length - 1) = CalculateCheckSum(aOSendData, aOSendData.Length - 1)
            '
            ' Add some burst-data before initial data (set DTR to high during burst):
            '
            If intBurstCount > 0 Then
                ' The frame is copied intBurstCount times back to back; intBurstCount is at least
                ' 1 by now, so this always runs and a count of 1 yields a single copy. For example
                ' 120 copies of a four-byte frame make 480 bytes.
                ReDim aOBurstData(intBurstCount * aOSendData.Length - 1) 'burst + data 
                For i_3 As Integer = 0 To intBurstCount - 1
                    Array.Copy(aOSendData, 0, aOBurstData, i_3 * aOSendData.Length, aOSendData.Length)
                Next
                ' From here aOSendData is the burst buffer, and its whole length goes to
                ' TransferRawPacket on every attempt.
                aOSendData = aOBurstData
            End If
            '
            ' Process events to avoid GUI-hang.
            '
            If Me.RaiseDoEvents Then System.Windows.Forms.Application.DoEvents()
            '
            ' Try to get an answer to data-frame, if there is no timeout.
            ' (Try i+1 times if there is no successful reply in first i retries due to framesize- or chksum-errors.)
            '
            For iNoOfRetries As Integer = 0 To Me.TransferRetriesData '<try to get an answer for a maximum of [maxretries]-times.
                Dim sErrorPacketInfo As New ControlBox.SErrorPacket
                ' ErrorPacketInfo is cleared at each attempt and set only when an error packet
                ' arrives, so after the loop it describes the last attempt alone.
                ErrorPacketInfo = New ControlBox.SErrorPacket
                '
                'send data (serial os, maybe after bursts) and recieve response (serial is):
                '
                sCommErrReceiveData = Me.TransferRawPacket(aOSendData, aOSendData.Length, aIReceiveData, sRequestedNoOfIbytes, sErrorPacketInfo)
                iDataBytesReceivedIncludingDataLength = sCommErrReceiveData.AffectedDataBytesOrElements
                '
                'Process return-values of d_rawdata
                '
                If sRequestedNoOfIbytes = 0 Then
                    '<command sent does not return a response
                    '*** Direct exit ***
                    Return sCommErrReceiveData
                Else
                    ' An error packet skips the frame tests. If TransferRetriesDataOnErrorReturn
                    ' is set, Continue For starts the next attempt before the transfer-error check
                    ' is reached; otherwise the loop ends and, unless the transfer also reported
                    ' an error, BOOT_NULLWERT_EMPFANGEN carrying ErrorPacketInfo is returned.
                    If sErrorPacketInfo.PacketType = ControlBox.EnumPacketType.ERROR_MESSAGE Then
                        '------------------------------------------------------------------------------------------------
                        'an error-message-packet has successfully been received! 
                        '(Here we do not check the chk of the error-message-packet, since we always retry on errroframes anyway.)
                        'we want to retry communication on this condition even if the controlbox answers successfully to the timeout-query during the retries.
                        '------------------------------------------------------------------------------------------------
                        If CByte(sErrorPacketInfo.ErrorCode) <> 68 Then
                            ShowVerboseDebugMessage("TransferData(): Error packet received: " & sErrorPacketInfo.ToString, -1)
                        End If
                        ' Marks this attempt as an error response; only a later reply that is not
                        ' an error packet clears it.
                        bResponseErrorRetried = True 'time-outed frames give no answer, erroneous frames give an error-frame in response.
                        ErrorPacketInfo = sErrorPacketInfo
                        '
                        ' Only repeat sending of command if retry also at timeout and error-return is configured.
                        '
                        If Me.TransferRetriesDataOnErrorReturn Then Continue For
                        '*** Direct exit ***
                        Exit For 'finished. Quit sending retries.
                    Else
                        '---------------------------------------------------------------------------------------------
                        'A successful frame has been received!
                        '---------------------------------------------------------------------------------------------
                        bResponseErrorRetried = False
                        ' Three tests in order: the reply size equals the requested size, its
                        ' count byte equals iDataBytesToReceive, and its last byte matches
                        ' CalculateCheckSum over the bytes before it. Only a reply passing all
                        ' three returns data.
                        If iDataBytesReceivedIncludingDataLength = sRequestedNoOfIbytes Then
                            '-------------------------------------------------------------------------------------------
                            'no timeout and the retr-number-of-bytes-frame has been retrieved from controlbox.
                            '-------------------------------------------------------------------------------------------
                            bFrameSizeWrongRetried = False
                            ' Byte 0 is the box's own count; it must equal the count requested, or
                            ' the reply is a length-info error even though its size was right.
                            If aIReceiveData(0) = iDataBytesToReceive Then
                                '------------------------------------------------------------------------------------
                                'siStream is OK. Number of bytes sent back by controlbox with retr. no of bytes
                                'declared in byte 0 is OK.
                                '------------------------------------------------------------------------------------
                                bLengthInfoWrongRetried = False
                                'so let's examine the chksum of the data-frame:
                                If aIReceiveData(aIReceiveData.Length - 1) = CalculateCheckSum(aIReceiveData, aIReceiveData.Length - 1) Then
                                    '----------------------------------------------------------------------------
                                    ' All ok; received iBin is OK.
                                    '----------------------------------------------------------------------------
                                    bChkErrRetried = False
                                    ' Copies the data between count byte and checksum into
                                    ' aDataToReceive, which must already be long enough: a 5-byte
                                    ' reply copies 3 bytes and reports 3.
                                    Array.Copy(aIReceiveData, 1, aDataToReceive, 0, iDataBytesReceivedIncludingDataLength - 2)
                                    '*** Direct exit ***
                                    Return New SCommunicationError(ECommunicationError.NONE, iDataBytesReceivedIncludingDataLength - 2)
                                Else
                                    '----------------------------------------------------------------------------
                                    ' received iBin has faulty CS.
                                    '----------------------------------------------------------------------------
                                    bChkErrRetried = True
                                End If
                            Else
                                '------------------------------------------------------------------------------------
                                ' Framesize error: the first iByte in buffer siStream is supposed to state the 
                                ' number of bytes of the answer; but apparently does not (wrong number of 
                                ' bytes received?)
                                '------------------------------------------------------------------------------------
                                bLengthInfoWrongRetried = True
                            End If
                        Else
                            '-------------------------------------------------------------------------------------------
                            ' Framesize error: the controlbox returns a different number of bytes than 
                            ' predicted (wrong number of bytes received?)
                            '-------------------------------------------------------------------------------------------
                            bFrameSizeWrongRetried = True
                        End If
                    End If
                End If
                '
                ' Check error-condition for re-try.
                '
                If sCommErrReceiveData.IsError Then
                    '--------------------------------------------------------------------------------------
                    ' Severe transmission-error occured; no retry possible!
                    '--------------------------------------------------------------------------------------
                    '*** Direct exit ***
                    Return sCommErrReceiveData '<return error-number directly to calling function.
                ElseIf bResponseErrorRetried Then
                    '--------------------------------------------------------------------------------------
                    ' Error return(s) by controlbox (e.g. timeout); retry configured?
                    '--------------------------------------------------------------------------------------
                ElseIf bFrameSizeWrongRetried Then
                    '--------------------------------------------------------------------------------------
                    ' Transmission-error occured (e.g. frame size wrong); retry configured?
                    '--------------------------------------------------------------------------------------
                ElseIf bLengthInfoWrongRetried Then
                    '--------------------------------------------------------------------------------------
                    ' Transmission-error occured (e.g. length info wrong); retry configured?
                    '--------------------------------------------------------------------------------------
                ElseIf bChkErrRetried Then
                    '--------------------------------------------------------------------------------------
                    ' Transmission-error occured (e.g. wrong checksum); retry configured?
                    '---------------------------------------------------------------------------------------
                Else 'no error occured
                    ' Reached only when no flag is set after the frame tests; any set flag instead
                    ' falls through to the next attempt, while a reported transfer error returns
                    ' at once without another attempt.
                    Exit For
                End If
            Next 'try to get a useful answer from controlbox [maxretries]-times
            '
            ' Transmission-Error or error return(s) from controlbox occured; no successful reply in first i retries.
            '
            ' Create error features:
            ' (Use predefined error codes only).
            If sCommErrReceiveData.IsError Then
                ' A bus-error occured several times:
                '*** Direct exit ***
                Return sCommErrReceiveData
            ElseIf bResponseErrorRetried Then
                ' An error was returned by the controlbox several times (e.g. timeout): by the way how the loop
                ' around this portion is constructed, this else will always detect the last state of the loop
                ' i.e. the last receive-errorstate of xcp-communication. 
                '*** Direct exit ***
                Return New SCommunicationError(ECommunicationError.BOOT_NULLWERT_EMPFANGEN, New SCommunicationError.SErrorSpecifier(Of ControlBox.SErrorPacket)(ErrorPacketInfo)) '<returnvalue: contains xcp-error-code
                'of last data-xcp-command sent in siStream
            ElseIf bFrameSizeWrongRetried Then
                ' A framesize-error occured severel times:
                '*** Direct exit ***
                Return New SCommunicationError(ECommunicationError.WRONG_FRAME_SIZE) '<returnvalue: framesize error detected (received number of bytes not as predicted)
            ElseIf bLengthInfoWrongRetried Then
                ' A length-info-error occured severel times:
                '*** Direct exit ***
                Return New SCommunicationError(ECommunicationError.WRONG_LENGTH_INFO) '<returnvalue: received frame not equal to first byte
            ElseIf bChkErrRetried Then
                ' A chk-error occured severel times:
                '*** Direct exit ***
                Return New SCommunicationError(ECommunicationError.WRONG_CHECKSUM) '<invalid chksum detected in iBin
            Else
                '*** Direct exit ***
                Return New SCommunicationError(ECommunicationError.NONE, iDataBytesReceivedIncludingDataLength)
            End If
        End Function

        ''' <summary>
        ''' Unlocks a resource through the base XCP seed-and-key routine, always with the shared
        ''' SEED_PATTERN and the STANDARDXCP seed type.
        ''' </summary>
        Friend Overrides Function UnlockProtectedRessource(ByVal ERessourceToUnlock As EnumRESOURCES) As SCommunicationError
            Return Me.XCPUnlockProtectedRessource(ERessourceToUnlock, UnknownXCPControlbox.SEED_PATTERN, EnumSeedType.STANDARDXCP)
        End Function


        ''' <summary>
        ''' Reads version data through GetVersionInternal and, only on success, overwrites device
        ''' class, CAN flag, bus type, dongle support and secret-level flag with fixed values for an
        ''' XCP box on UART, then caches the result. NotOverridable, so derived boxes keep these
        ''' stamps.
        ''' </summary>
        Public NotOverridable Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            ' The error state of GetVersionInternal is what GetVersion returns, unchanged.
            Dim sc As SCommunicationError = Me.GetVersionInternal(SVersionInfo)
            If Not sc.IsError Then
                SVersionInfo.DeviceClass = EnumDeviceClass.XCPDevices
                SVersionInfo.CANDevice = False
                SVersionInfo.BusType = IControlBox.EnumBUSType.UART
                SVersionInfo.DongleSupport = True
                SVersionInfo.ShowSecretLevel = True
                ' Cached after the stamps, so ControlboxVersionInfo holds the same values as
                ' returned; on error the cache keeps its previous value.
                Me.ControlboxVersionInfo = SVersionInfo
            End If
            Return sc
        End Function

        ''' <summary>
        ''' Sends nothing and reports NONE, so callers see success without any effect on the box.
        ''' </summary>
        Public Overrides Function SendS0ResetCommand() As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NONE)
        End Function
        ''' <summary>
        ''' Like the reset command, sends nothing and always reports NONE.
        ''' </summary>
        Public Overrides Function SendS0ReloadDefault() As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NONE)
        End Function
    End Class

End Namespace
