Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.DataTypes.Modbus
Imports GarroVik.ObjectData
Imports GarroVik.Tools

Namespace CommHigh
    Partial Public NotInheritable Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler
#Region "Fields"

#End Region 'Fields

#Region "Public Methods"
#Region "General"

        ''' <summary>
        ''' Sends the SendIdentificationDrive command to all the connected Controlboxes after a Bus Collision.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        Public Overloads Function sendIdentificationDriveCMDAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' The lambda below captures this variable and writes it from a thread-pool thread.
            Dim iError As enCommunicationErrors = 0
            ' The check is paused before padlock is taken and resumed after it is released. A
            ' caller blocked on the lock has therefore already paused the check.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The task fills this local rather than the ByRef parameter because a Visual Basic
                ' lambda cannot use a ByRef parameter. After the wait the local is handed to the
                ' caller, so the caller's own dictionary is replaced, not added to.
                Dim dictErrors As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
                ' Wait returns False after 300000 ms (five minutes). The task is not cancelled, so
                ' the lock is then held until it has finished. A True result means the task has
                ' finished, and its write to iError is visible on this thread.
                Dim oTask As Task = Task.Run(Sub() iError = MyBase.sendIdentificationDriveCMDAllConnectedControlboxList(dictErrors, lstConnectedControlboxInfo))
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    ' -255 is the code this class returns when the five-minute wait runs out. It
                    ' replaces the value the task set.
                    iError = CType(-255, enCommunicationErrors)
                End If
                ' This also runs after a timeout. The task has finished by then, so the caller
                ' gets all entries it added.
                dictConnectedControlboxInfoWithErrors = dictErrors
            End SyncLock

            ' This is reached after a timeout as well, with -255 already in iError. Resume always
            ' passes Check4Alive, whatever the state was before the pause.
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Sends the SendIdentificationDrive command.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="oConnectedControlboxInfo">in one to one communication - the connected control box info.</param>
        Public Overloads Function sendIdentificationDriveCMD(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This uses the same wait-and-timeout pattern as the list-wide identification
                ' call, with no error dictionary for a single box.
                Dim oTask As Task = Task.Run(Sub() iError = MyBase.sendIdentificationDriveCMD(oConnectedControlboxInfo))
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' CMD restart
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        Public Overloads Function sendRestartDeviceCMD(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Only the first connected control box is addressed. The call runs inline, with no
                ' five-minute limit.
                iError = MyBase.sendRestartDeviceCMD(FirstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Calls the Send s0Reset Function for all Connected Controlboxes or for the given ConnectedControlBoxList
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">
        ''' Dictionary with keys as failed Controlbox info and values as ErrorCode. Can be Empty if no error occurred. 
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">If not Nothing then use only the given ConnectedControlboxInfos</param>
        Public Overloads Function sendS0ResetCMDAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' There is no Task.Run here, so the base overload runs on the caller's thread with
                ' no five-minute limit. The ByRef dictionary goes straight through because no
                ' lambda is involved. The call binds to the base overload because a dictionary
                ' cannot fill the enCCThreadHandling parameter of this class's overload.
                iError = sendS0ResetCMDAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        Public Overloads Function sendS0DefaultAdaptiveAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This runs inline like the s0 reset above and binds to the base overload that
                ' takes the dictionary and list. The caller's ByRef dictionary is passed straight
                ' through.
                iError = sendS0DefaultAdaptiveAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Sends the IdentificationDrive (BFU) and DeviceInfo command (App) or only Identification (Ionas) to ALL FW Instances in a loop
        ''' to find out which Controlbox still is busy.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        Public Overloads Function ResolveBusCollision(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This calls the parameterless base overload inline with no timeout. The lock is
                ' held and the check stays paused for as long as the base call takes.
                iError = ResolveBusCollision()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        Public Overloads Function sendRestartBroadcast(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This calls the parameterless base overload inline with no timeout, so the lock
                ' and the pause last as long as the base call.
                iError = sendRestartBroadcast()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        Public Overloads Function sendResolveCollision(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This calls the parameterless base overload inline with no timeout, so the lock
                ' and the pause last as long as the base call.
                iError = sendResolveCollision()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

#End Region ' "General"

#Region "Download"

        ''' <summary>
        ''' Downloads the Firmware File in the RAM
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bCommit">Indicates if Commit shall be sent.</param>
        ''' <param name="bBeginParameterDownload">Indicates if Parameter Download finished</param>
#If GUI_FLASH_PROGRESS Then
        ' left out of the build: CalcFlashProgress and the response message it reads are held by no file of the repo
        Public Overloads Function downloadImage(oCCThreadHandling As enCCThreadHandling, bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                If Not Task.Run(Sub()
                                    ' CalcFlashProgress runs inside the task, so its time counts
                                    ' toward the five minutes. Its return value becomes the
                                    ' result, so a download error reaches the caller only as
                                    ' CalcFlashProgress passes it on.
                                    iError = MyBase.downloadImage(FirstConnectedControlboxInfo, bCommit, bBeginParameterDownload, bUseImageFileInfo)
                                    ' check for messages with 'flash successful' and display them to the user

                                    iError = CalcFlashProgress(iError, _oResponseMessage) ' also checks commit response
                                End Sub).Wait(TimeSpan.FromMilliseconds(300000)) Then
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function
#End If

        ''' <summary>
        ''' Downloads a FW Update Message Block to all Controlboxes in the dictionary
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bCommit">Indicates if Commit shall be sent.</param>
        ''' <param name="bBeginParameterDownload">Indicates if Parameter Download finished</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">
        ''' Dictionary with keys as failed Controlbox info and values as ErrorCode. Can be Empty if no error occurred. 
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">If not Nothing then use only the given ConnectedControlboxInfos</param>
#If GUI_FLASH_PROGRESS Then
        ' left out of the build: CalcFlashProgress and the response message it reads are held by no file of the repo
        Public Overloads Function downloadImageAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, bCommit As Boolean, bBeginParameterDownload As Boolean, Optional bWriteDisplayedControlboxName As Boolean = True, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                Dim dictErrors As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
                Dim oTask As Task = Task.Run(Sub()
                                    ' This follows the single-box download pattern: the
                                    ' flash-progress check runs within the five-minute wait and
                                    ' its result replaces iError. Per-box errors collect in the
                                    ' local dictErrors.
                                    iError = MyBase.downloadImageAllConnectedControlboxList(bCommit, bBeginParameterDownload, bWriteDisplayedControlboxName, bSendConnect, dictErrors, lstConnectedControlboxInfo)

                                    ' check for messages with 'flash successful' and display them to the user
                                    iError = CalcFlashProgress(iError, _oResponseMessage) ' also checks commit response
                                End Sub)
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    iError = CType(-255, enCommunicationErrors)
                End If
                dictConnectedControlboxInfoWithErrors = dictErrors
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function
#End If

        ''' <summary>
        ''' Downloads a FW Update Message Block.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bCommit">Indicates if Commit shall be sent.</param>
        ''' <param name="bBeginParameterDownload">If file shoudl be downloaded directyl after SendBeginParamDL (if False,BEginParamDL will not be sent)</param>
#If GUI_FLASH_PROGRESS Then
        ' left out of the build: CalcFlashProgress and the response message it reads are held by no file of the repo
        Public Overloads Function downloadImage(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo, bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean, Optional bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                If Not Task.Run(Sub()
                                    ' The control box info is passed through; the
                                    ' parameterless-target overload above uses
                                    ' FirstConnectedControlboxInfo instead.
                                    iError = MyBase.downloadImage(oConnectedControlboxInfo, bCommit, bBeginParameterDownload, bUseImageFileInfo, bWriteDisplayedControlboxName)

                                    ' check for messages with 'flash successful' and display them to the user
                                    iError = CalcFlashProgress(iError, _oResponseMessage) ' also checks commit response
                                End Sub).Wait(TimeSpan.FromMilliseconds(300000)) Then
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function
#End If

        ''' <summary>
        ''' Downloads a FW Update Message Block from the RAM to the FLASH and verifies it.
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' </summary>
#If GUI_FLASH_PROGRESS Then
        ' left out of the build: CalcFlashProgress and the response message it reads are held by no file of the repo
        Public Overloads Function downloadImageAndVerify(oCCThreadHandling As enCCThreadHandling, bUseImageFile As Boolean, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                If Not Task.Run(Sub()
                                    ' There is no error dictionary here, unlike the list-wide
                                    ' variant; any failure shows only in the returned code. A size
                                    ' of -1 is passed on unchanged when the caller omits it.
                                    iError = MyBase.downloadImageAndVerify(bUseImageFile, iVerifyImageSize)

                                    ' check for messages with 'flash successful' and display them to the user
                                    iError = CalcFlashProgress(iError, _oResponseMessage) ' also checks commit response
                                End Sub).Wait(TimeSpan.FromMilliseconds(300000)) Then
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function
#End If

        ''' <summary>
        ''' Downloads a FW Update Message Block in the RAM.
        ''' There is no verify image, nor block by block image download with this method.
        ''' Only for Reconnect Scripts/ FW Update all downstream & App.
        ''' Can be reinvestigated whether it makes sense to be the general implementation in future.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">
        ''' Dictionary with keys as failed Controlbox info and values as ErrorCode. Can be Empty if no error occurred. 
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">If not Nothing then use only the given ConnectedControlboxInfos</param>
#If GUI_FLASH_PROGRESS Then
        ' left out of the build: CalcFlashProgress and the response message it reads are held by no file of the repo
        Public Overloads Function downloadImageAndVerifyAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, bUseImageFile As Boolean, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                Dim dictErrors As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
                If Not Task.Run(Sub()
                                    ' Per-box failures collect in dictErrors. bSendConnect
                                    ' defaults to True and is passed on as given.
                                    iError = MyBase.downloadImageAndVerifyAllConnectedControlboxList(bUseImageFile, bSendConnect, dictErrors, lstConnectedControlboxInfo)

                                    ' check for messages with 'flash successful' and display them to the user
                                    iError = CalcFlashProgress(iError, _oResponseMessage) ' also checks commit response
                                End Sub).Wait(TimeSpan.FromMilliseconds(300000)) Then
                    iError = CType(-255, enCommunicationErrors)
                End If
                dictConnectedControlboxInfoWithErrors = dictErrors
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function
#End If

        ''' <summary>
        ''' Uses the selected Firmware File for Downloading.
        ''' Checks if the Download of the File was successful by one or the other way. Reads Back and compares the whole image, or compares the versions of the file and the flash.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bVerify">Set if verification is to be performed</param>
        ''' <param name="bVersioncheck">Set if version check is to be performed (downgrading blocked)</param>
        ''' <param name="bDownwardCompatibilityOnly">currently only used for control box firmware</param>
#If GUI_FLASH_PROGRESS Then
        ' left out of the build: CalcFlashProgress and the response message it reads are held by no file of the repo
        Public Overloads Function downloadVerifyVersionCheckOfImage(oCCThreadHandling As enCCThreadHandling, bVerify As Boolean, bVersioncheck As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                If Not Task.Run(Sub()
                                    iError = MyBase.downloadVerifyVersionCheckOfImage(bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, iVerifyImageSize)

                                    ' check for messages with 'flash successful' and display them to the user
                                    iError = CalcFlashProgress(iError, _oResponseMessage) ' also checks commit response
                                End Sub).Wait(TimeSpan.FromMilliseconds(300000)) Then
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function
#End If

        ''' <summary>
        ''' Uses the selected Firmware File for Downloading for ALL FW Instances in a loop
        ''' Checks if the Download of the File was successful by one or the other way. Reads Back and compares the whole image, or compares the versions of the file and the flash.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bVerify">Set if verification is to be performed</param>
        ''' <param name="bVersioncheck">Set if version check is to be performed (downgrading blocked)</param>
        ''' <param name="bDownwardCompatibilityOnly">currently only used for control box firmware</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">
        ''' Dictionary with keys as failed Controlbox info and values as ErrorCode. Can be Empty if no error occurred.
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">If not Nothing then use only the given ConnectedControlboxInfos</param>
#If GUI_FLASH_PROGRESS Then
        ' left out of the build: CalcFlashProgress and the response message it reads are held by no file of the repo
        Public Overloads Function downloadVerifyVersionCheckOfImageAllConnectedControlboxList(
            oCCThreadHandling As enCCThreadHandling,
            bVerify As Boolean,
            bVersioncheck As Boolean,
            bUseImageFileInfo As Boolean,
            bDownwardCompatibilityOnly As Boolean,
            Optional bSendConnect As Boolean = True,
            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
            Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                Dim dictErrors As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
                If Not Task.Run(Sub()
                                    ' On a timeout, dictErrors may hold entries for only some of
                                    ' the boxes. The caller receives it anyway, below.
                                    iError = MyBase.downloadVerifyVersionCheckOfImageAllConnectedControlboxList(bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, bSendConnect, dictErrors, lstConnectedControlboxInfo)

                                    ' check for messages with 'flash successful' and display them to the user
                                    iError = CalcFlashProgress(iError, _oResponseMessage) ' also checks commit response
                                End Sub).Wait(TimeSpan.FromMilliseconds(300000)) Then
                    iError = CType(-255, enCommunicationErrors)
                End If
                dictConnectedControlboxInfoWithErrors = dictErrors
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function
#End If

#End Region ' "Download"

#Region "Upload"

        ''' <summary>
        ''' Uploads the Firmware Image from the Flash
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bDongle">if dongle (app acts as dongle), it needs a special treatment</param>
        Public Overloads Function uploadImage(oCCThreadHandling As enCCThreadHandling, iVerifyImageSize As Integer, Optional bDongle As Boolean = False) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This targets FirstConnectedControlboxInfo and runs inline, without the
                ' five-minute limit the other single-box upload overloads apply.
                iError = MyBase.uploadImage(FirstConnectedControlboxInfo, iVerifyImageSize, bDongle)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Uploads the Firmware Image from the Flash. Reads the image size from the selected FTF File.
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bDongle">if dongle (app acts as dongle), it needs a special treatment</param>
        Public Overloads Function uploadImage(oCCThreadHandling As enCCThreadHandling, Optional bDongle As Boolean = False) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This uses the base overload that takes only bDongle; no control box info or
                ' image size is passed.
                Dim oTask As Task = Task.Run(Sub() iError = MyBase.uploadImage(FirstConnectedControlboxInfo, bDongle))
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Uploads the Firmware Image of one connected Controlbox from the Flash to the connected filesystem
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="bDongle">if dongle (app acts as dongle), it needs a special treatment</param>
        ''' <param name="iVerifyImageSize">ImageSize to verify (Default=Control box image size)</param>
        Public Overloads Function uploadImage(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bDongle As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The base call takes the size before bDongle, the reverse of this method's
                ' parameter order. -1 is passed unchanged when the caller omits the size.
                Dim oTask As Task = Task.Run(Sub() iError = MyBase.uploadImage(oConnectedControlboxInfo, iVerifyImageSize, bDongle))
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Uploads the Firmware Image from the Flash of all connected controlboxes
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">
        ''' Dictionary with keys as failed Controlbox info and values as ErrorCode. Can be Empty if no error occurred. 
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">If not Nothing then use only the given ConnectedControlboxInfos</param>
        Public Overloads Function uploadImageAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This runs inline, so dictDataRead and the error dictionary are passed ByRef
                ' straight through and no timeout applies.
                iError = uploadImageAllConnectedControlboxList(dictDataRead, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Uploads the LCL of one connected Controlbox from the Flash to the connected filesystem
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        Public Overloads Function uploadLCL(oCCThreadHandling As enCCThreadHandling, oController As IPSCreator) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The base uploadLCL receives only the controller here. The uploadAndParseLCL
                ' overload also passes a control box info.
                Dim oTask As Task = Task.Run(Sub() iError = MyBase.uploadLCL(oController, FirstConnectedControlboxInfo))
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Uploads the LCL of one connected Controlbox from the Flash to the connected filesystem (Single Device Connection)
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        Public Overloads Function uploadLCLAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, oController As IPSCreator, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional bIgnoreCBSizeCheck As Boolean = False, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This runs inline, so the ByRef dictionaries are passed straight through and no
                ' five-minute limit applies. bIgnoreCBSizeCheck defaults to False.
                iError = uploadLCLAllConnectedControlboxList(oController, dictDataRead, bIgnoreCBSizeCheck, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

        ''' <summary>
        ''' Uploads and parses LCL right away after uploading.
        ''' </summary>
        Public Overloads Function uploadAndParseLCL(oCCThreadHandling As enCCThreadHandling, oController As IPSCreator, oFWPlatform As EFirmwareFamily, oFirmware As clsFirmware) As enCommunicationErrors
            ' This has no initial value but is always assigned inside the lock before it is
            ' returned.
            Dim iError As enCommunicationErrors
            ' This overload does not pause; the overload it calls pauses and resumes itself. That
            ' overload takes padlock again, which does not block because the same thread already
            ' holds it.
            SyncLock padlock
                ' This binds to the overload that takes a control box info, with
                ' FirstConnectedControlboxInfo as the target, so only the first connected box is
                ' read and parsed.
                iError = uploadAndParseLCL(oCCThreadHandling, oController, FirstConnectedControlboxInfo, oFWPlatform, oFirmware)
            End SyncLock

            Return iError
        End Function

        ''' <summary>
        ''' Uploads and parses LCL right away after uploading.
        ''' </summary>
        Public Overloads Function uploadAndParseLCL(oCCThreadHandling As enCCThreadHandling, oController As IPSCreator, oConnectedControlboxInfo As clsConnectedControlboxInfo, oFWPlatform As EFirmwareFamily, oFirmware As clsFirmware) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' This is the same upload as uploadLCL, but aimed at the given box. Its result
                ' decides whether parsing follows.
                Dim oTask As Task = Task.Run(Sub() iError = MyBase.uploadLCL(oController, oConnectedControlboxInfo))
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    iError = CType(-255, enCommunicationErrors)
                End If

                'parse the lcl file
                If iError = 0 Then
                    ' Parsing runs on the caller's thread inside the lock and is not covered by
                    ' the five-minute limit. The last argument is passed as Nothing.
                    iError = parseLCL(oController, oFWPlatform, oFirmware, Nothing)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

#End Region ' "Upload"

        ''' <summary>
        ''' Verifies the transferred image
        ''' </summary>
        ''' <param name="oCCThreadHandling">
        ''' Argument contains the info about the CC Thread state handling. If the CC Thread shall be
        ''' paused, the Flag that sending was paused will be set inside here.
        ''' </param>
        Public Overloads Function verifyImage(oCCThreadHandling As enCCThreadHandling, Optional bCommit As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim iError As enCommunicationErrors = 0
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' bCommit defaults to False and iVerifyImageSize to -1; both are passed on
                ' unchanged.
                Dim oCommitError As Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors
                Dim oTask As Task = Task.Run(Sub() iError = MyBase.verifyImage(FirstConnectedControlboxInfo, oCommitError, bCommit, False, iVerifyImageSize))
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    iError = CType(-255, enCommunicationErrors)
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return iError
        End Function

#End Region ' "Public Methods"


    End Class
End Namespace
