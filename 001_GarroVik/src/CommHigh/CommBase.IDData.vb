' Reads and writes identification data entries of a connected control box, and runs firmware
' flashing across the loaded flash images. ReadIDDataParsed and WriteIDData build a buffer sized
' by the ID info parser and pass it to the synchronized low-level routines. They then turn the
' returned SCommunicationError into a tuple that also carries a coarse enCommunicationErrors
' value. Both low-level routines run the same guard sequence: the port must be open, the control
' box initialized, and the control box alive, which is probed while multicast traffic is paused.
' They share a retry loop that stops on a full-length transfer or an undefined-page error packet.
' FlashFirmware walks the sorted flashers in order and stops at the first failure.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.CompilerServices
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Exceptions
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.Tools

Namespace CommHigh

Partial Public Class CommBase
#Region "Methods - High Level"
    ''' <summary>
    ''' Only a successful read is decoded; on failure formattedValue is an empty string and
    ''' READ_ERROR is returned. The buffer comes from the parser so its length matches the entry,
    ''' and it is passed ByRef because the low-level read may replace it with ReDim.
    ''' </summary>
    Public Function ReadIDDataParsed(oConnectedControlboxInfo As clsConnectedControlboxInfo, oEnCBID As ECBIDData, ByRef formattedValue As String) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim oCommError As New SCommunicationError(ECommunicationError.NO_ERROR)
        Dim aDataReadRaw As Byte()
        Dim read_length As Integer = 0
        Dim strFormattedValue = ""

        aDataReadRaw = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oEnCBID, oConnectedControlboxInfo.Controlbox.DeviceType)

        oCommError = ReadIDDataLowLevel(oConnectedControlboxInfo, oEnCBID, aDataReadRaw, read_length)

        If Not oCommError.IsError Then
            ' data read set into clsCBIDData object
            Dim controlboxDataElement As clsCBIDDataElement = New clsCBIDData(oConnectedControlboxInfo).getControlboxIDDataElement(oEnCBID)
            controlboxDataElement.RawData = aDataReadRaw
            strFormattedValue = controlboxDataElement.FormattedValue
        End If

        formattedValue = strFormattedValue
        If oCommError.IsError Then
            Return (enCommunicationErrors.READ_ERROR, oCommError)
        Else
            Return (enCommunicationErrors.OK, oCommError)
        End If
    End Function

    ''' <summary>
    ''' aDataWrite may be shorter than the entry: it is copied over the start of a template buffer
    ''' from the parser, so the trailing bytes keep the template's content. Example: for an 8-byte
    ''' entry and 3 caller bytes, bytes 0–2 come from the caller and 3–7 from the template, and the
    ''' result is OK only if the device confirms 8 bytes.
    ''' </summary>
    Public Function WriteIDData(oConnectedControlboxInfo As clsConnectedControlboxInfo, oCBID As ECBIDData, aDataWrite As Byte()) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim oCommError As New SCommunicationError(ECommunicationError.NO_ERROR)
        Dim iLengthOrResult As Integer = 0

        Dim iExpected As Integer
        Dim aDataWriteRaw As Byte()

        iExpected = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False)
        aDataWriteRaw = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType)

        ' Data longer than the entry is rejected before anything is sent to the device.
        If aDataWriteRaw.Length < aDataWrite.Length Then
            Return (enCommunicationErrors.CONTROLBOX_ERROR, New SCommunicationError(ECommunicationError.LOC_CHECKED_FAILED))
        Else
            ' The low-level write has no handler around the device call, so exceptions thrown
            ' there land in this Catch.
            Try
                Array.Copy(aDataWrite, 0, aDataWriteRaw, 0, aDataWrite.Length)
                oCommError = WriteIDDataLowLevel(oConnectedControlboxInfo, oCBID, aDataWriteRaw, iLengthOrResult)
            Catch ex As Exception
                iLengthOrResult = -1
                Return (enCommunicationErrors.CONTROLBOX_ERROR, New SCommunicationError(ECommunicationError.CATCHED_EXCEPTION, ex))
            End Try
        End If

        ' A write with no error code still fails here if the confirmed byte count differs from the
        ' entry length. A read-only entry returns early from the low-level routine and leaves
        ' iLengthOrResult at 0.
        If oCommError.IsError OrElse iLengthOrResult <> iExpected Then
            Return (enCommunicationErrors.WRITE_ERROR, oCommError)
        Else
            Return (enCommunicationErrors.OK, oCommError)
        End If
    End Function

    ''' <summary>
    ''' Synchronized locks on the instance, so reads and writes through this object run one at a
    ''' time. iLengthOrResult is -1 on any failure, otherwise the byte count reported by the device.
    ''' iRetries counts extra attempts: the default 1 gives two attempts, and a negative value is
    ''' clamped to a single attempt. oErrorCode receives the XCP error packet code when the device
    ''' answers with an error packet.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function ReadIDDataLowLevel(oConnectedControlboxInfo As clsConnectedControlboxInfo, oCBID As ECBIDData, ByRef aDataRead As Byte(), ByRef iLengthOrResult As Integer, Optional iRetries As Integer = 1, Optional ByRef oErrorCode As Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode = Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE) As SCommunicationError
        Dim oCommError As New SCommunicationError(ECommunicationError.NO_ERROR)

        Dim oPacketInfo As New SPacketInfo()

        If iRetries < 0 Then iRetries = 0

        If Not IsCOMPortOpen Then
            iLengthOrResult = -1
            Return New SCommunicationError(ECommunicationError.PORT_NOT_OPEN)
        ElseIf Not oConnectedControlboxInfo.IsControlboxInitialized Then
            iLengthOrResult = -1
            Return New SCommunicationError(ECommunicationError.NOT_INITIALIZED)
        ElseIf Not oConnectedControlboxInfo.IsControlboxAlive Then
            ' The multicast pause flag is saved and restored in Finally, so it is not left set if
            ' CheckCBIsAlive throws. The second argument is True only for the CAN port types.
            Dim bMultiCastComPauseOld As Boolean = CBCommunicationObject.PauseMulticastCommunication
            Try
                ' Pause MulticastCommunication in case of CanOverEthernet, Deadlock issue otherwise -> no answer from Controlbox
                CBCommunicationObject.PauseMulticastCommunication = True
                CheckCBIsAlive(oConnectedControlboxInfo, Me.PortType = EPortType.Can_USB_COM OrElse Me.PortType = EPortType.Can_LAN OrElse Me.PortType = EPortType.Can_CVIL_USB OrElse Me.PortType = EPortType.Can_CVIL_LAN, EDeviceClasses.NONE)
            Finally
                CBCommunicationObject.PauseMulticastCommunication = bMultiCastComPauseOld
            End Try

            ' The probe may update the alive state; if the box is still silent, no transfer is
            ' attempted.
            If Not oConnectedControlboxInfo.IsControlboxAlive Then
                iLengthOrResult = -1
                Return New SCommunicationError(ECommunicationError.SILENT_CONTROLBOX)
            End If
        End If

        For iRetry As Integer = 0 To iRetries
            Try
                Dim iLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False)
                Dim iLengthTotal As Integer = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False)

                ' The buffer is resized to the entry length when its length differs, so ReadID
                ' gets a buffer of the expected size.
                If aDataRead?.Length <> iLength Then ReDim aDataRead(iLength - 1)

                oCommError = oConnectedControlboxInfo.Controlbox.ReadID(aDataRead, oCBID, iLength, iLengthTotal)

                ' Do something with special irrelevant or logged error codes

                If oCommError.HasInternalPacketInfo Then oPacketInfo = oCommError.InternalPacketInfo

                Try
                    ' The cast to the XCP error enum can fail; that exception is swallowed and
                    ' oErrorCode keeps its previous value.
                    If oCommError.ErrorCode = ECommunicationError.ERRORPACKET_RETURNED AndAlso oPacketInfo.IsErrorPacket Then
                        oErrorCode = CType(oPacketInfo.ErrorCode, Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode)
                    End If
                Catch ex As Exception
                    ' thrown if cast could not be done
                End Try
            Catch ex As Exception
                ' An exception from the parser or from ReadID ends the method at once, with no
                ' further retries.
                iLengthOrResult = -1
                Return New SCommunicationError(ECommunicationError.CATCHED_EXCEPTION, ex)
            End Try

            If oCommError.IsError Then
                iLengthOrResult = -1
            Else
                iLengthOrResult = oCommError.AffectedDataBytesOrElements
            End If

            ' Retrying stops once the full entry length was transferred, or once the device
            ' reported an undefined page, where another attempt is not expected to help. Otherwise
            ' the loop runs again, and the error from the last attempt is returned.
            If iLengthOrResult = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False) OrElse oErrorCode = Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.ERR_PAG_UNDEFINED Then
                Exit For
            End If
        Next

        Return oCommError
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function WriteIDDataLowLevel(oConnectedControlboxInfo As clsConnectedControlboxInfo, oCBID As ECBIDData, aDataWrite As Byte(), ByRef iLengthOrResult As Integer, Optional iRetries As Integer = 1, Optional ByRef oErrorCode As Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode = Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE) As SCommunicationError
        Dim oCommError As New SCommunicationError(ECommunicationError.NO_ERROR)

        Dim oPacketInfo As New SPacketInfo()

        If iRetries < 0 Then iRetries = 0

        ' Read-only entries are refused before any port or device check, and iLengthOrResult is
        ' left unchanged.
        If oConnectedControlboxInfo.CBIDInfoParser.getIsReadOnly(oCBID) Then
            Return New SCommunicationError(ECommunicationError.CMD_NOT_SUPPORTED)
        ElseIf Not IsCOMPortOpen Then
            iLengthOrResult = -1
            Return New SCommunicationError(ECommunicationError.PORT_NOT_OPEN)
        ElseIf Not oConnectedControlboxInfo.IsControlboxInitialized Then
            iLengthOrResult = -1
            Return New SCommunicationError(ECommunicationError.NOT_INITIALIZED)
        ElseIf Not oConnectedControlboxInfo.IsControlboxAlive Then
            Dim bMultiCastComPauseOld As Boolean = CBCommunicationObject.PauseMulticastCommunication
            Try
                ' Pause MulticastCommunication in case of CanOverEthernet, Deadlock issue otherwise -> no answer from Controlbox
                CBCommunicationObject.PauseMulticastCommunication = True
                CheckCBIsAlive(oConnectedControlboxInfo, Me.PortType = EPortType.Can_USB_COM OrElse Me.PortType = EPortType.Can_LAN OrElse Me.PortType = EPortType.Can_CVIL_USB OrElse Me.PortType = EPortType.Can_CVIL_LAN, EDeviceClasses.NONE)
            Finally
                CBCommunicationObject.PauseMulticastCommunication = bMultiCastComPauseOld
            End Try

            If Not oConnectedControlboxInfo.IsControlboxAlive Then
                iLengthOrResult = -1
                Return New SCommunicationError(ECommunicationError.SILENT_CONTROLBOX)
            End If
        End If

        For iRetry As Integer = 0 To iRetries
            ' Writes to the ID data location at the parser's address for this entry. The length
            ' sent is the entry length, not aDataWrite.Length.
            oCommError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.ID, aDataWrite, oConnectedControlboxInfo.CBIDInfoParser.getAddress(oCBID), oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False))

            ' Do something with special irrelevant or logged error codes

            If oCommError.HasInternalPacketInfo Then oPacketInfo = oCommError.InternalPacketInfo

            Try
                If oCommError.ErrorCode = ECommunicationError.ERRORPACKET_RETURNED AndAlso oPacketInfo.IsErrorPacket Then
                    oErrorCode = CType(oPacketInfo.ErrorCode, Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode)
                End If
            Catch ex As Exception
                ' thrown if cast could not be done
            End Try

            If oCommError.IsError Then
                iLengthOrResult = -1
            Else
                iLengthOrResult = oCommError.AffectedDataBytesOrElements
            End If

            ' Uses the same exit rule as the read loop: the full length was confirmed, or an
            ' undefined-page error packet came back.
            If iLengthOrResult = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False) OrElse oErrorCode = Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.ERR_PAG_UNDEFINED Then
                Exit For
            End If
        Next

        Return oCommError
    End Function

    ''' <summary>
    ''' Flashes each loaded flasher in sorted order by calling the per-control-box overload with
    ''' that flasher's index. The first error is returned and the remaining flashers are skipped.
    ''' The method returns OK without flashing when CommData is Nothing or no flash image is loaded.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function FlashFirmware(settings As (updateXCP As Boolean, firstFlash As Boolean, fullUpdate As Boolean, updateConfig As Boolean)) As (enCommunicationErrors As enCommunicationErrors, SCommunicationError As SCommunicationError)
        Dim CurrentFlasherIndex As Integer = 0

        If Me.CommData?.IsFlashImageFileLoaded Then
            ' Sorting first keeps CurrentFlasherIndex aligned with the For Each order, because
            ' both the Flasher lookup and the overload use that index.
            Me.CommData.SortFlasher()
            For Each value In Me.CommData.Flasher
                ' Without firstFlash the device class stays NONE, InitControlbox is skipped, and
                ' NONE is passed to the overload.
                Dim deviceClassToFlash As EDeviceClasses = CType(EDeviceClasses.NONE, EDeviceClasses)
                If settings.firstFlash Then
                    ' With fullUpdate, the classes come from the current flasher's own image
                    ' rather than a fixed set.
                    If settings.fullUpdate AndAlso Me.CommData.IsFlashImageFileLoaded Then
                        ' Restriction of flash to available FWs
                        deviceClassToFlash = Me.CommData.Flasher(CurrentFlasherIndex).FlashImageParser.getSupportedDeviceClasses()
                    Else
                        ' Flash everything (Direct call or "Latest" option checked)
                        Select Case PortType
                            ' Otherwise the class set is fixed per port type, with the flags
                            ' combined by Or into one EDeviceClasses value.
                            Case EPortType.CV_USB
                                deviceClassToFlash = EDeviceClasses.XMC_ADBOOT
                            Case EPortType.Can_USB_COM, EPortType.Can_LAN, EPortType.Can_CVIL_USB, EPortType.Can_CVIL_LAN
                                deviceClassToFlash = CType(EDeviceClasses.BSP_BOARD Or EDeviceClasses.EBOOT_FIRSTSTAGE Or EDeviceClasses.EBOOT_CODESYS, EDeviceClasses)
                            Case EPortType.CV_Bluetooth
                                deviceClassToFlash = CType(EDeviceClasses.BOOTLOADER_FIRSTSTAGE Or EDeviceClasses.CONFADJ_PACKAGE Or EDeviceClasses.GUI_BOARD, EDeviceClasses)
                            Case Else ' EPortType.CAN_For_or_COMPORT_For
                                deviceClassToFlash = CType(EDeviceClasses.BOOTLOADER_FIRSTSTAGE Or EDeviceClasses.BOOTLOADER_SECONDSTAGE Or EDeviceClasses.APP_INTEG, EDeviceClasses)
                        End Select
                    End If

                    ' The control box is re-initialized for the selected classes before this
                    ' flasher runs.
                    InitControlbox(False, deviceClassToFlash, False)
                End If
                Dim enCommError = FlashFirmware(Me.FirstConnectedControlboxInfo, CurrentFlasherIndex, (settings.updateXCP, deviceClassToFlash, settings.fullUpdate, settings.updateConfig))
                ' A failed flasher ends the whole run, so CurrentFlasherIndex is never advanced
                ' past it.
                If enCommError.Item2.IsError() = True Then
                    Return enCommError
                End If
                CurrentFlasherIndex += 1
            Next
        End If

        ' Reached when no image is loaded or when every flasher succeeded.
        Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NO_ERROR))
    End Function
#End Region 'Methods - High Level
End Class

End Namespace
