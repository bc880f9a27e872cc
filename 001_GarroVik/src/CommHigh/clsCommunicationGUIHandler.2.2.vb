' Wraps the base handler's device operations so that GUI code can run them while a
' connection-check thread is also active. Most public methods follow the same three steps: call
' pauseCCThreadIfNecessary with the caller's enCCThreadHandling value, run the matching MyBase
' method while holding the shared padlock, then call resumeCCThreadIfNecessary with a connection
' state. The two checkCBIsAlive wrappers resume with GotoDisconnect, and the burst, bootloader,
' version, image-check and download wrappers resume with Check4Alive. isCBAlive either retries the
' list-wide alive check or reads the cached alive flags, while the image file methods and
' sendMCDRestartCMD skip the pause-and-lock pattern.
Option Strict On

Imports Communication
Imports Garrovik.Communication.Communication
Imports CommunicationHelper.CommHigh
Imports Garrovik.ObjectData
Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports SRG
Imports Tools
Imports FlashTool
Imports CommunicationHelper.CommHigh.ConnectionCheckThread
Imports Garrovik.Communication


Namespace CommHigh
    Partial Public Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler

        '------------------------------------------------------------------------------------------------------------------------------------
        ' Poll the beacon connected to USB2Logic Drive Converter to determine failure status/fault on each connected Control Box
        Public Function checkCBIsAliveAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bFastMode As Boolean, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = Nothing, Optional ByVal bBreakOnFirstLostDevice As Boolean = False, Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bReturn As Boolean = False

            ' The pause is requested before padlock is taken and the resume after it is released,
            ' so the thread handling brackets the locked section instead of running inside it.
            ' Every wrapper below keeps this order.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock serialises the wrapped base calls in this class, so two callers going
            ' through these wrappers cannot interleave traffic on the connection. There is no
            ' Try/Finally: if the base call throws, SyncLock still releases the lock, but
            ' resumeCCThreadIfNecessary is never reached.
            SyncLock padlock
                ' The ByRef alive and not-alive lists are passed straight through, so whatever the
                ' base assigns to them reaches the caller. The class filter and
                ' bBreakOnFirstLostDevice are forwarded unchanged.
                bReturn = MyBase.checkCBIsAliveAllConnectedControlboxList(bFastMode, oLimitCBClassesCheck, bBreakOnFirstLostDevice, lstAliveControlboxInfo, lstNotAliveControlboxInfo)
            End SyncLock

            ' Both alive-check wrappers hand GotoDisconnect to the resume call, where the other
            ' wrappers in this file hand over Check4Alive.
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return bReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function checkCBIsAlive(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bFastMode As Boolean, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = Nothing) As Boolean
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This is the single-box form. Only the given box, the fast-mode flag and the
                ' class filter are forwarded, and no alive or not-alive lists come back.
                bReturn = MyBase.checkCBIsAlive(oConnectedControlboxInfo, bFastMode, oLimitCBClassesCheck)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return bReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Sub sendBurst(ByVal oCCThreadHandling As enCCThreadHandling)
            ' The four burst overloads differ only in their target: the default target with no
            ' argument, the whole connected list, a caller-supplied list, or one box. Each of them
            ' resumes with Check4Alive.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                MyBase.sendBurst()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Sub
        '------------------------------------------------------------------------------------------------------------------------------------
        Public Sub sendBurstAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling)
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' No list is passed here, so the base chooses the boxes itself. The caller only
                ' controls the thread handling.
                MyBase.sendBurstAllConnectedControlboxList()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Sub

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Sub sendBurst(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo))
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The caller's list is forwarded as is. An empty list or Nothing reaches the base
                ' unchanged.
                MyBase.sendBurst(lstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Sub

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Sub sendBurst(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo)
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The target is a single box; compare the list overload above.
                MyBase.sendBurst(oConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Sub

        '------------------------------------------------------------------------------------------------------------------------------------
        ' Poll the beacon connected to USB2Logic Drive Converter to determine failure status/fault on each connected Control Box
        Public Overloads Function isCBAlive(ByVal bImmediateCheck As Boolean, Optional ByVal iRetries As Integer = 0, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = Nothing, Optional ByVal bBreakOnFirstLostDevice As Boolean = False, Optional ByRef lstCBsAlive As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstCBsNotAlive As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' bReturn is set on both branches below, so the function never returns its default
            ' value.
            Dim bReturn As Boolean

            ' With bImmediateCheck the devices are polled again. Without it, only the
            ' IsControlboxAlive flags already stored on ConnectedControlboxInfoList are read.
            If bImmediateCheck Then
                Dim bDeviceLost As Boolean = False
                ' The deep-sleep flag is read once and reused after the loop. This keeps
                ' setLongTermCommunication and releaseLongTermCommunication paired even if the
                ' flag changes while polling.
                Dim bDeepSleep = CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep

                If (Not bDeepSleep) Then
                    setLongTermCommunication()
                End If

                ' The loop runs iRetries + 1 times, so the default of 0 means one attempt. With
                ' iRetries = 2 and every attempt failing, there are three list-wide checks and
                ' three 25 ms sleeps, 75 ms of waiting in total. A negative iRetries skips the
                ' loop: the function returns False and the ByRef lists are left as the caller
                ' passed them.
                For i = 0 To iRetries
                    ' Both lists are replaced on each attempt, so after the loop they hold only
                    ' the last attempt's results, not an accumulation.
                    lstCBsNotAlive = New List(Of clsConnectedControlboxInfo)
                    lstCBsAlive = New List(Of clsConnectedControlboxInfo)
                    ' The result is True only when the base check returns True and no box was
                    ' reported as not alive. Each attempt runs with PAUSEANDRESUME and fast mode
                    ' off, whatever the caller's own thread-handling context is.
                    bDeviceLost = checkCBIsAliveAllConnectedControlboxList(enCCThreadHandling.PAUSEANDRESUME, False, oLimitCBClassesCheck, bBreakOnFirstLostDevice, lstCBsAlive, lstCBsNotAlive) And lstCBsNotAlive.Count = 0

                    ' A True result ends the retries at once, so the 25 ms sleep is skipped on
                    ' success.
                    If bDeviceLost Then
                        Exit For
                    End If

                    ' The sleep also runs after the final failed attempt, before the function
                    ' returns.
                    Thread.Sleep(25)
                Next

                If (Not bDeepSleep) Then
                    ' This resumes with Check4Alive, while the
                    ' checkCBIsAliveAllConnectedControlboxList call inside the loop resumes with
                    ' GotoDisconnect.
                    releaseLongTermCommunication(enConnectionState.Check4Alive)
                End If

                ' The returned value is the flag from the last attempt: True when every polled box
                ' answered, False otherwise.
                bReturn = bDeviceLost
            Else
                ' The cached path starts at True and drops to False as soon as any box is marked
                ' not alive. An empty ConnectedControlboxInfoList therefore returns True, with
                ' both lists empty.
                Dim bDeviceLost As Boolean = True

                lstCBsNotAlive = New List(Of clsConnectedControlboxInfo)
                lstCBsAlive = New List(Of clsConnectedControlboxInfo)
                ' This branch neither pauses the connection-check thread nor takes padlock. It
                ' only reads the stored IsControlboxAlive values.
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
                    ' Every box ends up in exactly one of the two lists. The loop does not stop at
                    ' the first dead box, so lstCBsNotAlive lists all of them.
                    If Not oConnectedControlboxInfo.IsControlboxAlive Then
                        bDeviceLost = False
                        lstCBsNotAlive.Add(oConnectedControlboxInfo)
                    Else
                        lstCBsAlive.Add(oConnectedControlboxInfo)
                    End If
                Next

                bReturn = bDeviceLost
            End If
            Return bReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function isBootloaderAlive(ByVal oCCThreadHandling As enCCThreadHandling) As Boolean
            ' The bootloader-alive wrappers come in three forms: the default target with no box
            ' argument, every connected box, and a caller list or single box. All of them resume
            ' with Check4Alive.
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                bReturn = MyBase.isBootloaderAlive()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return bReturn
        End Function
        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function isBootloaderAliveAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The ByRef list of boxes that did not answer is forwarded, so the base's
                ' assignment reaches the caller. If the caller omits it, the base receives
                ' Nothing.
                bReturn = MyBase.isBootloaderAliveAllConnectedControlboxList(lstNotConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return bReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function isBootloaderAlive(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Both the input list and the ByRef output list go to the base unchanged. This
                ' wrapper only adds the pause, the lock and the resume.
                bReturn = MyBase.isBootloaderAlive(lstConnectedControlboxInfo, lstNotConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return bReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function isBootloaderAlive(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This is the single-box form and returns only the base's Boolean.
                bReturn = MyBase.isBootloaderAlive(oConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return bReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        ' Initializes Bootloader to prepare for upgrades
        Public Function initBootloader(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oLimitedDetectedDeviceEnumClass As EnumBootloaderClass) As Boolean
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The bootloader class filter is the only argument passed through. The base
                ' decides which detected devices it uses.
                bReturn = MyBase.initBootloader(oLimitedDetectedDeviceEnumClass)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return bReturn
        End Function
        '------------------------------------------------------------------------------------------------------------------------------------
        ' Initializes Bootloader to prepare for upgrades
        Public Function initBootloader(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oLimitedDetectedDeviceEnumClass As EnumBootloaderClass, ByVal bDoNotAddToConnectedDeviceList As Boolean, ByRef lstConnectedBootloader As List(Of clsConnectedControlboxInfo)) As Boolean
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This overload also forwards bDoNotAddToConnectedDeviceList and the ByRef
                ' lstConnectedBootloader, so the caller can receive the detected bootloaders in
                ' its own list.
                bReturn = MyBase.initBootloader(oLimitedDetectedDeviceEnumClass, bDoNotAddToConnectedDeviceList, lstConnectedBootloader)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return bReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function getBootloaderVersionInfo(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef strBootloaderVersion As String = "") As String
            ' The version comes back through two routes, the function result and the ByRef
            ' strBootloaderVersion, and both are forwarded to the base. The initial empty string
            ' is always replaced by the base's result.
            Dim strReturn As String = ""

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                strReturn = MyBase.getBootloaderVersionInfo(strBootloaderVersion)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return strReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function getBootloaderVersionInfoAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            ' This is the first statement here. The dictionary variable is declared after the
            ' pause, but it is always assigned inside the lock before it is returned.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            Dim returnDict As Dictionary(Of clsConnectedControlboxInfo, String)

            SyncLock padlock
                ' The ByRef dictionary and the returned dictionary both come from the base.
                ' Whether they are the same instance depends on the base.
                returnDict = MyBase.getBootloaderVersionInfoAllConnectedControlboxList(dictBootloaderVersion)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return returnDict
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function getBootloaderVersionInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            pauseCCThreadIfNecessary(oCCThreadHandling)

            Dim returnDict As Dictionary(Of clsConnectedControlboxInfo, String)

            SyncLock padlock
                ' Only the boxes in the caller's list are forwarded, together with the ByRef
                ' result dictionary.
                returnDict = MyBase.getBootloaderVersionInfo(lstConnectedControlboxInfo, dictBootloaderVersion)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return returnDict
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function getBootloaderVersionInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strBootloaderVersion As String = "") As String
            Dim strReturn As String = ""

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Single-box form: the string result and the ByRef version string both pass
                ' straight through.
                strReturn = MyBase.getBootloaderVersionInfo(oConnectedControlboxInfo, strBootloaderVersion)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return strReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function getVersionFromCB(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            ' Nothing gives the enum's default member, and the base call always overwrites it
            ' before the return.
            Dim oReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                oReturn = MyBase.getVersionFromCB
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function getVersionFromCBAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The per-box errors go into the ByRef dictionary, and a single
                ' enCommunicationErrors value is returned for the whole call.
                oReturn = MyBase.getVersionFromCBAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function getVersionFromCB(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Same as the list-wide version, but limited to the caller's list.
                oReturn = MyBase.getVersionFromCB(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function checkImageVersion(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bDongle As Boolean, ByVal bUseImageFileInfo As Boolean, ByVal bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors
            Dim oReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' bDongle, bUseImageFileInfo and bDownwardCompatibilityOnly are all passed to the
                ' base exactly as the caller gave them.
                oReturn = MyBase.checkImageVersion(bDongle, bUseImageFileInfo, bDownwardCompatibilityOnly)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function checkImageVersionAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The first base argument is fixed to True here instead of coming from the caller.
                ' Only bDownwardCompatibilityOnly and the ByRef error dictionary are
                ' caller-controlled.
                oReturn = MyBase.checkImageVersionAllConnectedControlboxList(True, bDownwardCompatibilityOnly, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function checkImageVersion(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' After the caller's list, a fixed True is passed in the base's second position,
                ' mirroring the list-wide overload above.
                oReturn = MyBase.checkImageVersion(lstConnectedControlboxInfo, True, bDownwardCompatibilityOnly, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        'Force all microcontrollers to REBOOT
        'Used for viewing Bootloader version information
        Public Function sendMCDRestartCMD() As enCommunicationErrors
            Dim oReturn As enCommunicationErrors = Nothing
            ' When IsUSB2LogicDriveConverterConnected is False, nothing is sent and the enum's
            ' default value is returned.
            If IsUSB2LogicDriveConverterConnected Then
                ' sendRestartBroadcast is called with PAUSEANDRESUME. This method takes no padlock
                ' and does not pause the thread itself.
                oReturn = sendRestartBroadcast(enCCThreadHandling.PAUSEANDRESUME)
                ' The broadcast's own return value is replaced, so whenever the converter is
                ' connected the result is enCommunicationErrors.Bootloader.
                oReturn = enCommunicationErrors.Bootloader
            End If

            Return oReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function loadBinaryBinImage(ByVal strPath As String) As enCommunicationErrors
            ' This and the save and build methods below work on the image through the base, with
            ' no pause, resume or padlock around them.
            Return readBinaryImage(strPath)
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function saveBinaryBinImage(ByVal strPath As String) As enCommunicationErrors
            Return saveBinaryImage(strPath)
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function buildBinaryBinImageAndSave(ByVal strPath As String, ByVal oController As ObjectData.IPSCreator, ByVal oFirmwarePlatform As ObjectData.enFirmwarePlatform, ByVal oFirmware As clsFirmware) As enCommunicationErrors
            ' This forwards the path, the controller, the firmware platform and the firmware
            ' object unchanged, and returns the base's error code.
            Return MyBase.buildBinaryImageAndSave(strPath, oController, oFirmwarePlatform, oFirmware)
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        ' Upgrade software image for a Specific Control Box attached to a particular Beacon
        Public Function downloadAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aDataWrite As Byte()) As enCommunicationErrors
            Dim sReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The raw bytes go to the base with no target box, so the base's default target
                ' applies.
                sReturn = MyBase.downloadAdaptiveImage(aDataWrite)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return sReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        ' Upgrade software image for a Specific Control Box attached to a particular Beacon
        Public Function downloadAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataWrite() As Byte, ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean) As enCommunicationErrors
            Dim sReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The per-box overload also forwards bCommit and bBeginParameterDownload, leaving
                ' the caller to choose whether this call commits or starts a parameter download.
                sReturn = MyBase.downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite, bCommit, bBeginParameterDownload)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return sReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        ' Upgrade firmware image for a connected Control Box contained in objConnectedControlboxInfo to a specific connected USB2LOGIC
        'Not suitable for upgrading all each control box attached to a particular USB2LOGIC...the design is based on barcode input
        'allowing qualification of a single control box per beacon
        Public Function downloadAdaptiveImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aDataWrite As Byte(), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim sReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' bSendConnect defaults to True when omitted. The per-box results come back
                ' through the ByRef error dictionary, and one overall code is returned.
                sReturn = MyBase.downloadAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return sReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        ' Upgrade firmware image for a connected Control Box contained in objConnectedControlboxInfo to a specific connected USB2LOGIC
        'Not suitable for upgrading all each control box attached to a particular USB2LOGIC...the design is based on barcode input
        'allowing qualification of a single control box per beacon
        Public Function downloadAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim sReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This is the same as the list-wide download, but only for the boxes in the
                ' caller's list. The same bSendConnect default and error dictionary apply.
                sReturn = MyBase.downloadAdaptiveImage(lstConnectedControlboxInfo, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return sReturn
        End Function

        '------------------------------------------------------------------------------------------------------------------------------------
        Public Function downloadVerifyAdaptiveImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aDataWrite As Byte(), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim sReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This is the verifying variant of the list-wide download, with the same
                ' arguments, lock and resume state as the plain version.
                sReturn = MyBase.downloadVerifyAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return sReturn
        End Function

    End Class
End Namespace
