' Drives XCP devices reached over CAN through a USB-to-CAN adapter on a serial port. Each CAN
' message travels as a frame made of the start byte 0x42, a two-byte CAN address, a length byte,
' the data and a checksum. InitSerialInterface sets the adapter up once per port and records that
' in ActivePortMode. TransferData, ReadRawXCPPacket and the broadcast send/receive helpers move
' single frames, while helpers such as XCPUserCommand and XCPConnect carry the parameter, commit
' and connect commands. ControlboxVersionInfo holds the slave's send and receive addresses and the
' user-command protocol version, which choose the frame addresses and the newer or older command
' forms. Commits and connection checks change the timeouts and retry counts only for one call and
' then restore them.
Option Explicit On

Namespace GarroVik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class UnknownXCPOnCANControlbox
    Inherits ControlBoxXCP
    Implements IMultiDeviceControlbox
#Region "Class comments and attributes"
#End Region

#Region "Definitions"
    '-----------------------------------------------------------------------------
    Private Const TIMEOUT_READ As Integer = 100  ' in ms
    Private Const TIMEOUT_WRITE As Integer = 100  ' in ms
    ''' <summary>
    ''' IsAlive falls back to this read timeout and to TRANSFER_RETRIES_CONNECTION_CHECK when it
    ''' gets negative arguments; 2 data retries mean up to three connect attempts of about 100 ms
    ''' each.
    ''' </summary>
    Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100  ' in ms
    ''' <summary>
    ''' The constructor copies these into base-class properties. SingleParameterCommitInternal swaps
    ''' ParameterCommitTimeout in as ReadTimeout for just the one commit request.
    ''' </summary>
    Private Const TIMEOUT_BEGIN_PARAMETER_DOWNLOAD As Integer = 200  ' in ms
    Private Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000  ' in ms
    Private Const TIMEOUT_ENTER_BOOTLOADER As Integer = 500 ' in ms
    '-----------------------------------------------------------------------------
    Private Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 2
    '-----------------------------------------------------------------------------
    Private Const RECEIVE_THREAD_SLEEP_TIME_STATIC As Integer = 5  ' in ms
    '-----------------------------------------------------------------------------
    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 10000 '[ms]
    '-----------------------------------------------------------------------------
    Private CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE As Byte() = {&HCF, &H2}
    Private CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER As Byte() = {&HCF, &HFC}
    '-----------------------------------------------------------------------------
    Protected CMD_PARAMETER_XSAVE() As Byte = {&H0, &HD2}
    ''' <summary>
    ''' SingleParameterCommitInternal appends one of these four-byte sub-commands after
    ''' CMD_PARAMETER_XSAVE: the application one for PARAMETER_GLOBAL, the factory one for
    ''' PARAMETER_FACTORY_OR_PRODUCTION and the adaptive one for PARAMETER_ADAPTIVE. These fields
    ''' are neither ReadOnly nor Shared, so that method uses whatever array the field refers to at
    ''' the time.
    ''' </summary>
    Protected CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER() As Byte = {&H0, &H0, &H0, &HB}
    Protected CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER() As Byte = {&H0, &H0, &H0, &H3} 'obsolete in ASAM standard
    Protected CMD_XSAVE_SUBCMD_FACTORY_PARAMETER() As Byte = {&H0, &H0, &H0, &HA}
    Protected CMD_XSAVE_SUBCMD_APPLICATION_AND_FACTORY_PARAMETER() As Byte = {&H0, &H0, &H0, &H1}
    '-----------------------------------------------------------------------------
#End Region

#Region "Internal/Product-specific attributes"
    ''' <summary>
    ''' Tag handed with every message by the ShowVerboseDebugMessage and ShowTraceMessage wrappers
    ''' below, so the log shows which box class wrote it.
    ''' </summary>
    Private Shared C_DEBUG_NAME As String = "UNKNOWNXCPONCAN"

    ''' <summary>
    ''' The public constructors pass this device enum and device class to the base constructor, so
    ''' an instance built without a more specific type reports UnknownXCPOnCAN in the
    ''' XCPOnCANDevices class.
    ''' </summary>
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.UnknownXCPOnCAN
    Friend Shared C_DEVICECLASS_TYPE As Communication.EnumDeviceClass = Communication.EnumDeviceClass.XCPOnCANDevices

    'Destination Address (11 bit) CAN ID for a Dev
    Private Shared GET_SLAVE_ID() As Byte = {&HF2, &HFF, &H58, &H43, &H50, &H0}
    ''' <summary>
    ''' The two queries that Search4SlavesInternal broadcasts one after the other. They differ only
    ''' in their last byte, and each has its own expected answer pattern, so a slave is accepted
    ''' only if it answers both with the same addresses.
    ''' </summary>
    Private Shared GET_SLAVE_ID_INVERSED() As Byte = {&HF2, &HFF, &H58, &H43, &H50, &H1}

    'Default broadcast address
    Private Shared BROADCAST_ADDRESS() As Byte = {&H3, &HE0}

    'KEY DLL-File
    Private Shared SEED_PATTERN() As Byte = {&H0, &H0, &H0, &H0}
#End Region


#Region "Internal/Product-spezific Methods"
#Region "Debug helper Methods"
    ''' <summary>
    ''' Thin wrappers that put C_DEBUG_NAME in front of the shared Communication logging routines.
    ''' In this class -1 goes with failures and exceptions, 0 with frame mismatches and timeouts,
    ''' and 2 with the raw-packet length trace.
    ''' </summary>
    Private Shared Overloads Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
    End Sub
    Private Shared Overloads Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
    End Sub
    Private Shared Overloads Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
    End Sub
    Private Shared Overloads Sub ShowTraceMessage(ByVal s As String)
        Call Communication.ShowTraceMessage(C_DEBUG_NAME, s)
    End Sub
    Private Shared Overloads Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
        Call Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
    End Sub
    Private Shared Overloads Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
        Call Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
    End Sub
#End Region

    ''' <summary>
    ''' Common path for all other constructors. It binds the port wrapper, stores the timeouts and
    ''' builds the product tables. It neither opens nor configures the port; that is left to
    ''' InitSerialInterface.
    ''' </summary>
    Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal oCBType As Communication.EnumDevice, ByVal sCBName As String)
        MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)

        'Assign the COM-object
        Serial = oSerialInterfaceInstance

        ' Set timeouts
        ReadTimeout = TIMEOUT_READ
        WriteTimeout = TIMEOUT_WRITE

        ParameterCommitTimeout = TIMEOUT_PARAMETER_COMMIT
        BeginParameterDownloadTimeout = TIMEOUT_BEGIN_PARAMETER_DOWNLOAD
        EnterBootloaderTimeout = TIMEOUT_ENTER_BOOTLOADER
        ConnectionCheckTimeout = TIMEOUT_CONNECTION_CHECK

        ' Runs in every construction path, so the supported-product tables exist even when no
        ' device is ever reached.
        InitSupportedProducts()
    End Sub
    ''' <summary>
    ''' TransferData needs two-byte send and receive addresses in ControlboxVersionInfo. The
    ''' address-taking overloads below set them; this one does not.
    ''' </summary>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
        Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, "Unknown")
    End Sub
    ''' <summary>
    ''' aSlaveAddress must hold at least four bytes. Bytes 0–1 become the send address written into
    ''' each request frame, and bytes 2–3 the receive address an answer must carry. Entries that
    ''' Search4Slaves adds to its list have exactly this layout, e.g. {&amp;H0, &amp;H10, &amp;H0,
    ''' &amp;H20} sends to 0x010 and accepts answers from 0x020.
    ''' </summary>
    Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAddress() As Byte, ByVal oCBType As Communication.EnumDevice, ByVal sCBName As String)
        Me.New(oSerialInterfaceInstance, oCBType, sCBName)

        ' The version structure is built completely and then assigned in one go. A structure
        ' returned by a property is a copy, so setting fields on ControlboxVersionInfo directly
        ' would not change the stored value.
        Dim sVI As New IControlBox.StructVersionInfo(True)
        sVI.SendAddress = New Byte() {aSlaveAddress(0), aSlaveAddress(1)}
        sVI.ReceiveAddress = New Byte() {aSlaveAddress(2), aSlaveAddress(3)}
        Me.ControlboxVersionInfo = sVI
    End Sub
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal aSlaveAddress() As Byte)
        Me.New(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, "Unknown")
    End Sub

    ''' <summary>
    ''' GetSupportedProducts assigns new dictionaries to both ByRef arguments, so the empty ones
    ''' created here are just placeholders; the properties receive the dictionaries built inside
    ''' that call.
    ''' </summary>
    Private Sub InitSupportedProducts()
        ' Starts the initialization of all the special-product-related information
        'a) get the supported CB-Info
        Dim dicCBNamesToEnum As New Dictionary(Of String, Communication.EnumDevice)
        Dim dicDevicesToVariants As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
        Me.SupportedCBType2ProdInfo = GetSupportedProducts(dicCBNamesToEnum, dicDevicesToVariants)
        Me.SupportedDeviceNameEnums = dicCBNamesToEnum
        Me.SupportedDeviceTypeDeviceVariantDisplayNames = dicDevicesToVariants
    End Sub
    ''' <summary>
    ''' Builds three views of one product list: product type → variant → display entries and display
    ''' identifier → device enum (both through ByRef), and device enum → SProduct as the return
    ''' value. Anything the caller passes in the ByRef arguments is discarded. With the entries
    ''' below, the result maps both LOGICdrive and LOGICdrive_KB to an SProduct with OFFICE platform
    ''' and product line whose variant list is {STANDARD}.
    ''' </summary>
    Public Shared Function GetSupportedProducts(ByRef dicSupportedCBNameEnum As Dictionary(Of String, Communication.EnumDevice), ByRef dicSupportedCBVariantName As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))) As Dictionary(Of Communication.EnumDevice, IControlBox.SProduct)
        Dim dicProdUPD As New Dictionary(Of Communication.EnumDevice, IControlBox.SProduct)
        Dim dicTmp As New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))

        'else the deviceType id and displayname couldn't be linked to a CBType (e.g. LC253.0x0) = tuple (id, name)
        dicSupportedCBVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

        ' LOGICdrive family
        dicTmp = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
        ' Both display fields use the product's identifier constant, so the same string is shown
        ' to the user and used as the key in the name-to-enum map built further down.
        dicTmp.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {New IControlBox.SDeviceDisplay(Communication.EnumDevice.LOGICdrive, LOGICdrive.C_CONTROLBOX_IDENTIFIER, LOGICdrive.C_CONTROLBOX_IDENTIFIER)})
        dicSupportedCBVariantName.Add(enInternalProductType.LOGICDRIVE, dicTmp)

        dicTmp = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))
        dicTmp.Add(enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay) From {New IControlBox.SDeviceDisplay(Communication.EnumDevice.LOGICdrive_KB, LOGICdriveKB.C_CONTROLBOX_IDENTIFIER, LOGICdriveKB.C_CONTROLBOX_IDENTIFIER)})
        dicSupportedCBVariantName.Add(enInternalProductType.LOGICDRIVE_KB, dicTmp)

        'get the enum/CB connection dictionary
        dicProdUPD = New Dictionary(Of Communication.EnumDevice, IControlBox.SProduct)
        ' A device seen for the first time gets an SProduct with an empty variant list. Every
        ' occurrence, first or later, then appends the variant it was listed under, so a device
        ' registered under two variants ends up with both.
        For Each kvpCBUPD In dicSupportedCBVariantName
            For Each kvpVariants In kvpCBUPD.Value
                For Each kvpDevDisplay In kvpVariants.Value
                    If dicProdUPD.ContainsKey(kvpDevDisplay.DeviceType) = False Then
                        ' Every product gets OFFICE as firmware platform and product line, the
                        ' same values SupportedDevices reports.
                        Dim eFWPlatformType As Communication.EnumFWPlatformType = Communication.EnumFWPlatformType.OFFICE
                        Dim eProdLine As Communication.EnumProductLine = Communication.EnumProductLine.OFFICE
                        dicProdUPD.Add(kvpDevDisplay.DeviceType, New IControlBox.SProduct(kvpCBUPD.Key, New List(Of enInternalProductVariant), eFWPlatformType, eProdLine))
                    End If

                    If dicProdUPD.ContainsKey(kvpDevDisplay.DeviceType) Then dicProdUPD(kvpDevDisplay.DeviceType).ProductVariants.Add(kvpVariants.Key)
                Next
            Next
        Next

        'prepare to get the upd-String/enum - cb bindings
        dicSupportedCBNameEnum = New Dictionary(Of String, Communication.EnumDevice)

        'now add the cbNameId/CBEnumId binding
        If dicSupportedCBNameEnum.ContainsKey(LOGICdrive.C_CONTROLBOX_IDENTIFIER) = False Then
            dicSupportedCBNameEnum.Add(LOGICdrive.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LOGICdrive)
        End If
        If dicSupportedCBNameEnum.ContainsKey(LOGICdriveKB.C_CONTROLBOX_IDENTIFIER) = False Then
            dicSupportedCBNameEnum.Add(LOGICdriveKB.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LOGICdrive_KB)
        End If

        ' Remove NotDefined type now.
        If dicSupportedCBVariantName.ContainsKey(enInternalProductType.NotDefined) Then dicSupportedCBVariantName.Remove(enInternalProductType.NotDefined)

        ' Remove UNKOWN type now.
        If dicSupportedCBVariantName.ContainsKey(enInternalProductType.UNKNOWN) Then dicSupportedCBVariantName.Remove(enInternalProductType.UNKNOWN)

        ' Return the dictionary of cb and upd-names with the corresponding enumIDs
        Return dicProdUPD
    End Function
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Built anew on every read, so a caller may change the returned list without affecting later
    ''' reads or other callers.
    ''' </summary>
    Public Shared ReadOnly Property SupportedDevices As List(Of IControlBox.SDeviceClassification)
        Get
            Return New List(Of IControlBox.SDeviceClassification) From {
                    New IControlBox.SDeviceClassification(Communication.EnumDeviceClass.XCPOnCANDevices, enInternalProductType.LOGICDRIVE,
                                                          Communication.EnumDevice.LOGICdrive, Communication.EnumProductLine.OFFICE, Communication.EnumFWPlatformType.OFFICE, True),
                    New IControlBox.SDeviceClassification(Communication.EnumDeviceClass.XCPOnCANDevices, enInternalProductType.LOGICDRIVE_KB,
                                                          Communication.EnumDevice.LOGICdrive_KB, Communication.EnumProductLine.OFFICE, Communication.EnumFWPlatformType.OFFICE, True)
                }
        End Get
    End Property
    ''' <summary>
    ''' The instance and shared forms return the same bootloader class, so it can be queried before
    ''' any box object exists.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedBootloader As Communication.EnumBootloaderClass
        Get
            Return SupportedBootloaderStatic
        End Get
    End Property
    Public Shared ReadOnly Property SupportedBootloaderStatic As Communication.EnumBootloaderClass
        Get
            Return Communication.EnumBootloaderClass.LD_CAN__FM3
        End Get
    End Property
    Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax As Integer
        Get
            Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
        End Get
    End Property

    ''' <summary>
    ''' Polls BytesToRead every 5 ms until at least iBytesToReceive bytes are buffered. Elapsed time
    ''' is computed as Ticks (100 ns units) divided by 10000, which gives milliseconds. Returns that
    ''' elapsed time (0 or more) on success, e.g. 12 when 13 bytes are buffered 12 ms after the
    ''' start. Returns -1 once 100 ms (TIMEOUT_WRITE) have passed. If enough bytes are already
    ''' waiting, the loop body never runs and the result is 0.
    ''' </summary>
    Friend Shared Function WaitForBytesReceivedStatic(ByVal iBytesToReceive As Integer, ByVal oSerial As IPortWrapper) As Int64
        '=======================================================================
        'Summary:
        'Wait for Receiving the bytes on the serial or until transmission timeout occured
        '=======================================================================

        Dim oTimeStart As Int64

        ' Remember Time of Operation Start
        oTimeStart = Now.Ticks

        While (oSerial.BytesToRead < iBytesToReceive)
            ' Inside loop:
            '  - Allowing other applications during sleep
            '  - check received bytes
            '  - and check timeout

            ' Allow other programs to run since this part is not needed for execution
            Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME_STATIC)

            If ((Now.Ticks - oTimeStart) \ 10000) >= TIMEOUT_WRITE Then
                Return -1
            End If
        End While

        Return (Now.Ticks - oTimeStart) \ 10000 ' Transmitted correctly
        '=======================================================================
    End Function

    ''' <summary>
    ''' Uses this instance's current read and write timeouts instead of the shared defaults that
    ''' Search4Slaves passes.
    ''' </summary>
    Public Overrides Function InitSerialInterface() As SCommunicationError
        Return InitSerialInterface(Me.Serial, iTimeoutRead, iTimeoutWrite)
    End Function
    ''' <summary>
    ''' Configures the adapter once per port. If ActivePortMode already says USB2LD_CAN_MCD, it
    ''' returns OK without touching the port. Otherwise it sets 115200 baud with 8 data bits, even
    ''' parity and one stop bit, installs the XCP receive filter, switches to CAN sniffer mode,
    ''' sends a wake-up, and only then records the mode. A failure or exception before that last
    ''' step leaves the mode unrecorded, so the next call repeats the whole setup. Search4Slaves
    ''' uses this by resetting the mode to NONE.
    ''' </summary>
    Private Shared Overloads Function InitSerialInterface(oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = TIMEOUT_READ, Optional ByVal iWriteTimeout As Integer = TIMEOUT_WRITE) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================
        Dim oError As New SCommunicationError(ECommunicationError.OK)

        Try
            ' Check if all settings of active port are correct
            If (oSerialPort.ActivePortMode = IPortWrapper.EPortMode.USB2LD_CAN_MCD) Then
                Return New SCommunicationError(ECommunicationError.OK)
            End If

            ' Store variables for faster access
            With oSerialPort

                ' Discard all characters out and in the buffer
                .DiscardOutBuffer()
                .DiscardInBuffer()

                ' Set Communication settings
                .DtrEnable = False

                'Set actual Communication settings if host should communicate with CamMaster
                .BaudRate = 115200
                .Parity = SerialPortWrapper.EParity.Even
                .DataBits = 8
                .StopBits = SerialPortWrapper.EStopBits.One

                ' Set Read/Write Timeout
                .ReadTimeout = iReadTimeout
                .WriteTimeout = iWriteTimeout

                ' Filter first, then mode. Either failure returns at once with ActivePortMode
                ' unchanged. The wake-up that follows is sent without looking at its result.
                oError = USB2LOGICdrive.SetFilter(oSerialPort, USB2LOGICdrive.EnumUSB2LogicDriveFilter.XCP_RX)
                If (oError.IsError) Then Return oError

                oError = USB2LOGICdrive.SwitchMode(oSerialPort, USB2LOGICdrive.EnumUSB2LogicDriveMode.CAN_SNIFFER)
                If (oError.IsError) Then Return oError

                ' Send SYSTEM_WAKEUP to USB2LOGICdrive
                USB2LOGICdrive.SendSystemWakeUp(oSerialPort, 20000)

                ' if no error occured up to here,
                .ActivePortMode = IPortWrapper.EPortMode.USB2LD_CAN_MCD

            End With


        Catch e As Exception
            ShowVerboseDebugMessage(e, "InitSerialInterface()", -1)
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, e)
        End Try

        Return New SCommunicationError(ECommunicationError.OK)
        '=======================================================================
    End Function

    ''' <summary>
    ''' Reads one frame in two steps. First comes the 4-byte header (start byte, two address bytes,
    ''' length byte), then length + 1 bytes of data and checksum, appended in that order. E.g. a
    ''' length byte of 8 makes the second read 9 bytes, 13 in all. The buffer is handed back in
    ''' Finally, so the caller also gets the partial frame after an exception or timeout. On success
    ''' the reported count is the whole frame length. Start byte, address and checksum are not
    ''' checked here.
    ''' </summary>
    Friend Overrides Function ReadRawXCPPacket(ByRef aPacketToReceiveBuf() As Byte) As SCommunicationError
        '=======================================================================
        'Summary:
        'Calls ReadXcpRawPckt in XCPONCAN to create the RawTransferData with the XCPONCAN Header etc..
        '=======================================================================
        Dim aReceive As New List(Of Byte)
        Dim iBytesReceived As Integer = 0
        Dim bFail As Boolean = False
        Dim iBytesToReceive As Integer = 4

        Try

            Dim iRetryCounter As Integer = 0

            ' A short read leaves iBytesToReceive as it was and loops to read the same count again
            ' without using up a retry. Only waits that time out count against
            ' TransferRetriesRawPacket.
            While ((iBytesToReceive > 0) And Not bFail)
                ' Redim depending on number of data to be received
                Dim aReceiveTmp(iBytesToReceive - 1) As Byte

                ' Wait until enough bytes are in receive buffer
                If (WaitForBytesReceived(iBytesToReceive) >= 0) Then
                    ' read data from device (timeout is done in serial class)
                    iBytesReceived = Serial.Read(aReceiveTmp, 0, iBytesToReceive)

                    If (iBytesReceived = iBytesToReceive) Then

                        ' Only the first complete read can be the header: nothing has been
                        ' collected yet and exactly 4 bytes arrived. Its byte 3 is the data
                        ' length, so the next read asks for data plus checksum.
                        If (aReceive.Count = 0 And iBytesReceived = 4) Then
                            iBytesToReceive = aReceiveTmp(3) + 1
                        Else
                            ShowVerboseDebugMessage("ReadRawXCPPacket(): ToRecieve: " & (iBytesToReceive + 1).ToString & " / Received: " & (iBytesReceived + 1).ToString, 2)
                            iBytesToReceive = 0
                        End If
                        aReceive.AddRange(aReceiveTmp)
                    Else
                        ShowVerboseDebugMessage("ReadRawXCPPacket(): iBytesReceived <> iBytesToReceive: ToRecieve: " & (iBytesToReceive + 1).ToString & " / Received: " & (iBytesReceived + 1).ToString, 0)
                    End If

                    ' Exit loop if receive with no error
                Else
                    ' if timeout: try again several times ...
                    ShowVerboseDebugMessage("ReadRawXCPPacket(): Receive-timeout of " & iTimeoutRead & "ms exceeded.", 0)
                    ' The test comes before the increment, so TransferRetriesRawPacket = 0 fails
                    ' on the first timeout and 2 allows three. The counter is shared by the header
                    ' wait and the body wait.
                    bFail = (iRetryCounter >= TransferRetriesRawPacket)
                    iRetryCounter += 1
                End If

            End While
        Catch e As Exception
            ShowVerboseDebugMessage(e, "ReadRawXCPPacket()", -1)
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, e)
        Finally
            aPacketToReceiveBuf = aReceive.ToArray
        End Try

        If (bFail) Then
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_READ_TIMEOUT)
        End If

        Return New SCommunicationError(ECommunicationError.OK, aPacketToReceiveBuf.Length)

    End Function
    ''' <summary>
    ''' Sends one request and expects at most one answer frame. n data bytes become an n + 5 byte
    ''' request: 0x42, the two send-address bytes, n, the data and a checksum. The answer has the
    ''' same layout with the receive address. Requests may carry 0–8 data bytes and answers 0–13.
    ''' aDataToSend is copied whole behind the header, so it must hold exactly iDataBytesToSend
    ''' bytes; a longer array does not fit and CopyTo throws. aDataToReceive must already have room
    ''' for the answer's data.
    ''' </summary>
    Friend Overrides Function TransferData(ByRef aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer, ByVal intBurstCount As Integer) As SCommunicationError
        'also called by SendBurstCommand and PC.Control.Bootloader.SendData
        '=======================================================================
        'Summary:
        '=======================================================================
        Dim rVal As New SCommunicationError(ECommunicationError.OK)
        Dim aRawData() As Byte
        Dim aRawAnswer() As Byte
        Dim bErrorPacketDetected As Boolean = False
        Dim bDataLengthError As Boolean = False
        Dim bReceiveLengthError As Boolean = False
        Dim bSignError As Boolean = False
        Dim bReceiveAdresssError As Boolean = False
        Dim iSendBytes As Integer
        Dim iReceiveBytes As Integer
        Dim iDataBytesReceived As Integer
        Dim i As Integer



        ' Check length of data to send
        If (iDataBytesToSend < 0) Or (iDataBytesToSend > 8) Then
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_INVALID_DATA_LENGTH)
        End If
        If (iDataBytesToReceive < 0) Or (iDataBytesToReceive > 13) Then
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_INVALID_DATA_LENGTH)
        End If
        ' Check existing Slave address
        If ControlboxVersionInfo.SendAddress Is Nothing OrElse ControlboxVersionInfo.SendAddress.Length < 2 Then
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_SLAVE_ADDRESS_NOT_SET)
        End If
        If ControlboxVersionInfo.ReceiveAddress Is Nothing OrElse ControlboxVersionInfo.ReceiveAddress.Length < 2 Then
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_SLAVE_ADDRESS_NOT_SET)
        End If

        ' Assign number of bytes to send and receive
        If iDataBytesToReceive <= 0 Then
            iReceiveBytes = 0
            aRawAnswer = Nothing
        Else
            ' E.g. 8 requested data bytes give a 13-byte answer buffer: start byte, two address
            ' bytes, length byte, 8 data bytes and the checksum in the last place.
            iReceiveBytes = iDataBytesToReceive + 5   ' SOF Byte + slave address (2 byte) + Recieve Length Byte + Checksum
            ReDim aRawAnswer(iReceiveBytes - 1)
        End If
        iSendBytes = 3 +   ' Header
            iDataBytesToSend +   ' Data
            1 +   ' Checksum
            1   ' SOF Byte 


        ' Prepare transmit telegram with command number byte
        ReDim aRawData(iSendBytes - 1)
        aRawData(0) = &H42   'Start Byte of Packet
        aRawData(1) = ControlboxVersionInfo.SendAddress(0)   ' High Byte adress of destination device 0x0 - 0x7FF
        aRawData(2) = ControlboxVersionInfo.SendAddress(1)   ' Low Byte adress of destination device
        aRawData(3) = CByte(iDataBytesToSend)   ' # Bytes to send 
        aDataToSend.CopyTo(aRawData, 4)


        aRawData(aRawData.Length - 1) = ControlBoxXCP.CalculateCheckSum(aRawData, aRawData.Length)


        ' When RaiseDoEvents is set, pending window messages are handled once before the exchange.
        ' This runs on the caller's thread, so the caller's own event handlers may run in between.
        If RaiseDoEvents Then
            System.Windows.Forms.Application.DoEvents()
        End If

        ' Start transmit/receive process
        For i = 0 To TransferRetriesData   ' Send X times (X=0, Retries=1, Send 2 times)

            Dim oErrorPacket As New ControlBox.SErrorPacket()
            Me.ErrorPacketInfo = New ControlBox.SErrorPacket()

            ' Send and receive message with CRC of received data
            rVal = TransferRawPacket(aRawData, aRawData.Length, aRawAnswer, iReceiveBytes, oErrorPacket)

            ' This is the full frame length. It is compared with iReceiveBytes below and reduced
            ' to the data length only once the answer is accepted. After the loop a transport
            ' error is reported first, then an error packet, wrong frame size, wrong length byte
            ' or checksum, wrong start byte and last a wrong address.
            iDataBytesReceived = rVal.AffectedDataBytesOrElements


            If iReceiveBytes = 0 Then
                Return rVal
            End If

            ' Is the returned packet an error packet?
            If (oErrorPacket.PacketType = ControlBox.EnumPacketType.ERROR_MESSAGE) Then
                If oErrorPacket.ErrorCode <> EnumXCPErrorCodes.ERR_SEQUENCE Then
                    ShowVerboseDebugMessage("TransferData(): Error packet received: " & oErrorPacket.ToString(), -1)
                End If
                bErrorPacketDetected = True
                Me.ErrorPacketInfo = oErrorPacket
                If (TransferRetriesDataOnErrorReturn = False) Then Exit For
            Else
                ' No error packet detected from here => reset boolean variable
                bErrorPacketDetected = False

                ' Because rVal.iDataBytesOrComponentsAffected returns total bytes read no matter how much is asked for
                ' I compare the read bytes with the ones I actually expect
                If (iDataBytesReceived = iReceiveBytes) Then
                    ' If its the expected number of bytes check for correct slave address
                    bDataLengthError = False
                    ' Start byte, address and length byte are each tested separately so that every
                    ' flag describes this answer; the order of the checks after the loop decides
                    ' which one is reported.
                    If aRawAnswer(0) = &H42 Then
                        bSignError = False
                    Else
                        bSignError = True
                        ShowVerboseDebugMessage("TransferData(): The packet isn't signed with 0x42", 0)
                    End If
                    If ((aRawAnswer(1) = ControlboxVersionInfo.ReceiveAddress(0)) And (aRawAnswer(2) = ControlboxVersionInfo.ReceiveAddress(1))) Then
                        bReceiveAdresssError = False
                    Else
                        bReceiveAdresssError = True
                        ShowVerboseDebugMessage("TransferData(): A wrong slave answers", 0)
                    End If
                    ' The length byte must equal iDataBytesToReceive exactly, even though the
                    ' frame size already matched.
                    If aRawAnswer(3) = iDataBytesToReceive Then
                        bReceiveLengthError = False
                    Else
                        bReceiveLengthError = True
                    End If
                Else
                    ' A frame of the wrong size skips all content checks, so only bDataLengthError
                    ' is left set for this pass.
                    bDataLengthError = True
                    bReceiveLengthError = False
                    bSignError = False
                    bReceiveAdresssError = False
                End If
            End If

            ' Check Checksums here (CRCOUT 1) for interconnected char devices, gapless but no one-packet transmission
            ' A checksum mismatch counts as a wrong announced length.
            If (bSignError = False) And (bReceiveLengthError = False) And (bDataLengthError = False) And (bReceiveAdresssError = False) Then
                ' The checksum covers every answer byte except the last. On a match, aRawAnswer(3)
                ' data bytes starting at index 4 go to aDataToReceive, and the count becomes the
                ' data length, e.g. 13 - 5 = 8 for an 8-byte answer. On a mismatch the loop tries
                ' again while retries remain.
                If ControlBoxXCP.CalculateCheckSum(aRawAnswer, aRawAnswer.Length - 1) <> aRawAnswer(aRawAnswer.Length - 1) Then
                    bReceiveLengthError = True
                Else
                    ' If everything worked fine => accept data
                    Array.Copy(aRawAnswer, 4, aDataToReceive, 0, aRawAnswer(3))
                    iDataBytesReceived = iDataBytesReceived - 5 ' cut of header (3 bytes) and checksum + SOF
                    Exit For
                End If
            End If


        Next

        ' COMMUNICATION of data packet finished here
        ' Check the result of the transmission
        If rVal.IsError Then
            ' A serial communication error while transmitting
            Return rVal
        ElseIf bErrorPacketDetected = True Then
            ' ErrorPacket detected 
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_ERROR_PACKET_RETURNED, New SCommunicationError.SErrorSpecifier(Of ControlBox.SErrorPacket)(Me.ErrorPacketInfo))
        ElseIf bDataLengthError = True Then
            ' Wrong number of bytes transmitted
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_DATA_LENGTH_ERROR)
        ElseIf bReceiveLengthError = True Then
            ' Wrong data length announced in the answer
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_RECEIVE_LENGTH_ERROR)
        ElseIf bSignError = True Then
            ' Wrong signing in the packet detected
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_SIGNING_COMMAND)
        ElseIf bReceiveAdresssError = True Then
            ' Wrong device returned a message
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_SLAVE_ADDRESSS_WRONG)
        Else
            ' No error, so everything worked fine
            Return New SCommunicationError(ECommunicationError.OK, iDataBytesReceived)
        End If
        '=======================================================================
    End Function
    ''' <summary>
    ''' Uses the port exactly as it is configured now. Unlike the shared overload it neither
    ''' initialises nor restores the port settings.
    ''' </summary>
    Public Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByRef oResult As IMultiDeviceControlbox.EnumMultiDeviceError) As SCommunicationError Implements IMultiDeviceControlbox.Search4Slaves
        '=======================================================================
        'Summary:
        '=======================================================================

        Return Search4SlavesInternal(lbSlaveList, Serial, oResult)
    End Function
    ''' <summary>
    ''' Saves line settings, timeouts and port mode, runs the search with this class's default
    ''' timeouts, and restores everything in Finally. Finally also runs after the early Return on an
    ''' init error. Resetting the mode to NONE makes the next InitSerialInterface call run its full
    ''' setup instead of returning early.
    ''' </summary>
    Public Shared Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByVal oSerial As IPortWrapper, ByRef oResult As IMultiDeviceControlbox.EnumMultiDeviceError) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================

        ' Store current port settings temporarily to restore them after searching slaves
        Dim bDtrEnableTemp As Boolean = oSerial.DtrEnable
        Dim iBaudRateTemp As Integer = oSerial.BaudRate
        Dim eParityTemp As SerialPortWrapper.EParity = oSerial.Parity
        Dim iDataBitsTemp As Integer = oSerial.DataBits
        Dim eStopBitsTemp As SerialPortWrapper.EStopBits = oSerial.StopBits
        Dim iReadTimeoutTemp As Integer = oSerial.ReadTimeout
        Dim iWriteTimeoutTemp As Integer = oSerial.WriteTimeout
        Dim eActivePortModeTemp As IPortWrapper.EPortMode = oSerial.ActivePortMode

        Try
            ' initialize serialinterface
            Dim oError As SCommunicationError = InitSerialInterface(oSerial, TIMEOUT_READ, TIMEOUT_WRITE)
            If (oError.IsError) Then Return oError

            Return Search4SlavesInternal(lbSlaveList, oSerial, oResult)

        Finally
            oSerial.DtrEnable = bDtrEnableTemp
            oSerial.BaudRate = iBaudRateTemp
            oSerial.Parity = eParityTemp
            oSerial.DataBits = iDataBitsTemp
            oSerial.StopBits = eStopBitsTemp
            oSerial.ReadTimeout = iReadTimeoutTemp
            oSerial.WriteTimeout = iWriteTimeoutTemp
            ' With the old settings back the port is set up for CAN only if it was before.
            If eActivePortModeTemp <> IPortWrapper.EPortMode.USB2LD_CAN_MCD Then oSerial.ActivePortMode = IPortWrapper.EPortMode.NONE

        End Try
    End Function
    ''' <summary>
    ''' Broadcasts the first query and collects 12-byte answers until a receive fails, then does the
    ''' same with the second query. Both lists must have equal length and, once sorted by send
    ''' address, identical entries; send and receive addresses must each be unique. On success every
    ''' address is appended to lbSlaveList (which is not cleared first) and oResult becomes NONE.
    ''' Only differing entries and duplicate addresses set a specific oResult; every other failure
    ''' leaves UNKNOWN.
    ''' </summary>
    Private Shared Function Search4SlavesInternal(ByRef lbSlaveList As List(Of Byte()), ByVal oSerial As IPortWrapper, ByRef oResult As IMultiDeviceControlbox.EnumMultiDeviceError) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================

        Dim oError As New SCommunicationError(ECommunicationError.OK)
        Dim aReceivedData() As Byte
        Dim aAdressList1 As List(Of SSlaveAddress) = New List(Of SSlaveAddress)
        Dim aAdressList2 As List(Of SSlaveAddress) = New List(Of SSlaveAddress)
        Dim sSlaveAddress As SSlaveAddress = Nothing

        'Initialize result to UNKNOWN
        oResult = IMultiDeviceControlbox.EnumMultiDeviceError.UNKNOWN

        Try
            ' Make sure that serial interface is initialized
            If (oSerial.IsOpen) = False Then
                ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Serialport isn't open!", -1)
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_SERIAL_NOT_INITIALIZED)
            End If

            ' Discard all characters out and in the buffer
            oSerial.DiscardInBuffer()
            oSerial.DiscardOutBuffer()
            ' Send the command to search for slaves
            oError = XCPonCanSendOnly(UnknownXCPOnCANControlbox.GET_SLAVE_ID, oSerial)
            If (oError.IsError) Then
                ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Sending failed!", -1)
                Return oError
            End If

        Catch ex As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, ex)
        End Try


        Try
            ' Inside loop:
            '  - Check if answer of slave is correct
            '  - collect all slave addresses
Slave_loop1:
            ' Asking for 12 bytes makes XCPonCanReceiveOnly wait for 13, the start byte included,
            ' and hand back 12: the frame's address in 0–1, the length byte in 2, eight data bytes
            ' in 3–10 and the checksum in 11. Collecting stops at the first receive error, such as
            ' the 100 ms wait running out after the last slave has answered.
            Dim aReceiveBufferTmp(11) As Byte
            oError = XCPonCanReceiveOnly(aReceiveBufferTmp, aReceiveBufferTmp.Length, oSerial)
REVALUATE1:
            If (oError.IsError) Then
                GoTo EXIT_LOOP1
            Else
                aReceivedData = aReceiveBufferTmp
                ' Data bytes 1–3 must match fixed values. A single malformed answer ends the whole
                ' search with WRONG_RESPONSE instead of being skipped.
                If (aReceivedData(4) <> 88) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Wrong response[0x58]!", -1)
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_RESPONSE, New SCommunicationError.SErrorSpecifier(Of Integer)(88))
                End If
                If (aReceivedData(5) <> 67) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Wrong response[0x43]!", -1)
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_RESPONSE, New SCommunicationError.SErrorSpecifier(Of Integer)(67))
                End If
                If (aReceivedData(6) <> 80) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Wrong response[0x50]!", -1)
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_RESPONSE, New SCommunicationError.SErrorSpecifier(Of Integer)(80))
                End If

                ' The entry is {data byte 6, data byte 7, frame address high, frame address low}:
                ' the send address comes from the data and the receive address from the address
                ' the answer arrived with. This is the layout the address constructor expects.
                ' SSlaveAddress is a structure, so Add stores a copy, and a new array is created
                ' for every answer, so entries never share bytes.
                sSlaveAddress.aSlaveAddress = New Byte() {aReceivedData(9), aReceivedData(10), aReceivedData(0), aReceivedData(1)}
                aAdressList1.Add(sSlaveAddress)
                GoTo Slave_loop1
            End If


            ' on error leave the loop
EXIT_LOOP1:
        Catch ex As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, ex)
        End Try

        ' If nobody answers the first query, the result is NO_SLAVE_RESPONDED. An empty second
        ' round further down is reported as a read timeout instead.
        If aAdressList1.Count = 0 Then
            ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: No slave responds!", -1)
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_NO_SLAVE_RESPONDED)
        End If

        Try
            ' Discard all characters out and in the buffer
            oSerial.DiscardInBuffer()
            oSerial.DiscardOutBuffer()

            ' Send the command to search for slaves
            oError = XCPonCanSendOnly(UnknownXCPOnCANControlbox.GET_SLAVE_ID_INVERSED, oSerial)
        Catch ex As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, ex)
        End Try

        ' A send failure for the second query is logged and returned with oResult still UNKNOWN.
        If (oError.IsError) Then
            ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Sending failed!", -1)
            Return oError
        End If

        Try
            ' Inside loop:
            '  - Check if answer of slave is correct
            '  - collect all slave addresses
Slave_loop2:
            Dim aReceiveBufferTmp(11) As Byte
            oError = XCPonCanReceiveOnly(aReceiveBufferTmp, aReceiveBufferTmp.Length, oSerial)
REVALUATE2:
            If (oError.IsError) Then
                GoTo EXIT_LOOP2
            Else
                aReceivedData = aReceiveBufferTmp
                ' Each expected byte here complements the one checked in the first round: 88 +
                ' 167, 67 + 188 and 80 + 175 each make 255.
                If (aReceivedData(4) <> 167) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Wrong response[0xA7]!", -1)
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_RESPONSE, New SCommunicationError.SErrorSpecifier(Of Integer)(167))
                End If
                If (aReceivedData(5) <> 188) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Wrong response[0xBC]!", -1)
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_RESPONSE, New SCommunicationError.SErrorSpecifier(Of Integer)(188))
                End If
                If (aReceivedData(6) <> 175) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: Wrong response[0xAF]!", -1)
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_RESPONSE, New SCommunicationError.SErrorSpecifier(Of Integer)(175))
                End If


                ' Addresses are taken from the same positions as in the first round, so a
                ' consistent slave produces identical entries in both lists.
                sSlaveAddress.aSlaveAddress = New Byte() {aReceivedData(9), aReceivedData(10), aReceivedData(0), aReceivedData(1)}
                aAdressList2.Add(sSlaveAddress)
                GoTo Slave_loop2
            End If

            ' on error leave the loop
EXIT_LOOP2:
            If aAdressList2.Count = 0 Then
                ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: No slave responds!", -1)
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_READ_TIMEOUT)
            End If

        Catch ex As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, ex)
        End Try

        ' Differing counts leave oResult at UNKNOWN, unlike differing entries further down.
        If (aAdressList1.Count <> aAdressList2.Count) Then
            ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: The slave lists are of different length!", -1)
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_DIFFERENT_LIST_SIZE)
        End If

        ' Sorting compares send addresses only (see SSlaveAddress.Compare), so afterwards entries
        ' are matched pairwise by position and two entries with the same send address sit next to
        ' each other.
        aAdressList1.Sort()
        aAdressList2.Sort()

        ' E.g. lists {A, B} and {A, B} pass. Lists {A, B} and {A, C} stop with
        ' DIFFERENT_NUMBER_OF_SLAVES_DETECTED even though both hold two entries.
        For iCnt As Integer = 0 To aAdressList1.Count - 1
            If (aAdressList1.Item(iCnt).aSlaveAddress.Length <> 4 Or aAdressList2.Item(iCnt).aSlaveAddress.Length <> 4) Then
                ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: The slave receive address is missed!", -1)
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_SLAVE_ADDRESSS_MISSED)
            ElseIf (aAdressList1.Item(iCnt).aSlaveAddress(0) <> aAdressList2.Item(iCnt).aSlaveAddress(0) _
                    Or aAdressList1.Item(iCnt).aSlaveAddress(1) <> aAdressList2.Item(iCnt).aSlaveAddress(1) _
                    Or aAdressList1.Item(iCnt).aSlaveAddress(2) <> aAdressList2.Item(iCnt).aSlaveAddress(2) _
                    Or aAdressList1.Item(iCnt).aSlaveAddress(3) <> aAdressList2.Item(iCnt).aSlaveAddress(3)) Then
                ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: The slave lists are different!", -1)
                oResult = IMultiDeviceControlbox.EnumMultiDeviceError.DIFFERENT_NUMBER_OF_SLAVES_DETECTED
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_DIFFERENT_LIST_SIZE)
            ElseIf (iCnt = 0) Then
                ' The first entry only seeds sSlaveAddress, which from then on holds the previous
                ' entry for the neighbour comparison of send addresses.
                sSlaveAddress = aAdressList1.Item(0)
            Else
                ' After sorting, entries with the same send address sit next to each other, so
                ' comparing each entry with the previous one finds every duplicate send address.
                ' Receive addresses are compared with every earlier entry.
                If (sSlaveAddress.aSlaveAddress(0) = aAdressList1.Item(iCnt).aSlaveAddress(0) And sSlaveAddress.aSlaveAddress(1) = aAdressList1.Item(iCnt).aSlaveAddress(1)) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: In the Slave list 2 Slaves has the same send address!", -1)
                    oResult = IMultiDeviceControlbox.EnumMultiDeviceError.DUPLICATE_TX_ADDRESS_ERROR
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_SEND_ADDRESS)
                ElseIf aAdressList1.GetRange(0, iCnt).Exists(Function(x) x.aSlaveAddress(2) = aAdressList1.Item(iCnt).aSlaveAddress(2) And x.aSlaveAddress(3) = aAdressList1.Item(iCnt).aSlaveAddress(3)) Then
                    ShowVerboseDebugMessage("Search4SlavesInternal(): Error occurred: In the Slave list 2 Slaves has the same receive address!", -1)
                    oResult = IMultiDeviceControlbox.EnumMultiDeviceError.DUPLICATE_RX_ADDRESS_ERROR
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_WRONG_RECEIVE_ADDRESS)
                Else
                    sSlaveAddress = aAdressList1.Item(iCnt)
                End If
            End If
        Next

        ' Only the first list is copied; at this point it holds the same addresses as the second.
        For iCnt As Integer = 0 To aAdressList1.Count - 1
            lbSlaveList.Add(aAdressList1.Item(iCnt).aSlaveAddress)
        Next

        oResult = IMultiDeviceControlbox.EnumMultiDeviceError.NONE
        Return New SCommunicationError(ECommunicationError.OK, lbSlaveList.Count)
    End Function
    ''' <summary>
    ''' Frames a payload for the broadcast address: 0x42, the two broadcast bytes, the payload
    ''' length, the payload and a checksum over everything before it. The 6-byte slave queries
    ''' become 11-byte frames. The length is stored in one byte before the Try, so a payload of 256
    ''' bytes or more throws to the caller. Success reports aSend.Length - 4, the payload length
    ''' plus one (7 for the queries). Nothing is read here; answers are collected with
    ''' XCPonCanReceiveOnly.
    ''' </summary>
    Friend Shared Function XCPonCanSendOnly(ByVal aToSend() As Byte, ByVal oSerial As IPortWrapper) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================
        Dim aSend() As Byte = New Byte() {&H42, UnknownXCPOnCANControlbox.BROADCAST_ADDRESS(0), UnknownXCPOnCANControlbox.BROADCAST_ADDRESS(1), aToSend.Length}


        Try

            ' The upper bound 3 + n + 1 gives n + 5 bytes, e.g. 11 for a 6-byte payload. Preserve
            ' keeps the four header bytes already set.
            ReDim Preserve aSend(3 + aToSend.Length + 1 + 1 - 1)
            aToSend.CopyTo(aSend, 4)
            aSend(aSend.Length - 1) = CalculateCheckSum(aSend, aSend.Length - 1)

            'Write Command on serial
            oSerial.Write(aSend, 0, aSend.Length)

        Catch e As Exception
            ShowVerboseDebugMessage(e, "XCPonCanSendOnly()", -1)
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, e)
        End Try

        Return New SCommunicationError(ECommunicationError.OK, aSend.Length - 4)
        '=======================================================================
    End Function
    ''' <summary>
    ''' Reads one frame of known size. iLength counts the bytes after the start byte, so iLength + 1
    ''' bytes are awaited for up to about 100 ms and then read. The checksum over all but the last
    ''' byte is tested before the start byte. aReceive is replaced, not filled, so the size of the
    ''' array the caller passes does not matter. Success reports the count without the start byte,
    ''' e.g. 12 for a 13-byte frame.
    ''' </summary>
    Friend Shared Function XCPonCanReceiveOnly(ByRef aReceive() As Byte, ByVal iLength As Integer, ByVal oSerial As IPortWrapper) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================
        Dim iReceptionLen As Integer = 0

        Try

            iLength += 1
            ReDim aReceive(iLength - 1)

            ' Wait until enough bytes are in receive buffer
            If (WaitForBytesReceivedStatic(iLength, oSerial) < 0) Then
                ShowVerboseDebugMessage("XCPonCanReceiveOnly(): Error occurred: Timeout!", -1)
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_READ_TIMEOUT)
            End If

            If (oSerial.BytesToRead >= iLength) Then
                ' read data from device (timeout is done in serial class)
                iReceptionLen = oSerial.Read(aReceive, 0, iLength)
                If (iReceptionLen <> iLength) Then
                    ShowVerboseDebugMessage("XCPonCanReceiveOnly(): Error occurred: Wrong length of the message received!", -1)
                    Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_DATA_LENGTH_ERROR)
                End If
            Else
                ShowVerboseDebugMessage("XCPonCanReceiveOnly(): Error occurred: Wrong length of the message is buffered!", -1)
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_DATA_LENGTH_ERROR)
            End If


            'CheckSum
            If aReceive(aReceive.Length - 1) <> CalculateCheckSum(aReceive, aReceive.Length - 1) Then
                ShowVerboseDebugMessage("XCPonCanReceiveOnly(): Error occurred: Checksum fail!", -1)
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_CHECKSUM_ERROR)
            End If
        Catch e As Exception
            ShowVerboseDebugMessage(e, "XCPonCanReceiveOnly()", -1)
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, e)
        End Try

        ' Array.Copy copies correctly when source and target overlap, so the frame shifts left by
        ' one inside the same array. The length byte then sits at index 2, which is why the trim
        ' reads aReceive(2); a length of 8 leaves 3 + 8 + 1 = 12 bytes. These lines run outside
        ' the Try, so exceptions here reach the caller.
        If aReceive(0) = &H42 Then
            Array.Copy(aReceive, 1, aReceive, 0, 3 + aReceive(3) + 1)
            ReDim Preserve aReceive(3 + aReceive(2) + 1 - 1)
        Else
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_SIGNING_COMMAND)
        End If

        Return New SCommunicationError(ECommunicationError.OK, iReceptionLen - 1)
        '=======================================================================
    End Function
    ''' <summary>
    ''' Sends the S0 reset after a successful commit only when bAvoidS0 is False and the type is
    ''' exactly PARAMETER_GLOBAL or PARAMETER_FACTORY_OR_PRODUCTION. A combined flag value or
    ''' PARAMETER_ADAPTIVE gets OK without a reset. oCommitError is never written.
    ''' </summary>
    Protected Overrides Function ParameterCommitSuccessPostHook(ByVal EParameterType As IControlBox.EnumParameterType, ByVal bAvoidS0 As Boolean, ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
        Dim oError As New SCommunicationError(ECommunicationError.OK)

        If (bAvoidS0 = False) AndAlso (EParameterType = IControlBox.EnumParameterType.PARAMETER_GLOBAL Or EParameterType = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) Then
            oError = SendS0ResetCommand()
        Else
            Return New SCommunicationError(ECommunicationError.OK)
        End If

        If (oError.IsError) Then Return oError

        Return oError
    End Function
    ''' <summary>
    ''' Shortcut for reading a global parameter through the typed overload.
    ''' </summary>
    Public Overloads Function Read(ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================
        Return Read(IControlBox.EnumParameterType.PARAMETER_GLOBAL, iParameterID, aReadData, iBytesToRead, bFirstRead)
    End Function
    ''' <summary>
    ''' Builds the request as CMD_USER_COMMAND_READ_SINGLE_PARAMETER followed by two ID bytes; the
    ''' upper bound Length + 1 gives exactly those two extra bytes. aReadData is resized to
    ''' iBytesToRead and passed to XCPUserCommand for the answer. The unlock is sent only when
    ''' bFirstRead is set, so a series of reads unlocks once at its start.
    ''' </summary>
    Public Overrides Overloads Function Read(ByVal oParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As SCommunicationError
        '=======================================================================
        'Summary:
        'aReadData is the returning data field
        '=======================================================================
        Dim oError As New SCommunicationError(ECommunicationError.OK)

        ReDim aReadData(iBytesToRead - 1)

        Dim aSendData(CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length + 1) As Byte

        Array.Copy(UnknownXCPOnCANControlbox.CMD_USER_COMMAND_READ_SINGLE_PARAMETER, aSendData, UnknownXCPOnCANControlbox.CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length)

        ' BitConverter.GetBytes uses the machine byte order, little-endian on usual platforms, and
        ' Reverse makes it big-endian, so bytes 2–3 are the low word, high byte first. ID 0x1234
        ' gives 00 00 12 34, and 12 34 is sent. IDs above 0xFFFF lose their upper bits.
        Dim aIDBytes() As Byte = BitConverter.GetBytes(iParameterID)
        Array.Reverse(aIDBytes)
        Array.Copy(aIDBytes, 2, aSendData, UnknownXCPOnCANControlbox.CMD_USER_COMMAND_READ_SINGLE_PARAMETER.Length, 2)

        If (bFirstRead) Then
            oError = UnlockProtectedRessource(EnumRESOURCES.DAQ_Programming_ZeroPage_IO)
        End If

        If (oError.IsError) Then Return oError

        oError = XCPUserCommand(aSendData, aReadData, iBytesToRead)

        If (oError.IsError) Then Return oError

        Return New SCommunicationError(ECommunicationError.OK)
        '=======================================================================
    End Function
    Public Overloads Function Write(ByVal iParameterID As Integer, ByVal aWriteData() As Byte, ByVal bFirstWrite As Boolean) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================
        Return Write(IControlBox.EnumParameterType.PARAMETER_GLOBAL, iParameterID, aWriteData, bFirstWrite)
    End Function
    ''' <summary>
    ''' The request is the write command, two ID bytes ordered as in Read, then aWriteData
    ''' unchanged. E.g. a 4-byte value gives command length + 6 bytes. The unlock is sent only when
    ''' bFirstWrite is set.
    ''' </summary>
    Public Overrides Overloads Function Write(ByVal oParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByVal aWriteData() As Byte, ByVal bFirstWrite As Boolean) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================
        Dim oError As New SCommunicationError(ECommunicationError.OK)

        'CMD byte + Address byte0 + Address byte1 + Data
        Dim aSendData(CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length + 2 + aWriteData.Length - 1) As Byte

        Array.Copy(UnknownXCPOnCANControlbox.CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER, aSendData, UnknownXCPOnCANControlbox.CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length)

        Dim aIDBytes() As Byte = BitConverter.GetBytes(iParameterID)
        Array.Reverse(aIDBytes)
        Array.Copy(aIDBytes, 2, aSendData, UnknownXCPOnCANControlbox.CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length, 2)
        Array.Copy(aWriteData, 0, aSendData, UnknownXCPOnCANControlbox.CMD_USER_COMMAND_WRITE_SINGLE_PARAMETER.Length + 2, aWriteData.Length)

        If (bFirstWrite) Then
            oError = UnlockProtectedRessource(EnumRESOURCES.DAQ_Programming_ZeroPage_IO)
        End If

        If (oError.IsError) Then Return oError

        oError = XCPUserCommand(aSendData)

        If (oError.IsError) Then Return oError

        Return New SCommunicationError(ECommunicationError.OK)
        '=======================================================================
    End Function

    ''' <summary>
    ''' Same commit, for callers that do not need the commit error detail.
    ''' </summary>
    Public Overrides Function SingleParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================        
        Dim oCommitError As EnumXCPCommitError = Nothing
        Return Me.SingleParameterCommit(EParameterType, oCommitError)
    End Function
    ''' <summary>
    ''' Treats EParameterType as flags and commits each type that is fully set, in the fixed order
    ''' global, factory, adaptive, stopping at the first failure. E.g. GLOBAL Or ADAPTIVE sends two
    ''' commit requests. A value with none of the three fully set returns UNKNOWN_OPCODE without
    ''' sending anything. oCommitError is not set on this path.
    ''' </summary>
    Public Overrides Function SingleParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType, ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
        Dim oError As New SCommunicationError(ECommunicationError.OK)

        'As long Unknown has SingleParamterParatemrization = NATIVE, we do one command for all commit types
        ' GLOBAL
        If ((EParameterType And IControlBox.EnumParameterType.PARAMETER_GLOBAL) = IControlBox.EnumParameterType.PARAMETER_GLOBAL) Then
            oError = SingleParameterCommitInternal(IControlBox.EnumParameterType.PARAMETER_GLOBAL)
            If (oError.IsError) Then Return oError
        End If
        'Factory
        If ((EParameterType And IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) Then
            oError = SingleParameterCommitInternal(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION)
            If (oError.IsError) Then Return oError
        End If
        'ADAPTIVE
        If ((EParameterType And IControlBox.EnumParameterType.PARAMETER_ADAPTIVE) = IControlBox.EnumParameterType.PARAMETER_ADAPTIVE) Then
            oError = SingleParameterCommitInternal(IControlBox.EnumParameterType.PARAMETER_ADAPTIVE)
            If (oError.IsError) Then Return oError
        End If

        If Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_GLOBAL) = IControlBox.EnumParameterType.PARAMETER_GLOBAL) And Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) And Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_ADAPTIVE) = IControlBox.EnumParameterType.PARAMETER_ADAPTIVE) Then
            Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_UNKNOWN_OPCODE)
        ElseIf (oError.IsError = True) Then
            Return oError
        Else
            Return New SCommunicationError(ECommunicationError.OK)
        End If
    End Function

    ''' <summary>
    ''' Sends one commit request: CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER, then the two
    ''' CMD_PARAMETER_XSAVE bytes, then the four-byte sub-command. It unlocks, then for this one
    ''' call raises ReadTimeout to ParameterCommitTimeout and zeroes every retry setting so the
    ''' request gets a single attempt. The old values are restored before the result is reported.
    ''' Only exactly one of the three types is accepted; combined flags return
    ''' UNKNOWN_PARAMETER_TYPE.
    ''' </summary>
    Protected Overridable Function SingleParameterCommitInternal(ByVal EParameterType As IControlBox.EnumParameterType) As SCommunicationError
        Dim iTimeoutOld As Integer
        Dim iRetryOld As Integer
        Dim iDataRetryOld As Integer
        Dim bDataRetryOnErrorOld As Boolean

        Dim aSubCommand(3) As Byte
        Select Case EParameterType
            Case IControlBox.EnumParameterType.PARAMETER_GLOBAL
                aSubCommand = CMD_XSAVE_SUBCMD_APPLICATION_PARAMETER
                Exit Select
            Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
                aSubCommand = CMD_XSAVE_SUBCMD_FACTORY_PARAMETER
                Exit Select
            Case IControlBox.EnumParameterType.PARAMETER_ADAPTIVE
                aSubCommand = CMD_XSAVE_SUBCMD_ADATIVE_PARAMETER
                Exit Select
            Case Else
                Return New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_UNKNOWN_PARAMETER_TYPE)
        End Select
        Dim aDataToSend(CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length + CMD_PARAMETER_XSAVE.Length + aSubCommand.Length - 1) As Byte
        Array.Copy(CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER, aDataToSend, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length)
        Array.Copy(CMD_PARAMETER_XSAVE, 0, aDataToSend, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length, 2)
        Array.Copy(aSubCommand, 0, aDataToSend, CMD_USER_COMMAND_COMMIT_SINGLE_PARAMETER.Length + 2, aSubCommand.Length)

        Dim oError As SCommunicationError = UnlockProtectedRessource(EnumRESOURCES.DAQ_Programming_ZeroPage_IO)
        If (oError.IsError) Then Return oError

        ' Saving happens after the unlock, so the unlock itself runs with the normal timeout and
        ' retries.
        iTimeoutOld = ReadTimeout
        iRetryOld = TransferRetriesRawPacket
        iDataRetryOld = TransferRetriesData
        bDataRetryOnErrorOld = TransferRetriesDataOnErrorReturn

        Try
            ReadTimeout = ParameterCommitTimeout
        Catch ex As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, ex)
        End Try

        TransferRetriesRawPacket = 0 ' Must be zero such that no retry is performed
        TransferRetriesData = 0
        TransferRetriesDataOnErrorReturn = False

        oError = XCPUserCommand(aDataToSend)

        ' Restoring comes before the error check, so a failed commit does not leave the longer
        ' timeout or the zeroed retries in place.
        Try
            ReadTimeout = iTimeoutOld
        Catch ex As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_EXCEPTION, ex)
        End Try

        TransferRetriesRawPacket = iRetryOld
        TransferRetriesData = iDataRetryOld
        TransferRetriesDataOnErrorReturn = bDataRetryOnErrorOld

        If (oError.IsError) Then Return oError
        Return New SCommunicationError(ECommunicationError.OK)
    End Function
    ''' <summary>
    ''' Programming access is unlocked with the seed pattern of UnknownXCPControlbox and the
    ''' STANDARDXCP seed type; every other resource uses this class's pattern with the LOGICDRIVE
    ''' seed type.
    ''' </summary>
    Friend Overrides Function UnlockProtectedRessource(ByVal ERessourceToUnlock As EnumRESOURCES) As SCommunicationError
        '=======================================================================        
        'Summary:
        '=======================================================================
        If ERessourceToUnlock = EnumRESOURCES.Programming Then
            Return XCPUnlockProtectedRessource(ERessourceToUnlock, UnknownXCPControlbox.SEED_PATTERN, EnumSeedType.STANDARDXCP)
        Else
            Return XCPUnlockProtectedRessource(ERessourceToUnlock, UnknownXCPOnCANControlbox.SEED_PATTERN, EnumSeedType.LOGICDRIVE)
        End If
    End Function

    ''' <summary>
    ''' A UserCMDProtocolVersion above 0.0 selects the generic type-based download; otherwise the
    ''' dedicated adaptive download command is used. The version is read from ControlboxVersionInfo
    ''' as GetVersion stored it.
    ''' </summary>
    Protected Overrides Function BeginParameterDownloadAdaptive() As SCommunicationError
        Dim oError As New SCommunicationError(ECommunicationError.OK)
        If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
            oError = BeginParameterDownloadInternal(IControlBox.EnumParameterType.PARAMETER_ADAPTIVE)
        Else
            oError = BeginParameterDownloadBase(UnknownXCPOnCANControlbox.CMD_USER_COMMAND_BEGIN_ADAPTIVE_PARAMETER_DOWNLOAD)
        End If
        Return oError
    End Function
    ''' <summary>
    ''' Same version split as the download. The newer path passes bAvoidS0 = True, and the post hook
    ''' above never resets for ADAPTIVE in any case.
    ''' </summary>
    Protected Overrides Function ParameterCommitAdaptive(ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
        Dim oError As New SCommunicationError(ECommunicationError.OK)
        If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
            oError = ParameterCommit(IControlBox.EnumParameterType.PARAMETER_ADAPTIVE, True, oCommitError)
        Else
            oError = ParameterCommitBase(UnknownXCPOnCANControlbox.CMD_USER_COMMAND_COMMIT_ADAPTIVE_PARAMETERS, False, oCommitError)
        End If
        Return oError
    End Function

    ''' <summary>
    ''' Same version split for factory parameters: the generic type-based path, or the dedicated
    ''' factory download command.
    ''' </summary>
    Protected Overrides Function BeginParameterDownloadFactory() As SCommunicationError
        Dim oError As New SCommunicationError(ECommunicationError.OK)
        'Safe startup so no unlocking necessary
        If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
            oError = BeginParameterDownloadInternal(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION)
        Else
            oError = BeginParameterDownloadBase(UnknownXCPOnCANControlbox.CMD_USER_COMMAND_BEGIN_FACTORY_PARAMETER_DOWNLOAD)
        End If
        Return oError
    End Function

    ''' <summary>
    ''' Clears DeviceUnlocked before committing, whatever the outcome. The newer path leaves the
    ''' reset handling to ParameterCommitInternal. The older path runs ParameterCommitBase and then
    ''' calls the post hook itself, which sends the S0 reset unless bAvoidS0 is set.
    ''' </summary>
    Protected Overrides Function ParameterCommitFactory(ByVal bAvoidS0 As Boolean, ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
        Dim oError As New SCommunicationError(ECommunicationError.OK)
        DeviceUnlocked = False
        If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0 Then
            oError = ParameterCommitInternal(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, oCommitError)
        Else
            oError = ParameterCommitBase(UnknownXCPOnCANControlbox.CMD_USER_COMMAND_COMMIT_FACTORY_PARAMETERS, True, oCommitError)                'Factory
            If oError.IsError Then
                Return oError
            End If
            oError = ParameterCommitSuccessPostHook(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, oCommitError)
        End If
        If oError.IsError Then
            Return oError
        End If
        Return oError
    End Function

    ''' <summary>
    ''' Adds fixed capabilities only after GetVersionInternal succeeds, then stores the whole
    ''' structure in ControlboxVersionInfo. The protocol-version checks of the download, commit and
    ''' S0 methods, and the address checks in TransferData, read from there. On failure
    ''' ControlboxVersionInfo is left as it was.
    ''' </summary>
    Public Overrides NotOverridable Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
        Dim oError As SCommunicationError = GetVersionInternal(SVersionInfo)
        If Not oError.IsError Then
            SVersionInfo.DeviceClass = Communication.EnumDeviceClass.XCPOnCANDevices
            SVersionInfo.MultiDeviceSupport = True     'Normally True
            SVersionInfo.CANDevice = True          'Normally True except these products which are connected on I2C like LogiCage and TacoBox
            SVersionInfo.BusType = IControlBox.EnumBUSType.CAN          'CAN, I2C...
            SVersionInfo.DongleSupport = False 'Only True when the bootloader can support the original LOGIChip for offline programming           !!DONT CHANGE IT IN PC.Control
            SVersionInfo.ShowSecretLevel = True   'normally false (For some devices, False)
            ' Big-endian matches how Read and Write send parameter IDs, high byte first.
            SVersionInfo.Endianess = IControlBox.EnumEndian.BigEndian
            SVersionInfo.SingleParameterParameterization = IControlBox.EnumSingleParameterParameterization.NATIVE
            Me.ControlboxVersionInfo = SVersionInfo   'For functions which need this normally initialized feature
        End If
        Return oError
    End Function
    ''' <summary>
    ''' The wake-up result is ignored; the answer comes only from the connection check that follows.
    ''' </summary>
    Public Overrides Function SendBurst() As Boolean    'used to wake up LD-CAN et al
        SendSystemWakeUp(20000)
        Return IsOnline()
    End Function
    ''' <summary>
    ''' With -1 for both arguments the check uses ConnectionCheckTimeout and
    ''' TRANSFER_RETRIES_CONNECTION_CHECK, i.e. up to three connect attempts of about 100 ms each.
    ''' </summary>
    Public Overrides Function IsOnline() As Boolean 'Boolean = Cannot make two promises, just telling if wakeup is needed or not
        Return IsAlive(-1, -1)
    End Function
    ''' <summary>
    ''' Escalates in three steps and returns at the first success: a plain connection check, then a
    ''' wake-up followed by a check inside SendBurst, then after a 150 ms pause a last check. A
    ''' device that stays silent costs three checks plus the wake-up and the pause. Finally logs the
    ''' elapsed time on every exit.
    ''' </summary>
    Public Overrides Function IsAlive() As Boolean
        Dim oStartTime As Date = Date.Now 'Get current time
        Try
            If IsAlive(-1, -1) Then Return True 'Library is currently busy e.g. no answer needed for ongoing application
            If SendBurst() Then Return True  'Awakes products which has autoswitch off (e.g. LD-CAN)
            Threading.Thread.Sleep(150)  'Answer time is 100 - 120 ms
            If Me.IsOnline() Then Return True
        Finally
            ShowVerboseDebugMessage("IsAlive(): Time [ms]: " & CInt(Date.Now.Subtract(oStartTime).TotalMilliseconds.ToString), -1)
        End Try
        Return False
        'Product is either not connected or permantly hangs hence no reaction anymore

    End Function
    ''' <summary>
    ''' Negative arguments select the defaults. Timeout and retry settings are saved after
    ''' InitSerialInterface and put back after XCPConnect, so the caller's settings survive the
    ''' check. Raw-packet retries are forced to 0, and error packets are retried because
    ''' TransferRetriesDataOnErrorReturn is set. The connect uses EConnectMode and SConnectInfo as
    ''' they are currently set on the instance. Any connect error gives False.
    ''' </summary>
    Public Overloads Function IsAlive(ByVal intNumberOfRetries As Integer, ByVal intTimeout As Integer) As Boolean
        ' Used to check if a device is available on the serial port with fast and configurable timeout.        
        'Must be done with the following XCP commands and macro doesn't care if same command is implemented also in XCP: 1. CONNECT then 2. DISCONNECT
        Dim oError As New SCommunicationError(ECommunicationError.OK)

        oError = Me.InitSerialInterface()
        If oError.IsError Then
            Return False
        End If

        ' Store current communication settings
        Dim iReadTimeoutTemp As Integer = ReadTimeout
        Dim iTransferRetriesRawPacketTemp As Integer = TransferRetriesRawPacket
        Dim iTransferRetriesDataTemp As Integer = TransferRetriesData
        Dim bTransferRetriesDataOnErrorReturnTemp As Boolean = TransferRetriesDataOnErrorReturn

        Try
            'Short timeout to save time during search
            If intTimeout >= 0 Then
                ReadTimeout = intTimeout
            Else
                ReadTimeout = ConnectionCheckTimeout
            End If
        Catch ex As Exception
            'Just return false(error) and leave the function
            Return False
        End Try

        'Minimize retries to minimum
        TransferRetriesRawPacket = 0

        'Configurable retries
        If intNumberOfRetries >= 0 Then
            TransferRetriesData = intNumberOfRetries
        Else
            TransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK
        End If

        TransferRetriesDataOnErrorReturn = True

        'Send connect command with address coding 0 which means that we do not care at which specific address baud rate is found. This has to be done with both address codings to detect both
        'XCP_DAQ_Optimization_PC.XCP.EnumXCPConnectMode.LOGICDRIVE = 2
        'XCP_DAQ_Optimization_PC.XCP.EnumXCPConnectMode.NORMAL = 0
        oError = XCPConnect(EConnectMode, SConnectInfo)

        Try
            ReadTimeout = iReadTimeoutTemp
        Catch ex As Exception
            Return False
        End Try

        TransferRetriesRawPacket = iTransferRetriesRawPacketTemp
        TransferRetriesData = iTransferRetriesDataTemp
        TransferRetriesDataOnErrorReturn = bTransferRetriesDataOnErrorReturnTemp

        If (oError.IsError) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Forwards to the adapter through this instance's port; iTime is passed on unchanged.
    ''' </summary>
    Public Function SendSystemWakeUp(ByVal iTime As Integer) As SCommunicationError
        '=======================================================================
        'Summary:
        '=======================================================================
        Return USB2LOGICdrive.SendSystemWakeUp(Serial, iTime)
    End Function
    ''' <summary>
    ''' From protocol version 1.1, the first byte of CMD_USER_COMMAND_RESET is sent with sub-code 0.
    ''' Older devices get CMD_USER_COMMAND_DO_S0 as it stands.
    ''' </summary>
    Public Overrides Function SendS0ResetCommand() As SCommunicationError
        '=======================================================================
        ' Summary:
        '=======================================================================
        Dim oError As New SCommunicationError(ECommunicationError.OK)
        If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(1, 1)) >= 0 Then
            Dim aData(1) As Byte
            aData(0) = CMD_USER_COMMAND_RESET(0)
            aData(1) = 0 'Reset
            oError = XCPUserCommand(aData)
        Else
            oError = XCPUserCommand(CMD_USER_COMMAND_DO_S0)
        End If

        If oError.IsError Then
            Return oError
        End If
        Return New SCommunicationError(ECommunicationError.OK)
        '=======================================================================
    End Function
    ''' <summary>
    ''' Same version split with sub-code 1 or the reload-default command. After a successful send it
    ''' calls ReconnectAfterFlashing and returns OK whatever that call does.
    ''' </summary>
    Public Overrides Function SendS0ReloadDefault() As SCommunicationError
        '=======================================================================
        ' Summary:
        '=======================================================================
        Dim oError As New SCommunicationError(ECommunicationError.OK)
        If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(1, 1)) >= 0 Then
            Dim aData(1) As Byte
            aData(0) = CMD_USER_COMMAND_RESET(0)
            aData(1) = 1 'Reload default
            oError = XCPUserCommand(aData)
        Else
            oError = XCPUserCommand(CMD_USER_COMMAND_RELOAD_DEFAULT_ADAPTIVE_PARAMETERS)
        End If
        If oError.IsError Then
            Return oError
        End If
        ReconnectAfterFlashing()
        Return New SCommunicationError(ECommunicationError.OK)
        '=======================================================================
    End Function

    ''' <summary>
    ''' One discovered address in the four-byte layout {send high, send low, receive high, receive
    ''' low}. Sorting uses only the send address (bytes 0–1), so entries with the same send address
    ''' compare as 0 whatever their receive addresses. Search4SlavesInternal relies on this to bring
    ''' such entries next to each other.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Structure SSlaveAddress
        Implements IComparable, IComparer
#Region "public attributes"
        Public aSlaveAddress() As Byte
#End Region

#Region "public methods"
        ''' <summary>
        ''' Byte 0 decides first and byte 1 breaks ties: {&amp;H1, &amp;H5, …} sorts before
        ''' {&amp;H1, &amp;H10, …}, which sorts before {&amp;H2, &amp;H0, …}. Both arguments must be
        ''' SSlaveAddress values with at least two address bytes; other types make DirectCast throw.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim Slave1 As SSlaveAddress = DirectCast(x, SSlaveAddress)
            Dim Slave2 As SSlaveAddress = DirectCast(y, SSlaveAddress)
            Dim iResult As Integer = 0

            If (Slave1.aSlaveAddress(0) < Slave2.aSlaveAddress(0)) Then
                iResult = -1
            ElseIf (Slave1.aSlaveAddress(0) = Slave2.aSlaveAddress(0)) Then
                If (Slave1.aSlaveAddress(1) < Slave2.aSlaveAddress(1)) Then
                    iResult = -1
                ElseIf (Slave1.aSlaveAddress(1) > Slave2.aSlaveAddress(1)) Then
                    iResult = 1
                Else
                    iResult = 0
                End If
            Else
                iResult = 1
            End If

            Return iResult

        End Function

        ''' <summary>
        ''' Gives List.Sort, through the default comparer, the same ordering as Compare.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Return Compare(Me, obj)
        End Function
#End Region
    End Structure
#End Region

End Class
End Namespace
