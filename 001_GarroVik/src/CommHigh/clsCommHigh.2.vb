' Runs controlbox communication operations for GUI callers. Each public method of
' clsCommunicationGUIHandler takes an enCCThreadHandling value, passes it to
' pauseCCThreadIfNecessary, runs the matching operation while holding padlock, then calls
' resumeCCThreadIfNecessary with enConnectionState.Check4Alive and returns the result. The pause
' step runs before the lock is taken and the resume step after it is released, so neither runs
' inside padlock. A few entry points also pass the result to playSound, and one reads calibration
' data back to compare it. clsCommHigh holds the session data and a clsCommunicationBaseHelper
' built for itself, and passes itself or that helper to getInstance to reach the connection check
' thread and the GUI and CMD handlers.
Namespace CommHigh

	Partial Public Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler

        ''' <summary>
        ''' Tells a wrapper how to treat the connection check thread. The same value goes to both
        ''' pauseCCThreadIfNecessary and resumeCCThreadIfNecessary, so one argument controls both
        ''' the step before the locked call and the step after it.
        ''' </summary>
        Public Enum enCCThreadHandling
            NONE = 0
            PAUSEANDRESUME = 1
            [RESUME] = 2
            PAUSE = 3
        End Enum


#Region "Write Calibration Data"

        ''' <summary>
        ''' Writes raw calibration bytes to every connected controlbox through the overload that has
        ''' no thread-handling parameter. The overall code is returned, and per-box failures come
        ''' back through the optional ByRef dictionary.
        ''' </summary>
        Public Function writeHWCalibDataAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, aHWCalibData() As Byte, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            ' Called before padlock is acquired, so any waiting done while handling the connection
            ' check thread happens outside the lock.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock serialises this call against every other wrapper in the class, so only one
            ' communication operation runs at a time through these entry points.
            SyncLock padlock
                eReturn = writeHWCalibDataAllConnectedControlboxList(aHWCalibData, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            ' Every wrapper passes Check4Alive here, whichever operation just ran.
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Same sequence as the all-boxes write, but only the controlboxes in
        ''' lstConnectedControlboxInfo are written.
        ''' </summary>
        Public Function writeHWCalibData(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), aHWCalibData() As Byte, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = writeHWCalibData(lstConnectedControlboxInfo, aHWCalibData, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function


        ''' <summary>
        ''' Merges the given calibration string with the pattern and writes the result, without a
        ''' box list or an error dictionary.
        ''' </summary>
        Public Function mergeAndWriteHWCalibData(oCCThreadHandling As enCCThreadHandling, strHWCalibDataString As String, strHWCalibDataMergePattern As String) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' MyBase is required. This class declares its own two-string
                ' mergeAndWriteHWCalibData further down, and that overload calls back into this
                ' method. An unqualified call would resolve to it and loop between the two
                ' overloads until the stack overflows.
                eReturn = MyBase.mergeAndWriteHWCalibData(strHWCalibDataString, strHWCalibDataMergePattern)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Merge-and-write for all connected controlboxes. Per-box results are returned through the
        ''' optional ByRef dictionary.
        ''' </summary>
        Public Function mergeAndWriteHWCalibDataAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, strHWCalibDataString As String, strHWCalibDataMergePattern As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = mergeAndWriteHWCalibDataAllConnectedControlboxList(strHWCalibDataString, strHWCalibDataMergePattern, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Merge-and-write limited to lstConnectedControlboxInfo, with per-box errors returned as
        ''' in the all-boxes variant.
        ''' </summary>
        Public Function mergeAndWriteHWCalibData(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), strHWCalibDataString As String, strHWCalibDataMergePattern As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = mergeAndWriteHWCalibData(lstConnectedControlboxInfo, strHWCalibDataString, strHWCalibDataMergePattern, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Unlike the other wrappers, this one takes only padlock and never touches the connection
        ''' check thread. The merged text is returned through the ByRef strMergedHWCalibDataString.
        ''' </summary>
        Public Function mergeHWCalibData(strHWCalibDataString As String, strUploadedHWCalibData As String, strHWCalibDataMergePattern As String, ByRef strMergedHWCalibDataString As String) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors

            SyncLock padlock

                ' MyBase is needed because this method has exactly the same signature as the base
                ' one. Without it, the call would invoke this method again and never return.
                eReturn = MyBase.mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibData, strHWCalibDataMergePattern, strMergedHWCalibDataString)

            End SyncLock

            Return eReturn
        End Function


        ''' <summary>
        ''' Always pauses and resumes around the write by way of the string overload. The returned
        ''' code goes to playSound and is then returned unchanged.
        ''' </summary>
        Public Function writeHWCalibDataTable(sHWCalibData As String) As enCommunicationErrors

            Dim eReturn As enCommunicationErrors
            eReturn = writeHWCalibData(enCCThreadHandling.PAUSEANDRESUME, sHWCalibData)
            playSound(eReturn)
            Return eReturn
        End Function

        ''' <summary>
        ''' Reads the calibration table back from the controlbox and checks it against the expected
        ''' text. A mismatch becomes EXCEPTION_HWCALIBDATA_DOWNLOAD_COMPARE_FAILED.
        ''' </summary>
        Public Function compareUploadHWCalibDataTable(strHWCalibDataTable As String) As enCommunicationErrors

            Dim eReturn As enCommunicationErrors = Nothing
            Dim sUploadedHWCalibDataTable As String = ""

            ' The read uses PAUSEANDRESUME and fills sUploadedHWCalibDataTable through its ByRef
            ' argument.
            eReturn = readHWCalibData(enCCThreadHandling.PAUSEANDRESUME, sUploadedHWCalibDataTable, False)

            ' The comparison runs only when the read returns the enum's zero value. Any other code
            ' is returned as it is, so a failed read is never reported as a compare mismatch.
            If eReturn = Nothing Then

                ' Both sides are upper-cased first, so the comparison ignores case. For example,
                ' "0a1f" and "0A1F" count as equal, while any difference in length, spacing or
                ' characters sets the compare error.
                If strHWCalibDataTable.ToUpper <> sUploadedHWCalibDataTable.ToUpper Then

                    eReturn = enCommunicationErrors.EXCEPTION_HWCALIBDATA_DOWNLOAD_COMPARE_FAILED

                End If
            End If

            Return eReturn
        End Function

        ''' <summary>
        ''' Two-string convenience overload that always uses PAUSEANDRESUME and then calls
        ''' playSound. It reaches the enum-first overload above, which calls the base
        ''' implementation.
        ''' </summary>
        Public Function mergeAndWriteHWCalibData(strHWCalibDataString As String, strHWCalibDataMergePattern As String) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors
            eReturn = mergeAndWriteHWCalibData(enCCThreadHandling.PAUSEANDRESUME, strHWCalibDataString, strHWCalibDataMergePattern)
            playSound(eReturn)
            Return eReturn
        End Function


        ''' <summary>
        ''' Adds playSound to the lock-only merge above. Like that merge, it leaves the connection
        ''' check thread alone; the merged string flows back through the ByRef argument.
        ''' </summary>
        Public Function mergeHWCalibData1(strHWCalibDataString As String, strUploadedHWCalibData As String, strHWCalibDataMergePattern As String, ByRef strMergedHWCalibDataString As String) As enCommunicationErrors

            Dim eReturn As enCommunicationErrors

            eReturn = mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibData, strHWCalibDataMergePattern, strMergedHWCalibDataString)

            playSound(eReturn)

            Return eReturn

        End Function
#End Region


        ''' <summary>
        ''' Reads the build number of the default connection into the ByRef intBuildNr. The inner
        ''' call resolves to the one-argument overload.
        ''' </summary>
        Public Function readBuildNr(oCCThreadHandling As enCCThreadHandling, ByRef intBuildNr As Integer) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = readBuildNr(intBuildNr)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Reads build numbers from all connected controlboxes into dictBuildNr, keyed by box.
        ''' Failures per box go into the optional error dictionary.
        ''' </summary>
        Public Function readBuildNrAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, ByRef dictBuildNr As Dictionary(Of clsConnectedControlboxInfo, Integer), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = readBuildNrAllConnectedControlboxList(dictBuildNr, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function


        ''' <summary>
        ''' Same as the all-boxes read, but only the boxes in lstConnectedControlboxInfo are read.
        ''' </summary>
        Public Function readBuildNr(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictBuildNr As Dictionary(Of clsConnectedControlboxInfo, Integer), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = readBuildNr(lstConnectedControlboxInfo, dictBuildNr, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Uploads diagnosis data and builds a single clsDiagnosisDataFile, returned through the
        ''' ByRef argument. oController is passed through unchanged.
        ''' </summary>
        Public Function uploadAndGenerateDiagnosisData(oCCThreadHandling As enCCThreadHandling, oController As ObjectData.IPSCreator, ByRef oDiagnosisData As Garrovik.ObjectData.clsDiagnosisDataFile) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = uploadAndGenerateDiagnosisData(oController, oDiagnosisData)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Takes no box list. It passes ConnectedControlboxInfoList instead, read while padlock is
        ''' held, so the boxes covered are whatever that property yields at that moment.
        ''' </summary>
        Public Function uploadAndGenerateDiagnosisData(oCCThreadHandling As enCCThreadHandling, oController As ObjectData.IPSCreator, ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, Garrovik.ObjectData.clsDiagnosisDataFile), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = MyBase.uploadAndGenerateDiagnosisData(oController, ConnectedControlboxInfoList, dictDiagnosisData, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Same as the all-boxes diagnosis upload, but only for the caller's list. Results are
        ''' keyed by box in dictDiagnosisData.
        ''' </summary>
        Public Function uploadAndGenerateDiagnosisData(oCCThreadHandling As enCCThreadHandling, oController As ObjectData.IPSCreator, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, Garrovik.ObjectData.clsDiagnosisDataFile), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = MyBase.uploadAndGenerateDiagnosisData(oController, lstConnectedControlboxInfo, dictDiagnosisData, dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function


        ''' <summary>
        ''' The dictionary created on the next line is replaced by the locked call's result, so the
        ''' caller receives exactly what MyBase.getCBIDData returns. bIgnoreSecurity defaults to
        ''' False and is passed through.
        ''' </summary>
        Public Function getCBIDData(oCCThreadHandling As enCCThreadHandling, bReadOut As Boolean, Optional bIgnoreSecurity As Boolean = False) As Dictionary(Of clsConnectedControlboxInfo, List(Of CBCommunicationDataElement.IDataElement))
            Dim dictReturn As New Dictionary(Of clsConnectedControlboxInfo, List(Of CBCommunicationDataElement.IDataElement))

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                dictReturn = MyBase.getCBIDData(bReadOut, bIgnoreSecurity)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return dictReturn
        End Function

        ''' <summary>
        ''' Restricts the ID-data read to lstConnectedControlboxInfo. The returned dictionary maps
        ''' each box to its list of data elements.
        ''' </summary>
        Public Function getCBIDData(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), bReadOut As Boolean, Optional bIgnoreSecurity As Boolean = False) As Dictionary(Of clsConnectedControlboxInfo, List(Of CBCommunicationDataElement.IDataElement))
            Dim dictReturn As New Dictionary(Of clsConnectedControlboxInfo, List(Of CBCommunicationDataElement.IDataElement))

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                dictReturn = getCBIDData(lstConnectedControlboxInfo, bReadOut, bIgnoreSecurity)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return dictReturn
        End Function




        ''' <summary>
        ''' Despite its shorter name, this method forwards to getFaultEntriesData without a box list
        ''' and returns that call's list in place of the empty one created first.
        ''' </summary>
        Public Function getFaultEntries(oCCThreadHandling As enCCThreadHandling, bReadOut As Boolean, Optional bIgnoreSecurity As Boolean = False) As List(Of CBCommunicationDataElement.IDataElement)
            Dim lstReturn As New List(Of CBCommunicationDataElement.IDataElement)

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                lstReturn = getFaultEntriesData(bReadOut, bIgnoreSecurity)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return lstReturn
        End Function

        ''' <summary>
        ''' Fault-entry read limited to lstConnectedControlboxInfo. All entries come back as one
        ''' flat list rather than one list per box.
        ''' </summary>
        Public Function getFaultEntriesData(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), bReadOut As Boolean, Optional bIgnoreSecurity As Boolean = False) As List(Of CBCommunicationDataElement.IDataElement)
            Dim lstReturn As New List(Of CBCommunicationDataElement.IDataElement)

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                lstReturn = getFaultEntriesData(lstConnectedControlboxInfo, bReadOut, bIgnoreSecurity)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return lstReturn
        End Function

        ''' <summary>
        ''' Switches to parametrization test mode. Per-box errors are returned through the optional
        ''' ByRef dictionary.
        ''' </summary>
        Public Function setParametrizationTestMode(oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = MyBase.setParametrizationTestMode(dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Same operation, but it passes Nothing for the error dictionary, so only the overall code
        ''' reaches the caller.
        ''' </summary>
        Public Function setParametrizationTestMode(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = MyBase.setParametrizationTestMode(Nothing)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Passes the adapter-interface setting from the ControlBoxXCP enumeration through
        ''' unchanged inside the usual pause, lock and resume sequence.
        ''' </summary>
        Public Function sendBridgeCommand(oCCThreadHandling As enCCThreadHandling, enableDisable As Communication.ControlBoxXCP.EnumCMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = sendBridgeCommand(enableDisable)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' Returns a Boolean rather than an error code. False stays the value only until the locked
        ''' call assigns its result.
        ''' </summary>
        Public Function checkTestDevices(oCCThreadHandling As enCCThreadHandling) As Boolean
            Dim bReturn As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                bReturn = checkTestDevices()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bReturn
        End Function

        ''' <summary>
        ''' Sends the bootloader command inside the usual pause, lock and resume sequence.
        ''' </summary>
        Public Function sendGotoBootloaderCommand(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = sendGotoBootloaderCommand()
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

        ''' <summary>
        ''' bReconnectAfterFlash defaults to False and is passed to the base method as given.
        ''' </summary>
        Public Function sendKillIDCodeBootloaderCommand(oCCThreadHandling As enCCThreadHandling, Optional bReconnectAfterFlash As Boolean = False) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = Nothing

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                eReturn = MyBase.sendKillIDCodeBootloaderCommand(bReconnectAfterFlash)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturn
        End Function

    End Class

    ''' <summary>
    ''' Entry object that owns the session data and the communication helper and provides access to
    ''' the communication singletons through getInstance.
    ''' </summary>
    Public Class clsCommHigh

        ''' <summary>
        ''' Written only through the private SessionData setter, which the constructor uses.
        ''' </summary>
        Private oSessionDataObject As ObjectData.ISessionData = Nothing
        ''' <summary>
        ''' Written only through the private CommunicationHelper setter, which the constructor uses.
        ''' </summary>
        Private oCommunicationHelper As clsCommunicationBaseHelper = Nothing


        ''' <summary>
        ''' SessionData is assigned before the helper is created, so the instance handed to
        ''' clsCommunicationBaseHelper already carries its session data.
        ''' </summary>
        Public Sub New(oSessionData As ObjectData.ISessionData)
            SessionData = oSessionData
            CommunicationHelper = New clsCommunicationBaseHelper(Me)

        End Sub

        ''' <summary>
        ''' The private setter means only code inside clsCommHigh can replace the helper; within
        ''' this class, only the constructor does.
        ''' </summary>
        Friend Property CommunicationHelper() As clsCommunicationBaseHelper
            Get
                Return oCommunicationHelper
            End Get
            Private Set(value As clsCommunicationBaseHelper)
                oCommunicationHelper = value
            End Set
        End Property

        Friend Property SessionData() As ObjectData.ISessionData
            Get
                Return oSessionDataObject
            End Get
            Private Set(ByVal Value As ObjectData.ISessionData)
                oSessionDataObject = Value
            End Set
        End Property


        ''' <summary>
        ''' Each read calls getInstance again with this clsCommHigh; the property itself stores no
        ''' reference.
        ''' </summary>
        Public ReadOnly Property ConnectionCheckThread() As clsConnectionCheckThread
            Get
                Return clsConnectionCheckThread.getInstance(Me)
            End Get
        End Property

        ''' <summary>
        ''' The GUI and CMD handler properties both pass the same CommunicationHelper to their
        ''' getInstance calls.
        ''' </summary>
        Public ReadOnly Property CommunicationGUIHandler() As clsCommunicationGUIHandler
            Get
                Return clsCommunicationGUIHandler.getInstance(CommunicationHelper)
            End Get
        End Property

        Public ReadOnly Property CommunicationCMDHandler() As clsCommunicationCMDHandler
            Get
                Return clsCommunicationCMDHandler.getInstance(CommunicationHelper)
            End Get
        End Property


    End Class


End Namespace
