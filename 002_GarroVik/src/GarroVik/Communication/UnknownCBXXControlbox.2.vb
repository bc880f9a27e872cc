' Talks to a CBX-style control box over an IPortWrapper serial link by sending two-byte command
' packets and reading fixed-length replies. Every exchange goes through TransferRawPacket, which
' flushes the buffers, writes, polls WaitForBytesReceived and retries. TransferData, the version
' and name queries, the read-mode switch and the single-byte EEPROM reads and writes are all built
' on top of it. The read timeout and the retry counts are shared state: IsAlive lowers them for a
' quick probe and puts them back afterwards. Connect and IsAlive call InitSerialInterface so the
' port is set to 9600 baud, even parity, 8 data bits and one stop bit before any traffic.
Imports Lipowsky.LIN.Devices

Namespace Garrovik.Communication
''' <summary>
''' Type and specific available functions of a CBX-X.
''' </summary>
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
Public Class UnknownCBXXControlbox
    Inherits Garrovik.Communication.ControlBox

    'Timeouts of serial interface, milliseconds
    Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 10

    'Communication
    Private Const TIMEOUT_READ As Integer = 1000
    Private Const TIMEOUT_WRITE As Integer = 1000
    'Connection check
    Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100

    'Max retries
    Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 3
    Private Const TRANSFER_RETRIES_DATA As Integer = 3
    ''' <summary>
    ''' Equals the status byte value 0 that the transfer and version code treat as success.
    ''' </summary>
    Public Const CONTROLBOX_CONFIRMBYTE_CBX As Byte = 0

    'Memory sizes
    Public Const EEPROM_SIZE As Integer = 2048

    'EEPROM-Access
    Public Const EEPROM_WRITE_1BYTE As Byte = 20
    Public Const EEPROM_WRITE_2BYTES As Byte = 21

    Public Const EEPROM_READ_1BYTE As Byte = 33
    Public Const EEPROM_READ_2BYTES As Byte = 34

    'Defaults for first unlock levels
    Public Const CONTROLBOX_UNLOCK As Byte = &H91
    Public Const CONTROLBOX_MASTER_UNLOCK As Byte = &H90

    'EEPROM-Addresses CBX
    Public Const EEPROM_WERKAUFTRAG_CBX As Byte = 250
    Public Const EEPROM_SERIAL_CBX As Byte = 252
    Public Const EEPROM_TESTCHECK_CBX As Byte = 255

    'Serial port
    Private iTimeoutRead As Integer = TIMEOUT_READ
    Private iTimeoutWrite As Integer = TIMEOUT_WRITE
    Private iTransferRetriesRawPacket As Integer = TRANSFER_RETRIES_RAW_PACKET
    Private iTransferRetriesData As Integer = TRANSFER_RETRIES_DATA

    ''' <summary>
    ''' Setting this takes effect at once on the port and in WaitForBytesReceived, which compares
    ''' elapsed time to iTimeoutRead.
    ''' </summary>
    Public Property ReadTimeout As Integer
        Get
            Return Me.iTimeoutRead
        End Get
        Set(value As Integer)
            Me.iTimeoutRead = value
            Me.oSerial.ReadTimeout = Me.iTimeoutRead
        End Set
    End Property

    Public Property WriteTimeout As Integer
        Get
            Return Me.iTimeoutWrite
        End Get
        Set(value As Integer)
            Me.iTimeoutWrite = value
            Me.oSerial.WriteTimeout = Me.iTimeoutWrite
        End Set
    End Property

    ''' <summary>
    ''' Upper bound of the attempt loop in TransferRawPacket; a value of n allows n + 1 writes of
    ''' the same packet.
    ''' </summary>
    Public Property TransferRetriesRawPacket As Integer
        Get
            Return Me.iTransferRetriesRawPacket
        End Get
        Set(value As Integer)
            Me.iTransferRetriesRawPacket = value
        End Set
    End Property

    ''' <summary>
    ''' Upper bound of the attempt loop in TransferData, where each attempt runs the full
    ''' TransferRawPacket retries, so 3 and 3 allow up to 16 writes.
    ''' </summary>
    Public Property TransferRetriesData As Integer
        Get
            Return Me.iTransferRetriesData
        End Get
        Set(value As Integer)
            Me.iTransferRetriesData = value
        End Set
    End Property

    'Serial port interface
    Protected Friend oSerial As IPortWrapper

    ''' <summary>
    ''' Shared, so derived classes and other code in the assembly see the same identifier and enum
    ''' values.
    ''' </summary>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "Unknown"
    Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.UnknownCBXX
    Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.CBXxDevices

    ''' <summary>
    ''' Builds the instance as the generic unknown type; the protected overload lets derived classes
    ''' pass their own device enum and name.
    ''' </summary>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
        Me.New(oSerialInterfaceInstance, UnknownCBXXControlbox.C_CONTROLBOX_ENUM, UnknownCBXXControlbox.C_CONTROLBOX_IDENTIFIER)
    End Sub

    Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal oCBType As EnumDevice, ByVal sCBName As String)
        MyBase.New(UnknownCBXXControlbox.C_DEVICECLASS_TYPE, oCBType, sCBName)

        Me.oSerial = oSerialInterfaceInstance

        ' The display-name table starts empty, and the name table gets two entries: the CBX1 and
        ' CBX2 identifiers mapped to EnumDevice.CBX1 and EnumDevice.CBX2.
        Me.SupportedDeviceTypeDeviceVariantDisplayNames = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
        Me.SupportedDeviceNameEnums = New Dictionary(Of String, EnumDevice)
        If Me.SupportedDeviceNameEnums.ContainsKey(CBX1.C_CONTROLBOX_IDENTIFIER) = False Then Me.SupportedDeviceNameEnums.Add(CBX1.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBX1)
        If Me.SupportedDeviceNameEnums.ContainsKey(CBX2.C_CONTROLBOX_IDENTIFIER) = False Then Me.SupportedDeviceNameEnums.Add(CBX2.C_CONTROLBOX_IDENTIFIER, EnumDevice.CBX2)
        If Me.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.NotDefined) Then Me.SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.NotDefined)
        If Me.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(enInternalProductType.UNKNOWN) Then Me.SupportedDeviceTypeDeviceVariantDisplayNames.Remove(enInternalProductType.UNKNOWN)
    End Sub

    ''' <summary>
    ''' Polls BytesToRead every 10 ms until at least iBytesToReceive bytes are buffered. Returns the
    ''' elapsed milliseconds, or -1 once iTimeoutRead ms have passed.
    ''' </summary>
    Friend Overrides Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long
        Dim iRetValue As Long
        Dim lStartTime As Long

        ' Now.Ticks counts 100 ns units, so dividing the difference by TicksPerMillisecond
        ' (10,000) gives milliseconds.
        lStartTime = Now.Ticks

        Do While Me.oSerial.BytesToRead < iBytesToReceive
            Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME)

            ' The check comes after each sleep, so the wait can overrun the timeout by up to one
            ' 10 ms poll step.
            If (Now.Ticks - lStartTime) \ TimeSpan.TicksPerMillisecond >= Me.iTimeoutRead Then
                iRetValue = -1
                Return iRetValue
            End If
        Loop

        iRetValue = (Now.Ticks - lStartTime) \ TimeSpan.TicksPerMillisecond

        Return iRetValue
    End Function

    ''' <summary>
    ''' Returns 0 on success and -10 if any wrapper call throws; Connect maps any negative result to
    ''' -5, and IsAlive runs this again before each probe.
    ''' </summary>
    Public Overrides Function InitSerialInterface() As Integer
        Try
            With Me.oSerial
                'Initialize variables
                .DiscardOutBuffer()
                .DiscardInBuffer()

                'Set all settings (defaults as given by the specification see documentation, chapter: Serial connection settings)
                .DtrEnable = True
                .ParityReplace = 0
                .BaudRate = 9600
                .Parity = SerialPortWrapper.EParity.Even
                .DataBits = 8
                .StopBits = SerialPortWrapper.EStopBits.One
                ' Timeouts come from the fields so values set through the properties survive a
                ' re-initialisation.
                .ReadTimeout = Me.iTimeoutRead
                .WriteTimeout = Me.iTimeoutWrite
            End With
            Return 0
        Catch ex As Exception
            Return -10
        End Try
    End Function

    ''' <summary>
    ''' Sends one packet and reads a reply of exactly iBytesToReceive bytes, repeating the whole
    ''' write-and-wait cycle up to TransferRetriesRawPacket + 1 times. Returns the byte count of the
    ''' last Read made, which equals iBytesToReceive on success, 0 if no wait ever succeeded, or -3
    ''' if the port throws. Callers test the count against what they asked for, not just for a
    ''' non-negative value.
    ''' </summary>
    Public Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As Integer
        Dim i As Integer
        Dim iBytesPacket As Integer
        iBytesPacket = 0

        Try
            'write request
            'read response

            For i = 0 To Me.TransferRetriesRawPacket
                ' Flushing before each attempt drops any late reply to a previous attempt, so a
                ' retry's read only sees bytes that arrive after its own write.
                Call Me.oSerial.DiscardInBuffer()
                Call Me.oSerial.DiscardOutBuffer()

                Call Me.oSerial.Write(aPacketToSend, 0, iBytesToSend)

                ' The read only happens once the wait has seen enough bytes, so Read is not left
                ' blocking on the port's ReadTimeout.
                If Me.WaitForBytesReceived(iBytesToReceive) >= 0 Then
                    iBytesPacket = Me.oSerial.Read(aPacketToReceive, 0, iBytesToReceive)

                    ' Lets the Windows Forms message loop run between attempts, so a UI thread
                    ' calling this stays responsive during retries.
                    System.Windows.Forms.Application.DoEvents()
                    'Exit if complete array was read
                    If iBytesPacket = iBytesToReceive Then Exit For
                End If
            Next

            Return iBytesPacket

        Catch ex As Exception
            Return -3
        End Try
    End Function

    ''' <summary>
    ''' Wraps TransferRawPacket for exchanges whose reply starts with a status byte. It reads
    ''' iDataBytesToReceive + 1 bytes, and if the status is 0 it copies the rest into aDataToReceive
    ''' and returns the payload length. Example: asking for 1 byte reads 2, and a reply {0, 7} puts
    ''' 7 into aDataToReceive(0) and returns 1. With 0 bytes to receive it sends once and returns 0
    ''' without reading a status. Errors: -4 or -5 for sizes outside 0..2048, -1 if the last attempt
    ''' had the wrong length, -2 if it had a non-zero status.
    ''' </summary>
    Public Function TransferData(ByRef aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer) As Integer
        'Define
        Dim iBytesTotal As Integer
        Dim aRawPacketData() As Byte
        ' The packet sent is a copy trimmed to exactly iDataBytesToSend bytes, so a larger caller
        ' array does not lengthen the write.
        ReDim aRawPacketData(iDataBytesToSend - 1)
        Dim aDataToReceiveComplete() As Byte

        Dim iCount As Integer
        Dim bChecksumError As Boolean = False
        Dim bFunctionError As Boolean = False


        'Check valid params
        If iDataBytesToSend < 0 Or iDataBytesToSend > EEPROM_SIZE Then
            Return -4
        End If

        If iDataBytesToReceive < 0 Or iDataBytesToReceive > EEPROM_SIZE Then
            Return -5
        End If

        Dim iReceiveBuffer As Integer
        Dim iNumberOfBytesReceived As Integer
        'Get length of Receive buffer
        If iDataBytesToReceive <= 0 Then
            ReDim aDataToReceiveComplete(0)
            iReceiveBuffer = 0
        Else
            ' ReDim takes the upper bound, so this array holds iDataBytesToReceive + 1 bytes: the
            ' status byte plus the payload.
            ReDim aDataToReceiveComplete(iDataBytesToReceive)
            iReceiveBuffer = aDataToReceiveComplete.Length()
        End If

        'Copy additional bytes into array
        Array.Copy(aDataToSend, aRawPacketData, iDataBytesToSend)

        'Transfer complete package
        'Check for function ERROR response
        For iCount = 0 To Me.TransferRetriesData
            ' Each attempt here runs the full raw-packet retry loop.
            iNumberOfBytesReceived = Me.TransferRawPacket(aRawPacketData, aRawPacketData.Length, aDataToReceiveComplete, iReceiveBuffer)
            If iReceiveBuffer = 0 Then
                Return 0
            Else
                'If length is correct
                'Check first byte = 0
                If iNumberOfBytesReceived - 1 = iDataBytesToReceive Then
                    bChecksumError = False
                    'Check type of error
                    'Success if first byte = 0
                    If aDataToReceiveComplete(0) = 0 Then
                        bFunctionError = False
                        ' Starts at index 1 so the status byte is not copied.
                        Array.Copy(aDataToReceiveComplete, 1, aDataToReceive, 0, iNumberOfBytesReceived - 1)
                        Return iNumberOfBytesReceived - 1
                    Else
                        bFunctionError = True
                    End If
                Else
                    bChecksumError = True
                End If
            End If
        Next

        'End of Loop Error:
        'Check type of error
        If bChecksumError = True Then
            Return -1
        ElseIf bFunctionError = True Then
            Return -2
        End If

        Return iNumberOfBytesReceived
    End Function

    ''' <summary>
    ''' Sends the command bytes 255, 2 and reads a raw two-byte reply whose first byte must be 0.
    ''' Bits 7..1 of the second byte must be non-zero, and bit 0 chooses the name: 0 gives "CBX-2"
    ''' and 1 gives "CBX-1". Example: 0x0B has bits 7..1 = 5 and bit 0 = 1, so the result is
    ''' "CBX-1". A bad status or zero upper bits gives "Unknown", while a failed transfer returns
    ''' Nothing, which GetVersion turns into -20.
    ''' </summary>
    Public Function GetControlboxName() As String
        'Define
        Dim iErrorCode As Integer
        Dim aModuleInfoBuffer(1) As Byte
        Dim aModuleInfo(1) As Byte
        Dim sControllerType As String = Nothing

        'Write
        aModuleInfoBuffer(0) = 255
        aModuleInfoBuffer(1) = 2

        iErrorCode = Me.TransferRawPacket(aModuleInfoBuffer, 2, aModuleInfo, 2)

        'Check success
        If iErrorCode >= 0 AndAlso iErrorCode = 2 Then
            If aModuleInfo(0) = 0 Then
                'Success
                Dim iMax As Integer
                Dim iMin As Integer

                ' Shifts bits 7..1 down by one; e.g. 0x0B And &HFE = 10, and dividing by 2 gives
                ' 5.
                iMin = (aModuleInfo(1) And &HFE) \ 2
                iMax = aModuleInfo(1) And &H1
                If iMin > 0 Then
                    Select Case iMax
                        Case 0
                            sControllerType = "CBX-2"
                        Case 1
                            sControllerType = "CBX-1"
                        Case Else
                            sControllerType = "Unknown"
                    End Select
                Else
                    sControllerType = "Unknown"
                End If
            Else
                sControllerType = "Unknown"
            End If
        End If

        Return sControllerType

    End Function

    ''' <summary>
    ''' Writes go through Write, so each pair of bytes becomes two single-byte write commands, 2048
    ''' commands in total.
    ''' </summary>
    Public Function MemoryClear() As Integer
        'Loop
        Dim iCount, iErrorCode As Integer
        Dim aWriteData(1) As Byte
        aWriteData(0) = 255
        aWriteData(1) = 255

        ' The EEPROM is filled with &HFF in 1024 two-byte writes. The first result other than 0
        ' stops the loop and is passed back.
        For iCount = 0 To EEPROM_SIZE - 1 Step 2
            iErrorCode = Write(aWriteData, iCount, 2)
            If iErrorCode <> 0 Then Return iErrorCode
        Next

        Return EEPROM_SIZE
    End Function

    ''' <summary>
    ''' Reads the EEPROM two bytes at a time through Read and assembles a 2048-byte image. The
    ''' caller's array is replaced only when every read returned 0, and the method then returns
    ''' 2048. The first failing Read returns its code and leaves aImageBuffer unchanged. Each Read
    ''' call sends its own read-mode command before its two byte requests.
    ''' </summary>
    Public Function MemoryGetImage(ByRef aImageBuffer() As Byte) As Integer
        'Loop
        Dim iCount, iErrorCode As Integer
        Dim aReadData(1) As Byte
        Dim aImage(EEPROM_SIZE - 1) As Byte

        For iCount = 0 To EEPROM_SIZE - 1 Step 2
            iErrorCode = Read(aReadData, iCount, 2)
            If iErrorCode = 0 Then Array.Copy(aReadData, 0, aImage, iCount, 2) Else Return iErrorCode
        Next

        aImageBuffer = aImage

        Return EEPROM_SIZE
    End Function

    ''' <summary>
    ''' Returns 0 when the port initialises and the box answers the version query, -5 if
    ''' InitSerialInterface fails, and -10 if IsAlive gets no valid version. IsAlive initialises the
    ''' port a second time before probing.
    ''' </summary>
    Public Overrides Function Connect() As Integer
        'Define
        Dim iErrorCode As Integer

        'Init
        iErrorCode = Me.InitSerialInterface()

        'Errorhandling
        If iErrorCode < 0 Then
            Return -5
        End If

        'Check connection
        If Me.IsAlive = False Then
            Return -10
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Sends 255, 255 expecting no reply bytes, then waits 50 ms; it returns 0 whatever the
    ''' transfer gave back.
    ''' </summary>
    Public Overrides Function Disconnect() As Integer
        'Define
        Dim iErrorCode As Integer

        'Temp variables: transfer data
        Dim aTempPackageOut(1) As Byte
        Dim aTempPackageIn(0) As Byte

        'Disconnect CBX-Module (putting in transparent mode)
        'send 'exit transparent mode'
        aTempPackageOut(0) = 255
        aTempPackageOut(1) = 255

        'Do not add an error-handling here if there is no respond to this commando, continue regardless of the result
        iErrorCode = Me.TransferRawPacket(aTempPackageOut, 2, aTempPackageIn, 0)

        'Give the control box some time to disconnect
        System.Threading.Thread.Sleep(50)

        Return 0
    End Function

    ''' <summary>
    ''' Lets the base class send raw packets through the same retrying transfer this class uses.
    ''' </summary>
    Friend Overrides Function Command(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As Integer
        Return Me.TransferRawPacket(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive)
    End Function

    ''' <summary>
    ''' Sends the read-mode command, then requests one byte per address starting at lAddress and
    ''' stores each into aReadData from index 0, so aReadData must hold at least iBytesToRead bytes.
    ''' Returns 0 when every byte arrived, and -1 at the first request that did not return exactly
    ''' one byte.
    ''' </summary>
    Public Overrides Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As Integer
        'Define
        Dim bNoError As Boolean = True
        Dim iRetValue As Integer = 0

        Dim iCount As Integer
        Dim bCurrentByte As Byte = 0

        'Read EEPROM flash - sequentially as directly requested

        'Set firmware to Read Mode
        Call SetToReadMode()

        'Read single Bytes
        Do While iCount < iBytesToRead
            ' iCount starts at its default of 0, so the first request is for lAddress itself.
            iRetValue = ReadEEPROMSingleByte(lAddress + iCount, bCurrentByte)
            'Add byte to datastream
            aReadData(iCount) = bCurrentByte

            iCount += 1

            If iRetValue <= 0 Then
                bNoError = False
                Exit Do
            End If
        Loop

        If bNoError Then
            Return 0
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Writes up to iBytesToWrite bytes of aWriteData, one command per byte at consecutive
    ''' addresses, and stops early at the end of the array or at the first failed write. Returns 0
    ''' when every write was acknowledged, -1 after a failed one, and 0 for an empty request because
    ''' iRetValue keeps its default.
    ''' </summary>
    Public Overrides Function Write(ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As Integer
        'Write to EEPROM byte per byte
        'Start address
        Dim iRetValue As Integer
        Dim bCurrentByte As Integer = 0

        For Each currentByte As Byte In aWriteData
            If bCurrentByte >= iBytesToWrite Then Exit For
            ' bCurrentByte is an Integer counter added to the start address as the byte offset.
            iRetValue = WriteEEPROMSingleByte(lAddress + bCurrentByte, currentByte)
            If iRetValue < 0 Then Exit For
            bCurrentByte += 1
        Next

        Return iRetValue
    End Function

    ''' <summary>
    ''' Same probe as IsAlive.
    ''' </summary>
    Public Overrides Function IsOnline() As Boolean
        Return Me.IsAlive()
    End Function
    ''' <summary>
    ''' Probes the box by re-initialising the port and asking for the simple version with a 100 ms
    ''' read timeout and three raw and data retries, then restores the caller's timeout and retry
    ''' counts. A non-empty version string means the box answered; Nothing compares equal to "" in
    ''' Visual Basic, so a failed query gives False.
    ''' </summary>
    Public Overrides Function IsAlive() As Boolean
        'Define
        Dim strVersionString As String = Nothing

        'Save timing settup
        Try
            Call Me.InitSerialInterface()
        Catch ex As Exception
            Return False
        End Try
        ' The values are saved after InitSerialInterface, which reapplies the stored timeouts to
        ' the port.
        Dim iReadTimeoutOld As Integer = Me.ReadTimeout
        Dim iTransferRetriesOld As Integer = Me.TransferRetriesRawPacket
        Dim iTransferRetriesDataOld As Integer = Me.TransferRetriesData
        Try
            ' Goes through the property so the shorter timeout reaches both the port and
            ' WaitForBytesReceived.
            Me.ReadTimeout = TIMEOUT_CONNECTION_CHECK
        Catch ex As Exception
            Return False
        End Try

        Me.TransferRetriesRawPacket = 3
        Me.TransferRetriesData = 3
        strVersionString = Me.GetVersionSimple

        'Restore orginal timeout value
        Try
            Me.ReadTimeout = iReadTimeoutOld
        Catch ex As Exception
            Return False
        End Try

        Me.TransferRetriesRawPacket = iTransferRetriesOld
        Me.TransferRetriesData = iTransferRetriesDataOld

        If strVersionString <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Queries the simple version and the box name, returning -10 or -20 if either comes back as
    ''' Nothing, then fills SVersionInfo with zero or empty defaults plus the values this box can
    ''' report. The result is passed to SetDeviceDisplayName and stored in ControlboxVersionInfo,
    ''' and 0 is returned.
    ''' </summary>
    Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
        'Variables
        Dim sReceivedVersionInfo As IControlBox.StructVersionInfo = New IControlBox.StructVersionInfo(True)
        Dim strVersionSimple As String

        'Get values
        'Received version
        strVersionSimple = Me.GetVersionSimple
        If strVersionSimple Is Nothing Then Return -10

        'name
        Dim strControllerName As String = Me.GetControlboxName()
        If strControllerName Is Nothing Then Return -20

        'Main values
        'Others (default)
        SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)
        SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
        SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)
        SVersionInfo.OSVersion = New Version(0, 0, 0, 0)
        SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)
        SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)
        SVersionInfo.SendAddress = New Byte() {}
        SVersionInfo.ReceiveAddress = New Byte() {}
        SVersionInfo.NetworkNodeIdentification = Nothing    'version 1.0.0.76
        SVersionInfo.CANDevice = False
        SVersionInfo.DeviceClass = EnumDeviceClass.CBXxDevices

        'Save firmware version without dll subversion
        SVersionInfo.FirmwareVersion = New Version(strVersionSimple)

        SVersionInfo.SecretLevel = 0
        SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion
        SVersionInfo.DeviceName = strControllerName
        SVersionInfo.DisplayName = strControllerName
        SVersionInfo.DeviceType = "Control-Unit"
        SVersionInfo.ProductVariant = enInternalProductVariant.STANDARD
        SVersionInfo.ProductLine = EnumProductLine.OFFICE   'version 1.0.0.65
        SVersionInfo.FirmwarePlatformType = EnumFWPlatformType.OFFICE   'version 1.0.0.80
        SVersionInfo.AdditionalInfo = ""
        SVersionInfo.MFChannels = 0
        SVersionInfo.PWMChannels = 0        'version 1.0.0.81
        SVersionInfo.SensorEnabled = False  'version 1.0.0.71
        SVersionInfo.ModuleSupport = False  'version 1.0.0.71
        SVersionInfo.BLEFirmwareVersion = New Version(0, 0, 0, 0)
        SVersionInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
        SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem)

        'Set device display name
        SetDeviceDisplayName(Me, SVersionInfo)

        Me.ControlboxVersionInfo = SVersionInfo
        Return 0
    End Function

    ''' <summary>
    ''' Same query as GetVersionSimple but sent through TransferData, which checks and strips the
    ''' status byte, so only a one-byte payload is decoded here. Returns Nothing unless TransferData
    ''' returned exactly 1 and the decoded number is above 0.
    ''' </summary>
    Private Function GetVersionExtended() As String

        'Define
        Dim iErrorCode As Integer
        Dim aModuleInfoBuffer(1) As Byte
        Dim aModuleInfo(0) As Byte
        Dim strReturn As String = Nothing

        'Write
        aModuleInfoBuffer(0) = 255
        aModuleInfoBuffer(1) = 2

        iErrorCode = Me.TransferData(aModuleInfoBuffer, 2, aModuleInfo, 1)

        'Check success
        If iErrorCode >= 0 AndAlso iErrorCode = 1 Then
            'Success
            Dim iBaseVersion, iDotVersion As Integer
            Dim iMax As Integer
            Dim iMin As Integer
            iMin = (aModuleInfo(0) And &HFE) \ 2
            ' Splits the 7-bit value into its upper five bits and lower two bits, joins them as
            ' decimal text, and Visual Basic converts that text back to Integer. Example: byte
            ' 0x2B gives iMin 21, parts 5 and 1, text "51", so iBaseVersion is 51, and bit 0 = 1
            ' makes "1.51".
            iBaseVersion = ((iMin And &HFC) \ 2 ^ 2) & ((iMin And &H3))
            iMax = aModuleInfo(0) And &H1
            iDotVersion = iBaseVersion
            If iDotVersion > 0 Then
                Select Case iMax
                    Case 0
                        strReturn = "2." & iDotVersion.ToString
                    Case 1
                        strReturn = "1." & iDotVersion.ToString
                End Select
            End If
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Sends 255, 2 and reads a raw two-byte reply; when the count is 2 and the status byte is 0,
    ''' the second byte is decoded into a version text, otherwise Nothing is returned. Bit 0 selects
    ''' the major part, 0 for "2." and 1 for "1.", and the remaining bits give the minor part.
    ''' Example: byte 0x0A has bit 0 = 0 and bits 7..1 = 5, which split into 1 and 1, so "2.11". A
    ''' value of 0 in bits 7..1 yields Nothing, which IsAlive reads as no device.
    ''' </summary>
    Private Function GetVersionSimple() As String

        'Define
        Dim iErrorCode As Integer
        Dim aModuleInfoBuffer(1) As Byte
        Dim aModuleInfo(1) As Byte
        Dim strReturn As String = Nothing

        'Write
        aModuleInfoBuffer(0) = 255
        aModuleInfoBuffer(1) = 2

        iErrorCode = Me.TransferRawPacket(aModuleInfoBuffer, 2, aModuleInfo, 2)

        'Check success
        If iErrorCode >= 0 AndAlso iErrorCode = 2 AndAlso aModuleInfo(0) = 0 Then
            'Success
            Dim iBaseVersion, iDotVersion As Integer
            Dim iMax As Integer
            Dim iMin As Integer
            iMin = (aModuleInfo(1) And &HFE) \ 2
            iBaseVersion = ((iMin And &HFC) \ 2 ^ 2) & ((iMin And &H3))
            iMax = aModuleInfo(1) And &H1
            iDotVersion = iBaseVersion
            If iDotVersion > 0 Then
                Select Case iMax
                    Case 0
                        strReturn = "2." & iDotVersion.ToString
                    Case 1
                        strReturn = "1." & iDotVersion.ToString
                End Select
            End If
        End If

        Return strReturn

    End Function
    ''' <summary>
    ''' Not supported for CBX1 and CBX2
    ''' </summary>
    Public Overrides Function GetChecksum(ByRef EChecksumType As IControlBox.EnumChecksumType, ByRef lCalculatedChecksum As Long, ByVal lAddress As Long, ByVal lBlockSize As Long) As Integer
        ' Returns 0 without assigning EChecksumType or lCalculatedChecksum, so callers get their
        ' own values back.
        Return 0
    End Function
    ''' <summary>
    ''' Parameter commit, nothing is sent to this control box.
    ''' </summary>
    ''' <param name="bAvoidS0">Just for compatibility. Last function S0 is used for all EEPROM writes to memory space EEPROM-S0</param>
    Public Overrides Function ParameterCommit(ByVal bAvoidS0 As Boolean) As Integer
        ' iRetValue is never assigned, so it keeps its default of 0 and the method returns 0.
        Dim iRetValue As Integer
        If iRetValue < 0 Then Return -10 Else Return 0
    End Function

    'EEprom operations
    Private Function SetToReadMode() As Boolean
        'Define
        Dim bReturn As Boolean = False

        'InternalDataBuffer of CBX
        Dim iRawPacketLength As Integer = 2
        ' Sends the command 255, 1; the box must answer with one byte equal to 0 for this to
        ' return True, and any other count or value returns False.
        Dim aRawPacket(iRawPacketLength - 1) As Byte
        Dim aRawPacketRes(0) As Byte
        aRawPacket(0) = 255
        aRawPacket(1) = 1

        'Write command
        If Me.TransferRawPacket(aRawPacket, iRawPacketLength, aRawPacketRes, 1) = 1 Then
            bReturn = CBool(aRawPacketRes(0) = 0)
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Sends the low eight bits of the address followed by 255 and returns the raw transfer count,
    ''' which is 1 on success; only then is the reply written into btEepromData. Example: address
    ''' 300 is sent as 44 (300 And 255). Read sends the read-mode command before calling this.
    ''' </summary>
    Private Function ReadEEPROMSingleByte(ByVal lngEepromaddress As Long, ByRef btEepromData As Byte) As Integer
        'Define
        Dim aRawPacket(1) As Byte
        Dim aRawPacketResponse(0) As Byte
        Dim iReturnBytes As Integer

        'Address is lower byte
        aRawPacket(0) = CByte(lngEepromaddress And &HFF)
        aRawPacket(1) = 255

        iReturnBytes = Me.TransferRawPacket(aRawPacket, 2, aRawPacketResponse, 1)

        If iReturnBytes = 1 Then btEepromData = aRawPacketResponse(0)

        Return iReturnBytes

    End Function

    ''' <summary>
    ''' Sends the low address byte and the data byte and expects a two-byte reply of 255, 255 as
    ''' acknowledgement; returns 0 on that, and -1 on a wrong count or any other reply.
    ''' </summary>
    Private Function WriteEEPROMSingleByte(ByVal lngEepromaddress As Long, ByVal btData As Byte) As Integer
        'Define
        Dim aRawPacket(1) As Byte
        Dim aRawPacketResponse(1) As Byte

        'Address is lower byte
        aRawPacket(0) = CByte(lngEepromaddress And &HFF)
        aRawPacket(1) = btData

        'Write
        If Me.TransferRawPacket(aRawPacket, 2, aRawPacketResponse, 2) <> 2 OrElse Not (aRawPacketResponse(0) = 255 And aRawPacketResponse(1) = 255) Then
            Return -1
        End If

        Return 0

    End Function

End Class
End Namespace
