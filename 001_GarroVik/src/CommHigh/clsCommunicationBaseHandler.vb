#Region "Usings"

Imports GarroVik.Communication
Imports GarroVik.ObjectData
Imports GarroVik.ObjectData.Enums
Imports GarroVik.Tools
Imports GarroVik.Tools.Logging
Imports System.ComponentModel
Imports GarroVik.Communication.Wrapper.DataTypes
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper
Imports GarroVik.Communication.Wrapper.Accessory
Imports GarroVik.Communication.Wrapper.Base
Imports GarroVik.Communication.Wrapper.Base.CB.DataTypes
Imports GarroVik.Communication.Wrapper.IXCP.CB.DataTypes
Imports GarroVik.Communication.Wrapper.LIN
Imports GarroVik.Communication.Wrapper.LIN.DataTypes
Imports GarroVik.EpromImage
Imports GarroVik.Communication.Base.CB
Imports System.IO
Imports GarroVik.Communication.Base.BL.DataTypes
Imports GarroVik.Communication.Wrapper.BL
Imports GarroVik.Communication.Wrapper.BL.DataTypes
Imports System.Runtime.CompilerServices

#End Region

#Region " Namespace "

Namespace CommHigh

#End Region

    ''' <summary>
    ''' This class makes the connection from PC to the Smart Rotary Control.
    ''' This class uses the Communication Class that contains all necessary
    ''' functions for the serial communication.
    ''' This class just provides real functions that can be used by the application-layer and the
    ''' functions that need to be accessed by more programs
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

#Region " Declarations "

        ''' <summary>
        ''' In winmm, the low word of dwVolume is the left-channel volume and the high word the
        ''' right, each from 0 to &amp;HFFFF.
        ''' </summary>
        Private Declare Function waveOutSetVolume Lib "winmm.dll" (ByVal hwo As IntPtr, ByVal dwVolume As UInt32) As Int32

        Friend Const C_STANDARD_COM_PORT As String = "COM1"

        Private Const C_DONGLEDATA_CURRENT_VERSION As Byte = 1
        Private Const C_DONGLEDATASIZE_REV0 As Integer = 145
        Private Const C_DONGLEDATASIZE_REV2 As Integer = 148
        Private Const C_DONGLEDATA_INTERNAL_PRODTYPEPRODVARIANT_SIZE As Integer = 2
        Private Const C_DONGLEDATA_INTERNAL_PRODTYPE_SIZE As Integer = 2
        Private Const C_DONGLEDATA_DEVICETYPE_SIZE As Integer = 2
        Private Const C_DONGLEDATA_INTERNAL_PRODUCTVARIANT_SIZE As Integer = 1
        Private Const C_DONGLEDATA_PADDINGBYTE_SIZE As Integer = 1
        Private Const C_DONGLEDATA_VERSIONNUM_SIZE As Integer = 1
        Private Const C_DONGLEDATA_CONFIGREV_SIZE As Integer = 4
        Private Const C_DONGLEDATA_DISPLAYEDCBNAME_SIZE As Integer = 30
        Private Const C_DONGLEDATA_BRANDING_SIZE As Integer = 2
        Private Const C_DONGLEDATA_CONFIGBUILD_SIZE As Integer = 1
        Private Const C_DONGLEDATA_FILENAME_SIZE As Integer = 50
        Private Const C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE As Integer = 36
        Private Const C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE As Integer = 16
        Private Const C_DONGLEDATA_DONGLEDATA_VALID_SIZE As Integer = 1
        Private Const C_DONGLEDATA_CRC_SIZE As Integer = 2

#End Region

#Region " Properties "

        Public Shared Property SaveImage4Compare As Boolean = False '[11009]
        Public Shared Property SaveImage4CompareSavePath As String = "c:\work\" '[11009]

        Public Shared Property PreferredCOMPort As String = C_STANDARD_COM_PORT

        Public Shared Property PortDetectionMethod As EPortDetectionMethod = EPortDetectionMethod.WMI_PnPEntity      ' [11090] use FTDI port detection method as default

        ''' <summary>
        ''' [9925]
        ''' Gets or sets a value indicating to detect Bluetooth COM ports.
        ''' </summary>
        ''' <value>
        ''' A value indicating to detect Bluetooth COM ports.
        ''' </value>
        ''' <remarks>
        ''' This options is used while detecting COM ports of connected devices.
        ''' </remarks>
        Public Shared Property BTPortDetection As Boolean = False

        ''' <summary>
        ''' [11095]
        ''' Gets or sets a value indicating to detect VSCOM ports.
        ''' </summary>
        ''' <value>
        ''' A value indicating to detect VSCOM ports.
        ''' </value>
        ''' <remarks>
        ''' This options is used while detecting COM ports of connected devices.
        ''' </remarks>
        Public Shared Property VSCOMPortDetection As Boolean = False

        ''' <summary>
        ''' [11086]
        ''' Gets or sets a value indicating legacy device detection is used.
        ''' </summary>
        ''' <value>
        ''' A value indicating legacy device detection is used.
        ''' </value>
        ''' <remarks>
        ''' This options is used while sending an xcp command to the CB bootloader.
        ''' </remarks>
        Public Shared Property LegacyDeviceDetection As Boolean
            Get
                ' This forwards to a Shared member of Communication, so the value is the same for
                ' every handler instance.
                Return Communication.Communication.LegacyDeviceDetection
            End Get
            Set(ByVal value As Boolean)
                Communication.Communication.LegacyDeviceDetection = value
            End Set
        End Property ' [812181], [11086]

        ''' <summary>
        ''' Set to False if not to check for integrity & possible recognition of not all supported devices while [re]connecting CB
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property IsRecognitionOfAllCBAllowed As Boolean = False

        ''' <summary>Set to False if not to use CRC check at the end of image during firmware flashing</summary>
        ''' <remarks></remarks>
        Public Shared Property UseCRCCheck As Boolean = False

        ''' <summary>
        ''' Set to True, as long as only new PVBs are done, it shall not be checked against
        ''' rivalry relations
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property RecognizeRivalryCB As Boolean = False

        ''' <summary>
        ''' True while the program runs as a command-line tool: commit results carry the full sub error code.
        ''' </summary>
        Public Shared Property IsCMDLineMode As Boolean = True

        ''' <summary>
        ''' set to true if wanting to recognize deviating brandings
        ''' (allowed for XML tool i.a.)
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property RecognizeAllBrandings As Boolean = False

        ''' <summary>
        ''' set to True to display debug messageboxes
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property ShowDebugMessagebox As Boolean = False

        ''' <summary>
        ''' [11096]
        ''' Gets or sets a value indicating whether to automatically detect the image device using the fourth level of the address information item.
        ''' </summary>
        ''' <value>
        ''' A value indicating whether to automatically detect the image device using the fourth level of the address information item.
        ''' </value>
        ''' <remarks>
        ''' <para>
        ''' The fourth level of the address information item is determined by memory organizer IDs, too.
        ''' </para>
        ''' <para>
        ''' If this setting is <c>True</c> the fourth level of the address information item will be re-evaluated based on the conversion table to determine
        ''' the fourth layer configured for the firmware/parameter region connected to the memory organizer ID from the address information item header.
        ''' </para>
        ''' <para>
        ''' This only is considered in case the project file is loaded from project browser or XML tool with encryption key used to decrypt the sensitive data.
        ''' </para>
        ''' </remarks>
        Public Shared Property FlashImageDeviceAutoDetect As Boolean = False

#End Region

#Region " Sound "

        Public Shared Property SoundSelectionDownloadSuccess As enSoundSelection = enSoundSelection.LOGICDRIVE
        Public Shared Property SoundVariantDownloadSuccess As enSoundVariant = enSoundVariant.Success1

        Public Shared Property SoundSelectionDownloadFail As enSoundSelection = enSoundSelection.DISABLED
        Public Shared Property SoundVariantDownloadFail As enSoundVariant = enSoundVariant.Error2

#End Region

        Protected Shared ReadOnly padlock0 As Object = New Object

#Region "Constructor/Dispose"

        Public Shared Sub setSoundVolume(ByVal uVolume As UShort)
            setVolumePlaySound(uVolume)
        End Sub

        ''' <summary>
        ''' default constructor for inherited classes
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub New(ByVal oCommunicationHelper As clsCommunicationBaseHelper)
            MyBase.New()
            Me.oCommunicationHelper = oCommunicationHelper
        End Sub

        ''' <summary>
        ''' The object performs tasks defined by owner
        ''' </summary>
        ''' <param name="disposing">Flag for releasing managed code</param>
        ''' <remarks></remarks>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    Try
                        ' Disconnect errors are swallowed so that disposal always completes and
                        ' disposedValue is set. A second Dispose call does nothing, and nothing is
                        ' released when disposing is False.
                        Me.disconnectControlboxAllConnectedControlboxList(True, Nothing)
                    Catch ex As Exception

                    End Try
                End If
                Me.disposedValue = True
            End If
        End Sub

        ''' <summary>
        ''' This code added by Visual Basic to correctly implement the disposable pattern.
        ''' </summary>
        ''' <remarks>
        ''' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        ''' </remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region


        Protected ReadOnly Property CommunicationHelper As clsCommunicationBaseHelper
            Get
                Return oCommunicationHelper
            End Get
        End Property


        ''' <summary>returns actual session data if defined (for at least readability)</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Protected ReadOnly Property SessionData() As ISessionData
            Get
                ' Returns Nothing if the helper, CommHigh or its session data is missing, so
                ' callers must handle Nothing.
                If (CommunicationHelper Is Nothing OrElse CommunicationHelper.CommHigh Is Nothing OrElse CommunicationHelper.CommHigh.SessionData Is Nothing) Then
                    Return Nothing
                Else
                    Return CommunicationHelper.CommHigh.SessionData
                End If
            End Get
        End Property

        ''' <summary>returns actual formula engine</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Protected ReadOnly Property CalcEngine() As clsFormulaEngine
            Get
                Return clsFormulaEngine.GetInstance
            End Get
        End Property

        Protected ReadOnly Property EpromImageHandler As clsEpromImageHandler
            Get
                Return clsEpromImageHandler.GetInstance
            End Get
        End Property

        Protected ReadOnly Property XmlZipFileHandler As SQLDBXMLStore.clsXmlZipFileHandler
            Get
                ' There is no Nothing check here, so this needs SessionData to be present.
                Return Me.SessionData.XMLZipFileHandler
            End Get
        End Property

        ''' <summary>
        ''' storage for object holding communication interface
        ''' </summary>
        ''' <remarks></remarks>
        Private oCommunicationHelper As clsCommunicationBaseHelper = Nothing

        Public Property CBCommunicationObject As Communication.Communication
            Get
                Return CommunicationHelper.CBCommunicationObject
            End Get
            Set(ByVal value As Communication.Communication)
                CommunicationHelper.CBCommunicationObject = value
            End Set
        End Property

        Public ReadOnly Property SwitchingCOMPort As Boolean
            Get
                Return CommunicationHelper.SwitchingCOMPort
            End Get
        End Property

        Public Property ConnectedControlboxInfoList As List(Of clsConnectedControlboxInfo)
            Get
                Return CommunicationHelper.ConnectedControlboxInfoList
            End Get
            Set(ByVal value As List(Of clsConnectedControlboxInfo))
                CommunicationHelper.ConnectedControlboxInfoList = value
            End Set
        End Property

        Public ReadOnly Property FirstConnectedControlboxInfo As clsConnectedControlboxInfo
            Get
                ' Throws when ConnectedControlboxInfoList is empty; there is no guard for that.
                Return ConnectedControlboxInfoList(0)
            End Get
        End Property

        Public Property COMPorts As PortList
            Get
                Return CommunicationHelper.COMPorts
            End Get
            Set(ByVal value As PortList)
                CommunicationHelper.COMPorts = value
            End Set
        End Property

        Public ReadOnly Property IsCOMPortOpen As Boolean
            Get
                Return CommunicationHelper.IsCOMPortOpen
            End Get
        End Property

        Public ReadOnly Property PortType As EPortType
            Get
                Return CommunicationHelper.PortType
            End Get
        End Property

        Public Shared Property SendS0 As Boolean = False

        Private Property UpDownloadDeviceCounteDelegate As Action(Of Integer, Integer)

        ''' <summary>
        ''' Used to hold last commit error XCP CB
        ''' </summary>
        ''' <remarks></remarks>
        Public Property LastCommitError() As ControlBoxXCP.EXCPCommitErrors = 0

        Public Property EpromImage As Byte()
            Get
                Return CommunicationHelper.EpromImage
            End Get
            Set(ByVal value As Byte())
                CommunicationHelper.EpromImage = value
            End Set
        End Property

        Public Property AdaptiveImage As Byte()
            Get
                Return CommunicationHelper.AdaptiveImage
            End Get
            Set(ByVal value As Byte())
                CommunicationHelper.AdaptiveImage = value
            End Set
        End Property

        Public Property FactoryImage As Byte()
            Get
                Return CommunicationHelper.FactoryImage
            End Get
            Set(ByVal value As Byte())
                CommunicationHelper.FactoryImage = value
            End Set
        End Property

        Public Property LCLImage As Byte()
            Get
                Return CommunicationHelper.LCLImage
            End Get
            Set(ByVal value As Byte())
                CommunicationHelper.LCLImage = value
            End Set
        End Property

        Public Property DongleDataImage As Byte()
            Get
                Return CommunicationHelper.DongleDataImage
            End Get
            Set(ByVal value As Byte())
                CommunicationHelper.DongleDataImage = value
            End Set
        End Property

        Public Property LL_ProductionList As List(Of LogicLinkProductionParameter)
            Get
                Return CommunicationHelper.LL_Productionparameter
            End Get
            Set(ByVal value As List(Of LogicLinkProductionParameter))
                CommunicationHelper.LL_Productionparameter = value
            End Set
        End Property

        Public Property LL_SelectedLayer As Communication.Accessory.LOGIClink.EParameterLayers
            Get
                Return CommunicationHelper.LL_SelectedLayer
            End Get
            Set(ByVal value As Communication.Accessory.LOGIClink.EParameterLayers)
                CommunicationHelper.LL_SelectedLayer = value
            End Set
        End Property

        Public Property DontOpenCOMPort As Boolean
            Get
                Return CommunicationHelper.DontOpenCOMPort
            End Get
            Set(ByVal value As Boolean)
                CommunicationHelper.DontOpenCOMPort = value
            End Set
        End Property

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function getCOMPortHandler(Optional ByVal strCOMToSearch As String = "", Optional ByVal bWholePNPDeviceIDPath As Boolean = False) As String
            Dim sResult As String = ""
            ' An empty argument means the port currently selected in COMPort.
            If strCOMToSearch = "" Then
                strCOMToSearch = COMPort
            End If
            Dim arrParts As String()
            Dim lstAvailablePorts As New SortedList(Of String, String)
            Tools.Utilities.clsSysInfo.getAvailableCOMPorts(lstAvailablePorts, True)
            ' The key lookup uses the SortedList default comparer, which is case-sensitive, unlike
            ' the upper-cased match in isCOMPortAvailable. A port not in the list gives an empty
            ' string.
            If lstAvailablePorts?.Count > 0 AndAlso lstAvailablePorts.ContainsKey(strCOMToSearch) Then
                sResult = lstAvailablePorts(strCOMToSearch).ToString()
                ' Without the whole path, only the second backslash-separated segment is returned,
                ' for example "A\B\C" gives "B". A path with no backslash is returned unchanged.
                If Not bWholePNPDeviceIDPath Then
                    arrParts = sResult.Split(New Char() {"\"c})
                    If arrParts.Length >= 2 Then
                        sResult = arrParts(1)
                    End If
                End If
            End If
            Return sResult
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub acquireAvailableCOMPortsWMI()
            ' This always uses WMI with no port filter, unlike acquireAvailableCOMPorts, which
            ' uses PortDetectionMethod and GetPortFilter.
            COMPorts = CommunicationHelper.CBCommunicationObject.DetectCommunicationPorts(EPortDetectionMethod.WMI_PnPEntity)
        End Sub

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub acquireAvailableCOMPorts()
            COMPorts = CommunicationHelper.CBCommunicationObject.DetectCommunicationPorts(PortDetectionMethod, GetPortFilter())
        End Sub

        Private Function GetPortFilter() As SPortFilter
            ' Bluetooth and network virtual COM ports are included only when their shared switches
            ' are on. LOGIClink ports are included only for LD members. SessionData must not be
            ' Nothing here.
            Return New SPortFilter(True) With {
                .COMPorts = True,
                .BluetoothVirtualCOMPorts = BTPortDetection,
                .NetComVirtualCOMPorts = VSCOMPortDetection,
                .USBToSerialConverter = True,
                .LOGIClink = SessionData.IsLDMember,
                .BabyLIN = True,
                .LOGIClinkLIN = True
            }
        End Function

        Public Overridable Function isCOMPortAvailable(ByVal strCOMPort As String) As Boolean
            Dim bResult As Boolean = False
            Try
                For Each sPort As String In COMPorts
                    ' The match ignores case, so "com3" finds "COM3".
                    If strCOMPort.ToUpper() = sPort.ToUpper() Then
                        bResult = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
                bResult = False
            End Try
            Return bResult
        End Function

        Public Function checkIsCOMPortUsed(ByVal strCOMPort As String) As Boolean
            Return CommunicationHelper.checkIsCOMPortUsed(strCOMPort)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub setCOMPortToFirstSystemCOMPort()
            If COMPorts.Count > 0 Then
                ' This takes the first listed port even if another application already uses it.
                ' Assigning COMPort also opens the port unless DontOpenCOMPort is set.
                COMPort = COMPorts(0).PortName
            End If
        End Sub

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function setCOMPortToDesiredCMDLinePort() As Boolean
            Dim bResult As Boolean = False
            ' The command-line port is accepted only if it is listed in COMPorts and not in use.
            ' An empty setting always returns False and leaves COMPort unchanged.
            If COMPortSetViaCMDLine <> "" AndAlso isCOMPortAvailable(COMPortSetViaCMDLine) AndAlso Not checkIsCOMPortUsed(COMPortSetViaCMDLine) Then
                COMPort = COMPortSetViaCMDLine
                bResult = True
            Else
                bResult = False
            End If
            Return bResult
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function setCOMPortToPreferredCOMPort() As Boolean
            Dim bResult As Boolean = False
            ' COMPort is left unchanged when the preferred port is missing or busy.
            If isCOMPortAvailable(PreferredCOMPort) AndAlso Not checkIsCOMPortUsed(PreferredCOMPort) Then
                COMPort = PreferredCOMPort
                bResult = True
            Else
                bResult = False
            End If
            Return bResult
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function setCOMPortToFirstAvailable() As Boolean
            Dim bResult As Boolean = False
            If COMPorts.Count > 0 Then
                ' The first port not in use wins. The result is False when the list is empty or
                ' every port is in use. The assignment below opens the chosen port unless
                ' DontOpenCOMPort is set.
                For Each sPort As String In COMPorts
                    bResult = False
                    If Not checkIsCOMPortUsed(sPort) Then
                        COMPort = sPort
                        bResult = True
                        Exit For
                    End If
                Next
            Else
                bResult = False
            End If
            Return bResult
        End Function

        Public Property COMPortSetViaCMDLine As String
            Get
                Return sCOMPortSetViaCMDLine
            End Get
            Set(ByVal value As String)
                sCOMPortSetViaCMDLine = value
            End Set
        End Property

        Public Property LinModeSwitchSetting As EModeSetting
            Get
                Return oLinModeSwitchSetting
            End Get
            Set(ByVal value As EModeSetting)
                oLinModeSwitchSetting = value
            End Set
        End Property

        Public Property COMPort As String
            Get
                Return CommunicationHelper.COMPort
            End Get
            Set(ByVal value As String)
                ' The setter always closes an open port first, even when the same name is
                ' assigned. SwitchingCOMPort stays True for the whole close/reopen so other code
                ' can tell a deliberate switch from a lost connection.
                CommunicationHelper.SwitchingCOMPort = True
                If IsCOMPortOpen Then
                    closeCOMPort()
                End If
                If CommunicationHelper.COMPort <> value Then
                    CommunicationHelper.COMPort = value
                    If Not DontOpenCOMPort Then
                        openCOMPort(False)
                    End If
                ElseIf Not IsCOMPortOpen AndAlso Not DontOpenCOMPort Then
                    openCOMPort(False)
                End If
                CommunicationHelper.SwitchingCOMPort = False
            End Set
        End Property

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Overridable Function openCOMPort(Optional ByVal bOpenPersistentClosedPort As Boolean = False) As Integer
            ' MethodImpl Synchronized on an instance method locks the same instance monitor as
            ' SyncLock Me. Monitors are reentrant, so nested calls from the same thread, such as
            ' the COMPort setter calling this, do not block.
            SyncLock Me
                If IsCOMPortOpen Then
                    Return 0
                End If
                ' The persistent-close flag is cleared before the DontOpenCOMPort check below, so
                ' this argument overrides it.
                If bOpenPersistentClosedPort Then
                    DontOpenCOMPort = False
                End If
                Dim oCommError As New SCommunicationError(ECommunicationError.NoError)
                Dim iResult As Integer = -1
                If DontOpenCOMPort Then
                    Return -2
                End If
                Try
                    ' The port name is copied into the communication object on every open, so it
                    ' always follows the current COMPort value.
                    CBCommunicationObject.PortName = COMPort
                    ' The LIN mode has to be set before Open(), so the shared LIN port starts in
                    ' the selected mode.
                    If TypeOf CommunicationHelper.CBCommunicationObject?.SerialPort Is ISharedPortWrapperLIN Then
                        DirectCast(CommunicationHelper.CBCommunicationObject.SerialPort, ISharedPortWrapperLIN).ModeSwitchSetting = LinModeSwitchSetting
                    End If
                    oCommError = CBCommunicationObject.Open()
                    If oCommError.IsError Then
                        iResult = -1
                    Else
                        iResult = 0
                    End If
                Catch ex As ObjectDisposedException
                    clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-ObjectDisposedException: " & ex.Message, "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
                    iResult = -1
                Catch ex As UnauthorizedAccessException
                    clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-UnauthorizedAccessException: " & ex.Message, "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
                    iResult = -1
                Catch ex As Exception
                    clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-GeneralException: " & ex.Message, "STOP", "CT-CMD", enLogType.Error, enLogStatus.FAILURE)
                    iResult = -1
                End Try
                ' VB sets Err when an exception is caught, and a stale value may remain from
                ' earlier code. Any non-zero Err counts as failure and is cleared so later checks
                ' don't see it.
                If Err.Number <> 0 Then
                    iResult = -1
                    Err.Clear()
                End If
                If iResult > -1 Then
                    If CBCommunicationObject.SerialPort.PortType = EPortType.FTDI Or CBCommunicationObject.SerialPort.PortType = EPortType.USBToSerialConverter Then
                        checkUSB2LOGICdriveConverterConnected()
                    End If
                    ' This runs outside the Try, so ConnectedControlboxInfoList must hold at least
                    ' one entry here, or indexing it throws.
                    If FirstConnectedControlboxInfo.IsControlboxInitialized Then
                        sendBurst(FirstConnectedControlboxInfo)
                    End If
                Else
                    closeCOMPort()
                End If
                Return iResult
            End SyncLock
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Overridable Sub closeCOMPort()
            Try
                CBCommunicationObject.Close()
            Catch ex As ObjectDisposedException
            Catch ex As UnauthorizedAccessException
            Catch ex As Exception
            End Try
            ' The connected control box info is reset even when Close() throws, so after any close
            ' it no longer describes a previous connection.
            createNewConnectedControlboxInfo()
        End Sub

        Public Function checkIsCOMPortUsedByOtherApplication() As Boolean
            Return checkIsCOMPortUsedByOtherApplication(COMPort)
        End Function

        Public Function checkIsCOMPortUsedByOtherApplication(ByVal strCOMPortToCheck As String) As Boolean
            Dim bResult As Boolean
            ' Our own open port does not count as used by another application. Any other port, or
            ' our port while closed, goes to the general in-use check.
            If COMPort = strCOMPortToCheck And IsCOMPortOpen Then
                bResult = False
            Else
                bResult = checkIsCOMPortUsed(strCOMPortToCheck)
            End If
            Return bResult
        End Function

        Public Function areAllConnectedDevicesSameDeviceTypes() As enCommunicationErrors
            Dim eResult As enCommunicationErrors = enCommunicationErrors.OK
            Dim eDeviceType As EDevice = EDevice.None
            Dim lstControlboxInfo As List(Of clsConnectedControlboxInfo) = ConnectedControlboxInfoList
            ' An empty list or a single entry gives NoError. An entry whose DeviceType is None
            ' resets the comparison, so the entry after it is not compared with earlier ones.
            For Each oControlboxInfo As clsConnectedControlboxInfo In lstControlboxInfo
                If eDeviceType <> EDevice.None AndAlso eDeviceType <> oControlboxInfo.Controlbox.DeviceType Then
                    eResult = enCommunicationErrors.DifferentDeviceTypesConnected
                    Exit For
                End If
                eDeviceType = oControlboxInfo.Controlbox.DeviceType
            Next
            Return eResult
        End Function

        Public Function getComPortOfConnectedControlboxBootloader(ByRef oBootloaderVersion As Version, Optional ByVal sComPort As String = "") As String
            Dim sResult As String
            Dim stBootloaderInfo As StructBootloaderInfo = Nothing
            Try
                sResult = CBCommunicationObject.GetComPortOfConnectedXCPBootloader(stBootloaderInfo, sComPort, EBootloaderClasses.ControlBox)
            Finally
                oBootloaderVersion = stBootloaderInfo.SWVersion
            End Try
            Return sResult
        End Function

        Public Function getComPortOfConnectedControlboxBootloader(ByRef lstBootloaderVersion As List(Of StructBootloaderInfo), Optional ByVal sComPort As String = "") As String
            Return CBCommunicationObject.GetComPortOfConnectedXCPBootloader(lstBootloaderVersion, sComPort, EBootloaderClasses.ControlBox)
        End Function

        Public Function getComPortOfConnectedControlboxXCP(ByRef oFirmwareVersion As Version, Optional ByVal sComPort As String = "") As String
            Dim sResult As String
            Dim stVersionInfo As Communication.Base.CB.DataTypes.StructVersionInfo = Nothing
            Try
                sResult = CBCommunicationObject.GetComPortOfConnectedXCPControlbox(stVersionInfo, sComPort, EDeviceClasses.ControlBox)
            Finally
                oFirmwareVersion = stVersionInfo.FirmwareVersion
            End Try
            Return sResult
        End Function

        Public Function getComPortOfConnectedControlboxXCP(ByRef lstFirmwareVersion As List(Of Communication.Base.CB.DataTypes.StructVersionInfo), Optional ByVal sComPort As String = "") As String
            Return CBCommunicationObject.GetComPortOfConnectedXCPControlbox(lstFirmwareVersion, sComPort, EDeviceClasses.ControlBox)
        End Function

        Public Function openActiveCOMPort() As Boolean
            ' This clears a persistent close before opening. It returns True for both a fresh open
            ' and an already open port, and False for -1 or -2.
            DontOpenCOMPort = False
            Return openCOMPort(False) >= 0
        End Function


#Region "Variables"

        Private sCOMPortSetViaCMDLine As String = ""
        ''' <summary>
        ''' Nothing gives the enum's zero value.
        ''' </summary>
        Private oLinModeSwitchSetting As EModeSetting = Nothing
        Private disposedValue As Boolean

#End Region

    End Class

End Namespace
