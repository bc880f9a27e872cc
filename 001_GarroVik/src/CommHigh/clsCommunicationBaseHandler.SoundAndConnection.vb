' Gives audible feedback for download results and manages the life cycle of the control boxes
' reached through the communication object's serial port. Every result- or Boolean-based playSound
' overload ends in the two-Boolean overload, which checks the configured sound selection and then
' plays one enSoundVariant. The volume overloads first set the wave-out volume through
' setVolumePlaySound. On the connection side, initControlbox detects the device and rebuilds
' ConnectedControlboxInfoList from CBCommunicationObject.ControlBoxes, and the connect,
' disconnect, alive, burst and version methods walk that list by default. The port has to be open
' and the list built before connecting, although checkCBIsAlive re-initializes an uninitialized
' box on its own.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Media
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Threading
Imports GarroVik.Base
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.CB.LogicDrive.DataTypes.Base
Imports GarroVik.Communication.Base.CB.LogicDrive.fluidicon
Imports GarroVik.Communication.Base.CB.UniversalCB
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Adapter
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Interfaces

Namespace CommHigh

#Region "... class clsCommunicationBaseHandler ..."

Partial Public MustInherit Class clsCommunicationBaseHandler
    Implements IDisposable

#Region "... Structures and Enumerations ..."

#End Region


#Region "... Properties ..."

#End Region


#Region "... Methods ..."

    ''' <summary>
    ''' checks if a USB2LOGICdrive driveconverter is currently connected
    ''' </summary>
    ''' <returns></returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function checkUSB2LOGICdriveConverterConnected() As Boolean

        ' Stays False if Connect throws, but in that case the exception leaves the method after
        ' the Finally block, so nothing is returned. The Synchronized attribute locks on this
        ' instance, so no other synchronized member of the handler can use the port while the
        ' probe runs.
        Dim bResult As Boolean

        ' temporary save com port baudrate
        Dim bPortDTR = CBCommunicationObject.SerialPort.DtrEnable
        ' Every setting that the converter probe may change is captured first, so the Finally
        ' block can put the port back exactly as the caller configured it.
        Dim iPortBaudaRrate = CBCommunicationObject.SerialPort.BaudRate
        Dim oPortParity = CBCommunicationObject.SerialPort.Parity
        Dim iPortDataBits = CBCommunicationObject.SerialPort.DataBits
        Dim oPortStopBits = CBCommunicationObject.SerialPort.StopBits
        Dim iReadTimeout = CBCommunicationObject.SerialPort.ReadTimeout
        Dim iWriteTimeout = CBCommunicationObject.SerialPort.WriteTimeout

        ' There is no Catch here: a failing probe still restores the port, and then its exception
        ' reaches the caller.
        Try

            ' check USB2LOGICdriveconverter available
            bResult = USB2LOGICdrive.Connect(CBCommunicationObject.SerialPort)

        Finally

            ' restore serial port baudrate
            With CBCommunicationObject.SerialPort
                ' The restore runs whether Connect succeeds, fails or throws, so later traffic on
                ' the same port uses the original line settings and timeouts.
                .DtrEnable = bPortDTR
                .BaudRate = iPortBaudaRrate
                .Parity = oPortParity
                .DataBits = iPortDataBits
                .StopBits = oPortStopBits
                .ReadTimeout = iReadTimeout
                .WriteTimeout = iWriteTimeout
            End With

        End Try

        ' True only when USB2LOGICdrive.Connect reported that the converter answered on this port.
        Return bResult

    End Function

    ''' <summary>
    ''' sets the volume and plays a sound
    ''' </summary>
    ''' <param name="oResult"></param>
    ''' <param name="uVolume"></param>
    Public Sub playSound(oResult As enCommunicationErrors, uVolume As UInt16)
        ' The volume is global wave-out state, so it is set before the sound starts and stays in
        ' effect for later sounds as well.
        setVolumePlaySound(uVolume)
        playSound(oResult)
    End Sub

    ''' <summary>
    ''' plays a sound
    ''' </summary>
    ''' <param name="oResult"></param>
    Public Sub playSound(oResult As enCommunicationErrors)
        ' The "connected" flag is True for exactly five port types: the USB converter, the Cyl20
        ' connector, the flasher-box serial port and the two BaBy_LIN ports. Which of them applies
        ' decides whether a LOGICDRIVE-only sound selection is honoured.
        playSound(PortType = EPortType.USB2LOGICdriveConverter _
                  OrElse PortType = EPortType.Cyl20Connector_at_LOGICboard _
                  OrElse PortType = EPortType.serial_at_Flasher_box _
                  OrElse PortType = EPortType.BaBy_LIN_on_CAN_SUB_D9 _
                  OrElse PortType = EPortType.BaBy_LIN_on_LIN_SUB_D9, oResult)
    End Sub

    ''' <summary>
    ''' sets the volume and plays a sound
    ''' </summary>
    ''' <param name="bSuccess"></param>
    ''' <param name="uVolume"></param>
    Public Sub playSound(bSuccess As Boolean, uVolume As UInt16)
        ' Same as the result-based overload, but the caller supplies success directly instead of
        ' an error code.
        setVolumePlaySound(uVolume)
        playSound(bSuccess)
    End Sub


    ''' <summary>
    ''' plays a sound
    ''' </summary>
    ''' <param name="bSuccess"></param>
    Public Sub playSound(bSuccess As Boolean)
        ' Uses the same five-port-type test as the result-based overload. A change to one port
        ' list should be made to both.
        playSound(PortType = EPortType.USB2LOGICdriveConverter _
                  OrElse PortType = EPortType.Cyl20Connector_at_LOGICboard _
                  OrElse PortType = EPortType.serial_at_Flasher_box _
                  OrElse PortType = EPortType.BaBy_LIN_on_CAN_SUB_D9 _
                  OrElse PortType = EPortType.BaBy_LIN_on_LIN_SUB_D9, bSuccess)
    End Sub

    ''' <summary>
    ''' determines the sound to play and plays it
    ''' </summary>
    ''' <param name="bUSB2LOGICdriveConnectedOrBabyLINConnected"></param>
    ''' <param name="oResult"></param>
    ''' <param name="uVolume"></param>
    Public Sub playSound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, oResult As enCommunicationErrors, uVolume As UInt16)
        ' The volume is applied first, then the explicit connected flag and error code go through
        ' the normal selection logic.
        setVolumePlaySound(uVolume)
        playSound(bUSB2LOGICdriveConnectedOrBabyLINConnected, oResult)
    End Sub

    ''' <summary>
    ''' determines the sound To play And plays it
    ''' </summary>
    ''' <param name="bUSB2LOGICdriveConnectedOrBabyLINConnected"></param>
    ''' <param name="oResult"></param>
    Public Sub playSound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, oResult As enCommunicationErrors)
        ' CBool turns a zero error value into False, which Not turns into success; any nonzero
        ' error value counts as a failure.
        playSound(bUSB2LOGICdriveConnectedOrBabyLINConnected, Not CBool(oResult))
    End Sub

    ''' <summary>
    ''' determines the sound to play and plays it
    ''' </summary>
    ''' <param name="bUSB2LOGICdriveConnectedOrBabyLINConnected"></param>
    ''' <param name="bSuccess"></param>
    ''' <param name="uVolume"></param>
    Public Sub playSound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, bSuccess As Boolean, uVolume As UInt16)
        ' The volume is set before delegating, so the chosen sound plays at the new level.
        setVolumePlaySound(uVolume)
        playSound(bUSB2LOGICdriveConnectedOrBabyLINConnected, bSuccess)
    End Sub

    ''' <summary>
    ''' determines the sound To play And plays it
    ''' </summary>
    ''' <param name="bUSB2LOGICdriveConnectedOrBabyLINConnected"></param>
    ''' <param name="bSuccess"></param>
    Public Sub playSound(bUSB2LOGICdriveConnectedOrBabyLINConnected As Boolean, bSuccess As Boolean)
        ' Without a converter or BaBy_LIN link, only the ANY_DEVICE selection plays a sound. For
        ' example, success with SoundSelectionDownloadSuccess = LOGICDRIVE stays silent here but
        ' plays in the Else branch.
        If bUSB2LOGICdriveConnectedOrBabyLINConnected = False Then
            ' And is not short-circuited, so both comparisons are always evaluated; this has no
            ' side effects here.
            If bSuccess And SoundSelectionDownloadSuccess = enSoundSelection.ANY_DEVICE Then
                playSound(SoundVariantDownloadSuccess)
            ElseIf bSuccess = False And SoundSelectionDownloadFail = enSoundSelection.ANY_DEVICE Then
                playSound(SoundVariantDownloadFail)
            Else
                'Nothing to do
            End If
        Else
            ' With a converter or BaBy_LIN link, both ANY_DEVICE and LOGICDRIVE selections play.
            ' Any other selection value leaves the call silent.
            If bSuccess And (SoundSelectionDownloadSuccess = enSoundSelection.ANY_DEVICE Or SoundSelectionDownloadSuccess = enSoundSelection.LOGICDRIVE) Then
                playSound(SoundVariantDownloadSuccess)
            ElseIf bSuccess = False And (SoundSelectionDownloadFail = enSoundSelection.ANY_DEVICE Or SoundSelectionDownloadFail = enSoundSelection.LOGICDRIVE) Then
                playSound(SoundVariantDownloadFail)
            Else
                'Nothing to do
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' sets the volume of the sound playing
    ''' </summary>
    ''' <param name="uVolume"></param>
    Public Shared Sub setVolumePlaySound(uVolume As UInt16)
        ' All errors are swallowed, including any from the native volume call, so a volume problem
        ' never stops a download report.
        Try
            Dim uiVolume As UInt32
            Dim uiVolume_Left As UInt32
            Dim uiVolume_Right As UInt32
            Dim uiVolume_LeftRight As UInt32

            ' Maps 0..100 to 0..65535 and clamps anything above 100 to full scale. For example, 50
            ' gives 0.5 * 65535 = 32767.5, which CUInt rounds to even as 32768; 0 gives 0; 150
            ' gives 65535.
            uiVolume_Left = CUInt(65535 * Math.Min(uVolume / 100.0, 1.0))
            uiVolume_Right = uiVolume_Left

            ' Keeps only the low 16 bits as the left-channel part of the packed value.
            uiVolume = CUInt(uiVolume_Left And &HFFFF)

            ' The right level is shifted by C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE and
            ' OR-ed onto the left level, building the single UInt32 that waveOutSetVolume takes.
            uiVolume_LeftRight = CUInt(uiVolume Or uiVolume_Right << C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)

            ' A zero handle is passed instead of an opened device handle. waveOutSetVolume expects
            ' the left level in the low word and the right level in the high word.
            waveOutSetVolume(IntPtr.Zero, uiVolume_LeftRight)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the volume first, then plays the variant directly, without checking any selection or
    ''' connection.
    ''' </summary>
    Public Sub playSound(oSoundVariant As enSoundVariant, uVolume As UInt16)
        setVolumePlaySound(uVolume)
        playSound(oSoundVariant)
    End Sub

    ''' <summary>
    ''' Enum values with no Case play nothing and raise no error.
    ''' </summary>
    Public Sub playSound(oSoundVariant As enSoundVariant)
        ' Playback and beep errors are ignored so sound output can never interrupt communication
        ' code.
        Try
            Select Case oSoundVariant
                Case enSoundVariant.Success1
                    ' Background mode returns at once while the resource keeps playing. A later
                    ' background Play call replaces a sound that is still playing.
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
                    ' Console.Beep blocks the caller until the tone ends, unlike the resource
                    ' sounds above.
                    Console.Beep()
                Case enSoundVariant.Console_Beep2
                    ' Plays 2000 Hz for 100 ms, synchronously.
                    Console.Beep(2000, 100)
                Case enSoundVariant.SystemSound_Asterics
                    My.Computer.Audio.PlaySystemSound(SystemSounds.Asterisk)
                Case enSoundVariant.SystemSound_Beep
                    My.Computer.Audio.PlaySystemSound(SystemSounds.Beep)
                Case enSoundVariant.SystemSound_Exclamation
                    My.Computer.Audio.PlaySystemSound(SystemSounds.Exclamation)
                Case enSoundVariant.SystemSound_Hand
                    My.Computer.Audio.PlaySystemSound(SystemSounds.Hand)
                Case enSoundVariant.SystemSound_Question
                    My.Computer.Audio.PlaySystemSound(SystemSounds.Question)
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns at once. Connection errors surface only on the worker thread, and the caller is not
    ''' told when connecting has finished.
    ''' </summary>
    Public Sub connectBackground(bStartConnectionCheckThread As Boolean)
        ' The lambda captures the flag, so the worker uses the value passed at call time.
        Dim oThread As New Thread(Sub()
                                      Me.connect(bStartConnectionCheckThread)
                                  End Sub)
        ' A background thread does not keep the process alive, so an unfinished connect attempt is
        ' abandoned on exit.
        oThread.IsBackground = True
        oThread.Start()
    End Sub

    ''' <summary>
    ''' Connects the boxes of the connected-box list, then starts the connection-check thread when
    ''' asked to.
    ''' </summary>
    Private Sub connect(bStartConnectionCheckThread As Boolean)
        ' Uses the default list, ConnectedControlboxInfoList, so it connects whatever the last
        ' initialization stored. The error code it returns is ignored.
        connectControlboxAllConnectedControlboxList()
        If bStartConnectionCheckThread Then
            ' The connection-check thread starts only after every box has been tried, so it never
            ' checks a list that is still being connected.
            CommunicationHelper.CommHigh.ConnectionCheckThread.startCBCheckThread()
        End If
    End Sub

    ''' <summary>
    ''' initializes the control box (changes status from "detected" to "initialized")
    ''' </summary>
    ''' <param name="bFastMode">flag which lets to inquire only the cylinder info counters</param>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function initControlbox(bFastMode As Boolean, oLimitedDetectedDeviceEnumClass As EDeviceClasses, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        ' Stays True unless the detected device is one of the non-control-box results listed
        ' below. Any EDevice value not named in the Select keeps it True.
        Dim bResultCBConnected As Boolean = True
        Dim bResultCBAlive As Boolean

        ' Keeps a defined value in case none of the branches below assigns one.
        Dim oConnectedDevice As EDevice = EDevice.NO_Controlbox_FOUND ' default
        ' Cleared first so the caller gets only a collision reported by this detection, not a
        ' leftover one.
        bBusCollisionDetected = False

        ' With no limiting class, the port type chooses which device classes detection may report;
        ' otherwise the caller's class is used as given.
        If oLimitedDetectedDeviceEnumClass = EDeviceClasses.None Then
            ' The converter port also allows debuggers to be reported, which the generic fallback
            ' branch does not.
            If PortType = EPortType.USB2LOGICdriveConverter Then
                'For including LogicDrive and LogicTest, old Code ok
                oConnectedDevice = CBCommunicationObject.GetConnectedDevice(EDeviceClasses.Controlbox_and_Dongle_and_Debugger, bFastMode, bBusCollisionDetected)
            ElseIf PortType = EPortType.Bootloader Then
                ' A bootloader port searches only for the bootloader class.
                oConnectedDevice = CBCommunicationObject.GetConnectedDevice(EDeviceClasses.Bootloader, bFastMode, bBusCollisionDetected)
            ElseIf PortType = EPortType.Cyl20Connector_at_LOGICboard OrElse PortType = EPortType.serial_at_Flasher_box OrElse PortType = EPortType.BaBy_LIN_on_CAN_SUB_D9 OrElse
                   PortType = EPortType.BaBy_LIN_on_LIN_SUB_D9 Then
                ' The five "connected" port types except the converter look only for trace boxes.
                oConnectedDevice = CBCommunicationObject.GetConnectedDevice(EDeviceClasses.LOGICtrace_trace_box, bFastMode, bBusCollisionDetected)
            Else
                'For including LogicDrive and LogicTest, old Code ok
                oConnectedDevice = CBCommunicationObject.GetConnectedDevice(EDeviceClasses.Controlbox_and_Dongle, bFastMode, bBusCollisionDetected)
            End If
        Else
            ' A caller-supplied class overrides any choice based on the port type.
            oConnectedDevice = CBCommunicationObject.GetConnectedDevice(oLimitedDetectedDeviceEnumClass, bFastMode, bBusCollisionDetected)
        End If


        ' Detecting a converter, bootloader, debugger, trace box, unknown device or nothing means
        ' no control box. The per-box alive queries below are then skipped and the method returns
        ' False.
        Select Case oConnectedDevice
            Case EDevice.LOGICdriveConverter '102
                bResultCBConnected = False
            Case EDevice.Bootloader '103
                bResultCBConnected = False
            Case EDevice.Debugger '104
                bResultCBConnected = False
            Case EDevice.LOGICtrace '105
                bResultCBConnected = False
            Case EDevice.UNKNOWN '1
                bResultCBConnected = False
            ' The last three Case labels have empty bodies, so those devices leave the connected
            ' flag True.
            Case EDevice.NO_Controlbox_FOUND '0
                bResultCBConnected = False
            ' Empty Case: the LOGICdrive application 1 result counts as a connected control box.
            Case EDevice.LOGICdriveStartAPP1 '101 -> additional info that the LOGICdrive Anwendung 1 is used
            Case EDevice.Cyl_DigIO '106 -> not used
            Case EDevice.LOGICtrace_MDF '107 -> additional info that the LOGICtrace MDF Firmware is used
                'nothing to do
        End Select


        ' Resets the helper's connected-box information before the new list is built from this
        ' detection.
        createNewConnectedControlboxInfo()

        ' The alive result starts from the connected flag and is AND-ed with each box's answer
        ' below.
        bResultCBAlive = bResultCBConnected

        ' Built as a new list and assigned only at the end, so the shared list is replaced in one
        ' step and never seen half-filled.
        Dim lstConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)

        ' The multicast container wraps every control box for the whole loop and is disposed when
        ' the loop ends.
        Using oMulticastCBContainer As New CB.MulticastCBContainer(CBCommunicationObject.ControlBoxes)

            For Each oControlBox In CBCommunicationObject.ControlBoxes

                Dim oConnectedControlboxInfo = New clsConnectedControlboxInfo(oControlBox, SessionData)

                ' When no control box was detected, IsControlboxAlive is not set at all and the
                ' boxes are only recorded.
                If bResultCBConnected Then
                    If bFastMode Then
                        ' Fast mode asks IsOnline and full mode asks IsAlive. And is not
                        ' short-circuited, so every box is still queried after an earlier failure.
                        bResultCBAlive = bResultCBAlive And oControlBox.IsOnline 'call is blocked until LOGICdriveconverter reconnects!
                    Else
                        bResultCBAlive = bResultCBAlive And oControlBox.IsAlive 'call is blocked until LOGICdriveconverter reconnects!
                    End If
                    ' Stores the running result, not just this box's answer. For example, with
                    ' three boxes where the second fails, the flags become True, False, False and
                    ' the method returns False.
                    oConnectedControlboxInfo.IsControlboxAlive = bResultCBAlive
                End If


                ' add element to ConnectedControlboxInfoList if not existing
                If Not lstConnectedControlboxInfo.Contains(oConnectedControlboxInfo) Then

                    ' Duplicates are detected with the info class's own equality, so equal entries
                    ' appear once.
                    lstConnectedControlboxInfo.Add(oConnectedControlboxInfo)

                End If

            Next


        End Using


        ' From here on, the default-list methods in this class work on the boxes found by this
        ' detection.
        ConnectedControlboxInfoList = lstConnectedControlboxInfo

        ' True only if a control box was detected and every box answered the alive or online
        ' query.
        Return bResultCBAlive

    End Function

    ''' <summary>
    ''' Sequence: disconnect all boxes while keeping the port open, publish a failed status, then
    ''' detect and initialize again.
    ''' </summary>
    Protected Sub reinitCB()

        ' False keeps the COM port open, so the re-initialization below does not have to reopen
        ' it.
        disconnectControlboxAllConnectedControlboxList(False)

        ' Reports FAIL_SAFE with an empty string, so status listeners see that the link is down
        ' during the re-initialization.
        CommunicationHelper.CommHigh.ConnectionCheckThread.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.FAIL_SAFE, ""))

        Dim BusCollisionDetected = False
        ' No class limit is passed, so the port type chooses the device classes. The collision
        ' flag and the Boolean result are ignored here.
        initControlboxOpenPort(False, EDeviceClasses.None, BusCollisionDetected)

    End Sub

    ''' <summary>
    ''' initializes the control boxes if the COMPort was opened successfully
    ''' </summary>
    ''' <param name="bFastMode">flag which lets to inquire only the cylinder info counters</param>
    ''' <remarks></remarks>
    Protected Function initControlboxOpenPort(bFastMode As Boolean, oDetectedDeviceEnumClass As EDeviceClasses, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        ' Holds the initialization result, which is returned only when the port is open.
        Dim bResultCBConnected As Boolean = True

        ' Tries to open a closed port once, passing False, before initializing.
        If IsCOMPortOpen = False Then
            openCOMPort(False)
        End If

        ' The port state is checked again, because opening it may have failed.
        If IsCOMPortOpen Then
            bResultCBConnected = initControlbox(bFastMode, oDetectedDeviceEnumClass, bBusCollisionDetected)
        Else
            ' A port that could not be opened gives False without detection, so the caller's
            ' collision flag is left unchanged.
            Return False
        End If

        Return bResultCBConnected
    End Function

    ''' <summary>
    ''' Delegates to CommunicationHelper, which owns the connected-box information that
    ''' initControlbox and disconnectControlbox reset.
    ''' </summary>
    Public Sub createNewConnectedControlboxInfo()
        CommunicationHelper.createNewConnectedControlboxInfo()
    End Sub

#Region "... connect, disconnect, checks ..."

    ''' <summary>
    ''' Reads the helper's list, not this handler's ConnectedControlboxInfoList property.
    ''' </summary>
    Public ReadOnly Property IsMultiDeviceSystemConnected As Boolean
        Get
            ' A single box or an empty list gives False; two or more boxes give True.
            Return CommunicationHelper.ConnectedControlboxInfoList.Count > 1
        End Get
    End Property

    ''' <summary>
    ''' connects control boxes from connected Controlbox List
    ''' </summary>
    ''' <param name="lstConnectedControlboxInfo"></param>
    ''' <returns></returns>
    Protected Function connectControlboxAllConnectedControlboxList(Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        ' Keeps the last non-OK code. Earlier failures are overwritten, and one failing box does
        ' not stop the rest from being tried.
        Dim oResult As enCommunicationErrors

        ' Nothing means the list stored by the last initialization.
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        ' An empty list returns OK without any connect attempt.
        oResult = enCommunicationErrors.OK

        ' MulticastCBContainer for sending commands in a multicast manner
        Using oMulticastCBContainer As New CB.MulticastCBContainer(
            (From x As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                                          Select x.Controlbox).ToList)

            ' Boxes are connected in list order inside the multicast container built from the same
            ' boxes.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oErrorCode = connectControlbox(oConnectedControlboxInfo)
                ' Only non-OK codes replace the result, so a later success cannot hide an earlier
                ' failure.
                If oErrorCode <> enCommunicationErrors.OK Then
                    oResult = oErrorCode
                End If

            Next

        End Using

        ' OK only if every box in the list connected without error.
        Return oResult

    End Function

    ''' <summary>
    ''' connects control box
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <returns></returns>
    Protected Function connectControlbox(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        ' Not read afterwards within this method.
        Dim uiData As UInt32
        Dim iResult As Integer


        ' An uninitialized box is not contacted and returns HARDWARE_NOT_INITIALIZED.
        If oConnectedControlboxInfo.IsControlboxInitialized Then
            uiData = 0
            ' IIf returns Object, hence CInt. A multi-device box gets one attempt (0 To 0); other
            ' boxes get six attempts (0 To 5).
            For i = 0 To CInt(IIf(oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport = True, 0, 5))

                ' The first Connect without an error ends the retries early.
                If oConnectedControlboxInfo.Controlbox.Connect().IsError = False Then
                    Exit For
                End If
                ' Waits 25 ms after each failed attempt, before the next one or the end of the
                ' loop.
                Thread.Sleep(25)
            Next

            ' Only initialization decides the result. An initialized box is marked alive and OK
            ' however its Connect attempts ended.
            iResult = 0
        Else
            iResult = -1
        End If

        'check if communication with cb works
        If iResult <> 0 Then
            ' The alive flag is updated on the shared info object, so later alive checks and
            ' status displays see the result.
            oConnectedControlboxInfo.IsControlboxAlive = False
            ' Reached only for boxes that were never initialized.
            Return enCommunicationErrors.HARDWARE_NOT_INITIALIZED
        Else
            oConnectedControlboxInfo.IsControlboxAlive = True
            Return enCommunicationErrors.OK
        End If
    End Function

    ''' <summary>
    ''' disconnects control boxes from connected DUT List
    ''' </summary>
    ''' <param name="bCloseCOMPort"></param>
    ''' <returns></returns>
    Protected Function disconnectControlboxAllConnectedControlboxList(
            bCloseCOMPort As Boolean,
            Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        ' Stays False in this method, so disconnectControlbox is never asked to close the port.
        ' Closing happens only once, after the loop.
        Dim bReinitRequired = False
        Dim oResult As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        oResult = enCommunicationErrors.OK

        ' MulticastCBContainer for sending commands in a multicast manner
        Using oMulticastCBContainer As New CB.MulticastCBContainer(
            (From x As clsConnectedControlboxInfo In lstConnectedControlboxInfo
             Select x.Controlbox).ToList)

            ' Index-based loop so each box's position can be compared with the last index.
            For iDUTControlBoxIndex = 0 To lstConnectedControlboxInfo.Count - 1

                ' Every box is disconnected in order. A failing box does not stop the rest.
                Dim oErrorCode = disconnectControlbox(lstConnectedControlboxInfo(iDUTControlBoxIndex), (bReinitRequired = True) And (iDUTControlBoxIndex = lstConnectedControlboxInfo.Count - 1))

                If oErrorCode <> enCommunicationErrors.OK Then
                    oResult = oErrorCode
                End If
            Next

            'End using closes disconnects!
        End Using


        ' The port is closed only after the multicast container has been disposed.
        If bCloseCOMPort = True Then
            closeCOMPort()
        End If

        ' Returns the last non-OK code, or OK if every box disconnected or the list was empty.
        Return oResult

    End Function

    ''' <summary>
    ''' disconnects control box
    ''' </summary>
    ''' <returns></returns>
    Protected Function disconnectControlbox(oConnectedControlboxInfo As clsConnectedControlboxInfo, bCloseCOMPort As Boolean) As enCommunicationErrors
        ' A default SCommunicationError is replaced by the Disconnect result or by a
        ' not-initialized error below.
        Dim oCommunicationError As SCommunicationError

        oCommunicationError = New SCommunicationError

        ' An uninitialized box is not contacted but is still reported as Disconnect_failed.
        If oConnectedControlboxInfo.IsControlboxInitialized Then
            ' Exactly one attempt; the sleep after a failure only delays the return.
            For i = 0 To 0
                oCommunicationError = oConnectedControlboxInfo.Controlbox.Disconnect()

                If oCommunicationError.IsError = False Then
                    Exit For
                End If
                ' Waits 25 ms after a failed disconnect.
                Thread.Sleep(25)
            Next
        Else
            ' Makes IsError True for the final mapping, so an uninitialized box gives
            ' Disconnect_failed.
            oCommunicationError = New SCommunicationError(ECommunicationError.HardwareNotInitialized)
        End If

        'clean up commHigh
        createNewConnectedControlboxInfo()

        ' Closes the port after each disconnect only when the caller asks for it.
        If bCloseCOMPort = True Then
            closeCOMPort()
        End If

        ' Every error kind, including the not-initialized case, is reduced to Disconnect_failed.
        If oCommunicationError.IsError = True Then
            Return enCommunicationErrors.Disconnect_failed
        Else
            Return enCommunicationErrors.OK
        End If

    End Function

    ''' <summary>
    ''' checks if all control boxes from connected DUT List are alive
    ''' </summary>
    ''' <param name="bFastMode"></param>
    Protected Function checkCBIsAliveAllConnectedControlboxList(Optional bFastMode As Boolean = False, Optional oLimitCBClassesCheck As EDeviceClasses = EDeviceClasses.None, Optional bBreakOnFirstLostDevice As Boolean = False, Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        ' True unless any box checked fails; an empty list gives True.
        Dim bResult As Boolean

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        bResult = True

        ' Both output lists are always replaced by new ones, whatever the caller passed in.
        lstNotAliveControlboxInfo = New List(Of clsConnectedControlboxInfo)()
        lstAliveControlboxInfo = New List(Of clsConnectedControlboxInfo)()

        ' Boxes are checked in list order. The running result does not stop later checks unless
        ' breaking early is requested.
        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

            'First alive test may destroy whole system, we like to avoid unneccessary hardware resets
            If Not checkCBIsAlive(oConnectedControlboxInfo, bFastMode, oLimitCBClassesCheck) Then
                bResult = False
                lstNotAliveControlboxInfo.Add(oConnectedControlboxInfo)
                ' With early break, the boxes after the lost one are in neither output list.
                If bBreakOnFirstLostDevice Then Return bResult
            Else
                lstAliveControlboxInfo.Add(oConnectedControlboxInfo)
            End If

        Next

        Return bResult

    End Function

    ''' <summary>
    ''' checks if the control box is alive
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="bFastMode"></param>
    Protected Function checkCBIsAlive(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bFastMode As Boolean = False, Optional oLimitCBClassesCheck As EDeviceClasses = EDeviceClasses.None) As Boolean
        ' An initialized box is only queried; fast mode uses IsOnline and full mode uses IsAlive.
        If oConnectedControlboxInfo.IsControlboxInitialized Then
            If bFastMode Then
                oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsOnline
            Else
                oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsAlive
            End If
        Else
            ' An uninitialized box starts a full detection, opening the port first if needed. This
            ' rebuilds ConnectedControlboxInfoList.
            If IsCOMPortOpen = False Then
                initControlboxOpenPort(bFastMode, oLimitCBClassesCheck)
            Else
                initControlbox(bFastMode, oLimitCBClassesCheck)
            End If

            ' The same info object passed in is checked again after detection. If it is still not
            ' initialized, the box counts as not alive.
            If oConnectedControlboxInfo.IsControlboxInitialized Then
                If bFastMode Then
                    oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsOnline
                Else
                    oConnectedControlboxInfo.IsControlboxAlive = oConnectedControlboxInfo.Controlbox.IsAlive
                End If
            Else
                ' Sets the flag explicitly so an earlier True cannot remain on an uninitialized
                ' box.
                oConnectedControlboxInfo.IsControlboxAlive = False
            End If
        End If

        ' The return value and the stored flag always agree, because the flag is written on every
        ' path above.
        Return oConnectedControlboxInfo.IsControlboxAlive

    End Function

#End Region

#Region "... send Burst ..."

    ''' <summary>
    ''' Locks on this instance. The nested sendBurst calls lock again, which the same thread may do.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Sub sendBurstAllConnectedControlboxList(Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing)

        ' Nothing means the list from the last initialization.
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        ' Sends one burst per box, in list order, with no result checked.
        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

            sendBurst(oConnectedControlboxInfo)

        Next

    End Sub

    ''' <summary>
    ''' The lock keeps a burst from overlapping other synchronized calls on this handler, such as
    ''' initControlbox.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Sub sendBurst(oConnectedControlboxInfo As clsConnectedControlboxInfo)
        ' Any exception from SendBurst goes straight to the caller, and the list loop stops at
        ' that box.
        oConnectedControlboxInfo.Controlbox.SendBurst()
    End Sub

#End Region

#Region "... check FW Revisions ..."

    ''' <summary>
    ''' Checks a firmware revision string given by the caller against the session's firmware list,
    ''' with no box involved.
    ''' </summary>
    Public Function isFirmwareRevisionAvailableInFWList(strFWRev_MajorDotMinor As String) As enCommunicationErrors
        Dim oResult As enCommunicationErrors


        oResult = enCommunicationErrors.OK

        ' Only a False answer changes the result; OK is returned otherwise.
        If SessionData.isFirmwareAvailable(strFWRev_MajorDotMinor, True) = False Then
            oResult = enCommunicationErrors.FIRMWARE_NOT_AVAILABLE
        End If

        Return oResult
    End Function

    ''' <summary>
    ''' Checks each connected box's firmware, or its dongle's firmware when bDongle is True, against
    ''' the firmware list.
    ''' </summary>
    Public Function isCBFirmwareRevisionAvailableInFWList(bDongle As Boolean) As enCommunicationErrors
        Dim oResult As enCommunicationErrors
        Dim oDeviceType As EDevice
        Dim strUsedFirmwareVersion As String


        oResult = enCommunicationErrors.OK

        ' An empty connected-box list returns OK.
        For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
            strUsedFirmwareVersion = oConnectedControlboxInfo.getComparableFormattedFWRevision(bDongle)
            oDeviceType = oConnectedControlboxInfo.getConnectedDeviceType(bDongle)
            ' An empty revision string fails the check. Or is not short-circuited, so the session
            ' lookup still runs for an empty string.
            If strUsedFirmwareVersion = "" Or SessionData.isFirmwareAvailable(oDeviceType, strUsedFirmwareVersion, True) = False Then
                oResult = enCommunicationErrors.FIRMWARE_NOT_AVAILABLE
                ' Stops at the first box that fails; later boxes are not checked.
                Exit For
            End If
        Next


        Return oResult

    End Function

    ''' <summary>
    ''' Returns CB_NOT_AVAILABLE_IN_CBLIST for the first box whose device type is not in the
    ''' session's box list, and OK for an empty list.
    ''' </summary>
    Public Function isConnectedControlboxAvailableInCBList(bDongle As Boolean, Optional ByRef intControlboxID As Integer = -1) As enCommunicationErrors
        Dim oResult As enCommunicationErrors

        Dim oDeviceType = EDevice.NO_Controlbox_FOUND
        oResult = enCommunicationErrors.OK

        ' Each box's type is checked in list order until one fails.
        For Each oConnectedControlboxInfo In ConnectedControlboxInfoList

            ' bDongle chooses between the control box's own device type and that of its connected
            ' dongle.
            If Not bDongle Then
                oDeviceType = oConnectedControlboxInfo.Controlbox.DeviceType
            Else
                oDeviceType = oConnectedControlboxInfo.ConnectedDongle.DeviceType
            End If

            ' intControlboxID is passed by reference to each check, so after the loop it holds
            ' whatever the last check left there.
            If Not SessionData.isControlboxTypeAvailableInCBList(oDeviceType, intControlboxID) Then
                oResult = enCommunicationErrors.CB_NOT_AVAILABLE_IN_CBLIST
                Exit For
            End If
        Next


        Return oResult
    End Function

#End Region

    ''' <summary>
    ''' Returns the read version per box and, through dictConfigVersion, the full version per box;
    ''' both dictionaries are keyed by the same info objects.
    ''' </summary>
    Protected Function readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
        Dim strFullVersion As String = ""
        Dim strCBVersion As String

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        ' Dictionary.Add throws on a duplicate key, so the list must not contain two equal info
        ' objects.
        Dim dictReadVersion As New Dictionary(Of clsConnectedControlboxInfo, String)()
        ' Always replaced, so whatever the caller passed in is discarded.
        dictConfigVersion = New Dictionary(Of clsConnectedControlboxInfo, String)()

        ' MulticastCBContainer for sending commands in a multicast manner
        Using oMulticastCBContainer As New CB.MulticastCBContainer(
            (From x As clsConnectedControlboxInfo In lstConnectedControlboxInfo
             Select x.Controlbox).ToList)

            ' Version reads run in list order inside a multicast container built from the same
            ' boxes.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                ' Reset to empty before each call; whatever it holds afterwards is stored as that
                ' box's full version.
                strFullVersion = ""
                strCBVersion = readAndGetConnectedControlboxVersionInfo(oConnectedControlboxInfo, strFullVersion)
                ' Stores the returned short version and the full version under the same key, so
                ' the two dictionaries always have the same keys.
                dictReadVersion.Add(oConnectedControlboxInfo, strCBVersion)
                dictConfigVersion.Add(oConnectedControlboxInfo, strFullVersion)

            Next

        End Using

        Return dictReadVersion
    End Function

End Class

#End Region

End Namespace
