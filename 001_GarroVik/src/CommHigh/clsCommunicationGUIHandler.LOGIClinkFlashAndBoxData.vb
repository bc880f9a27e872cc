' Wraps control-box operations for callers that must coordinate with a background thread. Each
' wrapper asks pauseCCThreadIfNecessary to pause that thread according to an enCCThreadHandling
' value, then runs one device operation inside SyncLock padlock, calls resumeCCThreadIfNecessary
' with a follow-up connection state, and returns the operation's result unchanged. Single-box
' variants target FirstConnectedControlboxInfo, and the AllConnectedControlboxList variants pass
' optional box lists and error collections through. Flashing, reconnecting and clearing resume
' with GotoDisconnect, and the rest resume with Check4Alive. checkLOGIClinkImageVersion and
' reconnectAfterFlashing never take padlock.
#Region "Imports"

Imports GarroVik.ObjectData
Imports GarroVik.Communication
Imports GarroVik.Communication.Accessory.LOGIClink
Imports GarroVik.Communication.Base.DataTypes

#End Region ' Imports

Namespace CommHigh


    Partial Public NotInheritable Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler


#Region "Interface HS, SQLDB"

#Region "Interface HS"
#End Region ' Interface HS
#End Region ' Interface HS, SQLDB

#Region "Control-Box Parameter..."

#Region "Verify HS-touch parameters (Centronic)..."
        ''' <summary>
        ''' Verifies touch parameters on several boxes. Only the thread-handling argument is used
        ''' here, and the other three go unchanged to the overload without it.
        ''' dictConnectedControlboxInfoWithErrors is optional and ByRef, so a caller that omits it
        ''' gets nothing back from whatever the inner overload writes. A Nothing box list is
        ''' forwarded as Nothing, and the inner overload decides what that selects.
        ''' </summary>
        Public Overloads Function verifyHSTouchParameterAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oTouchParameter As SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter _
                                                     , Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing _
                                                     , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                    ) As enCommunicationErrors

            ' Zero-valued default of enCommunicationErrors; the call inside the lock replaces it
            ' before the Return below.
            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            ' The pause is requested before padlock is acquired and the resume after it is
            ' released, so the lock covers only the device call itself; pauseCCThreadIfNecessary
            ' decides from oCCThreadHandling whether anything is actually paused.
            pauseCCThreadIfNecessary(oCCThreadHandling)
            ' padlock is shared by every locking wrapper in this class part, so at most one of
            ' these device operations runs at a time, whatever thread calls it.
            SyncLock padlock
                eReturnError = verifyHSTouchParameterAllConnectedControlboxList(oTouchParameter, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            ' Check4Alive is the state handed to the resume; the flashing and clearing wrappers
            ' further down pass GotoDisconnect instead, so copying one wrapper as a template for
            ' another must keep the right state.
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' Verify HS-touch parameters (Centronic)...

#Region "Verify LOGIClink-parameters..."

#Region "Check LLPD-VS-image-parameters..."

        ''' <summary>
        ''' Shadows hides every inherited member named checkLOGIClinkImageVersion from callers of
        ''' this class and republishes the one-argument form. Unlike its neighbours it neither
        ''' pauses the thread nor takes padlock, and it just returns the base result.
        ''' </summary>
        Public Shadows Function checkLOGIClinkImageVersion(ByVal oLogicLinkLLParameterDefinition As LOGIClinkLLParameterDefinition) As enCommunicationErrors
            Return MyBase.checkLOGIClinkImageVersion(oLogicLinkLLParameterDefinition)
        End Function

#End Region ' Check LLPD-VS-image-parameters...

#Region "Parameter-operations on devices..."

#Region "Clear parameter-layers..."
        ''' <summary>
        ''' Clears parameter layers: oParameterType picks the layer, and bAllLayerAbove and
        ''' bClearActiveLayer go untouched to the three-argument overload, which alone decides how
        ''' far the clear reaches. No control box is passed, unlike the upload and download
        ''' wrappers.
        ''' </summary>
        Public Overloads Function clearLayers(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EParameterLayers, ByVal bAllLayerAbove As Boolean, ByVal bClearActiveLayer As Boolean) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = clearLayers(oParameterType, bAllLayerAbove, bClearActiveLayer)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function

#End Region ' Clear parameter-layers...

#Region "Upload LOGIClink-parameter from device..."
        ''' <summary>
        ''' List upload. lstParameterList names the parameter IDs, and lstSingleParameterList
        ''' receives ID-to-bytes pairs by reference. ErrorPacketInfo is also ByRef, so the caller
        ''' sees whatever packet information the inner call stores.
        ''' </summary>
        Public Overloads Function uploadLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EParameterLayers, ByVal lstParameterList As List(Of Integer) _
                                                          , ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())) _
                                                          , ByRef ErrorPacketInfo As SPacketInfo _
                                                           ) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' The inner overload takes ErrorPacketInfo first and the box second, an order
                ' different from this public signature; that parameter shape is what selects it
                ' instead of this method.
                eReturnError = uploadLOGIClinkParameter(ErrorPacketInfo, FirstConnectedControlboxInfo, oParameterType, lstParameterList, lstSingleParameterList)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function

        ''' <summary>
        ''' Single-parameter upload: iParameterID selects one parameter and aSingleParameter
        ''' receives its raw bytes by reference. bFirstDeviceAccess has no default here, unlike
        ''' verifyLOGIClinkParameter, so every caller must state it.
        ''' </summary>
        Public Overloads Function uploadLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EParameterLayers, ByVal iParameterID As Integer _
                                                          , ByRef aSingleParameter As Byte() _
                                                          , ByRef ErrorPacketInfo As SPacketInfo _
                                                          , ByVal bFirstDeviceAccess As Boolean
                                                           ) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = uploadLOGIClinkParameter(ErrorPacketInfo, FirstConnectedControlboxInfo, oParameterType, iParameterID, aSingleParameter, bFirstDeviceAccess)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' Upload LOGIClink-parameter from device...

#Region "Verify LOGIClink-parameter..."
        ''' <summary>
        ''' Verifies ID/bytes pairs on the first connected box. With the defaults, a three-argument
        ''' call such as verifyLOGIClinkParameter(h, layer, list) becomes
        ''' MyBase.verifyLOGIClinkParameter(FirstConnectedControlboxInfo, layer, list, False, True).
        ''' </summary>
        Public Overloads Function verifyLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EParameterLayers _
                                                          , ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False _
                                                          , Optional ByVal bFirstDeviceAccess As Boolean = True _
                                                           ) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' The explicit MyBase pins the call to the base class implementation, so overload
                ' resolution cannot land back on a method declared in this class.
                eReturnError = MyBase.verifyLOGIClinkParameter(FirstConnectedControlboxInfo, oParameterType, lstSingleParameterList, bCommit, bFirstDeviceAccess)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' Verify LOGIClink-parameter...

#Region "Download LOGIClink-parameter to device..."

        ''' <summary>
        ''' Downloads a whole parameterization list to the first connected box. bCommit and bVerify
        ''' are both mandatory here and reach the base method in the same order.
        ''' </summary>
        Public Overloads Function downloadLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EParameterLayers _
                                                                  , ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())) _
                                                                  , ByVal bCommit As Boolean _
                                                                  , ByVal bVerify As Boolean _
                                                                   ) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = MyBase.downloadLOGIClinkParameter(FirstConnectedControlboxInfo, oParameterType, lstSingleParameterParameterization, bCommit, bVerify)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function

        ''' <summary>
        ''' Single-pair download: kvpSingleParameter carries one ID and its bytes. Unlike the list
        ''' overload, it returns ErrorPacketInfo by reference and takes bFirstAccess instead of
        ''' bVerify. The call below resolves to the overload that takes ErrorPacketInfo first rather
        ''' than to MyBase.
        ''' </summary>
        Public Overloads Function downloadLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EParameterLayers, ByVal kvpSingleParameter As KeyValuePair(Of Integer, Byte()) _
                                                                , ByRef ErrorPacketInfo As SPacketInfo _
                                                                , ByVal bCommit As Boolean _
                                                                , ByVal bFirstAccess As Boolean _
                                                                ) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = downloadLOGIClinkParameter(ErrorPacketInfo, FirstConnectedControlboxInfo, oParameterType, kvpSingleParameter, bCommit, bFirstAccess)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' Download LOGIClink-parameter to device...

#Region "Unset LOGIClink-parameter on device..."

        ''' <summary>
        ''' Unsets one parameter by ID in the chosen layer. It is declared without Overloads, and it
        ''' hands unsetParameter no control-box argument, only the packet info, layer, ID and the
        ''' two flags.
        ''' </summary>
        Public Function unsetLOGIClinkParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oParameterType As EParameterLayers, ByVal iParameterID As Integer _
                                                , ByRef ErrorPacketInfo As SPacketInfo, ByVal bFirstWrite As Boolean, ByVal bCommit As Boolean) As enCommunicationErrors

            pauseCCThreadIfNecessary(oCCThreadHandling)
            ' No initial value is given; the SyncLock body assigns it before the Return.
            Dim eReturnError As enCommunicationErrors
            SyncLock padlock
                eReturnError = unsetParameter(ErrorPacketInfo, oParameterType, iParameterID, bFirstWrite, bCommit)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function

#End Region ' Unset LOGIClink-parameter on device...
#End Region ' Parameter-operations on devices...
#End Region ' Verify LOGIClink-parameters...

#Region "Verify Powersupply-parameters..."
        ''' <summary>
        ''' Reads the first connected box's power-supply parameters into sPowerSupplyParameter,
        ''' which is passed by reference as a single string.
        ''' </summary>
        Public Overloads Function uploadPowerSupplyParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByRef sPowerSupplyParameter As String) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = MyBase.uploadPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function

        ''' <summary>
        ''' Writes sPowerSupplyParameter to the first connected box, passing oVersion along so the
        ''' base method receives both the text and its version.
        ''' </summary>
        Public Overloads Function downloadPowerSupplyParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = MyBase.downloadPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter, oVersion)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function

        ''' <summary>
        ''' Takes the same two inputs as downloadPowerSupplyParameter, so a download can be followed
        ''' by a verification using identical arguments.
        ''' </summary>
        Public Overloads Function verifyPowerSupplyParameter(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = MyBase.verifyPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter, oVersion)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' Verify Powersupply-parameters...

#Region "Flash..."

        ''' <summary>
        ''' Flashes firmware through the four-argument overload, which always receives True as its
        ''' second argument and clsCommunicationBaseHandler.FlashImageDeviceAutoDetect as the image
        ''' device. bReconnectAfterFlash and bBootloaderFlashing default to False.
        ''' </summary>
        Public Overloads Function flashFirmware(ByVal oCCThreadHandling As enCCThreadHandling _
                                      , Optional ByVal bReconnectAfterFlash As Boolean = False _
                                      , Optional ByVal bBootloaderFlashing As Boolean = False _
                                      ) As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            ' Unlike most wrappers, pause and resume are called only for PAUSE or PAUSEANDRESUME.
            ' Any other oCCThreadHandling value skips both calls, and flashing then runs with only
            ' padlock held. Or evaluates both comparisons, which has no side effect here.
            If ((oCCThreadHandling = enCCThreadHandling.PAUSE) Or (oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME)) Then
                pauseCCThreadIfNecessary(oCCThreadHandling)
            End If
            SyncLock padlock
                eReturnError = flashFirmware(bReconnectAfterFlash, True, clsCommunicationBaseHandler.FlashImageDeviceAutoDetect, bBootloaderFlashing)
            End SyncLock
            If ((oCCThreadHandling = enCCThreadHandling.PAUSE) Or (oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME)) Then
                ' This line is reached for both PAUSE and PAUSEANDRESUME with GotoDisconnect as
                ' the next state; what resumeCCThreadIfNecessary does for PAUSE is decided inside
                ' it.
                resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
            End If

            Return eReturnError
        End Function

        ''' <summary>
        ''' Returns the Long from the parameterless reconnectAfterFlashing, stored as lReturnPID. It
        ''' uses the same PAUSE/PAUSEANDRESUME gating as flashFirmware, but has no SyncLock, so
        ''' locking wrappers on other threads can run during the reconnect.
        ''' </summary>
        Public Overloads Function reconnectAfterFlashing(ByVal oCCThreadHandling As enCCThreadHandling) As Long

            Dim lReturnPID As Long

            If ((oCCThreadHandling = enCCThreadHandling.PAUSE) Or (oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME)) Then
                pauseCCThreadIfNecessary(oCCThreadHandling)

            End If
            lReturnPID = reconnectAfterFlashing()
            If ((oCCThreadHandling = enCCThreadHandling.PAUSE) Or (oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME)) Then
                resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
            End If

            Return lReturnPID
        End Function

#End Region ' Flash...

#Region "Drive-Statistics..."
        ''' <summary>
        ''' Clears drive statistics on the first connected box through the base method. The resume
        ''' targets GotoDisconnect, as do the fault-memory and logged-current clears below.
        ''' </summary>
        Public Overloads Function clearDriveStatistics(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim eReturnError As enCommunicationErrors
            SyncLock padlock
                eReturnError = MyBase.clearDriveStatistics(FirstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return eReturnError
        End Function

        ''' <summary>
        ''' Multi-box clear: the optional ByRef error dictionary and the optional box list are
        ''' forwarded to the overload without thread handling. A caller that omits the dictionary
        ''' learns the outcome only from the single returned value.
        ''' </summary>
        Public Overloads Function clearDriveStatisticsAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling _
                                                                    , Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing _
                                                                    , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                    ) As enCommunicationErrors

            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim eReturnError As enCommunicationErrors
            SyncLock padlock
                eReturnError = clearDriveStatisticsAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return eReturnError
        End Function
#End Region ' Drive-Statistics...

#Region "Clear Faultmemory..."
        ''' <summary>
        ''' Same shape as clearDriveStatistics: first connected box, base implementation, then
        ''' resume with GotoDisconnect.
        ''' </summary>
        Public Overloads Function clearFaultMemory(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim eReturnError As enCommunicationErrors
            SyncLock padlock
                eReturnError = MyBase.clearFaultMemory(FirstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return eReturnError
        End Function

        ''' <summary>
        ''' Runs the fault-memory clear through the overload without thread handling. The ByRef
        ''' dictionary is passed through so that overload can fill or replace it, and a Nothing box
        ''' list is left for that overload to interpret.
        ''' </summary>
        Public Overloads Function clearFaultMemoryAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling _
                                                                       , Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing _
                                                                       , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                       ) As enCommunicationErrors

            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim eReturnError As enCommunicationErrors
            SyncLock padlock
                eReturnError = clearFaultMemoryAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return eReturnError
        End Function
#End Region ' Clear Faultmemory...

#Region "Clear Logged Currents..."

        ''' <summary>
        ''' Clears logged currents on the first connected box through the base method and resumes
        ''' toward GotoDisconnect.
        ''' </summary>
        Public Overloads Function clearLoggedCurrents(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors

            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim eReturnError As enCommunicationErrors
            SyncLock padlock
                eReturnError = MyBase.clearLoggedCurrents(FirstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return eReturnError
        End Function

        ''' <summary>
        ''' Multi-box counterpart of clearLoggedCurrents, with the same optional ByRef dictionary
        ''' and box list and the same GotoDisconnect resume.
        ''' </summary>
        Public Overloads Function clearLoggedCurrentsAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling _
                                                                         , Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing _
                                                                         , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                         ) As enCommunicationErrors

            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim eReturnError As enCommunicationErrors
            SyncLock padlock
                eReturnError = clearLoggedCurrentsAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)

            Return eReturnError
        End Function
#End Region ' Clear Logged Currents...

#Region "Control-Box Communication Allowed Of Branding..."
        ''' <summary>
        ''' The function name serves as the return variable: it is preset to False and then
        ''' overwritten inside the lock with the base result for the first connected box. There is
        ''' no explicit Return.
        ''' </summary>
        Public Overloads Function isCBCommunicationAllowedOfBranding(ByVal oCCThreadHandling As enCCThreadHandling) As Boolean

            isCBCommunicationAllowedOfBranding = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                isCBCommunicationAllowedOfBranding = MyBase.isCBCommunicationAllowedOfBranding(FirstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        End Function

        ''' <summary>
        ''' Returns one Boolean and two optional ByRef lists, one for allowed boxes and one for
        ''' not-allowed boxes. How the overall Boolean is derived from individual boxes is decided
        ''' by the inner overload.
        ''' </summary>
        Public Overloads Function isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling _
                                                                                         , Optional ByRef lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                                         , Optional ByRef lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                                         , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                                        ) As Boolean

            ' Preset to False and replaced by the inner result inside the lock.
            isCBCommunicationAllowedOfBrandingAllConnectedControlboxList = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                isCBCommunicationAllowedOfBrandingAllConnectedControlboxList = isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(lstAllowedConnectedControlboxInfo, lstNotAllowedConnectedControlboxInfo, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        End Function
#End Region ' Control-Box Communication Allowed Of Branding...

#Region "Read metadata from control-box..."

#Region "read metadata from control-box..."
        ''' <summary>
        ''' This is the only Protected wrapper in the file and the only one that takes the target
        ''' box as an argument instead of using FirstConnectedControlboxInfo. lstMetadata is ByRef,
        ''' so uploadMetadataFromCB can hand back a new list.
        ''' </summary>
        Protected Function readMetadata(ByVal oCCThreadHandling As enCCThreadHandling _
                                          , ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo _
                                          , ByRef lstMetadata As List(Of GarroVik.ObjectData.clsMetadataElement) _
                                           ) _
            As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = uploadMetadataFromCB(oConnectedControlboxInfo, lstMetadata)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' read metadata from control-box...

#Region "read metadata from first connected CB..."
        ''' <summary>
        ''' Public counterpart of readMetadata fixed to FirstConnectedControlboxInfo. It calls
        ''' uploadMetadataFromCB directly rather than going through readMetadata, so pause, lock and
        ''' resume each happen exactly once.
        ''' </summary>
        Public Function readMetadataFirstConnectedControlbox(ByVal oCCThreadHandling As enCCThreadHandling _
                                                              , ByRef lstMetadata As List(Of GarroVik.ObjectData.clsMetadataElement) _
                                                               ) _
            As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = uploadMetadataFromCB(FirstConnectedControlboxInfo, lstMetadata)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' read metadata from first connected CB...

#Region "read metadata from all connected CBs..."
        ''' <summary>
        ''' Collects metadata per box into dictMetadata, keyed by clsConnectedControlboxInfo. Here
        ''' dictConnectedControlboxInfoWithErrors is ByVal, unlike the other multi-box wrappers, so
        ''' the caller sees only entries added to an instance it passed in; a reassignment inside
        ''' does not reach the caller.
        ''' </summary>
        Public Function readMetadataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling _
                                                               , ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of GarroVik.ObjectData.clsMetadataElement)) _
                                                               , Optional ByVal dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing _
                                                               , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                               ) _
            As enCommunicationErrors

            Dim eReturnError As enCommunicationErrors = CType(0, enCommunicationErrors)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                eReturnError = uploadMetadataFromCBAllConnectedControlboxList(dictMetadata, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return eReturnError
        End Function
#End Region ' read metadata from all connected CBs...

#End Region ' Read metadata from control-box...

#Region "Read / Write Interface (RW interface)"
        ''' <summary>
        ''' Reads the first connected box's displayed name into strCustomControlboxName by
        ''' reference. Assigning Nothing to a Boolean result gives False, which the base result then
        ''' replaces.
        ''' </summary>
        Public Overloads Function readDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strCustomControlboxName As String) As Boolean
            readDisplayedControlboxName = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                readDisplayedControlboxName = MyBase.readDisplayedControlboxName(FirstConnectedControlboxInfo, strCustomControlboxName)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Function

        ''' <summary>
        ''' Fills dictDisplayedControlboxName per box. The optional ByRef
        ''' lstConnectedControlboxInfoWithErrors holds box infos only, without error codes, unlike
        ''' the dictionaries used by the clearing wrappers.
        ''' </summary>
        Public Overloads Function readDisplayedControlboxNameAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String) _
                                                                              , Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                              , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                              ) As Boolean
            readDisplayedControlboxNameAllConnectedControlboxList = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                readDisplayedControlboxNameAllConnectedControlboxList = readDisplayedControlboxNameAllConnectedControlboxList(dictDisplayedControlboxName, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Function

        ''' <summary>
        ''' The whole base write-and-verify call runs under a single padlock acquisition, so no
        ''' other locking wrapper can interleave with its steps.
        ''' </summary>
        Public Overloads Function writeAndVerifyDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strCustomControlboxName As String) As Boolean
            writeAndVerifyDisplayedControlboxName = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                writeAndVerifyDisplayedControlboxName = MyBase.writeAndVerifyDisplayedControlboxName(FirstConnectedControlboxInfo, strCustomControlboxName)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Function

        ''' <summary>
        ''' Multi-box write-and-verify: one name is forwarded for all boxes the inner overload
        ''' selects, with the same optional ByRef box list as the multi-box read.
        ''' </summary>
        Public Overloads Function writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strDisplayedControlboxName As String _
                                                                                        , Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                                        , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                                        ) As Boolean
            writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList = writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Function

        ''' <summary>
        ''' Differs from writeAndVerifyDisplayedControlboxName only in calling the base
        ''' writeDisplayedControlboxName; the pause, lock and Check4Alive resume are identical.
        ''' </summary>
        Public Overloads Function writeDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strCustomControlboxName As String) As Boolean
            writeDisplayedControlboxName = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                writeDisplayedControlboxName = MyBase.writeDisplayedControlboxName(FirstConnectedControlboxInfo, strCustomControlboxName)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Function

        ''' <summary>
        ''' Multi-box counterpart of writeDisplayedControlboxName. It forwards the name, the
        ''' optional ByRef list and the optional box list unchanged, and resumes with Check4Alive.
        ''' </summary>
        Public Overloads Function writeDisplayedControlboxNameAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strDisplayedControlboxName As String _
                                                                                        , Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                                        , Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing _
                                                                                        ) As Boolean
            writeDisplayedControlboxNameAllConnectedControlboxList = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                writeDisplayedControlboxNameAllConnectedControlboxList = writeDisplayedControlboxNameAllConnectedControlboxList(strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        End Function


#End Region ' Read / Write Interface (RW interface)

#End Region ' Control-Box Parameter...

    End Class
End Namespace
