Imports System.Threading

Namespace GarroVik.Communication

    ''' --------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Class used for subclassing MISADEX BT and MISADEX COM  
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------------------------
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class UnknownMISADEXBootloaderOnUART
        Inherits UnknownMISADEXBootloader

#Region "Constants"
        ' Timeout for Firmware write (approx. 115 KB)
        ' ###############################################################################################
        ''' ------------------------------------------------------------------------------------------------------------------------------------
        ''' <summary>     
        ''' Timeout (in milliseconds) used while the communication lib waits for other threads
        ''' </summary>
        ''' <remarks></remarks>
        ''' ------------------------------------------------------------------------------------------------------------------------------------
        Private Const WAIT_THREAD_SLEEP_TIME As Integer = 10
        ''' <summary>
        ''' Sleep and retry constants below are not read by the methods of this class.
        ''' </summary>
        Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5
        ''' <summary>
        ''' Also the default timeouts of the shared InitSerialInterface overload and the starting
        ''' timeouts set by both constructors. RecalcTimeoutForTranferData later replaces them.
        ''' </summary>
        Private Const TIMEOUT_READ As Integer = 200
        Private Const TIMEOUT_WRITE As Integer = 200
        Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        Private Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000
        Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
        Private Const TRANSFER_RETRIES_DATA As Integer = 2
        Private Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5
        ' Increase disconnect delay from default of 100 ms to 500ms
        ' MISADEX-BT no longer sends ID after disconnect
        Private Const DISCONNECT_DELAY As Integer = 500
        ' ###############################################################################################    
#End Region

#Region "Converted to properties"

        ''' <summary>
        ''' Backing fields for the Friend Overrides properties, so the base class can read and
        ''' change the flash settings through them.
        ''' </summary>
        Private _FlashBaudRate As Integer
        Private _FlashReadTimeout As Integer
        Private _FlashWriteTimeout As Integer
        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Baudrate (Bits per second) used to flash new firmware
        ''' </summary>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Friend Overrides Property FlashBaudRate As Integer
            Set(value As Integer)
                _FlashBaudRate = value
            End Set
            Get
                Return _FlashBaudRate

            End Get
        End Property
        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Timeout (in milliseconds) used to flash new firmware
        ''' </summary>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Friend Overrides Property FlashReadTimeout As Integer
            Set(value As Integer)
                _FlashReadTimeout = value
            End Set
            Get
                Return _FlashReadTimeout
            End Get

        End Property

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Timeout (in milliseconds) used to flash new firmware
        ''' </summary>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Friend Overrides Property FlashWriteTimeout As Integer
            Set(value As Integer)
                _FlashWriteTimeout = value
            End Set
            Get
                Return _FlashWriteTimeout
            End Get

        End Property

        ''' <summary>
        ''' Prefix passed to every debug and trace message from this class.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "UNKOWNLDSBOOTLOADERONUART"

#End Region

#Region "Debug support"
        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' ShowVerboseDebugMessage - Wrapper for debug output
        ''' </summary>
        ''' <remarks>Automatically generates Date Time and Thread-Id and redirects the string to the common module debugging method. 
        ''' </remarks>
        ''' --------------------------------------------------------------------------------------------------
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' ShowVerboseDebugMessage - Wrapper for debug output
        ''' </summary>
        ''' <remarks>Automatically generates Date Time and Thread-Id and redirects the string to the common module debugging method. Expects the data in a byte array which gets ToString'ed
        ''' </remarks>
        ''' --------------------------------------------------------------------------------------------------
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' ShowVerboseDebugMessage - Wrapper for debug output
        ''' </summary>
        ''' <remarks>Automatically generates Date Time and Thread-Id and redirects the string to the common module debugging method. Expects the data in a byte array which gets ToString'ed
        ''' </remarks>
        ''' --------------------------------------------------------------------------------------------------
        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub


        ' ###############################################################################################

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' ShowTraceMessage - Wrapper for debug output
        ''' </summary>
        ''' <remarks>Automatically generates Date Time and Thread-Id and redirects the string to the common module debugging method. 
        ''' Uses always Debuglevel 1 but also activates Trace output to track comm implementation
        ''' </remarks>
        ''' --------------------------------------------------------------------------------------------------
        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' ShowTraceMessage - Wrapper for debug output
        ''' </summary>
        ''' <remarks>Automatically generates Date Time and Thread-Id and redirects the string to the common module debugging method. 
        ''' Uses always Debuglevel 1 but also activates Trace output to track comm implementation
        ''' </remarks>
        ''' --------------------------------------------------------------------------------------------------
        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' ShowTraceMessage - Wrapper for debug output
        ''' </summary>
        ''' <remarks>Automatically generates Date Time and Thread-Id and redirects the string to the common module debugging method. 
        ''' Uses always Debuglevel 1 but also activates Trace output to track comm implementation
        ''' </remarks>
        ''' --------------------------------------------------------------------------------------------------
        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#End Region

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance"></param>
        ''' <param name="bNodeAddress"></param>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, _
                       ByVal bNodeAddress As Byte)
            MyBase.New(oSerialInterfaceInstance, _
                       bNodeAddress)

            ' Keep this equal to the 115200 set in InitSerialInterface.
            ' RecalcTimeoutForTranferData derives its timeouts from FlashBaudRate, not from the
            ' real port speed.
            Me.FlashBaudRate = 115200
            Me.FlashReadTimeout = TIMEOUT_READ
            Me.FlashWriteTimeout = TIMEOUT_WRITE

            ' Only this constructor calls SetAddress. The callback overload below does not.
            Call SetAddress(bNodeAddress)

            ' These cached values drive the padding sleeps in TransferRawData and
            ' TransferFlashPackage115KB1029Byte, not only the port timeouts.
            Me.iTimeoutRead = TIMEOUT_READ
            Me.iTimeoutWrite = TIMEOUT_WRITE

        End Sub


        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oSerialInterfaceInstance"></param>
        ''' <param name="dInfoUpdate"></param>
        ''' <param name="dPercentageUpdate"></param>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, _
                       ByVal dInfoUpdate As System.Action(Of String), _
                       ByVal dPercentageUpdate As System.Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, _
                       dInfoUpdate, _
                       dPercentageUpdate)

            Me.FlashBaudRate = 115200
            Me.FlashReadTimeout = TIMEOUT_READ
            Me.FlashWriteTimeout = TIMEOUT_WRITE

            Me.iTimeoutRead = TIMEOUT_READ
            Me.iTimeoutWrite = TIMEOUT_WRITE

        End Sub


#Region "Overrides"

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Returns what type of bootloader device we are dealing with MISADEX BT or Com
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
            ' Every instance reports MISADEX_UART, including subclasses that do not override this.
            Return Communication.EnumBootloaderClass.MISADEX_UART
        End Function


        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Sets the connection specific BaudRates, Parity, Stopbits,
        ''' Timeouts before talking to any device on the other side. 
        ''' </summary>
        ''' <remarks>Inherited classes have to implement this method
        ''' </remarks>
        ''' --------------------------------------------------------------------------------------------------
        Protected Overrides Function InitSerialInterface() As SCommunicationError
            ' Passes the cached timeouts, so a port set up after RecalcTimeoutForTranferData gets
            ' the recalculated values rather than the 200 ms defaults.
            Return InitSerialInterface(Me.Serial, Me.iTimeoutRead, Me.iTimeoutWrite)
        End Function


        ''' <summary>
        ''' Exceptions from the port are not rethrown. They come back as eEXCEPTION_WHILE_READ_WRITE
        ''' with the exception attached.
        ''' </summary>
        Public Shared Function InitSerialInterface(ByVal oSerialPort As IPortWrapper, _
                                            Optional ByVal iReadTimeout As Integer = UnknownMISADEXBootloaderOnUART.TIMEOUT_READ, _
                                            Optional ByVal iWriteTimeout As Integer = UnknownMISADEXBootloaderOnUART.TIMEOUT_WRITE) As SCommunicationError
            ' Serial Interface Setup
            Try
                With oSerialPort
                    ' Buffers are cleared before the line settings change, so bytes left from
                    ' earlier traffic are not read as a reply.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    ' Serial Connection  
                    .BaudRate = 115200
                    .Parity = SerialPortWrapper.EParity.None
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One
                    ' Callers that omit the timeouts get TIMEOUT_READ and TIMEOUT_WRITE.
                    .ReadTimeout = iReadTimeout ' timeouts configured when controlboxtype is known
                    .WriteTimeout = iWriteTimeout
                End With
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.eEXCEPTION_WHILE_READ_WRITE, ex)
            End Try

            Return New SCommunicationError((ECommunicationError.eSUCCESS))
        End Function


        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' TransferRawData
        ''' </summary>
        ''' <param name="aDataToWrite"></param>
        ''' <param name="iBytesToWrite"></param>
        ''' <param name="aDataToRead"></param>
        ''' <param name="iBytesToRead"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Friend Overrides Function TransferRawData(ByVal aDataToWrite() As Byte, _
                                                  ByVal iBytesToWrite As Integer, _
                                                  ByRef aDataToRead() As Byte, _
                                                  ByVal iBytesToRead As Integer) As SCommunicationError

            ' Packets are always 9 bytes on the wire: 8 data bytes, padded with zeros, then a
            ' checksum in byte 8.
            Dim uError As New SCommunicationError(ECommunicationError.eSUCCESS)
            Dim iBytesRead As Integer = 0
            Dim aWriteBuffer() As Byte
            ' The reply buffer is always 9 bytes, whatever iBytesToRead asks for.
            Dim aReadBuffer() As Byte = New Byte(8) {}

            ' Create buffer with 9 bytes length for Write
            aWriteBuffer = New Byte(8) {}

            ' Copy 'PacketSize'-Databytes into this buffer,
            ' the correct checksum will be calculated later
            Array.Copy(aDataToWrite, _
                       0, _
                       aWriteBuffer, _
                       0, _
                       iBytesToWrite)

            ' Calculate Checksum and store it into 9. Byte
            aWriteBuffer(8) = CalcCheckSum(aWriteBuffer)

            ' iBytesToWrite must be 8 or less. A larger count makes the Array.Copy above throw,
            ' and that copy runs before this Try, so the exception reaches the caller.
            Try
                ' Taken before Write, so the padding sleep below also covers the time spent
                ' sending.
                Dim DTStart As System.DateTime = Now

                ' Send the package
                Me.Serial.Write(aWriteBuffer, _
                                0, _
                                aWriteBuffer.Length)

                ' Only when a reply is wanted is the port read. Otherwise the call just pads out
                ' to the write timeout.
                If (iBytesToRead > 0) Then
                    ' Wait for response and read data
                    Call WaitForBytesReceived(aWriteBuffer.Length)
                    Dim iReceivedBytes As Integer = Me.Serial.Read(aReadBuffer, _
                                                                   0, _
                                                                   aReadBuffer.Length)

                    ' We received a package, lets verify it's content
                    If (iReceivedBytes >= 0) Then
                        ' A bad checksum is not reported as an error. The call still returns
                        ' success, aDataToRead keeps the array the caller passed in, and the byte
                        ' count stays 0.
                        If (aReadBuffer(8) = CalcCheckSum(aReadBuffer)) Then
                            ' Checksum o.k.: copy only "PacketSize" Bytes of data to return buffer
                            ReDim aDataToRead(iBytesToRead - 1)
                            Array.Copy(aReadBuffer, _
                                       0, _
                                       aDataToRead, _
                                       0, _
                                       iBytesToRead)
                            ' Reports the bytes actually received, not iBytesToRead.
                            iBytesRead = iReceivedBytes
                        End If
                    End If
                Else
                    ' No expected data try to match the timeout anyway

                    Dim iWaitFor As Integer = Me.iTimeoutWrite - CInt(Now().Subtract(DTStart).TotalMilliseconds + 1)

                    ' Example: iTimeoutWrite 200 and a write that took 30 ms gives 200 - 31 = 169
                    ' ms of sleep. If the write already took longer than the timeout, there is no
                    ' sleep.
                    If (iWaitFor > 0) Then
                        System.Threading.Thread.Sleep(iWaitFor)
                    End If

                End If

            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.eEXCEPTION_WHILE_READ_WRITE, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.eSUCCESS, iBytesRead)
        End Function

        ''' <summary>
        ''' Worked example at 115200 baud, block size 1024 and iMinTime 50. Write: 1000/115200 * 10
        ''' * 1030 + 50 = 139.4, stored as 139. Read: 1000/115200 * 10 * 9 + 50 = 50.8, stored as 51
        ''' and then raised to 75.
        ''' </summary>
        Protected Overrides Sub RecalcTimeoutForTranferData(ByVal iFlashBlockSize As Integer, ByVal bLastRunWasRead As Boolean, ByVal iMinTime As Integer)

            ' Timeout_ms = 1000/BaudRate * TransmissionBitsPerByte * BytesToTransfer + MinTime
            ' TransmissionBitsPerByte = 10
            ' BytesToWrite = bytes to write + 5 (zero, command, address, length, checksum) + 1
            ' BytesToRead  = 9 bytes package

            Dim intFlashTimeoutWrite As Integer = 0
            Dim intFlashTimeoutRead As Integer = 0

            ' A FlashBaudRate of 0 makes this Infinity, and the CInt calls below then throw
            ' OverflowException.
            Dim bdFlashMilliSecondsPerByte As Double = (1000 / Me.FlashBaudRate)

            Dim bdFlashTimeoutWriteBlock As Double = bdFlashMilliSecondsPerByte * 10 * _
                                                        (iFlashBlockSize + 5 + 1) + iMinTime
            Dim bdFlashTimeoutReadBlock As Double = bdFlashMilliSecondsPerByte * 10 * _
                                                        (9) + iMinTime

            ' CInt rounds to the nearest whole number; it does not truncate.
            intFlashTimeoutWrite = CInt(bdFlashTimeoutWriteBlock)
            intFlashTimeoutRead = CInt(bdFlashTimeoutReadBlock)

            ' Only the read timeout has a floor. The write timeout can fall below 75 when iMinTime
            ' is small.
            If (intFlashTimeoutRead < 75) Then
                ' Min. 1 System Timer round 
                intFlashTimeoutRead = 75
            End If

            Call ShowVerboseDebugMessage("Timings W: " & intFlashTimeoutWrite.ToString & _
                                          " R:" & intFlashTimeoutRead.ToString, 2)

            Me.Serial.ReadTimeout = intFlashTimeoutRead
            Me.Serial.WriteTimeout = intFlashTimeoutWrite

            ' The cached fields are updated too, so later padding sleeps use the new write
            ' timeout.
            Me.iTimeoutWrite = intFlashTimeoutWrite
            Me.iTimeoutRead = intFlashTimeoutRead

        End Sub

        ''' <summary>
        ''' Only clears the buffers when asked. The baud rate is not changed here.
        ''' </summary>
        Protected Overrides Sub ResetPortWrapperBaudRate(ByVal bClearBuffers As Boolean)
            If bClearBuffers = True Then
                ' Any failure while discarding is swallowed, so this never throws out of the
                ' buffer clearing.
                Try
                    Me.Serial.DiscardInBuffer()
                    Me.Serial.DiscardOutBuffer()
                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Heavy package at hires baudrates to write package of 115KBytes
        ''' During this process, we switch the baudrate!
        ''' </summary>
        ''' <param name="aWriteBuffer"></param>
        ''' <param name="iBytesToWrite"></param>
        ''' <param name="aReadBuffer"></param>
        ''' <param name="iBytesToRead"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Friend Overrides Function TransferFlashPackage115KB1029Byte(ByVal aWriteBuffer() As Byte, _
                                                                    ByVal iBytesToWrite As Integer, _
                                                                    ByRef aReadBuffer() As Byte, _
                                                                    ByVal iBytesToRead As Integer, _
                                                                    ByVal bEncrypted As Boolean, _
                                                                    Optional ByVal iBreakTime As Integer = -1) As SCommunicationError
            ' Expects iBytesToWrite to be 1029. The checksum is written to index 1029, which is
            ' the last byte only for that length; a shorter count makes that store throw outside
            ' the Try.
            Dim uError As New SCommunicationError(ECommunicationError.eSUCCESS)
            Dim aTempWriteBuffer() As Byte
            Dim aTempReadBuffer() As Byte = New Byte(8) {}


            ' Create buffer with one additional byte for the checksum
            aTempWriteBuffer = New Byte(iBytesToWrite + 1 - 1) {}

            ' Copy ControlboxTransfers Databytes into this buffer,
            ' the correct checksum will be calculated later
            Array.Copy(aWriteBuffer, _
                       0, _
                       aTempWriteBuffer, _
                       0, _
                       iBytesToWrite)

            ' Calculate Checksum and store it after the last write Byte
            aTempWriteBuffer(1029) = CalcCheckSum(aTempWriteBuffer)

            ' Timeouts are logged before sending, so the log shows the values computed by the last
            ' RecalcTimeoutForTranferData.
            Call ShowVerboseDebugMessage("Write: " & Me.iTimeoutWrite & " Read:" & Me.iTimeoutRead & _
                                         " SendCnt:" & aTempWriteBuffer.Length, 1)

            Try
                ' Clear read and write buffers
                Me.Serial.DiscardInBuffer()
                ' Both buffers are cleared before sending, so the reply read below cannot be a
                ' leftover from an earlier block.
                Me.Serial.DiscardOutBuffer()

                ' Taken before Write, so the padding sleep includes the transmission time of the
                ' whole block.
                Dim DTStart As System.DateTime = Now


                Me.Serial.Write(aTempWriteBuffer, _
                                0, _
                                aTempWriteBuffer.Length)

                ' The optional break pause comes before either the padding or the reply wait. The
                ' default of -1 skips it.
                If iBreakTime > 0 Then
                    Thread.Sleep(iBreakTime)
                End If


                ' No response expected: match the write timeout
                If (iBytesToRead < 1) Then
                    ' The break pause counts toward the elapsed time, so it shortens or cancels
                    ' this sleep.
                    Dim iWaitFor As Integer = Me.iTimeoutWrite - CInt(Now().Subtract(DTStart).TotalMilliseconds + 1)

                    If (iWaitFor > 0) Then
                        Call ShowVerboseDebugMessage("Wait for: " & iWaitFor, 1)
                        System.Threading.Thread.Sleep(iWaitFor)
                    End If

                    Return New SCommunicationError(ECommunicationError.eSUCCESS)
                End If

                ' Wait for response and read data
                Call WaitForBytesReceived(aTempReadBuffer.Length)

                ' The reply is a 9-byte packet with its own checksum, checked the same way as in
                ' TransferRawData.
                Dim iCheckSum As Integer = 0

                If (Me.Serial.Read(aTempReadBuffer, _
                                           0, _
                                           aTempReadBuffer.Length) > 0) Then
                    iCheckSum = CalcCheckSum(aTempReadBuffer)
                    ' We received a package, lets verify it's content

                    If (aTempReadBuffer(8) = iCheckSum) Then
                        ' Checksum is correct: copy ReadPacketSize-Bytes of data to read buffer
                        ReDim aReadBuffer(iBytesToRead - 1)
                        Array.Copy(aTempReadBuffer, _
                                   0, _
                                   aReadBuffer, _
                                   0, _
                                   iBytesToRead)

                        ' Show status
                        Return New SCommunicationError(ECommunicationError.eSUCCESS)
                    Else
                        ' Checksum corrupt: should be ok, next transfer might work again
                        Call ShowVerboseDebugMessage("CS was wrong: " & uError.ToString(), 1)
                        ' A checksum error gets its own code, separate from no reply at all, so
                        ' callers can tell them apart.
                        uError = New SCommunicationError(ECommunicationError.eSTATUS125KB_CHECKSUMERROR)
                    End If
                Else
                    Call ShowVerboseDebugMessage("Block read Failed: " & uError.ToString(), 1)
                    ' Read returning 0 bytes is reported as no connection.
                    uError = New SCommunicationError(ECommunicationError.eSTATUSNOCONNECTION)
                End If
            Catch ex As Exception
                ' Any port exception, including a read timeout, ends up here rather than as a
                ' checksum or connection error.
                Return New SCommunicationError(ECommunicationError.eEXCEPTION_WHILE_READ_WRITE, ex)
            End Try

            Return uError
        End Function

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Checks for connection to the controlbox
        ''' </summary>
        ''' <returns>True if Online, false otherwise</returns>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Protected Overrides Function IsOnline() As Boolean

            ' Sends a 3-byte probe that TransferRawData pads to 9 bytes and checksums.
            Dim uError As New SCommunicationError(ECommunicationError.eSUCCESS)
            Dim aWriteBuffer() As Byte
            ' Starts zero-filled. A reply with a bad checksum leaves it unchanged, so the test
            ' below fails and the box counts as offline.
            Dim aReadBuffer() As Byte = New Byte(7) {}

            aWriteBuffer = New Byte(2) {}
            aWriteBuffer(0) = 193
            aWriteBuffer(1) = 0
            aWriteBuffer(2) = 0


            uError = Me.TransferRawData(aWriteBuffer, 3, _
                                  aReadBuffer, 8)

            If uError.IsError Then
                Return False
            Else
                ' Bit 7 of the first reply byte is ignored, so both 66 and 194 count as a valid
                ' answer.
                If (aReadBuffer(0) And 127) <> 66 Then
                    Return False
                Else
                    If (aReadBuffer.Length() < 8) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If

        End Function

#End Region

#Region "Checksum Calculation"

        ''' --------------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Calculates the package checksum
        ''' </summary>
        ''' <param name="aPackage"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' --------------------------------------------------------------------------------------------------
        Private Function CalcCheckSum(ByVal aPackage() As Byte) As Byte

            ' End-around-carry sum: any carry out of the low byte is added back in.
            Dim iHigh As Byte = 0
            Dim iLow As UInteger = 0UI

            ' Take all but the last data byte
            For i As Integer = 0 To aPackage.Length - 2

                ' Example: bytes 200 and 100 give 300, folded to 44 + 1 = 45. The checksum is then
                ' Not 45 = 210.
                iLow = iLow + aPackage(i)

                ' Test carry
                If iLow > 255UI Then
                    iHigh = CByte((iLow And &HF00UL) >> 8)
                    iLow = CUInt(iLow And &HFFUL) + iHigh
                    If iLow = &H100UI Then
                        iLow = 1UI
                    End If
                End If
            Next i

            ' CheckSum = logical not log.summ
            CalcCheckSum = Not CByte(iLow)

        End Function

#End Region

        ''' <summary>
        ''' Left empty, so StartAppInternal sends nothing over the UART link.
        ''' </summary>
        Protected Overrides Sub StartAppInternal()
            ' No code here
        End Sub

    End Class

End Namespace
