' Base class for bootloader protocols that talk to a device over a serial link. It reads the
' bootloader's identity and flash geometry, writes the reset vector, application header and flash
' pages, and sends a ready command. Every command passes through the TransferData overloads, which
' all funnel into an abstract eight-argument TransferData that derived classes implement;
' TransferRawPacket offers a generic send-and-wait exchange with retries. The overloads that
' accept a StructBootloaderInfo depend on GetBootloaderInfo having filled it, because they unbox
' the page size and reset-vector timeout it parsed. Each command method stores its timeout in a
' shared property before transferring, then judges success by comparing the reply with the
' protected command byte arrays.
Imports System.ComponentModel

Namespace GarroVik.Communication

    ''' <remarks>Only to be used by universal programmer bootloader classes</remarks>
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public MustInherit Class UnknownLDBootloader
        Inherits UnknownBootloader

#Region "General properties/methods"

#Region "Members"

        Private Const WAIT_THREAD_SLEEP_TIME As Integer = 10
        Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5
        Private Const TIMEOUT_READ As Integer = 100
        Private Const TIMEOUT_WRITE As Integer = 100
        Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        ''' <summary>
        ''' Multiplier for the last byte of the info reply: that byte is scaled by this value to
        ''' give the reset-vector write timeout.
        ''' </summary>
        Private Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000
        Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
        Private Const TRANSFER_RETRIES_DATA As Integer = 2
        Private Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5
        Private Const DISCONNECT_DELAY As Integer = 500

        ''' <summary>
        ''' Default timeout for the info query. Several write methods also fall back to it when
        ''' their caller passes a non-positive timeout.
        ''' </summary>
        Protected Const BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF As Integer = 150
        ''' <summary>
        ''' Default for the ready command, 8 * 1000 = 8000, used when SendReadyCommand gets no
        ''' timeout or a non-positive one.
        ''' </summary>
        Protected Const BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY As Integer = 8 * 1000

        ''' <summary>
        ''' Reset-vector timeout used when the bootloader is older than 1.3.0 and so reports no
        ''' maximum, or when the caller passes a non-positive timeout.
        ''' </summary>
        Protected Const WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT As Integer = 18 * 1000
        Protected Const WRITEFLASHPAGE_TIMEOUT_GENERAL As Integer = 150
        Protected Const WRITEFLASHPAGE_TIMEOUT_CAN_GENERAL As Integer = 200

        ''' <summary>
        ''' These are overridable fields rather than constants, so derived classes can replace them.
        ''' The reply checks compare incoming bytes against these arrays, so changing one changes
        ''' what counts as success.
        ''' </summary>
        Protected CMD_BOOTLOADER_INFO As Byte() = {&H60, &H0}
        Protected CMD_BOOTLOADER_WRITE_RESET_VECTOR As Byte() = {&H30}
        Protected CMD_BOOTLOADER_WRITE_PAGE As Byte() = {&H20}
        Protected CMD_BOOTLOADER_WRITE_APP_HEADER As Byte() = {&H38}
        ''' <summary>
        ''' The ready command has two bytes, but its expected reply (next line) has only one, so the
        ''' success check uses the separate result array.
        ''' </summary>
        Protected CMD_BOOTLOADER_READY As Byte() = {&H40, &H0}
        Protected CMD_BOOTLOADER_READY_RESULT As Byte() = {&H40}
        ''' <summary>
        ''' One-element array used as the pattern for an error reply. A reply is treated as an error
        ''' only when it has exactly this length and the same value.
        ''' </summary>
        Protected CMD_BOOTLOADER_ERROR As Byte() = New Byte(0) {}

#End Region ' Members

#Region "Enums"

        ''' <summary>
        ''' Selects which command a TransferData call carries and which reply pattern counts as
        ''' success. The success check maps every member except CMD_BOOTLOADER_INFO to an expected
        ''' reply.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Enum enBootloaderCommands
            CMD_BOOTLOADER_INFO = 0
            CMD_BOOTLOADER_WRITE_RESET_VECTOR
            CMD_BOOTLOADER_WRITE_PAGE
            CMD_BOOTLOADER_WRITE_APP_HEADER
            CMD_BOOTLOADER_READY
        End Enum

#End Region ' Enums

#End Region ' General properties/methods

#Region "Debug methods"

        ''' <summary>
        ''' Tag attached to every debug and trace message from this class, so log output can be
        ''' filtered by source.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "UNKNOWNLDBOOTLOADER"

        ''' <summary>
        ''' These six helpers only forward to the shared Communication routines with the class tag
        ''' added; they differ in whether they carry a byte dump or an exception.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#End Region ' Debug methods

#Region "Properties and methods for connection, disconnection and data transfer"

        ''' <summary>
        ''' These timeouts are not passed to TransferData. Each command method writes its value here
        ''' just before transferring, so each property keeps the last value set until the next
        ''' command of that kind.
        ''' </summary>
        Protected Property CMDBL_BLINF_Timeout As Integer = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
        Protected Property CMDBL_WRITE_RESETV_Timeout As Integer = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
        Protected Property CMDBL_WRITEFLASHPAGE_Timeout As Integer = WRITEFLASHPAGE_TIMEOUT_GENERAL
        Protected Property CMDBL_COMMAND_READY_Timeout As Integer = BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY

        ''' <summary>
        ''' Derived classes open and configure the serial port their transfers use.
        ''' </summary>
        Protected MustOverride Overrides Function InitSerialInterface() As SCommunicationError

#Region "Data transfer methods"

        ''' <summary>
        ''' Every TransferData overload ends up here, receiving a page number that has already been
        ''' computed. Derived classes build and send the actual packet for the given command and
        ''' fill aDataToReceive.
        ''' </summary>
        Friend MustOverride Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend As Byte(), ByVal iDataOffsetToSend As Integer, ByVal iDataPageSizeOrDataBytesToSend As Integer, ByVal iDataPageNumToSend As Integer, ByVal oEndian As IBootloader.enEndian,
                                                  ByRef aDataToReceive As Byte(), ByVal iDataBytesToReceive As Integer) As SCommunicationError

        ''' <summary>
        ''' Generic exchange: send a packet, wait for a reply of the expected size, and retry. The
        ''' loop runs from 0 to iTransferRetriesRawPacket inclusive, so a value of n gives n + 1
        ''' attempts. When iBytesToReceive is 0 or less, the packet is sent once with no wait. The
        ''' returned error carries the received byte count on success.
        ''' </summary>
        Friend Overridable Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As SCommunicationError
            Dim oError As SCommunicationError
            Dim iBytesReceivedTotal As Integer = 0
            Dim iRetry As Integer
            Dim bError As Boolean = False
            oError = New SCommunicationError(ECommunicationError.Success)

            Try
                '
                ' Send and receive attempts
                '
                For iRetry = 0 To iTransferRetriesRawPacket
                    '
                    ' Discard old buffer contents
                    '   
                    Serial.DiscardInBuffer()
                    ' Both buffers are cleared on every attempt, so bytes left over from a
                    ' previous attempt or an earlier command cannot be mistaken for this reply.
                    Serial.DiscardOutBuffer()
                    '
                    ' Send data
                    '
                    Serial.Write(aPacketToSend, 0, iBytesToSend)
                    '
                    ' Receive reply, do we need to wait for one?
                    '
                    If iBytesToReceive > 0 Then
                        '
                        ' Wait until data (or timeout) has been received
                        '
                        If WaitForBytesReceived(iBytesToReceive) >= 0 Then
                            '
                            ' Read out data, what size do we need?
                            '
                            Dim iBytesAvailable As Integer = Port.BytesToRead
                            '
                            ' Just in case that for whatever reason BytesToRead is 0...
                            '
                            If iBytesAvailable = 0 Then
                                ' Falls back to the requested size so the read below still uses a
                                ' buffer of positive length.
                                iBytesAvailable = iBytesToReceive
                            End If
                            Dim aPacketReceived(0 To iBytesAvailable - 1) As Byte
                            iBytesReceivedTotal = Serial.Read(aPacketReceived, 0, iBytesAvailable)
                            '
                            ' Compare whether we received the right amount of data...
                            '
                            If iBytesReceivedTotal = iBytesToReceive Then
                                '
                                ' Fine, exactly as many bytes as we wanted
                                '
                                aPacketToReceive = aPacketReceived
                            Else
                                '
                                ' Received more bytes than requested => The oscilloscope does send some weird trailing bytes,
                                ' maybe also other devices do
                                '
                                ' Check whether anything other than NULL values arrived...
                                '
                                Dim bReplyContainsValues As Boolean = False
                                ' Only the bytes beyond the requested length are scanned. Any
                                ' non-zero byte there makes the reply count as a mismatch, which
                                ' leads to another attempt.
                                For ctr As Integer = iBytesToReceive To aPacketReceived.Length - 1
                                    If aPacketReceived(ctr) <> 0 Then
                                        bReplyContainsValues = True
                                        Exit For
                                    End If
                                Next ctr
                                '
                                ' If not, trim byte array down to the actually needed length
                                '
                                If Not bReplyContainsValues Then
                                    ' Copies into the caller's array, so aPacketToReceive must
                                    ' already be allocated with the requested length. The count is
                                    ' then treated as exact.
                                    System.Array.Copy(aPacketReceived, 0, aPacketToReceive, 0, aPacketToReceive.Length)
                                    iBytesReceivedTotal = iBytesToReceive
                                End If
                            End If

                            ' Ends the retry loop on an exact count. Otherwise the flag stays set,
                            ' and if no attempts remain the method reports NoAnswer.
                            If iBytesReceivedTotal = iBytesToReceive Then
                                bError = False
                                Exit For
                            Else
                                bError = True
                            End If
                        Else
                            bError = True
                            ' Processes pending window messages so the user interface stays
                            ' responsive between retries.
                            System.Windows.Forms.Application.DoEvents()
                            ShowVerboseDebugMessage("TransferRawPacket(): Receive-timeout of " & iTimeoutRead.ToString() & "ms exceeded.", 0)
                        End If
                    Else
                        '
                        ' No answer expected for this command
                        '
                        Exit For
                    End If
                Next iRetry

                If bError Then
                    ' A timeout and a wrong-length reply both produce the same NoAnswer result
                    ' after the last attempt.
                    Return New SCommunicationError(ECommunicationError.ErrorReceived_NoAnswer)
                Else
                    Return New SCommunicationError(ECommunicationError.Success, iBytesReceivedTotal)
                End If
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "TransferRawPacket()", -1)
                ' Any exception from the port calls is logged and returned as an error value; it
                ' is not rethrown.
                Return New SCommunicationError(ECommunicationError.GeneralCommunicationError, ex)
            End Try
        End Function

        ''' <summary>
        ''' Turns a byte offset into the page number the abstract overload expects, measured from
        ''' BaseAddressForPageNum. Example: offset &amp;H1200, page size &amp;H100 and base
        ''' &amp;H1000 give (&amp;H1200 - &amp;H1000) \ &amp;H100 = 2. A size of 0 skips both the
        ''' check and the division and sends page number 0.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend As Byte(), ByVal iDataOffsetToSend As Integer, ByVal iDataPageSizeOrDataBytesToSend As Integer, ByVal oEndian As IBootloader.enEndian,
                                     ByRef aDataToReceive As Byte(), ByVal iDataBytesToReceive As Integer) As SCommunicationError
            Dim iOffsetForPageNum As Integer = 0


            If iDataPageSizeOrDataBytesToSend > 0 AndAlso iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0 Then
                ' For example, offset &H1280 with page size &H100 leaves a remainder of &H80 and
                ' is rejected before anything is sent.
                Return New SCommunicationError(ECommunicationError.InvalidDataSize)                 ' iDataOffsetToSend must be as multiple of iDataPageSizeOrDataBytesToSend
            End If

            If iDataPageSizeOrDataBytesToSend > 0 Then
                iOffsetForPageNum = (iDataOffsetToSend - BaseAddressForPageNum) \ iDataPageSizeOrDataBytesToSend
            End If

            Return TransferData(oBootloaderCommand, aDataToSend, iDataOffsetToSend, iDataPageSizeOrDataBytesToSend, iOffsetForPageNum, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function

        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend As Byte(), ByVal iDataPageSizeOrDataBytesToSend As Integer, ByVal oEndian As IBootloader.enEndian, ByRef aDataToReceive As Byte(), ByVal iDataBytesToReceive As Integer) As SCommunicationError
            ' Sends the whole array from offset 0 as the data size. The value in the third
            ' parameter is passed on in the page-number position of the abstract overload.
            Return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeOrDataBytesToSend, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function

        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByVal oEndian As IBootloader.enEndian, ByRef aDataToReceive As Byte(), ByVal iDataBytesToReceive As Integer) As SCommunicationError
            Dim aDataToSend As Byte() = {}

            ' For commands without a payload: an empty array, offset 0, size 0 and page number 0.
            Return TransferData(oBootloaderCommand, aDataToSend, 0, 0, 0, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function

        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend As Byte(), ByVal iDataPageSizeToSend As Integer, ByVal oEndian As IBootloader.enEndian, ByRef aDataToReceive As Byte()) As SCommunicationError
            ' Like the overload above, except that the expected reply length is taken from the
            ' size of the caller's receive buffer.
            Return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeToSend, oEndian, aDataToReceive, aDataToReceive.Length)
        End Function

#End Region

#End Region ' Properties and methods for connection, disconnection and data transfer

#Region "Properties and methods for transfer of commands"

#Region "Bootloader info"

        ''' <summary>
        ''' Bootloader-specific details parsed from the info reply. Max_WRITERESETV_Timeout is -1
        ''' when the bootloader is older than 1.3.0 and so does not report it.
        ''' </summary>
        Public Structure SLDBootloaderInfo
            Public MCUModel As IBootloader.enMCUModel
            Public PageSize As Integer
            Public PagesNum As Integer
            Public Max_WRITERESETV_Timeout As Integer
        End Structure

        ''' <summary>
        ''' Uses the default info timeout.
        ''' </summary>
        Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As SCommunicationError
            Return GetBootloaderInfo(oBootloaderInfo, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF)
        End Function

        ''' <summary>
        ''' Sends the info command, may repeat it once with a shorter buffer, and parses the reply
        ''' into oBootloaderInfo and a SLDBootloaderInfo. On success the result is also cached in
        ''' BootloaderVersionInfo. A failed transfer, an empty reply or the one-byte error reply
        ''' ends with an error and leaves the cache unchanged.
        ''' </summary>
        Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo, ByVal iTimeout As Integer) As SCommunicationError
            Dim oError As SCommunicationError = New SCommunicationError(ECommunicationError.Success)
            Dim aDataReceived As Byte() = New Byte(0) {}
            Dim iBytesReceived As Integer = 0
            Dim oBootloaderInfoSpecific As New SLDBootloaderInfo

            aDataReceived = New Byte(8 - 1) {}      ' Bootloader version (2 bytes), concrete MCU model (2 bytes), page size (1 byte), pages num (2 bytes), max reset vector timeout (1 byte)
            iBytesReceived = 0

            ' The device number is shown only when HasDeviceNumber is set; otherwise the
            ' placeholder becomes empty.
            DoInvokeInfoUpdate(String.Format("Reading bootloader info {0}...", IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "")))

            ' A non-positive timeout restores the default, so a previously set value is never kept
            ' by accident.
            If iTimeout > 0 Then
                CMDBL_BLINF_Timeout = iTimeout
            Else
                CMDBL_BLINF_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
            End If

            oError = TransferData(enBootloaderCommands.CMD_BOOTLOADER_INFO, IBootloader.enEndian.UNKNOWN, aDataReceived, aDataReceived.Length)
            iBytesReceived = oError.AffectedDataBytesOrElements

            ' And/AndAlso bind tighter than Or, so the query repeats in two cases: a device type
            ' other than LD_CAN__FM3 returned no bytes, or the reply was exactly the one-byte
            ' error pattern.
            If (GetDeviceType() <> EnumBootloaderClass.LD_CAN__FM3 AndAlso Not (iBytesReceived > 0)) _
                Or iBytesReceived = CMD_BOOTLOADER_ERROR.Length AndAlso _
                        ConvertByteArray2Int(aDataReceived, 0, iBytesReceived) = ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length) Then
                '
                ' Seems to be the 209NT bootloader, which was replied a 0x60 0x0 instead of printing out an error
                '
                System.Windows.Forms.Application.DoEvents()
                ' The second attempt asks for 7 bytes instead of 8, without the trailing timeout
                ' byte.
                aDataReceived = New Byte(8 - 2) {}
                iBytesReceived = 0
                oError = TransferData(enBootloaderCommands.CMD_BOOTLOADER_INFO, IBootloader.enEndian.UNKNOWN, aDataReceived, aDataReceived.Length)
                iBytesReceived = oError.AffectedDataBytesOrElements
            End If

            System.Windows.Forms.Application.DoEvents()

            If oError.IsError Then
                Return oError
            Else
                ' Any non-empty reply but the one-byte error is parsed; a short reply is not
                ' rejected at this point.
                If (iBytesReceived > 0) AndAlso Not (iBytesReceived = CMD_BOOTLOADER_ERROR.Length AndAlso _
                        ConvertByteArray2Int(aDataReceived, 0, iBytesReceived) = ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length)) Then
                    ' Bytes 0 and 1 become major and minor. For example, a reply starting 1, 3
                    ' gives version 1.3.0, which selects the newer layout below.
                    oBootloaderInfo.SWVersion = New Version(aDataReceived(0), aDataReceived(1), 0)
                    If oBootloaderInfo.SWVersion >= New Version("1.3.0") Then
                        ' From 1.3.0 on, bytes 2-3 hold the MCU model as a two-byte number.
                        oBootloaderInfo.MCUModel = CType(ConvertByteArray2Int(aDataReceived, 2, 2, True), IBootloader.enMCUModel)
                    Else
                        ' Older bootloaders put a second version pair in bytes 2-3. Only 0.0 and
                        ' 0.1 map to a model; any other pair gives UNKNOWN.
                        Dim oSWVersion2 As New Version(aDataReceived(2), aDataReceived(3), 0)
                        If oSWVersion2 = New Version(0 & "." & 0 & ".0") Then
                            oBootloaderInfo.MCUModel = IBootloader.enMCUModel.RENESAS21257
                        ElseIf oSWVersion2 = New Version(0 & "." & 1 & ".0") Then
                            oBootloaderInfo.MCUModel = IBootloader.enMCUModel.RENESAS21258
                        Else
                            oBootloaderInfo.MCUModel = IBootloader.enMCUModel.UNKNOWN
                        End If
                    End If

                    oBootloaderInfoSpecific.MCUModel = CType(oBootloaderInfo.MCUModel, IBootloader.enMCUModel)
                    Dim iPageSizeExponent As Integer = 0
                    Dim iPageSize As Integer = 1

                    Try
                        ' Page size (2 ** (number of flash addressing bits) in bytes (1 byte)
                        If Not oError.IsError Then
                            ' Byte 4 is a power-of-two exponent. For example, 8 gives 1 << 8 = 256
                            ' bytes. Only results from 8 to 8192 (exponents 3 to 13) are accepted;
                            ' anything else yields InvalidDataSize.
                            iPageSizeExponent = ConvertByteArray2Int(aDataReceived, 4, 1)
                            oBootloaderInfoSpecific.PageSize = iPageSize << iPageSizeExponent
                            If oBootloaderInfoSpecific.PageSize < 8 OrElse oBootloaderInfoSpecific.PageSize > 8192 Then
                                oError = New SCommunicationError(ECommunicationError.InvalidDataSize)
                            End If
                        End If
                    Catch ex As Exception
                        oError = New SCommunicationError(ECommunicationError.GeneralCommunicationError, ex)
                    End Try

                    Try
                        ' Skipped once the page size was rejected, so a bad size is the error that
                        ' gets reported.
                        If Not oError.IsError Then
                            ' Number of pages (2 bytes)
                            oBootloaderInfoSpecific.PagesNum = ConvertByteArray2Int(aDataReceived, 5, 2, True)
                        End If
                    Catch ex As Exception
                        oError = New SCommunicationError(ECommunicationError.GeneralCommunicationError, ex)
                    End Try

                    ' Uses non-short-circuit And, so the version comparison runs even after an
                    ' error. An error still takes the Else branch, which resets the timeout to its
                    ' default.
                    If Not oError.IsError And oBootloaderInfo.SWVersion >= New Version("1.3.0") Then
                        Try
                            ' Maximum reset vector timeout (multiple of TIMEOUT_PARAMETER_COMMIT)
                            oBootloaderInfoSpecific.Max_WRITERESETV_Timeout = ConvertByteArray2Int(aDataReceived, 7, 1) * TIMEOUT_PARAMETER_COMMIT
                            CMDBL_WRITE_RESETV_Timeout = oBootloaderInfoSpecific.Max_WRITERESETV_Timeout
                        Catch ex As Exception
                            oError = New SCommunicationError(ECommunicationError.GeneralCommunicationError, ex)
                        End Try
                    Else
                        ' -1 marks "not reported". WriteResetVector passes it on as a timeout, and
                        ' because it is not positive the default is used there.
                        oBootloaderInfoSpecific.Max_WRITERESETV_Timeout = -1
                        CMDBL_WRITE_RESETV_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
                    End If
                Else
                    ' Reached for an empty reply or the one-byte error reply.
                    oError = New SCommunicationError(ECommunicationError.ErrorReceived_InvalidAnswer)
                End If

                If oError.IsError Then
                    Return oError
                Else

                    ' Only models inside the listed inclusive ranges get a type, and the first
                    ' matching Case wins; STM32F4xx and the LD range both map to MISADEX.
                    Select Case CType(oBootloaderInfo.MCUModel, IBootloader.enMCUModel)
                        Case IBootloader.enMCUModel.UNKNOWN
                            oBootloaderInfo.BootloaderType = EnumBootloader.Unknown
                        Case IBootloader.enMCUModel.RENESAS_R8C_Family_Start To IBootloader.enMCUModel.RENESAS_R8C_Family_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.R8C
                        Case IBootloader.enMCUModel.RENESAS_RL78_Family_Start To IBootloader.enMCUModel.RENESAS_RL78_Family_Middle
                            oBootloaderInfo.BootloaderType = EnumBootloader.RL78
                        Case IBootloader.enMCUModel.RENESAS_RL78_Family_Extended_Start To IBootloader.enMCUModel.RENESAS_RL78_Family_Extended_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.RL78
                        Case IBootloader.enMCUModel.STM32F1xx_Family_Start To IBootloader.enMCUModel.STM32F1xx_Family_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.STM32
                        Case IBootloader.enMCUModel.PIC_Family_Start To IBootloader.enMCUModel.PIC_Family_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.PIC
                        Case IBootloader.enMCUModel.FM4_Family_Start To IBootloader.enMCUModel.FM4_Family_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.FM4
                        Case IBootloader.enMCUModel.FM3_Start To IBootloader.enMCUModel.FM3_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.FM3
                        Case IBootloader.enMCUModel.STM8_Start To IBootloader.enMCUModel.STM8_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.STM8
                        Case IBootloader.enMCUModel.MISADEX_Start To IBootloader.enMCUModel.MISADEX_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.MISADEX
                        Case IBootloader.enMCUModel.NRF51_Series_Start To IBootloader.enMCUModel.NRF51_Series_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.NRF51
                        Case IBootloader.enMCUModel.STM32F4xx_Start To IBootloader.enMCUModel.STM32F4xx_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.MISADEX
                        Case IBootloader.enMCUModel.Cypress_Series_Start To IBootloader.enMCUModel.Cypress_Series_Last
                            oBootloaderInfo.BootloaderType = EnumBootloader.Cypress
                        Case IBootloader.enMCUModel.LD_Start To IBootloader.enMCUModel.LD_End
                            oBootloaderInfo.BootloaderType = EnumBootloader.MISADEX
                        Case Else
                            oBootloaderInfo.BootloaderType = EnumBootloader.Unknown
                    End Select

                    ' Boxed into the general structure. The overloads that take
                    ' StructBootloaderInfo unbox it with DirectCast to get PageSize and the
                    ' reset-vector timeout.
                    oBootloaderInfo.SpecificBootloaderInfo = oBootloaderInfoSpecific

                    ' Cached so other members can read the last successful result.
                    BootloaderVersionInfo = oBootloaderInfo

                    Return oError
                End If
            End If
        End Function

        ''' <summary>
        ''' Picks the expected reply for the command and compares the reply bytes against it.
        ''' CMD_BOOTLOADER_INFO and any unlisted command always give False.
        ''' </summary>
        Protected Overridable Function CheckBootloaderCommandResultForSuccessMessage(ByVal oCommand As enBootloaderCommands, ByVal btarResultBytes As Byte()) As Boolean
            Dim btExpectedResult As Byte() = {}

            Select Case oCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    btExpectedResult = CMD_BOOTLOADER_WRITE_RESET_VECTOR
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    btExpectedResult = CMD_BOOTLOADER_WRITE_PAGE
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    btExpectedResult = CMD_BOOTLOADER_WRITE_APP_HEADER
                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    btExpectedResult = CMD_BOOTLOADER_READY_RESULT
                Case Else
                    Return False
            End Select

            Return CheckBootloaderCommandResultForSuccessMessage(btExpectedResult, btarResultBytes)
        End Function

        Protected Overridable Function CheckBootloaderCommandResultForSuccessMessage(ByVal btExpectedResult As Byte(), ByVal btarResultBytes As Byte()) As Boolean
            ' Success needs a non-empty reply of exactly the expected length whose bytes,
            ' converted to a number, equal the expected pattern. An empty expected array can never
            ' match.
            Return (btarResultBytes.Length > 0 And (btarResultBytes.Length = btExpectedResult.Length AndAlso ConvertByteArray2Int(btarResultBytes, 0, btarResultBytes.Length) = ConvertByteArray2Int(btExpectedResult, 0, btExpectedResult.Length)))
        End Function

        Protected Overridable Function CheckBootloaderCommandResultForErrorMessage(ByVal btarResultBytes As Byte()) As Boolean
            ' True only for a reply of the error pattern's exact length and value.
            Return (btarResultBytes.Length = CMD_BOOTLOADER_ERROR.Length AndAlso ConvertByteArray2Int(btarResultBytes, 0, btarResultBytes.Length) = ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length))
        End Function

        ''' <summary>
        ''' Takes the page size from the parsed info but uses the caller's timeout.
        ''' </summary>
        Public Function WriteResetVector(ByVal btarFlashData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal iStartOffset As Integer, ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo) As SCommunicationError
            Dim oBootloaderInfoSpecific As SLDBootloaderInfo = DirectCast(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)

            Return WriteResetVector(btarFlashData, iTimeout, oEndian, iStartOffset, oBootloaderInfoSpecific.PageSize)
        End Function

        ''' <summary>
        ''' Uses the timeout the bootloader reported. When that is -1 (older than 1.3.0), the main
        ''' overload falls back to its default.
        ''' </summary>
        Public Function WriteResetVector(ByVal btarFlashData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal iStartOffset As Integer, ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo) As SCommunicationError
            Dim oBootloaderInfoSpecific As SLDBootloaderInfo = DirectCast(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)

            Return WriteResetVector(btarFlashData, oBootloaderInfoSpecific.Max_WRITERESETV_Timeout, oEndian, iStartOffset, oBootloaderInfoSpecific.PageSize)
        End Function

        Public Function WriteResetVector(ByVal btarFlashData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal iStartOffset As Integer, ByVal iPageSize As Integer) As SCommunicationError
            ' Always uses the default reset-vector timeout.
            Return WriteResetVector(btarFlashData, WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT, oEndian, iStartOffset, iPageSize)
        End Function

        ''' <summary>
        ''' Rounds the start offset down to a page boundary, sends the reset-vector command with one
        ''' retry setting, and requires the echoed command byte as its reply. iPageSize must be
        ''' nonzero, because it is used as a Mod divisor before any transfer.
        ''' </summary>
        Public Overridable Function WriteResetVector(ByVal btarFlashData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal iStartOffset As Integer, ByVal iPageSize As Integer) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.Success)
            Dim btarDataReceived As Byte()
            Dim iBytesReceived As Integer
            Dim iStartModulus As Integer

            DoInvokeInfoUpdate(String.Format("Writing reset vectors {0}...", IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "")))

            If iTimeout > 0 Then
                CMDBL_WRITE_RESETV_Timeout = iTimeout
            Else
                CMDBL_WRITE_RESETV_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
            End If
            ' Alignment example: offset &H1234 with page size &H100 leaves &H34 and becomes
            ' &H1200. A negative offset such as -300 with 256 gives -300 + 44 = -256, which fails
            ' the test and is clamped to 0.
            iStartModulus = iStartOffset Mod iPageSize
            If iStartModulus <> 0 Then
                If iStartOffset - iStartModulus >= 0 Then
                    iStartOffset = iStartOffset - iStartModulus
                Else
                    iStartOffset = 0
                End If
            End If

            btarDataReceived = New Byte(CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length - 1) {}
            ' The retry count is changed only around this one transfer. It is restored before the
            ' error check below, so an early return does not leave it at 1.
            TransferRetriesData = 1
            oError = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarFlashData, iStartOffset, iPageSize, oEndian, btarDataReceived, btarDataReceived.Length)
            iBytesReceived = oError.AffectedDataBytesOrElements
            TransferRetriesData = 2

            If oError.IsError Then
                Return oError
            End If

            ' And evaluates both sides. The reply check alone decides the result, since a
            ' successful transfer does not report a negative count.
            If iBytesReceived > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarDataReceived) Then
                oError = New SCommunicationError(ECommunicationError.Success)
            Else
                oError = New SCommunicationError(ECommunicationError.ErrorReceived_ExecutionFailed)                 ' Bootloader did not respond with "OK" reply
            End If

            Return oError
        End Function

        ''' <summary>
        ''' This overload uses the info-command timeout, not a page-specific default.
        ''' </summary>
        Public Overridable Function WriteSinglePage(ByVal btarSingleFlashPageData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iPageNum As Integer) As SCommunicationError
            Return WriteSinglePage(btarSingleFlashPageData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, iPageSize, iPageNum)
        End Function

        Public Function WriteSinglePage(ByVal btarFlashPageData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, ByVal iPageNum As Integer) As SCommunicationError
            Dim oBootloaderInfoSpecific As SLDBootloaderInfo = DirectCast(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)

            ' Passes the current value of the page-write timeout property, so it repeats whatever
            ' the last page or header write set.
            Return WriteSinglePage(btarFlashPageData, CMDBL_WRITEFLASHPAGE_Timeout, oEndian, oBootloaderInfoSpecific.PageSize, iPageNum)
        End Function

        ''' <summary>
        ''' Writes one page whose number the caller gives directly. The data is sent from offset 0
        ''' with no alignment and no BaseAddressForPageNum conversion.
        ''' </summary>
        Public Overridable Function WriteSinglePage(ByVal btarSingleFlashPageData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iPageNum As Integer) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.Success)

            ' The buffer must hold exactly one page; any other length is refused before anything
            ' is sent.
            If btarSingleFlashPageData.Length <> iPageSize Then
                Return New SCommunicationError(ECommunicationError.InvalidDataSize)
            Else
                DoInvokeInfoUpdate(String.Format("Writing flash page {0}...", IIf(HasDeviceNumber, "(Device: " + iDeviceNumber.ToString() + ")", "")))

                If iTimeout > 0 Then
                    CMDBL_WRITEFLASHPAGE_Timeout = iTimeout
                Else
                    CMDBL_WRITEFLASHPAGE_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
                End If

                Dim btarDataReceived As Byte()
                Dim iBytesReceived As Integer
                btarDataReceived = New Byte(CMD_BOOTLOADER_WRITE_PAGE.Length - 1) {}
                ' Calls the abstract overload directly, so iPageNum reaches the device unchanged.
                oError = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarSingleFlashPageData, 0, iPageSize, iPageNum, oEndian, btarDataReceived, btarDataReceived.Length)
                iBytesReceived = oError.AffectedDataBytesOrElements

                If oError.IsError Then
                    Return oError
                End If
                '
                ' Did bootloader answer with "OK"?
                '
                If iBytesReceived > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarDataReceived) Then
                    oError = New SCommunicationError(ECommunicationError.Success)
                Else
                    oError = New SCommunicationError(ECommunicationError.ErrorReceived_ExecutionFailed)                 ' Bootloader did not respond with "OK" reply
                End If
                Return oError
            End If
        End Function

        ''' <summary>
        ''' Uses the info-command timeout and forwards the optional wake-up time.
        ''' </summary>
        Public Overridable Function WritePages(ByVal btarFlashData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer,
                                               ByVal iStartAddressResetVectorsOffset As Integer, ByVal iLengthResetVectors As Integer,
                                               ByVal iStartAddressAppHeaderOffset As Integer, ByVal iLengthAppHeader As Integer,
                                               ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange), ByVal iStartOffset As Integer, ByVal iLength As Integer, Optional ByVal iSendWakeUpTime As Integer = -1) As SCommunicationError
            Return WritePages(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, iPageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength, iSendWakeUpTime)
        End Function

        ''' <summary>
        ''' Walks the image page by page from the aligned start offset. It skips the page at the
        ''' application-header and reset-vector addresses and pages in excluded ranges. It writes
        ''' each remaining page (subject to the empty-page test), reports progress, and stops at the
        ''' first failed page. lstExcludeFlashDataAddressRange must be a list, not Nothing, though
        ''' it may be empty.
        ''' </summary>
        Public Overridable Function WritePages(ByVal btarFlashData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer,
                                               ByVal iStartAddressResetVectorsOffset As Integer, ByVal iLengthResetVectors As Integer,
                                               ByVal iStartAddressAppHeaderOffset As Integer, ByVal iLengthAppHeader As Integer,
                                               ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange), ByVal iStartOffset As Integer, ByVal iLength As Integer, Optional ByVal iSendWakeUpTime As Integer = -1) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.Success)
            Dim btarDataReceived As Byte()
            Dim iBytesReceived As Integer = 0, iPageCount As Integer = 0, iPagesToRead As Integer = 0
            Dim iPercentProgress As Integer, iPercentProgressOld As Integer = 0
            Dim startOffsetToIterate As Integer = iStartOffset
            DoInvokeInfoUpdate(String.Format("Writing flash page {0}...", IIf(HasDeviceNumber, "(Device: " + iDeviceNumber.ToString() + ")", "")))

            If iTimeout > 0 Then
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout
            Else
                CMDBL_WRITEFLASHPAGE_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
            End If

            Dim dtStart As DateTime = DateTime.Now
            btarDataReceived = New Byte(CMD_BOOTLOADER_WRITE_PAGE.Length - 1) {}
            ' Same downward alignment as WriteResetVector. It keeps every page offset a multiple
            ' of the page size, which the offset-based TransferData overload requires.
            Dim moduloOffsetToStartAddress = startOffsetToIterate Mod iPageSize
            If moduloOffsetToStartAddress <> 0 Then
                If startOffsetToIterate - moduloOffsetToStartAddress >= 0 Then
                    startOffsetToIterate = startOffsetToIterate - moduloOffsetToStartAddress
                Else
                    startOffsetToIterate = 0
                End If
            End If
            If iLength = 0 Then
                ' A length of 0 means from the aligned start up to the end of the image less one
                ' page; the inclusive loop bound below still reaches that last full page.
                iLength = btarFlashData.Length - startOffsetToIterate - iPageSize
            End If
            ' CInt rounds to the nearest integer. Example: a 4096-byte image, page size 256, start
            ' 0 and length 0 give iLength = 3840 and 15 pages here, while the loop below visits
            ' offsets 0 through 3840, which is 16 pages.
            iPagesToRead = CInt(iLength / iPageSize)
            Dim iOffsetFromStart As Integer = 0
            Dim iPagesCounteredFully As Integer = 0
            ' Both bounds are inclusive. The second one ensures that a full page still fits inside
            ' the image, so a trailing partial page is never sent.
            While startOffsetToIterate + iOffsetFromStart <= startOffsetToIterate + iLength And startOffsetToIterate + iOffsetFromStart <= btarFlashData.Length - iPageSize

                ' Only the page's first address is tested. With a 256-byte page, an excluded range
                ' &H2080-&H2180 skips the page at &H2100 but not the one at &H2000.
                If Not ((startOffsetToIterate + iOffsetFromStart >= iStartAddressAppHeaderOffset And
                        startOffsetToIterate + iOffsetFromStart <= iStartAddressAppHeaderOffset + iPageSize - 1) Or
                        (startOffsetToIterate + iOffsetFromStart >= iStartAddressResetVectorsOffset And
                        startOffsetToIterate + iOffsetFromStart <= iStartAddressResetVectorsOffset + iPageSize - 1) Or
                        Not lstExcludeFlashDataAddressRange.TrueForAll(Function(x As IBootloader.SFlashDataRange) Not (startOffsetToIterate + iOffsetFromStart >= x.StartAddress And startOffsetToIterate + iOffsetFromStart <= x.EndAddress))) Then

                    If FlashEmptyPages OrElse CheckForNonFF(btarFlashData, startOffsetToIterate + iOffsetFromStart, iPageSize) Then  ' Only flash page if there are any bytes that differ from 0xFF
                        ' The page number is derived from the absolute offset in the offset-based
                        ' overload, relative to BaseAddressForPageNum.
                        oError = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarFlashData, startOffsetToIterate + iOffsetFromStart, iPageSize, oEndian, btarDataReceived, btarDataReceived.Length)
                        Dim iCRCReceivedExpected As Integer
                        iCRCReceivedExpected = oError.AffectedDataBytesOrElements
                        iPageCount += 1
                        ' The text shows how many pages were confirmed before this one; the
                        ' current page is not included yet.
                        DoInvokeInfoUpdate(String.Format("Writing flash page " & iPagesCounteredFully & " pages {0}...", IIf(HasDeviceNumber, "(Device: " + iDeviceNumber.ToString() + ")", "")))

                        If iPagesToRead <> 0 Then
                            ' Computed before the counter is incremented, so the first page
                            ' reports 0%. With 15 pages expected, the sixteenth page reports 15 /
                            ' 15 = 100%.
                            iPercentProgress = CInt(iPagesCounteredFully / iPagesToRead * 100)
                        Else
                            iPercentProgress = 100
                        End If

                        ' Progress is raised only when the percentage changes, so many pages with
                        ' the same rounded value produce a single update.
                        If iPercentProgressOld <> iPercentProgress Then
                            iPercentProgressOld = iPercentProgress

                            DoInvokePercentageUpdate(iPercentProgressOld)
                        End If

                        ' The reply check replaces the transfer's own result; only a matching
                        ' reply counts the page as fully written.
                        If iCRCReceivedExpected > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarDataReceived) Then          ' Bootloader did respond with "OK" reply
                            oError = New SCommunicationError(ECommunicationError.Success)
                            iPagesCounteredFully = iPagesCounteredFully + 1
                        Else
                            oError = New SCommunicationError(ECommunicationError.ErrorReceived_ExecutionFailed)                 ' Bootloader did not respond with "OK" reply
                        End If
                    End If
                End If

                ' The first failed page ends the loop and its error is returned. Later pages are
                ' not attempted.
                If oError.IsError Then
                    Exit While
                End If
                iOffsetFromStart += iPageSize
                ' A wake-up pulse has to be sent during programming once the wake-up time has elapsed
                If CInt(DateTime.Now.Subtract(dtStart).TotalMilliseconds) >= iSendWakeUpTime Then
                    ' The base implementation of SendWakeUp does nothing.
                    SendWakeUp()
                End If
            End While
            ' 100% is reported only when the loop ends without an error, including when every page
            ' was skipped.
            If Not oError.IsError Then
                DoInvokePercentageUpdate(100)
            End If
            ' Counts pages sent, including any whose reply did not match, not only confirmed ones.
            ShowVerboseDebugMessage("WritePages(): Pages written: " & iPageCount.ToString(), -1)
            Return oError
        End Function

        'override in 209GC for wakeup
        Protected Overridable Sub SendWakeUp()

        End Sub

        ''' <summary>
        ''' Takes the page size from the parsed info. No wake-up time is passed, so the default of
        ''' -1 applies.
        ''' </summary>
        Public Function WritePages(ByVal btarFlashData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, ByVal iStartAddressResetVectorsOffset As Integer, ByVal iLengthResetVectors As Integer, ByVal iStartAddressAppHeaderOffset As Integer, ByVal iLengthAppHeader As Integer, ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange), ByVal iStartOffset As Integer, ByVal iLength As Integer) As SCommunicationError
            Dim oBootloaderInfoSpecific As SLDBootloaderInfo = DirectCast(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)

            Return WritePages(btarFlashData, iTimeout, oEndian, oBootloaderInfoSpecific.PageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength)
        End Function

        ''' <summary>
        ''' Same as above, but with the info-command timeout.
        ''' </summary>
        Public Function WritePages(ByVal btarFlashData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, ByVal iStartAddressResetVectorsOffset As Integer, ByVal iLengthResetVectors As Integer, ByVal iStartAddressAppHeaderOffset As Integer, ByVal iLengthAppHeader As Integer, ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange), ByVal iStartOffset As Integer, ByVal iLength As Integer) As SCommunicationError
            Dim oBootloaderInfoSpecific As SLDBootloaderInfo = DirectCast(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)

            Return WritePages(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, oBootloaderInfoSpecific.PageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength)
        End Function

        ''' <summary>
        ''' Takes the page size from the parsed info but uses the caller's timeout.
        ''' </summary>
        Public Function WriteAppHeader(ByVal btarFlashData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, ByVal iStartAddressAppHeaderOffset As Integer) As SCommunicationError
            Dim oBootloaderInfoSpecific As SLDBootloaderInfo = DirectCast(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)

            Return WriteAppHeader(btarFlashData, iTimeout, oEndian, oBootloaderInfoSpecific.PageSize, iStartAddressAppHeaderOffset)
        End Function

        Public Function WriteAppHeader(ByVal btarFlashData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, ByVal iStartAddressAppHeaderOffset As Integer) As SCommunicationError
            Dim oBootloaderInfoSpecific As SLDBootloaderInfo = DirectCast(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)

            Return WriteAppHeader(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, oBootloaderInfoSpecific.PageSize, iStartAddressAppHeaderOffset)
        End Function

        Public Function WriteAppHeader(ByVal btarFlashData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iStartAddressAppHeaderOffset As Integer) As SCommunicationError
            Return WriteAppHeader(btarFlashData, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF, oEndian, iPageSize, iStartAddressAppHeaderOffset)
        End Function


        ''' <summary>
        ''' Sends the application-header command with the data at the given offset, which must be a
        ''' multiple of iPageSize or InvalidDataSize is returned. It shares the page-write timeout
        ''' property with WritePages and WriteSinglePage.
        ''' </summary>
        Public Overridable Function WriteAppHeader(ByVal btarFlashData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iStartAddressAppHeaderOffset As Integer) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.Success)
            Dim btarDataReceived As Byte()
            Dim iBytesReceived As Integer

            DoInvokeInfoUpdate(String.Format("Writing application header {0}...", IIf(HasDeviceNumber, "(Device: " + iDeviceNumber.ToString() + ")", "")))

            If iTimeout > 0 Then
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout
            Else
                CMDBL_WRITEFLASHPAGE_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
            End If

            btarDataReceived = New Byte(CMD_BOOTLOADER_WRITE_APP_HEADER.Length - 1) {}
            ' The header offset is converted to a page number relative to BaseAddressForPageNum,
            ' like any page offset.
            oError = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btarFlashData, iStartAddressAppHeaderOffset, iPageSize, oEndian, btarDataReceived, btarDataReceived.Length)
            iBytesReceived = oError.AffectedDataBytesOrElements

            If oError.IsError Then
                Return oError
            End If

            ' Success requires the one-byte echo defined in CMD_BOOTLOADER_WRITE_APP_HEADER.
            If iBytesReceived > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btarDataReceived) Then
                oError = New SCommunicationError(ECommunicationError.Success)
            Else
                oError = New SCommunicationError(ECommunicationError.ErrorReceived_ExecutionFailed)
            End If

            Return oError
        End Function

        Public Overridable Function SendReadyCommand() As SCommunicationError
            ' Uses the longer ready-command default rather than the info timeout.
            Return SendReadyCommand(BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY)
        End Function

        ''' <summary>
        ''' Sends the ready command with no payload and expects the one-byte
        ''' CMD_BOOTLOADER_READY_RESULT reply. A non-positive timeout restores the default.
        ''' </summary>
        Public Overridable Function SendReadyCommand(ByVal iTimeout As Integer) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.Success)
            Dim iBytesReceived As Integer
            Dim btarDataReceived As Byte()

            DoInvokeInfoUpdate(String.Format("Sending ready command {0}...", IIf(HasDeviceNumber, "(Device: " + iDeviceNumber.ToString() + ")", "")))

            If iTimeout > 0 Then
                CMDBL_COMMAND_READY_Timeout = iTimeout
            Else
                CMDBL_COMMAND_READY_Timeout = BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY
            End If

            btarDataReceived = New Byte(CMD_BOOTLOADER_READY_RESULT.Length - 1) {}
            ' The receive buffer is sized from the result array, not from the two-byte command, so
            ' exactly one byte is expected.
            oError = TransferData(enBootloaderCommands.CMD_BOOTLOADER_READY, IBootloader.enEndian.UNKNOWN, btarDataReceived, btarDataReceived.Length)
            iBytesReceived = oError.AffectedDataBytesOrElements

            If oError.IsError Then
                Return oError
            End If

            If iBytesReceived > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_READY, btarDataReceived) Then
                oError = New SCommunicationError(ECommunicationError.Success)
            Else
                oError = New SCommunicationError(ECommunicationError.ErrorReceived_ExecutionFailed)
            End If

            Return oError
        End Function

#End Region ' Bootloader info

#End Region ' Properties and methods for transfer of commands

    End Class


End Namespace
