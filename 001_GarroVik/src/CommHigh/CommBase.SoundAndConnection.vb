' Wraps a controlbox communication object with port probing, sound feedback and the connect,
' disconnect and liveness cycle for each controlbox found on one port. InitControlboxOpenPort
' opens the port when needed and hands over to InitControlbox. InitControlbox detects the device
' class, resets the instance list through CreateNewConnectedControlboxInfo and rebuilds
' ConnectedControlboxInfoList from the boxes the communication object reports. ConnectControlbox,
' DisconnectControlbox and CheckCBIsAlive then act on single entries of that list and set each
' entry's alive flag, while Dispose and ReinitCB disconnect the whole list. The connection and
' port methods carry MethodImplOptions.Synchronized, so on one instance they run one at a time and
' may call each other on the same thread.
Imports System.IO.Ports
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper
Imports GarroVik.Communication.Wrapper.Base
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.CollectionExtension
Imports GarroVik.Communication.Wrapper.Interfaces
Imports GarroVik.Communication.Wrapper.Adapter
Imports System.Threading
Imports GarroVik.ObjectData.XCP
Imports GarroVik.Communication.Wrapper.CustomEventArgs
Imports GarroVik.Communication.Wrapper.XCP
Imports GarroVik.Communication.Wrapper.XCP.Protocol
Imports GarroVik.ObjectData
Imports GarroVik.Tools
Imports GarroVik.CommHigh.JobStepHandling
Imports GarroVik.CommHigh.JobStepHandling.Event_Args

Namespace CommHigh
    ''' <summary>
    ''' Baseclass for all communication classes
    ''' </summary>
    Partial Public Class CommBase
        Implements IDisposable

#Region "Fields"

#End Region

#Region "XCP and converter"

        ''' <summary>
        ''' Returns the port found by the communication object and passes back only the firmware
        ''' version of the detected XCP controlbox; sComPort is forwarded unchanged, with an empty
        ''' string as the default.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetComPortOfConnectedControlboxXCP(ByRef oFirmwareVersion As Version, Optional sComPort As String = "") As String
            Dim oVersionInfo As StructVersionInfo = Nothing
            Try
                Return Me.CBCommunicationObject.GetComPortOfConnectedXCPControlbox(oVersionInfo, sComPort, EDeviceClasses.XCP)
            Finally
                ' Assigned in Finally, so oFirmwareVersion is written even when the lookup throws,
                ' from whatever oVersionInfo holds at that point, and the exception still
                ' propagates.
                oFirmwareVersion = oVersionInfo.FirmwareVersion
            End Try
        End Function

        ''' <summary>
        ''' Same lookup as the overload above, but the caller's list receives the full version
        ''' records instead of a single firmware version.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetComPortOfConnectedControlboxXCP(ByRef lstFirmwareVersion As List(Of StructVersionInfo), Optional sComPort As String = "") As String
            Return Me.CBCommunicationObject.GetComPortOfConnectedXCPControlbox(lstFirmwareVersion, sComPort, EDeviceClasses.XCP)
        End Function

        ''' <summary>
        ''' Probes for the converter on the controlbox serial port, saving seven port settings first
        ''' because the probe gets the live port; the Finally block writes them back whether the
        ''' probe succeeds, fails or throws.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CheckUSB2LOGICdriveConverterConnected() As Boolean
            Dim bDtrEnable As Boolean = Me.CBCommunicationObject.SerialPort.DtrEnable
            Dim iBaudRate As Integer = Me.CBCommunicationObject.SerialPort.BaudRate
            Dim oParity As Parity = Me.CBCommunicationObject.SerialPort.Parity
            Dim iDataBits As Integer = Me.CBCommunicationObject.SerialPort.DataBits
            Dim oStopBits As StopBits = Me.CBCommunicationObject.SerialPort.StopBits
            Dim iReadTimeout As Integer = Me.CBCommunicationObject.SerialPort.ReadTimeout
            Dim iWriteTimeout As Integer = Me.CBCommunicationObject.SerialPort.WriteTimeout
            Try
                ' Connect receives the port object itself, so any of the saved settings it changes
                ' would otherwise stay in force for later traffic.
                Return USB2LOGICdrive.Connect(Me.CBCommunicationObject.SerialPort)
            Finally
                ' Restore the port settings
                With Me.CBCommunicationObject.SerialPort
                    .DtrEnable = bDtrEnable
                    .BaudRate = iBaudRate
                    .Parity = oParity
                    .DataBits = iDataBits
                    .StopBits = oStopBits
                    .ReadTimeout = iReadTimeout
                    .WriteTimeout = iWriteTimeout
                End With
            End Try
        End Function

#End Region

#Region "Sound"

        ''' <summary>
        ''' Shared entry point that only sets the playback volume, as a percentage handled by
        ''' SetVolumePlaySound; nothing is played.
        ''' </summary>
        Public Shared Sub SetSoundVolume(uVolume As UShort)
            SetVolumePlaySound(uVolume)
        End Sub

        ''' <summary>
        ''' The volume-taking overloads set the volume before playing and do not restore it
        ''' afterwards, so it stays in effect for later sounds.
        ''' </summary>
        Public Sub PlaySound(oResult As enCommunicationErrors, uVolume As UShort)
            SetVolumePlaySound(uVolume)
            Me.PlaySound(oResult)
        End Sub

        Public Sub PlaySound(oResult As enCommunicationErrors)
            ' The port type decides the device flag: SERIAL_PORT_CB, SERIAL_PORT_PCANCBCLMOCOM,
            ' CAN, LIN and SERIAL_PORT_SBCPLUS pass True, while any other type, such as
            ' SERIAL_PORT_CBCL, takes the stricter branch of the two-Boolean overload.
            Me.PlaySound(Me.PortType = EPortType.SERIAL_PORT_CB OrElse Me.PortType = EPortType.SERIAL_PORT_PCANCBCLMOCOM OrElse Me.PortType = EPortType.CAN OrElse Me.PortType = EPortType.LIN OrElse Me.PortType = EPortType.SERIAL_PORT_SBCPLUS, oResult)
        End Sub

        Public Sub PlaySound(bSuccess As Boolean, uVolume As UShort)
            SetVolumePlaySound(uVolume)
            Me.PlaySound(bSuccess)
        End Sub

        Public Sub PlaySound(bSuccess As Boolean)
            ' Same port-type rule as the error-code overload, applied to a plain success flag.
            Me.PlaySound(Me.PortType = EPortType.SERIAL_PORT_CB OrElse Me.PortType = EPortType.SERIAL_PORT_PCANCBCLMOCOM OrElse Me.PortType = EPortType.CAN OrElse Me.PortType = EPortType.LIN OrElse Me.PortType = EPortType.SERIAL_PORT_SBCPLUS, bSuccess)
        End Sub

        Public Sub PlaySound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, oResult As enCommunicationErrors, uVolume As UShort)
            SetVolumePlaySound(uVolume)
            Me.PlaySound(bUSB2LOGICdriveConnectedOrBabyLINConnected, oResult)
        End Sub

        Public Sub PlaySound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, oResult As enCommunicationErrors)
            ' Only OK counts as success; every other error code is treated as a failure and plays
            ' the failure sound if the failure selection allows it.
            Me.PlaySound(bUSB2LOGICdriveConnectedOrBabyLINConnected, oResult = enCommunicationErrors.OK)
        End Sub

        Public Sub PlaySound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, bSuccess As Boolean, uVolume As UShort)
            SetVolumePlaySound(uVolume)
            Me.PlaySound(bUSB2LOGICdriveConnectedOrBabyLINConnected, bSuccess)
        End Sub

        ''' <summary>
        ''' Picks the success or failure variant from the shared handler settings. Without the
        ''' device flag, a selection must be ANY_DEVICE to play; with it, LOGICDRIVE plays too.
        ''' Example: success with SoundSelectionDownloadSuccess = LOGICDRIVE plays on a CAN port but
        ''' stays silent on SERIAL_PORT_CBCL. Any other selection value plays nothing.
        ''' </summary>
        Public Sub PlaySound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, bSuccess As Boolean)
            If Not bUSB2LOGICdriveConnectedOrBabyLINConnected Then
                If bSuccess And clsCommunicationBaseHandler.SoundSelectionDownloadSuccess = enSoundSelection.ANY_DEVICE Then
                    Me.PlaySound(clsCommunicationBaseHandler.SoundVariantDownloadSuccess)
                ElseIf Not bSuccess And clsCommunicationBaseHandler.SoundSelectionDownloadFail = enSoundSelection.ANY_DEVICE Then
                    Me.PlaySound(clsCommunicationBaseHandler.SoundVariantDownloadFail)
                End If
            Else
                If bSuccess And (clsCommunicationBaseHandler.SoundSelectionDownloadSuccess = enSoundSelection.ANY_DEVICE Or clsCommunicationBaseHandler.SoundSelectionDownloadSuccess = enSoundSelection.LOGICDRIVE) Then
                    Me.PlaySound(clsCommunicationBaseHandler.SoundVariantDownloadSuccess)
                ElseIf Not bSuccess And (clsCommunicationBaseHandler.SoundSelectionDownloadFail = enSoundSelection.ANY_DEVICE Or clsCommunicationBaseHandler.SoundSelectionDownloadFail = enSoundSelection.LOGICDRIVE) Then
                    Me.PlaySound(clsCommunicationBaseHandler.SoundVariantDownloadFail)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Maps a percentage to the 16-bit channel scale, clamping above 100. Example: 50 gives
        ''' 50/100 = 0.5, then 65535 × 0.5 = 32767.5, and CUInt rounds half to even, giving 32768;
        ''' 150 clamps to 1 and gives 65535; 0 gives 0.
        ''' </summary>
        Public Shared Sub SetVolumePlaySound(uVolume As UShort)
            Try
                Dim uNewVolume As UInteger = CUInt(65535 * Math.Min(uVolume / 100, 1))
                ' Same volume for the left and the right channel
                Dim uNewVolumeAllChannels As UInteger = CUInt(uNewVolume And &HFFFFUL Or uNewVolume << C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
                ' uNewVolumeAllChannels is (uNewVolume And &HFFFF) Or (uNewVolume << shift), since
                ' VB applies the shift before And and And before Or. Any exception raised here is
                ' dropped by the empty Catch, so setting the volume does not fail the caller.
                WaveOutSetVolume(IntPtr.Zero, uNewVolumeAllChannels)
            Catch ex As Exception
            End Try
        End Sub

        Public Sub PlaySound(oSoundVariant As enSoundVariant, uVolume As UShort)
            SetVolumePlaySound(uVolume)
            Me.PlaySound(oSoundVariant)
        End Sub

        ''' <summary>
        ''' Plays the selected variant; resource sounds use AudioPlayMode.Background, so the call
        ''' returns while they play. Values not listed in the Select do nothing, and any exception
        ''' from playback is dropped by the empty Catch.
        ''' </summary>
        Public Sub PlaySound(oSoundVariant As enSoundVariant)
            Try
                Select Case oSoundVariant
                    Case enSoundVariant.Success1
                        My.Computer.Audio.Play(My.Resources.sound_success1, AudioPlayMode.Background)
                    Case enSoundVariant.Success2
                        My.Computer.Audio.Play(My.Resources.sound_success2, AudioPlayMode.Background)
                    Case enSoundVariant.Success3
                        My.Computer.Audio.Play(My.Resources.sound_success3, AudioPlayMode.Background)
                    Case enSoundVariant.Error1
                        My.Computer.Audio.Play(My.Resources.sound_error1, AudioPlayMode.Background)
                    Case enSoundVariant.Error2
                        My.Computer.Audio.Play(My.Resources.sound_error2, AudioPlayMode.Background)
                    Case enSoundVariant.Error3
                        My.Computer.Audio.Play(My.Resources.sound_error3, AudioPlayMode.Background)
                    Case enSoundVariant.Attention1
                        My.Computer.Audio.Play(My.Resources.sound_attention1, AudioPlayMode.Background)
                    Case enSoundVariant.Attention2
                        My.Computer.Audio.Play(My.Resources.sound_attention2, AudioPlayMode.Background)
                    Case enSoundVariant.Attention3
                        My.Computer.Audio.Play(My.Resources.sound_attention3, AudioPlayMode.Background)
                    Case enSoundVariant.Console_Beep
                        ' Console beeps run synchronously and hold the calling thread for their
                        ' duration, unlike the resource sounds above.
                        Console.Beep()
                    Case enSoundVariant.Console_Beep2
                        ' 2000 Hz for 100 ms.
                        Console.Beep(2000, 100)
                    Case enSoundVariant.SystemSound_Asterics
                        My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Asterisk)
                    Case enSoundVariant.SystemSound_Beep
                        My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Beep)
                    Case enSoundVariant.SystemSound_Exclamation
                        My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Exclamation)
                    Case enSoundVariant.SystemSound_Hand
                        My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Hand)
                    Case enSoundVariant.SystemSound_Question
                        My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Question)
                End Select
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "Dispose"

        ''' <summary>
        ''' The disconnect runs at most once per instance: disposedValue is set even when the
        ''' disconnect throws, so a later call does nothing. With disposing False only the flag is
        ''' set.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    Try
                        ' True also closes the COM port after the boxes are disconnected;
                        ' exceptions are swallowed so disposal still completes and sets the flag.
                        Me.DisconnectControlboxAllConnectedControlboxList(True)
                    Catch ex As Exception
                    End Try
                End If
                Me.disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Shared CB Specific Methods"

        ''' <summary>
        ''' Returns at once; the connect work runs on a new thread, so the caller gets no result and
        ''' cannot tell when it finishes.
        ''' </summary>
        Public Sub ConnectBackground(ByVal bStartConnectionCheckThread As Boolean)

            ' Connect in the background
            Dim InitThread As New Thread(Sub() Me.ConnectAndThreadStart(bStartConnectionCheckThread))
            ' A background thread does not keep the process alive, so shutdown can end a connect
            ' that is still in progress.
            InitThread.IsBackground = True
            InitThread.Start()

        End Sub

        ''' <summary>
        ''' Connects every box of this port's list, then starts the port's connection-check thread
        ''' when asked to.
        ''' </summary>
        Private Sub ConnectAndThreadStart(ByVal bStartConnectionCheckThread As Boolean)
            ' ToList walks a snapshot, so a replacement of the instance list by another method
            ' during the loop does not disturb the iteration; each ConnectControlbox result is
            ' discarded and only the entries' alive flags change.
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList.ToList()
                ConnectControlbox(oConnectedControlboxInfo)
            Next
            ' The check thread starts only after every entry has been tried, whatever the connect
            ' outcomes were.
            If bStartConnectionCheckThread Then StartCBCheckThread()
        End Sub

        ''' <summary>
        ''' CB - init serialportCB
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function InitControlbox(bFastMode As Boolean, oLimitedDetectedDeviceEnumClass As EDeviceClasses,
                                       Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
            ' bResult starts True and only the failure codes below turn it False; ONLINE,
            ' ONLINE_BOOTLOADER, ONLINE_XCP and any value not listed keep it True.
            Dim bResult As Boolean = True
            Dim oDetectedDevice As EDevice = Nothing

            ' Reset here so the flag reflects only this detection run.
            bBusCollisionDetected = False

            ' Determine controlbox type (CB, CL, CE, old or new)
            Select Case oLimitedDetectedDeviceEnumClass
                ' None means no limit was requested, so the class is chosen from the port type;
                ' any other value is passed straight to detection. Example: a LIN port with None
                ' detects with CLASSIC, while the same port with CE_ONLY detects with CE_ONLY.
                Case EDeviceClasses.None
                    Select Case PortType
                        Case EPortType.SERIAL_PORT_CB
                            oDetectedDevice = Me.CBCommunicationObject.GetConnectedDevice(EDeviceClasses.CB_ONLY, bFastMode, bBusCollisionDetected)
                        Case EPortType.SERIAL_PORT_CBCL
                            oDetectedDevice = Me.CBCommunicationObject.GetConnectedDevice(EDeviceClasses.CL_ONLY, bFastMode, bBusCollisionDetected)
                        Case EPortType.SERIAL_PORT_PCANCBCLMOCOM, EPortType.CAN,
                        EPortType.LIN, EPortType.SERIAL_PORT_SBCPLUS
                            oDetectedDevice = Me.CBCommunicationObject.GetConnectedDevice(EDeviceClasses.CLASSIC, bFastMode, bBusCollisionDetected)
                        Case EPortType.SERIAL_PORT_CBCEPLUS
                            oDetectedDevice = Me.CBCommunicationObject.GetConnectedDevice(EDeviceClasses.CE_ONLY, bFastMode, bBusCollisionDetected)
                        ' Unlisted port types fall back to CE_ONLY, the same as
                        ' SERIAL_PORT_CBCEPLUS.
                        Case Else
                            oDetectedDevice = Me.CBCommunicationObject.GetConnectedDevice(EDeviceClasses.CE_ONLY, bFastMode, bBusCollisionDetected)
                    End Select
                Case Else
                    oDetectedDevice = Me.CBCommunicationObject.GetConnectedDevice(oLimitedDetectedDeviceEnumClass, bFastMode, bBusCollisionDetected)
            End Select

            Select Case oDetectedDevice
                Case EDevice.COMMUNICATION_ERROR_NO_READ_ACCESS
                    bResult = False
                Case EDevice.COMMUNICATION_ERROR_READ_DATA
                    bResult = False
                Case EDevice.COMMUNICATION_ERROR_SET_PORT_PARAMETER
                    bResult = False
                Case EDevice.COMMUNICATION_ERROR_WRITE_DATA
                    bResult = False
                Case EDevice.NONE
                    bResult = False
                Case EDevice.OFFLINE
                    bResult = False
                Case EDevice.ONLINE
                Case EDevice.ONLINE_BOOTLOADER
                Case EDevice.ONLINE_XCP
            End Select

            ' The instance list is reset to a single placeholder before the new list is built, so
            ' readers in between see none of the previously listed boxes.
            Me.CreateNewConnectedControlboxInfo()
            Dim bNewAliveState As Boolean = bResult
            Dim lstInitNew As New List(Of clsConnectedControlboxInfo)  ' For all types of CE and CL only one entry in the list

            ' The multicast container is held around the per-box queries and disposed as soon as
            ' they finish.
            Using oMulticastControlboxContainer As New MulticastCBContainer(Me.CBCommunicationObject.ControlBoxes)
                For Each oControlbox As ControlBox In Me.CBCommunicationObject.ControlBoxes
                    Dim oConnectedControlboxInfoNew As New clsConnectedControlboxInfo(oControlbox, Me.SessionData)
                    ' On failed detection the boxes are still listed but not queried; their alive
                    ' flags stay as the constructor set them and the method returns False.
                    If bResult Then
                        If bFastMode Then
                            ' Every box is queried and keeps its own alive state. Once one box
                            ' fails, bNewAliveState stays False. For example, boxes A alive,
                            ' B dead and C alive give True, False, True, and the method returns False.
                            oConnectedControlboxInfoNew.IsControlboxAlive = oControlbox.IsOnline()
                        Else
                            oConnectedControlboxInfoNew.IsControlboxAlive = oControlbox.IsAlive()
                        End If
                        bNewAliveState = bNewAliveState And oConnectedControlboxInfoNew.IsControlboxAlive
                    End If

                    ' Contains relies on the equality of clsConnectedControlboxInfo, so an entry
                    ' equal to one already collected is dropped.
                    If Not lstInitNew.Contains(oConnectedControlboxInfoNew) Then
                        lstInitNew.Add(oConnectedControlboxInfoNew)
                    End If
                Next
            End Using

            ' The rebuilt list replaces the instance list in one assignment; with no reported
            ' boxes it becomes empty and the method returns the detection result.
            Me.ConnectedControlboxInfoList = lstInitNew
            Return bNewAliveState
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Sub ReinitCB()
            ' Keeps the port open so re-initialization can reuse it, and publishes a disconnected,
            ' unknown-type status before probing again.
            Me.DisconnectControlboxAllConnectedControlboxList(False)
            Me.ConnectionCheckThread.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.UNKNOWN_OR_COMPLEX_SYSTEM, ""))
            ' Slow mode for a thorough check; the result is not returned, so callers learn the
            ' outcome only from the list and its alive flags.
            Me.InitControlboxOpenPort(False, Nothing)
        End Sub

        ''' <summary>
        ''' CB - open comport, init serialportCB
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function InitControlboxOpenPort(bFastMode As Boolean, oDetectedDeviceEnumClass As EDeviceClasses,
                                               Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
            Dim bResult As Boolean = True

            ' Opening is tried once per call; if the port is still closed, the method returns
            ' False without touching the list or bBusCollisionDetected.
            If Not Me.IsCOMPortOpen Then
                Me.OpenCOMPort(False)
            End If

            If Me.IsCOMPortOpen Then
                bResult = Me.InitControlbox(bFastMode, oDetectedDeviceEnumClass, bBusCollisionDetected)
            Else
                Return False
            End If

            Return bResult
        End Function

        ''' <summary>
        ''' Create new clsConnectedControlboxInfo
        ''' </summary>
        Public Sub CreateNewConnectedControlboxInfo()

            ' padLockObject guards the field replacement; this method is not Synchronized, so this
            ' lock is separate from the instance lock the other methods take.
            SyncLock padLockObject

                ' The placeholder wraps a fresh ControlBox, so right after this call the list
                ' holds exactly one entry and IsMultiDeviceSystemConnected reads False.
                Me.lstConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo) From {
                    New clsConnectedControlboxInfo(New ControlBox(), Me.SessionData)}
            End SyncLock
        End Sub

        Public ReadOnly Property IsMultiDeviceSystemConnected As Boolean
            Get
                ' More than one entry means InitControlbox listed several boxes on this port; the
                ' placeholder list after a disconnect gives False.
                Return Me.ConnectedControlboxInfoList.Count > 1
            End Get
        End Property


        ''' <summary>
        ''' CB - connect 
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ConnectControlbox(oConnectedControlboxInfo As clsConnectedControlboxInfo) As ValueTuple(Of enCommunicationErrors, SCommunicationError)
            ' Starts as no error so the success path returns NO_ERROR unchanged.
            Dim oCBError As New SCommunicationError(ECommunicationError.NO_ERROR)

            If oConnectedControlboxInfo.IsControlboxInitialized Then

                'Connect controlbox
                Dim ControlboxVersionInfo As StructVersionInfo = oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo
                ' With older CBCEPlus(No multi device enabled firmware) an error occured. (Example: COMMUNICATION_ERROR_NO_RESPONSE , ECommunicationError.COMMUNICATION_ERROR_BUS_COLLISION) 
                For iConnectTimes As Integer = 0 To CInt(IIf(ControlboxVersionInfo.MultiDeviceSupport, 0, 5))
                    ' The loop bound is 0 with multi-device support, giving one attempt, and 5
                    ' without, giving up to six. Example: an older box failing every time gets six
                    ' Connect calls and six 25 ms pauses, about 150 ms of waiting.
                    oCBError = oConnectedControlboxInfo.Controlbox.Connect()
                    If (Not oCBError.IsError) Then
                        Exit For
                    End If
                    ' The pause follows every failed attempt, including the last.
                    Thread.Sleep(25)
                Next
            Else
                ' An uninitialized entry is not sent a connect; it is reported as a connect
                ' failure and marked not alive.
                oCBError = New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_CB_NOT_INITIALIZED)
            End If

            ' The entry's alive flag mirrors the outcome, and the detailed error goes back
            ' alongside the summary code.
            If oCBError.IsError Then
                oConnectedControlboxInfo.IsControlboxAlive = False
                Return (enCommunicationErrors.LOGICDDRIVE_ERROR_CB_CONNECT, oCBError) ' Another Problem
            Else
                oConnectedControlboxInfo.IsControlboxAlive = True
                Return (enCommunicationErrors.OK, oCBError)
            End If

        End Function

        ''' <summary>
        ''' CB - disconnect 
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Protected Function DisconnectControlboxAllConnectedControlboxList(bCloseCOMPort As Boolean, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            ' The parameter shares its name with the instance field, so the unqualified name here
            ' means the parameter. Without a list the current instance list is used; its reference
            ' is taken once, so the reset inside each DisconnectControlbox call does not change
            ' what the loop walks.
            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim eoResult As enCommunicationErrors = enCommunicationErrors.OK
            Dim oCBError As New SCommunicationError(ECommunicationError.NO_ERROR)
            'V7_0_cpgZ08
            Using oMulticastControlboxContainer As New MulticastCBContainer(lstConnectedControlboxInfo.Select(Of ControlBox)(Function(x) x.Controlbox).ToList)
                ' Every entry is tried even after a failure, and the summary keeps the last non-OK
                ' code. Since DisconnectControlbox reports only OK or
                ' LOGICDDRIVE_ERROR_CB_DISCONNECT, one failing box of three makes the whole result
                ' CB_DISCONNECT.
                For i As Integer = 0 To lstConnectedControlboxInfo.Count - 1
                    Dim oCBTemp = Me.DisconnectControlbox(lstConnectedControlboxInfo(i))
                    If oCBTemp.Item1 <> enCommunicationErrors.OK Then
                        eoResult = oCBTemp.Item1
                    End If
                Next
                'V7_0_cpgZ08

            End Using

            ' The port closes only after all boxes were tried, regardless of their disconnect
            ' results.
            If bCloseCOMPort Then
                Me.CloseCOMPort()
            End If
            Return eoResult

        End Function


        ''' <summary>
        ''' CB - disconnect 
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DisconnectControlbox(oConnectedControlboxInfo As clsConnectedControlboxInfo) As ValueTuple(Of enCommunicationErrors, SCommunicationError)
            Dim oCBError As New SCommunicationError(ECommunicationError.NO_ERROR)

            ' A single attempt: the loop runs once, and the 25 ms pause only follows a failure.
            If oConnectedControlboxInfo.IsControlboxInitialized Then
                'Disconnect controlbox object
                For iConnectTimes As Integer = 0 To 0
                    oCBError = oConnectedControlboxInfo.Controlbox.Disconnect()
                    If (Not oCBError.IsError) Then
                        Exit For
                    End If
                    Thread.Sleep(25)
                Next
            Else
                oCBError = New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_CB_NOT_INITIALIZED) ' Only Display this error like DLL
            End If

            ' The instance list is reset to the placeholder after every single disconnect,
            ' whatever its outcome, so disconnecting one box of a multi-box system also drops the
            ' other entries from the instance list.
            Me.CreateNewConnectedControlboxInfo()

            If oCBError.IsError Then
                Return (enCommunicationErrors.LOGICDDRIVE_ERROR_CB_DISCONNECT, oCBError) ' Another Problem
            Else
                Return (enCommunicationErrors.OK, oCBError)
            End If

        End Function


        ''' <summary>
        ''' Unpacks the task's fast-mode and class-limit settings; this overload is not
        ''' Synchronized, but the overload it calls is.
        ''' </summary>
        Public Function CheckCBIsAlive(oConnectedControlboxInfo As clsConnectedControlboxInfo, taskControl As CommTaskControl) As ValueTuple(Of enCommunicationErrors, SCommunicationError)
            Return Me.CheckCBIsAlive(oConnectedControlboxInfo, taskControl.FastMode, taskControl.LimitCBClassesCheck)
        End Function
        ''' <summary>
        ''' CB - check if cb device is alive
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function CheckCBIsAlive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, bFastMode As Boolean, Optional ByVal oLimitCBClassesCheck As EDeviceClasses = EDeviceClasses.None) As ValueTuple(Of enCommunicationErrors, SCommunicationError)
            ' An initialized entry is probed directly; otherwise the port is opened or
            ' re-initialized first, which rebuilds the instance list, and the same passed entry is
            ' then checked again.
            If oConnectedControlboxInfo.IsControlboxInitialized Then
                If bFastMode Then
                    'In FastMode the amount of commands for determining the ECU is minimal ("V" and "BZ" command)
                    oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsOnline()
                Else
                    'This command stabilizes the communication, but takes a while to execute
                    oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsAlive()
                End If
            Else
                'Controlbox was not initialized or could not be re-initialized
                'Version may be unknown
                If Not Me.IsCOMPortOpen Then
                    ' The init results are discarded; only the second IsControlboxInitialized
                    ' check decides whether a probe follows.
                    Me.InitControlboxOpenPort(bFastMode, oLimitCBClassesCheck)
                Else
                    Me.InitControlbox(bFastMode, oLimitCBClassesCheck)
                End If
                'One more check for CB/CL compatibility
                If oConnectedControlboxInfo.IsControlboxInitialized Then
                    If bFastMode Then
                        'In FastMode the amount of commands for determining the ECU is minimal ("V" and "BZ" command)
                        oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsOnline()
                    Else
                        'This command stabilizes the communication, but takes a while to execute
                        oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsAlive()
                    End If
                Else
                    ' Still uninitialized after re-init means not alive, without any probe.
                    oConnectedControlboxInfo.IsControlboxAlive = False
                End If
            End If

            ' The result comes only from the alive flag; a box not alive is reported as a connect
            ' error with NO_RESPONSE.
            If oConnectedControlboxInfo.IsControlboxAlive Then
                Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NO_ERROR))
            Else
                Return (enCommunicationErrors.LOGICDDRIVE_ERROR_CB_CONNECT, New SCommunicationError(ECommunicationError.COMMUNICATION_ERROR_NO_RESPONSE))
            End If
        End Function

        ''' <summary>
        ''' CB - try sending a burst to the device
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function SendBurst(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
            ' The tuple reports OK with NO_ERROR regardless of the burst; no outcome of SendBurst
            ' is inspected, and only an exception from it reaches the caller.
            Dim oCBErrorSendBurst As New SCommunicationError(ECommunicationError.NO_ERROR)
            oConnectedControlboxInfo.Controlbox.SendBurst()
            Return (enCommunicationErrors.OK, oCBErrorSendBurst)
        End Function

#End Region


    End Class

End Namespace
