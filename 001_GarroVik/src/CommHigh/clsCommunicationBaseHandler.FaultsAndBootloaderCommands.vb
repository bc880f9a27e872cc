' Reads fault entries and a few status values from connected control boxes, and sends
' bootloader-related commands to them: enter ROM or normal bootloader, start application, goto
' bootloader, key-set download, extended bootloader info, adapter interface settings and ID code
' kill. getFaultEntriesData can call readAllFaultEntries, which stores raw fault elements in the
' box info's FaultEntries property. It then parses that stored list together with a total fault
' count and an operation time read separately. The functions named "AllConnectedControlboxList"
' run a single-box function over a given list, or over ConnectedControlboxInfoList, and gather the
' failing boxes in a new ByRef collection. Most command functions check the device or bootloader
' type, then connect, send the command and call reinitCB inside a Try block that swallows
' exceptions.
Imports GarroVik.Communication
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.DataTypes.Fault
Imports GarroVik.ObjectData

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler

        Implements IDisposable

#Region "Cb int"


#Region "Cb Read Fault"

        ''' <summary>
        ''' Builds the parsed fault list for one box. With bReadOut False nothing is sent to the
        ''' box: whatever FaultEntries already holds is parsed with a fault count and system time of
        ''' zero. With bReadOut True the raw entries are refreshed first, then
        ''' TOTAL_FAULTS_SINCE_CLEAR and OPERATION_TIME are read for the parser. The Boolean result
        ''' of readAllFaultEntries is not checked, so a failed refresh still parses any older
        ''' FaultEntries.
        ''' </summary>
        Private Function getFaultEntriesData(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bReadOut As Boolean, Optional ByVal bIgnoreSecurity As Boolean = False) As List(Of CBCommunicationDataElement.IDataElement)

            Dim oRetVal As New List(Of CBCommunicationDataElement.IDataElement)
            Dim errCode As New SCommunicationError(ECommunicationError.NoError)

            Dim faultEntryCount As Integer = 0
            Dim maxSysTime As UInt32 = 0

            ' A branding mismatch returns an empty list before any read, and stored FaultEntries
            ' are not parsed either.
            If oConnectedControlboxInfo.WrongCBBranding Then
                Return oRetVal
            End If

            If bReadOut Then
                'read CB every time, due to complexity for machinery
                readAllFaultEntries(oConnectedControlboxInfo)

                'fault entry count
                Dim bArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.TOTAL_FAULTS_SINCE_CLEAR, oConnectedControlboxInfo.Controlbox.DeviceType)
                ' The start position is checked after the read; a negative value is handled like a
                ' failed read and leaves the count at zero.
                Dim argIstartPosition As Integer = 0
                errCode = Me.readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.TOTAL_FAULTS_SINCE_CLEAR, bArray, argIstartPosition, ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE)

                If (False = errCode.IsError AndAlso 0 <= argIstartPosition AndAlso (False = (bArray Is Nothing)) AndAlso 2 <= bArray.Length) Then
                    ' Two little-endian bytes form the count, e.g. {0x05, 0x01} gives (1 << 8) + 5
                    ' = 261. CInt is needed before the shift, because VB masks a Byte shift amount
                    ' to 0..7, so shifting a Byte by 8 would leave it unchanged.
                    faultEntryCount = ((CInt(bArray(1)) << 8) + bArray(0))
                Else
                    faultEntryCount = 0
                End If

                'systime
                bArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.OPERATION_TIME, oConnectedControlboxInfo.Controlbox.DeviceType)
                Dim argIstartPosition2 As Integer = 0
                errCode = Me.readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.OPERATION_TIME, bArray, argIstartPosition2, ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE)
                If (False = errCode.IsError AndAlso 0 <= argIstartPosition2 AndAlso (False = (bArray Is Nothing)) AndAlso 4 <= bArray.Length) Then
                    ' The first four bytes become the system time handed to the parser; any failed
                    ' or short read leaves it at 0.
                    maxSysTime = GarroVik.Tools.Utilities.clsConvert.convertByteArray2UInt32(bArray, 0, 4, False)
                Else
                    maxSysTime = 0
                End If
            End If

            ' If FaultEntries was never filled, the empty list created at the top is returned.
            If False = (oConnectedControlboxInfo.FaultEntries Is Nothing) Then
                oRetVal = CBCommunicationDataElement.clsFaultEntryAbstract.parseFaultEntriesData(oConnectedControlboxInfo.FaultEntries, bIgnoreSecurity, Me.SessionData.IsLDMember, faultEntryCount, maxSysTime)
            End If

            Return oRetVal
        End Function


        ''' <summary>
        ''' Replaces FaultEntries with freshly read raw fault elements and returns True. It returns
        ''' False in these cases: the box is not initialized, the port is closed, the box is not
        ''' alive, the count read fails, or no fault-entry template exists for the platform. In each
        ''' of these the stored FaultEntries stay unchanged. Entries whose ReadFaultEntry call fails
        ''' are skipped, so the new list can be shorter than the reported count.
        ''' </summary>
        Private Function readAllFaultEntries(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

            Dim retValue As Boolean = True
            Dim sCommunicationError As New SCommunicationError(ECommunicationError.NoError)
            Dim iStartPosition As Integer = 0
            Dim resultCode As Byte()
            Dim faultEntryCount As Integer = 0
            Dim readCount As Integer = 0

            Dim oFaultEntry As CBCommunicationDataElement.IFaultElement
            Dim faultEntries As New List(Of CBCommunicationDataElement.IDataElement)

            'check entry conditions
            If Not oConnectedControlboxInfo.IsControlboxInitialized Or Not IsCOMPortOpen Then
                Return False
            End If

            ' checkCBIsAlive refreshes IsControlboxAlive, so it must run before the check below
            ' reads that flag.
            Me.checkCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.None)

            If Not oConnectedControlboxInfo.IsControlboxAlive Then
                Return False
            End If

            'read fault entry count
            resultCode = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.CURRENT_NUMBER_OF_FAULTS, oConnectedControlboxInfo.Controlbox.DeviceType)
            sCommunicationError = Me.readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.CURRENT_NUMBER_OF_FAULTS, resultCode, iStartPosition, ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE)
            If False = sCommunicationError.IsError Then

                If 0 <= iStartPosition Then
                    ' Only the first byte is used, so this current count is limited to 0..255. It
                    ' differs from the 16-bit TOTAL_FAULTS_SINCE_CLEAR value read in
                    ' getFaultEntriesData.
                    faultEntryCount = resultCode(0)

                    If 0 < faultEntryCount Then

                        ' The box info's indexer, keyed by firmware platform type, supplies the
                        ' template that gives element lengths and is passed to the element
                        ' factory; without it no entry can be sized, so the read stops.
                        Dim oFaultEntryInstance As CBCommunicationDataElement.clsFaultEntryAbstract = oConnectedControlboxInfo(oConnectedControlboxInfo.Controlbox.FWPlatformType)

                        If Nothing Is oFaultEntryInstance Then
                            Return False
                        End If

                        ' The firmware version starts at 0.0.0 and stays there unless the
                        ' APP_VERSION read succeeds.
                        Dim sFirmwareVersion As System.Version = New Global.System.Version(0, 0, 0)
                        Dim firmwareVersionFound = False
                        iStartPosition = 0
                        resultCode = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.APP_VERSION, oConnectedControlboxInfo.Controlbox.DeviceType)
                        If readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.APP_VERSION, resultCode, iStartPosition, 1, ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE) Then
                            Try
                                ' Bytes 0 and 1 become major and minor, e.g. {3, 7} gives 3.7.0. A
                                ' buffer shorter than two bytes throws here and falls back to
                                ' 0.0.0.
                                sFirmwareVersion = New System.Version(resultCode(0), resultCode(1), 0)
                                firmwareVersionFound = True
                            Catch ex As Exception
                                sFirmwareVersion = New Global.System.Version(0, 0, 0)
                            End Try
                        Else
                            sFirmwareVersion = New Global.System.Version(0, 0, 0)
                        End If

                        ' The template's status length for this firmware version is the default. A
                        ' nonzero FAULT_ENTRY_LENGTH from the box overrides it. For example, a
                        ' template length of 16 with the box reporting 20 reads 20 bytes per
                        ' entry; if the box reports 0, 16 is kept.
                        Dim statusLength As Integer = oFaultEntryInstance.getDataElementLength(Fault.FaultEntryAbstractBase.EFaultEntryElementType.Status, sFirmwareVersion, 0)
                        iStartPosition = 0
                        resultCode = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.FAULT_ENTRY_LENGTH, oConnectedControlboxInfo.Controlbox.DeviceType)
                        sCommunicationError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.FAULT_ENTRY_LENGTH, resultCode, iStartPosition, ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE)
                        If False = sCommunicationError.IsError Then
                            If 0 <= iStartPosition Then
                                If 0 < resultCode(0) Then
                                    statusLength = resultCode(0)
                                End If
                            End If
                        End If

                        ' Each entry index gets its own new buffer of statusLength bytes, so no
                        ' element shares raw data with another.
                        For i As Integer = 0 To faultEntryCount - 1
                            readCount = statusLength
                            resultCode = New Byte(readCount - 1) {}

                            'One vehicle fault is being read out by XCP connection 
                            sCommunicationError = oConnectedControlboxInfo.Controlbox.ReadFaultEntry(resultCode, i, readCount)

                            If False = sCommunicationError.IsError Then

                                If False = firmwareVersionFound Then
                                    sFirmwareVersion = New Global.System.Version(0, 0, 0)
                                End If

                                ' Advanced detail needs LD membership and an LD level of at least
                                ' 3; the flag is passed unchanged to the element factory.
                                Dim isAdvanced As Boolean = (SessionData.IsLDMember AndAlso SessionData.getLDLevel >= 3)

                                ' Boxes with multi-device support pass their network node
                                ' identification to the factory, so their entries carry the node
                                ' they came from.
                                If oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport Then
                                    oFaultEntry = CBCommunicationDataElement.clsFaultEntryAbstract.createFaultDiagElement(
                                        oConnectedControlboxInfo.Controlbox.FWPlatformType,
                                        oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString,
                                        sFirmwareVersion,
                                        resultCode,
                                        i,
                                        readCount,
                                        oFaultEntryInstance,
                                        isAdvanced
                                    )
                                Else
                                    oFaultEntry = CBCommunicationDataElement.clsFaultEntryAbstract.createFaultDiagElement(
                                        oConnectedControlboxInfo.Controlbox.FWPlatformType,
                                        sFirmwareVersion,
                                        resultCode,
                                        i,
                                        readCount,
                                        oFaultEntryInstance,
                                        isAdvanced
                                    )
                                End If

                                ' Tag links each element back to its box info, so consumers of the
                                ' merged list can tell which box an entry belongs to.
                                oFaultEntry.Tag = oConnectedControlboxInfo
                                faultEntries.Add(oFaultEntry)
                            End If
                        Next i
                    ElseIf faultEntryCount = 0 Then
                        ' A zero count still produces one "no fault" element, with an empty raw
                        ' data array, so the stored list is never empty after a successful
                        ' zero-count read.
                        oFaultEntry = CBCommunicationDataElement.clsFaultEntryAbstract.createNoFaultDiagElement(oConnectedControlboxInfo.Controlbox.FWPlatformType, oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString)

                        Dim baNoRawData As Byte() = New Byte() {}
                        oFaultEntry.RawData = baNoRawData
                        oFaultEntry.Tag = oConnectedControlboxInfo
                        faultEntries.Add(oFaultEntry)
                    End If
                End If
            Else
                Return False
            End If

            ' A failed count read returns False above. The early False returns keep whatever
            ' FaultEntries held before.
            oConnectedControlboxInfo.FaultEntries = faultEntries
            Return retValue

        End Function

#End Region 'Fault entries


        ''' <summary>
        ''' Reads extended bootloader info for every box in the list and returns True only if every
        ''' read succeeded. Both ByRef outputs are replaced with new instances even when the caller
        ''' passed Nothing. A box that appears twice in the list makes Dictionary.Add throw on the
        ''' second successful read.
        ''' </summary>
        Protected Function readExtendedBootloaderInfoAllConnectedControlboxList(ByRef dictExtendedBootloaderInfo As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            If Nothing Is lstConnectedControlboxInfo Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            ' An empty list returns True with both collections empty.
            Dim bAllOK As Boolean = True
            lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

            dictExtendedBootloaderInfo = New Dictionary(Of clsConnectedControlboxInfo, String)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim strExtendedBootloaderInfo As String = ""
                If Me.readExtendedBootloaderInfo(oConnectedControlboxInfo, strExtendedBootloaderInfo) Then
                    dictExtendedBootloaderInfo.Add(oConnectedControlboxInfo, strExtendedBootloaderInfo.ToString)
                Else
                    bAllOK = False
                    lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
                End If
            Next

            Return bAllOK

        End Function

        ''' <summary>
        ''' Only the two listed bootloader types are queried. Any other type returns False without
        ''' contacting the device and leaves oExtendedBootloaderInfo as passed.
        ''' </summary>
        Protected Function readExtendedBootloaderInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                      ByRef oExtendedBootloaderInfo As String) As Boolean

            If (oConnectedControlboxInfo.Bootloader.GetDeviceType = GarroVik.Communication.Base.DataTypes.EBootloaderClasses.Bootloader_1to2) OrElse
            (oConnectedControlboxInfo.Bootloader.GetDeviceType = GarroVik.Communication.Base.DataTypes.EBootloaderClasses.Bootloader_UnknownMISADEXBootloader) Then
                Dim oBootloaderData As Object = New Object
                ' Both bootloader types are cast to UnknownMISADEXBootloader, so a Bootloader_1to2
                ' object must be of that type too, or DirectCast throws. On failure
                ' oExtendedBootloaderInfo keeps the caller's value.
                If Not DirectCast(oConnectedControlboxInfo.Bootloader, GarroVik.Communication.Base.BL.UnknownMISADEXBootloader).GetExtendedBootloaderInfo(oBootloaderData, oConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion).IsError Then
                    ' The object filled by GetExtendedBootloaderInfo is turned into text with
                    ' ToString; the bootloader's SW version is passed in with the request.
                    oExtendedBootloaderInfo = oBootloaderData.ToString
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Sends the adapter interface settings command with the given enable or disable value,
        ''' then reinitializes the connection. A command error is reported as KillIDCodes_Error;
        ''' otherwise the initial value 0 is returned.
        ''' </summary>
        Protected Function sendBridgeCommand(oConnectedControlboxInfo As clsConnectedControlboxInfo, enableDisable As GarroVik.Communication.Base.CB.ControlBoxXCP.ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As enCommunicationErrors
            Dim commError As enCommunicationErrors = 0
            Dim sCommunicationError As New SCommunicationError(ECommunicationError.NoError)
            Dim oControlBox As GarroVik.Communication.Base.CB.IControlBox = Nothing

            ' oControlBox is still Nothing here, so only IsControlboxInitialized decides. An
            ' uninitialized box gets a temporary UnknownXCPOnUARTControlbox built on the
            ' communication object's serial port; an initialized one uses its own Controlbox.
            If Not oConnectedControlboxInfo.IsControlboxInitialized AndAlso Not TypeOf oControlBox Is GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox Then
                oControlBox = New GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox(CBCommunicationObject.SerialPort)
            Else
                oControlBox = oConnectedControlboxInfo.Controlbox
            End If

            ' With the port closed nothing is sent and reinitCB is not called.
            If commError = enCommunicationErrors.OK AndAlso Not oControlBox Is Nothing AndAlso IsCOMPortOpen Then
                ' DirectCast throws InvalidCastException if the chosen box is not a ControlBoxXCP;
                ' that exception is not caught here.
                sCommunicationError = DirectCast(oControlBox, GarroVik.Communication.Base.CB.ControlBoxXCP).ManageAdapterInterface(GarroVik.Communication.Base.CB.ControlBoxXCP.ECMD_USER_SUB_COMMAND_MANAGE_ADAPTER_INTERFACE_OPERATION_MODE.HANDLE_ADAPTER_INTERFACE_SETTINGS, enableDisable)
                If sCommunicationError.IsError Then commError = enCommunicationErrors.KillIDCodes_Error

                ' reinitCB runs even after a failed command, and its exceptions are swallowed, so
                ' the return value reflects only the adapter command.
                Try
                    Me.reinitCB()
                Catch ex As Exception
                End Try
            End If

            Return commError
        End Function

#End Region



#Region "Bootloader"

        ''' <summary>
        ''' Downloads the key set for all connected (and returned) control boxes in the list
        ''' </summary>
        ''' <param name="lstConnectedControlboxInfo">Optional. List of connected control boxes. If not defined, the list of already connected control boxes in Me.ConnectedControlboxInfoList is used.</param>
        ''' <param name="bArray">Byte[] array containing the key set.</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">Dictionary of connected control boxes for which the key set TransferData commands returned an error. Empty list is returned if no error occured.</param>
        ''' <returns>OK if all TransferData commands were successful. Last error if any error occured.</returns>
        ''' <remarks></remarks>
        Protected Function DownloadKeySetAllConnectedControlboxList(ByVal bArray As Byte(),
                                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                   Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If Nothing Is lstConnectedControlboxInfo Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            ' EErr starts at 0 and is overwritten by each failure, so the last failure wins. For
            ' example, if box A fails with DownloadKeySet_Error and box B with
            ' Bootloader_ConnectError, the result is Bootloader_ConnectError and the dictionary
            ' holds both.
            Dim EErr As enCommunicationErrors = 0
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim EErr2 As enCommunicationErrors = Me.DownloadKeySet(oConnectedControlboxInfo, bArray)
                If Not EErr2 = enCommunicationErrors.OK Then
                    EErr = EErr2
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, EErr2)
                End If
            Next

            Return EErr
        End Function

        ''' <summary>
        ''' Downloads an encrypted key set through the bootloader of one box. Only the two listed
        ''' bootloader types go on to Connect. A connect failure gives Bootloader_ConnectError and a
        ''' download failure gives DownloadKeySet_Error. No reinitCB is called.
        ''' </summary>
        Protected Function DownloadKeySet(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                            ByVal bArray As Byte()) As enCommunicationErrors

            Dim EErr As enCommunicationErrors = enCommunicationErrors.OK
            Dim errCode As New SCommunicationError(ECommunicationError.NoError)

            Select Case oConnectedControlboxInfo.Bootloader.GetDeviceType
                Case EBootloaderClasses.Bootloader_1to2
                    EErr = enCommunicationErrors.OK

                Case EBootloaderClasses.Bootloader_UnknownMISADEXBootloader
                    EErr = enCommunicationErrors.OK
                Case Else
                    ' this one should be fixed by conn.init, so it should never reached, but must be good coding (always else statement)
                    EErr = enCommunicationErrors.FirmwareUpdate_NotSupported
            End Select

            If EErr = enCommunicationErrors.OK Then
                errCode = DirectCast(oConnectedControlboxInfo.Bootloader, IDevice).Connect
                If False = errCode.IsError Then
                    ' IsAlive is called between Connect and the download; its result does not
                    ' change EErr.
                    DirectCast(oConnectedControlboxInfo.Bootloader, IDevice).IsAlive()
                    errCode = oConnectedControlboxInfo.Bootloader.DownloadKeySetEncrytped(bArray)
                    If errCode.IsError Then
                        EErr = enCommunicationErrors.DownloadKeySet_Error
                    End If
                Else
                    EErr = enCommunicationErrors.Bootloader_ConnectError
                End If
            End If
            Return EErr
        End Function


#End Region 'Bootloader

        ''' <summary>
        ''' Same pattern as the key-set list function: every box is tried, failures are collected
        ''' with their codes, and the last failure is returned.
        ''' </summary>
        Protected Function sendEnterROMBootloaderCommandtAllConnectedControlboxList(bLinOnly As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                   Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            If Nothing Is lstConnectedControlboxInfo Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If
            ' An empty list or all successes returns 0.
            Dim EErr As enCommunicationErrors = 0
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim EErr2 As enCommunicationErrors = Me.sendEnterROMBootloaderCommand(oConnectedControlboxInfo, bLinOnly)
                If Not EErr2 = enCommunicationErrors.OK Then
                    EErr = EErr2
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, EErr2)
                End If
            Next

            Return EErr
        End Function

        ''' <summary>
        ''' Same looping and error-collection pattern as the ROM bootloader list function, but each
        ''' box gets sendEnterBootloaderCommand.
        ''' </summary>
        Protected Function sendEnterBootloaderCommandtAllConnectedControlboxList(bLinOnly As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                   Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            If Nothing Is lstConnectedControlboxInfo Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If
            Dim EErr As enCommunicationErrors = 0
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim EErr2 As enCommunicationErrors = Me.sendEnterBootloaderCommand(oConnectedControlboxInfo, bLinOnly)
                If Not EErr2 = enCommunicationErrors.OK Then
                    EErr = EErr2
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, EErr2)
                End If
            Next

            Return EErr
        End Function

        ''' <summary>
        ''' List overload. The call inside the loop resolves to the single-box overload, because a
        ''' clsConnectedControlboxInfo argument cannot bind to the ByRef dictionary parameter.
        ''' </summary>
        Protected Function sendStartApplication(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                   Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            If Nothing Is lstConnectedControlboxInfo Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If
            Dim EErr As enCommunicationErrors = 0
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim EErr2 As enCommunicationErrors = Me.sendStartApplication(oConnectedControlboxInfo)
                If Not EErr2 = enCommunicationErrors.OK Then
                    EErr = EErr2
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, EErr2)
                End If
            Next

            Return EErr
        End Function

        ''' <summary>
        ''' Puts one box into its ROM bootloader. MIRABEX_SAT_CBV2, MIRABEX_GESENID_CB and
        ''' ControlBox_MISADEX always proceed; other device types proceed only when bLinOnly is
        ''' False. A failed Connect gives CB_ConnectError and skips reinitCB. After a successful
        ''' Connect, reinitCB runs whether or not EnterROMBootloader succeeded.
        ''' </summary>
        Protected Function sendEnterROMBootloaderCommand(oConnectedControlboxInfo As clsConnectedControlboxInfo, bLinOnly As Boolean) As enCommunicationErrors

            Dim EErr As enCommunicationErrors = enCommunicationErrors.OK
            Dim eErrCode As New SCommunicationError(ECommunicationError.NoError)

            'suitable Bootloader is checked on Connect
            Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                Case GarroVik.Communication.Base.DataTypes.EDevice.MIRABEX_SAT_CBV2,
                    GarroVik.Communication.Base.DataTypes.EDevice.MIRABEX_GESENID_CB

                    EErr = enCommunicationErrors.OK

                Case GarroVik.Communication.Base.DataTypes.EDevice.ControlBox_MISADEX

                    EErr = enCommunicationErrors.OK

                ' With bLinOnly, only the MIRABEX and ControlBox_MISADEX device types are allowed.
                ' Others are rejected before Connect.
                Case Else
                    If bLinOnly Then
                        EErr = enCommunicationErrors.CBFirmwareVersionNotSupportXCP_UART ' !!!
                    Else
                        EErr = enCommunicationErrors.OK
                    End If
            End Select

            ' Any rejection from the Select leaves the box untouched.
            If EErr = enCommunicationErrors.OK Then
                eErrCode = oConnectedControlboxInfo.Controlbox.Connect
                If False = eErrCode.IsError Then
                    eErrCode = oConnectedControlboxInfo.Controlbox.EnterROMBootloader
                    If eErrCode.IsError Then
                        EErr = enCommunicationErrors.EnterBootloader_Error
                    End If
                    ' Exceptions from reinitCB are swallowed, so they never replace the
                    ' EnterBootloader_Error or OK already decided.
                    Try
                        Me.reinitCB()
                    Catch ex As Exception
                    End Try
                Else
                    EErr = enCommunicationErrors.CB_ConnectError
                End If
            End If
            Return EErr
        End Function

        ''' <summary>
        ''' Same flow as sendEnterROMBootloaderCommand but sends EnterBootloader. The one difference
        ''' is the bLinOnly branch for other device types: a MISADEX bootloader type counts as
        ''' success without any contact.
        ''' </summary>
        Protected Function sendEnterBootloaderCommand(oConnectedControlboxInfo As clsConnectedControlboxInfo, bLinOnly As Boolean) As enCommunicationErrors

            Dim EErr As enCommunicationErrors = enCommunicationErrors.OK
            Dim eErrCode As New SCommunicationError(ECommunicationError.NoError)

            'suitable Bootloader is checked on Connect
            Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                Case GarroVik.Communication.Base.DataTypes.EDevice.MIRABEX_SAT_CBV2,
                    GarroVik.Communication.Base.DataTypes.EDevice.MIRABEX_GESENID_CB

                    EErr = enCommunicationErrors.OK

                Case GarroVik.Communication.Base.DataTypes.EDevice.ControlBox_MISADEX

                    EErr = enCommunicationErrors.OK

                Case Else
                    If bLinOnly Then
                        ' With bLinOnly, an UnknownMISADEX bootloader returns success at once. No
                        ' Connect, no EnterBootloader and no reinitCB happen for it.
                        If oConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.BootloaderType = GarroVik.Communication.Base.DataTypes.EBootloader.MISADEX Then
                            Return enCommunicationErrors.OK
                        Else
                            EErr = enCommunicationErrors.CBFirmwareVersionNotSupportXCP_UART ' !!!
                        End If
                    Else
                        EErr = enCommunicationErrors.OK
                    End If
            End Select

            ' Connect must succeed before EnterBootloader is sent; otherwise CB_ConnectError is
            ' returned and reinitCB is skipped.
            If EErr = enCommunicationErrors.OK Then
                eErrCode = oConnectedControlboxInfo.Controlbox.Connect
                If False = eErrCode.IsError Then
                    eErrCode = oConnectedControlboxInfo.Controlbox.EnterBootloader
                    If eErrCode.IsError Then
                        EErr = enCommunicationErrors.EnterBootloader_Error
                    End If
                    Try
                        Me.reinitCB()
                    Catch ex As Exception
                    End Try
                Else
                    EErr = enCommunicationErrors.CB_ConnectError
                End If
            End If
            Return EErr
        End Function

        ''' <summary>
        ''' Starts the application from the bootloader of one box. The bootloader is connected
        ''' through its IDevice interface. A connect failure gives Bootloader_ConnectError and a
        ''' StartApplication failure gives Reprogramming_InitDiagnosticCommand_Failure. No reinitCB
        ''' follows.
        ''' </summary>
        Protected Function sendStartApplication(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

            Dim EErr As enCommunicationErrors = enCommunicationErrors.OK
            Dim eErrCode As New SCommunicationError(ECommunicationError.NoError)

            ' Only an UnknownMISADEX bootloader is started. Any other type reports
            ' FirmwareUpdate_NotSupported without contact.
            Select Case oConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.BootloaderType
                Case EBootloader.MISADEX
                    EErr = enCommunicationErrors.OK

                Case Else
                    EErr = enCommunicationErrors.FirmwareUpdate_NotSupported
            End Select

            If EErr = enCommunicationErrors.OK Then
                eErrCode = DirectCast(oConnectedControlboxInfo.Bootloader, IDevice).Connect
                If False = eErrCode.IsError Then
                    eErrCode = oConnectedControlboxInfo.Bootloader.StartApplication
                    If eErrCode.IsError Then EErr = enCommunicationErrors.Reprogramming_InitDiagnosticCommand_Failure
                Else
                    EErr = enCommunicationErrors.Bootloader_ConnectError
                End If
            End If
            Return EErr
        End Function

        ''' <summary>
        ''' Sends GotoBootloader to one box. Unlike the enter-bootloader functions, it does not call
        ''' Connect first. reinitCB runs after the command whether it succeeded or not, and its
        ''' exceptions are swallowed.
        ''' </summary>
        Protected Function sendGotoBootloaderCommand(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

            Dim EErr As enCommunicationErrors = enCommunicationErrors.OK
            Dim eErrCode As New SCommunicationError(ECommunicationError.NoError)

            'suitable Bootloader is checked on Connect
            Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                Case GarroVik.Communication.Base.DataTypes.EDevice.ControlBox_J2534
                    EErr = enCommunicationErrors.OK

                Case GarroVik.Communication.Base.DataTypes.EDevice.MIRABEX_SAT_CBV2_MULTI
                    EErr = enCommunicationErrors.OK

                Case Else
                    ' Only ControlBox_J2534 and MIRABEX_SAT_CBV2_MULTI get the command; every
                    ' other device type is rejected before contact.
                    EErr = enCommunicationErrors.CBFirmwareVersionNotSupportXCP_CAN ' !! 
            End Select

            If EErr = enCommunicationErrors.OK Then

                eErrCode = oConnectedControlboxInfo.Controlbox.GotoBootloader
                ' Only a command error changes the result; the reinit outcome never does.
                If eErrCode.IsError Then EErr = enCommunicationErrors.Reprogramming_InitDiagnosticCommand_Failure

                Try
                    Me.reinitCB()
                Catch ex As Exception
                End Try

            End If

            Return EErr

        End Function

        ''' <summary>
        ''' Runs the ID code kill through the first flasher. It requires a loaded flash image and
        ''' otherwise returns Flashimage_UndefinedDownload_Error. reinitCB runs in both cases, after
        ''' an optional wait when bReconnectAfterFlash is set.
        ''' </summary>
        Protected Function sendKillIDCodeBootloaderCommand(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bReconnectAfterFlash As Boolean = False) As enCommunicationErrors
            Dim commError As enCommunicationErrors = 0

            If Me.IsFlashImageFileLoaded Then
                ' reinit, changed by user
                Me.CommunicationHelper.Flasher(0).CBCommunicationObject = Me.CBCommunicationObject

                'restore XCP initialization (after firmware download) check if cb is alive
                checkCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.None)

                ' The alive check before this line can change the initialization state. Connect
                ' and the second alive check run only for an initialized box, and the Connect
                ' result is not checked.
                If oConnectedControlboxInfo.IsControlboxInitialized Then
                    oConnectedControlboxInfo.Controlbox.Connect()

                    'Check if CB is alive
                    Me.checkCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.None)

                End If
                ' KillIDCodes is sent even when the box is not initialized. Only its result
                ' decides between KillIDCodes_Error and the initial 0.
                If Me.CommunicationHelper.Flasher(0).KillIDCodes <> Communication.Base.DataTypes.ECommunicationError.NoError Then commError = enCommunicationErrors.KillIDCodes_Error

            Else
                commError = enCommunicationErrors.Flashimage_UndefinedDownload_Error
            End If

            Try
                ' The wait uses the box's ReconnectAfterFirmwareFlashTimeoutMin. It sits inside
                ' the Try, so an exception there also skips reinitCB.
                If bReconnectAfterFlash Then Threading.Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)
                Me.reinitCB()
            Catch ex As Exception
            End Try

            Return commError
        End Function


        ''' <summary>
        ''' Reports whether the box flags the data-flash-not-erasable condition, as
        ''' No_TransferDataAllowed_EEPROMProcessorBugDataFlashNotErasable or OK. An uninitialized
        ''' box returns 0, and a failed read returns OK.
        ''' </summary>
        Protected Function readHasControlboxEEPROMProcessorBugDataFlashNotErasable(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

            Dim commError As enCommunicationErrors
            Dim resultCode As Byte()
            Dim readValue As Integer

            Dim iStartPosition As Integer = 0
            Dim hasEEPROMProcessorBugDataFlashNotErasable As Boolean = False

            ' The value width for this ID is looked up per device type and used as the byte count
            ' when converting the reply.
            Dim bytelengthCBID_EEPROMProcessorBugDataFlashNotErasable As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH, oConnectedControlboxInfo.Controlbox.DeviceType)

            If False = oConnectedControlboxInfo.IsControlboxInitialized Then
                Return 0
            End If

            resultCode = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH, oConnectedControlboxInfo.Controlbox.DeviceType)
            ' reset possible value from previous result for CBid without length attribute
            Array.Clear(resultCode, 0, resultCode.Length)

            If True = readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH, resultCode, iStartPosition, 1, ControlBoxXCP.EXCPErrorPacketCode.ERR_NONE) Then
                ' Only a value of exactly 1 sets the flag: a reading of 1 returns the no-transfer
                ' code, while 0 or 2 return OK.
                readValue = GarroVik.Tools.Utilities.clsConvert.convertByteArray2Int32(resultCode, 0, bytelengthCBID_EEPROMProcessorBugDataFlashNotErasable, False)
                hasEEPROMProcessorBugDataFlashNotErasable = (readValue = 1)
            Else
                hasEEPROMProcessorBugDataFlashNotErasable = False
            End If

            If hasEEPROMProcessorBugDataFlashNotErasable Then
                commError = enCommunicationErrors.No_TransferDataAllowed_EEPROMProcessorBugDataFlashNotErasable
            Else
                commError = enCommunicationErrors.OK
            End If

            Return commError
        End Function

    End Class

End Namespace
