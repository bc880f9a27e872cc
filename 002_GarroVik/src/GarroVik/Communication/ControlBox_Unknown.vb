Imports System.Threading
Imports LOGIC.SharedBase.Devices


Namespace GarroVik.Communication

    ''' <summary>
    ''' In general this class should not be used directly by the user code but the
    '''  <see cref="ICommunicationControlBox"/> interface should be used instead.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class UnknownLogicXControlbox
        Inherits ControlBox

        Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 10
        Private Const TIMEOUT_READ As Integer = 1000
        Private Const TIMEOUT_WRITE As Integer = 1000
        Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 1
        Private Const TRANSFER_RETRIES_DATA As Integer = 1

        '''''''''''''''''''''''''''''''''
        'Controlbox protocol constants
        '''''''''''''''''''''''''''''''''
        Public Const CONTROLBOX_CONFIRMBYTE_LOGIC_S As Byte = &HC3
        Public Const CONTROLBOX_CONFIRMBYTE_LOGIC_K As Byte = &HE9
        Public Const CONTROLBOX_CONFIRMBYTE_CBXi As Byte = &HE7
        Public Const EEPROM_SIZE As Integer = 2048
        Public Const EEPROM_WRITE_1BYTE As Byte = &H14
        Public Const EEPROM_WRITE_2BYTES As Byte = &H15
        Public Const EEPROM_READ_1BYTE As Byte = &H21
        Public Const EEPROM_READ_2BYTES As Byte = &H22
        Public Const CONTROLBOX_UNLOCK As Byte = &H91
        Public Const CONTROLBOX_MASTER_UNLOCK As Byte = &H90
        Public Const EEPROM_WERKAUFTRAG_LOGICS As Integer = 1168
        Public Const EEPROM_SERIAL_LOGICS As Integer = 1170
        Public Const EEPROM_TESTCHECK_LOGICS As Integer = 1173

        ''' <remarks>Used to be 150ms, increased to 1000ms.</remarks>
        Private iTimeoutRead As Integer = 1000
        ''' <remarks>Used to be 150ms, increased to 1000ms.</remarks>
        Private iTimeoutWrite As Integer = 1000
        Private iTransferRetriesRawPacket As Integer = 1
        Private iTransferRetriesData As Integer = 1

        '''''''''''''''''''''''''''''''''''
        ' Variables
        '''''''''''''''''''''''''''''''''''
        ''' <summary>
        ''' Handle to serial interface
        ''' </summary>
        ''' <remarks>Used to be a 'SerialPort'-instance</remarks>
        Protected Friend oSerial As IPortWrapper

        '''''''''''''''''''''''''''''''''
        'Controlbox specific constants
        '''''''''''''''''''''''''''''''''
        Private Shared C_DEBUG_NAME As String = "UNKNOWNLOGICX"
        ''' <summary>
        ''' The controlbox identifier for this type of device.
        ''' </summary>
        ''' <remarks>
        ''' This value mainly used in the inf- file. So do not modify, if not changed also in the inf- file. 
        ''' Also make sure, that the value is a valid XML-Element name 
        '''   according to the rules of <see cref="System.Xml.XmlConvert.VerifyXmlChars"/>.
        ''' </remarks>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "Unknown"
        ''' <summary>
        ''' The enum-value of the controlbox
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = Communication.EnumDevice.UnknownLogicX
        ''' <summary>
        ''' Defines the lowest group to which this device belongs. In case of CBXi it is <see cref="EnumDeviceClass.CBXiDevices"/>
        ''' </summary>
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.LogicXDevices
        ' Serial Connection Properties
        '''''''''''''''''''''''''''''''''

        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call ControlBox.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call ControlBox.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call ControlBox.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String)
            Call ControlBox.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            Call ControlBox.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Overloads Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Call ControlBox.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        Public Property ReadTimeout() As Integer
            Get
                Return iTimeoutRead
            End Get
            Set(ByVal Value As Integer)
                iTimeoutRead = Value
                ' The value is also pushed to the port, but WaitForBytesReceived uses the field,
                ' so this value is what bounds the polled wait.
                oSerial.ReadTimeout = iTimeoutRead
            End Set
        End Property

        Public Property WriteTimeout() As Integer
            Get
                Return iTimeoutWrite
            End Get
            Set(ByVal Value As Integer)
                iTimeoutWrite = Value
                oSerial.WriteTimeout = iTimeoutWrite
            End Set
        End Property

        Public Property TransferRetriesRawPacket() As Integer
            Get
                Return iTransferRetriesRawPacket
            End Get
            Set(ByVal Value As Integer)
                ' Counts extra attempts: 0 means one send per TransferRawPacket call, and a
                ' negative value means nothing is sent.
                iTransferRetriesRawPacket = Value
            End Set
        End Property

        Public Property TransferRetriesData() As Integer
            Get
                Return iTransferRetriesData
            End Get
            Set(ByVal Value As Integer)
                ' Counts extra attempts in TransferData; each attempt runs TransferRawPacket with
                ' its own retries.
                iTransferRetriesData = Value
            End Set
        End Property

        '''''''''''''''''''''''''''''''''
        ' Constructor
        '''''''''''''''''''''''''''''''''
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)

            Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

        End Sub

        ''' <summary>
        ''' Derived classes pass their own device enum and name. The device class is always
        ''' LogicXDevices, and supported products are filled in during construction.
        ''' </summary>
        Protected Sub New(oSerialInterfaceInstance As IPortWrapper, oCBType As EnumDevice, sCBName As String)
            MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)
            oSerial = oSerialInterfaceInstance
            Call InitSupportedProducts()
        End Sub

        Private Sub InitSupportedProducts()
            Dim dcSupportedDeviceNames As New Dictionary(Of String, EnumDevice)
            Dim dicSupportedDeviceType2VariantName As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
            Me.SupportedCBType2ProdInfo = UnknownLogicXControlbox.GetSupportedProducts(dcSupportedDeviceNames, dicSupportedDeviceType2VariantName)
            Me.SupportedDeviceNameEnums = dcSupportedDeviceNames
            Me.SupportedDeviceTypeDeviceVariantDisplayNames = dicSupportedDeviceType2VariantName
        End Sub

        ''' <summary>
        ''' Both ByRef dictionaries are always replaced with new instances. The returned product
        ''' dictionary gets no entries in this class.
        ''' </summary>
        Public Shared Function GetSupportedProducts(ByRef dicSupportedCBNameEnum As Dictionary(Of String, EnumDevice), ByRef dicSupportedCBVariantName As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))) As Dictionary(Of EnumDevice, IControlBox.SProduct)
            Dim dicSupportedCBType2Product As New Dictionary(Of Communication.EnumDevice, IControlBox.SProduct)
            dicSupportedCBVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
            dicSupportedCBNameEnum = New Dictionary(Of String, EnumDevice)

            ' With the ContainsKey guards, if two identifiers are equal the first mapping is kept
            ' instead of Add throwing.
            If Not dicSupportedCBNameEnum.ContainsKey(LogicS.C_CONTROLBOX_IDENTIFIER) Then
                dicSupportedCBNameEnum.Add(LogicS.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LogicS)
            End If
            If Not dicSupportedCBNameEnum.ContainsKey(LogicB.C_CONTROLBOX_IDENTIFIER) Then
                dicSupportedCBNameEnum.Add(LogicB.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LogicB)
            End If
            If Not dicSupportedCBNameEnum.ContainsKey(LogicK.C_CONTROLBOX_IDENTIFIER) Then
                dicSupportedCBNameEnum.Add(LogicK.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.LogicK)
            End If
            If Not dicSupportedCBNameEnum.ContainsKey(CBXi.C_CONTROLBOX_IDENTIFIER) Then
                dicSupportedCBNameEnum.Add(CBXi.C_CONTROLBOX_IDENTIFIER, Communication.EnumDevice.CBXI)
            End If
            'Remove the no longer supported devices
            If dicSupportedCBVariantName.ContainsKey(enInternalProductType.NotDefined) Then
                dicSupportedCBVariantName.Remove(enInternalProductType.NotDefined)
            End If
            If dicSupportedCBVariantName.ContainsKey(enInternalProductType.UNKNOWN) Then
                dicSupportedCBVariantName.Remove(enInternalProductType.UNKNOWN)
            End If
            Return dicSupportedCBType2Product
        End Function

        ' CALCULATE CHECKSUM
        '
        ' the length-byte is not relevant for the checksum calculation
        ' if the data must be sent appear from left to right
        '            0   1   2   3       l  l+1
        ' raw data = b0, b1, b2, b3 ... bl, b0 xor b1 xor ... xor bl
        '
        ' INPUT:  iBytes as Integer          number of bytes to be used for checksum calculation (must be > 0 - no testing is done!)
        '         aData() As Byte            array contains data
        '
        ' OUTPUT: Return Value as Byte       the calculated checksum
        '
        Public Shared Function CalculateCheckSum(ByRef aData() As Byte, ByVal iBytes As Integer) As Byte
            ' XOR of aData(0) through aData(iBytes - 1). With iBytes = 0 the loop does not run and
            ' 0 is returned. Example: &H22, &H80, &H00 gives &HA2.
            Dim i As Integer
            Dim bChecksum As Byte

            bChecksum = 0

            For i = 0 To iBytes - 1
                bChecksum = bChecksum Xor aData(i)
            Next

            Return bChecksum

        End Function
        ' CALCULATE_CRC16
        '
        ' INPUT:  strInput As String      string to be calculated
        '
        ' OUTPUT: Return Value As Integer CRC16
        '

        Public Function CalculateCRC16(ByVal strInput As String) As Integer
            ' CRC-16 with polynomial &H1021 and start value 0. Each character's Asc value is fed
            ' most significant bit first, and only bits 0–7 of each code are used. An empty string
            ' gives 0. Example: a single character with code 1 leaves the register at 0 through
            ' bits 7–1, and bit 0 sets it to &H1021.
            Dim i As Integer
            Dim j As Integer
            Dim iCrcInput As Integer
            Dim lCrcResult As Long
            Dim aBitValue(0 To 7) As Integer

            For i = 0 To 7
                aBitValue(i) = CInt(2 ^ i)
            Next

            lCrcResult = 0&

            For i = 1 To Len(strInput)
                iCrcInput = Asc(Mid(strInput, i, 1))

                For j = 7 To 0 Step -1
                    If ((((lCrcResult And 32768) = 32768) Xor ((iCrcInput And aBitValue(j)) = aBitValue(j)))) Then
                        lCrcResult = ((lCrcResult And &H7FFF&) * 2&) Xor &H1021&
                    Else
                        lCrcResult = ((lCrcResult And &H7FFF&) * 2&)
                    End If
                Next

            Next

            ' Masking with &H7FFF before doubling keeps the register within 0..&HFFFF, so CInt
            ' cannot overflow.
            Return CInt(lCrcResult)

        End Function

        Friend Overrides Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long
            '
            ' Return value: Time waited in ms between call and data arrived or expired timeout, 
            '               -1 in case of error or timeout
            '
            Dim lNow As Long
            ' Now.Ticks counts 100 ns units, so \ 10000 gives milliseconds. The timeout is checked
            ' only after each 10 ms sleep, so the wait can run up to one sleep past iTimeoutRead.
            ' With 0 bytes requested it returns at once.
            lNow = Now.Ticks
            Do Until oSerial.BytesToRead >= iBytesToReceive

                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME)

                ' iTimeoutRead is read on every pass, so the short timeout IsAlive sets through
                ' ReadTimeout applies here too.
                If (((Now.Ticks - lNow) \ 10000&) >= iTimeoutRead) Then
                    Return -1
                End If
            Loop
            Return ((Now.Ticks - lNow) \ 10000&)
        End Function

        ''' <summary>
        ''' Open serial interface
        ''' </summary>
        Public Overrides Function InitSerialInterface() As SCommunicationError
            ' Open port to box

            Try
                With oSerial
                    ' Clear buffers
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    ' Init DTR to deactivated state - if not done than adapter will reset
                    .DtrEnable = False
                    ' Baudrate
                    .BaudRate = 9600
                    ' Par. Bits
                    .Parity = SerialPortWrapper.EParity.Even
                    ' Data Bits
                    .DataBits = 8
                    ' Stop Bits
                    .StopBits = SerialPortWrapper.EStopBits.One

                    ' Timeout
                    .ReadTimeout = iTimeoutRead
                    ' The link runs at 9600 baud, 8 data bits, even parity and 1 stop bit.
                    .WriteTimeout = iTimeoutWrite
                End With

            Catch ex As Exception

                ' Any exception during setup is returned as ERR_COMM_UART_TRANSMISSION instead of
                ' being thrown.
                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1, bTrace:=False)
                Return New SCommunicationError(ECommunicationError.ERR_COMM_UART_TRANSMISSION, ex)

            End Try
            Return New SCommunicationError(0)
        End Function

        ''' <summary>
        ''' Transfer a raw packet on the serial port with the controlbox including retries and timeout control.
        ''' </summary>
        ''' <param name="aPacketToSend">Array which holds the raw data to send</param>
        ''' <param name="iBytesToSend">Number of bytes to be sent</param>
        ''' <param name="aPacketToReceive">Array which holds the raw data to be received</param>
        ''' <param name="iBytesToReceive">Number of bytes to be received</param>
        ''' <returns>Communication error information</returns>
        ''' <remarks>
        ''' Examples:
        ''' COMMAND PACKET FORMAT NO DATA VERSION
        ''' aByteOut(0)                    : prefix/command
        ''' aByteOut(1)                    : xor(b0 : b0+0) checksum
        ''' aByteOut(2)                    : to-node adress
        ''' 
        ''' COMMAND PACKET FORMAT DATA VERSION
        ''' aByteOut(0)                    : prefix/command
        ''' aByteOut(1)                    : length field
        ''' aByteOut(2)                    : from-node adress
        ''' aByteOut(3)                    : to-node adress
        ''' aByteOut(4)                    : data word (0 is LSBYTE)
        ''' aByteOut(4+ meters-1)          : data word 
        ''' aByteOut(5+meters)             : xor(b0 : b0+meters) checksum
        '''
        ''' REPLAY PACKET FOR ALL VERSIONS
        ''' aByteIn(0)                     : ACK (6) / NACK (21)
        ''' aByteIn(1)                     : Length filed for ACK with data or Error code for NACK
        ''' aByteIn(2+meters)              : xor(b0 : b0+meters) checksum
        ''' </remarks>
        ''' <history>
        ''' 19.09.2018 
        '''   - modifications since some unstable writing events on Windows 10
        '''   (> From AP-Tool: try to get connection to Gateway with timeout failed: timeout could not be entered on Wnd10 computer)
        '''   > issue is that we receive many BADEXT packages and need to get a proper answer at least within 30 seconds.
        ''' 06.11.2018
        '''   - QA-181 CBXi: issue creating online parameter tree from EEPROM if CBXi has loaded an old 2.1-DFT-XML file 
        '''     > timeout 200ms seems not always enough to check if the CBXi responds
        '''       > in case it does not respond, an additional read request was angled in, e.g. when reading the first block of the image, it is tried to read the second or third
        '''         block in the timeframe
        '''       > after receiving the two answers, the timeout check is done again, however at this time more answers to the angled requests expire and the ping request
        '''         fails because the CBXi answers with the wrong answers.
        '''       > as a fix without optimizing the whole online parameter reading, the timeout is set to one second, as it is done for CBX and the other devices
        ''' </history>
        Public Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As SCommunicationError

            Dim iBytesReceived As Integer = 0
            Dim iRetryCounter As Integer
            Dim bReceiveTimeout As Boolean = False

            Try
                ' The loop runs iTransferRetriesRawPacket + 1 times. Both buffers are cleared
                ' before every send so that a late reply to an earlier attempt is not read as the
                ' answer to this one.
                For iRetryCounter = 0 To iTransferRetriesRawPacket
                    ' Clear in buffer
                    oSerial.DiscardInBuffer()

                    ' Clear out buffer
                    oSerial.DiscardOutBuffer()

                    ' Send frame to controlbox
                    oSerial.Write(aPacketToSend, 0, iBytesToSend)

                    ' Wait until bytes received from controlbox or timeout
                    If WaitForBytesReceived(iBytesToReceive) >= 0& Then
                        ' Received all data without timeout
                        iBytesReceived = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)
                        ' DoEvents lets queued Windows Forms messages run in the middle of a
                        ' transfer, so UI handlers can execute here before this method returns.
                        System.Windows.Forms.Application.DoEvents()
                        ' A short read tries again. If it was the last attempt and no timeout flag
                        ' is set, the method returns without error but with fewer bytes than
                        ' asked. Callers must therefore compare AffectedDataBytesOrElements with
                        ' the count they expect.
                        If iBytesReceived = iBytesToReceive Then
                            bReceiveTimeout = False
                            Exit For
                        Else
                            Continue For 'try again
                        End If
                    Else
                        ' Timeout
                        bReceiveTimeout = True
                        ShowVerboseDebugMessage("TransferRawPacket(): Receive-timeout of " & iTimeoutRead & "ms exceeded.", iDebugLevel:=0)
                    End If
                Next
                ' A timeout is reported when at least one attempt timed out and no later attempt
                ' read the full count, because a short read does not clear the flag.
                If bReceiveTimeout Then
                    Return New SCommunicationError(ECommunicationError.ERR_COMM_TIMEOUT)
                End If

            Catch ex As Exception

                ShowVerboseDebugMessage(ex, "TransferRawPacket()", -1)
                ' In case of errors set received bytes to 0
                Return New SCommunicationError(ECommunicationError.ERR_COMM_UART_TRANSMISSION, ex)
            End Try
            ' The received byte count travels in AffectedDataBytesOrElements, which TransferData
            ' and the other callers check.
            Return New SCommunicationError(0, iBytesReceived)
        End Function

        ''' <summary>
        ''' Transfer data on the serial port with the controlbox including checking of check sum
        ''' </summary>
        ''' <param name="aDataToSend">Array which holds the data to send</param>
        ''' <param name="iDataBytesToSend">Number of bytes to be sent</param>
        ''' <param name="aDataToReceive">Array which holds the data to be received</param>
        ''' <param name="iDataBytesToReceive">Number of bytes to be received</param>
        ''' <returns>Communication error information</returns>
        ''' <remarks>
        ''' Examples:
        ''' a.) 2 bytes to send, 4 bytes to be received as answer
        '''     aDataToSend.length=2
        '''     aDataToReceive.length=4
        ''' After sending two raw bytes to the controlbox, the controlbox will respond with both
        ''' raw bytes in an inverted order. Additionally a 2-byte-instruction token is added to the front.
        ''' The response to the command (aDataToSend) and the actual response to this command (aDataToReceive),
        ''' will start with the following order (if no error is detected in the comminication hmi < - > controlbox):
        ''' #1: Confirmation byte (<see cref="CONTROLBOX_CONFIRMBYTE_LOGIC_S"/>)
        ''' #2: Content of aDataToSend(1)
        ''' #3: Content of aDataToSend(0)
        ''' 
        ''' b.) 3 bytes to send, 6 bytes to be received as answer
        '''     aDataToSend.length=3
        '''     aDataToReceive.length=6
        ''' The Reply will start with the following order:
        ''' #1: Confirmation byte (<see cref="CONTROLBOX_CONFIRMBYTE_LOGIC_S"/>)
        ''' #2: Content of aDataToSend(2)
        ''' #3: Content of aDataToSend(1)
        ''' #4: Content of aDataToSend(2)
        ''' The MSB-part is only in the response to read-request in the answer, that is why it does not appear as #2.
        ''' The EEPROM_READ-Token (<see cref="EEPROM_READ_2BYTES"/>) appears as first byte in the answer, but is not represented in the sent data.
        ''' </remarks>
        Public Function TransferData(ByRef aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer) As SCommunicationError

            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim aSendPacket(iDataBytesToSend) As Byte
            Dim aReceivePacket() As Byte
            Dim bChecksumError As Boolean = False
            Dim bConfirmByteError As Boolean = False
            Dim bLengthError As Boolean = False
            Dim iRetryCounter As Integer
            Dim iReceiveBytes As Integer


            ' Check parameters
            If iDataBytesToSend < 0 Or iDataBytesToSend > EEPROM_SIZE Then

                ' Counts outside 0..EEPROM_SIZE (2048) are rejected before anything is sent.
                Return New SCommunicationError(ECommunicationError.ERR_COMM_INVALID_PARAMETER)

            End If

            If iDataBytesToReceive < 0 Or iDataBytesToReceive > EEPROM_SIZE Then

                Return New SCommunicationError(ECommunicationError.ERR_COMM_INVALID_PARAMETER)

            End If

            ' Calculate reply packet length
            If iDataBytesToReceive <= 0 Then
                ' No answer from the controlbox expected. ACK will be send from received
                ReDim aReceivePacket(0)
                iReceiveBytes = 0
            Else
                ' The reply is one confirm byte, the data and one checksum byte, so the raw length
                ' is iDataBytesToReceive + 2. Example: a 2-byte read sends 3 + 1 = 4 bytes and
                ' expects 4 + 2 = 6 back.
                ReDim aReceivePacket(iDataBytesToReceive + 1)
                iReceiveBytes = aReceivePacket.Length
            End If

            ' Build packet to send with checksum at the end
            Array.Copy(aDataToSend, aSendPacket, iDataBytesToSend)
            ' The packet is the data plus one XOR checksum byte, so it is iDataBytesToSend + 1
            ' long. Array.Copy throws if aDataToSend is shorter than iDataBytesToSend, and nothing
            ' in this method catches it.
            aSendPacket(iDataBytesToSend) = CalculateCheckSum(aDataToSend, iDataBytesToSend)

            ' Attempt to send to cb and get right result back
            For iRetryCounter = 0 To iTransferRetriesData

                sceComStatus = TransferRawPacket(aSendPacket, aSendPacket.Length, aReceivePacket, iReceiveBytes)

                ' When no reply is expected, the first attempt's status is returned as it is, so
                ' there are no data-level retries and no reply checks.
                If iReceiveBytes = 0 Then

                    ' Receiption of answer is NOT expected so return immediately
                    Return sceComStatus

                End If

                If sceComStatus.AffectedDataBytesOrElements - 2 = iDataBytesToReceive Then

                    bLengthError = False

                    ' Check confirm byte
                    If aReceivePacket(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_S Or aReceivePacket(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_K Or aReceivePacket(0) = CONTROLBOX_CONFIRMBYTE_CBXi Then

                        bConfirmByteError = False

                        ' Check checksum
                        If aReceivePacket(aReceivePacket.Length - 1) = CalculateCheckSum(aReceivePacket, aReceivePacket.Length - 1) Then

                            bChecksumError = False
                            Array.Copy(aReceivePacket, 1, aDataToReceive, 0, sceComStatus.AffectedDataBytesOrElements - 2)
                            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, sceComStatus.AffectedDataBytesOrElements - 2)

                        Else

                            bChecksumError = True
                            ' Fall through to try again

                        End If

                    Else
                        bConfirmByteError = True
                        ShowVerboseDebugMessage("TransferData(): Invalid Confirm-Byte. Received &H" & Hex(aReceivePacket(0)) & ".", iDebugLevel:=0)
                        ' Fall through to try again
                    End If
                Else
                    bLengthError = True
                    ShowVerboseDebugMessage("TransferData(): Invalid raw-data length. Expected " & iDataBytesToReceive + 2 & ", received " & sceComStatus.AffectedDataBytesOrElements & ".", iDebugLevel:=0)
                End If

            Next
            ' Return error code

            If (sceComStatus.IsError) Then
                Return sceComStatus
            End If
            If bLengthError Then
                Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
            End If
            If bConfirmByteError Then
                Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INVALID_CONFIRMBYTE)
            End If
            If bChecksumError Then
                ' A checksum failure is reported as ERR_COMM_INVALID_LOCKED_RESPONSE, the same
                ' code BoxUnlock returns for a bad unlock reply.
                Return New SCommunicationError(ECommunicationError.ERR_COMM_INVALID_LOCKED_RESPONSE)
            End If
            Return sceComStatus
        End Function

        Private Function GetVersionSimple() As String

            Dim retstring As String
            Dim enumretcode As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim aCommandBytes(2) As Byte
            Dim aResponseBytes(3) As Byte

            ' Init
            retstring = Nothing

            ' Read in two bytes
            aCommandBytes(0) = CByte(EEPROM_READ_2BYTES) ' eeprom_read_2bytes
            ' In the byte order Read uses, these two bytes form address &H8000, outside the
            ' 0..2047 range the image methods cover.
            aCommandBytes(1) = &H80  ' address low byte 
            aCommandBytes(2) = &H0   ' address high byte

            enumretcode = TransferData(aCommandBytes, 3, aResponseBytes, 4)

            If Not enumretcode.IsError Then

                'Evaluate read bytes:
                If enumretcode.AffectedDataBytesOrElements = 4 Then
                    ' Check address bytes
                    If (aResponseBytes(0) = aCommandBytes(1)) And (aResponseBytes(1) = aCommandBytes(2)) Then
                        ' TransferData has dropped the confirm byte, so bytes 0–1 echo the address
                        ' and bytes 2–3 hold the data. The string is byte 3, a dot, then byte 2.
                        ' Example: data 80 00 06 02 gives "2.6".
                        retstring = aResponseBytes(3) & "." & aResponseBytes(2)
                    End If
                End If

            End If
            ' Returns Nothing on any failure. VB's = and <> treat Nothing like "", and the checks
            ' in BoxGetLockedState and IsAlive rely on that.
            Return retstring
        End Function

        Private Function GetVersionExtended() As String

            Dim retstring As String
            Dim enumretcode As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim aCommandBytes(2) As Byte
            Dim aResponseBytes(3) As Byte

            ' Init
            retstring = Nothing
            ' Read in two bytes
            aCommandBytes(0) = CByte(EEPROM_READ_2BYTES) ' eeprom_read_2bytes
            aCommandBytes(1) = &H80  ' address low byte 
            aCommandBytes(2) = &H8   ' address high byte

            ' The echo must match before GetVersionSimple is called, so this takes at least two
            ' transfers.
            enumretcode = TransferData(aCommandBytes, 3, aResponseBytes, 4)

            If Not enumretcode.IsError Then

                'Evaluate read byte:
                If enumretcode.AffectedDataBytesOrElements = 4 Then
                    ' Check address bytes
                    If (aResponseBytes(0) = aCommandBytes(1)) And (aResponseBytes(1) = aCommandBytes(2)) Then
                        'first get the simple version format like e.g. 2.6
                        retstring = GetVersionSimple()
                        If retstring <> "" Then
                            Dim iSecretInfo As Integer
                            Dim sSimple() As String = retstring.Split(New Char() {"."c})
                            ' The third part is 0 when byte 2 here equals the second part of the
                            ' simple version, otherwise it is byte 2 itself. Example: "2.6" with
                            ' byte 2 = 6 gives "2.6.0"; with byte 2 = 3 it gives "2.6.3".
                            If CInt(sSimple(1)) = aResponseBytes(2) Then
                                iSecretInfo = 0
                            Else
                                iSecretInfo = aResponseBytes(2)
                            End If
                            '2.6.0
                            retstring &= "." & iSecretInfo
                        End If
                    End If
                End If

            End If
            ' Returns Nothing if either read fails; GetVersion turns that into ERR_COMM_READ. The
            ' string must stay in a form System.Version accepts.
            Return retstring
        End Function

        Public Function WatchdogReset() As SCommunicationError
            Dim aDataToSend(4) As Byte

            ' Init
            aDataToSend(0) = CByte(EEPROM_WRITE_2BYTES) ' Eeprom_Write2Bytes
            aDataToSend(1) = &H80  ' address low byte 
            aDataToSend(2) = &H0   ' address high byte
            aDataToSend(3) = CByte(EEPROM_WRITE_2BYTES) ' Eeprom_Write2Bytes - no parity byte will be expected from queue

            aDataToSend(4) = &HF ' FRAM Watchdog Address

            Call TransferData(aDataToSend, 5, Nothing, 0)
            ' for the watchdog nothing is going to be returned

            ShowVerboseDebugMessage("WatchdogReset(): INFO: START WAITING UNTIL THE BOX IS REBOOTED.", iDebugLevel:=0)

            ' we will wait for 5000ms until the box is up and running again
            Dim lStartTime As Long = Now.Ticks
            Dim bWentOffline As Boolean = False
            ' Polls IsAlive for up to 5000 ms and returns OK with count 1 on the first probe that
            ' reads a version after a probe has failed. A failing probe takes a little over 200 ms (two attempts at 100
            ' ms), so roughly 25 probes fit in the window.
            Do Until ((Now.Ticks - lStartTime) \ 10000&) >= 5000&
                ' after executing the watchdog reset, it is still resonding some ms - wait here until the device goes offline
                If Not IsAlive() Then
                    bWentOffline = True
                ElseIf bWentOffline Then
                    ShowVerboseDebugMessage("WatchdogReset(): INFO: BOX IS NOW REBOOTED.", iDebugLevel:=0)
                    Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, 1) ' device performs a reboot so no data will ever arrive at the reply at
                End If
            Loop

            ShowVerboseDebugMessage("WatchdogReset(): INFO: TIMEOUT WHILE WAITING FOR REBOOT", iDebugLevel:=0)

            Return New SCommunicationError(ECommunicationError.ERR_COMM_TIMEOUT)

        End Function

        Public Function Reset() As SCommunicationError
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)

            ' DataSave runs first, and any error from it returns before the watchdog reset is
            ' sent.
            sceComStatus = DataSave()

            If sceComStatus.IsError Then
                Return sceComStatus
            End If

            sceComStatus = WatchdogReset()

            If sceComStatus.IsError Then
                Return sceComStatus
            End If

            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, 1)

        End Function

        Public Function DataSave() As SCommunicationError
            Dim aDataToSend(4), aDataToReceive(3) As Byte
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)


            ' Init
            aDataToSend(0) = CByte(EEPROM_WRITE_2BYTES) ' Eeprom_Write2Bytes
            aDataToSend(1) = &H80  ' address low byte 
            aDataToSend(2) = &H2   ' address high byte
            aDataToSend(3) = CByte(EEPROM_WRITE_2BYTES) ' Eeprom_Write2Bytes - no parity byte will be expected from queue

            aDataToSend(4) = &HF ' Reset writes back to entpack Commando

            ' Same frame as DataClear except address byte 2 (&H02 here, &H01 there). Of the 4
            ' reply bytes, only byte 1 is checked against that address byte, and a mismatch is
            ' reported as a parity error.
            sceComStatus = TransferData(aDataToSend, 5, aDataToReceive, 4)

            If Not sceComStatus.IsError Then

                If sceComStatus.AffectedDataBytesOrElements = 4 Then

                    If (aDataToReceive(1) = aDataToSend(2)) Then
                        ' The 500 ms wait comes only after a confirmed reply, before success is
                        ' returned.
                        WaitMS(500)
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, sceComStatus.AffectedDataBytesOrElements)
                    Else
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_PARITY_ERROR)
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                End If
            End If
            Return sceComStatus
        End Function

        Public Function DataClear() As SCommunicationError
            Dim aDataToSend(4), aDataToReceive(3) As Byte
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)

            ' Init
            aDataToSend(0) = CByte(EEPROM_WRITE_2BYTES) ' Eeprom_Write2Bytes
            aDataToSend(1) = &H80  ' address low byte 
            aDataToSend(2) = &H1   ' address high byte
            aDataToSend(3) = CByte(EEPROM_WRITE_2BYTES) ' Eeprom_Write2Bytes - no parity byte will be expected from queue

            aDataToSend(4) = &HF ' Reset writes back to entpack Commando

            ' Same checks and wait as DataSave; only the address byte differs.
            sceComStatus = TransferData(aDataToSend, 5, aDataToReceive, 4)

            If Not sceComStatus.IsError Then

                If sceComStatus.AffectedDataBytesOrElements = 4 Then

                    If (aDataToReceive(1) = aDataToSend(2)) Then
                        WaitMS(500)
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, sceComStatus.AffectedDataBytesOrElements)
                    Else
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_PARITY_ERROR)
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                End If
            End If
            Return sceComStatus
        End Function

        ''' <summary>
        ''' Get the locked state of the Logic
        ''' </summary>
        ''' <param name="bLockedState">Upon returning, contains the locked state (true=locked, false=unlocked)</param>
        ''' <returns>True/False, the CommError and the number of bytes read</returns>
        ''' <remarks>Only works from QTP2 v34 on</remarks>
        Public Function BoxGetLockedState(ByRef bLockedState As Boolean) As SCommunicationError

            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim sControlboxVersion As String
            Dim aCommandBytes(2), aResponseBytes(3) As Byte

            'checking the version first, because feature was only added from QTP2 v34 on
            sControlboxVersion = GetVersionSimple()

            ' Nothing from GetVersionSimple also counts as empty here. When the string is not
            ' empty it always has two numeric parts, so Split(...)(1) exists. If the second part
            ' is below 34, the box is reported unlocked without a query. Example: "2.33" gives
            ' unlocked and OK.
            If sControlboxVersion = String.Empty Then
                'failure, could not read version
                Return New SCommunicationError(ECommunicationError.ERR_COMM_READ)
            ElseIf CInt(sControlboxVersion.Split(New Char() {"."c})(1)) < 34 Then

                bLockedState = False
                Return New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            End If

            ' Init structures
            aCommandBytes(0) = CByte(EEPROM_READ_2BYTES) ' eeprom_read_2bytes
            aCommandBytes(1) = &H80  ' address low byte 
            aCommandBytes(2) = &H7   ' address high byte

            sceComStatus = TransferData(aCommandBytes, 3, aResponseBytes, 4)

            If Not sceComStatus.IsError Then

                'Evaluate read byte
                If sceComStatus.AffectedDataBytesOrElements = 4 Then
                    ' Check address bytes
                    If ((aResponseBytes(0) = aCommandBytes(1)) And (aResponseBytes(1) = aCommandBytes(2))) Then
                        ' The lock flag is bit 3 (&H08) of the first data byte. Example: &H0C is
                        ' locked, &H04 is not.
                        If (aResponseBytes(2) And 8) = 8 Then
                            bLockedState = True
                        Else
                            bLockedState = False
                        End If
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, sceComStatus.AffectedDataBytesOrElements)
                    End If
                End If
            End If

            ' Return error code
            Return sceComStatus
        End Function

        Public Function BoxUnlock(ByRef bLockedState As Boolean, ByVal strPassword As String) As SCommunicationError
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim aTransmitBytes(3), aResponseBytes(3) As Byte
            Dim iCRC16Code As Integer

            ' Get lock state
            sceComStatus = BoxGetLockedState(bLockedState)
            ' A failed first lock-state read ends the call before any unlock frame is sent. On
            ' firmware below 34 that read reports unlocked without a query, and the unlock frame
            ' is still sent.
            If sceComStatus.IsError Then Return sceComStatus

            ' Calculate CRC16 code
            iCRC16Code = CalculateCRC16(strPassword)

            aTransmitBytes(0) = CByte(CONTROLBOX_UNLOCK) ' unlock
            ' BitConverter is little-endian here, so index 1 is bits 8–15 of the CRC and index 0
            ' is bits 0–7. The CRC never exceeds &HFFFF, so nothing is lost.
            aTransmitBytes(1) = System.BitConverter.GetBytes(iCRC16Code)(1)  ' CRC16 code high byte
            aTransmitBytes(2) = System.BitConverter.GetBytes(iCRC16Code)(0)  ' CRC16 code low byte
            ' This is a raw frame, so the checksum is added by hand as the XOR of the first three
            ' bytes. Example: a one-character password with code 1 gives CRC &H1021, bytes 91 10
            ' 21 and checksum &HA0.
            aTransmitBytes(3) = CalculateCheckSum(aTransmitBytes, 3)  ' Checksum

            ' Send unlock command and get acknowledge code confirming activation of unlock and last command byte
            sceComStatus = TransferRawPacket(aTransmitBytes, 4, aResponseBytes, 4)

            If Not sceComStatus.IsError Then

                ' Evaluate received byte
                If sceComStatus.AffectedDataBytesOrElements = 4 Then

                    ' Check parity / checksum
                    If aResponseBytes(3) = CalculateCheckSum(aResponseBytes, 3) Then

                        ' Check address bytes
                        If (aResponseBytes(1) = aTransmitBytes(1)) And (aResponseBytes(2) = aTransmitBytes(2)) Then

                            ' Bytes 1 and 2 of the reply must echo the CRC bytes; byte 0 is not
                            ' checked. bLockedState is then overwritten by a fresh read.
                            Return BoxGetLockedState(bLockedState)

                        End If
                    End If

                    ' Invalid response - presumeably device is locked
                    Return New SCommunicationError(ECommunicationError.ERR_COMM_INVALID_LOCKED_RESPONSE)

                End If
            End If

            ' Return error code
            Return sceComStatus

        End Function

        Public Function BoxMasterUnlock(ByRef bLockedState As Boolean) As SCommunicationError
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim aTransmitBytes(3), aResponseBytes(0) As Byte

            ' Get lock state
            sceComStatus = BoxGetLockedState(bLockedState)
            If sceComStatus.IsError Then Return sceComStatus

            aTransmitBytes(0) = CByte(CONTROLBOX_MASTER_UNLOCK) ' master unlock
            aTransmitBytes(1) = &H0    ' CRC16 code zero because no CRC16 code needed for Master Unlock
            aTransmitBytes(2) = &H0    ' CRC16 code zero because no CRC16 code needed for Master Unlock
            ' With both CRC bytes at 0, the checksum equals the command byte, &H90.
            aTransmitBytes(3) = CalculateCheckSum(aTransmitBytes, 3)  ' Checksum

            ' Send unlock command with no reply
            sceComStatus = TransferRawPacket(aTransmitBytes, 4, aResponseBytes, 0)


            ' No reply is read, so success here only means the frame was written. The lock-state
            ' read afterwards is the only check. OK is returned even if the box is still locked,
            ' so callers must inspect bLockedState.
            If sceComStatus.IsError Then Return sceComStatus

            ' Get lock state
            sceComStatus = BoxGetLockedState(bLockedState)
            If sceComStatus.IsError Then Return sceComStatus

            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK)

        End Function

        Public Function GetControlboxName() As String

            Dim retstring As String
            Dim enumretcode As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim aCommandBytes(3), aResponseBytes(5) As Byte
            Dim iChecksum As Byte

            ' Init
            retstring = Nothing

            aCommandBytes(0) = CByte(EEPROM_READ_2BYTES) ' eeprom_read_2bytes
            aCommandBytes(1) = &H80  ' address low byte 
            aCommandBytes(2) = &H0   ' address high byte
            aCommandBytes(3) = CalculateCheckSum(aCommandBytes, 3) ' Checksum


            ' Raw read of the same word as GetVersionSimple. It bypasses TransferData so the
            ' confirm byte is kept, because that byte identifies the model. Only
            ' TransferRawPacket's retries apply.
            enumretcode = TransferRawPacket(aCommandBytes, 4, aResponseBytes, 6)

            If Not enumretcode.IsError Then
                If enumretcode.AffectedDataBytesOrElements = 6 Then
                    ' Check parity / checksum
                    iChecksum = CalculateCheckSum(aResponseBytes, 5)
                    If (aResponseBytes(5) = iChecksum) Then
                        ' Check address bytes
                        If ((aResponseBytes(1) = aCommandBytes(1)) And (aResponseBytes(2) = aCommandBytes(2))) Then
                            If aResponseBytes(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_K Then
                                retstring = "LogicK"
                            ElseIf (aResponseBytes(0) = CONTROLBOX_CONFIRMBYTE_CBXi) Then
                                retstring = "CBX-i"
                            ElseIf aResponseBytes(0) = CONTROLBOX_CONFIRMBYTE_LOGIC_S Then
                                'device info (byte 4): (values were seen: 3, 4, 5), 
                                ' The codes for LogicS and LogicB are very near together.
                                Select Case aResponseBytes(4)
                                    ' Byte 4 is the byte GetVersionSimple shows as the first
                                    ' version part.
                                    Case 3
                                        retstring = "LogicS"
                                    Case 5
                                        retstring = "LogicB"
                                    Case Else
                                        retstring = "Unknown-LogicS"
                                End Select
                            Else
                                retstring = "Unknown"
                            End If
                        End If
                    End If
                End If
            End If
            ' Returns Nothing on any failure; an unrecognized confirm byte gives "Unknown" rather
            ' than Nothing.
            Return retstring
        End Function

        ''' <summary>
        ''' Clears the full EEPROM image of the controlbox
        ''' </summary>
        Public Function MemoryClear() As SCommunicationError
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim iCount As Integer
            Dim abyData(1) As Byte

            ' Clear buffer
            abyData(0) = &HFF
            abyData(1) = &HFF
            iCount = 0

            Do

                ' 1024 two-byte writes of &HFF cover addresses 0..2047. The first failure returns
                ' at once, and the pairs already written stay cleared.
                sceComStatus = Write(abyData, iCount, 2)

                If sceComStatus.IsError Then
                    Return sceComStatus
                End If

                If sceComStatus.AffectedDataBytesOrElements <> 2 Then
                    Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                End If

                iCount = iCount + 2

            Loop Until iCount > EEPROM_SIZE - 1

            ' Return data
            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, EEPROM_SIZE)

        End Function

        ''' <summary>
        ''' Loads the full EEPROM image of the controlbox
        ''' </summary>
        ''' <param name="aImageBuffer">Contents of EEPROM</param>
        Public Function MemoryGetImage(ByRef aImageBuffer() As Byte) As SCommunicationError
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim iCount As Integer
            Dim abyData(1) As Byte
            Dim abEEPromData(EEPROM_SIZE - 1) As Byte

            iCount = 0

            Do
                ' 1024 two-byte reads go into a local buffer. aImageBuffer is replaced only after
                ' all 2048 bytes are read, so on failure the caller's array is untouched.
                sceComStatus = Read(abyData, iCount, 2)

                If sceComStatus.IsError Then
                    Return sceComStatus
                End If

                If sceComStatus.AffectedDataBytesOrElements = 2 Then
                    Array.Copy(abyData, 0, abEEPromData, iCount, 2)
                Else
                    Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                End If

                iCount = iCount + 2

            Loop Until iCount > EEPROM_SIZE - 1

            aImageBuffer = abEEPromData

            ' Return data

            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, EEPROM_SIZE)
        End Function

        Public Overrides Function Connect() As SCommunicationError
            ' InitSerialInterface runs here and again inside IsAlive. The box counts as online
            ' only if a version word can be read.
            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)

            ' Init serial port
            sceComStatus = InitSerialInterface()

            ' Init error occured
            If sceComStatus.IsError Then
                Return sceComStatus
            End If

            ' CHECK IF control box is online
            If Not IsAlive() Then
                Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_OFFLINE)
            End If

            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK)

        End Function

        ''' <summary>
        ''' Does Nothing!
        ''' </summary>
        Public Overrides Function Disconnect() As SCommunicationError
            ' The port is left as it is.
            ShowVerboseDebugMessage("Disconnect(): This function is not used by LogicS and therefore not implemented.", -1)
            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK)
        End Function

        ''' <summary>
        ''' Sends a raw command to the interface board of the controlbox.
        ''' </summary>
        ''' <param name="aPacketToSend">Array of bytes to send as raw command</param>
        ''' <param name="iBytesToSend">Number of bytes to send as raw command</param>
        ''' <param name="aPacketToReceive">Array of bytes to receive as raw answer</param>
        ''' <param name="iBytesToReceive">Number of bytes to receive as raw answer</param>
        ''' <returns>Communication error information</returns>
        ''' <remarks>
        ''' Older namings for this method were "RawCommand" or "CommandRawBytes".
        ''' </remarks>
        Friend Overrides Function Command(ByRef aPacketToSend As Byte(), ByVal iBytesToSend As Integer, ByRef aPacketToReceive As Byte(), ByVal iBytesToReceive As Integer) As SCommunicationError
            ' The packet goes straight to TransferRawPacket, so the caller must append its own
            ' checksum and check the reply's.
            Return TransferRawPacket(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive)
        End Function


        Public Overrides Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As SCommunicationError

            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim l As Long
            Dim bExtraByte As Boolean = False
            Dim aCommandBytes(2), aResponseBytes(3) As Byte
            Dim iByteCounter As Integer = 0

            ' Check if odd number of bytes to be read
            If ((iBytesToRead Mod 2) <> 0) Then
                bExtraByte = True
                iBytesToRead = iBytesToRead - 1
            End If

            ' Read in two bytes

            For l = lAddress To lAddress + iBytesToRead - 1 Step 2

                aCommandBytes(0) = CByte(EEPROM_READ_2BYTES) ' eeprom_read_2bytes
                ' BitConverter is little-endian here, so the first address byte sent is bits 8–15
                ' of l and the second is bits 0–7. Bits above 15 are dropped. Example: l = &H0123
                ' sends &H01, then &H23.
                aCommandBytes(1) = System.BitConverter.GetBytes(l)(1)  ' address low byte 
                aCommandBytes(2) = System.BitConverter.GetBytes(l)(0)  ' address high byte

                sceComStatus = TransferData(aCommandBytes, 3, aResponseBytes, 4)

                If Not sceComStatus.IsError Then

                    If sceComStatus.AffectedDataBytesOrElements = 4 Then

                        ' Check address bytes
                        If ((aResponseBytes(0) = aCommandBytes(1)) And (aResponseBytes(1) = aCommandBytes(2))) Then

                            'Evaluate read bytes
                            ' QTP2 Processor is lowbyte - highbyte Processor
                            aReadData(iByteCounter) = aResponseBytes(2)
                            aReadData(iByteCounter + 1) = aResponseBytes(3)

                        Else
                            Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_PARITY_ERROR)
                        End If

                        ' Set byte counter to next position
                        iByteCounter = iByteCounter + 2

                    Else
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                    End If

                Else
                    Return sceComStatus
                End If

            Next

            If bExtraByte Then

                aCommandBytes(0) = CByte(EEPROM_READ_1BYTE) ' eeprom_read_1bytes
                aCommandBytes(1) = System.BitConverter.GetBytes(l)(1)  ' address low byte
                aCommandBytes(2) = System.BitConverter.GetBytes(l)(0)  ' address high byte
                sceComStatus = TransferData(aCommandBytes, 3, aResponseBytes, 3)

                If Not sceComStatus.IsError Then
                    'Evaluate read byte
                    If sceComStatus.AffectedDataBytesOrElements = 3 Then
                        'Check
                        If ((aResponseBytes(0) = aCommandBytes(1)) And (aResponseBytes(1) = aCommandBytes(2))) Then
                            ' QTP2 Processor is lowbyte - highbyte Processor
                            aReadData(iByteCounter) = aResponseBytes(2)
                            iByteCounter = iByteCounter + 1
                        Else
                            Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_PARITY_ERROR)  ' Checksum error or wrong address error
                        End If

                    Else
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                    End If

                Else
                    Return sceComStatus
                End If

            End If
            ' All data read successfully

            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, iByteCounter)
        End Function

        ''' <summary>
        ''' Writes data to the EEPROM of the LogicX controlBox
        ''' </summary>
        ''' <param name="aWriteData">Array of bytes to be written</param>
        ''' <param name="lAddress">Start address on EEPROM</param>
        ''' <param name="iBytesToWrite">Byte-amount to be written</param>
        Public Overrides Function Write(ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As SCommunicationError

            Dim sceComStatus As New SCommunicationError(ECommunicationError.ERR_COMM_OK)
            Dim l As Long
            Dim bExtraByte As Boolean = False
            Dim aCommandBytes(4), aResponseBytes(2) As Byte
            Dim iByteCounter As Integer = 0

            ' Check if odd number of bytes to be written
            If ((iBytesToWrite Mod 2) <> 0) Then
                bExtraByte = True
                iBytesToWrite = iBytesToWrite - 1
            End If

            ' Write 2 bytes
            For l = lAddress To lAddress + iBytesToWrite - 1 Step 2

                aCommandBytes(0) = CByte(EEPROM_WRITE_2BYTES) ' eeprom_write_2bytes
                aCommandBytes(1) = System.BitConverter.GetBytes(l)(1)  ' address low byte 
                aCommandBytes(2) = System.BitConverter.GetBytes(l)(0)  ' address high byte
                ' Data bytes are taken at offset l - lAddress, so aWriteData(0) goes to lAddress.
                ' aWriteData must hold at least iBytesToWrite bytes.
                aCommandBytes(3) = aWriteData(CInt(l - lAddress))  ' data low byte     
                aCommandBytes(4) = aWriteData(CInt(l + 1 - lAddress))  ' data high byte            

                ' The single reply data byte must echo the second address byte sent (bits 0–7 of
                ' l), otherwise a parity error is returned. Bytes written before a failure stay
                ' written.
                sceComStatus = TransferData(aCommandBytes, 5, aResponseBytes, 1)
                If Not sceComStatus.IsError Then
                    ' Evaluate read byte(s)
                    If sceComStatus.AffectedDataBytesOrElements = 1 Then

                        ' Check parity / checksum
                        If (aResponseBytes(0) = aCommandBytes(2)) Then
                            iByteCounter = iByteCounter + 2
                        Else
                            Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_PARITY_ERROR)
                        End If

                    Else
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                    End If

                Else
                    Return sceComStatus
                End If

            Next

            ' In case of odd number of bytes to be written, write last one byte
            If bExtraByte Then

                ' As in Read, after the loop l is the first address past the pairs. An odd last
                ' byte uses a 4-byte command with one data byte.
                aCommandBytes(0) = CByte(EEPROM_WRITE_1BYTE) ' eeprom_write_1byte
                aCommandBytes(1) = System.BitConverter.GetBytes(l)(1)  ' address low byte 
                aCommandBytes(2) = System.BitConverter.GetBytes(l)(0)  ' address high byte
                aCommandBytes(3) = aWriteData(CInt(l - lAddress))  ' data low byte     

                sceComStatus = TransferData(aCommandBytes, 4, aResponseBytes, 1)

                If Not sceComStatus.IsError Then

                    ' Evaluate read byte
                    If sceComStatus.AffectedDataBytesOrElements = 1 Then

                        ' Check parity / checksum
                        If (aResponseBytes(0) = aCommandBytes(2)) Then
                            iByteCounter = iByteCounter + 1
                        Else
                            ' Wrong parity / checksum
                            Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_PARITY_ERROR)
                        End If

                    Else
                        ' Wrong number of bytes read
                        Return New SCommunicationError(ECommunicationError.ERR_COMM_CONTROLBOX_INTERNAL_TRANSMISSION)
                    End If

                Else
                    ' Synchronous write failed
                    Return sceComStatus
                End If

            End If

            ' All data written successfully
            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, iByteCounter)

        End Function

        Public Overrides Function IsOnline() As Boolean

            ' CHECK IF control box is online
            Return IsAlive()

        End Function


        Public Overrides Function IsAlive() As Boolean

            ' Init serial port
            Try
                Call InitSerialInterface()
            Catch ex As Exception
                ' No control unit found because port is not opendata
                Return False
            End Try

            Dim lPrevReadTimeout As Integer = ReadTimeout
            Dim iTransferRetriesRawPacketOld As Integer = TransferRetriesRawPacket
            Dim iTransferRetriesDataOld As Integer = TransferRetriesData

            ' Set short timeout
            Try
                ' Setting the property also sets iTimeoutRead, which WaitForBytesReceived polls
                ' against, so the probe waits 100 ms instead of the normal timeout.
                ReadTimeout = TIMEOUT_CONNECTION_CHECK
            Catch ex As Exception
                Return False
            End Try
            ' Attempt only once
            TransferRetriesRawPacket = 0
            ' 0 extra raw attempts and 1 extra data attempt give at most two frames. These
            ' settings apply to the whole instance until they are restored, so any other transfer
            ' on this object meanwhile uses them too.
            TransferRetriesData = 1

            ' Get version simple format
            Dim strVersion As String = GetVersionSimple()

            ' Restore to original settings
            Try
                ReadTimeout = lPrevReadTimeout
            Catch ex As Exception
                Return False
            End Try

            TransferRetriesRawPacket = iTransferRetriesRawPacketOld
            TransferRetriesData = iTransferRetriesDataOld
            ' Nothing from GetVersionSimple compares equal to "" here.
            If strVersion <> "" Then
                Return True
            End If
            Return False
        End Function

        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError

            Dim sVersion As String
            Dim sName As String

            ' The version is read first, then the name, which takes at least three transfers.
            ' Nothing from either gives ERR_COMM_READ.
            sVersion = GetVersionExtended()
            If sVersion Is Nothing Then
                Return New SCommunicationError(ECommunicationError.ERR_COMM_READ)
            End If

            sName = GetControlboxName()
            If sName Is Nothing Then
                Return New SCommunicationError(ECommunicationError.ERR_COMM_READ)
            End If
            SVersionInfo.FactoryConfigVersion = New System.Version(0, 0, 0, 0)
            SVersionInfo.AdaptiveConfigVersion = New System.Version(0, 0, 0, 0)
            SVersionInfo.UserCMDProtocolVersion = New System.Version(0, 0)                'does not exist for logics
            SVersionInfo.BootloaderVersion = New System.Version(0, 0, 0, 0)               'does not exist for logics
            SVersionInfo.DiagVersion = New System.Version(0, 0, 0, 0)                     'does not exist for logics
            SVersionInfo.SendAddress = New Byte() {} 'does not exist for logics
            SVersionInfo.ReceiveAddress = New Byte() {} 'does not exist for logics
            SVersionInfo.NetworkNodeIdentification = New IControlBox.SNetworkNodeIdentification
            SVersionInfo.CANDevice = False
            SVersionInfo.BusType = IControlBox.EnumBUSType.UART
            SVersionInfo.DongleSupport = False
            SVersionInfo.ShowSecretLevel = False
            SVersionInfo.DeviceClass = EnumDeviceClass.LogicXDevices
            ' System.Version parses the "a.b.c" string from GetVersionExtended. ConfigVersion
            ' below refers to this same Version object.
            SVersionInfo.FirmwareVersion = New System.Version(sVersion)
            SVersionInfo.SecretLevel = 0                                                  'does not exist for logics 
            SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion                      'for LogicS ConfigVersion=FirmwareVersion
            SVersionInfo.DeviceName = sName
            SVersionInfo.DisplayName = sName
            SVersionInfo.CustomStationID = ""
            SVersionInfo.DeviceType = "Control-Unit"
            SVersionInfo.ProductVariant = enInternalProductVariant.STANDARD                              'only LogicX standard variant
            SVersionInfo.ProductLine = EnumProductLine.OFFICE
            SVersionInfo.FirmwarePlatformType = EnumFWPlatformType.OFFICE
            SVersionInfo.AdditionalInfo = ""
            SVersionInfo.MFChannels = 0                                                   'does not exist for logics
            SVersionInfo.PWMChannels = 0                                                  'does not exist for logics
            SVersionInfo.SensorEnabled = False                                            'does not exist for logics
            SVersionInfo.ModuleSupport = False                                           'does not exist for logics
            SVersionInfo.BLEFirmwareVersion = New System.Version(0, 0, 0, 0)
            SVersionInfo.WIFIFirmwareVersion = New System.Version(0, 0, 0, 0) 'even CBXi does not have this info
            SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem)


            Call ControlBox.SetDeviceDisplayName(Me, SVersionInfo)

            ShowVerboseDebugMessage("GetVersion() is not fully implemented yet!", iDebugLevel:=-1)
            ' Stored only after the display name has been set.
            MyBase.ControlboxVersionInfo = SVersionInfo

            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK)
        End Function

        Public Overrides Function GetChecksum(ByRef EChecksumType As IControlBox.EnumChecksumType, ByRef lCalculatedChecksum As Long, ByVal lAddress As Long, ByVal lBlockSize As Long) As SCommunicationError
            ShowVerboseDebugMessage("GetChecksum(): This function is not used by LogicS and therefore not implemented.", -1)
            ' Returns OK with 0 and leaves both ByRef arguments as they were.
            Return New SCommunicationError(ECommunicationError.ERR_COMM_OK, 0)
        End Function

        ''' <summary>
        ''' Commits by a full Reset: DataSave, then WatchdogReset, which can wait up to 5000 ms.
        ''' </summary>
        Public Overrides Function ParameterCommit(ByVal bAvoidS0 As Boolean) As SCommunicationError
            'For LogicX there is no Parameter commit command, instead a reset is made
            Return Reset()
        End Function


    End Class

End Namespace
