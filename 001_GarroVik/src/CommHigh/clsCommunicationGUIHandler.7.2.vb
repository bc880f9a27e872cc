Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports System.IO
Imports Garrovik.Communication
Imports Garrovik.ObjectData
Imports Garrovik.SRG
Imports System.ComponentModel

Namespace CommHigh
Partial Public Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler

#Region "UI-Thread functions"

    ' NOTE: If 2 Threads try to access the Control Box, all WinAPI COM-Functions are possible invoking DeadLocks!
    ' => ALWAYS Lock the access to the ControlBox by a Mutex used by all Thread that are trying to access the Control Box.

#Region "Global Parameter"

    ''' <summary>
    ''' Get the GlobalParameterfile-Image-Size of the first connected device.
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    '''  for alive-check be used?</param>
    ''' <param name="bReadEpromSizeFromCB">If True, the Eprom-Size will be read from the CB</param>
    ''' <returns>Global Parameter-Image-Size (WITHOUT switch-time-area, padding and crc) [Bytes]</returns>
    Public Function getGlobalParameterImageSizeFirstConnectedDevice(oCCThreadHandling As enCCThreadHandling, bReadEpromSizeFromCB As Boolean) As Integer

        ' Every wrapper follows the same order: pause the alive-check, take the lock, make one
        ' inner call, release the lock, then resume. The pause is requested before padlock is
        ' taken, so it is never requested while holding the lock. The resume always requests
        ' enConnectionState.Check4Alive, whatever state the thread was in before. The inner call
        ' passes only bReadEpromSizeFromCB, so it binds to the overload without the
        ' thread-handling argument. Adding oCCThreadHandling to it would make it call this wrapper
        ' again, recursively.
        Dim iImageSize As Integer = 0
        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Get the Global-Parameter-File-Size.
            ' NOTE Following a call to GetGlobalParameterImageSizeFirstConnectedDevice
            ' you can get the GlobalParameter-File-Image after the Task-Complete-Event.
            iImageSize = getGlobalParameterImageSizeFirstConnectedDevice(bReadEpromSizeFromCB)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iImageSize

    End Function

    ''' <summary>
    ''' Get the GlobalParameterfile-Image-Size of all connected devices.
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    '''  for alive-check be used?</param>
    ''' <param name="bReadEpromSizeFromCB">If True, the Eprom-Size will be read from the CB</param>
    ''' <returns>Connected Device (ConnectedControlboxInfo) and the Global Parameter-Image-Size (WITHOUT switch-time-area, padding and crc) [Bytes]</returns>
    Public Function getGlobalParameterImageSize(oCCThreadHandling As enCCThreadHandling, bReadEpromSizeFromCB As Boolean) As Dictionary(Of clsConnectedControlboxInfo, Integer)

        ' The empty dictionary created here is discarded. The caller receives whatever instance
        ' the inner call returns, not this one.
        Dim dictGlobalParameterImageSize As New Dictionary(Of clsConnectedControlboxInfo, Integer)
        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Get the Global-Parameter-File-Size.
            ' NOTE Following a call to GetGlobalParameterImageSizeFirstConnectedDevice
            ' you can get the GlobalParameter-File-Image after the Task-Complete-Event.
            dictGlobalParameterImageSize = getGlobalParameterImageSize(bReadEpromSizeFromCB)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictGlobalParameterImageSize

    End Function

    ''' <summary>
    ''' Get the GlobalParameterfile-Image-Size of all connected devices.
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    '''  for alive-check be used?</param>
    ''' <param name="bReadEpromSizeFromCB">If True, the Eprom-Size will be read from the CB</param>
    ''' <param name="lstConnectedControlboxInfo">>List of devices that should be parametrized</param>
    ''' <returns>Connected Device (ConnectedControlboxInfo) and the Global Parameter-Image-Size (WITHOUT switch-time-area, padding and crc) [Bytes]</returns>
    Public Function getGlobalParameterImageSize(oCCThreadHandling As enCCThreadHandling, bReadEpromSizeFromCB As Boolean, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, Integer)

        ' The empty dictionary created here is discarded in favour of the one returned by the
        ' inner call. lstConnectedControlboxInfo is passed through unchanged, so which devices are
        ' queried depends only on that list and the inner call.
        Dim dictGlobalParameterImageSize As New Dictionary(Of clsConnectedControlboxInfo, Integer)
        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Get the Global-Parameter-File-Size.
            ' NOTE Following a call to GetGlobalParameterImageSizeFirstConnectedDevice
            ' you can get the GlobalParameter-File-Image after the Task-Complete-Event.
            dictGlobalParameterImageSize = getGlobalParameterImageSize(bReadEpromSizeFromCB, lstConnectedControlboxInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictGlobalParameterImageSize

    End Function

    ''' <summary>
    ''' First a "Get Length -Command" is send to retrieve the actual length of the image stored in the device 
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    ''' for alive-check be used?</param>
    ''' <returns>Length of the Global Param Image in the first connected Device [Bytes]</returns>
    Public Function readGlobalParameterSizeImageFirstConnectedDevice(oCCThreadHandling As enCCThreadHandling) As Integer
        ' The parameterless inner call binds to the overload without the thread-handling argument.
        ' This wrapper adds only the pause, lock and resume around it. Unlike
        ' getGlobalParameterImageSizeFirstConnectedDevice, this overload takes no
        ' bReadEpromSizeFromCB flag.
        Dim iImageSize As Integer = 0

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Get the Global-Parameter-File-Size.
            ' NOTE Following a call to readGlobalParameterSizeImageFirstConnectedDevice
            ' you can get the length of the actual GlobalParameter-File-Image Length size of a Control Box
            iImageSize = readGlobalParameterSizeImageFirstConnectedDevice()

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iImageSize

    End Function

    ''' <summary>
    ''' Read the Global-Parameter image from all connected devices.
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    ''' for alive-check be used?</param>
    ''' <returns>Length of the Global Param Image in all Devices [Bytes]</returns>
    Public Function readGlobalParameterImageSize(oCCThreadHandling As enCCThreadHandling) As Dictionary(Of clsConnectedControlboxInfo, Integer)

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Declared without a value because its only assignment happens under the lock. Here the
        ' pause is requested before the declaration, which has no effect on the order of device
        ' access.
        Dim dictGlobalParameterImageSize As Dictionary(Of clsConnectedControlboxInfo, Integer)

        ' Go for each connected device ("isAlive" will return all connected devices
        ' in Dongle mode, and the connected device in Binary.Dongle mode!)
        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Inner overload with no arguments; passing oCCThreadHandling here would call this
            ' wrapper recursively.
            dictGlobalParameterImageSize = readGlobalParameterImageSize()

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictGlobalParameterImageSize

    End Function

    ''' <summary>
    ''' Read the Global-Parameter image from all connected devices.
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    ''' for alive-check be used?</param>
    ''' <param name="lstConnectedControlboxInfo">>List of devices that should be parametrized</param>
    ''' <returns>Length of the Global Param Image in all Devices [Bytes]</returns>
    Public Function readGlobalParameterImageSize(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, Integer)

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Declared without a value because its only assignment happens under the lock, after the
        ' pause has been requested.
        Dim dictGlobalParameterImageSize As Dictionary(Of clsConnectedControlboxInfo, Integer)

        ' Go for each connected device ("isAlive" will return all connected devices
        ' in Dongle mode, and the connected device in Binary.Dongle mode!)
        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' The device list passes through unchanged. The returned dictionary is the inner
            ' call's own instance.
            dictGlobalParameterImageSize = readGlobalParameterImageSize(lstConnectedControlboxInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictGlobalParameterImageSize

    End Function

#End Region

#Region "Dongle-Handling"

    ''' <summary>
    ''' Check if the currently connected Dongle is supported by the current parameter-file-version.
    ''' If the Dongle is not supported, all Dongle-Functions will return an error. This function 
    ''' is used to give a pre-error-evaluation.
    ''' NOTE ConnectedDongle Info MUST be read before calling this function.
    ''' </summary>
    ''' <returns>True, if the Dongle is supported</returns>
    Public Function checkIsDongleDataValid() As Boolean
        ' No pause and no lock are taken here; IsValid is read from the ConnectedDongle already
        ' held on the first connected control box. If FirstConnectedControlboxInfo or its
        ' ConnectedDongle is Nothing, this member access throws NullReferenceException. The dongle
        ' info therefore has to be read before calling.
        Return FirstConnectedControlboxInfo.ConnectedDongle.IsValid
    End Function

#End Region

#Region "Mid/Heavy-Level Dongle-Function"

    ''' <summary>
    ''' Check the dongle mode or Binary#Dongle mode of all connected Control Boxes 
    ''' and set the Dongle-Mode together with the Dongle-ID's on the base unit ConnectionManager.
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    ''' for alive-check be used?</param>
    ''' <param name="bFastMode">>If True, the Check uses shorter timeouts to verify the
    ''' Dongle presence.</param>
    ''' <returns>True, if one or more Control Boxes are in Dongle-Mode</returns>
    Public Function checkIsDongleConnected(oCCThreadHandling As enCCThreadHandling, bFastMode As Boolean) As Boolean

        ' The returned flag is always overwritten by the inner call, so False reaches the caller
        ' only when the inner call itself returns False.
        Dim bIsConnectedControlboxesInDongleMode As Boolean = False

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' bFastMode passes through unchanged. The inner overload takes no thread-handling
            ' argument, so it does not pause or resume the alive-check a second time.
            bIsConnectedControlboxesInDongleMode = checkIsDongleConnected(bFastMode)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bIsConnectedControlboxesInDongleMode

    End Function

    ''' <summary>
    ''' Check the dongle mode or Binary#Dongle mode of all connected Control Boxes 
    ''' and set the Dongle-Mode together with the Dongle-ID's on the base unit ConnectionManager.
    ''' </summary>
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread 
    ''' for alive-check be used?</param>
    ''' <param name="bFastMode">>If True, the Check uses shorter timeouts to verify the 
    ''' Dongle presence.</param>
    ''' <returns>True, if one or more Control Boxes are in Dongle-Mode</returns>
    Public Function checkIsDongleConnected(oCCThreadHandling As enCCThreadHandling,
                                           oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                           bFastMode As Boolean) As Boolean

        Dim bIsConnectedControlboxesInDongleMode As Boolean = False

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Per-device variant. oConnectedControlboxInfo selects the control box to check, and
            ' bFastMode passes through unchanged.
            bIsConnectedControlboxesInDongleMode = checkIsDongleConnected(oConnectedControlboxInfo, bFastMode)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bIsConnectedControlboxesInDongleMode

    End Function

    ''' <summary>
    ''' Format the dongle (delete all data bytes)
    ''' </summary>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function formatDongle(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' The whole format runs under the lock, so no other thread can reach the control box
            ' until the inner call returns.
            enErrorCode = formatDongle()

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Per-device variant of formatDongle. oConnectedControlboxInfo selects the control box; the
    ''' pause, lock and resume follow the same order as in the overload without it.
    ''' </summary>
    Public Function formatDongle(oCCThreadHandling As enCCThreadHandling,
                                 oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = formatDongle(oConnectedControlboxInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

#Region "Parametrize Dongle"

    ''' <summary>
    ''' Commit dongle parameter to the dongle (All data written will be valid immediately!)
    ''' NOTE: Always verify dongle data, we use the DongleData for the Image-Component presence validation
    ''' to avoid missing DLL comments or wrong file versions.
    ''' </summary>
    ''' <param name="bCommit">Do a commit (i.e. writes into EEPROM). If false, writes into RAM.</param>
    ''' <param name="bVerifyDongleData">Should the DongleData be verified by the Control Box CRC?</param>
    ''' <param name="bVerifyEpromImage">Should the Eprom-Image be verified by the Control Box CRC?</param>
    ''' <param name="bUseImageFile">If true, the values from the mask will be used (Recommended!). If False, the target-all values will be used (expert mode!)</param>
    ''' <param name="iVerifyImageSize">Verified image size [Bytes]</param>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Shadows Function parametrizeDongle(oCCThreadHandling As enCCThreadHandling,
                                              bCommit As Boolean, bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean,
                                              bUseImageFile As Boolean,
                                              Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' MyBase is needed here because this method is declared Shadows, which hides the base
            ' overloads of the same name from an unqualified call. The lock is held for the whole
            ' write and any verification, so the alive-check cannot reach the box in between.
            enErrorCode = MyBase.parametrizeDongle(bCommit, bVerifyDongleData, bVerifyEpromImage, bUseImageFile, iVerifyImageSize)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Write parameter from the parameter file into the device (RAM or EEPROM)
    ''' NOTE The SW will automatically detect, if the Dongle data written to the device are correct
    ''' and will not resend them if not changed. This helps to extend the write-cycles of the EEPROM.
    ''' NOTE: Always verify dongle data, we use the DongleData for the Image-Component presence validation
    ''' to avoid missing DLL comments or wrong file versions.
    ''' </summary>
    ''' <param name="bCommit">Do a commit (i.e. writes into EEPROM). If false, writes into RAM.</param>
    ''' <param name="bVerifyDongleData">Should the DongleData be verified by the Control Box CRC?</param>
    ''' <param name="bVerifyEpromImage">Should the Eprom-Image be verified by the Control Box CRC?</param>
    ''' <param name="bUseImageFile">If true, the values from the mask will be used (Recommended!). If False, the target-all values will be used (expert mode!)</param>
    ''' <param name="iVerifyImageSize">Verified image size [Bytes]</param>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function parametrizeDongle(oCCThreadHandling As enCCThreadHandling,
                                      oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                       bCommit As Boolean, bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean,
                                       bUseImageFile As Boolean,
                                       Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors


        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Per-device write. oConnectedControlboxInfo selects the target box, and the other
            ' arguments pass through unchanged, including -1 when the caller omits
            ' iVerifyImageSize.
            enErrorCode = parametrizeDongle(oConnectedControlboxInfo, bCommit, bVerifyDongleData, bVerifyEpromImage, bUseImageFile, iVerifyImageSize)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Write parameter from the parameter file into the device (RAM or EEPROM)
    ''' Included an verionCheck. If the data version check fails some parameters cannot be written
    ''' </summary>
    ''' <param name="bVerify">Verify the image</param>
    ''' <param name="bVersioncheck">Verify the image</param>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function parametrizeDongleVersionCheck(oCCThreadHandling As enCCThreadHandling,
                                                  bVerify As Boolean,
                                                  bVersioncheck As Boolean,
                                                  bUseImageFileInfo As Boolean,
                                                  bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' With bVersioncheck False no version check runs, and enErrorCode keeps its initial
            ' zero value until the check below.
            If bVersioncheck = True Then
                'Check the version of the Config Data and the transmitted SetupImage need to be compatible
                enErrorCode = checkImageVersion(True, bUseImageFileInfo, bDownwardCompatibilityOnly)
            End If

            ' When bVersioncheck is False, enErrorCode still holds the value set by "= Nothing",
            ' which is the enum's zero member. The write then runs only if NO_ERROR is that zero
            ' member. Renumbering enCommunicationErrors therefore changes whether skipping the
            ' version check still writes.
            If enErrorCode = enCommunicationErrors.NO_ERROR Then
                'parameter the tool system only if everything is compatible
                enErrorCode = MyBase.parametrizeDongle(True, bVerify, bVerify, bUseImageFileInfo, -1)
            End If
        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode
    End Function


    ''' <summary>
    ''' Write parameter from the parameter file into the device (RAM or EEPROM)
    ''' Included an verionCheck. If the data version check fails some parameters cannot be written
    ''' </summary>
    ''' <param name="bVerify">Verify the image</param>
    ''' <param name="bVersioncheck">Verify the image</param>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function parametrizeDongleVersionCheck(oCCThreadHandling As enCCThreadHandling,
                                                  oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                  bVerify As Boolean,
                                                  bVersioncheck As Boolean,
                                                  bUseImageFileInfo As Boolean,
                                                  bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Same gate as the first-device variant. The version check is made against the given
            ' control box only when bVersioncheck is True; otherwise enErrorCode keeps its initial
            ' zero value.
            If bVersioncheck = True Then
                'Check the version of the Config Data and the transmitted SetupImage need to be compatible
                enErrorCode = checkImageVersion(oConnectedControlboxInfo, True, bUseImageFileInfo, bDownwardCompatibilityOnly)
            End If

            ' The rules match the first-device variant. The write runs only while enErrorCode
            ' equals NO_ERROR, always commits to EEPROM, uses bVerify for both checks, and passes
            ' -1 as the verify image size. With bVersioncheck False, the outcome again depends on
            ' NO_ERROR being the enum's zero member.
            If enErrorCode = enCommunicationErrors.NO_ERROR Then
                'parameter the tool system only if everything is compatible
                enErrorCode = parametrizeDongle(oConnectedControlboxInfo, True, bVerify, bVerify, bUseImageFileInfo, -1)
            End If
        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode
    End Function

#End Region

    ''' <summary>
    ''' Upload the current dongle to a file (without changing the partial accessory-image!)
    ''' Any modifications done in the mask will not be taken into account.
    ''' </summary>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function uploadDongle(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' The upload runs under the lock, so the alive-check cannot reach the box while the
            ' dongle is being read out.
            enErrorCode = uploadDongle()

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Per-device variant of uploadDongle. oConnectedControlboxInfo selects the control box; pause,
    ''' lock and resume are unchanged.
    ''' </summary>
    Public Function uploadDongle(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = uploadDongle(oConnectedControlboxInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Returns the value named strCCSetupVersion and writes strConfigVersion through ByRef. The
    ''' inner call fills both while the lock is held. The empty string returned by default is always
    ''' overwritten by the inner call's result.
    ''' </summary>
    Public Function readAndGetConnectedDongleVersionInfo(oCCThreadHandling As enCCThreadHandling, ByRef strConfigVersion As String) As String

        Dim strCCSetupVersion As String = ""

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            strCCSetupVersion = readAndGetConnectedDongleVersionInfo(strConfigVersion)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return strCCSetupVersion

    End Function

    ''' <summary>
    ''' Per-device variant. oConnectedControlboxInfo selects the control box; both version values
    ''' are set by the inner call while the lock is held.
    ''' </summary>
    Public Function readAndGetConnectedDongleVersionInfo(oCCThreadHandling As enCCThreadHandling,
                                                         oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                         ByRef strConfigVersion As String) As String

        Dim strCCSetupVersion As String = ""

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            strCCSetupVersion = readAndGetConnectedDongleVersionInfo(oConnectedControlboxInfo, strConfigVersion)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return strCCSetupVersion

    End Function

#End Region

#Region "Verify Dongle Data"

    ''' <summary>
    ''' Read the dongle data image from the device and the idcode into the local dongle data object.
    ''' All TYPEC-modifications will be lost, any modification done in the masks are not taken into account!
    ''' NOTE This function can be used to verify/check a dongle data image connected, independently
    ''' of the accessory type.
    ''' </summary>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function readDongleDataImage(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = readDongleDataImage()

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Per-device variant of readDongleDataImage. oConnectedControlboxInfo selects the control box;
    ''' the pause, lock and resume follow the same order.
    ''' </summary>
    Public Function readDongleDataImage(oCCThreadHandling As enCCThreadHandling,
                                        oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = readDongleDataImage(oConnectedControlboxInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Read the dongle data image from the device and the idcode into the local dongle data object.
    ''' All TYPEC-modifications will be lost, any modification done in the masks are not taken into account!
    ''' NOTE This function can be used to verify/check a dongle data image connected, independently
    ''' of the accessory type.
    ''' </summary>
    ''' <param name="oParsedDongleData">Return: Parsed Dongle Data Object image</param>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function readDongleDataImage(oCCThreadHandling As enCCThreadHandling,
                                        ByRef oParsedDongleData As SDongleData) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' oParsedDongleData is ByRef, so the inner call can hand back the parsed object. The
            ' caller's variable changes only if the inner call assigns it.
            enErrorCode = readDongleDataImage(oParsedDongleData)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Read the dongle data image from the device and the idcode into the local dongle data object.
    ''' All TYPEC-modifications will be lost, any modification done in the masks are not taken into account!
    ''' NOTE This function can be used to verify/check a dongle data image connected, independently
    ''' of the accessory type.
    ''' </summary>
    ''' <param name="oParsedDongleData">Return: Parsed Dongle Data Object image</param>
    ''' <returns>Error code (NO_ERROR if no error)</returns>
    Public Function readDongleDataImage(oCCThreadHandling As enCCThreadHandling,
                                        oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                        ByRef oParsedDongleData As SDongleData) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' Per-device variant with ByRef output. The caller's oParsedDongleData changes only if
            ' the inner call assigns it.
            enErrorCode = readDongleDataImage(oConnectedControlboxInfo, oParsedDongleData)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Compare the dongle parameter file in the mask with the dongle data read from the device.
    ''' </summary>
    ''' <param name="bUseImageFileInfo">If true, the values from the mask will be used (Recommended!). If False, the target-all values will be used (expert mode!)</param>
    ''' <param name="bCommit">If True, write changed dongle parameters to EEPROM (Default= false)</param>
    ''' <param name="iVerifyImageSize">Verified image size [Bytes]</param>
    ''' <returns>Error Code (No error means, the dongle parameter file and the dongle data are identical)</returns>
    Public Shadows Function verifyDongleParameterFileAndDongleData(oCCThreadHandling As enCCThreadHandling, ByVal bUseImageFileInfo As Boolean,
                                                           Optional bCommit As Boolean = False,
                                                           Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' MyBase is needed because this method is declared Shadows; an unqualified call would
            ' not see the base overloads. bCommit and iVerifyImageSize pass through unchanged, so
            ' the defaults False and -1 reach the base call when the caller omits them.
            enErrorCode = MyBase.verifyDongleParameterFileAndDongleData(bUseImageFileInfo, bCommit, iVerifyImageSize)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Per-device variant. The Optional defaults, False for bCommit and -1 for iVerifyImageSize,
    ''' match the first-device overload and pass through unchanged.
    ''' </summary>
    Public Function verifyDongleParameterFileAndDongleData(oCCThreadHandling As enCCThreadHandling,
                                                           oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                           bUseImageFileInfo As Boolean,
                                                           Optional bCommit As Boolean = False,
                                                           Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = verifyDongleParameterFileAndDongleData(oConnectedControlboxInfo, bUseImageFileInfo, bCommit, iVerifyImageSize)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Compare the uploaded dongle with the dongle data of the mask
    ''' NOTE PC functionality only, this cannot be done on a non-PC device
    ''' </summary>
    ''' <returns>Error Code (No error means, the dongle parameter file and the dongle data are identical)</returns>
    Public Function verifyDongleDataUploadCompareCheck(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' The compare runs under the lock like the device calls, so it is serialised with
            ' every other wrapper in this file.
            enErrorCode = verifyDongleDataUploadCompareCheck()

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Per-device variant of verifyDongleDataUploadCompareCheck. oConnectedControlboxInfo selects
    ''' the control box.
    ''' </summary>
    Public Function verifyDongleDataUploadCompareCheck(oCCThreadHandling As enCCThreadHandling,
                                                       oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = verifyDongleDataUploadCompareCheck(oConnectedControlboxInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Verify the current dongle data: CRC and format
    ''' ATTENTION This function can be only used if "Read the dongle data image from the device and the idcode into the local dongle data object." has been used
    ''' since it does not read out the data by itself it will check just the bevor uploaded data
    ''' NOTE: the dongle needs to be readed with "readDongleDataImage"
    ''' </summary>
    ''' <param name="bUseImageFileInfo">If true, the values from the mask will be used (Recommended!). If False, the target-all values will be used (expert mode!)</param>
    ''' <returns>Error Code (No error means, the dongle parameter file and the dongle data are identical)</returns>
    Public Function verifyDongleDataUploadFormatAndCRC(oCCThreadHandling As enCCThreadHandling, ByVal bUseImageFileInfo As Boolean) As enCommunicationErrors

        ' The lock and pause are taken even for this check, so it cannot overlap a wrapper that is
        ' reading or writing the same dongle data.
        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = verifyDongleDataUploadFormatAndCRC(bUseImageFileInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Per-device variant of verifyDongleDataUploadFormatAndCRC. oConnectedControlboxInfo selects
    ''' the control box, and bUseImageFileInfo passes through unchanged.
    ''' </summary>
    Public Function verifyDongleDataUploadFormatAndCRC(oCCThreadHandling As enCCThreadHandling,
                                                       oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                       bUseImageFileInfo As Boolean) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = verifyDongleDataUploadFormatAndCRC(oConnectedControlboxInfo, bUseImageFileInfo)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

#End Region

#Region "HSTouch"

    ''' <summary>
    ''' Upload the HSTouch-Parameter image from the first connected device.
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread </param>
    ''' <param name="sHSTouchParameter">Return: The HSTouchParameter-Image (Byte-Array as String).</param>
    ''' <returns>Error Code</returns>
    Public Shadows Function uploadHSTouchParameter(
                                                   oCCThreadHandling As enCCThreadHandling,
                                                   ByRef sHSTouchParameter As String
                                                   ) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' sHSTouchParameter is ByRef and passed straight through, so the caller's string is
            ' whatever the inner call assigns while the lock is held.
            enErrorCode = uploadHSTouchParameter(sHSTouchParameter)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Upload the HSTouch-Parameter image from all connected devices.
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread </param>
    ''' <param name="dictHSTouchParameter">Return: The HSTouchParameter-Image (Byte-Array as String) for each connected Control Box.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return (optional): If a device returns an error, it will be retured in this list and the error code.</param>
    ''' <returns>Error Code</returns>
    Public Shadows Function uploadHSTouchParameterAllConnectedControlboxList(
                                                                 oCCThreadHandling As enCCThreadHandling,
                                                                 ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, String),
                                                                 Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing
                                                                 ) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' dictConnectedControlboxInfoWithErrors defaults to Nothing and is passed ByRef. The
            ' inner call can therefore replace the caller's reference, and a caller that omits it
            ' gets no error list back.
            enErrorCode = uploadHSTouchParameterAllConnectedControlboxList(dictHSTouchParameter, dictConnectedControlboxInfoWithErrors)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Upload the HSTouch-Parameter image from all connected devices.
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread </param>
    ''' <param name="lstConnectedControlboxInfo">List of devices that should be parametrized</param>
    ''' <param name="dictHSTouchParameter">Return: The HSTouchParameter-Image (Byte-Array as String) for each connected Control Box.</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return (optional): If a device returns an error, it will be retured in this list and the error code.</param>
    ''' <returns>Error Code</returns>
    Public Shadows Function uploadHSTouchParameter(
                                                   oCCThreadHandling As enCCThreadHandling,
                                                   lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                                   ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, String),
                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing
                                                   ) As enCommunicationErrors

        ' The list variant queries only the control boxes in lstConnectedControlboxInfo. Both
        ' dictionaries are ByRef and filled by the inner call under the lock.
        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            enErrorCode = uploadHSTouchParameter(lstConnectedControlboxInfo, dictHSTouchParameter, dictConnectedControlboxInfoWithErrors)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Download the HSTouch-Parameter image to the first connected device.
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread </param>
    ''' <param name="sHSTouchParameter">Last downloaded or uploaded HSTouch_Parameter (Byte-Array as String)</param>
    ''' <returns>Error Code</returns>
    ''' <remarks>This function will only apply for TC2 control boxes</remarks>
    Public Shadows Function downloadHSTouchParameter(
                                                     oCCThreadHandling As enCCThreadHandling,
                                                     sHSTouchParameter As String
                                                     ) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' The download runs under the lock, so no other thread can reach the control box until
            ' the inner call returns.
            enErrorCode = downloadHSTouchParameter(sHSTouchParameter)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Download the HSTouch-Parameter image to all connected devices.
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread </param>
    ''' <param name="sHSTouchParameter">Last downloaded or uploaded HSTouch_Parameter (Byte-Array as String)</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return (optional): If a device returns an error, it will be retured in this list and the error code.</param>
    ''' <returns>Error Code</returns>
    ''' <remarks>This function will only apply for TC2 control boxes</remarks>
    Public Shadows Function downloadHSTouchParameterAllConnectedControlboxList(
                                                                   oCCThreadHandling As enCCThreadHandling,
                                                                   sHSTouchParameter As String,
                                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing
                                                                   ) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' The same sHSTouchParameter is sent to every connected control box. Per-device errors
            ' come back only through the optional ByRef dictionary, so a caller that omits it sees
            ' only the single returned code.
            enErrorCode = downloadHSTouchParameterAllConnectedControlboxList(sHSTouchParameter, dictConnectedControlboxInfoWithErrors)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

    ''' <summary>
    ''' Download the HSTouch-Parameter image to all connected devices.
    ''' <param name="oCCThreadHandling">Should the Threadhandling of the communication thread </param>
    ''' <param name="lstConnectedControlboxInfo">List of devices that should be parametrized</param>
    ''' <param name="sHSTouchParameter">Last downloaded or uploaded HSTouch_Parameter (Byte-Array as String)</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return (optional): If a device returns an error, it will be retured in this list and the error code.</param>
    ''' <returns>Error Code</returns>
    ''' <remarks>This function will only apply for TC2 control boxes</remarks>
    Public Shadows Function downloadHSTouchParameter(
                                                     oCCThreadHandling As enCCThreadHandling,
                                                     lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                                     sHSTouchParameter As String,
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing
                                                     ) As enCommunicationErrors

        Dim enErrorCode As enCommunicationErrors = Nothing

        ' Pause the Check4Alive-Thread.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' Prevent Race Condition by locking the Control Box access.
        SyncLock (padlock)

            ' The same sHSTouchParameter is sent to each control box in
            ' lstConnectedControlboxInfo. Per-device errors come back only through the optional
            ' ByRef dictionary.
            enErrorCode = downloadHSTouchParameter(lstConnectedControlboxInfo, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)

        End SyncLock

        ' Resume the Check4Alive-Thread
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorCode

    End Function

#End Region

#End Region

End Class
End Namespace
