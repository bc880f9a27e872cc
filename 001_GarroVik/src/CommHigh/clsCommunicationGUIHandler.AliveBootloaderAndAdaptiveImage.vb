Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.Communication.ClsCommPort
Imports GarroVik.Communication.clsCommLibFunctions
Imports GarroVik.Tools.HCSFileCreator
Imports GarroVik.CommHigh.CommunicationHelper.CommHigh
Imports GarroVik.ObjectData
Imports GarroVik.Tools.HCSFileAccess
Imports GarroVik.UserControls

Imports System.Threading
Imports System.IO
Imports System.Runtime.InteropServices

Namespace CommHigh
Partial Public NotInheritable Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler


#Region "Private Members"

#End Region

#Region "Public Methods"

#Region "Test connected Control Box"

#Region "Check if Controllbox connected"

    ''' <summary>
    ''' This function checks if the Controllbox is connected and alive
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"> The connected control box info. </param>
    ''' <param name="bFastMode"> If true, No repeat, identify check will be used </param>
    ''' <returns>True if alive, false if not alive
    ''' </returns>
    Public Overloads Function checkCBIsAlive(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                             ByVal bFastMode As Boolean, Optional ByVal oLimitCBClassesCheck As EDeviceClasses = Nothing) As Boolean
        Dim bRet = False

        ' Every wrapper keeps the same order. It pauses the connection check thread, takes padlock
        ' and makes the call. It then releases padlock and resumes the thread. The pause happens
        ' before the lock is requested.
        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' When oLimitCBClassesCheck is omitted, Nothing for an enum parameter is its zero
            ' value, and that value is what gets passed.
            bRet = MyBase.checkCBIsAlive(oConnectedControlboxInfo, bFastMode, oLimitCBClassesCheck)
        End SyncLock

        ' Unlike the other wrappers here, this one resumes with GotoDisconnect instead of
        ' Check4Alive.
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

        Return bRet
    End Function

#End Region

#Region "Send Burst"

    ''' <summary>
    ''' This sends a Burst to the Control Box
    ''' </summary>
    Public Overloads Sub sendBurst(ByVal oCCThreadHandling As enCCThreadHandling)
        Call pauseCCThreadIfNecessary(oCCThreadHandling)


        SyncLock padlock
            ' This reaches FirstConnectedControlboxInfo only; sendBurstAllConnectedControlboxList
            ' covers every box.
            Call MyBase.sendBurst(FirstConnectedControlboxInfo)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
    End Sub

    ''' <summary>
    ''' This sends Burst for all connectedControlboxes at once
    ''' </summary>
    Public Overloads Sub sendBurstAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                   Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing)
        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The single list argument cannot convert to enCCThreadHandling. This call therefore
            ' binds to the overload without thread handling, not to this method.
            Call sendBurstAllConnectedControlboxList(lstConnectedControlboxInfo)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
    End Sub

    ''' <summary>
    ''' This sends Burst to the Control Box
    ''' </summary>
    ''' <param name="oCCThreadHandling"> Thread handling (Pause Thread and Resume Thread) </param>
    Public Overloads Sub sendBurst(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo)
        Call pauseCCThreadIfNecessary(oCCThreadHandling)


        SyncLock padlock
            Call MyBase.sendBurst(oConnectedControlboxInfo)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
    End Sub

#End Region

#Region "Check if CB is alive"

    ''' <summary>
    ''' Checks if the controllbox is alive.
    ''' </summary>
    ''' <param name="bImmediateCheck">If True, then a immediate CB check will occured</param>
    ''' <param name="iRetries">Optional Value. If > 0 the alive test will be repeated until true was returned or the number of retries is consumed.</param>
    ''' <remarks>This will block the communication with the CB!</remarks>
    Public Function isCBAlive(ByVal bImmediateCheck As Boolean, Optional ByVal iRetries As Integer = 0, Optional ByVal oLimitCBClassesCheck As EDeviceClasses = Nothing,
                              Optional bBreakOnFirstLostDevice As Boolean = False, Optional ByRef lstCBsAlive As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstCBsNotAlive As List(Of clsConnectedControlboxInfo) = Nothing,
                              Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        ' True queries the boxes now and blocks communication while doing so. False only reads the
        ' flags left by earlier checks.
        If bImmediateCheck = True Then
            Dim bRet = False
            ' The state is read once, so the release below is skipped exactly when the set was
            ' skipped. This holds even if the deep-sleep state changes during the retries.
            Dim bCCThreadSleeping = CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep
            If bCCThreadSleeping = False Then
                ' First set long term communication to speed up the process
                setLongTermCommunication()
            End If
            ' This runs iRetries + 1 attempts: 0 gives one attempt and 2 gives three. A negative
            ' value runs no attempt and returns False. In that case the ByRef lists are left
            ' exactly as they were passed in.
            For i = 0 To iRetries
                ' The lists are recreated for every attempt, so the caller sees only the result of
                ' the last attempt.
                lstCBsNotAlive = New List(Of clsConnectedControlboxInfo)
                lstCBsAlive = New List(Of clsConnectedControlboxInfo)
                ' Success needs both a True return and an empty not-alive list. And evaluates both
                ' operands left to right, so Count is read after the call has filled
                ' lstCBsNotAlive. Each attempt pauses and resumes the connection check thread on
                ' its own.
                bRet = checkCBIsAliveAllConnectedControlboxList(enCCThreadHandling.PAUSEANDRESUME, False, oLimitCBClassesCheck, bBreakOnFirstLostDevice, lstCBsAlive, lstCBsNotAlive, lstConnectedControlboxInfo) And lstCBsNotAlive.Count = 0

                If bRet = True Then Exit For

                ' This 25 ms pause also runs after the final failed attempt. For example, three
                ' failing attempts take the check time plus 75 ms.
                Thread.Sleep(25)
            Next

            If bCCThreadSleeping = False Then
                ' This pairs with setLongTermCommunication above. It passes Check4Alive, the same
                ' state most wrappers in this class resume with.
                releaseLongTermCommunication(enConnectionState.Check4Alive)
            End If

            Return bRet
        Else
            ' This condition has to be equivalent to isCBAlive() in clsCommunicationBaseHandler
            Dim bRet = True

            ' No communication happens in this branch; only the cached IsControlboxAlive flags of
            ' ConnectedControlboxInfoList are read. iRetries, oLimitCBClassesCheck,
            ' bBreakOnFirstLostDevice and lstConnectedControlboxInfo have no effect here.
            lstCBsNotAlive = New List(Of clsConnectedControlboxInfo)
            lstCBsAlive = New List(Of clsConnectedControlboxInfo)
            For Each oInfo In ConnectedControlboxInfoList
                If oInfo.IsControlboxAlive = False Then
                    bRet = False
                    lstCBsNotAlive.Add(oInfo)
                Else
                    lstCBsAlive.Add(oInfo)
                End If
            Next
            ' An empty ConnectedControlboxInfoList returns True with two empty lists.
            Return bRet
        End If
    End Function

#End Region

#Region "Init bootloader"

    ''' <summary>
    ''' This function requests the bootloader from the ControlBox
    ''' </summary>
    ''' <returns>True if bootloader comes up, otherwise False
    ''' </returns>
    Public Overloads Function isBootloaderAlive(ByVal oCCThreadHandling As enCCThreadHandling) As Boolean
        Dim bIsBootloaderAlive As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' FirstConnectedControlboxInfo must be set; it is dereferenced without a Nothing
            ' check.
            Dim oCB = FirstConnectedControlboxInfo
            bIsBootloaderAlive = oCB.isBootloaderAlive
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bIsBootloaderAlive
    End Function

    ''' <summary>
    ''' This function requests the bootloader from all connected ControlBoxes at once
    ''' </summary>
    ''' <returns>True if all bootloaders are alive, otherwise False</returns>
    Public Overloads Function isBootloaderAliveAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim bIsBootloaderAlive As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            bIsBootloaderAlive = isBootloaderAliveAllConnectedControlboxList(lstNotConnectedControlboxInfo, lstConnectedControlboxInfo)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bIsBootloaderAlive
    End Function

    ''' <summary>
    ''' This function requests the bootloader from the ControlBox
    ''' </summary>
    ''' <returns>True if bootloader comes up, otherwise False
    ''' </returns>
    Public Overloads Function isBootloaderAlive(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
        Dim bIsBootloaderAlive As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            bIsBootloaderAlive = oConnectedControlboxInfo.isBootloaderAlive
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bIsBootloaderAlive
    End Function

    ''' <summary>
    ''' Initialize the bootloader. After initializing the bootloader it is possible to report a booatloader version and flash images.
    ''' </summary>
    ''' <returns>True on success, False on failure.</returns>
    Public Overloads Function initBootloader(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oLimitedDetectedDeviceEnumClass As EBootloaderClasses,
                                             Optional ByVal oDeviceClassification As EDeviceClassifications = DataTypes.EDeviceClassifications.COMM_OVER_ALL_MCDS_BACKEND_BACKUP) As Boolean
        Dim bIsBootloaderInitialized As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)


        SyncLock padlock
            bIsBootloaderInitialized = MyBase.initBootloader(oLimitedDetectedDeviceEnumClass, oDeviceClassification)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bIsBootloaderInitialized
    End Function

    ''' <summary>
    ''' Initialize the bootloader. After initializing the bootloader it is possible to report a booatloader version and flash images.
    ''' </summary>
    ''' <param name="lstConnectedBootloader"> This list returns the initialized bootloaders in case of an successfull initialisation, otherwise its empty </param>
    ''' <returns>True on success, False on failure.</returns>
    Public Overloads Function initBootloader(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oLimitedDetectedDeviceEnumClass As EBootloaderClasses, ByVal bDoNotAddToConnectedDeviceList As Boolean,
                                             ByRef lstConnectedBootloader As List(Of clsConnectedControlboxInfo),
                                             Optional ByVal oDeviceClassification As EDeviceClassifications = DataTypes.EDeviceClassifications.COMM_OVER_ALL_MCDS_BACKEND_BACKUP) As Boolean
        Dim bIsBootloaderInitialized As Boolean = False

        Call pauseCCThreadIfNecessary(oCCThreadHandling)


        SyncLock padlock
            ' lstConnectedBootloader is ByRef and passed directly, so the caller receives whatever
            ' list the call sets.
            bIsBootloaderInitialized = initBootloader(oLimitedDetectedDeviceEnumClass, bDoNotAddToConnectedDeviceList, lstConnectedBootloader, oDeviceClassification)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bIsBootloaderInitialized
    End Function

#End Region

#Region "Bootloader Version Info"

    ''' <summary>
    ''' This function checks the version info of the bootloader after initialising it.
    ''' </summary>
    ''' <returns>The versionnumber of the bootloader, 0 if the bootloader is not initializable</returns>
    Public Overloads Function getBootloaderVersionInfo(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef strBootloaderVersion As String = "") As String
        Dim sBootloaderVersion As String = ""

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            sBootloaderVersion = MyBase.getBootloaderVersionInfo(FirstConnectedControlboxInfo, strBootloaderVersion)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return sBootloaderVersion
    End Function

    ''' <summary>
    ''' This function checks version info of the bootloader on all connected ControlBoxes at once.
    ''' </summary>
    ''' <returns>The versionnumber of the bootloader on all  ControlBox in a dictionary, 0 if the bootloader is not initializable</returns>
    Public Overloads Function getBootloaderVersionInfoAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Assigning to the function name sets the return value. The arguments start with the
            ' dictionary, which cannot convert to enCCThreadHandling. The call therefore binds to
            ' the overload without thread handling and does not recurse.
            getBootloaderVersionInfoAllConnectedControlboxList = getBootloaderVersionInfoAllConnectedControlboxList(dictBootloaderVersion, lstConnectedControlboxInfo)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
    End Function

    ''' <summary>
    ''' This function checks the version info of the bootloader after initializing it.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"> The connectedControlboxInfo</param>
    ''' <returns>The versionnumber of the bootloader, 0 if the bootloader is not initializable</returns>
    Public Overloads Function getBootloaderVersionInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strBootloaderVersion As String = "") As String
        Dim sBootloaderVersion As String = ""

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            sBootloaderVersion = MyBase.getBootloaderVersionInfo(oConnectedControlboxInfo, strBootloaderVersion)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return sBootloaderVersion
    End Function

#End Region

#Region "Check Image Version"

    ''' <summary>
    ''' This function checks if the Dongle or the CB image is loaded and it checks if
    ''' the loaded image matches the Image file which is loaded to the PC.
    ''' The following error will be returned:
    ''' <list type="bullet">
    '''      <item>
    '''          <term>Unknown_Tool</term>
    '''          <description>
    '''          Unknown device in connected COM-Port is not supported
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Found_downgraded_tool</term>
    '''          <description>
    '''          The device in the COM-Port is not supported by this image
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Version_does_not_exist</term>
    '''          <description>
    '''          This is an internal error during checking if Control firmware in CB is compatible
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Ignore</term>
    '''          <description>
    '''          Device on COMPort is ignored
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Wrong_version_loaded</term>
    '''          <description>
    '''          Found firmware is not same to the loaded file. File need to be loaded and flash.
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </summary>
    ''' <param name="bDongle">Check the Dongle Image if True, the CB Image if False</param>
    ''' <param name="bUseImageFileInfo">Use this to the check the version from the currently loaded image file. Otherwise the Code is used to identify the version.</param>
    ''' <remarks>Needed Buffer length is dependent on the number of connected Devices!</remarks>
    Public Overloads Function checkImageVersion(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bDongle As Boolean, ByVal bUseImageFileInfo As Boolean,
                                      ByVal bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors
        ' 0 is the success value described in the returns documentation.
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Only FirstConnectedControlboxInfo is checked; use
            ' checkImageVersionAllConnectedControlboxList for every box.
            iRet = MyBase.checkImageVersion(FirstConnectedControlboxInfo, bDongle, bUseImageFileInfo, bDownwardCompatibilityOnly)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' This function checks if the CB image is loaded and it checks if
    ''' the loaded image matches the Image file which is loaded to the PC and checks if the CB is alive.
    ''' The following error will be returned:
    ''' <list type="bullet">
    '''      <item>
    '''          <term>Unknown_Tool</term>
    '''          <description>
    '''          Unknown device in connected COM-Port is not supported
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Found_downgraded_tool</term>
    '''          <description>
    '''          The device in the COM-Port is not supported by this image
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Version_does_not_exist</term>
    '''          <description>
    '''          This is an internal error during checking if Control firmware in CB is compatible
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Ignore</term>
    '''          <description>
    '''          Device on COMPort is ignored
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>Wrong_version_loaded</term>
    '''          <description>
    '''          Found firmware is not same to the loaded file. File need to be loaded and flash.
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </summary>
    ''' <param name="dictConnectedControlboxInfoWithErrors"> As a Result a List with the Errors that occured and their connected Controlbox will be returned</param>
    ''' <remarks>Needed Buffer length is dependent on the number of connected Devices!</remarks>
    Public Overloads Function checkImageVersionAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                ByVal bDownwardCompatibilityOnly As Boolean,
                                                                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' This wrapper always passes True as the first argument. The ByRef dictionary is
            ' passed straight through because no lambda is involved here.
            iRet = MyBase.checkImageVersionAllConnectedControlboxList(True, bDownwardCompatibilityOnly, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

#End Region

#Region "sendMCDRestartCMD"

    ''' <summary>
    ''' This sends a restart broadcast or a collision resolve depending on PortType. Both calls get
    ''' PAUSEANDRESUME, and padlock is not taken in this method itself.
    ''' </summary>
    Public Function sendMCDRestartCMD() As enCommunicationErrors

        Dim iRet As enCommunicationErrors = 0

        If PortType = EPortType.TP_LOGICLAMP_BR Then
            iRet = sendRestartBroadcast(enCCThreadHandling.PAUSEANDRESUME)
            ' The broadcast result is overwritten, so this port type always returns RX_NO_ANSWER
            ' whatever sendRestartBroadcast returned.
            iRet = enCommunicationErrors.RX_NO_ANSWER
        ElseIf PortType = EPortType.TP_LOGICLAMP OrElse PortType = EPortType.TP_LOGICLAMP_RO OrElse PortType = EPortType.TP_LOGICLAMP_BR_RO OrElse PortType = EPortType.TP_LOGICLAMP_BBR_RO Then
            iRet = sendResolveCollision(enCCThreadHandling.PAUSEANDRESUME)
        End If

        ' A port type not listed above sends nothing and returns 0.
        Return iRet
    End Function

#End Region

#End Region

#Region "Handle bin image"

    ''' <summary>
    ''' Load the image from the given path
    ''' </summary>
    Public Function loadBinaryBinImage(ByVal strPath As String) As enCommunicationErrors
        ' The three image-file methods neither pause the connection check thread nor take padlock.
        ' They are therefore not serialised with device calls.
        Return readBinaryImage(strPath)
    End Function

    ''' <summary>
    ''' Save the image to the given path
    ''' </summary>
    Public Function saveBinaryBinImage(ByVal strPath As String) As enCommunicationErrors
        Return saveBinaryImage(strPath)
    End Function

    ''' <summary>
    ''' build the image from the configuration data, save it at the given path
    ''' </summary>
    Public Function buildBinaryBinImageAndSave(ByVal strPath As String, ByVal oController As IPSCreator, ByVal oFirmwarePlatform As EFirmwareFamily, ByVal oFirmware As clsFirmware) As enCommunicationErrors
        Return buildBinaryImageAndSave(strPath, oController, oFirmwarePlatform, oFirmware)
    End Function

#End Region

#Region "Communicate with adaptive devices"


#Region "downloadAdaptiveImage with Thread Handling"

    ''' <summary>
    ''' This function initializes the download of an image to the Controlbox
    ''' from the pc or downloads an image from Dongle to the Controlbox.
    ''' </summary>
    ''' <param name="aDataWrite"> Data that should be written </param>
    ''' <returns>0 (zero) if successful, otherwise one off the following errors:
    ''' <list type="bullet">
    '''      <item>
    '''          <term>TX_CRC</term>
    '''          <description>
    '''          The CRC calculation for the sent data was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NOT_ENOUGH_MEMORY</term>
    '''          <description>
    '''          CB does not have enough memory left to save the image.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>FLASH_CRC</term>
    '''          <description>
    '''          Checksum of the image consists in the CB memory is not the same as the
    '''          checksum that Tool has been calculated and trayed to write in the CB memory.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>BC_PROG_TOO_LARGE</term>
    '''          <description>
    '''          The Broadcast program image is too large to be downloaded. 
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>XML_DATA_LOADED</term>
    '''          <description> 
    '''          ! XML Parameter Data has been loaded, images 
    '''          cannot be downloaded Antwort vom Kompilierer false.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_TOO_LARGE</term>
    '''          <description>
    '''          The received answer from CB was too large.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NO_MCD_BL</term>
    '''          <description>
    '''          Image file is not a CB file
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    Public Overloads Function downloadAdaptiveImage(oCCThreadHandling As enCCThreadHandling, aDataWrite As Byte()) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The transfer runs as a task so that the wait can be bounded: 300000 ms is 5 minutes.
            ' When Wait returns False, the result is replaced by ThreadSynchronizationTimeout.
            ' Wait only stops waiting and does not cancel the task. An exception from the transfer
            ' is rethrown by Wait wrapped in an AggregateException. padlock is held until the task
            ' has finished, so every other locked call in this class waits as long.
            Dim oTask As Task = Task.Run(Sub()
                                 ' iRet is a local, so the lambda assigns it through its closure.
                                 ' The box comes first in the argument list, which cannot convert
                                 ' to enCCThreadHandling. The call therefore binds to the overload
                                 ' without a thread-handling argument and does not recurse into
                                 ' this method.
                                 iRet = downloadAdaptiveImage(FirstConnectedControlboxInfo, aDataWrite)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                iRet = enCommunicationErrors.ThreadSynchronizationTimeout
            End If
        End SyncLock

        ' Resume runs after padlock is released, and also after a timeout.
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' This function initializes the download of an image to the Controlbox
    ''' from the pc or downloads an image from Dongle to the Controlbox for one CB.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"> The connected control box info. </param>
    ''' <param name="aDataWrite"> Data that should be written </param>
    ''' <param name="bCommit"> Set True to burn the image on the flash memory on the CB. </param>
    ''' <param name="bBeginParameterDownload"> Set True to start Download Wizard, False if not</param>
    ''' <returns>0 (zero) if successful, otherwise one off the following errors:
    ''' <list type="bullet">
    '''      <item>
    '''          <term>TX_CRC</term>
    '''          <description>
    '''          The CRC calculation for the sent data was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NOT_ENOUGH_MEMORY</term>
    '''          <description>
    '''          CB does not have enough memory left to save the image.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>FLASH_CRC</term>
    '''          <description>
    '''          Checksum of the image consists in the CB memory is not the same as the
    '''          checksum that Tool has been calculated and trayed to write in the CB memory.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>BC_PROG_TOO_LARGE</term>
    '''          <description>
    '''          The Broadcast program image is too large to be downloaded. 
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>XML_DATA_LOADED</term>
    '''          <description> 
    '''          ! XML Parameter Data has been loaded, images 
    '''          cannot be downloaded Antwort vom Kompilierer false.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_TOO_LARGE</term>
    '''          <description>
    '''          The received answer from CB was too large.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NO_MCD_BL</term>
    '''          <description>
    '''          Image file is not a CB file
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    Public Overloads Function downloadAdaptiveImage(oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte(), ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The same 5-minute limit applies here. These parameters are ByVal, so the lambda can
            ' use them directly.
            Dim oTask As Task = Task.Run(Sub()
                                 iRet = downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite, bCommit, bBeginParameterDownload)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                iRet = enCommunicationErrors.ThreadSynchronizationTimeout
            End If
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' This function initializes the download of an image to the Controlbox
    ''' from the pc or downloads an image from Dongle to the Controlbox for all connectedControlboxes at once.
    ''' </summary>
    ''' <param name="aDataWrite"> Data that should be written </param>
    ''' <returns>0 (zero) if successful, otherwise one off the following errors:
    ''' <list type="bullet">
    '''      <item>
    '''          <term>TX_CRC</term>
    '''          <description>
    '''          The CRC calculation for the sent data was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NOT_ENOUGH_MEMORY</term>
    '''          <description>
    '''          CB does not have enough memory left to save the image.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>FLASH_CRC</term>
    '''          <description>
    '''          Checksum of the image consists in the CB memory is not the same as the
    '''          checksum that Tool has been calculated and trayed to write in the CB memory.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>BC_PROG_TOO_LARGE</term>
    '''          <description>
    '''          The Broadcast program image is too large to be downloaded. 
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>XML_DATA_LOADED</term>
    '''          <description> 
    '''          ! XML Parameter Data has been loaded, images 
    '''          cannot be downloaded Antwort vom Kompilierer false.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_TOO_LARGE</term>
    '''          <description>
    '''          The received answer from CB was too large.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NO_MCD_BL</term>
    '''          <description>
    '''          Image file is not a CB file
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    Public Overloads Function downloadAdaptiveImageAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, aDataWrite As Byte(),
                                                                    Optional bSendConnect As Boolean = True,
                                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                    Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' A ByRef parameter cannot be used inside a lambda. The task fills this local
            ' dictionary instead, and it is handed to the ByRef argument afterwards.
            Dim dict As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Dim oTask As Task = Task.Run(Sub()
                                 iRet = downloadAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dict, lstConnectedControlboxInfo)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                iRet = enCommunicationErrors.ThreadSynchronizationTimeout
            End If

            ' This replaces whatever dictionary the caller passed in; that dictionary is never
            ' read or filled. The assignment also runs after a timeout, with all entries the
            ' finished task added.
            dictConnectedControlboxInfoWithErrors = dict
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' This function initializes the download and verify of an image to the Controlbox
    ''' from the pc or downloads an image from Dongle to the Controlbox for all connectedControlboxes at once.
    ''' </summary>
    ''' <param name="bSendConnect"> optional paramter to send Connect command before down and verify image, default is True </param>
    ''' <returns>0 (zero) if successful, otherwise one off the following errors:
    ''' <list type="bullet">
    '''      <item>
    '''          <term>TX_CRC</term>
    '''          <description>
    '''          The CRC calculation for the sent data was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NOT_ENOUGH_MEMORY</term>
    '''          <description>
    '''          CB does not have enough memory left to save the image.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>FLASH_CRC</term>
    '''          <description>
    '''          Checksum of the image consists in the CB memory is not the same as the
    '''          checksum that Tool has been calculated and trayed to write in the CB memory.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>BC_PROG_TOO_LARGE</term>
    '''          <description>
    '''          The Broadcast program image is too large to be downloaded. 
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>XML_DATA_LOADED</term>
    '''          <description> 
    '''          ! XML Parameter Data has been loaded, images 
    '''          cannot be downloaded Antwort vom Kompilierer false.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_TOO_LARGE</term>
    '''          <description>
    '''          The received answer from CB was too large.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>NO_MCD_BL</term>
    '''          <description>
    '''          Image file is not a CB file
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    ''' <remarks>
    ''' if ROMXCHECKSUM and EEPROMXCHECKSUM are disabled then new algorithm will be executed </remarks>
    Public Overloads Function downloadVerifyAdaptiveImageAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, aDataWrite As Byte(),
                                                                    Optional bSendConnect As Boolean = True,
                                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                    Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            Dim dict As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' This follows the same pattern as downloadAdaptiveImageAllConnectedControlboxList.
            ' The single 300000 ms limit covers both the download and the verify.
            Dim oTask As Task = Task.Run(Sub()
                                 iRet = downloadVerifyAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dict, lstConnectedControlboxInfo)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                iRet = enCommunicationErrors.ThreadSynchronizationTimeout
            End If

            dictConnectedControlboxInfoWithErrors = dict
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' This function writes data to the EPROM of the Controlbox. Data are read from file which filepath is saved in
    ''' Property of clsCommunicationGUIHandler object.
    ''' </summary>
    ''' <param name="aDataWrite"> Data that should be written </param>
    ''' <returns>0 (zero) if successful, tool only return 0, otherwise one of the following errors may be returned by CB.
    ''' <list type="bullet">
    '''      <item>
    '''          <term>TX_CRC</term>
    '''          <description>
    '''          The CRC calculation for the sent data was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    Public Overloads Function writeAdaptiveDataToCB(oCCThreadHandling As enCCThreadHandling, ByVal aDataWrite As Byte(), Optional ByVal bBeginParameterDownload As Boolean = True) As Integer
        Dim iRet As Integer = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The write to the first connected box runs under the same 5-minute limit as the
            ' downloads.
            Dim oTask As Task = Task.Run(Sub()
                                 iRet = writeAdaptiveDataToCB(FirstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                ' The return type here is Integer, not enCommunicationErrors, so a timeout is
                ' reported as -99 rather than ThreadSynchronizationTimeout. Callers that test for
                ' the timeout must check for -99.
                iRet = -99
            End If
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' This function writes data to the EPROM of all connected Controlboxes. Data are read from file which filepath is saved in
    ''' Property of clsCommunicationGUIHandler object for every Controlbox.
    ''' </summary>
    ''' <param name="aDataWrite"> Data that should be written </param>
    ''' <returns>0 (zero) if successful?, otherwise one of the following errors may be returned by CB.
    ''' <list type="bullet">
    '''      <item>
    '''          <term>TX_CRC</term>
    '''          <description>
    '''          The CRC calculation for the sent data was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    Public Overloads Function writeAdaptiveDataToCBAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling,
                                                                    ByVal aDataWrite As Byte(),
                                                                    Optional ByVal bBeginParameterDownload As Boolean = True,
                                                                    Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing,
                                                                    Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Integer
        Dim iRet As Integer = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            Dim dict As New Dictionary(Of clsConnectedControlboxInfo, Integer)
            Dim oTask As Task = Task.Run(Sub()
                                 iRet = writeAdaptiveDataToCBAllConnectedControlboxList(aDataWrite, bBeginParameterDownload, dict, lstConnectedControlboxInfo)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                ' This uses the same -99 timeout value as writeAdaptiveDataToCB.
                ' dictConnectedControlboxInfo receives the local dictionary afterwards, for the
                ' same ByRef-in-lambda reason as the download methods.
                iRet = -99
            End If

            dictConnectedControlboxInfo = dict
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' Commit written adaptive Data to all Controlboxes at one CMD
    '''  </summary>
    Public Overloads Function commitWrittenAdaptiveDataToCBAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling,
                                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                    Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        Dim enErrorRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' Unlike the write and download wrappers, this call has no 300000 ms limit and waits
            ' as long as the call takes.
            enErrorRet = commitWrittenAdaptiveDataToCBAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return enErrorRet
    End Function

    ''' <summary>
    ''' This function initializes the upload of an image from the Controlbox
    ''' to the pc or uploads an image from the CB to the Dongle.
    ''' </summary>
    ''' <param name="intEPROMImageSize"> IMAGE_SIZE number of byte of loaded image file </param>
    ''' <returns>0 (zero) if successful, otherwise one off the following errors:
    '''<list type="bullet">
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_TOO_LARGE</term>
    '''          <description>
    '''          The received answer from CB was too large.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    Public Overloads Function uploadAdaptiveImage(oCCThreadHandling As enCCThreadHandling, ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The upload gets the same 300000 ms limit whatever intEPROMImageSize is. An image
            ' that needs longer returns ThreadSynchronizationTimeout.
            Dim oTask As Task = Task.Run(Sub()
                                 iRet = uploadAdaptiveImage(FirstConnectedControlboxInfo, intEPROMImageSize)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                iRet = enCommunicationErrors.ThreadSynchronizationTimeout
            End If
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

    ''' <summary>
    ''' This function initializes the upload of an image from the Controlbox
    ''' to the pc or uploads an image from the CB to the Dongle.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"> The connected control box info. </param>
    ''' <param name="intEPROMImageSize"> IMAGE_SIZE number of byte of loaded image file </param>
    ''' <returns>0 (zero) if successful, otherwise one off the following errors:
    '''<list type="bullet">
    '''      <item>
    '''          <term>RX_CRC</term>
    '''          <description>
    '''          CRC of the received answer from CB was wrong.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>RX_TOO_LARGE</term>
    '''          <description>
    '''          The received answer from CB was too large.
    '''          </description>
    '''      </item>
    '''      <item>
    '''          <term>CB_NOT_REACHABLE</term>
    '''          <description>
    '''          CB did not answer because there is a connection problem
    '''          </description>
    '''      </item>
    ''' </list>
    ''' </returns>
    Public Overloads Function uploadAdaptiveImage(oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        Dim iRet As enCommunicationErrors = 0

        Call pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' This works the same as the upload above, but for the given box instead of the first
            ' one.
            Dim oTask As Task = Task.Run(Sub()
                                 iRet = uploadAdaptiveImage(oConnectedControlboxInfo, intEPROMImageSize)
                             End Sub)
            If (Not oTask.Wait(TimeSpan.FromMilliseconds(300000))) Then
                oTask.Wait()
                iRet = enCommunicationErrors.ThreadSynchronizationTimeout
            End If
        End SyncLock

        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRet
    End Function

#End Region

#End Region

#End Region

End Class
End Namespace
