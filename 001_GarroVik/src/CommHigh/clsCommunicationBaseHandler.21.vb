Imports Garrovik.Communication
Imports Garrovik.Communication.IBootloader
Imports Garrovik.Communication.IControlBox
Imports Garrovik.EpromImage
Imports Garrovik.ObjectData
Imports Garrovik.ObjectData.ObjectDataEnums
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.SRG
Imports Garrovik.Tools
Imports Garrovik.GUICommunication
Imports Garrovik.Tools.Utilities
Imports Garrovik.Communication.Helper
Imports System.ComponentModel
Imports System.Threading.Thread
Imports Garrovik.Communication.ConnectedControlbox
Imports Garrovik.Tools.Logging
Imports Garrovik.GUICommunication.clsGUICommunicationEvents
Imports Garrovik.FlashTool
Imports Garrovik.FlashTool.clsFlashToolEventsHandler.enFinishedFlashAction

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler

    ''' <summary>
    ''' tells the auto downloader whether he shall save images for passed inj tests
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property SaveImage4Compare As Boolean = False

    ''' <summary>
    ''' tells the auto downloader where to store images for compare once for passed inj tests
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property SaveImage4CompareSavePath As String = "c:\work\"


    ''' <summary>
    ''' Preferred COM Port of the GUI
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property PreferredCOMPort As String = clsCommunicationBaseHandler.C_STANDARD_COM_PORT

    ''' <summary>
    ''' COM port detection method
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property PortDetectionMethod As enPortDetectionMethod = enPortDetectionMethod.WMI_SerialPort

    ''' <summary>
    ''' Tells whether recognition of any CB is allowed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property IsRecognitionOfAllCBAllowed As Boolean = False

    ''' <summary>
    ''' Tells whether CRC checks should be performed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property UseCRCCheck As Boolean = False

    ''' <summary>
    ''' Tells whether recognition of any CB is allowed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property RecognizeRivalryCB As Boolean = False

    ''' <summary>
    ''' Tells whether GUI should recognize all brandings
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property RecognizeAllBrandings As Boolean = False

    ''' <summary>
    ''' Tells whether GUI & CT should show messageboxes which ends with a retry/abort; only use for platform debugging
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property ShowDebugMessagebox As Boolean = False

    ''' <summary>
    ''' Tells whether the flash image is checked if it suits to download device
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property FlashImageDeviceAutoDetect As Boolean = False

    Public Shared Property SoundSelectionDownloadSuccess As enSoundSelection = enSoundSelection.LOGICDRIVE
    Public Shared Property SoundVariantDownloadSuccess As enSoundVariant = enSoundVariant.Success1
    Public Shared Property SoundSelectionDownloadFail As enSoundSelection = enSoundSelection.DISABLED
    Public Shared Property SoundVariantDownloadFail As enSoundVariant = enSoundVariant.Error2

    Public Shared Property IsCMDLineMode As Boolean = True

    Public Shared Property AppLicensedProductMode As enLDProducts = enLDProducts.NO_PRODUCT_SELECTED
    Public Shared Property AppControllerStartMode As enStartMode = enStartMode.None

    Protected Shared ReadOnly padlock0 As New Object()

    Private _CommunicationHelper As clsCommunicationBaseHelper = Nothing

    ''' <summary>
    ''' Nearly all instance properties below only forward to this helper. Handlers built on the same
    ''' helper therefore share port, port list, image buffers and control box list.
    ''' </summary>
    Protected Property CommunicationHelper As clsCommunicationBaseHelper
        Get
            Return _CommunicationHelper
        End Get
        Set(oVal As clsCommunicationBaseHelper)
            _CommunicationHelper = oVal
        End Set
    End Property

    ''' <summary>
    ''' The helper may be Nothing here. Then only SessionData guards against it, and the forwarding
    ''' members throw NullReferenceException.
    ''' </summary>
    Protected Sub New(ByVal oCommunicationHelper As clsCommunicationBaseHelper)
        CommunicationHelper = oCommunicationHelper
    End Sub


    ''' <summary>
    ''' Returns Nothing when the helper, its CommHigh or its SessionData is missing, so callers must
    ''' test the result.
    ''' </summary>
    Protected ReadOnly Property SessionData As ISessionData
        Get
            If CommunicationHelper IsNot Nothing AndAlso
               CommunicationHelper.CommHigh IsNot Nothing AndAlso
               CommunicationHelper.CommHigh.SessionData IsNot Nothing Then
                Return CommunicationHelper.CommHigh.SessionData
            Else
                Return Nothing
            End If
        End Get
    End Property

    Protected ReadOnly Property CalcEngine As clsFormulaEngine
        Get
            Return clsFormulaEngine.getInstance
        End Get
    End Property

    Protected ReadOnly Property EpromImageHandler As clsEpromImageHandler
        Get
            Return clsEpromImageHandler.getInstance()
        End Get
    End Property

    ''' <summary>
    ''' Needs a session: SessionData is dereferenced without a check, so this throws when
    ''' SessionData is Nothing.
    ''' </summary>
    Protected ReadOnly Property XmlZipFileHandler As clsXmlZipFileHandler
        Get
            Return SessionData.XMLZipFileHandler
        End Get
    End Property

    Public Shared Property SendS0 As Boolean = False

    ''' <summary>
    ''' Communication object handle
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CBCommunicationObject As Garrovik.Communication.Communication
        Get
            Return CommunicationHelper.CBCommunicationObject
        End Get
        Set(oVal As Garrovik.Communication.Communication)
            CommunicationHelper.CBCommunicationObject = oVal
        End Set
    End Property

    ''' <summary>
    ''' Used to show whether a port switch happens in actual time
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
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


    ''' <summary>
    ''' Indexes the list directly. An empty list raises ArgumentOutOfRangeException, and openCOMPort
    ''' reads this after every successful open.
    ''' </summary>
    Public ReadOnly Property FirstConnectedControlboxInfo As clsConnectedControlboxInfo
        Get
            Return ConnectedControlboxInfoList(0)
        End Get
    End Property

    ''' <summary>
    ''' Property to provide the COM port list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property COMPorts As String()
        Get
            Return CommunicationHelper.COMPorts
        End Get
        Set(oVal As String())
            CommunicationHelper.COMPorts = oVal
        End Set
    End Property

    ''' <summary>
    ''' Test routine to check for open COM port
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsCOMPortOpen As Boolean
        Get
            Return CommunicationHelper.IsCOMPortOpen
        End Get
    End Property

    Public Property IsUSB2LogicDriveConverterConnected As Boolean
        Get
            Return CommunicationHelper.IsUSB2LogicDriveConverterConnected
        End Get
        Set(ByVal value As Boolean)
            CommunicationHelper.IsUSB2LogicDriveConverterConnected = value
        End Set
    End Property

    Public ReadOnly Property IsLOGIClinkAdapterConnected As Boolean
        Get
            Return CommunicationHelper.IsLOGIClinkAdapterConnected
        End Get
    End Property

    Public Property EpromImage As Byte()
        Get
            Return CommunicationHelper.EpromImage
        End Get
        Set(oVal As Byte())
            CommunicationHelper.EpromImage = oVal
        End Set
    End Property

    Public Property AdaptiveImage As Byte()
        Get
            Return CommunicationHelper.AdaptiveImage
        End Get
        Set(oVal As Byte())
            CommunicationHelper.AdaptiveImage = oVal
        End Set
    End Property

    Public Property FactoryImage As Byte()
        Get
            Return CommunicationHelper.FactoryImage
        End Get
        Set(oVal As Byte())
            CommunicationHelper.FactoryImage = oVal
        End Set
    End Property

    Public Property LCLImage As Byte()
        Get
            Return CommunicationHelper.LCLImage
        End Get
        Set(oVal As Byte())
            CommunicationHelper.LCLImage = oVal
        End Set
    End Property

    Public Property DongleDataImage As Byte()
        Get
            Return CommunicationHelper.DongleDataImage
        End Get
        Set(oVal As Byte())
            CommunicationHelper.DongleDataImage = oVal
        End Set
    End Property

    ''' <summary>
    ''' Tells the routine to open the already set COM port in any case
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DontOpenCOMPort As Boolean
        Get
            Return CommunicationHelper.DontOpenCOMPort
        End Get
        Set(ByVal value As Boolean)
            CommunicationHelper.DontOpenCOMPort = value
        End Set
    End Property

    ''' <summary>
    ''' Provides the COM port to the controlbox attached
    ''' </summary>
    ''' <param name="strCOMToSearch"></param>
    ''' <param name="bWholePNPDeviceIDPath">defines whether the whole PNPDeviceIDPath or only the FTDI connected path shall be given back; by default only FTDI connected path shall be returned</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function getCOMPortHandler(Optional ByVal strCOMToSearch As String = "",
                                      Optional ByVal bWholePNPDeviceIDPath As Boolean = False) As String

        ' Returns "" when the port is not in the acquired map or no map was acquired yet. With
        ' SerialPort_PortNames detection the map stays empty, so every lookup gives "".
        Dim sPNPDeviceIDPath As String = ""
        Dim sPNPDeviceIDPathItems() As String

        ' An empty search string means the currently selected port.
        If strCOMToSearch = "" Then
            strCOMToSearch = COMPort
        End If

        Dim oArquiredSystemPorts As SortedList(Of String, String) = CommunicationHelper.ArquiredSystemPortsHandler

        If oArquiredSystemPorts IsNot Nothing AndAlso oArquiredSystemPorts.Count > 0 Then
            If oArquiredSystemPorts.ContainsKey(strCOMToSearch) Then
                sPNPDeviceIDPath = oArquiredSystemPorts(strCOMToSearch).ToString
                If bWholePNPDeviceIDPath = False Then
                    sPNPDeviceIDPathItems = sPNPDeviceIDPath.Split("\"c)
                    ' Example: a stored path "A\B\C" gives "B". A path with no backslash is
                    ' returned whole.
                    If sPNPDeviceIDPathItems.Length >= 2 Then
                        sPNPDeviceIDPath = sPNPDeviceIDPathItems(1)
                    End If
                End If
            End If
        End If

        Return sPNPDeviceIDPath

    End Function


    ''' <summary>
    ''' Checks the system for available COM ports
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub acquireAvailableCOMPortsWMI()
        ' Replaces both the port array and the port-to-path map in one call, so entries from an
        ' earlier scan do not survive.
        Dim oArquiredSystemPorts As New SortedList(Of String, String)
        COMPorts = clsSysInfo.getAvailableCOMPorts(oArquiredSystemPorts, True)
        CommunicationHelper.ArquiredSystemPortsHandler = oArquiredSystemPorts
        Dim iDummy As Integer = COMPorts.Length
    End Sub

    ''' <summary>
    ''' Checks the system for available COM ports
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub acquireAvailableCOMPorts()
        Dim oArquiredSystemPorts As New SortedList(Of String, String)
        Dim COMPortsWMI() As String = New String() {}

        ' Only the two WMI methods fill oArquiredSystemPorts. GetPortNames yields names only, and
        ' unknown methods fall back to the PnPEntity scan.
        Select Case PortDetectionMethod
            Case enPortDetectionMethod.WMI_PnPEntity
                COMPortsWMI = Garrovik.Communication.Communication.GetAvailableCOMPorts(oArquiredSystemPorts, True)

            Case enPortDetectionMethod.WMI_SerialPort
                COMPortsWMI = Garrovik.Communication.Communication.GetAvailableCOMPortsSerialPortMethod(oArquiredSystemPorts)

            Case enPortDetectionMethod.SerialPort_PortNames
                COMPortsWMI = IO.Ports.SerialPort.GetPortNames

            Case Else
                COMPortsWMI = Garrovik.Communication.Communication.GetAvailableCOMPorts(oArquiredSystemPorts, True)

        End Select

        Try
            ' Natural order puts "COM2" before "COM10", so setCOMPortToFirstSystemCOMPort and
            ' setCOMPortToFirstAvailable pick the lowest number. If sorting throws, e.g. on a
            ' Nothing array, the unsorted result is kept.
            COMPorts = COMPortsWMI

            'Sort in natural way 
            Array.Sort(COMPorts, New NaturalComparer())

        Catch ex As Exception
            COMPorts = COMPortsWMI

        End Try

        ' Stored after the array so getCOMPortHandler resolves the ports just listed. The map is
        ' replaced wholesale, never merged.
        CommunicationHelper.ArquiredSystemPortsHandler = oArquiredSystemPorts
        Dim iDummy As Integer = COMPorts.Length
    End Sub

    ''' <summary>
    ''' Checks whether the COM port given as parameter is available
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function isCOMPortAvailable(ByVal strCOMPort As String) As Boolean
        ' Compares without regard to case, so "com3" matches "COM3". A Nothing argument or port
        ' list is caught and reported as not available.
        Dim bRetVal As Boolean = False

        Try
            For Each strCOMP As String In COMPorts
                If strCOMPort.ToUpper = strCOMP.ToUpper Then
                    bRetVal = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            bRetVal = False
        End Try

        Return bRetVal
    End Function

    Public Function checkIsCOMPortUsed(ByVal strCOMPort As String) As Boolean
        Return CommunicationHelper.checkIsCOMPortUsed(strCOMPort)
    End Function

    Public Function checkIsCOMPortUsedByOtherApplication() As Boolean
        Return checkIsCOMPortUsedByOtherApplication(COMPort)
    End Function

    ''' <summary>
    ''' sets the com port to the first com port found in the system
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Sub setCOMPortToFirstSystemCOMPort()
        ' Does not check whether the port is in use. Assigning COMPort closes and, unless
        ' DontOpenCOMPort is set, reopens the port.
        If COMPorts.Length > 0 Then
            COMPort = COMPorts(0)
        End If
    End Sub

    ''' <summary>
    ''' sets the com port to the desired com port given by command line
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function setCOMPortToDesiredCMDLinePort() As Boolean
        Dim bRetVal As Boolean = False
        ' An empty command-line port returns False and leaves COMPort unchanged.
        If Not COMPortSetViaCMDLine = "" Then
            'If COMPortSetViaCMDLine is in COMPorts and not used
            If isCOMPortAvailable(COMPortSetViaCMDLine) AndAlso Not checkIsCOMPortUsed(COMPortSetViaCMDLine) Then
                COMPort = COMPortSetViaCMDLine
                bRetVal = True
            Else
                'COMPortSetViaCMDLine is not in COMPorts
                bRetVal = False
            End If
        End If
        Return bRetVal
    End Function

    ''' <summary>
    ''' sets the com port to the ap preferred one (used in Commhigh)
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function setCOMPortToPreferredCOMPort() As Boolean
        Dim bRetVal As Boolean = False
        ' Both conditions must hold; otherwise COMPort is left as it was and nothing is closed or
        ' reopened.
        If isCOMPortAvailable(PreferredCOMPort) AndAlso Not checkIsCOMPortUsed(PreferredCOMPort) Then
            COMPort = PreferredCOMPort
            bRetVal = True
        Else
            bRetVal = False
        End If
        Return bRetVal
    End Function

    ''' <summary>
    ''' sets the com port to the first available one if there is any
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function setCOMPortToFirstAvailable() As Boolean
        Dim bRetVal As Boolean = False
        ' Takes the first port in sorted order that checkIsCOMPortUsed reports free. If every port
        ' is used, returns False and COMPort keeps its value.
        If COMPorts.Length > 0 Then
            For Each sActualCOMPort As String In COMPorts
                bRetVal = False
                If Not checkIsCOMPortUsed(sActualCOMPort) Then
                    COMPort = sActualCOMPort
                    bRetVal = True
                    Exit For
                End If
            Next
        Else
            bRetVal = False
        End If
        Return bRetVal
    End Function

    Public Property COMPortSetViaCMDLine As String
        Get
            Return sCOMPortSetViaCMDLine
        End Get
        Set(ByVal value As String)
            ' Any value starting with "USB-LL", in any case, is stored as the full name "USB-LL
            ' (LOGIClink)". This lets "usb-ll" match that entry in COMPorts. A Nothing value
            ' throws NullReferenceException.
            If value.ToUpper.StartsWith("USB-LL".ToUpper) Then
                sCOMPortSetViaCMDLine = "USB-LL (LOGIClink)"
            Else
                sCOMPortSetViaCMDLine = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Controls the COM port
    ''' </summary>
    ''' <remarks></remarks>
    Public Property COMPort As String
        Get
            Return CommunicationHelper.COMPort
        End Get
        Set(value As String)
            ' Set before closing so readers of SwitchingCOMPort see the switch while the port is
            ' closed and reopened.
            CommunicationHelper.SwitchingCOMPort = True
            ' An open port is always closed first, even when the value is unchanged. Closing also
            ' rebuilds the connected control box list.
            If IsCOMPortOpen Then
                closeCOMPort()
            End If
            If Not CommunicationHelper.COMPort = value Then
                CommunicationHelper.COMPort = value
                If Not DontOpenCOMPort Then
                    openCOMPort()
                End If
            Else
                ' Assigning the current value therefore still closes and reopens the port, unless
                ' DontOpenCOMPort suppresses the reopen.
                If Not IsCOMPortOpen AndAlso Not DontOpenCOMPort Then
                    openCOMPort()
                End If
            End If
            CommunicationHelper.SwitchingCOMPort = False
        End Set
    End Property

    ''' <summary>
    ''' Initialises the COM port
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Overridable Function openCOMPort(Optional ByVal bOpenPersistentClosedPort As Boolean = False) As Integer
        ' The Synchronized attribute already locks on this instance. This SyncLock takes the same
        ' monitor again, so other Synchronized methods of this object wait while the port opens.
        ' Return codes: 0 already open, -2 opening suppressed by DontOpenCOMPort, -1 failure,
        ' otherwise the value from Open.
        SyncLock Me
            If IsCOMPortOpen Then
                Return 0 'Port is ALREADY open
            End If

            ' Clears the suppression flag for good, not only for this call, so later COMPort
            ' assignments reopen the port too.
            If bOpenPersistentClosedPort Then
                DontOpenCOMPort = False
            End If

            Dim iRetVal As Integer = -1
            If DontOpenCOMPort Then
                Return -2
            End If

            Try
                iRetVal = CBCommunicationObject.Open(COMPort)

            Catch ex1 As System.ObjectDisposedException
                clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-ObjectDisposedException: " & ex1.Message, "STOP", "CT-CMD", enLogType.Error, enLogStatus.Error)
                'Not open
                iRetVal = -1
            Catch ex2 As System.UnauthorizedAccessException
                clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-UnauthorizedAccessException: " & ex2.Message, "STOP", "CT-CMD", enLogType.Error, enLogStatus.Error)
                'Not open
                iRetVal = -1
            Catch ex As Exception
                clsFastDebugLogger.doFastLoggingDebugMode("openCOMPort-GeneralException: " & ex.Message, "STOP", "CT-CMD", enLogType.Error, enLogStatus.Error)
                'Not open
                iRetVal = -1
            End Try

            ' Also catches failures reported through the VB Err object instead of an exception,
            ' and clears it so the state does not leak into later calls.
            If Err.Number <> 0 Then
                'Not open
                iRetVal = -1
                Err.Clear()
            End If

            ' The converter check runs only after a successful open. sendBurst needs
            ' FirstConnectedControlboxInfo, which throws when the list is empty.
            If iRetVal > -1 Then
                'Check if a USB2LogicDriveConverter in attached
                IsUSB2LogicDriveConverterConnected = checkUSB2LogicDriveConverterConnected()
                'Do initial burst
                If FirstConnectedControlboxInfo.IsInitialized Then
                    sendBurst()
                End If
            Else
                ' Closing on failure resets the converter flag and rebuilds the control box list,
                ' so no stale box survives a failed open.
                closeCOMPort()
            End If
            Return iRetVal

        End SyncLock
    End Function

    ''' <summary>
    ''' Closes the COM port
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Overridable Sub closeCOMPort()
        ' Cleared first so the flag is reset even if Close fails. Every exception from Close is
        ' swallowed, and the control box list is rebuilt in all cases.
        IsUSB2LogicDriveConverterConnected = False

        Try
            CBCommunicationObject.Close()

        Catch ex As System.ObjectDisposedException
        Catch ex As UnauthorizedAccessException
        Catch ex As Exception
        End Try

        createNewConnectedControlboxInfo()
    End Sub

    ''' <summary>
    ''' returns the result (True is already used by other application) from checkIsCOMPortUsed()
    ''' </summary>
    ''' <returns>returns the result (True is already used by other application) from checkIsCOMPortUsed()</returns>
    ''' <remarks></remarks>
    Public Function checkIsCOMPortUsedByOtherApplication(ByVal strCOMPortToCheck As String) As Boolean
        ' A port this instance holds open counts as not used by another application. Unlike
        ' isCOMPortAvailable, this name comparison is case-sensitive. And evaluates both operands.
        If COMPort = strCOMPortToCheck And IsCOMPortOpen = True Then
            Return False
        Else
            Return checkIsCOMPortUsed(strCOMPortToCheck)
        End If
    End Function

    ''' <summary>
    ''' Checks the connected devices if they are all the same type
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function areAllConnectedDevicesSameDeviceTypes() As enCommunicationErrors
        ' Each entry is compared only with the entry before it. The first entry and an entry
        ' following a NoDevice entry are not compared. An empty list gives NO_ERROR.
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NO_ERROR
        Dim eRecognizedDevice As Garrovik.Communication.Communication.EnumDevice = Garrovik.Communication.Communication.EnumDevice.NoDevice

        For Each oActualCB As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            If Not eRecognizedDevice = Garrovik.Communication.Communication.EnumDevice.NoDevice Then
                If Not eRecognizedDevice = oActualCB.DeviceType Then
                    eRetVal = enCommunicationErrors.BUS_COLLISION_ERROR
                    Exit For
                End If
            End If
            eRecognizedDevice = oActualCB.DeviceType
        Next

        Return eRetVal

    End Function

    ''' <summary>
    ''' Checks if a Bootloader is connected and gives back:
    ''' The COM port
    ''' The 1 (fetched) BootloaderInfo 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getComPortOfConnectedControlboxBootloader(ByRef oBootloaderVersion As Version,
                                                              Optional ByVal sComPort As String = "") As String

        ' The Finally writes oBootloaderVersion even when the lookup throws, leaving whatever
        ' lstBootloaderVersion holds at that point.
        Dim lstBootloaderVersion As New StructBootloaderInfo

        Try
            Return CBCommunicationObject.GetComPortOfConnectedXCPBootloader(lstBootloaderVersion, sComPort, Garrovik.Communication.Communication.EnumBootloaderClass.XCPBootloader)
        Finally
            oBootloaderVersion = lstBootloaderVersion.SWVersion
        End Try

    End Function

    Public Function getComPortOfConnectedControlboxBootloader(ByRef lstBootloaderVersion As List(Of StructBootloaderInfo),
                                                              Optional ByVal sComPort As String = "") As String

        Return CBCommunicationObject.GetComPortOfConnectedXCPBootloader(lstBootloaderVersion, sComPort, Garrovik.Communication.Communication.EnumBootloaderClass.XCPBootloader)

    End Function

    ''' <summary>
    ''' Checks if a XCP Controlbox (NOT in Bootloader) is connected and expects:
    ''' The COM port to check 
    ''' The 1 (fetched) VersionInfo
    ''' </summary>
    ''' <param name="sComPort"></param>
    ''' <param name="oFirmwareVersion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getComPortOfConnectedControlboxXCP(ByRef oFirmwareVersion As Version,
                                                       Optional ByVal sComPort As String = "") As String

        ' As above, oFirmwareVersion is assigned in the Finally even if the lookup throws.
        Dim lstFirmwareVersion As New StructVersionInfo

        Try
            Return CBCommunicationObject.GetComPortOfConnectedXCPControlbox(lstFirmwareVersion, sComPort, Garrovik.Communication.Communication.EnumDeviceClass.XCPControlbox)
        Finally
            oFirmwareVersion = lstFirmwareVersion.FirmwareVersion
        End Try

    End Function

    Public Function getComPortOfConnectedControlboxXCP(ByRef lstFirmwareVersion As List(Of StructVersionInfo),
                                                       Optional ByVal sComPort As String = "") As String

        Return CBCommunicationObject.GetComPortOfConnectedXCPControlbox(lstFirmwareVersion, sComPort, Garrovik.Communication.Communication.EnumDeviceClass.XCPControlbox)

    End Function

    ''' <summary>
    ''' Clears the suppression flag before opening. True for an already open port (0) as well as for
    ''' a fresh open.
    ''' </summary>
    Public Function openActiveCOMPort() As Boolean
        DontOpenCOMPort = False
        Return openCOMPort(False) >= 0
    End Function


    ''' <summary>
    ''' Initializes the controlbox, expects first the fast scan flag, then possibly if limited detection wanted, the recognized device enumclass to check for
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Details about recognitions modes / methods for XCP based controlboxes:
    ''' 1.) Next Controlbox (NOT in Bootloader) is connected
    '''     1.1 with specified COM Port
    '''         Method: To check
    '''     1.2 without specified COM port
    '''         Method: To check through all available COM ports
    '''         1.2.1 prefer to look on RS232
    '''         1.2.2 then look at USB-LL (LOGIClink)
    ''' 2.) Next Bootloader / Controlbox is connected       - Method: Getting recognized EnumDevice of the connected Communication-Class / Object
    ''' 3.) FastScan be it bulkscan / by XCP property (SPECIFIC) or via INF/uninstall in registry (GENERIC)
    ''' </remarks>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Protected Function initControlbox(ByVal bFastMode As Boolean,
                                      ByVal oLimitedDetectedDeviceEnumClass As Garrovik.Communication.Communication.EnumDeviceClass,
                                      Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean

        Dim bRetVal As Boolean = True
        Dim eRecognizedDevice As Garrovik.Communication.Communication.EnumDevice = Garrovik.Communication.Communication.EnumDevice.NoDevice

        ' Reset up front so a caller never sees a collision flag left from an earlier call.
        bBusCollisionDetected = False

        'Check if USB2LogicDriveConverter is connected, then start to initialize only on Virtual USB interface,
        'otherwise automatically handle "normal" Controlboxes

        Select Case oLimitedDetectedDeviceEnumClass
            ' InternalControlbox is resolved to a concrete class by adapter priority:
            ' USB2LogicDrive converter, then LOGIClink adapter, then a hardware control box. Other
            ' classes are passed through unchanged.
            Case Garrovik.Communication.Communication.EnumDeviceClass.InternalControlbox
                If IsUSB2LogicDriveConverterConnected Then
                    eRecognizedDevice = CBCommunicationObject.GetConnectedDevice(Garrovik.Communication.Communication.EnumDeviceClass.VirtualUSBControlbox, bFastMode, bBusCollisionDetected)
                Else
                    If IsLOGIClinkAdapterConnected Then
                        eRecognizedDevice = CBCommunicationObject.GetConnectedDevice(Garrovik.Communication.Communication.EnumDeviceClass.LOGIClink, bFastMode, bBusCollisionDetected)
                    Else
                        eRecognizedDevice = CBCommunicationObject.GetConnectedDevice(Garrovik.Communication.Communication.EnumDeviceClass.HardwareControlbox, bFastMode, bBusCollisionDetected)
                    End If
                End If

            Case Else
                eRecognizedDevice = CBCommunicationObject.GetConnectedDevice(oLimitedDetectedDeviceEnumClass, bFastMode, bBusCollisionDetected)

        End Select

        'Check and show which device is attached
        Select Case eRecognizedDevice
            ' The listed device types, None and NoDevice end with False. LDT8020, LCLink and any
            ' unlisted device keep True.
            Case Garrovik.Communication.Communication.EnumDevice.LC2000C
                bRetVal = False
            Case Garrovik.Communication.Communication.EnumDevice.LDT8000
                bRetVal = False
            Case Garrovik.Communication.Communication.EnumDevice.LDT8010
                bRetVal = False
            Case Garrovik.Communication.Communication.EnumDevice.LDT8100
                bRetVal = False
            Case Garrovik.Communication.Communication.EnumDevice.None
                bRetVal = False
            Case Garrovik.Communication.Communication.EnumDevice.NoDevice
                bRetVal = False

            Case Garrovik.Communication.Communication.EnumDevice.LDT8020

            Case Garrovik.Communication.Communication.EnumDevice.LCLink

        End Select

        ' The list is reset before the new one is built at the end, so connection steps below
        ' start from fresh control box info.
        createNewConnectedControlboxInfo()

        Dim bIsRecognized As Boolean = bRetVal
        Dim lstConnectedControlboxInfo As New List(Of clsConnectedControlboxInfo)

        For Each oCB In CBCommunicationObject.ControlBoxes

            Dim oConnectedControlboxInfo As New clsConnectedControlboxInfo(oCB, SessionData)

            ' Boxes are connected and their name and branding read only when the device check
            ' passed. Every box is still added to the list either way.
            If bRetVal Then
                ' And does not short-circuit, so connectControlbox runs for every box even after
                ' an earlier one failed. Any failure makes the result False.
                bIsRecognized = bIsRecognized And connectControlbox(oConnectedControlboxInfo) = enCommunicationErrors.NO_ERROR
                readAndSetDisplayedControlboxNameToConnectedCBInfo(oConnectedControlboxInfo)
                readAndSetBranding(oConnectedControlboxInfo)
            End If

            ' Contains uses Equals, so a second entry equal to one already added is skipped.
            If Not lstConnectedControlboxInfo.Contains(oConnectedControlboxInfo) Then
                lstConnectedControlboxInfo.Add(oConnectedControlboxInfo)
            End If

        Next

        ' Replaced in one assignment, so readers never see a half-filled list through this
        ' property.
        ConnectedControlboxInfoList = lstConnectedControlboxInfo

        ' With no boxes reported, the result is just the outcome of the device check above.
        Return bIsRecognized

    End Function

End Class
End Namespace
