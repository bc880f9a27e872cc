' Provides GUI-facing wrappers for these controlbox operations: ID-data writes, bootloader and
' parametrization info reads, global parameter image sizes, dongle handling and HS touch parameter
' transfer. Almost every public method runs the same sequence. It calls pauseCCThreadIfNecessary
' with the caller's enCCThreadHandling, holds the shared padlock around one call to a same-named
' overload that takes an explicit controlbox target, calls resumeCCThreadIfNecessary with
' enConnectionState.Check4Alive, and returns the inner result. Single-target variants aim at
' FirstConnectedControlboxInfo, while the AllConnectedControlboxList variants forward optional
' target lists and error collections. The exceptions are the dongle check and format methods,
' which can return before any pause, and parametrizeDongleVersionCheck, which makes two inner
' calls under one lock.
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication

Namespace CommHigh
Partial Public NotInheritable Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler

    ''' <summary>
    ''' Hands aDataWrite and the ID selector oCBID to the low-level write for the first connected
    ''' controlbox and returns that call's Integer unchanged. aDataWrite is ByRef, so if the inner
    ''' parameter is ByRef too, a replaced array reaches the caller.
    ''' </summary>
    Public Overloads Function writeIDDataLowLevel(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                ByVal oCBID As Base.DataTypes.ECBIDData, _
                                                ByRef aDataWrite() As Byte) As Integer

        Dim iRes As Integer = 0

        ' The pause is issued outside padlock and the resume after leaving it, so the lock covers
        ' only the device call. Every wrapper in this file keeps this pause, lock, call, unlock,
        ' resume order.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        ' All wrappers here lock the same padlock, so at most one of these device calls runs at a
        ' time across threads. SyncLock releases it even if the inner call throws.
        SyncLock padlock
            ' Binds to the overload whose first parameter is a clsConnectedControlboxInfo, not
            ' back to this method, because FirstConnectedControlboxInfo is not an
            ' enCCThreadHandling. The property is read while padlock is held.
            iRes = writeIDDataLowLevel(FirstConnectedControlboxInfo, oCBID, aDataWrite)
        End SyncLock

        ' Every wrapper resumes with Check4Alive whatever the inner result was, so a failed write
        ' resumes in the same state as a successful one.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRes
    End Function

    ''' <summary>
    ''' Fan-out form of writeIDDataLowLevel that returns one Int32 per controlbox, keyed by
    ''' clsConnectedControlboxInfo, as built by the inner overload.
    ''' lstConnectedControlboxInfoWithErrors is ByVal, so the callee cannot hand back a new list. A
    ''' caller that wants the failing controlboxes must pass its own instance rather than the
    ''' default Nothing.
    ''' </summary>
    Public Overloads Function writeIDDataLowLevelAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                          ByVal oCBID As Base.DataTypes.ECBIDData,
                                                                          ByRef aDataWrite() As Byte,
                                                                          Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing
                                                                          ) As Dictionary(Of clsConnectedControlboxInfo, System.Int32)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        Dim _dictLengthReadData As Dictionary(Of clsConnectedControlboxInfo, Int32)
        SyncLock padlock
            _dictLengthReadData = writeIDDataLowLevelAllConnectedControlboxList(oCBID, aDataWrite, lstConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return _dictLengthReadData
    End Function

    ''' <summary>
    ''' Counterpart of writeIDDataLowLevel that yields an enCommunicationErrors code instead of an
    ''' Integer. The target is always the first connected controlbox.
    ''' </summary>
    Public Overloads Function writeIDData( _
                                        ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal oCBID As Base.DataTypes.ECBIDData, _
                                        ByRef aDataWrite() As Byte _
                                        ) As enCommunicationErrors

        pauseCCThreadIfNecessary(oCCThreadHandling)

        Dim eCommErrorCode As enCommunicationErrors

        SyncLock padlock
            eCommErrorCode = writeIDData(FirstConnectedControlboxInfo, oCBID, aDataWrite)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' dictConnectedControlboxInfoWithErrors is ByRef, unlike the error list of the low-level
    ''' fan-out. If the inner overload also takes it ByRef, it can assign a dictionary the caller
    ''' sees even when the caller passed Nothing. lstConnectedControlboxInfo is forwarded unchanged,
    ''' Nothing included.
    ''' </summary>
    Public Overloads Function writeIDDataAllConnectedControlboxList( _
                                        ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal oCBID As Base.DataTypes.ECBIDData, _
                                        ByRef aDataWrite() As Byte, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                                        Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                        ) As enCommunicationErrors

        pauseCCThreadIfNecessary(oCCThreadHandling)

        Dim eCommErrorCode As enCommunicationErrors

        SyncLock padlock
            eCommErrorCode = writeIDDataAllConnectedControlboxList(oCBID, aDataWrite, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' Returns the inner Boolean unchanged and delivers the bootloader text through the ByRef
    ''' sExtendedBootloaderInfo, always for the first connected controlbox.
    ''' </summary>
    Public Overloads Function readExtendedBootloaderInfo( _
                                ByVal oCCThreadHandling As enCCThreadHandling, _
                                ByRef sExtendedBootloaderInfo As String _
                                ) As Boolean

        Dim bRes As Boolean = False

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            bRes = readExtendedBootloaderInfo(FirstConnectedControlboxInfo, sExtendedBootloaderInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bRes
    End Function


    ''' <summary>
    ''' Gathers bootloader text per controlbox into dictExtendedBootloaderInfo. The result
    ''' dictionary and the error list are both ByRef and may be replaced by the inner call. The
    ''' single Boolean covers the whole set, so per-controlbox failures have to be read from
    ''' lstConnectedControlboxInfoWithErrors.
    ''' </summary>
    Public Overloads Function readExtendedBootloaderInfoAllConnectedControlboxList( _
                                ByVal oCCThreadHandling As enCCThreadHandling, _
                                ByRef dictExtendedBootloaderInfo As Dictionary(Of clsConnectedControlboxInfo, String), _
                                Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, _
                                Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                ) As Boolean

        Dim bRes As Boolean = False

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            bRes = readExtendedBootloaderInfoAllConnectedControlboxList(dictExtendedBootloaderInfo, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bRes
    End Function


    ''' <summary>
    ''' Here the caller names the controlbox, unlike most single-target wrappers in this file. The
    ''' text comes back through strParametrizationUserDateTimeInfo.
    ''' </summary>
    Public Overloads Function readParametrizationInfos( _
                                ByVal oCCThreadHandling As enCCThreadHandling, _
                                ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                ByRef strParametrizationUserDateTimeInfo As String _
                                ) As Boolean

        Dim bRes As Boolean = False

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            bRes = readParametrizationInfos(oConnectedControlboxInfo, strParametrizationUserDateTimeInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bRes
    End Function

    ''' <summary>
    ''' Forwards FirstConnectedControlboxInfo to the same inner read that the explicit-target
    ''' overload above uses, so both overloads differ only in how the target is chosen.
    ''' </summary>
    Public Overloads Function readParametrizationInfos( _
                               ByVal oCCThreadHandling As enCCThreadHandling, _
                               ByRef strParametrizationUserDateTimeInfo As String _
                               ) As Boolean

        Dim bRes As Boolean = False

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            bRes = readParametrizationInfos(FirstConnectedControlboxInfo, strParametrizationUserDateTimeInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bRes
    End Function

    ''' <summary>
    ''' Per-controlbox variant that fills dictParametrizationUserDateTimeInfo with one string per
    ''' controlbox. It uses the same ByRef error list and optional target list as
    ''' readExtendedBootloaderInfoAllConnectedControlboxList.
    ''' </summary>
    Public Overloads Function readParametrizationInfosAllConnectedControlboxList( _
                                    ByVal oCCThreadHandling As enCCThreadHandling, _
                                    ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String), _
                                    Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, _
                                    Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                    ) As Boolean
        Dim bRes As Boolean = False

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            bRes = readParametrizationInfosAllConnectedControlboxList(dictParametrizationUserDateTimeInfo, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return bRes
    End Function

    ''' <summary>
    ''' Returns the size for the first connected controlbox only. The inner call takes the flag
    ''' first and the controlbox second, the reverse of the usual target-first order in this file.
    ''' </summary>
    Public Overloads Function getGlobalParameterImageSizeFirstConnectedDevice( _
                                        ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal bReadEpromSizeFromCB As Boolean) As Integer

        Dim iRes As Integer = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            iRes = getGlobalParameterImageSize(bReadEpromSizeFromCB, FirstConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRes
    End Function

    ''' <summary>
    ''' Per-controlbox sizes without a caller-supplied target list.
    ''' </summary>
    Public Overloads Function getGlobalParameterImageSize( _
                                        ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal bReadEpromSizeFromCB As Boolean _
                                        ) As Dictionary(Of clsConnectedControlboxInfo, Integer)
        Dim dictRes As New Dictionary(Of clsConnectedControlboxInfo, Integer)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' CType gives Nothing a static List type, so the call binds to the
            ' dictionary-returning overload. A bare Nothing would also fit the
            ' clsConnectedControlboxInfo overload used above, making the call ambiguous.
            dictRes = getGlobalParameterImageSize(bReadEpromSizeFromCB, CType(Nothing, List(Of clsConnectedControlboxInfo)))
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictRes
    End Function

    ''' <summary>
    ''' Same as the overload above, but with the caller's own target list. Passing Nothing here
    ''' reaches the inner call exactly as the previous overload's typed Nothing does.
    ''' </summary>
    Public Overloads Function getGlobalParameterImageSize( _
                                        ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal bReadEpromSizeFromCB As Boolean, _
                                        ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) _
                                        ) As Dictionary(Of clsConnectedControlboxInfo, Integer)

        Dim dictRes As New Dictionary(Of clsConnectedControlboxInfo, Integer)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dictRes = getGlobalParameterImageSize(bReadEpromSizeFromCB, lstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictRes
    End Function

    ''' <summary>
    ''' Returns the Integer size for the first connected controlbox through
    ''' readGlobalParameterImageSize. Unlike getGlobalParameterImageSizeFirstConnectedDevice, it
    ''' takes no bReadEpromSizeFromCB flag.
    ''' </summary>
    Public Overloads Function readGlobalParameterSizeImageFirstConnectedDevice( _
                                        ByVal oCCThreadHandling As enCCThreadHandling) As Integer

        Dim iRes As Integer = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            iRes = readGlobalParameterImageSize(FirstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return iRes
    End Function

    ''' <summary>
    ''' Queries every controlbox in ConnectedControlboxInfoList instead of passing Nothing as
    ''' getGlobalParameterImageSize does.
    ''' </summary>
    Public Overloads Function readGlobalParameterImageSize( _
                                        ByVal oCCThreadHandling As enCCThreadHandling _
                                        ) As Dictionary(Of clsConnectedControlboxInfo, Integer)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        Dim dictRes As Dictionary(Of clsConnectedControlboxInfo, Integer)

        SyncLock padlock
            ' ConnectedControlboxInfoList is read inside the lock, so the targets are the ones
            ' listed when padlock is held.
            dictRes = readGlobalParameterImageSize(ConnectedControlboxInfoList)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictRes
    End Function

    ''' <summary>
    ''' The caller-chosen list is forwarded as is. A Nothing list is not swapped for
    ''' ConnectedControlboxInfoList as in the overload above.
    ''' </summary>
    Public Overloads Function readGlobalParameterImageSize( _
                                        ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, Integer)

        pauseCCThreadIfNecessary(oCCThreadHandling)

        Dim dictRes As Dictionary(Of clsConnectedControlboxInfo, Integer)

        SyncLock padlock
            dictRes = readGlobalParameterImageSize(lstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dictRes
    End Function

    ''' <summary>
    ''' Returns the inner result only when three gates pass: legacy device detection is on, dongle
    ''' support is reported, and neither a multi-device system nor a multi-device-capable first
    ''' controlbox is present. Any failing gate returns False at once, before the pause, so no pause
    ''' and resume pair runs on those paths. bFastMode is only forwarded.
    ''' </summary>
    Public Overloads Function checkIsDongleConnected(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bFastMode As Boolean) As Boolean

        Dim bRes As Boolean = False

        ' Both "no dongle" and "check not applicable" produce False, so callers cannot tell them
        ' apart from the return value.
        If LegacyDeviceDetection = False Then

            Return False

        ElseIf CBCommunicationObject.ControlBox.ControlboxVersionInfo.DongleSupport = False Then

            ' Dongle support comes from CBCommunicationObject.ControlBox, not from the first
            ' connected controlbox info that the next condition reads.
            Return False

        ElseIf IsMultiDeviceSystemConnected OrElse FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport = True Then

            ' OrElse short-circuits, so FirstConnectedControlboxInfo is dereferenced only when
            ' IsMultiDeviceSystemConnected is False. A multi-device-capable first controlbox is
            ' refused even when it is the only one connected.
            Return False
        Else
            ' Only this branch touches the CC thread and padlock.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                bRes = checkIsDongleConnected(FirstConnectedControlboxInfo, bFastMode)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRes
        End If

    End Function

    ''' <summary>
    ''' Formats the dongle on the first connected controlbox. Unlike checkIsDongleConnected, it does
    ''' not consult LegacyDeviceDetection. Refusals return WarningDoNotExecute without pausing the
    ''' CC thread.
    ''' </summary>
    Public Overloads Function formatDongle(ByVal oCCThreadHandling As enCCThreadHandling) _
                                                                    As enCommunicationErrors
        Dim eCommErrorCode As enCommunicationErrors = 0

        If CBCommunicationObject.ControlBox.ControlboxVersionInfo.DongleSupport = False Then

            Return enCommunicationErrors.WarningDoNotExecute
        End If
        ' Example: with IsMultiDeviceSystemConnected False and the first controlbox reporting
        ' MultiDeviceSupport True, the method returns WarningDoNotExecute and
        ' formatDongle(FirstConnectedControlboxInfo) is never reached.
        If IsMultiDeviceSystemConnected OrElse FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport = True Then

            Return enCommunicationErrors.WarningDoNotExecute
        Else

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eCommErrorCode = formatDongle(FirstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eCommErrorCode
        End If
    End Function

    ''' <summary>
    ''' The gates match the overload above and still read CBCommunicationObject and
    ''' FirstConnectedControlboxInfo. Only the format itself is aimed at oConnectedControlboxInfo.
    ''' </summary>
    Public Overloads Function formatDongle(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) _
                                                                    As enCommunicationErrors
        Dim eCommErrorCode As enCommunicationErrors = 0

        If CBCommunicationObject.ControlBox.ControlboxVersionInfo.DongleSupport = False Then

            Return enCommunicationErrors.WarningDoNotExecute
        End If
        If IsMultiDeviceSystemConnected OrElse FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport = True Then

            Return enCommunicationErrors.WarningDoNotExecute
        Else

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eCommErrorCode = formatDongle(oConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eCommErrorCode
        End If
    End Function

    ''' <summary>
    ''' The four flags and iVerifyImageSize are forwarded in order, and the default of -1 passes
    ''' through as is. Unlike the dongle check and format methods, this one has no support or
    ''' multi-device gates, so the pause and lock always happen.
    ''' </summary>
    Public Overloads Function parametrizeDongle( _
                                ByVal oCCThreadHandling As enCCThreadHandling, _
                                ByVal bCommit As Boolean, _
                                ByVal bVerifyDongleData As Boolean, _
                                ByVal bVerifyEpromImage As Boolean, _
                                ByVal bUseImageFile As Boolean, _
                                Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = parametrizeDongle(FirstConnectedControlboxInfo, bCommit, bVerifyDongleData, bVerifyEpromImage, bUseImageFile, iVerifyImageSize)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function


    ''' <summary>
    ''' Runs an optional image version check and then a committed parametrization, both inside one
    ''' padlock section, so no other wrapper's device call can run between them. bVerify drives both
    ''' of parametrizeDongle's verification flags, and no image size is passed.
    ''' </summary>
    Public Overloads Function parametrizeDongleVersionCheck( _
                                        ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal bVerify As Boolean, _
                                        ByVal bVersioncheck As Boolean, _
                                        ByVal bUseImageFileInfo As Boolean, _
                                        ByVal bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors


        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' checkImageVersion receives True as its second argument. With bVersioncheck False the
            ' code stays 0 and this step is skipped.
            If bVersioncheck Then eCommErrorCode = checkImageVersion(FirstConnectedControlboxInfo, True, bUseImageFileInfo, bDownwardCompatibilityOnly)
            ' Example: bVersioncheck True with a nonzero code from checkImageVersion returns that
            ' code without calling parametrizeDongle. With bVersioncheck False, parametrizeDongle
            ' always runs with bCommit True.
            If eCommErrorCode = 0 Then eCommErrorCode = parametrizeDongle(FirstConnectedControlboxInfo, True, bVerify, bVerify, bUseImageFileInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' Returns the inner version-info string and passes strConfigVersion through ByRef for the
    ''' first connected controlbox. Unlike the dongle check and format methods, it has no gates.
    ''' </summary>
    Public Overloads Function readAndGetConnectedDongleVersionInfo( _
                                    ByVal oCCThreadHandling As enCCThreadHandling, _
                                    ByRef strConfigVersion As String) As String

        Dim strRes As String = ""

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            strRes = readAndGetConnectedDongleVersionInfo(FirstConnectedControlboxInfo, strConfigVersion)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return strRes
    End Function

    ''' <summary>
    ''' Returns only an enCommunicationErrors code; no image data passes through this wrapper's
    ''' parameters.
    ''' </summary>
    Public Overloads Function readDongleDataImage( _
                                    ByVal oCCThreadHandling As enCCThreadHandling _
                                        ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = readDongleDataImage(FirstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' bCommit defaults to False and iVerifyImageSize to -1. Both reach the inner overload
    ''' unchanged, after bUseImageFileInfo.
    ''' </summary>
    Public Overloads Function verifyDongleParameterFileAndDongleData( _
                                    ByVal oCCThreadHandling As enCCThreadHandling, _
                                    ByVal bUseImageFileInfo As Boolean, _
                                    Optional ByVal bCommit As Boolean = False, _
                                    Optional ByVal iVerifyImageSize As Integer = -1 _
                                    ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = verifyDongleParameterFileAndDongleData(FirstConnectedControlboxInfo, bUseImageFileInfo, bCommit, iVerifyImageSize)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' oTouchParameter is ByRef, unlike in the download methods. If the inner parameter is also
    ''' ByRef, the caller's variable can receive what the upload writes into it.
    ''' </summary>
    Public Overloads Function uploadHSTouchParameter( _
                        ByVal oCCThreadHandling As enCCThreadHandling, _
                        ByRef oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter _
                            ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = uploadHSTouchParameter(FirstConnectedControlboxInfo, oTouchParameter)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' dictHSTouchParameter is ByRef and keyed by controlbox, so it can carry one touch parameter
    ''' set per controlbox. Failures are reported through the ByRef error dictionary and the single
    ''' returned code.
    ''' </summary>
    Public Overloads Function uploadHSTouchParameterAllConnectedControlboxList( _
                        ByVal oCCThreadHandling As enCCThreadHandling, _
                        ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter), _
                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                        Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                            ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = uploadHSTouchParameterAllConnectedControlboxList(dictHSTouchParameter, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function


    ''' <summary>
    ''' oTouchParameter is ByVal, so reassignment inside the inner call cannot reach the caller's
    ''' variable.
    ''' </summary>
    Public Overloads Function downloadHSTouchParameter( _
                        ByVal oCCThreadHandling As enCCThreadHandling, _
                        ByVal oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter _
                            ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = downloadHSTouchParameter(FirstConnectedControlboxInfo, oTouchParameter)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' Sends one oTouchParameter to every targeted controlbox, whereas the upload fan-out works
    ''' with a dictionary holding a value per controlbox.
    ''' </summary>
    Public Overloads Function downloadHSTouchParameterAllConnectedControlboxList( _
                        ByVal oCCThreadHandling As enCCThreadHandling, _
                        ByVal oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter, _
                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                        Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                            ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = downloadHSTouchParameterAllConnectedControlboxList(oTouchParameter, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function


    ''' <summary>
    ''' Calls the combined download-and-verify overload, so both steps run under a single hold of
    ''' padlock.
    ''' </summary>
    Public Overloads Function downloadAndVerifyHSTouchParameter( _
                        ByVal oCCThreadHandling As enCCThreadHandling, _
                        ByVal oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter _
                            ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = downloadAndVerifyHSTouchParameter(FirstConnectedControlboxInfo, oTouchParameter)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' Fan-out of the combined download and verify. Per-controlbox failures go to the ByRef error
    ''' dictionary, and the return is one overall code.
    ''' </summary>
    Public Overloads Function downloadAndVerifyHSTouchParameterAllConnectedControlboxList( _
                        ByVal oCCThreadHandling As enCCThreadHandling, _
                        ByVal oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter, _
                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                        Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                            ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = downloadAndVerifyHSTouchParameterAllConnectedControlboxList(oTouchParameter, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

    ''' <summary>
    ''' Verify-only counterpart for the first connected controlbox. It still goes through the same
    ''' pause and Check4Alive resume as the write paths.
    ''' </summary>
    Public Overloads Function verifyHSTouchParameter( _
                            ByVal oCCThreadHandling As enCCThreadHandling, _
                            ByVal oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter _
                            ) As enCommunicationErrors

        Dim eCommErrorCode As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            eCommErrorCode = verifyHSTouchParameter(FirstConnectedControlboxInfo, oTouchParameter)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return eCommErrorCode
    End Function

End Class
End Namespace
