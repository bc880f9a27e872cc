' Holds what the application knows about the connected test device: a controlbox object, its
' bootloader, an optional dongle, raw ID data and fault entries, plus the session object used to
' look up catalog controlboxes, firmware and parameter files. Display properties build name and
' version strings from the controlbox version info, and the isCorrect… methods compare the
' connected box or dongle with the session's selected controlbox, firmware or parameter file,
' returning an enCommunicationErrors code. Assigning a different Controlbox instance discards the
' cached ID data and fault entries. The IDevice members forward to the controlbox when it is
' initialized, otherwise to the bootloader.
Option Strict On
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices

Imports GarroVik.Communication
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.ObjectData

Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Wrapper.Base

Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities

Namespace CommHigh
    ''' <summary>
    ''' Several methods below carry MethodImplOptions.Synchronized, so calls to them on the same
    ''' instance run one at a time under a lock on the instance; the plain properties take no lock.
    ''' </summary>
    Public Class clsConnectedControlboxInfo
        Implements ICloneable
        Implements GarroVik.Communication.Base.IDevice
        ''' <summary>
        ''' Class information handler of the controlox connected to the test device
        ''' </summary>

        '''-----Member variables-------------
        Private oControlbox As ControlBox = New ControlBox()
        ''' <summary>
        ''' Starts as Nothing; the Bootloader getter fills it with a placeholder bootloader on first
        ''' read.
        ''' </summary>
        Private oBootloader As BL.IBootloader

        ''' <summary>
        ''' Backing flag for IsDongleConnected; clearing it through the property also resets
        ''' ConnectedDongle.
        ''' </summary>
        Private bDongleConnected As Boolean = False

        ''' <summary>
        ''' Raw ID bytes per ID kind as received from the box; read by getBrandingOfCB and
        ''' getControlboxDataOfID, and replaced by an empty dictionary whenever Controlbox is
        ''' assigned a different instance.
        ''' </summary>
        Private dicControlboxIDData As Dictionary(Of ECBIDData, Byte()) = New Dictionary(Of ECBIDData, Byte())

        ''' <summary>
        ''' Resets the same state as the other constructor, but adopts the given controlbox instead
        ''' of a new empty one.
        ''' </summary>
        Public Sub New(oCB As ControlBox, oSessionData As ObjectData.ISessionData)
            _SessionData = Nothing
            _IsControlboxAlive = False
            _WrongCBBranding = False

            ' A fresh SDongleData(True) is the "no dongle" value; the IsDongleConnected setter
            ' uses the same value when the dongle goes away.
            _ConnectedDongle = New CommHigh.clsCommunicationBaseHandler.SDongleData(True)

            Me._FaultEntries = New List(Of GarroVik.CBCommunicationDataElement.IDataElement)

            ' Set before Controlbox because the Controlbox setter replaces this dictionary; oCB is
            ' always a different instance from the field's default ControlBox, so the setter
            ' starts a fresh dictionary and fault list once more.
            ControlboxIDHashtable = New Dictionary(Of ECBIDData, Byte())()

            ' Nothing is accepted here and makes IsControlboxInitialized report False, but members
            ' such as CBVersionInfo, getConnectedDeviceType and the isCorrect… checks read
            ' Controlbox directly and need a non-Nothing box.
            Controlbox = oCB
            SessionData = oSessionData
        End Sub

        ''' <summary>
        ''' Used when no device has been identified yet: the new ControlBox gives the version and
        ''' type properties an object to read until a real box is assigned.
        ''' </summary>
        Public Sub New(oSessionData As ObjectData.ISessionData)
            _SessionData = Nothing
            _IsControlboxAlive = False
            _WrongCBBranding = False

            _ConnectedDongle = New CommHigh.clsCommunicationBaseHandler.SDongleData(True)

            Me._FaultEntries = New List(Of GarroVik.CBCommunicationDataElement.IDataElement)

            ControlboxIDHashtable = New Dictionary(Of ECBIDData, Byte())()

            Controlbox = New ControlBox()
            SessionData = oSessionData
        End Sub

#Region "---Controlbox----"

        ''' <summary>
        ''' Reference to the framework core
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property SessionData() As ObjectData.ISessionData
            ''' <summary>
            ''' Reference to the framework core
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get
                Return _SessionData
            End Get
            ''' <summary>
            ''' Setter for the framework core
            ''' </summary>
            ''' <param name="oSessionData"></param>
            ''' <remarks></remarks>
            Set(value As ObjectData.ISessionData)
                ' Plain reference store; every catalog lookup, branding lookup, LD membership
                ' check and parameter file access below goes through this object, so it must be
                ' set before those members are used.
                _SessionData = value
            End Set
        End Property
        Private _SessionData As ObjectData.ISessionData

        ''' <summary>
        ''' Reference to the connected test device controlbox
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Controlbox() As ControlBox
            ''' <summary>
            ''' Reference to the connected test device controlbox
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get
                Return oControlbox
            End Get
            ''' <summary>
            ''' Set reference to the connected test device controlbox. If the CB changes, the contained ControlboxIDHashtable is cleared!
            ''' </summary>
            ''' <param name="oCB"></param>
            ''' <remarks></remarks>
            Set(ByVal oCB As ControlBox)
                ' Reference comparison: assigning the same instance keeps cached ID data and fault
                ' entries, while any other instance, Nothing included, replaces both with empty
                ' collections.
                If Me.oControlbox IsNot oCB Then
                    Me.ControlboxIDHashtable = New Dictionary(Of ECBIDData, Byte())()
                    Me.FaultEntries = New List(Of GarroVik.CBCommunicationDataElement.IDataElement)
                End If
                oControlbox = oCB
            End Set
        End Property

        ''' <summary>
        ''' Get the CB init state
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsControlboxInitialized() As Boolean
            ''' <summary>
            ''' Get the CB init state
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get
                ' A box counts as initialized only once its DeviceType has been identified; the
                ' default ControlBox from the constructor is expected to report UNKNOWN here.
                Return (Me.Controlbox IsNot Nothing AndAlso Me.Controlbox.DeviceType <> EDevice.UNKNOWN)
            End Get
        End Property

        ''' <summary>
        ''' Get the CB alive state
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsControlboxAlive() As Boolean
            ''' <summary>
            ''' Get the CB alive state
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get
                Return _IsControlboxAlive
            End Get
            ''' <summary>
            ''' Set the CB alive state
            ''' </summary>
            ''' <param name="bState"></param>
            ''' <remarks></remarks>
            Set(bState As Boolean)
                ' Only stored here; nothing in this class sets it to True, and
                ' getConnectedDeviceInfo copies it into the result for every known connection
                ' type.
                _IsControlboxAlive = bState
            End Set
        End Property
        Private _IsControlboxAlive As Boolean

        ''' <summary>
        ''' Information flag wether the controlbox is initialized with the correct framework busienessline
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property WrongCBBranding() As Boolean
            ''' <summary>
            ''' Getter fot the invalid controlbox branding flag
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get
                Return _WrongCBBranding
            End Get
            ''' <summary>
            ''' Setter for the invalid controlbox branding flag
            ''' </summary>
            ''' <param name="bState"></param>
            ''' <remarks></remarks>
            Set(ByVal bState As Boolean)
                ' Only stored; no member of this class reads it back.
                _WrongCBBranding = bState
            End Set
        End Property
        Private _WrongCBBranding As Boolean

        ''' <summary>
        ''' Status of the presence of a connected dongle
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsDongleConnected() As Boolean
            ''' <summary>
            ''' Getter for the connected dongle connected state flag
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get
                Return bDongleConnected
            End Get
            ''' <summary>
            ''' Setter for the connected dongle connected state flag
            ''' </summary>
            ''' <param name="value"></param>
            ''' <remarks></remarks>
            Set(ByVal value As Boolean)
                bDongleConnected = value
                ' Disconnecting replaces the dongle data with the empty SDongleData(True) value,
                ' so the dongle version strings no longer describe the removed dongle; setting
                ' True leaves ConnectedDongle untouched, so the dongle data must be filled
                ' separately.
                If Not bDongleConnected Then
                    Me.ConnectedDongle = New clsCommunicationBaseHandler.SDongleData(True)
                End If
            End Set
        End Property


        Public Property ConnectedDongle() As CommHigh.clsCommunicationBaseHandler.SDongleData
            Get
                Return _ConnectedDongle
            End Get
            Set(ByVal value As CommHigh.clsCommunicationBaseHandler.SDongleData)
                _ConnectedDongle = value
            End Set
        End Property
        Private _ConnectedDongle As CommHigh.clsCommunicationBaseHandler.SDongleData

        ''' <summary>
        ''' Reads straight from Controlbox, so every version property that uses it needs a
        ''' non-Nothing Controlbox.
        ''' </summary>
        Public ReadOnly Property CBVersionInfo() As Base.CB.DataTypes.StructVersionInfo
            Get
                Return Me.Controlbox.ControlboxVersionInfo
            End Get
        End Property

        Public ReadOnly Property CBShortInfoDisplayString() As String
            Get
                If Me.HasDisplayedControlboxName Then
                    Return Me.DisplayedControlboxName + " " + Me.CTFirmwareRevisionString
                ElseIf Controlbox.DeviceDisplayName IsNot Nothing Then
                    Return Controlbox.DeviceDisplayName + " " + Me.CTFirmwareRevisionString
                Else
                    Return ""
                End If
            End Get
        End Property
        Private ReadOnly Property ShowSecretLevel() As Boolean
            Get
                ' The extra secret-level component is exposed only when the session user is an LD
                ' member and the box's version info also asks for it; every other case hides it.
                If Me.SessionData.IsLDMember Then
                    Return Me.CBVersionInfo.ShowSecretLevel
                Else
                    Return False
                End If
            End Get
        End Property
        Public ReadOnly Property CTFirmwareRevision() As System.Version
            Get
                If Me.CBVersionInfo.FirmwareVersion IsNot Nothing Then
                    If ShowSecretLevel AndAlso Me.CBVersionInfo.FirmwareVersion.Build > -1 Then
                        Return New System.Version(Me.CBVersionInfo.FirmwareVersion.Major, Me.CBVersionInfo.FirmwareVersion.Minor, Me.CBVersionInfo.FirmwareVersion.Build, Me.CBVersionInfo.SecretLevel)
                    Else
                        Return Me.CBVersionInfo.FirmwareVersion
                    End If
                Else
                    ' A box that has not reported firmware yet is treated as version 0.0.0 rather
                    ' than Nothing, so callers can compare without a null check.
                    Return New System.Version(0, 0, 0)
                End If
            End Get
        End Property

        Public ReadOnly Property CTFirmwareRevisionString() As String
            Get
                If Me.CBVersionInfo.FirmwareVersion IsNot Nothing Then
                    Try
                        If Me.CBVersionInfo.FirmwareVersion.Build > -1 Then
                            Return Me.CBVersionInfo.FirmwareVersion.ToString(3) + CStr(IIf(ShowSecretLevel, "." + Me.CBVersionInfo.SecretLevel.ToString(), ""))
                        Else
                            Return Me.CBVersionInfo.FirmwareVersion.ToString(2)
                        End If
                    Catch ex As Exception
                        Return Me.CBVersionInfo.FirmwareVersion.ToString()
                    End Try
                Else
                    Return ""
                End If
            End Get
        End Property

        Public ReadOnly Property ComparableFormattedConfigRevision() As String
            Get
                ' Revision source in order of preference: config version, then firmware version,
                ' then 0.0.0 when the box has reported neither.
                Dim oReportRevision As System.Version = New System.Version(0, 0, 0)
                If Me.CBVersionInfo.ConfigVersion IsNot Nothing Then
                    oReportRevision = Me.CBVersionInfo.ConfigVersion
                ElseIf Me.CBVersionInfo.FirmwareVersion IsNot Nothing Then
                    oReportRevision = Me.CBVersionInfo.FirmwareVersion
                End If

                ' getComparableFormattedFWRevision and isCorrectFWRevisionSetForCBComm compare the
                ' formatted result as a plain string, so both sides of such a comparison must go
                ' through the same formatter.
                Return clsFirmware.getFormattedRevisionString(oReportRevision)
            End Get
        End Property

        Public ReadOnly Property ConfigVersionString() As String
            Get
                Try
                    ' Without a config version the firmware revision string stands in, parsed to a
                    ' three-part version; a box with no firmware either yields the parse of
                    ' "0.0.0", so the result is never empty on this path.
                    If Me.CBVersionInfo.ConfigVersion Is Nothing Then
                        If Me.CTFirmwareRevisionString <> "" Then
                            Return clsConvert.getParsedVersion(Me.CTFirmwareRevisionString, 3).ToString(3)
                        Else
                            Return clsConvert.getParsedVersion("0.0.0", 3).ToString(3)
                        End If
                    Else
                        Return Me.CBVersionInfo.ConfigVersion.ToString(3)
                    End If
                Catch ex As Exception
                    Return Me.CBVersionInfo.ConfigVersion.ToString()
                End Try
            End Get
        End Property

        ''' <summary>
        ''' With the default pattern, config version 1.4.2 gives "Config-Rev. 1.4.2"; an empty
        ''' pattern returns the bare version string, and the pattern must contain {0} for the
        ''' version to appear.
        ''' </summary>
        Public Function getConfigVersionDisplayString(Optional ByVal strConfigStringPattern As String = "Config-Rev. {0}") As String
            If strConfigStringPattern <> "" Then
                Return String.Format(strConfigStringPattern, ConfigVersionString)
            Else
                Return ConfigVersionString
            End If
        End Function

#End Region

#Region "--Bootloader--"

        ''' <summary>
        ''' Reference to connected controlbox bootloader
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Bootloader() As BL.IBootloader
            ''' <summary>
            ''' Getter for referenced bootloader
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Get
                ' Lazily creates an UnknownBootloader on a dummy port, so callers always get an
                ' object; IsBootloaderInitialized then tells a placeholder apart from a real
                ' bootloader by its type and version.
                If Me.oBootloader Is Nothing Then
                    Me.oBootloader = New BL.UnknownBootloader(New Communication.Wrapper.Base.DummyPortWrapper)
                End If
                Return Me.oBootloader
            End Get
            ''' <summary>
            ''' Setter fot referenced bootloader
            ''' </summary>
            ''' <param name="oBL"></param>
            ''' <remarks></remarks>
            Set(ByVal oBL As BL.IBootloader)
                Me.oBootloader = oBL
            End Set
        End Property

        Public ReadOnly Property IsBootloaderInitialized() As Boolean
            Get
                ' Initialized means the bootloader reported a known type and a software version;
                ' the placeholder from the getter fails this test.
                Return (Me.Bootloader IsNot Nothing AndAlso Me.Bootloader.BootloaderVersionInfo.BootloaderType <> EBootloader.UNKNOWN AndAlso Me.Bootloader.BootloaderVersionInfo.SWVersion IsNot Nothing)
            End Get
        End Property


        ''' <summary>
        ''' Asks the bootloader object only; IsAlive further down prefers the controlbox when one is
        ''' initialized.
        ''' </summary>
        Public Function isBootloaderAlive() As Boolean
            Dim bRet As Boolean = False
            If Me.Bootloader IsNot Nothing Then
                bRet = Me.Bootloader.IsAlive()
            End If

            Return bRet
        End Function

        Public ReadOnly Property BootloaderShortInfoString() As String
            Get
                ' Example: software version 1.3.0 yields "Bootloader 1.3.0"; the text stays empty
                ' until IsBootloaderInitialized is True.
                If Me.IsBootloaderInitialized AndAlso Me.Bootloader.BootloaderVersionInfo.SWVersion IsNot Nothing Then
                    Return "Bootloader " + Me.Bootloader.BootloaderVersionInfo.SWVersion.ToString(3)
                Else
                    Return ""
                End If
            End Get
        End Property

#End Region

#Region "--------Cross Referenced Controlbox information--------"

        ''' <summary>
        ''' Controlbox-centric view on the presence of a Controlbox-Name (like e.g. "Speedy")
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasDisplayedControlboxName() As Boolean
            Get
                ' A name made only of spaces counts as absent, which sends callers to the catalog
                ' and device display name paths instead.
                Return (DisplayedControlboxName.Trim <> "")
            End Get
        End Property

        ''' <summary>
        ''' Controlbox centric view on controlbox model name e.g. "Speedy"
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DisplayedControlboxName() As String
            ''' <summary>
            ''' Getter for the controlbox centric name
            ''' </summary>
            Get
                ' The displayed name is the controlbox's CustomStationID, mapped to "" when the
                ' box or the ID is missing, so the getter never returns Nothing.
                If Me.Controlbox Is Nothing OrElse Me.Controlbox.CustomStationID Is Nothing Then
                    Return ""
                Else
                    Return Me.Controlbox.CustomStationID
                End If
            End Get
            ''' <summary>
            ''' Setter for the controlbox centric name
            ''' </summary>
            ''' <param name="value"></param>
            Set(ByVal value As String)
                ' Nothing is stored as "", and the value is dropped silently when there is no
                ' controlbox.
                If Me.Controlbox IsNot Nothing Then
                    If value Is Nothing Then
                        Me.Controlbox.CustomStationID = ""
                    Else
                        Me.Controlbox.CustomStationID = value
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' Get the connected controlbox brand ID
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Branding() As enBranding
            ''' <summary>
            ''' Getter for the connected Device Class type e.g. MDS or CTS
            ''' </summary>
            Get
                If Me.Controlbox Is Nothing Then
                    Return enBranding.None ' NOT initilized
                Else
                    ' The box's Branding value is cast to enBranding; it is not checked against
                    ' the defined enum members.
                    Return CType(Me.Controlbox.Branding, enBranding)
                End If
            End Get
            ''' <summary>
            ''' Setter for the connected Device Class type e.g. MDS or CTS
            ''' </summary>
            ''' <param name="value"></param>
            Set(ByVal value As enBranding)
                If Me.Controlbox IsNot Nothing Then
                    Me.Controlbox.Branding = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Private and derived from the raw ID data: no ID data at all gives -1, data without a
        ''' ComInterfaceVariantID entry gives Unknown, otherwise the stored bytes of that entry are
        ''' turned into an Int32 by clsConvert and cast to enBranding.
        ''' </summary>
        Private Function getBrandingOfCB() As enBranding
            If Me.ControlboxIDHashtable.Count = 0 Then
                Return CType(-1, enBranding)
            ElseIf Me.ControlboxIDHashtable.ContainsKey(ECBIDData.ComInterfaceVariantID) Then
                Dim pAr() As Byte = Me.ControlboxIDHashtable.Item(ECBIDData.ComInterfaceVariantID)
                Return CType(Tools.Utilities.clsConvert.convertByteArray2Int32(pAr, 0, pAr.Length, False), enBranding)
            Else
                Return enBranding.Unknown
            End If
        End Function
#End Region

        ''' <summary>
        ''' False selects the controlbox's comparable config revision, True the revision already
        ''' parsed into ConnectedDongle.
        ''' </summary>
        Public Function getComparableFormattedFWRevision(ByVal bDongle As Boolean) As String
            If bDongle = False Then
                Return Me.ComparableFormattedConfigRevision
            Else
                Return Me.ConnectedDongle.ComparableFormattedFWRevision
            End If
        End Function

        ''' <summary>
        ''' Get the connected device type object for the connected controlbox or dongle .
        ''' </summary>
        ''' <param name="bDongle"></param>
        ''' <returns></returns>
        Public Function getConnectedDeviceType(ByVal bDongle As Boolean) As EDevice
            ' Reads Controlbox without a null check, so a box must be assigned before calling with
            ' False.
            If bDongle = False Then
                Return Me.Controlbox.DeviceType
            Else
                Return Me.ConnectedDongle.DeviceType
            End If
        End Function

        Public Function getConnectedControlboxDeviceClassType() As EDeviceClasses
            Return Me.Controlbox.DeviceClassType
        End Function

        ''' <summary>
        ''' Parameter file access for the isCorrect… checks goes through this handler of the
        ''' session.
        ''' </summary>
        Protected ReadOnly Property XmlZipFileHandler() As SQLDBXMLStore.clsXmlZipFileHandler
            Get
                Return SessionData.XMLZipFileHandler
            End Get
        End Property

        ''' <summary>
        ''' strConfigVersion only receives the ByRef output of getConnectedControlboxVersionInfo
        ''' here; the returned SConnectedDeviceInfo does not use it.
        ''' </summary>
        Public Function getConnectedDeviceInfo(ByVal deviceType As EDeviceConnectionType) As SConnectedDeviceInfo
            Dim strConfigVersion As String = ""

            Select Case deviceType
                ' Bootloader connections report the bootloader type and software version and use
                ' the seven-argument constructor, without a separate config version.
                Case EDeviceConnectionType.BOOTLOADER, EDeviceConnectionType.CANBOOTLOADER
                    Return New SConnectedDeviceInfo(Me.IsControlboxAlive,
                                                    deviceType,
                                                    Me,
                                                    Me.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                    Me.Bootloader.BootloaderVersionInfo.SWVersion,
                                                    BootloaderShortInfoString,
                                                    "")

                Case EDeviceConnectionType.CONTROLBOX_CONFIGFILE
                    Return New SConnectedDeviceInfo(Me.IsControlboxAlive,
                                                    deviceType,
                                                    Me,
                                                    Me.Controlbox.DeviceType,
                                                    Me.CTFirmwareRevision,
                                                    Me.CBVersionInfo.ConfigVersion,
                                                    getConnectedControlboxVersionInfo(strConfigVersion),
                                                    "")
                ' The dongle's config version fills both version arguments of the constructor, and
                ' the info text comes from getConnectedDongleVersionInfo.
                Case EDeviceConnectionType.DONGLE
                    Return New SConnectedDeviceInfo(Me.IsControlboxAlive,
                                                   deviceType,
                                                   Me,
                                                   Me.ConnectedDongle.DeviceType,
                                                   Me.ConnectedDongle.ConfigVersion,
                                                   Me.ConnectedDongle.ConfigVersion,
                                                   getConnectedDongleVersionInfo(),
                                                   "")
                ' the connection-check threads report a box found on a LIN/LOGIClink or serial port so
                Case EDeviceConnectionType.CONTROLBOX_RUNTIME, EDeviceConnectionType.LOGICLINK, EDeviceConnectionType.SERIAL
                    Return New SConnectedDeviceInfo(Me.IsControlboxAlive,
                                                    deviceType,
                                                    Me,
                                                   Me.Controlbox.DeviceType,
                                                   Me.CTFirmwareRevision,
                                                   Me.CBVersionInfo.ConfigVersion,
                                                   getConnectedControlboxVersionInfo(strConfigVersion),
                                                   "")
                ' An unknown connection type is reported as not alive and as
                ' CONTROLBOX_CONFIGFILE, with the same controlbox data as the config file case;
                ' Case Else behaves identically.
                Case EDeviceConnectionType.UNKNOWN
                    Return New SConnectedDeviceInfo(False,
                                                    EDeviceConnectionType.CONTROLBOX_CONFIGFILE,
                                                    Me,
                                                   Me.Controlbox.DeviceType,
                                                   Me.CTFirmwareRevision,
                                                   Me.CBVersionInfo.ConfigVersion,
                                                   getConnectedControlboxVersionInfo(strConfigVersion),
                                                   "")
                Case Else
                    Return New SConnectedDeviceInfo(False,
                                                    EDeviceConnectionType.CONTROLBOX_CONFIGFILE,
                                                    Me,
                                                   Me.Controlbox.DeviceType,
                                                   Me.CTFirmwareRevision,
                                                   Me.CBVersionInfo.ConfigVersion,
                                                   getConnectedControlboxVersionInfo(strConfigVersion),
                                                   "")
            End Select
        End Function


        ''' <summary>
        ''' Function returning the controlbox information string
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function getConnectedControlboxVersionInfo( _
                           Optional ByRef strConfigVersion As String = "" _
                           , Optional ByVal bUseImageFileInfo As Boolean = False _
                                       ) As String

            ' Two paths: a box with a custom station name builds its text from its own version
            ' info; otherwise the text is taken from catalog data in SessionData. strConfigVersion
            ' is set on every path that ends with a non-empty string.
            Dim strShortInfos As String = ""
            If Me.HasDisplayedControlboxName Then
                ' Set return parameter that is required for LDR, BLDR
                strConfigVersion = getConfigVersionDisplayString()

                ' In every case return a string that visualizes all included controlboxes in case of a TOUCH
                If Me.Controlbox.DeviceType = EDevice.TOUCH_OCB_30 Then
                    ' ToString(4) is used only with the secret level shown and a version that has
                    ' four components.
                    Dim strBLE As String = If(CBVersionInfo.BLEFirmwareVersion Is Nothing, "", If(ShowSecretLevel AndAlso CBVersionInfo.BLEFirmwareVersion.Revision > -1, CBVersionInfo.BLEFirmwareVersion.ToString(4), CBVersionInfo.BLEFirmwareVersion.ToString(3)))
                    ' The BLE and WIFI strings become empty when the box reported no such version,
                    ' and they use four components only when the secret level is shown and the
                    ' version has a Revision part.
                    Dim strWIFI As String = If(CBVersionInfo.WIFIFirmwareVersion Is Nothing, "", If(ShowSecretLevel AndAlso CBVersionInfo.WIFIFirmwareVersion.Revision > -1, CBVersionInfo.WIFIFirmwareVersion.ToString(4), CBVersionInfo.WIFIFirmwareVersion.ToString(3)))
                    If (Me.Controlbox.ControlboxVersionInfo.ProductVariant = EInternalProductVariant.BASIS) Then
                        ' BAS - Variant
                        strShortInfos = Me.CBShortInfoDisplayString & String.Format(" (BT: {0})", strBLE)
                    ElseIf (Me.Controlbox.ControlboxVersionInfo.ProductVariant = EInternalProductVariant.BASIS_WITH_WIFI) Then
                        ' <not used> BAS-W - Variant
                        strShortInfos = Me.CBShortInfoDisplayString & String.Format(" (BT: {0} WI: {1})", strBLE, strWIFI)
                    Else
                        strShortInfos = Me.CBShortInfoDisplayString
                    End If
                ElseIf (Me.Controlbox.DeviceType <> EDevice.UNKNOWN) Then
                    ' Any identified non-TOUCH box gets the plain name-plus-firmware text; an
                    ' UNKNOWN box gets an empty string.
                    strShortInfos = Me.CBShortInfoDisplayString
                Else
                    strShortInfos = ""
                End If
            Else ' Forwarding of device types that have not been instantiated already
                ' Starts from the session's selected catalog controlbox; it is kept when its type
                ' matches the connected box, otherwise the catalog entry for the connected type is
                ' looked up.
                Dim oControlBox = SessionData.getControlbox
                With oControlBox
                    ' bDongle is False, so this compares the connected controlbox's DeviceType
                    ' with the session's selection, or with the parameter file's type when
                    ' bUseImageFileInfo is set or the session has no controlbox.
                    Dim result = Me.isCorrectControlboxSetForCBComm(bUseImageFileInfo, False)
                    If result <> enCommunicationErrors.OK Then
                        Dim oRetCB As clsControlbox = SessionData.getControlbox(Me.Controlbox.DeviceType, False)
                        ' No catalog entry for the connected type: the same formatting as the
                        ' named-box path is applied and the method returns at once, skipping the
                        ' custom info step.
                        If oRetCB Is Nothing Then
                            ' Set return parameter that is required for LDR, BLDR
                            strConfigVersion = getConfigVersionDisplayString()

                            '' In every case return a string that visualizes all included controlboxes in case of a TOUCH
                            If Me.Controlbox.DeviceType = EDevice.TOUCH_OCB_30 Then
                                '' R > 6.4.0 == All strings with SecretLevel only in LD
                                Dim strBLE As String = If(CBVersionInfo.BLEFirmwareVersion Is Nothing, "", If(ShowSecretLevel AndAlso CBVersionInfo.BLEFirmwareVersion.Revision > -1, CBVersionInfo.BLEFirmwareVersion.ToString(4), CBVersionInfo.BLEFirmwareVersion.ToString(3)))
                                Dim strWIFI As String = If(CBVersionInfo.WIFIFirmwareVersion Is Nothing, "", If(ShowSecretLevel AndAlso CBVersionInfo.WIFIFirmwareVersion.Revision > -1, CBVersionInfo.WIFIFirmwareVersion.ToString(4), CBVersionInfo.WIFIFirmwareVersion.ToString(3)))
                                If (Me.Controlbox.ControlboxVersionInfo.ProductVariant = EInternalProductVariant.BASIS) Then
                                    '' BAS - Variant
                                    strShortInfos = Me.CBShortInfoDisplayString & String.Format(" (BT: {0})", strBLE)
                                ElseIf (Me.Controlbox.ControlboxVersionInfo.ProductVariant = EInternalProductVariant.BASIS_WITH_WIFI) Then
                                    '' <not used> BAS-W - Variant
                                    strShortInfos = Me.CBShortInfoDisplayString & String.Format(" (BT: {0} WI: {1})", strBLE, strWIFI)
                                Else
                                    strShortInfos = Me.CBShortInfoDisplayString
                                End If
                            ElseIf (Me.Controlbox.DeviceType <> EDevice.UNKNOWN) Then
                                strShortInfos = Me.CBShortInfoDisplayString
                            Else
                                strShortInfos = ""
                            End If
                            Return strShortInfos
                        Else
                            ' The catalog entry for the connected device type replaces the
                            ' session's selection as the source of the custom info text.
                            oControlBox = oRetCB
                        End If
                    End If
                End With

                '' Use cached oAdaptive info that way that the caller can define whether to ask or not to ask for adaptive parameter FW version
                strShortInfos += If(oControlBox Is Nothing, "", (New System.Text.StringBuilder(oControlBox.CustomInfo(SessionData.getBranding(Branding)))).ToString())
                ' A non-blank custom info text for the session's branding gets the firmware
                ' revision appended, e.g. "Text 2.5.3"; a blank one is replaced by
                ' CBShortInfoDisplayString, which may itself be empty.
                If strShortInfos.Trim <> "" Then
                    strShortInfos += " " + CTFirmwareRevisionString()
                Else
                    strShortInfos = CBShortInfoDisplayString
                End If

                ' Set only after the text is complete, so the ByRef output is filled on this path
                ' as well.
                strConfigVersion = getConfigVersionDisplayString()
            End If
            Return strShortInfos
        End Function

        ''' <summary>
        ''' Checks only that the connected box belongs to the device class matching the parameter
        ''' kind: LD needs LOGICDRIVE, both FWInterlock kinds need FWInterlock, and any other kind
        ''' returns UNEXPECTED. No version is compared, so a matching class yields OK.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function isCorrectControlboxSetForCBComm(ByVal oParameterType As EnumParameterKind) As enCommunicationErrors
            Dim oResult As enCommunicationErrors = enCommunicationErrors.OK
            Select Case oParameterType
                Case EnumParameterKind.LD
                    If Me.Controlbox.DeviceClassType <> EDeviceClasses.LOGICDRIVE Then
                        Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                    End If
                    Dim sConfigRevision As System.Version = Me.Controlbox.ControlboxVersionInfo.FactoryConfigVersion
                Case EnumParameterKind.FWInterlock
                    If Me.Controlbox.DeviceClassType <> EDeviceClasses.FWInterlock Then
                        Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                    End If
                    Dim sConfigRevision As System.Version = Me.Controlbox.ControlboxVersionInfo.FactoryConfigVersion
                Case EnumParameterKind.FWInterlockBase
                    If Me.Controlbox.DeviceClassType <> EDeviceClasses.FWInterlock Then
                        Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                    End If
                    Dim sConfigRevision As System.Version = Me.Controlbox.ControlboxVersionInfo.FactoryConfigVersion
                Case Else
                    Return enCommunicationErrors.UNEXPECTED
            End Select

            Return oResult
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function isCorrectControlboxSetForCBComm( _
                            ByVal bUseImageFileInfo As Boolean _
                            , ByVal bDongle As Boolean _
                            , Optional ByRef sCB As String = "" _
                            , Optional ByRef sCompare As String = "" _
                            , Optional ByVal bCheckHSTouch As Boolean = False _
                       ) As enCommunicationErrors

            ' sCB receives the expected device type name and sCompare the connected one, both as
            ' enum names for messages; they stay untouched on the dongle path when the dongle is
            ' not of TYPED_FW_REV format.
            Dim oResult As enCommunicationErrors = enCommunicationErrors.OK
            ' With no controlbox selected in the session, the parameter file's controlbox type is
            ' the only reference left, so the image-file source is forced.
            If Me.SessionData.getControlbox Is Nothing Then
                bUseImageFileInfo = True
            End If

            ' The -1 placeholder is overwritten by every branch below; bCheckHSTouch takes
            ' precedence over both other sources and always expects HS_TOUCH.
            Dim eCBType As EDevice = CType(-1, EDevice)
            If bCheckHSTouch Then
                eCBType = EDevice.HS_TOUCH
            ElseIf bUseImageFileInfo Then
                eCBType = Me.XmlZipFileHandler.ParameterFile.ControlboxTypeEn()
            Else
                eCBType = Me.SessionData.getControlbox.DeviceTypeEn
            End If

            Try
                If bDongle = False Then
                    sCB = eCBType.ToString
                    sCompare = Controlbox.DeviceType.ToString
                    If eCBType <> Me.Controlbox.DeviceType Then
                        oResult = enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CB ' For compatibility only; actual check itself is done in TransferImageData()
                    End If
                Else ' Only compare to what have been parsed up
                    ' Only a dongle of TYPED_FW_REV format carries a device type to compare; every
                    ' other format is reported as a dongle mismatch without comparison.
                    If Me.ConnectedDongle.DongleFomat = EDongleFormat.TYPED_FW_REV Then
                        sCB = eCBType.ToString
                        sCompare = Me.ConnectedDongle.DeviceType.ToString
                        If eCBType <> Me.ConnectedDongle.DeviceType Then
                            oResult = enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_DONGLE
                        End If
                    Else
                        oResult = enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_DONGLE
                    End If
                End If
            Catch ex As Exception
                ' Any exception, including one on the controlbox path, is reported as a dongle
                ' mismatch.
                oResult = enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_DONGLE
            End Try

            Return oResult
        End Function

        ''' <summary>
        ''' System 600 compatible method determining the equality of the currently connected fw revision and
        ''' the selected fw (only triggered from LDR.Startwindow)
        ''' </summary>
        ''' <param name="bUseImageFileRev"></param>
        ''' <param name="bDongle"></param>
        ''' <param name="sCB"></param>
        ''' <param name="sCompare"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function isCorrectFWRevisionSetForCBComm( _
                      ByVal bUseImageFileRev As Boolean _
                      , ByVal bDongle As Boolean _
                      , ByVal bDownwardCompatibilityOnly As Boolean _
                      , Optional ByRef sCB As String = "" _
                      , Optional ByRef sCompare As String = "" _
                      ) As enCommunicationErrors
            ' Decides where the reference revision comes from, the loaded parameter file or the
            ' session's firmware entry, then compares it with the connected box or dongle. sCB and
            ' sCompare receive the two compared values for messages.
            Dim oResult As enCommunicationErrors = enCommunicationErrors.OK
            ' Without a firmware selected in the session, the database path has nothing to compare
            ' against, so the parameter file is used.
            If Me.SessionData.getFirmware Is Nothing Then
                bUseImageFileRev = True
            End If

            Dim sFWVersion As String = ""

            If bUseImageFileRev = True Then
                ' FWInterlock boxes are checked by config version numbers instead of revision
                ' strings: the major parts must be equal, and in downward compatibility mode the
                ' box's minor part may not exceed the reference minor. Example: box config 3.2.0
                ' against 3.4.0 passes, 4.0.0 fails on major.
                If Me.Controlbox.DeviceClassType = EDeviceClasses.FWInterlock Then
                    sCB = Me.ComparableFormattedConfigRevision
                    sCompare = Me.XmlZipFileHandler.ParameterFile.FWInterlockBaseConfigVersion
                    If CBVersionInfo.ConfigVersion.Major <> Me.XmlZipFileHandler.ParameterFile.FWInterlockBaseConfigVersionAsVersion.Major Then
                        Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                    ElseIf bDownwardCompatibilityOnly = True Then
                        ' In this mode the minor is compared with the active config version, while
                        ' the major is compared with the base config version.
                        If CBVersionInfo.ConfigVersion.Minor > Me.XmlZipFileHandler.ParameterFile.FWInterlockActiveConfigVersionAsVersion.Minor Then
                            Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                        End If
                    Else
                        sFWVersion = Me.XmlZipFileHandler.ParameterFile.Revision
                    End If
                Else
                    sFWVersion = Me.XmlZipFileHandler.ParameterFile.Revision
                End If
            Else ' Use database only
                If Me.Controlbox.DeviceClassType = EDeviceClasses.FWInterlock Then
                    ' The firmware entry matching the box's config version is preferred, falling
                    ' back to the session's selected firmware, and its FWInterlockBase() entry
                    ' supplies the reference revision.
                    Dim oFWObject As clsFirmware = Me.SessionData.getFirmware(ConfigVersionString, True)
                    If oFWObject Is Nothing Then
                        oFWObject = Me.SessionData.getFirmware
                    End If
                    oFWObject = oFWObject.FWInterlockBase()
                    sCB = Me.ComparableFormattedConfigRevision
                    sCompare = oFWObject.Revision
                    If CBVersionInfo.ConfigVersion.Major <> oFWObject.RevisionVersion.Major Then
                        Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                    ElseIf bDownwardCompatibilityOnly = True Then
                        If CBVersionInfo.ConfigVersion.Minor > oFWObject.RevisionVersion.Minor Then
                            Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                        End If
                    Else
                        sFWVersion = oFWObject.Revision
                    End If
                Else
                    sFWVersion = Me.SessionData.getFirmware.Revision
                End If
            End If

            ' oResult is still OK whenever this is reached, because every earlier failure returns
            ' directly.
            If oResult = enCommunicationErrors.OK Then
                Try
                    If bDongle = False Then
                        sCB = Me.ComparableFormattedConfigRevision
                        sCompare = sFWVersion
                        ' For FWInterlock boxes the string comparison is skipped, so a box that
                        ' passed the major and minor checks above stays OK; other boxes need an
                        ' exact match of the formatted config revision, e.g. "2.5.3" equals only
                        ' "2.5.3".
                        If (Me.Controlbox.DeviceClassType <> EDeviceClasses.FWInterlock AndAlso _
                                Not String.Equals(sFWVersion, Me.ComparableFormattedConfigRevision)) Then
                            oResult = enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                        End If
                    Else
                        ' A dongle without a typed firmware revision is accepted as OK here,
                        ' whereas the device type check above reports such a dongle as a mismatch.
                        If Me.ConnectedDongle.DongleFomat = EDongleFormat.TYPED_FW_REV Then
                            sCB = Me.ConnectedDongle.ComparableFormattedFWRevision
                            sCompare = sFWVersion
                            If Not String.Equals(sFWVersion, Me.ConnectedDongle.ComparableFormattedFWRevision) Then
                                oResult = enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                            End If
                        Else
                            oResult = enCommunicationErrors.OK
                        End If
                    End If
                Catch ex As Exception
                    oResult = enCommunicationErrors.UNEXPECTED
                End Try
            End If

            Return oResult
        End Function

        ''' <summary>
        ''' Parameterfilemanager-centric method determining the equality of the currently connected fw revision and
        ''' the selected parameter file (usually called if a parameter file has been dropped inside PFM)
        ''' </summary>
        ''' <param name="oAdaptiveFactoryParameterfileVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function isCorrectFWRevisionSetForCBComm(ByVal oParameterType As EnumParameterKind, ByVal oAdaptiveFactoryParameterfileVersion As System.Version) As enCommunicationErrors
            ' Compares the box's factory config version with the version of a parameter file for
            ' the given kind; a box without a device class cannot take parameter files at all.
            Dim oResult As enCommunicationErrors = enCommunicationErrors.OK
            If Me.Controlbox.DeviceClassType = EDeviceClasses.None Then
                Return enCommunicationErrors.REQUESTED_PFM_FILETYPE_NOT_SUPPORTED_BY_CB
            Else
                Try
                    Dim sCBVersionToCompare As String = "0.0.0"

                    Select Case oParameterType
                        Case EnumParameterKind.LD
                            If Me.Controlbox.DeviceClassType <> EDeviceClasses.LOGICDRIVE Then
                                Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CB
                            End If
                            ' Each kind first requires the matching device class (LD needs
                            ' LOGICDRIVE, both FWInterlock kinds need FWInterlock) and then
                            ' compares the factory config version.
                            sCBVersionToCompare = Me.Controlbox.ControlboxVersionInfo.FactoryConfigVersion.ToString(3)
                        Case EnumParameterKind.FWInterlock
                            If Me.Controlbox.DeviceClassType <> EDeviceClasses.FWInterlock Then
                                Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CB
                            End If
                            sCBVersionToCompare = Me.Controlbox.ControlboxVersionInfo.FactoryConfigVersion.ToString(3)
                        Case EnumParameterKind.FWInterlockBase
                            If Me.Controlbox.DeviceClassType <> EDeviceClasses.FWInterlock Then
                                Return enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CB
                            End If
                            sCBVersionToCompare = Me.Controlbox.ControlboxVersionInfo.FactoryConfigVersion.ToString(3)
                        Case Else
                            Return enCommunicationErrors.UNEXPECTED
                    End Select

                    If Not String.Equals(sCBVersionToCompare, oAdaptiveFactoryParameterfileVersion.ToString(3)) Then
                        oResult = enCommunicationErrors.REQUESTED_PARAMETERFILES_MISSMATCH_CBFW
                    End If
                Catch ex As Exception
                    Return enCommunicationErrors.UNEXPECTED
                End Try
            End If
            Return oResult
        End Function

        ''' <summary>
        ''' Determine a (virtual) ProdVariant from XCP
        ''' </summary>
        ''' <param name="oDevice">input</param>
        ''' <param name="oProdVariant">output</param>
        ''' <returns>Function returns a boolean indicating a (implicit) definition of a Per0 or Per1 type of the product variant</returns>
        ''' <remarks></remarks>
        Function getProductDefaultVariant(ByVal oDevice As EDevice, ByRef oProdVariant As EInternalProductVariant) As Boolean
            ' The lookup runs only on an UnknownXCPOnUARTControlbox: with no identified box a
            ' temporary one on a dummy port is created, since oCB starts as Nothing and passes the
            ' type test; an identified box is used only if it is of that type, any other type
            ' yields False.
            Dim oCB As Base.CB.IControlBox = Nothing
            Dim bRet As Boolean = False
            ' Starting at -1 lets the loop tell "nothing chosen yet" apart from real variants.
            oProdVariant = CType(-1, EInternalProductVariant)
            If Not IsControlboxInitialized Then
                If TypeOf oCB IsNot UART.Base.UnknownXCPOnUARTControlbox Then
                    oCB = New UART.Base.UnknownXCPOnUARTControlbox(New DummyPortWrapper())
                End If
            Else
                oCB = Controlbox
            End If
            If TypeOf oCB Is UART.Base.UnknownXCPOnUARTControlbox Then
                Try
                    Dim oProductInfo As SProduct = oCB.GetProductInfo(oDevice)
                    If oProductInfo.ProductVariants IsNot Nothing Then
                        ' Keeps the smallest variant value listed for the device; e.g. variants
                        ' with values 3, 1, 2 leave 1 and return True, while a list whose smallest
                        ' value is 0 returns False. An empty list leaves -1 and returns False.
                        For Each oVariantForEnumeratedDevice As EInternalProductVariant In oProductInfo.ProductVariants
                            If oProdVariant < 0 OrElse oProdVariant > oVariantForEnumeratedDevice Then
                                oProdVariant = oVariantForEnumeratedDevice
                            End If
                        Next
                        bRet = (oProdVariant > 0)
                    Else
                        ' A product without a variant list falls back to PERFORMANCE_0, and the
                        ' method still returns False.
                        oProdVariant = EInternalProductVariant.PERFORMANCE_0
                        bRet = False
                    End If
                Catch ex As Exception
                    bRet = False
                End Try
            Else
                bRet = False
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Same box selection as getProductDefaultVariant; True means the box's lookup returned a
        ''' product type other than -1, and any exception yields False.
        ''' </summary>
        Function getProductType(ByVal oDevice As EDevice, ByRef oProdType As Base.DataTypes.EInternalProductType) As Boolean
            Dim oCB As Base.CB.IControlBox = Nothing
            Dim bRet As Boolean = False
            oProdType = CType(-1, EInternalProductType)
            If Not IsControlboxInitialized Then
                If TypeOf oCB IsNot UART.Base.UnknownXCPOnUARTControlbox Then
                    oCB = New UART.Base.UnknownXCPOnUARTControlbox(New DummyPortWrapper())
                End If
            Else
                oCB = Controlbox
            End If
            If TypeOf oCB Is UART.Base.UnknownXCPOnUARTControlbox Then
                Try
                    oProdType = oCB.GetProductType(oDevice)
                    bRet = (oProdType <> CType(-1, EInternalProductType))
                Catch ex As Exception
                    bRet = False
                End Try
            Else
                bRet = False
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' MFChannels of the connected box feed the lookup only when the box is initialized; the
        ''' temporary box path passes 0.
        ''' </summary>
        Function getDeviceType(ByVal oProdType As Base.DataTypes.EInternalProductType, ByVal oProdVariant As EInternalProductVariant, ByRef oDevice As EDevice) As Boolean
            Dim oCB As Base.CB.IControlBox = Nothing
            Dim bRet As Boolean = False
            Dim iMFChannels As Integer = 0

            oDevice = EDevice.UNKNOWN
            If Not IsControlboxInitialized Then
                If TypeOf oCB IsNot UART.Base.UnknownXCPOnUARTControlbox Then
                    oCB = New UART.Base.UnknownXCPOnUARTControlbox(New DummyPortWrapper())
                End If
            Else
                oCB = Controlbox
                iMFChannels = CBVersionInfo.MFChannels
            End If
            If TypeOf oCB Is UART.Base.UnknownXCPOnUARTControlbox Then
                Try
                    oDevice = oCB.GetDeviceType(oProdType, oProdVariant, iMFChannels)
                    ' True only when the lookup resolves to a device type other than UNKNOWN.
                    bRet = Not oDevice = EDevice.UNKNOWN
                Catch ex As Exception
                    bRet = False
                End Try
            Else
                bRet = False
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' Same box selection as getDeviceType; on any False result strDisplayName stays "".
        ''' </summary>
        Function getDeviceDisplayName(ByVal oProdType As Base.DataTypes.EInternalProductType, ByVal oProdVariant As EInternalProductVariant, ByVal bDongle As Boolean, ByRef strDisplayName As String) As Boolean
            Dim oCB As Base.CB.IControlBox = Nothing
            Dim bRet As Boolean = False
            Dim iMFChannels As Integer = 0

            strDisplayName = ""
            If Not IsControlboxInitialized Then
                If TypeOf oCB IsNot UART.Base.UnknownXCPOnUARTControlbox Then
                    oCB = New UART.Base.UnknownXCPOnUARTControlbox(New DummyPortWrapper())
                End If
            Else
                oCB = Controlbox
                iMFChannels = CBVersionInfo.MFChannels
            End If
            If TypeOf oCB Is UART.Base.UnknownXCPOnUARTControlbox Then
                Try
                    ' IIf evaluates both arguments, so the controlbox and the dongle display name
                    ' lookups both run before one is chosen, and an exception from either makes
                    ' the method return False.
                    strDisplayName = CStr(IIf(bDongle = False, oCB.GetDeviceDisplayName(oProdType, oProdVariant, iMFChannels), oCB.GetDongleDeviceDisplayName(oProdType, oProdVariant, iMFChannels)))
                    bRet = True
                Catch ex As Exception
                    bRet = False
                End Try
            Else
                bRet = False
            End If

            Return bRet
        End Function

#Region "----ConnectedDongle handling----"
        ''' <summary>
        ''' Builds the dongle text with the "DONGLE-" prefix: unknown format or invalid data give
        ''' "DONGLE-Unknown" with an empty config version, otherwise the name comes from the dongle
        ''' itself, the catalog custom info, or a display name lookup.
        ''' </summary>
        Function getConnectedDongleVersionInfo(Optional ByRef strConfigVersion As String = "") As String
            Dim strDisplayedDongleName As String = ""
            Dim strShortInfos As String

            If Me.ConnectedDongle.DongleFomat = EDongleFormat.UNKNOWN Then
                ' Set return parameter that is required for LDR, BLDR
                strConfigVersion = ""

                strShortInfos = "DONGLE-Unknown"
            ElseIf Not Me.ConnectedDongle.IsValid Then
                ' Set return parameter that is required for LDR, BLDR
                strConfigVersion = ""

                strShortInfos = "DONGLE-Unknown"
            ElseIf Me.ConnectedDongle.HasDisplayedControlboxName Then
                strConfigVersion = Me.ConnectedDongle.getConfigVersionDisplayString()
                strShortInfos = "DONGLE-" + Me.ConnectedDongle.DisplayedControlboxName + " " + Me.ConnectedDongle.ShortConfigVersionString
            Else ' Forwarding of device types that have not been instantiated already
                Dim oRetCB As clsControlbox = Me.SessionData.getControlbox(Me.ConnectedDongle.DeviceType, False)
                If oRetCB Is Nothing Then
                    ' Set return parameter that is required for LDR, BLDR
                    strConfigVersion = Me.ConnectedDongle.getConfigVersionDisplayString()

                    ' Without a catalog entry the display name is looked up with PERFORMANCE_0 as
                    ' variant; when that fails the text keeps a leading space, e.g. "DONGLE-
                    ' 1.4.2".
                    If getDeviceDisplayName(Me.ConnectedDongle.InternalProductType _
                                          , EInternalProductVariant.PERFORMANCE_0 _
                                          , True _
                                          , strDisplayedDongleName _
                            ) Then
                        strShortInfos = strDisplayedDongleName + " " + Me.ConnectedDongle.ShortConfigVersionString
                    Else
                        strShortInfos = " " + Me.ConnectedDongle.ShortConfigVersionString
                    End If
                    strShortInfos = "DONGLE-" + strShortInfos

                    Return strShortInfos
                Else
                    ' The catalog custom info is chosen by the dongle's own branding, not the
                    ' controlbox's.
                    strShortInfos = oRetCB.CustomInfo(SessionData.getBranding(Me.ConnectedDongle.Branding))
                    If strShortInfos.Trim <> "" Then
                        strShortInfos += " " + Me.ConnectedDongle.ShortConfigVersionString
                    Else
                        ' Unlike the lookup above, this one uses the dongle's own product variant.
                        If getDeviceDisplayName(Me.ConnectedDongle.InternalProductType _
                                              , Me.ConnectedDongle.InternalProductVariant _
                                              , True _
                                              , strDisplayedDongleName _
                                ) Then
                            strShortInfos = strDisplayedDongleName + " " + Me.ConnectedDongle.ShortConfigVersionString
                        Else
                            strShortInfos = " " + Me.ConnectedDongle.ShortConfigVersionString
                        End If
                    End If
                    strConfigVersion = Me.ConnectedDongle.getConfigVersionDisplayString()

                    strShortInfos = "DONGLE-" + strShortInfos
                End If
            End If
            Return strShortInfos
        End Function

        ''' <summary>
        ''' Joins user/PC info and date text with one space, e.g. "USER-PC" and "text" give "USER-PC
        ''' text"; a missing part is left out and both missing give "".
        ''' </summary>
        Function getConnectedDongleParametrizationInfos() As String
            If Me.ConnectedDongle.ParameterizationInfoUserPC Is Nothing Then
                If Me.ConnectedDongle.ParameterizationInfoDateTime Is Nothing Then
                    Return ""
                Else
                    Return Me.ConnectedDongle.ParameterizationInfoDateTime
                End If
            Else
                If Me.ConnectedDongle.ParameterizationInfoDateTime Is Nothing Then
                    Return Me.ConnectedDongle.ParameterizationInfoUserPC
                Else
                    Return Me.ConnectedDongle.ParameterizationInfoUserPC + " " + Me.ConnectedDongle.ParameterizationInfoDateTime
                End If
            End If
        End Function

        ''' <summary>
        ''' Maps a missing dongle file name to "" so callers can concatenate without a null check.
        ''' </summary>
        Function getConnectedDongleFileName() As String
            If Me.ConnectedDongle.FileName Is Nothing Then
                Return ""
            Else
                Return Me.ConnectedDongle.FileName
            End If
        End Function
#End Region

        ''' <summary>
        ''' Created on first use by CBIDInfoParser and kept for the lifetime of this object.
        ''' </summary>
        Private oControlBoxIDDataParser As GarroVik.CBCommunicationDataElement.clsCBIDDataAbstract

        Public ReadOnly Property CBIDInfoParser() As GarroVik.CBCommunicationDataElement.clsCBIDDataAbstract
            Get
                If Me.oControlBoxIDDataParser Is Nothing Then
                    ' The parser receives this object, so it can work on this instance, for
                    ' example its ID data.
                    Me.oControlBoxIDDataParser = New GarroVik.CBCommunicationDataElement.clsCBIDData(Me)
                End If
                Return Me.oControlBoxIDDataParser
            End Get
        End Property

        Private oControlboxFaultEntryDataParser As GarroVik.CBCommunicationDataElement.clsFaultEntryAbstract
        ''' <summary>
        ''' Default indexed property holding one cached parser: asking for another firmware family
        ''' replaces it with a new instance of that family's parser, so alternating families never
        ''' reuses an earlier instance. Unknown families return Nothing and leave the cache as it
        ''' is.
        ''' </summary>
        Default Public ReadOnly Property FaultEntryParser(ByVal oFWPlatformType As EFirmwareFamily) As GarroVik.CBCommunicationDataElement.clsFaultEntryAbstract
            Get
                Select Case oFWPlatformType
                    Case EFirmwareFamily.BasicSFamily
                        If Me.oControlboxFaultEntryDataParser Is Nothing OrElse TypeOf Me.oControlboxFaultEntryDataParser IsNot GarroVik.CBCommunicationDataElement.clsControlboxFaultEntryData Then
                            Me.oControlboxFaultEntryDataParser = New GarroVik.CBCommunicationDataElement.clsControlboxFaultEntryData()
                        End If
                    Case EFirmwareFamily.LOGICdriveFamily
                        If Me.oControlboxFaultEntryDataParser Is Nothing OrElse TypeOf Me.oControlboxFaultEntryDataParser IsNot GarroVik.CBCommunicationDataElement.clsFaultEntryDataLOGICDrive Then
                            Me.oControlboxFaultEntryDataParser = New GarroVik.CBCommunicationDataElement.clsFaultEntryDataLOGICDrive()
                        End If
                    Case EFirmwareFamily.LOGICdrive2_0Family
                        If Me.oControlboxFaultEntryDataParser Is Nothing OrElse TypeOf Me.oControlboxFaultEntryDataParser IsNot GarroVik.CBCommunicationDataElement.clsFaultEntryDataLOGICDrive2_0 Then
                            Me.oControlboxFaultEntryDataParser = New GarroVik.CBCommunicationDataElement.clsFaultEntryDataLOGICDrive2_0()
                        End If
                    Case Else
                        'Unknown
                        Return Nothing
                End Select
                Return Me.oControlboxFaultEntryDataParser
            End Get
        End Property

        ''' <summary>
        ''' Replaced by an empty list whenever Controlbox changes to another instance; the setter
        ''' stores the given list as is, Nothing included.
        ''' </summary>
        Private _FaultEntries As List(Of GarroVik.CBCommunicationDataElement.IDataElement)
        Public Property FaultEntries() As List(Of GarroVik.CBCommunicationDataElement.IDataElement)
            Get
                Return Me._FaultEntries
            End Get
            Set(ByVal value As List(Of GarroVik.CBCommunicationDataElement.IDataElement))
                Me._FaultEntries = value
            End Set
        End Property

        ''' <summary>
        ''' Acts as overwrite: any previous entry for the ID is removed first, so Add cannot throw
        ''' on a duplicate key, and Nothing data just deletes the entry. The array itself is stored,
        ''' not a copy, so later changes by the caller show in the dictionary.
        ''' </summary>
        Public Sub setControlboxIDData(ByVal oCBID As ECBIDData, ByRef oData As Byte())
            If Me.ControlboxIDHashtable.ContainsKey(oCBID) Then
                Me.ControlboxIDHashtable.Remove(oCBID)
            End If
            If oData IsNot Nothing Then
                Me.ControlboxIDHashtable.Add(oCBID, oData)
            End If
        End Sub

        ''' <summary>
        ''' The getter recreates an empty dictionary if the field is Nothing, so readers never see
        ''' Nothing; only this class can replace it.
        ''' </summary>
        Public Property ControlboxIDHashtable() As Dictionary(Of ECBIDData, Byte())
            Get
                If Me.dicControlboxIDData Is Nothing Then
                    Me.dicControlboxIDData = New Dictionary(Of ECBIDData, Byte())
                End If
                Return Me.dicControlboxIDData
            End Get
            Private Set(ByVal value As Dictionary(Of ECBIDData, Byte()))
                Me.dicControlboxIDData = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing for an ID that has not been set, which callers must handle.
        ''' </summary>
        Function getControlboxDataOfID(ByVal oCBID As ECBIDData) As Byte()
            If Me.ControlboxIDHashtable.ContainsKey(oCBID) Then
                Return Me.ControlboxIDHashtable.Item(oCBID)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Looks up the catalog controlbox for the connected type and asks it for its info text in
        ''' the session's branding; any failure, such as no matching catalog entry, gives "".
        ''' </summary>
        Function getControlboxInfo() As String
            Try
                Return Me.SessionData.getControlbox(Me.Controlbox.DeviceType, False).getControlboxInfo(Me.SessionData.getBranding(Me.Branding))
            Catch ex As Exception
                Return ""
            End Try

        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            ' MemberwiseClone makes a shallow copy: the clone shares the same controlbox,
            ' bootloader, ID dictionary, fault list and session objects with the original.
            Return Me.MemberwiseClone()
        End Function

        Private ReadOnly Property Serial As Wrapper.Interfaces.IPortWrapper Implements Base.IDevice.Serial
            Get
                ' The controlbox port is preferred whenever a box object exists, even one that is
                ' not yet initialized.
                If Me.Controlbox IsNot Nothing Then
                    Return Me.Controlbox.Serial
                ElseIf Me.Bootloader IsNot Nothing Then
                    Return Me.Bootloader.Serial
                Else
                    Return New DummyPortWrapper()
                End If
            End Get
        End Property

        Function InitSerialInterface() As Base.DataTypes.SCommunicationError Implements Base.IDevice.InitSerialInterface
            ' Delegation order used by all IDevice members here: an initialized controlbox first,
            ' then an initialized bootloader; with neither, an ERR_NOT_INITIALIZED error is
            ' returned and nothing is opened.
            If Me.IsControlboxInitialized Then
                Return Me.Controlbox.InitSerialInterface
            ElseIf Me.IsBootloaderInitialized Then
                Return Me.Bootloader.InitSerialInterface
            Else
                Return New SCommunicationError(ECommunicationError.ERR_NOT_INITIALIZED, "CommHigh\SRC\Controlbox\clsConnectedControlboxInfo.vb", "InitSerialInterface", 1158)
            End If
        End Function

        Function Connect() As Base.DataTypes.SCommunicationError Implements Base.IDevice.Connect
            If Me.IsControlboxInitialized Then
                Return Me.Controlbox.Connect
            ElseIf Me.IsBootloaderInitialized Then
                Return Me.Bootloader.Connect
            Else
                Return New SCommunicationError(ECommunicationError.ERR_NOT_INITIALIZED, "CommHigh\SRC\Controlbox\clsConnectedControlboxInfo.vb", "Connect", 1168)
            End If
        End Function

        Function Disconnect() As Base.DataTypes.SCommunicationError Implements Base.IDevice.Disconnect
            If Me.IsControlboxInitialized Then
                Return Me.Controlbox.Disconnect
            ElseIf Me.IsBootloaderInitialized Then
                Return Me.Bootloader.Disconnect
            Else
                ' Unlike InitSerialInterface and Connect, this case reports
                ' ERR_DEVICE_NOT_INITIALIZED.
                Return New SCommunicationError(ECommunicationError.ERR_DEVICE_NOT_INITIALIZED, "CommHigh\SRC\Controlbox\clsConnectedControlboxInfo.vb", "Disconnect", 1179)
            End If
        End Function

        Function IsAlive() As Boolean Implements Base.IDevice.IsAlive
            If Me.IsControlboxInitialized Then
                ' With neither an initialized controlbox nor an initialized bootloader the device
                ' counts as not alive, without any port access.
                Return Me.Controlbox.IsAlive
            ElseIf Me.IsBootloaderInitialized Then
                Return Me.Bootloader.IsAlive
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Lists full version info of the controlbox, the dongle and the bootloader, each only when
        ''' present; the dashed separator goes only between sections, so a lone section has none and
        ''' an empty result means nothing is initialized or connected.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb = New System.Text.StringBuilder()
            If Me.IsControlboxInitialized Then
                sb.AppendLine(Me.Controlbox?.ControlboxVersionInfo.ToFullString)
            End If

            If Me.IsDongleConnected Then
                If sb.Length > 0 Then
                    sb.AppendLine("------------")
                End If
                sb.AppendLine(Me.ConnectedDongle.ToFullString())
            End If

            If Me.IsBootloaderInitialized Then
                If sb.Length > 0 Then
                    sb.AppendLine("------------")
                End If
                sb.AppendLine(Me.Bootloader?.BootloaderVersionInfo.ToFullString())
            End If
            Return sb.ToString()

        End Function

    End Class
End Namespace
