' Flashes firmware or bootloader images to a connected control box, and reads the sizes of its
' factory and adaptive parameter images. FlashFirmware checks the image loaded into the per-index
' flasher in CommData and makes sure a communication object exists. It then runs the flasher,
' translates its ECommunicationError into an (enCommunicationErrors, SCommunicationError) pair and
' reinitialises the link. ReconnectAfterFlashing polls CheckCBIsAlive until the box answers or a
' configured window runs out. The size readers read one ID field through ReadIDDataLowLevel and
' convert it to an integer. Every method is marked Synchronized, so calls on one instance run one
' at a time.
Imports System.Runtime.CompilerServices
Imports GarroVik.Tools
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.EventArguments
Imports GarroVik.Communication.Base.ControlBoxStack

Namespace CommHigh

    Partial Public Class CommBase
        Implements IDisposable

#Region "Private members - Bootloader"

        ''' <summary>
        ''' Flashes the image loaded for slot iIndex. settings.flashBootloaderImage chooses
        ''' bootloader or application content, and the first tuple element
        ''' (CheckHexFileControlboxIdentifier) chooses which flasher overload runs. The control box
        ''' is reinitialised before returning, except on the early image-content returns.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function FlashFirmware(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                            ByVal iIndex As Integer,
                                            ByVal settings As (CheckHexFileControlboxIdentifier As Boolean, EOnlyfor As EDeviceClasses, IgnoreNextDeviceTypes As Boolean, flashBootloaderImage As Boolean)) As (enumError As enCommunicationErrors, [error] As SCommunicationError)

            ' The default holds error value zero, but every path below overwrites it before it is
            ' returned.
            Dim result = (enumError:=CType(0, enCommunicationErrors), [error]:=New SCommunicationError)

            ' Null-conditional: if CommData is Nothing the condition is not True, and the method
            ' reports EC_COMM_ERR_CB_NOT_INITIALIZED, the same code used when no image is loaded
            ' for iIndex.
            If CommData?.IsFlashImageFileLoaded(iIndex) Then

                ' The flasher is configured before any check with the current communication
                ' object; that object is assigned again below if it has to be created first.
                CommData.Flasher(iIndex).BootloaderUpdater = settings.flashBootloaderImage
                CommData.Flasher(iIndex).CBCommunicationObject = CBCommunicationObject

                ' The content check is skipped when the parser is missing or reports no image
                ' types, because comparing to Nothing tests for zero and a null result makes the
                ' If false.
                If Not CommData.Flasher(iIndex).FlashImageParser?.getAvailableFlashImageTypes = Nothing Then

                    'Check entire HEX-file content 
                    If settings.flashBootloaderImage AndAlso CommData.Flasher(iIndex).FlashImageParser?.getAvailableFlashImageTypes.HasFlag(FlashTool.Parser.SolleDex.EFlashImageType.BOOTLOADER) = False Then
                        ' A bootloader flash requires BOOTLOADER content in the image. These early
                        ' returns leave before the reinitialisation at the end of the method.
                        Return (enCommunicationErrors.EC_COMM_ERR_JOS_INVALID_IMAGE_CONTENT, New SCommunicationError(ECommunicationError.EC_COMM_ERR_JOS_INVALID_IMAGE_CONTENT))
                    ElseIf Not settings.flashBootloaderImage AndAlso CommData.Flasher(iIndex).FlashImageParser?.getAvailableFlashImageTypes.HasFlag(FlashTool.Parser.SolleDex.EFlashImageType.APPLICATION) = False Then
                        ' An application flash requires APPLICATION content.
                        Return (enCommunicationErrors.EC_COMM_ERR_JOS_INVALID_IMAGE_CONTENT, New SCommunicationError(ECommunicationError.EC_COMM_ERR_JOS_INVALID_IMAGE_CONTENT))
                    End If

                End If

                'Initialize Communication first, if it's not already done 
                If CBCommunicationObject Is Nothing Then
                    ' Opens the port with arguments False, 0, False. The new object is handed to
                    ' the flasher at once, because the earlier assignment set it to Nothing.
                    Call InitControlboxOpenPort(False, 0, False)
                    CommData.Flasher(iIndex).CBCommunicationObject = CBCommunicationObject
                End If
                ' The result of the alive check is discarded, so flashing goes ahead whether or
                ' not the box answered.
                Call CheckCBIsAlive(oConnectedControlboxInfo, False)

                ' The flasher's hex-file identifier check comes from the
                ' AppSettings_FlashToolCBHexFileCheck config entry (default False), not from the
                ' settings tuple passed in.
                CommData.Flasher(iIndex).CheckHexFileControlboxIdentifier = Tools.Utilities.clsSettings.getConfigBoolean(My.Settings, "AppSettings_FlashToolCBHexFileCheck", False, False)

                Dim otError As ECommunicationError = ECommunicationError.EC_NOERROR
                ' Item1 is the CheckHexFileControlboxIdentifier element. When it is True the
                ' overload taking IgnoreNextDeviceTypes runs; otherwise the overload limited to
                ' the EOnlyfor device class runs.
                If settings.Item1 Then
                    otError = CommData.Flasher(iIndex).FlashFirmware(settings.IgnoreNextDeviceTypes)
                Else
                    otError = CommData.Flasher(iIndex).FlashFirmware(settings.EOnlyfor)
                End If
                ' Maps the flasher's ECommunicationError to the matching enCommunicationErrors
                ' value and keeps the original code inside SCommunicationError for the caller.
                Select Case otError

                    Case ECommunicationError.EC_NOERROR
                        result = (enCommunicationErrors.OK, New SCommunicationError)
                    Case ECommunicationError.EC_COMM_ERR_XCP_PACKET_NOT_ACKNOWLEDGED
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_PACKET_NOT_ACKNOWLEDGED, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_GENERAL
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_GENERAL, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_SEQUENCE
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_SEQUENCE, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_BUSY
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_BUSY, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_NO_WRITE_MEMORY
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_NO_WRITE_MEMORY, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_UNKNOWN_COMMAND
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_UNKNOWN_COMMAND, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_OUT_OF_RANGE
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_OUT_OF_RANGE, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_WRITE_PROTECTED
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_WRITE_PROTECTED, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_VERIFY_FAILED
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_VERIFY_FAILED, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_MODE_NOT_VALID_ACT_SESSION_STATUS
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_MODE_NOT_VALID_ACT_SESSION_STATUS, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_XCP_MODE_NOT_VALID_ACT_RESOURCE_PROTECTION_STATUS
                        result = (enCommunicationErrors.EC_COMM_ERR_XCP_MODE_NOT_VALID_ACT_RESOURCE_PROTECTION_STATUS, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_NO_IMAGE_AVAILABLE
                        result = (enCommunicationErrors.EC_COMM_ERR_NO_IMAGE_AVAILABLE, New SCommunicationError(ECommunicationError.EC_COMM_ERR_NO_IMAGE_AVAILABLE))
                    Case ECommunicationError.EC_COMM_ERR_BOOTLOADER_NOT_CONFIGURED
                        result = (enCommunicationErrors.EC_COMM_ERR_BOOTLOADER_NOT_CONFIGURED, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_CHECK_HEX_FILE_CONTROLBOX_ID_DIFFERENT
                        result = (enCommunicationErrors.EC_COMM_ERR_CHECK_HEX_FILE_CONTROLBOX_ID_DIFFERENT, New SCommunicationError(otError))
                    Case ECommunicationError.EC_COMM_ERR_INVALID_LOCK_INFO_IN_INI
                        result = (enCommunicationErrors.EC_COMM_ERR_INVALID_LOCK_INFO_IN_INI, New SCommunicationError(otError))

                    Case ECommunicationError.EC_COMM_ERR_JOS_INVALID_IMAGE_CONTENT
                        result = (enCommunicationErrors.EC_COMM_ERR_JOS_INVALID_IMAGE_CONTENT, New SCommunicationError(otError))

                    ' All eight EEPROM codes collapse into EEPROM_ACCESS_DENIED on the enum side,
                    ' so the precise code survives only in the SCommunicationError.
                    Case ECommunicationError.EC_COMM_ERR_EEPROM_CONFIGURATION,
                            ECommunicationError.EC_COMM_ERR_EEPROM_INSUFFICIENT_MEMORY,
                            ECommunicationError.EC_COMM_ERR_EEPROM_DEFINITION_NOT_SUPPORTED,
                            ECommunicationError.EC_COMM_ERR_EEPROM_ID_OUT_OF_RANGE,
                            ECommunicationError.EC_COMM_ERR_EEPROM_PARAM_INVALID,
                            ECommunicationError.EC_COMM_ERR_EEPROM_ADDR_ALIGNMENT,
                            ECommunicationError.EC_COMM_ERR_EEPROM_SIZE_ALIGNMENT,
                            ECommunicationError.EC_COMM_ERR_EEPROM_ACCESS_DENIED
                        result = (enCommunicationErrors.EC_COMM_ERR_EEPROM_ACCESS_DENIED, New SCommunicationError(otError))
                    ' Any code not listed becomes EC_COMM_ERR_UNSPECIFIC_FATAL_ERR, with the
                    ' original code still kept in SCommunicationError.
                    Case Else
                        result = (enCommunicationErrors.EC_COMM_ERR_UNSPECIFIC_FATAL_ERR, New SCommunicationError(otError))
                End Select
            Else
                result = (enCommunicationErrors.EC_COMM_ERR_CB_NOT_INITIALIZED, New SCommunicationError(ECommunicationError.EC_COMM_ERR_CB_NOT_INITIALIZED))
            End If

            'Reconnection to battery supply of TTC device can happen only if extCPU sends SIP_RESTART_REQ to manager.
            'IF YOU FAIL TO OPEN COMMUNICATION AFTER FLASHING, PLEASE BE SURE THAT SIP_RESTART_REQ IS SENT BY EXTCPU FRAMEWORK
            Try
                ' The wait before reinit happens only when Item1 is True.
                ' ReconnectAfterFirmwareFlashTimeoutMin goes to Thread.Sleep, so it is in
                ' milliseconds.
                If settings.Item1 Then
                    System.Threading.Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)
                End If
                ' Reinitialisation runs whether or not flashing succeeded. Any exception from the
                ' wait or ReinitCB is swallowed, so the flash result is still returned.
                ReinitCB()
            Catch ex As Exception

            End Try

            Return result

        End Function


        ''' <summary>
        ''' Waits for the first connected control box to come back after flashing. Returns the
        ''' elapsed milliseconds plus the minimum timeout, or -1 once
        ''' ReconnectAfterFirmwareFlashTimeoutMax is reached.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReconnectAfterFlashing() As Long

            ' Only the first connected box is watched; any other connected box is not polled here.
            Dim oConnectedControlboxInfo = FirstConnectedControlboxInfo

            'For CBX100/TTC200 new parameters are read, that could change the CB configuration (e.g. number of sensors, addtional modules, Button use, Tag use, etc...)
            If oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.TTC200 Or oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.CBX100 Then 'Wait until CB was resetted
                ' Sleeping before ReinitCB means the link is rebuilt only after the reset window.
                ' Other device types go straight to polling.
                System.Threading.Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)
                Call ReinitCB()
            End If

            Dim iStartConnection As Long = Now.Ticks
            ' Fixed pause between alive checks. Because it is a positive constant, the >= 0 test
            ' below always passes.
            Dim iWaitAfterCB_isAliveFailed As Integer = 150
            ' Item2 is the SCommunicationError of the alive check, and the loop keeps polling
            ' while it reports an error.
            While CheckCBIsAlive(oConnectedControlboxInfo, False).Item2.IsError
                If iWaitAfterCB_isAliveFailed >= 0 Then System.Threading.Thread.Sleep(iWaitAfterCB_isAliveFailed)
                ' The elapsed time is offset by the minimum timeout for every device type.
                ' Example: with Min 2000 and Max 10000, polling gives up once about 8000 ms have
                ' passed since iStartConnection, after at most about 53 pauses of 150 ms.
                Dim iDuration As Long = ((Now.Ticks - iStartConnection) \ TimeSpan.TicksPerMillisecond) + oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin
                If iDuration >= oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMax Then
                    Return -1
                End If
            End While

            ' Success returns the same formula, so an answer on the first check yields about Min,
            ' for example 2000.
            Return ((Now.Ticks - iStartConnection) \ TimeSpan.TicksPerMillisecond) + oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin

        End Function

#End Region

#Region "Private members - Read Image Sizes (only from CB manager)"
        ''' <summary>The image size of the factory parameter is read.</summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function ReadFactoryParameterSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iImageSize As Integer) As SCommunicationError

            Dim tError As New SCommunicationError
            Dim aImageSize() As Byte
            Dim iCBIDSize As Integer
            Dim iMaxCommand As Integer = 0
            Dim otErrCode As Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode = Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.ERR_NO_ERROR

            ' The out value starts at 0, which is what a caller sees when the box is not
            ' initialised; a failed read sets -2 instead.
            iImageSize = 0

            If oConnectedControlboxInfo.IsControlboxInitialized = False Then
                Return New SCommunicationError(ECommunicationError.EC_COMM_ERR_CB_NOT_INITIALIZED)
            End If

            ' The byte length of the MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM field depends on the
            ' device type, and the same length bounds the conversion below.
            iCBIDSize = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)
            aImageSize = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)
            ' Zeroing means any byte the read leaves untouched contributes zero to the converted
            ' size.
            Array.Clear(aImageSize, 0, aImageSize.Length)

            ' The read fills aImageSize in place, and only tError decides whether the size is
            ' used.
            tError = Me.ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM,
                                       aImageSize, iMaxCommand, 1, otErrCode)
            If Not tError.IsError Then
                ' Converts the first iCBIDSize bytes, starting at offset 0, into an Int32 that
                ' becomes the reported size.
                iImageSize = Tools.Utilities.clsConvert.convertByteArray2Int32(aImageSize, 0, iCBIDSize, False)
            Else
                ' -2 marks a failed read, distinct from the 0 left when the box is not
                ' initialised. The read's own error is returned.
                iImageSize = -2
            End If
            Return tError
        End Function

        ''' <summary>The image size of the adaptive parameter is read.</summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function ReadAdaptiveParameterSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iImageSize As Integer) As SCommunicationError

            Dim tError As New SCommunicationError
            Dim aImageSize() As Byte
            Dim iCBIDSize As Integer
            Dim iMaxCommand As Integer = 0
            Dim otErrCode As Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode = Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.ERR_NO_ERROR

            ' Same sentinels as the factory reader: 0 when the box is not initialised, -2 after a
            ' failed read.
            iImageSize = 0

            If oConnectedControlboxInfo.IsControlboxInitialized = False Then
                Return New SCommunicationError(ECommunicationError.EC_COMM_ERR_CB_NOT_INITIALIZED)
            End If

            ' Uses the MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM field, whose byte length also
            ' depends on the device type.
            iCBIDSize = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)
            aImageSize = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(aImageSize, 0, aImageSize.Length)

            tError = Me.ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM,
                                       aImageSize, iMaxCommand, 1, otErrCode)

            If Not tError.IsError Then
                ' Converts the first iCBIDSize bytes into the adaptive image size.
                iImageSize = Tools.Utilities.clsConvert.convertByteArray2Int32(aImageSize, 0, iCBIDSize, False)
                ' Unlike the factory reader, success returns a new SCommunicationError rather than
                ' the read's own result.
                Return New SCommunicationError
            Else
                ' A failed read yields -2, and the read's error is passed back unchanged.
                iImageSize = -2
                Return tError
            End If
        End Function
#End Region

    End Class
End Namespace
