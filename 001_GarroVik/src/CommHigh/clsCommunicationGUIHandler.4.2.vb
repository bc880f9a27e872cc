' Wraps controlbox operations so that GUI code can call them while a background communication
' thread is also in use. The operations cover image uploads and downloads, factory-image reads and
' verification, and reset, default and restart commands. Every public function here runs the same
' sequence: pause that thread as oCCThreadHandling asks, take padlock, call the matching overload
' that has no thread-handling argument, release the lock, then resume the thread in state
' Check4Alive. The only state these wrappers touch is padlock, which serialises them against any
' other code locking the same object. Whatever enCommunicationErrors value the inner call returns
' is handed back unchanged, and the optional per-controlbox error dictionaries are passed through
' as given.
Imports Garrovik.CommHigh
Imports Garrovik.CommHigh.clsCommunicationHandlerTypes

Namespace CommHigh
Partial Public Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler

        ' 2015-05-20
        ''' <summary>
        ''' uploads the factory default parameters to the controlbox
        ''' </summary>
        ''' <param name="intEPROMImageSize">receives the size of the image</param>
        ''' <returns>communication errors</returns>
        Public Overloads Function uploadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal intEPROMImageSize As Integer) As enCommunicationErrors
            ' The NoError start value is always overwritten inside the lock, so the caller only
            ' ever sees the inner call's result; the same holds for returnValue in every wrapper
            ' below.
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            ' The thread pause comes before padlock is taken and outside it. Every wrapper in this
            ' class keeps this order: pause, lock, call, unlock, resume.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' The lock covers only the inner call, so two GUI calls through these wrappers cannot
            ' run their controlbox traffic at the same time on this instance.
            SyncLock padlock
                ' Overload resolution picks the two-argument uploadFactoryImage, not this wrapper,
                ' because the enCCThreadHandling argument is missing. This is how every
                ' unqualified inner call in this class avoids calling itself.
                returnValue = uploadFactoryImage(oConnectedControlboxInfo, intEPROMImageSize)
            End SyncLock

            ' Resume happens after the lock is released and always passes Check4Alive, whatever
            ' state the thread was in before the pause. Every wrapper here resumes this way.
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2015-05-20
        Public Function uploadFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Same pause-lock-call-resume pattern as above, but the inner call works on the whole
            ' list of connected controlboxes rather than a single box.
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' dictDataRead and the error dictionary are ByRef here and handed on unchanged. If
                ' the inner call replaces either through a ByRef parameter, the caller's variable
                ' sees the new object. bSendConnect defaults to True when the caller omits it.
                returnValue = uploadFactoryImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function


        ''' <summary>
        ''' This overload has the same parameter list as
        ''' uploadFactoryImageAllConnectedControlboxList above, but forwards to the
        ''' uploadFactoryImage overload that takes the data dictionary, so the two may behave
        ''' differently.
        ''' </summary>
        Public Overloads Function uploadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Resolved by argument list to the four-argument uploadFactoryImage with a
                ' dictionary first. When the caller leaves out the error dictionary, Nothing is
                ' forwarded.
                returnValue = uploadFactoryImage(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2014-11-25
        Public Function readFactoryDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, ByRef aDataRead() As Byte) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' aDataRead is ByRef, so an array that the one-argument readFactoryDataFromCB
                ' assigns reaches the caller.
                returnValue = readFactoryDataFromCB(aDataRead)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2015-05-20
        Public Function readFactoryDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aDataReadPrototype() As Byte, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' aDataReadPrototype goes in by value alongside the result dictionary. The inner
                ' readFactoryDataFromCB decides how it is used; this wrapper passes it through
                ' untouched.
                returnValue = readFactoryDataFromCB(aDataReadPrototype, dictDataRead, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function
        ''' <summary>
        ''' Same as the previous wrapper but without a prototype array, so overload resolution picks
        ''' the two-argument readFactoryDataFromCB.
        ''' </summary>
        Public Function readFactoryDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Only dictDataRead and the optional error dictionary are forwarded; both stay
                ' ByRef through the call.
                returnValue = readFactoryDataFromCB(dictDataRead, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function
        ' 2014-11-05 ccu152-864  
        Public Overloads Function verifyFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' bCommit defaults to False when omitted, so a plain call only verifies unless the
                ' caller asks to commit.
                returnValue = verifyFactoryImage(aDataVerify, bCommit)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2014-10-30  ccu152-864  
        Public Function verifyFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Forwards all four values in order. With only the required arguments given, the
                ' call becomes verifyFactoryImageAllConnectedControlboxList(aDataVerify, False,
                ' True, Nothing).
                returnValue = verifyFactoryImageAllConnectedControlboxList(aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2014-11-05 ccu152-864  
        Public Overloads Function verifyFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The caller's list selects which controlboxes are verified. bCommit and
                ' bSendConnect keep their defaults of False and True unless given.
                returnValue = verifyFactoryImage(lstConnectedControlboxInfo, aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2014-11-12 ccu152-1132
        Public Function sendS0ResetCMDAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Only the optional error dictionary is forwarded; the inner call works out which
                ' controlboxes to address.
                returnValue = sendS0ResetCMDAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2016-03-02 CC-360  
        Public Function sendS0ResetCMD(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Same as the all-list reset wrapper above, but restricted to the controlboxes in
                ' lstConnectedControlboxInfo.
                returnValue = sendS0ResetCMD(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2017-03-17 CC-532
        Public Function sendS0DefaultAdaptiveAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' No controlbox list is passed, so the set of targets is whatever the inner
                ' all-list call uses.
                returnValue = sendS0DefaultAdaptiveAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2017-03-17 CC-532
        Public Function sendS0DefaultAdaptive(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Targets only the given list. The error dictionary is forwarded ByRef exactly as
                ' received.
                returnValue = sendS0DefaultAdaptive(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2016-12-12 CC-493
        ''' <summary>
        ''' send Restart Broadcast to all controlboxes without checking the Serialnumber
        ''' </summary>
        Public Function sendRestartBroadcast(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The parameterless sendRestartBroadcast takes no serial numbers or controlbox
                ' list, so nothing here narrows the target set.
                returnValue = sendRestartBroadcast()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function


        ''' <summary>
        ''' Download wrapper for the current controlbox. The caller sets three flags; two more are
        ''' fixed inside.
        ''' </summary>
        Public Overloads Function downloadImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, ByVal bUseImageFileInfo As Boolean) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The fourth and fifth arguments are fixed at False and True, so callers of this
                ' wrapper cannot change them. For example, bCommit=True,
                ' bBeginParameterDownload=False, bUseImageFileInfo=True becomes
                ' downloadImage(True, False, True, False, True).
                returnValue = downloadImage(bCommit, bBeginParameterDownload, bUseImageFileInfo, False, True)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2014-12-11
        Public Overloads Function downloadImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' MyBase is named, so the base class implementation runs even if this class
                ' declares an overload with the same signature. A fixed True is inserted as the
                ' third argument, between bBeginParameterDownload and
                ' bWriteDisplayedControlboxName.
                returnValue = MyBase.downloadImageAllConnectedControlboxList(bCommit, bBeginParameterDownload, True, bWriteDisplayedControlboxName, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ''' <summary>
        ''' List variant of the download. The controlboxes named in lstConnectedControlboxInfo are
        ''' the targets, and bWriteDisplayedControlboxName and bSendConnect both default to True.
        ''' </summary>
        Public Overloads Function downloadImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' As in the all-list wrapper, a fixed True is placed after
                ' bBeginParameterDownload, so the inner call receives seven arguments for the
                ' caller's six.
                returnValue = downloadImage(lstConnectedControlboxInfo, bCommit, bBeginParameterDownload, True, bWriteDisplayedControlboxName, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ''' <summary>
        ''' Single-controlbox download. Note that bWriteDisplayedControlboxName is last here, after
        ''' bUseImageFileInfo, unlike in the list variants.
        ''' </summary>
        Public Overloads Function downloadImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, ByVal bUseImageFileInfo As Boolean, Optional bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' A fixed False is inserted before bWriteDisplayedControlboxName. With defaults,
                ' the call becomes downloadImage(box, bCommit, bBeginParameterDownload,
                ' bUseImageFileInfo, False, True).
                returnValue = downloadImage(oConnectedControlboxInfo, bCommit, bBeginParameterDownload, bUseImageFileInfo, False, bWriteDisplayedControlboxName)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2015-05-20
        Public Overloads Function downloadImageAndVerify(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bUseImageFile As Boolean, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The second and third arguments are fixed at False and True. iVerifyImageSize is
                ' forwarded as given, defaulting to -1; its meaning is left to the inner call.
                returnValue = downloadImageAndVerify(bUseImageFile, False, True, iVerifyImageSize)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2016-03-01 CC-355
        Public Overloads Function downloadImageAndVerifyAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bUseImageFile As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Calls the base implementation directly with a fixed True after bUseImageFile.
                ' bSendConnect and the error dictionary are forwarded from the caller.
                returnValue = MyBase.downloadImageAndVerifyAllConnectedControlboxList(bUseImageFile, True, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2016-03-01 CC-355
        Public Overloads Function downloadImageAndVerify(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal bUseImageFile As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Same fixed True as the all-list variant, applied to the caller's list of
                ' controlboxes.
                returnValue = downloadImageAndVerify(lstConnectedControlboxInfo, bUseImageFile, True, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2016-09-21 CC-456
        ''' <summary>
        ''' download, verify and Versioncheck of Image
        ''' </summary>
        Public Overloads Function downloadVerifyVersionCheckOfImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, ByVal bUseImageFileInfo As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' All five values go straight to the base class in the order received. Nothing is
                ' fixed here, so bVerify and bVersioncheck alone decide which of the three steps
                ' in the summary run.
                returnValue = MyBase.downloadVerifyVersionCheckOfImage(bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, iVerifyImageSize)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2016-09-26 CC-456
        ''' <summary>
        ''' download, verify and Versioncheck of Image
        ''' </summary>
        Public Overloads Function downloadVerifyVersionCheckOfImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, ByVal bUseImageFileInfo As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Forwards the caller's flags unchanged to the base all-list version. bSendConnect
                ' defaults to True.
                returnValue = MyBase.downloadVerifyVersionCheckOfImageAllConnectedControlboxList(bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ' 2016-09-26 CC-456
        ''' <summary>
        ''' download, verify and Versioncheck of Image
        ''' </summary>
        Public Overloads Function downloadVerifyVersionCheckOfImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, ByVal bUseImageFileInfo As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Same as the previous wrapper but for the caller's list. The list is passed
                ' first, ahead of the flags.
                returnValue = MyBase.downloadVerifyVersionCheckOfImage(lstConnectedControlboxInfo, bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, bSendConnect, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ''' <summary>
        ''' Upload for the current controlbox with an explicit verify size; bDongle defaults to
        ''' False.
        ''' </summary>
        Public Overloads Function uploadImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal iVerifyImageSize As Integer, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Explicit MyBase call with the two values in caller order.
                returnValue = MyBase.uploadImage(iVerifyImageSize, bDongle)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ''' <summary>
        ''' Same upload without a size argument. The base one-argument overload handles that case
        ''' itself.
        ''' </summary>
        Public Overloads Function uploadImage(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Only bDongle is forwarded, so any size handling comes from the base
                ' uploadImage(Boolean) overload.
                returnValue = MyBase.uploadImage(bDongle)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

        ''' <summary>
        ''' Single-controlbox upload. Both optional values have defaults, bDongle False and
        ''' iVerifyImageSize -1, so a caller can give just the box.
        ''' </summary>
        Public Overloads Function uploadImage(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bDongle As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim returnValue As enCommunicationErrors = enCommunicationErrors.NoError

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Unqualified call, resolved by its three-argument signature starting with a
                ' controlbox info, so it does not re-enter this wrapper.
                returnValue = uploadImage(oConnectedControlboxInfo, bDongle, iVerifyImageSize)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return returnValue
        End Function

End Class
End Namespace
