Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.UART.Base
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.CBCommunicationDataElement

Namespace CommHigh
Partial Public Class CommBase
    Implements IDisposable

#Region "Methods"
#Region "General Control Box functions"
#Region "Controlbox is plugged"
    'Reads all IDs defined in ECBIDData enumeration
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function ReadAllIDData(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional lstCBIDFilter As List(Of ECBIDData) = Nothing, Optional ByRef dictFailedToReadIDs As Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)) = Nothing) As SCommunicationError
        Dim oError As New SCommunicationError

        ' Replaced on every call, also before the early returns, so callers never see entries from
        ' an earlier call.
        dictFailedToReadIDs = New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))

        If Not Me.IsCOMPortOpen Then

            Return New SCommunicationError(ECommunicationError.NotInConnectedState)

        Else
            'begin atomic
            If oConnectedControlboxInfo?.IsControlboxInitialized = False Then
                Return New SCommunicationError(ECommunicationError.InvalidControlBoxSerializationObject)
            Else
                'only read IDs, if CB is still alive
                If oConnectedControlboxInfo.IsControlboxAlive = False Then
                    ' Multicast is paused only for the alive check. Finally restores the caller's
                    ' earlier flag rather than False, even if the check throws.
                    Dim bCBMulticastCommunicationPaused As Boolean = CBCommunicationObject.PauseMulticastCommunication
                    Try
                        CBCommunicationObject.PauseMulticastCommunication = True
                        ' The flag argument is True for Bluetooth, TCP/IP, BLE and WiFi ports.
                        CheckCBIsAlive(oConnectedControlboxInfo, PortType = EPortType.Bluetooth Or PortType = EPortType.TCPIP Or PortType = EPortType.BLE Or PortType = EPortType.WiFi, EDeviceClasses.None)
                    Finally
                        CBCommunicationObject.PauseMulticastCommunication = bCBMulticastCommunicationPaused
                    End Try
                    'check whether CB has CBAlive
                    If Not oConnectedControlboxInfo.IsControlboxAlive Then
                        Return New SCommunicationError(ECommunicationError.CBIsNotReactingAnymore)
                    End If
                End If

                Dim iIDDataLength As Integer = 0

                Dim bIsBTDevice As Boolean = Not CheckIsDongleConnected(oConnectedControlboxInfo, False).Item2.IsError

                'Reads ID data from single control box
                For Each oIDData As ECBIDData In System.Enum.GetValues(GetType(ECBIDData))
                    'if an ID filter is set, do not read the ID, if it is not in the list
                    If Nothing IsNot lstCBIDFilter AndAlso lstCBIDFilter.Count > 0 AndAlso Not lstCBIDFilter.Contains(oIDData) Then
                        Continue For
                    End If

                    'read all ID's which are not ignored
                    If GetType(ECBIDData).GetField(oIDData.ToString).IsDefined(GetType(IDDefaultIgnoreAttribute), False) Then
                        Dim bIsignored As Boolean = False
                        For Each oAttributeEntry As Attribute In GetType(ECBIDData).GetField(oIDData.ToString).GetCustomAttributes(GetType(IDDefaultIgnoreAttribute), False)
                            If TypeOf oAttributeEntry Is IDDefaultIgnoreAttribute AndAlso CType(oAttributeEntry, IDDefaultIgnoreAttribute).IsIgnored(oConnectedControlboxInfo.Controlbox.DeviceClassType) = True Then
                                bIsignored = True
                            End If
                        Next

                        If bIsignored = True Then
                            Continue For
                        End If
                    End If

                    'Handling for BluetoothSettingsPin
                    Select Case oIDData
                        Case ECBIDData.BluetoothSettingsPin
                            ' The PIN is read only when the dongle check succeeded. The name is
                            ' never read here.
                            If Not bIsBTDevice Then Continue For
                        Case ECBIDData.BluetoothSettingsName
                            Continue For
                    End Select

                    Dim aId As Byte() = Nothing
                    ' IDs the parser cannot build a request for on this device type are skipped
                    ' with no error and no dictionary entry.
                    Try
                        aId = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oIDData, oConnectedControlboxInfo.Controlbox.DeviceType)
                    Catch ex As Exception
                        Continue For
                    End Try

                    Dim eReadErrorCode As EXCPErrorPacketCode = CType(&HFF, EXCPErrorPacketCode) 'Default Value for TBE coverage

                    Dim comError As SCommunicationError = ReadIDDataLowLevel(oConnectedControlboxInfo, oIDData, aId, iIDDataLength, 0, eReadErrorCode)

                    If Not comError.IsError Then
                        'Id was read successfully
                        oConnectedControlboxInfo.setControlboxIDData(oIDData, aId)
                    Else
                        'If ECU is requesting status information about memory transfer, instruction was not (correctly) executed --> try again (but not forever)
                        If Not eReadErrorCode = EXCPErrorPacketCode.STATUS_MEMMORY_BUSY AndAlso Not eReadErrorCode = EXCPErrorPacketCode.STATUS_VERIFY_ACTIVE Then

                            ' While multicast is active the ID is marked failed without an alive
                            ' check or retry.
                            If Not oConnectedControlboxInfo.Controlbox.MulticastActive Then
                                Dim comErrorCheckCB As (enCommunicationErrors, SCommunicationError) = CheckCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.None)
                                If Not comErrorCheckCB.Item2.IsError Then
                                    iIDDataLength = 0
                                    ' The retry does not receive eReadErrorCode, so the dictionary
                                    ' keeps the first attempt's code. Its result goes to comError,
                                    ' so a successful retry keeps a failure recorded for an
                                    ' earlier ID.
                                    comError = ReadIDDataLowLevel(oConnectedControlboxInfo, oIDData, aId, iIDDataLength, 1, CType(&HFF, EXCPErrorPacketCode)) 'Default Value for TBE coverage

                                    If Not comError.IsError AndAlso iIDDataLength >= 0 Then
                                        oConnectedControlboxInfo.setControlboxIDData(oIDData, aId)
                                    Else
                                        'We attempted to read the default value for this ID in case it did not exist. Apparently it does not touch it further and we will set it to nothing
                                        oConnectedControlboxInfo.setControlboxIDData(oIDData, Nothing)
                                        oError = New SCommunicationError(ECommunicationError.FailedToReadIDData)
                                    End If
                                Else
                                    oError = New SCommunicationError(ECommunicationError.FailedToReadIDData)
                                    ' If the box no longer answers, the loop stops and the
                                    ' remaining IDs are not read at all.
                                    Exit For
                                End If

                            Else
                                oError = New SCommunicationError(ECommunicationError.FailedToReadIDData)
                            End If
                        End If
                    End If

                    ' The 0xFF preset is the defined code NOT_SET, so an ID is left out of the
                    ' dictionary only when the first read set no code. Any other code files the
                    ' ID under it, even when a later retry recovered the value.
                    If Not (eReadErrorCode = CType(255, EXCPErrorPacketCode) AndAlso [Enum].IsDefined(GetType(EXCPErrorPacketCode), eReadErrorCode)) Then
                        ' Add key only when a new error occurs: first check the key, then add to list
                        If Not dictFailedToReadIDs.ContainsKey(eReadErrorCode) Then
                            dictFailedToReadIDs.Add(eReadErrorCode, New List(Of ECBIDData))
                        End If
                        dictFailedToReadIDs(eReadErrorCode).Add(oIDData)
                    End If

                    ' Pumps Windows messages once per ID so the UI keeps responding. Event
                    ' handlers then run on this thread, and the Synchronized lock is re-entrant
                    ' for the thread holding it.
                    System.Windows.Forms.Application.DoEvents()

                Next
                'end atomic
            End If
        End If

        Return oError

    End Function

    ''' <summary>
    ''' Get all fault entries data from the Control box, and return the result as a list of IDataElement
    '''<para>COMM-20590</para>
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">The connected control box</param>
    ''' <param name="parameter">(isFailsafe, ReadAllFaultEntries)</param>
    Public Function GetFaultEntriesData(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (Boolean, Boolean),
                                        ByRef lstFaultEntryData As List(Of IDataElement)) As (enCommunicationErrors, SCommunicationError)

        Dim scError As New SCommunicationError
        Dim iErrorCounter As Integer = 0
        Dim uiWarningCounter As UInt32 = 0

        lstFaultEntryData = New List(Of IDataElement)

        ' A box with wrong branding yields an empty list and NoError.
        If Not oConnectedControlboxInfo.WrongCBBranding Then

            'If isFailsafe is not True, this is only a read action, therefore the fault entries should not be read based on user configuration, but default
            ' This will be the case when the user activates automatic fault entry reading. 
            'If the fault entry datagroup is not selected and this is a read fault entries request, then the fault entry data group will not be instantiated in CB Info
            ' and if the SPS is not programmed, then the readAllFault entries will not be executed at all beforehand and the FaultData will not be present.
            'Therefore if read fault entries is requested or fault entries were simply not yet read, read them now.
            If parameter.Item1 Then
                'Read Errors and warning counter
                ReadAllFaultEntries(oConnectedControlboxInfo)

                Dim aReadArray As Byte()
                Dim iReadDataLength As Integer = 0

                aReadArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.TOTAL_FAULTS_SINCE_CLEAR, oConnectedControlboxInfo.Controlbox.DeviceType)
                scError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.TOTAL_FAULTS_SINCE_CLEAR, aReadArray, iReadDataLength, 1, CType(&HFF, EXCPErrorPacketCode))

                If Not scError.IsError AndAlso iReadDataLength >= 0 Then
                    If aReadArray IsNot Nothing AndAlso aReadArray.Length >= 2 Then
                        ' Two bytes, low byte first: {&H34, &H12} gives &H1234 = 4660. Shorter
                        ' arrays leave the counter at 0.
                        iErrorCounter = (CInt(aReadArray(1)) << 8) + aReadArray(0)
                    End If
                Else
                    iErrorCounter = 0
                End If

                iReadDataLength = 0
                aReadArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.OPERATION_TIME, oConnectedControlboxInfo.Controlbox.DeviceType)
                ' Overwrites scError from the error counter read, so the returned status reflects
                ' only this read (the operation time the fault parser stores with each entry).
                scError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.OPERATION_TIME, aReadArray, iReadDataLength, 1, CType(&HFF, EXCPErrorPacketCode))

                If Not scError.IsError AndAlso iReadDataLength >= 0 Then
                    If aReadArray IsNot Nothing AndAlso aReadArray.Length >= 4 Then
                        ' Needs at least four bytes, otherwise the counter stays 0.
                        uiWarningCounter = Tools.Utilities.clsConvert.convertByteArray2UInt32(aReadArray, 0, 4, False)
                    End If
                Else
                    uiWarningCounter = 0
                End If
            End If

            ' FaultEntries stays Nothing until read. In that case the returned list stays empty.
            If Not oConnectedControlboxInfo.FaultEntries Is Nothing Then
                Dim isLD As Boolean? = SessionData?.IsLDMember
                ' SessionData must be set here: when it is Nothing, isLD has no value and .Value
                ' throws.
                lstFaultEntryData = clsFaultEntryAbstract.parseFaultEntriesData(oConnectedControlboxInfo.FaultEntries, parameter.Item2, isLD.Value, iErrorCounter, uiWarningCounter)
            End If
        End If
        If scError.IsError Then
            Return (enCommunicationErrors.FaultEntriesReadSuccess_Error, scError)
        Else
            Return (enCommunicationErrors.OK, scError)
        End If
    End Function


    ''' <summary>
    ''' Reads all fault entries and stores them internally
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function ReadAllFaultEntries(oConnectedControlboxInfo As clsConnectedControlboxInfo) As SCommunicationError

        Dim oError As New SCommunicationError
        Dim iReadDataLength As Integer = 0
        Dim aReadArray As Byte()
        Dim iErrorCounter As Integer = 0
        Dim iFaultEntryLength As Integer = 0
        Dim oFaultEntry As IFaultElement
        Dim lstFaultEntryData As New List(Of IDataElement)

        If Not Me.IsCOMPortOpen Then

            Return New SCommunicationError(ECommunicationError.NotInConnectedState)

        Else
            'begin atomic
            If oConnectedControlboxInfo?.IsControlboxInitialized = False Then

                Return New SCommunicationError(ECommunicationError.InvalidControlBoxSerializationObject)

            Else
                'only read IDs, if CB is still alive
                If oConnectedControlboxInfo.IsControlboxAlive = False Then

                    Dim bCBMulticastCommunicationPaused As Boolean = CBCommunicationObject.PauseMulticastCommunication
                    Try
                        CBCommunicationObject.PauseMulticastCommunication = True
                        CheckCBIsAlive(oConnectedControlboxInfo, PortType = EPortType.Bluetooth Or PortType = EPortType.TCPIP Or PortType = EPortType.BLE Or PortType = EPortType.WiFi, EDeviceClasses.None)
                    Finally
                        CBCommunicationObject.PauseMulticastCommunication = bCBMulticastCommunicationPaused
                    End Try
                    'check whether CB has CBAlive
                    If Not oConnectedControlboxInfo.IsControlboxAlive Then
                        Return New SCommunicationError(ECommunicationError.CBIsNotReactingAnymore)
                    End If
                End If


                aReadArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.CURRENT_NUMBER_OF_FAULTS, oConnectedControlboxInfo.Controlbox.DeviceType)
                oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.CURRENT_NUMBER_OF_FAULTS, aReadArray, iReadDataLength, 1, CType(&HFF, EXCPErrorPacketCode))

                If Not oError.IsError AndAlso iReadDataLength >= 0 Then
                    ' Only the first byte is used, so the count is 0 to 255.
                    iErrorCounter = aReadArray(0)
                    If (iErrorCounter > 0) Then
                        ' This will allow to set the fault element length to a value different than
                        ' the default value specified by each BL 
                        Dim oFaultEntryBase As clsFaultEntryAbstract = oConnectedControlboxInfo(oConnectedControlboxInfo.Controlbox.FWPlatformType)
                        If oFaultEntryBase Is Nothing Then
                            ' Returns before FaultEntries is updated, so earlier entries stay.
                            Return New SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.ObjectNotFound)
                        End If
                        Dim oMPLAttributeProgress As New System.Version(0, 0, 0)
                        Dim bIsVersionAvail As Boolean = False

                        iReadDataLength = 0
                        aReadArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.MPLAttributeProgress, oConnectedControlboxInfo.Controlbox.DeviceType)
                        If Not ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.MPLAttributeProgress, aReadArray, iReadDataLength, 1, CType(&HFF, EXCPErrorPacketCode)).IsError Then
                            'ID is available in CB that means BL is FM Aware or Attribute Based
                            Try
                                ' Two bytes give major.minor, e.g. {2, 1} gives 2.1.0. Fewer than
                                ' two bytes throw and fall back to 0.0.0 with bIsVersionAvail left
                                ' False.
                                oMPLAttributeProgress = New System.Version(CType(aReadArray(0), Integer), CType(aReadArray(1), Integer), 0)
                                bIsVersionAvail = True
                            Catch exout As Exception
                                oMPLAttributeProgress = New System.Version(0, 0, 0)
                            End Try
                        Else
                            oMPLAttributeProgress = New System.Version(0, 0, 0)
                        End If
                        iFaultEntryLength = oFaultEntryBase.getDataElementLength(Fault.FaultEntryAbstractBase.EFaultEntryElementType.MeasurementValue, oMPLAttributeProgress, 0)

                        iReadDataLength = 0
                        aReadArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.FAULT_ENTRY_LENGTH, oConnectedControlboxInfo.Controlbox.DeviceType)
                        oError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.FAULT_ENTRY_LENGTH, aReadArray, iReadDataLength, 1, CType(&HFF, EXCPErrorPacketCode))

                        ' A non-zero DiagnosticFaultLength from the box overrides the platform
                        ' default. Zero or a failed read keeps the default.
                        If Not oError.IsError AndAlso iReadDataLength >= 0 AndAlso aReadArray(0) > 0 Then
                            iFaultEntryLength = aReadArray(0)
                        End If


                        For iErrorIndex As Integer = 0 To iErrorCounter - 1
                            iReadDataLength = iFaultEntryLength
                            ' A fresh buffer per entry, sized from iFaultEntryLength. A length of
                            ' 0 gives an empty array.
                            aReadArray = New Byte(iReadDataLength - 1) {}
                            oError = oConnectedControlboxInfo.Controlbox.ReadFaultEntry(aReadArray, iErrorIndex, iReadDataLength)

                            ' Entries that fail to read are skipped. oError then holds the result
                            ' of the last entry only.
                            If Not oError.IsError Then
                                If Not bIsVersionAvail Then oMPLAttributeProgress = New System.Version(0, 0, 0)

                                ' Requires LD membership and an LD level of 3 or higher, whereas
                                ' GetFaultEntriesData passes membership alone.
                                Dim IsLD = SessionData.IsLDMember AndAlso Not SessionData.getLDLevel() < 3
                                ' Multi-device boxes add the network node identification to the
                                ' element.
                                If oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport Then
                                    oFaultEntry = clsFaultEntryAbstract.createFaultDiagElement(oConnectedControlboxInfo.Controlbox.FWPlatformType, oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString(), oMPLAttributeProgress, aReadArray, iErrorIndex, iReadDataLength, oFaultEntryBase, IsLD)
                                Else
                                    oFaultEntry = clsFaultEntryAbstract.createFaultDiagElement(oConnectedControlboxInfo.Controlbox.FWPlatformType, oMPLAttributeProgress, aReadArray, iErrorIndex, iReadDataLength, oFaultEntryBase, IsLD)
                                End If
                                oFaultEntry.Tag = oConnectedControlboxInfo
                                lstFaultEntryData.Add(oFaultEntry)
                            End If
                        Next
                    ElseIf iErrorCounter = 0 Then
                        ' Zero errors still yields one placeholder entry with empty raw data, so a
                        ' successful zero count never leaves the list empty.
                        Dim NoFaultEntry As IFaultElement = clsFaultEntryAbstract.createNoFaultDiagElement(oConnectedControlboxInfo.Controlbox.FWPlatformType, oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString())
                        NoFaultEntry.RawData = New Byte() {}
                        NoFaultEntry.Tag = oConnectedControlboxInfo
                        lstFaultEntryData.Add(NoFaultEntry)
                    End If

                End If

                ' Set on every path past the alive check except ObjectNotFound. A failed count
                ' read stores an empty list, replacing earlier entries.
                oConnectedControlboxInfo.FaultEntries = lstFaultEntryData
            End If
        End If
        'end atomic
        Return oError

    End Function

#Region "Send Bridge Command"
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function SendBridgeCommand(oConnectedControlboxInfo As clsConnectedControlboxInfo, enableDisable As ControlBoxXCP.ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As (enCommunicationErrors, SCommunicationError)

        Dim iWaitforCB As Long = 0

        Dim comError As New SCommunicationError

        Dim oCB As IControlBox = Nothing

        If Not oConnectedControlboxInfo.IsControlboxInitialized AndAlso Not TypeOf oCB Is UnknownXCPOnUARTControlbox Then
            ' Without an initialized box, a temporary UnknownXCPOnUARTControlbox on the serial
            ' port sends the command.
            oCB = New UnknownXCPOnUARTControlbox(CBCommunicationObject.SerialPort)
        Else
            oCB = oConnectedControlboxInfo.Controlbox
        End If

        ' With the port closed nothing is sent and NoError is returned.
        If iWaitforCB = 0 AndAlso Not oCB Is Nothing AndAlso IsCOMPortOpen Then
            ' The control box must be a ControlBoxXCP, otherwise CType throws
            ' InvalidCastException.
            comError = CType(oCB, ControlBoxXCP).ManageAdapterInterface(ControlBoxXCP.ECMD_USER_SUB_COMMAND_MANAGE_ADAPTER_INTERFACE_OPERATION_MODE.SetOperationModeActive, enableDisable)
            'ReinitCB
            Try
                ' The box is reinitialized whether the command succeeded or not. Exceptions are
                ' swallowed so they cannot replace the command's result.
                ReinitCB()
            Catch ex As Exception

            End Try
        End If

        If comError.IsError Then
            Return (enCommunicationErrors.DownloadSuccess_Error, comError)
        Else
            Return (enCommunicationErrors.OK, comError)
        End If

    End Function
#End Region
#End Region
#End Region
#Region "Bootloader only functions"
#Region "DOWNLOAD KEY SET"
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DownloadKeySet(oConnectedControlboxInfo As clsConnectedControlboxInfo, bArray As Byte()) As (enCommunicationErrors, SCommunicationError)
        Dim oReadEnCommunicationErrors As enCommunicationErrors = enCommunicationErrors.UnsupportedDevice
        ' Returned unchanged when the bootloader class is unsupported, so whether that counts as
        ' an error depends on this preset.
        Dim oReadSCommunicationError As New SCommunicationError(ECommunicationError.NotAllowedToChangeState, False)

        ' Only BL_AMC_ADaPTER and BL_CB_USBCAN bootloaders accept a key set.
        Select Case oConnectedControlboxInfo.Bootloader.GetDeviceType()
            Case EBootloaderClasses.BL_AMC_ADaPTER, EBootloaderClasses.BL_CB_USBCAN
                oReadEnCommunicationErrors = enCommunicationErrors.OK
            Case Else
                oReadEnCommunicationErrors = enCommunicationErrors.UnsupportedDevice
        End Select

        If oReadEnCommunicationErrors = enCommunicationErrors.OK Then      'check input parameter

            oReadSCommunicationError = oConnectedControlboxInfo.Bootloader.Connect
            If Not oReadSCommunicationError.IsError Then

                'check if bootloader and device is alive
                oConnectedControlboxInfo.Bootloader.IsAlive()
                'download raw data
                oReadSCommunicationError = oConnectedControlboxInfo.Bootloader.DownloadKeySetEncrytped(bArray)
                If oReadSCommunicationError.IsError Then
                    oReadEnCommunicationErrors = enCommunicationErrors.DownloadRawData_Error
                End If

                Try ' ReinitCB
                    ' Reinit runs after any download attempt, but not when the connect failed.
                    ReinitCB()
                Catch ex As Exception

                End Try

            Else
                oReadEnCommunicationErrors = enCommunicationErrors.UnableToConnectBootloader
            End If

        End If

        If oReadSCommunicationError.IsError Then
            ' The category is returned only together with an error. On success it is always
            ' NoError.
            Return (oReadEnCommunicationErrors, oReadSCommunicationError)
        Else
            Return (enCommunicationErrors.OK, oReadSCommunicationError)
        End If

    End Function
#End Region
#End Region

#Region "Interface IDownload"
#Region "ENTER ROM BOOTLOADER"
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function SendEnterROMBootloaderCommand(oConnectedControlboxInfo As clsConnectedControlboxInfo, bLinOnly As Boolean) As (enCommunicationErrors, SCommunicationError)

        Dim enCommErrForEnterBootloader As enCommunicationErrors = enCommunicationErrors.InvalidInputParameter
        ' Returned when the input check fails, e.g. a LIN-only request for any other device type.
        Dim comError As New SCommunicationError(ECommunicationError.DownloadExecutionIncomplete, False)

        ' Crane, CBLT 3G 2 and SNC boxes always qualify. Every other type qualifies only when
        ' bLinOnly is False.
        Select Case oConnectedControlboxInfo.Controlbox.DeviceType
            Case EDevice.CB_AM_CB_CRANE, EDevice.CB_AM_CBLT_3G_2
                enCommErrForEnterBootloader = enCommunicationErrors.OK
            Case EDevice.CB_SNC
                enCommErrForEnterBootloader = enCommunicationErrors.OK
            Case Else
                If bLinOnly Then
                    enCommErrForEnterBootloader = enCommunicationErrors.InvalidInputParameter
                Else
                    enCommErrForEnterBootloader = enCommunicationErrors.OK
                End If

        End Select

        If enCommErrForEnterBootloader = enCommunicationErrors.OK Then      'check input parameter

            comError = oConnectedControlboxInfo.Controlbox.Connect
            If Not comError.IsError Then

                comError = oConnectedControlboxInfo.Controlbox.EnterROMBootloader()
                If comError.IsError Then
                    enCommErrForEnterBootloader = enCommunicationErrors.EnterROMBootloader_Error
                End If

                Try 'ReinitCB
                    ' Reinit follows the bootloader command even when it failed. Exceptions are
                    ' swallowed.
                    ReinitCB()
                Catch ex As Exception

                End Try

            Else
                enCommErrForEnterBootloader = enCommunicationErrors.UnableToConnectCB
            End If

        End If

        If comError.IsError Then
            Return (enCommErrForEnterBootloader, comError)
        Else
            Return (enCommunicationErrors.OK, comError)
        End If

    End Function
#End Region
#End Region 'Interface IDownload
#End Region 'Methods
End Class
End Namespace
