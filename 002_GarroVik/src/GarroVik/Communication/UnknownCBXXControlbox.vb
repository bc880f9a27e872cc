Namespace GarroVik.Communication
    ''' <summary>
    ''' This class implements a generic LOGIC CBXX-Communication-Interface.
    ''' For detailed description of CBXX-protocol please refer to LOGIC document #SW_Kommunikation_LOGIC_allgemein.doc.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class UnknownCBXXControlbox
        Inherits ControlBox

        'When using this API in multithreading environment with polling enabled set this wait time (Thread.Sleep(...)) e.g. to 2000.
        Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 10

        'Original timeout values are: 2000/2000.
        Private Const TIMEOUT_READ As Integer = 1000
        Private Const TIMEOUT_WRITE As Integer = 1000

        'Define maximum time to wait for controlbox responses to a simple controlbox presence check.
        Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100

        ''' <summary>
        ''' Each count is the number of repeats after the first attempt, so 3 means four tries.
        ''' </summary>
        Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 3
        Private Const TRANSFER_RETRIES_DATA As Integer = 3

        'Public const to hold definitions in one place.
        'EcoSTART (and probably others) realizes incompatibilities in CBXX's behaviour if EEPROM memory mode is altered. So any kind of
        'memory mode manipulation is forbidden.

        'Public constants to hold definitions in one place.
        Public Const CONTROLBOX_CONFIRMBYTE_CBX As Byte = &H0     'Confirm byte of CBX - same function as in input modul??!!

        ''' <summary>
        ''' Bounds the byte counts TransferData accepts and the address range that MemoryClear and
        ''' MemoryGetImage walk.
        ''' </summary>
        Public Const EEPROM_SIZE As Integer = 2048
        Public Const EEPROM_WRITE_1BYTE As Byte = &H14    'Function code of CBX 1byte write commands
        Public Const EEPROM_WRITE_2BYTES As Byte = &H15   'Function code of CBX 2byte write commands
        Public Const EEPROM_READ_1BYTE As Byte = &H21     'Function code of CBX 1byte read commands
        Public Const EEPROM_READ_2BYTES As Byte = &H22    'Function code of CBX 2byte read commands

        'Public Constants specifiying the unlock command codes
        Public Const CONTROLBOX_UNLOCK As Byte = &H91
        Public Const CONTROLBOX_MASTER_UNLOCK As Byte = &H90

        'Public constants which are EEPROM-addresses!
        Public Const EEPROM_WERKAUFTRAG_CBX As Byte = &HFA
        Public Const EEPROM_SERIAL_CBX As Byte = &HFC
        Public Const EEPROM_TESTCHECK_CBX As Byte = &HFF

        'Debug definition
        Private Shared C_DEBUG_NAME As String = "UNKNOWNCBXX"

        'Fixed communication definitions for LOGIC-Device.
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "Unknown"
        Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.UnknownCBXX 'Define the controlbox type enum.
        Friend Shared C_DEVICECLASS_TYPE As Communication.EnumDeviceClass = Communication.EnumDeviceClass.CBXxDevices

        ''' <summary>
        '''    Show debug-message.
        ''' </summary>
        ''' <param name="s"></param>
        ''' <param name="iDebugLevel"></param>
        ''' <remarks></remarks>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        ''' <summary>
        '''    Show debug-message.
        ''' </summary>
        ''' <param name="s"></param>
        ''' <param name="b"></param>
        ''' <remarks></remarks>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        ''' <summary>
        '''    Show debug-message.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="s"></param>
        ''' <remarks></remarks>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        ''' <summary>
        '''    Show debug-message.
        ''' </summary>
        ''' <param name="s"></param>
        ''' <remarks></remarks>
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String)
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        ''' <summary>
        '''    Show debug-message.
        ''' </summary>
        ''' <param name="s"></param>
        ''' <param name="b"></param>
        ''' <remarks></remarks>
        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        ''' <summary>
        '''    Show debug-message.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="s"></param>
        ''' <remarks></remarks>
        Private Overloads Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        ''' <summary>
        '''    Get/set serial port read timeout in ms.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ReadTimeout() As Integer
            Get
                Return (iTimeoutRead)
            End Get
            Set(ByVal Value As Integer)
                ' The field also drives WaitForBytesReceived, so the change applies to the polling
                ' loop as well as the port.
                Me.iTimeoutRead = Value
                ' Writing through to the port makes the change take effect without running
                ' InitSerialInterface again.
                Me.oSerial.ReadTimeout = iTimeoutRead
            End Set
        End Property

        ''' <summary>
        '''    Get/set serial port write timeout in ms.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property WriteTimeout() As Integer
            Get
                Return (Me.iTimeoutWrite)
            End Get
            Set(ByVal Value As Integer)
                Me.iTimeoutWrite = Value
                Me.oSerial.WriteTimeout = Me.iTimeoutWrite
            End Set
        End Property

        ''' <summary>
        '''    Get/set number of transfer retries on raw-packet level.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TransferRetriesRawPacket() As Integer
            Get
                Return (iTransferRetriesRawPacket)
            End Get
            Set(ByVal Value As Integer)
                ' This counts repeats after the first attempt, so 0 still sends once.
                Me.iTransferRetriesRawPacket = Value
            End Set
        End Property

        ''' <summary>
        '''    Get/set number of transfer retries on data level.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TransferRetriesData() As Integer
            Get
                Return (iTransferRetriesData)
            End Get
            Set(ByVal Value As Integer)
                Me.iTransferRetriesData = Value
            End Set
        End Property

        'Private variables
        Private iTimeoutRead As Integer = TIMEOUT_READ
        Private iTimeoutWrite As Integer = TIMEOUT_WRITE

        Private iTransferRetriesRawPacket As Integer = TRANSFER_RETRIES_RAW_PACKET
        Private iTransferRetriesData As Integer = TRANSFER_RETRIES_DATA

        'Hold the serial communication interface for LOGIC control devices.
        Protected Friend oSerial As IPortWrapper

        ''' <summary>
        ''' The "real" CBXX uses only the CBXX protocol interface class! So all communication functions are implemented here!
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            ' Uses the UnknownCBXX enum and identifier.
            MyClass.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        ''' <summary>
        ''' Lets a derived class pass its own device enum and name while sharing the serial handling
        ''' here.
        ''' </summary>
        Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal oCBType As Communication.EnumDevice, ByVal sCBName As String)
            MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)
            Me.oSerial = oSerialInterfaceInstance
            InitSupportedProducts()
        End Sub

        Private Sub InitSupportedProducts()
            Dim dicSupportedCBNames As New Dictionary(Of String, Communication.EnumDevice)
            Dim dicSupportedCBVariants As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

            ' The locals are passed ByRef and come back replaced, so the assignments below must
            ' follow this call.
            Me.SupportedCBType2ProdInfo = GetSupportedProducts(dicSupportedCBNames, dicSupportedCBVariants)

            Me.SupportedDeviceNameEnums = dicSupportedCBNames
            Me.SupportedDeviceTypeDeviceVariantDisplayNames = dicSupportedCBVariants
        End Sub

        ''' <summary>
        '''    Return a list of supported device-Types
        ''' </summary>
        ''' <param name="dicSupportedCBNameEnum"></param>
        ''' <param name="dicSupportedCBVariantName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetSupportedProducts(ByRef dicSupportedCBNameEnum As Dictionary(Of String, Communication.EnumDevice), _
                                                    ByRef dicSupportedCBVariantName As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))) As Dictionary(Of Communication.EnumDevice, IControlBox.SProduct)
            Dim dicGetListOfSupportedProducts As New Dictionary(Of Communication.EnumDevice, IControlBox.SProduct)

            ' Both ByRef arguments are replaced with new dictionaries, so the instances a caller
            ' passes in are never filled.
            dicSupportedCBVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
            dicSupportedCBNameEnum = New Dictionary(Of String, Communication.EnumDevice)

            ' The name map holds the identifiers of CBX1 and CBX2, mapped to their EnumDevice
            ' values.
            If Not dicSupportedCBNameEnum.ContainsKey((CBX1.C_CONTROLBOX_IDENTIFIER)) Then
                dicSupportedCBNameEnum.Add((CBX1.C_CONTROLBOX_IDENTIFIER), Communication.EnumDevice.CBX1)
            End If
            If Not dicSupportedCBNameEnum.ContainsKey((CBX2.C_CONTROLBOX_IDENTIFIER)) Then
                dicSupportedCBNameEnum.Add((CBX2.C_CONTROLBOX_IDENTIFIER), Communication.EnumDevice.CBX2)
            End If
            If dicSupportedCBVariantName.ContainsKey(enInternalProductType.NotDefined) Then
                dicSupportedCBVariantName.Remove(enInternalProductType.NotDefined)
            End If
            If dicSupportedCBVariantName.ContainsKey(enInternalProductType.UNKNOWN) Then
                dicSupportedCBVariantName.Remove(enInternalProductType.UNKNOWN)
            End If


            Return dicGetListOfSupportedProducts

        End Function

        ''' <summary>
        '''    Check if CBXX does response with desired number of bytes. Function wait for a given
        '''    amount of time for reception of requested number of bytes. If iBytesToReceive bytes
        '''    were received within iTimeoutRead, function return elapsed time in ms. If timeout was
        '''    exceeded, -1 is returned.
        ''' </summary>
        ''' <param name="iBytesToReceive"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Overrides Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long

            Dim lStartTime As Long     'Store start time.
            Dim lDuration As Long      'Store current duration.

            lStartTime = Now.Ticks

            While oSerial.BytesToRead < iBytesToReceive

                ' The timeout is checked only after each sleep, so the wait can run past
                ' iTimeoutRead by up to RECEIVE_THREAD_SLEEP_TIME.
                System.Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME)

                ' Ticks count 100 ns units, so dividing by 10000 gives milliseconds. For example,
                ' 25,000,000 ticks is 2500 ms.
                lDuration = (Now.Ticks - lStartTime) \ 10000
                If lDuration >= iTimeoutRead Then
                    'Timeout exceeded.
                    Return -1
                End If

            End While

            Return ((Now.Ticks - lStartTime) \ 10000)

        End Function

        ''' <summary>
        '''    The InitSerialInterface method initializes the serial interface to communicate with the LOGIC control device.
        ''' </summary>
        ''' <returns>OK in case of success, otherwise a corresponding error object.</returns>
        ''' <remarks></remarks>
        Public Overrides Function InitSerialInterface() As SCommunicationError

            Try
                With oSerial
                    ' Pending bytes are dropped before the settings change, so nothing from a
                    ' previous session is read as a reply.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()

                    'Prepare serial COM-Port.
                    .DtrEnable = True
                    .ParityReplace = 0
                    ' The port uses 9600 baud, 8 data bits, even parity and one stop bit. The box
                    ' must use the same framing.
                    .BaudRate = 9600
                    .Parity = SerialPortWrapper.EParity.Even
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One

                    'Define timeouts.
                    .ReadTimeout = iTimeoutRead
                    ' The timeouts come from the fields, so values set through ReadTimeout or
                    ' WriteTimeout survive a re-init.
                    .WriteTimeout = iTimeoutWrite

                End With

            Catch oException As Exception
                Call ShowVerboseDebugMessage(oException, "InitSerialInterface()", -1)
                ' Any exception is mapped to W_32514 with the exception attached.
                Return (New SCommunicationError(ECommunicationError.W_32514, oException))
            End Try

            'Return no error.
            Return (New SCommunicationError(ECommunicationError.OK))

        End Function


        ''' <summary>
        ''' Here the raw bytes are send and received.
        ''' </summary>
        ''' <param name="aPacketToSend">Byte array holding data to send.</param>
        ''' <param name="iBytesToSend">Number of data bytes to send.</param>
        ''' <param name="aPacketToReceive">Byte array holding data to receive.</param>
        ''' <param name="iBytesToReceive">Number of expected response bytes.</param>
        ''' <returns>ControlBoxError object indicating status and number of valid data bytes received.</returns>
        ''' <remarks></remarks>
        Public Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As SCommunicationError

            'Initialize return value.
            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim bErrorDetected As Boolean = False
            Dim iValidBytesReceived As Integer = 0

            Try

                ' Runs iTransferRetriesRawPacket + 1 attempts, so the default of 3 gives four
                ' writes. Both buffers are emptied before each write so that late bytes from an
                ' earlier attempt are not taken as the reply to this one.
                For i As Integer = 0 To iTransferRetriesRawPacket
                    oSerial.DiscardInBuffer()
                    oSerial.DiscardOutBuffer()

                    oSerial.Write(aPacketToSend, 0, iBytesToSend)

                    ' A result of -1 means fewer than iBytesToReceive bytes arrived within
                    ' iTimeoutRead. When zero bytes are expected, the wait returns at once,
                    ' because BytesToRead is never below zero.
                    If WaitForBytesReceived(iBytesToReceive) >= 0 Then 'We received something. Though check if we received desired number of bytes.

                        iValidBytesReceived = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)

                        ' Pumps the Windows Forms message queue between attempts so the UI is
                        ' serviced during long EEPROM loops. Handlers that run here can call into
                        ' this object again.
                        Windows.Forms.Application.DoEvents() 'Allow other processes to run

                        ' Only a reply of exactly the requested length ends the loop early. A
                        ' short read leaves the loop to send the packet again.
                        If iValidBytesReceived = iBytesToReceive Then 'We received desired number of bytes.
                            'Everything worked fine, therefore return without error.
                            bErrorDetected = False
                            Exit For
                        Else
                            'We received something but not the request number of bytes. So try again...
                        End If

                    Else 'We received nothing. So wait ...

                        'Retry!
                        bErrorDetected = True
                        Call ShowVerboseDebugMessage("TransferRawPacket(): Receive-timeout of " & iTimeoutRead & "ms exceeded.", 0)

                    End If

                Next

                If bErrorDetected Then
                    Return (New SCommunicationError(ECommunicationError.E_28523))
                Else
                    ' On success the count is the number of bytes the port returned, which equals
                    ' iBytesToReceive.
                    Return (New SCommunicationError(ECommunicationError.OK, iValidBytesReceived))
                End If

            Catch oException As Exception

                Call ShowVerboseDebugMessage(oException, "TransferRawPacket()", -1)
                ' A port exception ends all retries at once and comes back as W_32514.
                Return (New SCommunicationError(ECommunicationError.W_32514, oException))

            End Try

        End Function

        ''' <summary>
        '''   This function adds and checks the confirm-byte and sends the complete information to the control device.
        ''' </summary>
        ''' <param name="aDataToSend">Byte-array holding data-bytes to be send.</param>
        ''' <param name="iDataBytesToSend">Number of bytes to be transmitted.</param>
        ''' <param name="aDataToReceive">Byte-array to hold received data-bytes.</param>
        ''' <param name="iDataBytesToReceive">Number of bytes to receive from control device.</param>
        ''' <returns>Communication object holding constant member TransferCompleted.OK when transfer was completed successfully.</returns>
        ''' <remarks></remarks>
        Public Function TransferData(ByRef aDataToSend As Byte(), ByVal iDataBytesToSend As Integer, _
                                     ByRef aDataToReceive As Byte(), ByVal iDataBytesToReceive As Integer) As SCommunicationError

            'Initialize errors.
            Dim oError As SCommunicationError
            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)  'Any error happen here?

            'Define buffer to hold send-data including confirm byte.
            Dim aDataToSendWithConfirmByte(iDataBytesToSend - 1) As Byte
            Dim aReceiveBuffer() As Byte

            'Create error flags.
            Dim bWrongConfirmByte As Boolean = False
            Dim bWrongLength As Boolean = False
            Dim iExpectedNumberOfBytes As Integer

            'First check number of bytes to transfer.
            If iDataBytesToSend < 0 Or iDataBytesToSend > EEPROM_SIZE Then
                'Return error message.
                Return (New SCommunicationError(ECommunicationError.E_28569))
            End If

            'Then first maximum!!
            'Second: Sending to CBXX is 1byte limited! Receiving 2byte!
            If iDataBytesToReceive < 0 Or iDataBytesToReceive > EEPROM_SIZE Then
                'Should never happen in normal situation.
                Return (New SCommunicationError(ECommunicationError.E_28569))
            End If

            'First define a 1 byte buffer to transfer complete confirm-byte. Then copy pure commandbytes after command byte.
            'This command byte is at position 3 after confirm byte from control device. If no bytes should be received, do not
            'return command ECHO! Command ECHO is implicitely assumed, if iDataBytesToReceive receive bytes from control device!

            If iDataBytesToReceive <= 0 Then
                ReDim aReceiveBuffer(0)
                iExpectedNumberOfBytes = 0
            Else
                ' The receive buffer is one byte longer than the data asked for, because the reply
                ' starts with the confirm byte. For iDataBytesToReceive = 1 the buffer holds 2
                ' bytes, and the reply counts as valid only when exactly 2 arrive.
                ReDim aReceiveBuffer(iDataBytesToReceive)
                iExpectedNumberOfBytes = aReceiveBuffer.Length
            End If

            ' aDataToSend must hold at least iDataBytesToSend bytes. Array.Copy throws otherwise,
            ' and this call is not inside a Try.
            Array.Copy(aDataToSend, aDataToSendWithConfirmByte, iDataBytesToSend)

            ' Each data-level attempt runs a full raw-level retry loop. With the defaults of 3 and
            ' 3, one call can write the packet up to 16 times before giving up.
            For i As Integer = 0 To iTransferRetriesData

                oReturnError = TransferRawPacket(aDataToSendWithConfirmByte, aDataToSendWithConfirmByte.Length, aReceiveBuffer, iExpectedNumberOfBytes)

                ' When no reply is expected, the first raw result is returned as it stands. No
                ' confirm byte is checked and this level makes no retry.
                If iExpectedNumberOfBytes = 0 Then
                    Return (oReturnError)
                End If

                If (oReturnError.AffectedDataBytesOrElements - 1) = iDataBytesToReceive Then
                    bWrongLength = False

                    ' A confirm byte of 0 accepts the reply. Only the bytes after it are copied
                    ' out, so aDataToReceive needs room for iDataBytesToReceive bytes.
                    If aReceiveBuffer(0) = 0 Then  'Correct confirm-byte received.
                        'Reset error-flag.
                        bWrongConfirmByte = False
                        'Save received bytes without confirm byte into aDataToReceive.
                        Array.Copy(aReceiveBuffer, 1, aDataToReceive, 0, oReturnError.AffectedDataBytesOrElements - 1)
                        'Return successful transfer.

                        Return (New SCommunicationError(ECommunicationError.OK, oReturnError.AffectedDataBytesOrElements - 1))

                    Else  ' Wrong confirm-byte.
                        'Set error-flag.
                        bWrongConfirmByte = True

                        'Show debug-message.
                        Call ShowVerboseDebugMessage("TransferData(): Invalid Confirm-Byte. Received &H" & Hex(aReceiveBuffer(0)) & ".", 0)

                    End If

                Else 'Wrong number of bytes.
                    'Set error-flag.
                    bWrongLength = True

                    'Show debug-message.
                    Call ShowVerboseDebugMessage("TransferData(): Invalid raw-data length. Expected " & iDataBytesToReceive + 2 & ", received " & oReturnError.AffectedDataBytesOrElements & ".", 0)

                End If

            Next i

            'Return error.
            If oReturnError.IsError Then
                ' A transport failure on the last attempt is reported before any length or
                ' confirm-byte findings from earlier attempts.
                Return (oReturnError)
            End If

            'In dubio pro reo...
            If bWrongLength Then
                ' If both were seen across the attempts, a wrong length is reported before a wrong
                ' confirm byte.
                oError = New SCommunicationError(ECommunicationError.E_28518) 'ERR_LENGTH
            ElseIf bWrongConfirmByte Then
                oError = New SCommunicationError(ECommunicationError.E_28548)  'ERR_CLAIM
            Else
                Return (oReturnError)
            End If

            Return (oError)

        End Function

#Region "High level protocol functions"

        ''' <summary>
        '''  This function returning this controlbox's name.
        ''' </summary>
        ''' <returns>Returns a String which represents the CB's name.</returns>
        ''' <remarks></remarks>
        Public Function GetControlboxName() As String

            Dim aPacketToSend(1) As Byte
            Dim aPacketToReceive(1) As Byte
            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim iMajorVersion As Integer
            Dim iMinorVersion As Integer

            Dim sControlBoxName As String = Nothing

            aPacketToSend(0) = &HFF 'Command complete
            aPacketToSend(1) = &H2

            ' Returns Nothing when the transfer fails or the reply is not 2 bytes long. Returns
            ' "Unknown" when a reply arrived but its confirm byte or major value does not match.
            oReturnError = TransferRawPacket(aPacketToSend, 2, aPacketToReceive, 2)

            If Not oReturnError.IsError Then
                If oReturnError.AffectedDataBytesOrElements = 2 Then
                    If aPacketToReceive(0) = 0 Then

                        ' Bits 7 to 1 of the second byte are the major value and bit 0 selects the
                        ' name. For example, &H1B gives major 13 and bit 0 = 1, so "CBX-1".
                        iMajorVersion = (aPacketToReceive(1) And &HFE) \ 2
                        iMinorVersion = (aPacketToReceive(1) And &H1)
                        If iMajorVersion > 0 Then
                            Select Case iMinorVersion
                                Case 0
                                    sControlBoxName = "CBX-2"
                                Case 1
                                    sControlBoxName = "CBX-1"
                                Case Else
                                    sControlBoxName = "Unknown"
                            End Select
                        Else
                            sControlBoxName = "Unknown"
                        End If
                    Else
                        sControlBoxName = "Unknown"
                    End If
                End If
            End If

            Return (sControlBoxName)

        End Function

#End Region

#Region "Low level protocol functions"

        ''' <summary>
        '''  This function clears the whole EEPROM. So it is set to 255 (0xFF)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MemoryClear() As SCommunicationError

            Dim aPacketToSend(1) As Byte
            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim i As Integer
            Dim iLoopEnd As Integer = 2


            'Prepare ClearMemory packet.
            aPacketToSend(0) = &HFF 'Memclear is done by writing FFh to address FFh.
            aPacketToSend(1) = &HFF

            For i = 0 To EEPROM_SIZE - 1 Step 2

                ' Each call writes the two FF bytes to i and i + 1, and the loop steps by 2 to
                ' match, giving EEPROM_SIZE / 2 = 1024 calls. Write sends the whole packet, so
                ' aPacketToSend must stay two bytes long.
                oReturnError = Write(aPacketToSend, i, iLoopEnd)

                'Check response of CBXX. Abort if any error occured.
                If oReturnError.IsError Then Return (oReturnError)

                ' On success, Write carries the number of bytes sent. Any other value than 2
                ' aborts with E_28530 and leaves the pairs already written as they are.
                If oReturnError.AffectedDataBytesOrElements <> 2 Then
                    Return (New SCommunicationError(ECommunicationError.E_28530)) 'Wrong amount of bytes written!
                End If

            Next

            'Return successful.
            Return (New SCommunicationError(ECommunicationError.OK, EEPROM_SIZE))

        End Function

        ''' <summary>
        ''' This function returns the current EEPROM image.
        ''' </summary>
        ''' <param name="aImageBuffer"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MemoryGetImage(ByRef aImageBuffer() As Byte) As SCommunicationError

            Dim aPacketToSend(1) As Byte
            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim i As Integer
            Dim iLoopEnd As Integer = 2
            ' The image is built in a local buffer and handed to aImageBuffer only after all reads
            ' succeed. On error the caller's array is left as it was.
            Dim aEepromReadBuffer(EEPROM_SIZE - 1) As Byte

            For i = 0 To EEPROM_SIZE - 1 Step 2

                ' aPacketToSend serves as the 2-byte receive buffer for each read of i and i + 1.
                oReturnError = Read(aPacketToSend, i, iLoopEnd)
                If oReturnError.IsError Then Return (oReturnError)
                If oReturnError.AffectedDataBytesOrElements = 2 Then
                    Array.Copy(aPacketToSend, 0, aEepromReadBuffer, i, 2)
                Else
                    ' The count from the short read is passed back with E_28518.
                    Return (New SCommunicationError(ECommunicationError.E_28518, oReturnError.AffectedDataBytesOrElements))
                End If

            Next

            'No error during reading Eeprom. Return it!
            aImageBuffer = aEepromReadBuffer

            'Return with no error!
            Return (New SCommunicationError(ECommunicationError.OK, EEPROM_SIZE))

        End Function

#End Region

        ''' <summary>
        ''' Do some steps after receive port was successfully opened.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Connect() As SCommunicationError

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)
            ' The port is configured before probing. A configuration error is returned as it
            ' stands, and a silent box gives E_28450.
            oReturnError = InitSerialInterface()
            If oReturnError.IsError Then
                'No connection. 
                Return (oReturnError)
            Else
                If Not IsAlive() Then
                    oReturnError = New SCommunicationError(ECommunicationError.E_28450)
                End If
                Return (oReturnError)
            End If

        End Function


        ''' <summary>
        ''' Do some steps before receive port does closed
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Disconnect() As SCommunicationError

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim aWriteBuffer(1) As Byte
            Dim aDummyReadBuffer(0) As Byte

            aWriteBuffer(0) = &HFF
            aWriteBuffer(1) = &HFF

            ' No reply is expected and the result is ignored, so Disconnect always reports OK.
            TransferRawPacket(aWriteBuffer, 2, aDummyReadBuffer, 0)

            System.Threading.Thread.Sleep(50) 'Give the controlbox time to process the ram data.

            Return (New SCommunicationError(ECommunicationError.OK))

        End Function

#Region "Implementation of additional functions"

        Friend Overrides Function Command(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As SCommunicationError
            ' Passes straight to the raw level. No confirm byte is checked or removed.
            Return TransferRawPacket(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive)
        End Function

#End Region

#Region "Implementation of ICONTROLBOX Interface"

        ''' <summary>
        ''' Here a number of bytes are read without any possibility to set a flag like memunit access, eeprom access
        ''' This needs to be done by higher level functions.
        ''' </summary>
        ''' <param name="aReadData">Byte-array holding data buffer for read images from remote device.</param>
        ''' <param name="lAddress">Address to read from remote-device.</param>
        ''' <param name="iBytesToRead">Number of bytes to read and store into aReadData.</param>
        ''' <returns>ControlBoxError object holding constant member TransferCompleted.OK, if transfer completed successfully, otherwise holding detected protocol error.</returns>
        ''' <remarks></remarks>
        Public Overrides Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As SCommunicationError

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)
            Dim bReadByte As New Byte
            Dim lEepromaddress As Long

            Dim bReadSuccess As Boolean = True
            Dim iNumberOfBytesProcessed As Integer = 0

            ' Sends FF 01 once per call. Its result is not checked, so a failed mode switch shows
            ' up only in the reads that follow.
            SetToReadMode()

            ' aReadData must hold at least iBytesToRead bytes. Each byte is a separate round trip
            ' of the address followed by FF, answered with one data byte.
            While iNumberOfBytesProcessed < iBytesToRead

                lEepromaddress = lAddress + iNumberOfBytesProcessed
                oReturnError = ReadEEPROMSingleByte(lEepromaddress, bReadByte)
                aReadData(iNumberOfBytesProcessed) = bReadByte

                iNumberOfBytesProcessed = iNumberOfBytesProcessed + 1

                'Abort on error. Store current error.
                If oReturnError.IsError Then
                    'Remember error occurence.
                    bReadSuccess = False
                    'Exit loop!
                    Exit While
                End If

                'Abort on error. Store current error.
                If oReturnError.AffectedDataBytesOrElements < 1 Then
                    'Accus some sender failure.
                    oReturnError = New SCommunicationError(ECommunicationError.E_28518)
                    'Remember error occurence.
                    bReadSuccess = False
                    'Exit loop!
                    Exit While
                End If

            End While
            'Quit on error in return.
            If oReturnError.IsError Then Return (oReturnError)

            'Return error (if occured) and number of bytes read from memory unit.
            If bReadSuccess Then
                Return (New SCommunicationError(ECommunicationError.OK, iNumberOfBytesProcessed))
            Else
                Return (New SCommunicationError(ECommunicationError.E_28519))
            End If

        End Function

        ''' <summary>
        ''' Here some bytes can be sent without any possibility to set some flags like memunit access or sending to eeprom
        ''' </summary>
        ''' <param name="aWriteData">Byte-array holding data to be written to remote EEPROM.</param>
        ''' <param name="lAddress">Address of remote EEPROM, to write first byte to.</param>
        ''' <param name="iBytesToWrite">Number of bytes to write.</param>
        ''' <returns>Object holding error or success code of transfer.</returns>
        ''' <remarks></remarks>
        Public Overrides Function Write(ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As SCommunicationError

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)
            Dim iNumberOfBytesProcessed As Integer = 0
            Dim lEepromaddress As Long
            Dim bWriteSuccess As Boolean = True

            '12.01.2010: Increase loop variable so that it wasn't skipped after each pass.

            'Send data byte by byte to control device.
            For Each btSendByte As Byte In aWriteData

                If iNumberOfBytesProcessed >= iBytesToWrite Then Exit For
                lEepromaddress = lAddress + iNumberOfBytesProcessed
                ' Stops at the first failing byte. Bytes written before it stay written.
                oReturnError = WriteEEPROMSingleByte(lEepromaddress, btSendByte)

                'Abort on error. Store current error.
                If oReturnError.IsError Then
                    'Remember error occurence.
                    bWriteSuccess = False
                    'Exit for-loop!
                    Exit For
                End If

                iNumberOfBytesProcessed = iNumberOfBytesProcessed + 1

            Next btSendByte

            'Abort on error and return current error.
            If oReturnError.IsError Then Return oReturnError

            'Return error (if occured) and number of bytes array item which produced that error.
            If bWriteSuccess Then
                Return New SCommunicationError(ECommunicationError.OK, iNumberOfBytesProcessed)
            Else
                Return (New SCommunicationError(ECommunicationError.E_28519))
            End If

        End Function

        ''' <summary>
        ''' Here is checked if a controlbox is online or offline. This is done by doing a serial init and reading an EEPROM byte. After that the online offline status is returned.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function IsOnline() As Boolean

            Return (IsAlive())

        End Function

        ''' <summary>
        ''' Is some kind of light weight ping command. Shall generate as little traffic as possible.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function IsAlive() As Boolean

            Dim iReadTimeout As Integer
            Dim iTransferRetriesRawPacket As Integer
            Dim iTransferRetriesData As Integer
            Dim oRetController As String = Nothing

            Try
                ' InitSerialInterface reports its own failures through its return value, which is
                ' not checked here. The probe below decides the result.
                InitSerialInterface()
            Catch oException As Exception
                'Communication was not possible.
                Return (False)
            End Try

            ' The current timeout and retry counts are saved so they can be put back after the
            ' short probe.
            iReadTimeout = Me.ReadTimeout
            iTransferRetriesRawPacket = Me.TransferRetriesRawPacket
            iTransferRetriesData = Me.TransferRetriesData

            Try
                ' The property also sets the port's ReadTimeout. If setting it throws, that is
                ' treated as no box.
                Me.ReadTimeout = TIMEOUT_CONNECTION_CHECK
            Catch oException As Exception
                'Communication was not possible.
                Return (False)
            End Try
            Me.TransferRetriesRawPacket = 3 'Constant definition CBXX LOGIC published documentation "SW kommunikation CBXX".
            Me.TransferRetriesData = 3 'Constant definition CBXX LOGIC published documentation "SW kommunikation CBXX".

            ' With 100 ms and four raw attempts, an absent box is reported after roughly 400 ms
            ' plus polling overhead.
            oRetController = GetVersionSimple()

            Try
                Me.ReadTimeout = iReadTimeout
            Catch oException As Exception
                'Communication was not possible.
                Return (False)
            End Try
            Me.TransferRetriesRawPacket = iTransferRetriesRawPacket
            Me.TransferRetriesData = iTransferRetriesData

            ' Any non-empty version string counts as alive. GetVersionSimple returns Nothing on
            ' every failure.
            If oRetController <> "" Then Return (True)
            Return (False)

        End Function

        ''' <summary>
        ''' Get the controlbox.version
        ''' </summary>
        ''' <param name="SVersionInfo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError

            Dim sControllerVersion As String
            Dim sControllerName As String

            'First get the controller version.
            sControllerVersion = Me.GetVersionSimple()
            ' Both lookups send the same FF 02 request, so a version needs two round trips. If
            ' either returns Nothing, the result is W_23300 and neither SVersionInfo nor
            ' ControlboxVersionInfo is touched.
            If sControllerVersion Is Nothing Then
                Return (New SCommunicationError(ECommunicationError.W_23300))
            End If

            'Then get the controllername.
            sControllerName = GetControlboxName()
            If sControllerName Is Nothing Then
                Return (New SCommunicationError(ECommunicationError.W_23300))
            End If

            ' The box reports only a firmware version and a name, so every other field is set to a
            ' fixed zero or empty value.
            SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)
            SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
            SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)
            SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)
            SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)
            SVersionInfo.SendAddress = New Byte() {}
            SVersionInfo.ReceiveAddress = New Byte() {}
            SVersionInfo.NetworkNodeIdentification = Nothing
            SVersionInfo.CANDevice = False
            SVersionInfo.BusType = IControlBox.EnumBUSType.UART
            SVersionInfo.DongleSupport = False
            SVersionInfo.ShowSecretLevel = False
            SVersionInfo.DeviceClass = Communication.EnumDeviceClass.CBXxDevices
            ' At this point the string is always "1.n" or "2.n", which Version parses as major and
            ' minor.
            SVersionInfo.FirmwareVersion = New Version(sControllerVersion)
            SVersionInfo.SecretLevel = 0
            ' Only one version is read from the box, so ConfigVersion takes the firmware version.
            SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion
            SVersionInfo.DeviceName = sControllerName
            SVersionInfo.DisplayName = sControllerName
            SVersionInfo.CustomStationID = ""
            SVersionInfo.DeviceType = "Control-Unit"
            SVersionInfo.ProductVariant = enInternalProductVariant.STANDARD
            SVersionInfo.ProductLine = Communication.EnumProductLine.OFFICE
            SVersionInfo.FirmwarePlatformType = Communication.EnumFWPlatformType.OFFICE
            SVersionInfo.AdditionalInfo = ""
            SVersionInfo.MFChannels = 0
            SVersionInfo.PWMChannels = 0
            SVersionInfo.SensorEnabled = False
            SVersionInfo.ModuleSupport = False
            SVersionInfo.BLEFirmwareVersion = New Version(0, 0, 0, 0)
            SVersionInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
            SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem)


            Call Me.SetDeviceDisplayName(Me, SVersionInfo)


            Call ShowVerboseDebugMessage("GetVersion(): is not fully implemented yet!", -1)

            ' The cached info is stored only after SetDeviceDisplayName has run on it.
            ControlboxVersionInfo = SVersionInfo

            'Return arguments and without error.
            Return (New SCommunicationError(ECommunicationError.OK))

        End Function

        ''' <summary>
        ''' Get the version in the extended format V.X.Y
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetVersionExtended() As String

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim aWriteBuffer(1) As Byte
            Dim aReadBuffer(0) As Byte
            Dim sControllerVersion As String = Nothing

            Dim iControllerMajorVersion As Integer
            Dim iControllerMinorAndRevisionVersion As Integer

            Dim iExtractedMajorVersion As Integer
            Dim iExtractedMinorAndRevisionVersion As Integer
            Dim iControlboxVersion As Integer

            aWriteBuffer(0) = &HFF
            aWriteBuffer(1) = &H2

            oReturnError = TransferData(aWriteBuffer, 2, aReadBuffer, 1)

            If Not oReturnError.IsError Then
                If oReturnError.AffectedDataBytesOrElements = 1 Then

                    'Example values for CBX1 V.1.9 are 91h.
                    iControlboxVersion = CInt((aReadBuffer(0) And &HFE)) \ 2 '(01h)
                    iExtractedMajorVersion = CInt((iControlboxVersion And &HFC) \ 4) '00h
                    iExtractedMinorAndRevisionVersion = CInt(iControlboxVersion And &H3) '01h

                    iControllerMajorVersion = CInt(CStr((iExtractedMajorVersion) & CStr((iExtractedMinorAndRevisionVersion))))
                    iControllerMinorAndRevisionVersion = CInt((aReadBuffer(0) And &H1))

                    If iControllerMajorVersion > 0 Then
                        Select Case iControllerMinorAndRevisionVersion
                            Case 0
                                sControllerVersion = ("2" + "." + iControllerMajorVersion.ToString)
                            Case 1
                                sControllerVersion = ("1" + "." + iControllerMajorVersion.ToString)
                            Case Else
                                'Do nothing.
                        End Select
                    End If
                End If
            End If

            Return (sControllerVersion)

        End Function

        Private Function GetVersionSimple() As String

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim aWriteBuffer(1) As Byte
            Dim aReadBuffer(1) As Byte
            Dim sControllerVersion As String = Nothing
            Dim iControllerMajorVersion As Integer

            Dim iExtractedMajorVersion As Integer
            Dim iExtractedMinorAndRevisionVersion As Integer
            Dim iControlboxVersion As Integer

            aWriteBuffer(0) = &HFF
            aWriteBuffer(1) = &H2

            ' This is the same FF 02 request that GetControlboxName sends. It goes over the raw
            ' level, so the confirm byte is checked here and TransferRetriesData has no effect.
            oReturnError = TransferRawPacket(aWriteBuffer, 2, aReadBuffer, 2)

            If Not oReturnError.IsError Then
                If oReturnError.AffectedDataBytesOrElements = 2 Then
                    ' A reply whose first byte is not the confirm byte yields Nothing, the same as
                    ' a timeout.
                    If aReadBuffer(0) = CONTROLBOX_CONFIRMBYTE_CBX Then

                        'Example values for CBX1 V.1.7b are 1AD7h or for CBX1 V.1.8 are 1B01h.
                        iControlboxVersion = CInt((aReadBuffer(1) And &HFE)) \ 2 '(0D6Bh or 0D81h)
                        iExtractedMajorVersion = CInt((iControlboxVersion And &HFC) \ 4) '00Dah (00DBh)
                        iExtractedMinorAndRevisionVersion = CInt(iControlboxVersion And &H3) '00000001b (00000001b)

                        ' The two parts are joined as decimal text, not added. For a second byte
                        ' of &H0B: &H0A \ 2 = 5, (5 And &HFC) \ 4 = 1 and 5 And 3 = 1. So "1" &
                        ' "1" gives 11, and bit 0 = 1 yields "1.11".
                        iControllerMajorVersion = CInt(CStr((iExtractedMajorVersion) & CStr((iExtractedMinorAndRevisionVersion))))

                        ' A second byte of 0 or 1 gives "00", which is 0. No version string is
                        ' then returned, and IsAlive reports the box as absent.
                        If iControllerMajorVersion > 0 Then
                            Select Case (CInt(aReadBuffer(1) And &H1))
                                Case 0
                                    sControllerVersion = ("2" + "." + iControllerMajorVersion.ToString)
                                Case 1
                                    sControllerVersion = ("1" + "." + iControllerMajorVersion.ToString)
                                Case Else
                                    'Do nothing.
                            End Select
                        End If
                    End If
                End If
            End If

            ' Nothing on any failure. Otherwise the string is always "1.n" or "2.n", which New
            ' Version parses in GetVersion.
            Return (sControllerVersion)

        End Function


        ''' <summary>
        ''' Not required by CBXX protocol ...
        ''' </summary>
        ''' <param name="EChecksumType"></param>
        ''' <param name="lCalculatedChecksum"></param>
        ''' <param name="lAddress"></param>
        ''' <param name="lBlockSize"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetChecksum(ByRef EChecksumType As IControlBox.EnumChecksumType, ByRef lCalculatedChecksum As Long, ByVal lAddress As Long, ByVal lBlockSize As Long) As SCommunicationError
            Call ShowVerboseDebugMessage("GetChecksum(): This function is not used by LogicS and therefore not implemented.", -1)
            'Finally return number of bytes transmitted.
            Return New SCommunicationError(ECommunicationError.OK, 0)
        End Function

        'This command transfers the new parameters to active RAM. The parameters are activated after sending the command and receiving an acknowledge according to Com documentation.
        Public Overrides Function ParameterCommit(ByVal bAvoidS0 As Boolean) As SCommunicationError

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            'Check response of CBXX. Abort if any error occured.
            If oReturnError.IsError Then Return (oReturnError)

            'Everything worked fine. So return number of bytes transmitted as well as error object.
            Return New SCommunicationError(ECommunicationError.OK)

        End Function


        'Probably changes no config and creates no error ...
        Private Function SetToReadMode() As Boolean

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)
            Dim bOpSuccess As Boolean = False

            Dim aWriteBuffer(1) As Byte
            Dim aReadBuffer(0) As Byte

            aWriteBuffer(0) = &HFF
            aWriteBuffer(1) = &H1

            oReturnError = TransferRawPacket(aWriteBuffer, 2, aReadBuffer, 1)

            If Not oReturnError.IsError Then
                If oReturnError.AffectedDataBytesOrElements = 1 Then
                    bOpSuccess = (aReadBuffer(0) = CONTROLBOX_CONFIRMBYTE_CBX)
                End If
            End If

            Return (bOpSuccess)

        End Function

        ''' <summary>
        ''' Reading one EEPROM address of LOGIC control device containing specified function and parameters.
        ''' </summary>
        ''' <param name="lngEepromaddress">EEPROM address to read byte from.</param>
        ''' <param name="btEepromData">Byte to hold EEPROM content.</param>
        ''' <returns>
        '''    Returns ControlBoxError object holding error information. Property ErrorCode holding S_OK on success.
        '''    On failure ErrorCode describes the detected error and AffectedDataBytesOrElements holds number
        '''    of bytes received before error occured.
        ''' </returns>
        ''' <remarks></remarks>
        Private Function ReadEEPROMSingleByte(ByVal lngEepromaddress As Long, ByRef btEepromData As Byte) As SCommunicationError

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim aWriteBuffer(1) As Byte
            Dim aReadBuffer(0) As Byte

            ' Only the lower byte of the address is sent.
            aWriteBuffer(0) = CByte(lngEepromaddress And &HFF)
            aWriteBuffer(1) = &HFF

            oReturnError = TransferRawPacket(aWriteBuffer, 2, aReadBuffer, 1)

            If Not oReturnError.IsError Then
                If oReturnError.AffectedDataBytesOrElements = 1 Then
                    ' btEepromData is left unchanged when the reply is missing or short, so
                    ' callers must check the returned error and count.
                    btEepromData = aReadBuffer(0)
                End If
            End If

            Return (oReturnError)

        End Function

        ''' <summary>
        ''' Writing one EEPROM address of LOGIC control device containing specified function and parameters.
        ''' </summary>
        ''' <param name="lngEepromaddress">EEPROM address to write byte to.</param>
        ''' <param name="btData">Data byte to write.</param>
        ''' <returns>Returns ControlBoxError object holding error information. Property ErrorCode holding S_OK on success.</returns>
        ''' <remarks></remarks>
        Private Function WriteEEPROMSingleByte(ByVal lngEepromaddress As Long, ByVal btData As Byte) As SCommunicationError

            Dim oReturnError As New SCommunicationError(ECommunicationError.OK)

            Dim aWriteBuffer(1) As Byte
            Dim aReadBuffer(1) As Byte

            'Write EEPROM address and value on bus.
            aWriteBuffer(0) = CByte(lngEepromaddress And &HFF)
            aWriteBuffer(1) = btData

            'Send buffer on bus. Receive feedback on bus.
            oReturnError = TransferRawPacket(aWriteBuffer, 2, aReadBuffer, 2)

            'First check for errors on TransferRawPacket.
            If oReturnError.IsError Then
                Return (oReturnError)
            End If

            'Then check for bytes received.
            If oReturnError.AffectedDataBytesOrElements = 2 Then
                'Check status.
                If aReadBuffer(0) = &HFF And aReadBuffer(1) = &HFF Then
                    Return (New SCommunicationError(ECommunicationError.OK))
                Else
                    Return (New SCommunicationError(ECommunicationError.E_28548))
                End If

            Else
                Return (New SCommunicationError(ECommunicationError.E_28518))
            End If

        End Function

#End Region

    End Class
End Namespace
