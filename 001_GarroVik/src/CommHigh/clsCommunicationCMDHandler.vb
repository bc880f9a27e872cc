' Exposes a command-style facade over clsCommunicationBaseHandler for driving connected control
' boxes. Nearly every public member does one of two things: it forwards to an inherited or sibling
' overload with FirstConnectedControlboxInfo filled in, or it hands an optional box list and a
' per-box error dictionary to the matching AllConnectedControlboxList routine of the base. A few
' members do work of their own: they pick a device class from the port type before opening the
' port, retry, log START/STOP under the CT-CMD tag, pump UI messages, or build ID and metadata
' summaries. All state used here lives in the base (FirstConnectedControlboxInfo,
' ConnectedControlboxInfoList, COMPorts, PortType, SessionData), and the single-box wrappers need
' a connect step to have set the first box.
Imports System.Threading
Imports System.Windows.Forms

Imports GarroVik.Communication.Accessory.LOGIClink
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore.clsXmlZipFileHandler
Imports GarroVik.Tools.Logging

Namespace CommHigh
    ''' <summary>
    ''' Sealed handler. Its only construction path takes a communication helper and passes it
    ''' straight to the base, and all session and port state it touches is inherited rather than
    ''' declared here.
    ''' </summary>
    Public NotInheritable Class clsCommunicationCMDHandler
        Inherits clsCommunicationBaseHandler

        ''' <summary>
        ''' A single slot shared by all instances of the class rather than one per handler; it holds
        ''' Nothing until something assigns it.
        ''' </summary>
        Private Shared oCommunicationHandler As clsCommunicationCMDHandler = Nothing

        Public Sub New(ByVal oCommunicationHelper As clsCommunicationBaseHelper)
            ' The helper goes to the base constructor untouched and no copy is kept in this class.
            ' Later code reaches it through the inherited CommunicationHelper property, as
            ' initBootloader does.
            MyBase.New(oCommunicationHelper)
        End Sub

#Region "End users only COMPort"

        ''' <summary>
        ''' Sets the COM port from CMD.
        ''' </summary>
        ''' <param name="strCOMPort">The COM port.</param>
        Public Sub setCOMPort(ByVal strCOMPort As String)
            ' Only stores the name in the inherited COMPort property. No availability check is
            ' made and nothing is opened here, so pair it with isCOMPortAvailable when the name
            ' comes from user input.
            COMPort = strCOMPort
        End Sub

        ''' <summary>
        ''' Checks if COM port is available over TAPI.
        ''' </summary>
        ''' <param name="strCOMPort">COM Port to check.</param>
        ''' <returns>True if COM port group is available-Otherwise False</returns>
        Public Overrides Function isCOMPortAvailable(ByVal strCOMPort As String) As Boolean
            'Get available COM ports usually initialized in FormActivated
            If COMPorts Is Nothing OrElse COMPorts.Count <= 0 Then acquireAvailableCOMPorts()
            ' By this point COMPorts was refilled through acquireAvailableCOMPorts only if it was
            ' Nothing or empty. A list that already holds entries is reused, so a port that
            ' appears after the first scan is not seen until COMPorts is emptied or set to
            ' Nothing. The lookup of strCOMPort itself is done by the base implementation.
            Return MyBase.isCOMPortAvailable(strCOMPort)
        End Function

        ''' <summary>
        ''' Checks if COM port is available over WMI.
        ''' </summary>
        ''' <param name="strCOMPort">COM Port to check.</param>
        ''' <returns>True if COM port group is available-Otherwise False</returns>
        Public Function isCOMPortAvailableWMI(ByVal strCOMPort As String) As Boolean
            'Get available COM ports usually initialized in FormActivated
            If COMPorts Is Nothing OrElse COMPorts.Count <= 0 Then acquireAvailableCOMPortsWMI()
            ' Same lazy fill as isCOMPortAvailable, but through acquireAvailableCOMPortsWMI. Both
            ' methods share the one COMPorts list, so whichever runs first decides which scan
            ' filled it, and the other will not rescan while the list is non-empty. The lookup
            ' calls MyBase.isCOMPortAvailable directly, which skips this class's override and its
            ' own fill step.
            Return MyBase.isCOMPortAvailable(strCOMPort)
        End Function

        Public Overloads Function setControlboxOfConnectedCBType() As Boolean
            ' Convenience overload bound to FirstConnectedControlboxInfo, which must be set. The
            ' overload below reads IsControlboxInitialized without a Nothing check, so an empty
            ' slot raises NullReferenceException.
            Return setControlboxOfConnectedCBType(FirstConnectedControlboxInfo)
        End Function
        ''' <summary>
        ''' Set parameter in SessionData Class from initialized ControlBoxCan class
        ''' </summary>
        ''' <exception cref="System.Exception">@@Fehler beim setzen der Gerätedaten</exception>
        Public Overloads Function setControlboxOfConnectedCBType(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            ' Starts as failure, so a box that is not initialized yields False without touching
            ' SessionData. Only an initialized box reaches setControlbox, whose result then
            ' decides the outcome.
            Dim bControlboxSetCorrectly As Boolean = False

            'only set parameters if controlbox was initialized correctly
            If oConnectedControlboxInfo.IsControlboxInitialized Then
                ' The device type comes from what the connected box reports, whereas
                ' setControlboxOfParameterfile takes it from the parameter file. The False flag is
                ' passed unchanged to SessionData.setControlbox.
                bControlboxSetCorrectly = SessionData.setControlbox(
                    oConnectedControlboxInfo.Controlbox.DeviceType, False)
            End If

            Return bControlboxSetCorrectly
        End Function

        ''' <summary>
        '''  Set parameter in SessionData Class from initialized ControlBoxCan class set correct as given in parameterfile, not as from the CB detected
        ''' </summary>
        ''' <exception cref="System.Exception">@@Fehler beim setzen der Gerätedaten</exception>
        Public Function setControlboxOfParameterfile() As Boolean
            ' Works without any connected box, because the device type is read from
            ' XmlZipFileHandler.ParameterFile. A parameter file must already be loaded there, and
            ' the result is whatever SessionData.setControlbox returns.
            Return SessionData.setControlbox(XmlZipFileHandler.ParameterFile.ControlboxTypeEn, False)
        End Function

        Public Overloads Function setFirmwareOfConnectedCBFWRevision() As Boolean
            ' Forwards to the overload below with FirstConnectedControlboxInfo and has the same
            ' non-Nothing requirement as setControlboxOfConnectedCBType.
            Return setFirmwareOfConnectedCBFWRevision(FirstConnectedControlboxInfo)
        End Function
        ''' <summary>
        ''' load an Firmware Revision and sets it to the session data.
        ''' </summary>
        Public Overloads Function setFirmwareOfConnectedCBFWRevision(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            ' False unless the box is initialized and SessionData.setFirmware accepts the
            ' revision. The value stored is the box's ComparableFormattedConfigRevision, passed
            ' with True as the second argument.
            Dim bFirmwareSetCorrectly As Boolean = False

            'only set parameters if controlbox was initialized correctly
            If oConnectedControlboxInfo.IsControlboxInitialized Then
                'Define Firmwareversion
                bFirmwareSetCorrectly = SessionData.setFirmware(oConnectedControlboxInfo.ComparableFormattedConfigRevision, True)
            End If

            Return bFirmwareSetCorrectly
        End Function

        Public Overloads Function setControlboxAndFirmwareOfConnectedCBType() As Boolean
            ' First-box shortcut. Like the other first-box wrappers, it dereferences
            ' FirstConnectedControlboxInfo in the callee, so a connect must have run before.
            Return setControlboxAndFirmwareOfConnectedCBType(FirstConnectedControlboxInfo)
        End Function
        Public Overloads Function setControlboxAndFirmwareOfConnectedCBType(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            Dim bSuccess As Boolean = False

            ' Order matters. The controlbox type is stored first, and the firmware revision only
            ' when that step returned True, so this path never writes a firmware revision into
            ' SessionData without a matching device type.
            bSuccess = setControlboxOfConnectedCBType(oConnectedControlboxInfo)
            ' AndAlso-style chaining written as two statements. For example, a box that is not
            ' initialized gives False at step one, and setFirmwareOfConnectedCBFWRevision is then
            ' never called, so no second initialization check runs.
            If bSuccess Then bSuccess = setFirmwareOfConnectedCBFWRevision(oConnectedControlboxInfo)

            Return bSuccess
        End Function

        ''' <summary>
        ''' Simplyfication function for call the two seperate function sequentially
        ''' </summary>
        Public Function setControlboxAndFirmwareOfParameterfile() As Boolean
            Dim bSuccess As Boolean = False

            ' Parameter-file twin of setControlboxAndFirmwareOfConnectedCBType. Both the type and
            ' the revision come from the loaded parameter file and none from the device.
            bSuccess = setControlboxOfParameterfile()
            ' The firmware is set from CBRevisionNrToCompareWithFirmwareRev only after the type
            ' step succeeded. If it fails, bSuccess turns False, even though the controlbox type
            ' is already stored in SessionData.
            If bSuccess Then bSuccess = SessionData.setFirmware(XmlZipFileHandler.ParameterFile.CBRevisionNrToCompareWithFirmwareRev, True)

            Return bSuccess
        End Function

#End Region

#Region "INIT"
        ''' <summary>
        ''' Initialize communication exists out of two phases
        ''' 1. initialize and open communication port
        ''' 2. initialize controllbox via bus detection using CAN ID
        ''' 3. initialize BL, checksum via BL findsBLVersion
        ''' 
        ''' Wrapper for initControlboxOpenPort
        ''' </summary>
        Public Overloads Function initControlboxOpenPort(Optional bFastMode As Boolean = False) As Boolean
            ' Delegates to the inherited three-argument overload with EDeviceClasses.None and
            ' False as the last two arguments, so the caller controls only bFastMode. Unlike
            ' connectControlbox, no device class is derived from PortType here.
            Return initControlboxOpenPort(bFastMode, EDeviceClasses.None, False)
        End Function
#End Region

#Region "Connect/Disconnect"

        ''' <summary>
        ''' Use control box initialized in Init Method to search on bus for connected device(s)<para />
        ''' if one device is found open communication port if closed<para />
        ''' if one / multiple devices found init as controlbox in new session
        ''' </summary>
        ''' <returns>COMM_OK = device connected and controlbox initialized</returns><para />
        ''' <remarks>Use control box initialized in Init Method to search on bus for connected device(s)<para />
        ''' if one device is found open communication port if closed<para />
        ''' if multiple devices are found init as controlbox in all given sessions<para />
        ''' &lt;overload nr1=1 nr2=2&gt; 
        ''' </remarks>
        Public Overloads Function connectControlbox(ByVal bFastMode As Boolean) As enCommunicationErrors
            ' Argument order flips here. This overload takes only bFastMode and calls the
            ' optional-parameter overload below with EDeviceClasses.None, which then derives the
            ' device class from PortType.
            Return connectControlbox(EDeviceClasses.None, bFastMode)
        End Function

        ''' <summary>
        ''' Use control box initialized in Init Method to search on bus for connected device(s)<para />
        ''' if one device is found open communication port if closed<para />
        ''' if one / multiple devices found init as controlbox in new session
        ''' </summary>
        ''' <returns>COMM_OK = device connected and controlbox initialized</returns><remarks>Use control box initialized in Init Method to search on bus for connected device(s)<para />
        ''' if one device is found open communication port if closed<para />
        ''' if multiple devices are found init as controlbox in all given sessions<para />
        ''' &lt;overload nr1=2 nr2=2&gt; 
        ''' </remarks>
        Public Overloads Function connectControlbox(
                Optional ByVal oDetectedDeviceEnumClass As EDeviceClasses = EDeviceClasses.None,
                Optional ByVal bFastMode As Boolean = False
            ) As enCommunicationErrors

            ' Stays OK on the reopen path. That path returns early on failure and never calls the
            ' base connect, so only the already-online branch can change this value.
            Dim oReturnCode As enCommunicationErrors = enCommunicationErrors.OK
            ' Each START entry is matched by a STOP entry at the end, except when
            ' initControlboxOpenPort fails: the method then returns before any STOP is logged, so
            ' the log shows an open START.
            clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "START", "CT-CMD")

            ' The null-conditional chain yields Nothing when FirstConnectedControlboxInfo or its
            ' Controlbox is Nothing, and If(..., False) turns that into False. A missing box
            ' therefore counts as offline and takes the open-port branch instead of throwing.
            If Not If(FirstConnectedControlboxInfo?.Controlbox?.IsOnline(), False) Then
                ' A device class supplied by the caller is kept; only None is replaced by a class
                ' inferred from the current PortType.
                If oDetectedDeviceEnumClass = EDeviceClasses.None Then
                    ' PortType is the inherited port selection. Its value at call time decides the
                    ' class, so changing the port type between connects changes the detection
                    ' class too.
                    Select Case PortType
                        Case EPortType.ETH : oDetectedDeviceEnumClass = EDeviceClasses.eETHCAN
                        Case EPortType.NETFLIX : oDetectedDeviceEnumClass = EDeviceClasses.eNETFLIX
                        ' This is a range case. Any PortType whose underlying value lies between
                        ' WiFi and BLE inclusive maps to eWiFi, so inserting or reordering enum
                        ' members in that span changes the routing here.
                        Case EPortType.WiFi To EPortType.BLE : oDetectedDeviceEnumClass = EDeviceClasses.eWiFi
                        ' Serial ports are the only type where bFastMode changes the class. True
                        ' selects eUSBMasterCAN and False selects eUSBMasterCANAdaptive, and the
                        ' adaptive class is also the fallback for every port type not listed.
                        Case EPortType.SERIALPORT : If bFastMode Then oDetectedDeviceEnumClass = EDeviceClasses.eUSBMasterCAN Else oDetectedDeviceEnumClass = EDeviceClasses.eUSBMasterCANAdaptive
                        Case Else : oDetectedDeviceEnumClass = EDeviceClasses.eUSBMasterCANAdaptive
                    End Select
                End If
                ' Any failure to open or detect maps to Error_NoControlboxDetected, whatever the
                ' cause. On success the method returns OK without calling
                ' MyBase.connectControlbox, so the base connect step only runs for a box that was
                ' already online.
                If Not initControlboxOpenPort(bFastMode, oDetectedDeviceEnumClass) Then
                    Return enCommunicationErrors.Error_NoControlboxDetected
                End If
            Else
                ' The box is already online, so only the first box is handed to the base connect,
                ' and its error code becomes the result and decides the STOP log status.
                oReturnCode = MyBase.connectControlbox(FirstConnectedControlboxInfo)
            End If

            ' This branch only picks the log status; the return value is oReturnCode either way.
            ' Failure is logged as ERROR/FAILURE under the same connectControlbox name and CT-CMD
            ' tag.
            If oReturnCode <> enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "STOP", "CT-CMD")
            End If

            Return oReturnCode
        End Function

        ''' <summary>
        ''' Initialize all connected devices(s) and add them to the given controlbox info list<para />
        ''' if one device is found open communication port if closed<para />
        ''' if multiple devices are found init as controlbox in all <paramref name="lstConnectedControlboxInfo">given sessions</paramref>
        ''' </summary>
        ''' <returns>COMM_OK = at least one device could be connected (not all must work) - see lstConnectedControlboxInfo for details</returns><remarks>
        ''' &lt;overload nr1=1 nr2=2&gt; 
        ''' </remarks>
        Public Overloads Function connectControlbox(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bFastMode As Boolean) As enCommunicationErrors
            ' Same flip as the box-less overload: EDeviceClasses.None is inserted between the box
            ' and bFastMode.
            Return connectControlbox(oConnectedControlboxInfo, EDeviceClasses.None, bFastMode)
        End Function

        ''' <summary>
        ''' Initialize all connected devices(s) and add them to the given controlbox info list<para />
        ''' if one device is found open communication port if closed<para />
        ''' if multiple devices are found init as controlbox in all <paramref name="lstConnectedControlboxInfo">given sessions</paramref>
        ''' </summary>
        ''' <returns>COMM_OK = at least one device could be connected (not all must work) - see lstConnectedControlboxInfo for details</returns><remarks>
        ''' &lt;overload nr1=2 nr2=2&gt; 
        ''' </remarks>
        Public Overloads Function connectControlbox(
                ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                Optional ByVal oDetectedDeviceEnumClass As EDeviceClasses = EDeviceClasses.None,
                Optional ByVal bFastMode As Boolean = False
            ) As enCommunicationErrors

            clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "START", "CT-CMD")

            ' Liveness here is the given box's IsControlboxAlive, not IsOnline as in the box-less
            ' overload. The port is reopened only when this box is not alive; otherwise it goes
            ' straight to the base connect.
            If Not oConnectedControlboxInfo.IsControlboxAlive Then
                ' Unlike the box-less overload, a None class is passed to initControlboxOpenPort
                ' as is, and no class is inferred from PortType.
                If Not initControlboxOpenPort(bFastMode, oDetectedDeviceEnumClass) Then
                    ' Returns before the START entry gets its STOP, as in the box-less overload.
                    Return enCommunicationErrors.Error_NoControlboxDetected
                End If
            End If

            ' Runs whenever the port step did not fail, including right after a successful reopen,
            ' so the given box always goes through the base connect here.
            Dim oReturnCode As enCommunicationErrors = MyBase.connectControlbox(oConnectedControlboxInfo)

            If oReturnCode <> enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "STOP", "CT-CMD")
            End If

            Return oReturnCode
        End Function

        Public Overloads Function connectControlboxAllConnectedControlboxList(ByVal bFastMode As Boolean) As enCommunicationErrors
            ' Calls connectControlbox with EDeviceClasses.None and bFastMode, so it follows the
            ' first-box path of the box-less overload exactly and takes no list.
            Return connectControlbox(EDeviceClasses.None, bFastMode)
        End Function

        Public Overloads Function disconnectControlbox(Optional ByVal bCloseCOMPort As Boolean = False) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("disconnectControlbox", "START", "CT-CMD")
            ' Blocks the calling thread for 250 ms before any disconnect work starts. On the UI
            ' thread the window does not respond for that time.
            Thread.Sleep(250)

            ' Nothing is passed as the list, so the set of boxes disconnected is decided by how
            ' the base treats a missing list. bCloseCOMPort is forwarded unchanged.
            Dim oReturnCode As enCommunicationErrors = MyBase.disconnectControlboxAllConnectedControlboxList(bCloseCOMPort, Nothing)

            If oReturnCode <> enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("disconnectControlbox", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
                ' On failure the base code is returned as is, after the ERROR/FAILURE STOP entry.
                Return oReturnCode
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("disconnectControlbox", "STOP", "CT-CMD")
                ' Returns the literal OK, which equals oReturnCode on this branch.
                Return enCommunicationErrors.OK
            End If
        End Function

        ''' <summary>
        ''' Disconnect controlboxes from session and close communication port
        ''' </summary>
        ''' <param name="bCloseCOMPort">True to disconnect controlbox and close communication port - False to disconnect control only close the port for future session</param>
        ''' <param name="lstConnectedControlboxInfo">List of controlbox to be disconnected from session</param>
        ''' <returns>Last enCommunicationErrors code</returns>
        Public Overloads Function disconnectControlboxAllConnectedControlboxList(ByVal bCloseCOMPort As Boolean, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Pure pass-through. The list parameter is optional, so Nothing reaches the base just
            ' as in the box-less disconnectControlbox overload.
            Return MyBase.disconnectControlboxAllConnectedControlboxList(bCloseCOMPort, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function disconnectControlbox(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            ' Calls the inherited two-argument overload for the one given box, with False as the
            ' second argument.
            Return disconnectControlbox(oConnectedControlboxInfo, False)
        End Function

#End Region

#Region "Check CB is Alive"

        Public Overloads Function checkCBIsAlive() As Boolean
            ' Checks the first box only, with fast mode off.
            Return MyBase.checkCBIsAlive(FirstConnectedControlboxInfo, False)
        End Function

        Public Overloads Function checkCBIsAlive(ByVal bFastMode As Boolean) As Boolean
            ' Same check as above, with the caller's fast-mode flag.
            Return MyBase.checkCBIsAlive(FirstConnectedControlboxInfo, bFastMode)
        End Function

        ''' <summary>
        ''' Nothing as a default means False for the Boolean parameters and the zero-valued member
        ''' for the enum. The list parameters default to Nothing and are passed through, so the base
        ''' decides what a missing list means.
        ''' </summary>
        Public Overloads Function checkCBIsAliveAllConnectedControlboxList(
            Optional ByVal oLimitCBClassesCheck As EDeviceClasses = Nothing,
            Optional ByVal bFastMode As Boolean = Nothing, Optional ByVal bBreakOnFirstLostDevice As Boolean = Nothing,
            Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing,
            Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing,
            Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            ' The alive and not-alive lists are ByRef, so lists the base creates or assigns reach
            ' the caller's variables.
            Return MyBase.checkCBIsAliveAllConnectedControlboxList(bFastMode, oLimitCBClassesCheck, bBreakOnFirstLostDevice, lstAliveControlboxInfo, lstNotAliveControlboxInfo, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function checkCBIsAlive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bFastMode As Boolean = False, Optional ByVal oLimitCBClassesCheck As EDeviceClasses = EDeviceClasses.None) As Boolean
            ' Forwards all three arguments. The default for oLimitCBClassesCheck here is
            ' EDeviceClasses.None, written out explicitly.
            Return MyBase.checkCBIsAlive(oConnectedControlboxInfo, bFastMode, oLimitCBClassesCheck)
        End Function

#End Region

#Region "CheckImageVersion"
        Public Overloads Function checkImageVersion(ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors
            ' Checks the first box through the four-argument overload with True fixed as the third
            ' argument, so callers of this shortcut cannot change that flag.
            Return checkImageVersion(FirstConnectedControlboxInfo, bDongle, True, bDownwardCompatibilityOnly)
        End Function
        Public Overloads Function checkImageVersionAllConnectedControlboxList(ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Return MyBase.checkImageVersionAllConnectedControlboxList(True, bDownwardCompatibilityOnly, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Files"

        Public Overloads Function readBinaryFactoryImage(strPath As String) As enCommunicationErrors
            ' Pure pass-through of the path. Any checks on the file and the resulting error code
            ' come from the base method.
            Return MyBase.readBinaryFactoryImage(strPath)
        End Function
        Public Overloads Function saveBinaryFactoryImage(strPath As String) As enCommunicationErrors
            ' Factory-image save counterpart of readBinaryFactoryImage, equally a direct
            ' pass-through of the path.
            Return MyBase.saveBinaryFactoryImage(strPath)
        End Function

        Public Overloads Function readBinaryImage(ByVal strPath As String) As enCommunicationErrors
            ' Path-only read. Where the bytes end up is left to the base overload, since this
            ' signature has no output.
            Return MyBase.readBinaryImage(strPath)
        End Function

        Public Overloads Function readBinaryImage(strPath As String, ByRef btarImage() As Byte) As enCommunicationErrors
            ' btarImage is ByRef, so an array the base assigns replaces the caller's variable.
            Return MyBase.readBinaryImage(strPath, btarImage)
        End Function

        Public Overloads Function saveBinaryImage(ByVal strPath As String) As enCommunicationErrors
            ' Path-only save. The bytes written come from the base's own source, since none are
            ' passed here.
            Return MyBase.saveBinaryImage(strPath)
        End Function

        Public Overloads Function saveBinaryImage(strPath As String, btarImage() As Byte) As enCommunicationErrors
            ' ByVal passes the array reference, so the base receives the caller's array but cannot
            ' replace the caller's variable.
            Return MyBase.saveBinaryImage(strPath, btarImage)
        End Function
#End Region

#Region "Get Infos"

        Public Overloads Function readAndGetConnectedControlboxVersionInfo() As String
            ' An empty string is supplied as the second argument, and the version text comes back
            ' as the return value.
            Return MyBase.readAndGetConnectedControlboxVersionInfo(FirstConnectedControlboxInfo, "")
        End Function
        Public Overloads Function readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            ' dictConfigVersion is ByRef, and the base also returns a dictionary. Both carry
            ' whatever the base produces, so callers may use either.
            Return MyBase.readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(dictConfigVersion, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "ReadMetadata"
        Protected Function readMetadata(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lstMetadata As List(Of clsMetadataElement)) As enCommunicationErrors
            ' Protected in a NotInheritable class, so in practice it is callable only from within
            ' this class. uploadMetaData below calls it inside its retry loop.
            Return MyBase.uploadMetadataFromCB(oConnectedControlboxInfo, lstMetadata)
        End Function
        Public Function readMetadataFirstConnectedControlbox(ByRef lstMetadata As List(Of clsMetadataElement)) As enCommunicationErrors
            ' Same upload as readMetadata, fixed to the first box. The ByRef list receives
            ' whatever element list the base provides.
            Return MyBase.uploadMetadataFromCB(FirstConnectedControlboxInfo, lstMetadata)
        End Function
        Public Overloads Function readMetadataAllConnectedControlboxList(ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of clsMetadataElement)), Optional ByVal dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' dictMetadata is ByRef, but the error dictionary here is ByVal, unlike most list
            ' variants in this class. A dictionary object passed in can still be filled, but the
            ' base cannot hand back a new one.
            Return MyBase.uploadMetadataFromCBAllConnectedControlboxList(dictMetadata, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Download Adaptive Data"
        Public Overloads Function downloadAdaptiveImage(ByVal aDataWrite() As Byte) As enCommunicationErrors
            ' Forwards to an inherited overload that takes the box first. The bytes are not
            ' inspected or copied here.
            Return downloadAdaptiveImage(FirstConnectedControlboxInfo, aDataWrite)
        End Function

        Public Overloads Function downloadAdaptiveImageAllConnectedControlboxList(ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' bSendConnect defaults to True. dictConnectedControlboxInfoWithErrors is ByRef, so
            ' per-box failures that the base records reach the caller.
            Return MyBase.downloadAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function downloadVerifyAdaptiveImageAllConnectedControlboxList(ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Same signature as the plain download, but it calls the base routine that also
            ' verifies the written image.
            Return MyBase.downloadVerifyAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Commit Adaptive Data"
        Public Overloads Function commitWrittenAdaptiveDataToCBAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Commit of previously downloaded adaptive data, done by the base for the list or its
            ' own default set.
            Return MyBase.commitWrittenAdaptiveDataToCBAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Upload Adaptive Data"
        Public Overloads Function uploadAdaptiveImage(ByVal intEPROMImageSize As Integer) As enCommunicationErrors
            ' Size-bound upload of the first box. This overload has no output parameter, so the
            ' uploaded bytes are left wherever the inherited overload stores them.
            Return uploadAdaptiveImage(FirstConnectedControlboxInfo, intEPROMImageSize)
        End Function
        Public Overloads Function uploadAdaptiveImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' dictDataRead is ByRef, so the caller's variable receives the base's per-box byte
            ' arrays. intEPROMImageSize is forwarded unchanged.
            Return MyBase.uploadAdaptiveImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Verify Adaptive Data"
        Public Overloads Function verifyAdaptiveImage(ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
            ' Verifies the first box against aDataVerify, optionally committing. bCommit defaults
            ' to False.
            Return verifyAdaptiveImage(FirstConnectedControlboxInfo, aDataVerify, bCommit)
        End Function
        Public Overloads Function verifyAdaptiveImageAllConnectedControlboxList(ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant of the adaptive verify; all flags and collections are forwarded in the
            ' same order.
            Return MyBase.verifyAdaptiveImageAllConnectedControlboxList(aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Download Factory Data"
        Public Overloads Function downloadFactoryImage(ByVal aDataWrite() As Byte) As enCommunicationErrors
            ' Unlike the adaptive download, the factory download calls a base overload with no box
            ' argument, so the choice of target is made inside the base.
            Return MyBase.downloadFactoryImage(aDataWrite)
        End Function
        Public Overloads Function downloadFactoryImageAllConnectedControlboxList(ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant of the factory download, with the same ByRef error dictionary pattern
            ' as the adaptive one.
            Return MyBase.downloadFactoryImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function downloadVerifyFactoryImageAllConnectedControlboxList(ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Download-and-verify form of the factory image, forwarded unchanged.
            Return MyBase.downloadVerifyFactoryImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

#End Region

#Region "Commit Factory Data"
        Public Overloads Function commitWrittenFactoryDataToCBAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Commits written factory data for the list or the base's default set.
            Return MyBase.commitWrittenFactoryDataToCBAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Upload Factory Data"
        Public Overloads Function uploadFactoryImage(ByVal intEPROMImageSize As Integer) As enCommunicationErrors
            ' Size-bound factory upload of the first box, with no output parameter in this
            ' signature.
            Return uploadFactoryImage(FirstConnectedControlboxInfo, intEPROMImageSize)
        End Function
        Public Overloads Function uploadFactoryImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' dictDataRead is ByRef and receives per-box byte arrays from the base.
            Return MyBase.uploadFactoryImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
        Public Overloads Function uploadFactoryImageAllConnectedControlboxListConfigVersionIndependend(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, Decimal))), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' No image size is taken. Each box's result is a Tuple of a Version and a
            ' Dictionary(Of Integer, Decimal), returned through the ByRef dictDataRead.
            Return MyBase.uploadFactoryImageAllConnectedControlboxListConfigVersionIndependend(dictDataRead, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Verify Factory Data"
        Public Overloads Function verifyFactoryImage(ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
            ' Like downloadFactoryImage, this calls a base overload without a box, so the base
            ' picks the target.
            Return MyBase.verifyFactoryImage(aDataVerify, bCommit)
        End Function
        Public Overloads Function verifyFactoryImageAllConnectedControlboxList(ByVal aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant; bCommit defaults to False and bSendConnect to True.
            Return MyBase.verifyFactoryImageAllConnectedControlboxList(aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Special commands without return values"

        Public Overloads Function sendRestartDeviceCMD() As enCommunicationErrors
            ' Restart command to the first box only; see sendRestartBroadcast for the variant
            ' without a box.
            Return sendRestartDeviceCMD(FirstConnectedControlboxInfo)
        End Function

        Public Overloads Function sendS0ResetCMDAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' S0 reset for the list or the base's default set, with per-box errors returned
            ' through the ByRef dictionary.
            Return MyBase.sendS0ResetCMDAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function sendS0DefaultAdaptiveAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Same pattern as sendS0ResetCMDAllConnectedControlboxList, for the default-adaptive
            ' command.
            Return MyBase.sendS0DefaultAdaptiveAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function sendRestartBroadcast() As enCommunicationErrors
            ' No box argument: the broadcast is issued by the base as one command.
            Return MyBase.sendRestartBroadcast()
        End Function

        Public Overloads Function ResolveBusCollision() As enCommunicationErrors
            ' Forwards with no arguments. How collisions are detected and resolved is entirely the
            ' base's doing.
            Return MyBase.ResolveBusCollision()
        End Function
#End Region

#Region "Upload Image"
        Public Overloads Function uploadImage(ByVal intEPROMImageSize As Integer, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            ' Size-bound upload of the first box. bDongle defaults to False.
            Return uploadImage(FirstConnectedControlboxInfo, intEPROMImageSize, bDongle)
        End Function
        Public Overloads Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' dictDataRead is ByRef and receives per-box byte arrays from the base.
            Return MyBase.uploadImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function uploadImage(Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            ' The argument order differs from the overload above: bDongle comes before the size,
            ' and -1 is supplied in the size position.
            Return uploadImage(FirstConnectedControlboxInfo, bDongle, -1)
        End Function
        Public Overloads Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Upload of the list without a size argument, forwarded unchanged.
            Return MyBase.uploadImageAllConnectedControlboxList(dictDataRead, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Download Image"
        Public Overloads Function downloadImage(bCommit As Boolean, bBeginParameterDownload As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
            ' Supplies True and False as the third and fourth arguments of the inherited
            ' five-argument overload. Only the commit, begin-download and name flags come from the
            ' caller.
            Return downloadImage(bCommit, bBeginParameterDownload, True, False, bWriteDisplayedControlboxName)
        End Function
        Public Overloads Function downloadImageAllConnectedControlboxList(ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Calls the inherited seven-argument overload with True inserted as the third
            ' argument; the remaining arguments keep their order.
            Return downloadImageAllConnectedControlboxList(bCommit, bBeginParameterDownload, True, bWriteDisplayedControlboxName, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Download Image and Verify"
        Public Overloads Function downloadImageAndVerify(ByVal bUseImageFile As Boolean) As enCommunicationErrors
            ' Passes the inherited LastCommitError as the third argument, and False and True as
            ' the last two.
            Return downloadImageAndVerify(FirstConnectedControlboxInfo, bUseImageFile, LastCommitError, False, True)
        End Function
        ''' <summary>
        ''' Download only actual Image and verify it with actual parameters
        ''' </summary>
        ''' <param name="bUseImageFile">Use SessionData Image</param>
        ''' <returns>Last found Error</returns>
        Public Overloads Function downloadImageAndVerifyAllConnectedControlboxList(ByVal bUseImageFile As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Inserts True after bUseImageFile before forwarding; the other arguments keep their
            ' order.
            Return MyBase.downloadImageAndVerifyAllConnectedControlboxList(bUseImageFile, True, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Verify Image"
        Public Overloads Function verifyImage(Optional ByVal bCommit As Boolean = False, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            ' LastCommitError goes along with the flags. bCommit and bDongle both default to
            ' False.
            Return verifyImage(FirstConnectedControlboxInfo, LastCommitError, bCommit, bDongle)
        End Function
        Public Overloads Function verifyImageAllConnectedControlboxList(Optional ByVal bCommit As Boolean = Nothing, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' bCommit defaults to Nothing, which for a Boolean is False, the same effective
            ' default as the single-box overload.
            Return MyBase.verifyImageAllConnectedControlboxList(bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Single Parameter"

        Public Overloads Function downloadSingleParameter(ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal bCommit As Boolean, ByVal oParameterType As EParameterTypes, ByVal bVerify As Boolean) As enCommunicationErrors
            ' Reorders the arguments: this signature takes bCommit before oParameterType, while
            ' the inherited overload takes the type before bCommit. When editing either side, keep
            ' the two Boolean positions straight, because a swap would still compile.
            Return downloadSingleParameter(FirstConnectedControlboxInfo, lstSingleParameterParameterization, oParameterType, bCommit, bVerify)
        End Function
        Public Overloads Function downloadSingleParameterAllConnectedControlboxList(ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal bCommit As Boolean, ByVal oParameterType As EParameterTypes, ByVal bVerify As Boolean, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' The list variant keeps the caller's order (bCommit, type, bVerify) in the base call,
            ' unlike the single-box overload above.
            Return MyBase.downloadSingleParameterAllConnectedControlboxList(lstSingleParameterParameterization, bCommit, oParameterType, bVerify, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function uploadSingleParameter(ByVal sErrorPacket As SPacketInfo, ByVal lstParameterList As List(Of Integer), ByVal oParameterType As EParameterTypes, ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors
            ' sErrorPacket stays first and the box is inserted second. lstSingleParameterList is
            ' ByRef, so the uploaded key/byte pairs reach the caller.
            Return uploadSingleParameter(sErrorPacket, FirstConnectedControlboxInfo, lstParameterList, oParameterType, lstSingleParameterList)
        End Function
        Public Overloads Function uploadSingleParameterAllConnectedControlboxList(ByVal sErrorPacket As SPacketInfo, ByVal lstParameterList As List(Of Integer), ByVal oParameterType As EParameterTypes, ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' dictSingleParameterList is ByRef and receives the uploaded pairs per box.
            Return MyBase.uploadSingleParameterAllConnectedControlboxList(sErrorPacket, lstParameterList, oParameterType, dictSingleParameterList, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function verifySingleParameter(ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = Nothing, Optional ByVal bFirstDeviceAccess As Boolean = True, Optional ByVal oParameterType As EParameterTypes = EParameterTypes.PARAMETER_GLOBAL) As enCommunicationErrors
            ' bCommit defaults to Nothing (False), bFirstDeviceAccess to True and the type to
            ' PARAMETER_GLOBAL. All are forwarded in the same order after the box.
            Return verifySingleParameter(FirstConnectedControlboxInfo, lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType)
        End Function
        Public Overloads Function verifySingleParameterAllConnectedControlboxList(ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = Nothing, Optional ByVal bFirstDeviceAccess As Boolean = True, Optional ByVal oParameterType As EParameterTypes = EParameterTypes.PARAMETER_GLOBAL, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant with the same defaults as the single-box verify.
            Return MyBase.verifySingleParameterAllConnectedControlboxList(lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function commitSingleParameter(ByVal oParameterType As EParameterTypes) As enCommunicationErrors
            ' Commits one parameter type on the first box.
            Return commitSingleParameter(FirstConnectedControlboxInfo, oParameterType)
        End Function
        Public Overloads Function commitSingleParameterAllConnectedControlboxList(ByVal oParameterType As EParameterTypes, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant of the commit; bSendConnect defaults to True.
            Return MyBase.commitSingleParameterAllConnectedControlboxList(oParameterType, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Dongle"

        Public Overloads Function checkIsDongleConnected(ByVal bFastMode As Boolean) As Boolean
            ' Dongle check on the first box, with the caller's fast-mode flag.
            Return checkIsDongleConnected(FirstConnectedControlboxInfo, bFastMode)
        End Function

        Public Overloads Function parametrizeDongle(ByVal bCommit As Boolean, ByVal bVerifyDongleData As Boolean, ByVal bVerifyEpromImage As Boolean, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            ' Inserts True before iVerifyImageSize. The size default of -1 is forwarded unchanged.
            Return parametrizeDongle(FirstConnectedControlboxInfo, bCommit, bVerifyDongleData, bVerifyEpromImage, True, iVerifyImageSize)
        End Function

        Public Overloads Function verifyDongleParameterFileAndDongleData(Optional ByVal bCommit As Boolean = Nothing, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            ' True is inserted before bCommit, whose default Nothing means False. iVerifyImageSize
            ' follows unchanged.
            Return verifyDongleParameterFileAndDongleData(FirstConnectedControlboxInfo, True, bCommit, iVerifyImageSize)
        End Function
#End Region

#Region "HS/TouchParameter"
        Public Overloads Function uploadHSTouchParameter(ByRef oTouchParameter As STouchParameter) As enCommunicationErrors
            ' oTouchParameter is ByRef, so the uploaded value replaces the caller's variable.
            Return uploadHSTouchParameter(FirstConnectedControlboxInfo, oTouchParameter)
        End Function

        Public Overloads Function uploadHSTouchParameterAllConnectedControlboxList(ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, STouchParameter), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' dictHSTouchParameter is ByRef and receives one entry per box from the base.
            Return MyBase.uploadHSTouchParameterAllConnectedControlboxList(dictHSTouchParameter, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function downloadHSTouchParameter(ByVal oTouchParameter As STouchParameter) As enCommunicationErrors
            ' Writes the caller's touch parameters to the first box.
            Return downloadHSTouchParameter(FirstConnectedControlboxInfo, oTouchParameter)
        End Function

        Public Overloads Function downloadHSTouchParameterAllConnectedControlboxList(ByVal oTouchParameter As STouchParameter, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' The same touch parameters are sent to every box in the list.
            Return MyBase.downloadHSTouchParameterAllConnectedControlboxList(oTouchParameter, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function verifyHSTouchParameter(ByVal oTouchParameter As STouchParameter) As enCommunicationErrors
            ' Compares the first box's touch parameters with the given value.
            Return verifyHSTouchParameter(FirstConnectedControlboxInfo, oTouchParameter)
        End Function
        Public Overloads Function verifyHSTouchParameterAllConnectedControlboxList(ByVal oTouchParameter As STouchParameter, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant of the verify; per-box mismatches come back through the ByRef error
            ' dictionary.
            Return MyBase.verifyHSTouchParameterAllConnectedControlboxList(oTouchParameter, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

#End Region

#Region "LOGIClink"
        Public Overloads Function clearLayers(ByVal oParameterType As EParameterLayers, ByVal bAllLayerAbove As Boolean, ByVal bClearActiveLayer As Boolean) As enCommunicationErrors
            ' Layer clearing goes straight to the base with no box argument.
            Return MyBase.clearLayers(oParameterType, bAllLayerAbove, bClearActiveLayer)
        End Function
        Public Overloads Function checkLOGIClinkImageVersion(ByVal oLogicLinkLLParameterDefinition As LOGIClinkLLParameterDefinition) As enCommunicationErrors
            ' The version check against the given definition is done by the base without a box
            ' argument.
            Return MyBase.checkLOGIClinkImageVersion(oLogicLinkLLParameterDefinition)
        End Function

        Public Overloads Function verifyLOGIClinkParameter(ByVal oParameterType As EParameterLayers, ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = Nothing, Optional ByVal bFirstDeviceAccess As Boolean = True) As enCommunicationErrors
            ' The box is inserted first. bCommit defaults to Nothing (False) and
            ' bFirstDeviceAccess to True.
            Return verifyLOGIClinkParameter(FirstConnectedControlboxInfo, oParameterType, lstSingleParameterList, bCommit, bFirstDeviceAccess)
        End Function

        Public Overloads Function downloadLOGIClinkParameter(ByVal oParameterType As EParameterLayers, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), ByVal bCommit As Boolean, ByVal bVerify As Boolean) As enCommunicationErrors
            ' The box is inserted first, followed by the layer, the list and both flags in the
            ' caller's order.
            Return downloadLOGIClinkParameter(FirstConnectedControlboxInfo, oParameterType, lstSingleParameterParameterization, bCommit, bVerify)
        End Function
#End Region

#Region "Power Supply Parameter"
        ''' <summary>
        ''' Power supply parameter upload.
        ''' </summary>
        ''' <param name="sPowerSupplyParameter">The s power supply parameter.</param>
        ''' <returns>System communication errors code <see cref="enCommunicationErrors" /></returns>
        Public Overloads Function uploadPowerSupplyParameter(ByRef sPowerSupplyParameter As String) As enCommunicationErrors
            ' The ByRef string receives the power supply parameter text uploaded from the first
            ' box.
            Return uploadPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter)
        End Function

        ''' <summary>
        ''' Power supply parameter download.
        ''' </summary>
        ''' <param name="sPowerSupplyParameter">The s power supply parameter.</param>
        ''' <param name="oVersion">The version of current power supply parameter image.</param>
        ''' <returns>System communication errors code <see cref="enCommunicationErrors" /></returns>
        Public Overloads Function downloadPowerSupplyParameter(ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors
            ' Downloads the string and its version to the first box.
            Return downloadPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter, oVersion)
        End Function

        ''' <summary>
        ''' Power supply parameter verify.
        ''' </summary>
        ''' <param name="sPowerSupplyParameter">The s power supply parameter.</param>
        ''' <param name="oVersion">The version of current power supply parameter image.</param>
        ''' <returns>System communication errors code <see cref="enCommunicationErrors" /></returns>
        Public Overloads Function verifyPowerSupplyParameter(ByVal sPowerSupplyParameter As String, ByVal oVersion As Version) As enCommunicationErrors
            ' Verifies the first box against the given string and version.
            Return verifyPowerSupplyParameter(FirstConnectedControlboxInfo, sPowerSupplyParameter, oVersion)
        End Function
#End Region

#Region "Special Send Command - No data Return"

        Public Overloads Function sendEnterROMBootloaderCommand() As enCommunicationErrors
            ' False is supplied as the second argument of the inherited overload.
            Return sendEnterROMBootloaderCommand(FirstConnectedControlboxInfo, False)
        End Function

        Public Overloads Function sendEnterROMBootloaderCommandtAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Inserts True as the first argument of the inherited list overload.
            Return sendEnterROMBootloaderCommandtAllConnectedControlboxList(True, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function sendEnterBootloaderCommandtAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Same True-first pattern for the regular bootloader command.
            Return sendEnterBootloaderCommandtAllConnectedControlboxList(True, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function sendStartApplication() As enCommunicationErrors
            ' Both arguments of the inherited overload are Nothing, so neither an error dictionary
            ' nor a list is given, and the base decides the target.
            Return sendStartApplication(Nothing, Nothing)
        End Function

#End Region

#Region "clsFlashcardHandler"

        Public Overloads Function loadAndParseFlashHexFile(ByVal strFilePath As String) As enCommunicationErrors
            ' Loads and parses the hex file into whatever state the base keeps for a later flash;
            ' no flashing happens here.
            Return MyBase.loadAndParseFlashHexFile(strFilePath)
        End Function

        Public Function flashFirmwareProduction(ByVal bFlashImageDeviceAutoDetect As Boolean, Optional ByVal bFlashBootloader As Boolean = False) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("flashFirmwareProduction", "START", "CT-CMD")
            ' Calls the inherited flashFirmware with False and True fixed, plus the caller's
            ' auto-detect and bootloader flags. START is logged before the call and STOP after it,
            ' with ERROR/FAILURE on any non-OK code.
            Dim oReturnCode As enCommunicationErrors = flashFirmware(False, True, bFlashImageDeviceAutoDetect, bFlashBootloader)

            If oReturnCode = enCommunicationErrors.OK Then clsFastDebugLogger.doFastLoggingDebugMode("flashFirmwareProduction", "STOP", "CT-CMD") Else clsFastDebugLogger.doFastLoggingDebugMode("flashFirmwareProduction", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function
        ''' <summary>
        ''' loads the production firmware flash file (path from parameterfile from datatabase) and flashes the firmware to the controlbox/motors
        ''' </summary>
        Public Function flashFirmwareProduction() As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("flashFirmwareProduction", "START", "CT-CMD")
            ' Two-argument form of flashFirmware, so the auto-detect and bootloader flags are left
            ' to the inherited overload. Both public overloads log under the same
            ' flashFirmwareProduction name, so the log does not tell them apart.
            Dim oReturnCode As enCommunicationErrors = flashFirmware(False, True)

            If oReturnCode = enCommunicationErrors.OK Then clsFastDebugLogger.doFastLoggingDebugMode("flashFirmwareProduction", "STOP", "CT-CMD") Else clsFastDebugLogger.doFastLoggingDebugMode("flashFirmwareProduction", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

#End Region

#Region "Clear memories"

        Public Overloads Function clearDriveStatistics() As enCommunicationErrors
            ' Clears drive statistics on the first box only.
            Return clearDriveStatistics(FirstConnectedControlboxInfo)
        End Function
        Public Overloads Function clearDriveStatisticsAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Clears drive statistics on the list or the base's default set.
            Return MyBase.clearDriveStatisticsAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function clearFaultMemory() As enCommunicationErrors
            ' Clears the fault memory on the first box only.
            Return clearFaultMemory(FirstConnectedControlboxInfo)
        End Function
        Public Overloads Function clearFaultMemoryAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant of the fault-memory clear.
            Return MyBase.clearFaultMemoryAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function clearLoggedCurrents() As enCommunicationErrors
            ' Clears logged currents on the first box only.
            Return clearLoggedCurrents(FirstConnectedControlboxInfo)
        End Function
        Public Overloads Function clearLoggedCurrentsAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant of the logged-currents clear.
            Return MyBase.clearLoggedCurrentsAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Read/write image"

        ''' <summary>
        ''' Check if Cb communication is allowed by firmware :false : only bootloader assembly, CB is in deep discharge. Branding API in bootloader of deep discharge.<para />
        ''' true : noBootloderKey Assembly / same APIs . Branding API in bootloader of deep discharge..
        ''' </summary>
        ''' <returns>True : CB communication allowed after initializing CAN bus / False : No CB communication allowed. Failed to init BL and no Branding API at L1 or L0 BL.</returns>
        Public Overloads Function isCBCommunicationAllowedOfBranding() As Boolean
            ' Evaluated for the first box only.
            Return MyBase.isCBCommunicationAllowedOfBranding(FirstConnectedControlboxInfo)
        End Function

        Public Overloads Function isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(Optional ByVal lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' The allowed and not-allowed lists are ByVal. If the base fills them in place the
            ' caller sees the entries, but a list the base creates never reaches the caller, so
            ' pass created lists to get the split.
            Return MyBase.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(lstAllowedConnectedControlboxInfo, lstNotAllowedConnectedControlboxInfo, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function DownloadKeySet(ByVal bArray() As Byte) As enCommunicationErrors
            ' Key set to the first box; the array is forwarded without change.
            Return DownloadKeySet(FirstConnectedControlboxInfo, bArray)
        End Function

        Public Overloads Function DownloadKeySetAllConnectedControlboxList(ByVal bArray() As Byte, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' The same key set is sent to every box in the list.
            Return MyBase.DownloadKeySetAllConnectedControlboxList(bArray, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function sendGotoBootloaderCommand() As enCommunicationErrors
            ' Sends the goto-bootloader command to the first box.
            Return sendGotoBootloaderCommand(FirstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' If parameter -bReadSizeFromCB- is false then read from stored global parameters otherwise read from controlbox
        ''' </summary>
        Public Function getGlobalParameterImageSizeFirstConnectedDevice(bReadSizeFromCB As Boolean) As Integer
            ' Returns a single Integer for the first box. bReadSizeFromCB picks the source as
            ' described in the doc comment.
            Return MyBase.getGlobalParameterImageSize(bReadSizeFromCB, FirstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' If parameter -bReadSizeFromCB- is false then read from stored global parameters otherwise read from controlbox
        ''' </summary>
        ''' <returns>Images size for all connected boxes or Nothing if paramterfile is not loaded</returns>
        Public Overloads Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean) As Dictionary(Of clsConnectedControlboxInfo, Integer)
            ' DirectCast gives Nothing the list type, so overload resolution picks the base
            ' overload that takes a list. A bare Nothing would also fit the overload taking one
            ' clsConnectedControlboxInfo (used above), and the call would be ambiguous.
            Return MyBase.getGlobalParameterImageSize(bReadSizeFromCB, DirectCast(Nothing, List(Of clsConnectedControlboxInfo)))
        End Function
        ''' <summary>
        ''' If parameter -bReadSizeFromCB- is false then read from stored global parameters otherwise read from controlbox
        ''' </summary>
        ''' <returns>Images size for all connected boxes or Nothing if paramterfile is not loaded</returns>
        Public Overloads Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, Integer)
            ' Same list overload with the caller's list; Nothing here behaves exactly like the
            ' parameterless-list overload above.
            Return MyBase.getGlobalParameterImageSize(bReadSizeFromCB, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function readDataFromCB(ByRef aDataRead() As Byte) As enCommunicationErrors
            ' aDataRead is ByRef, so an array read from the first box replaces the caller's
            ' variable.
            Return readDataFromCB(FirstConnectedControlboxInfo, aDataRead)
        End Function

        Public Overloads Function writeDataToCB(ByRef aDataWrite() As Byte, Optional ByVal bBeginParameterDownload As Boolean = True) As Integer
            ' Returns an Integer rather than an enCommunicationErrors like its siblings; the
            ' meaning of that number is set by the inherited overload. aDataWrite is ByRef, so
            ' that overload may replace the caller's array.
            Return writeDataToCB(FirstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
        End Function

        Public Overloads Function commitWrittenDataToCB(Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' Logged under the name commitDataToCB, not the method name, which matters when
            ' searching logs.
            clsFastDebugLogger.doFastLoggingDebugMode("commitDataToCB", "START", "CT-CMD")
            ' Nothing is the first argument of the inherited overload, and the caller's list, or
            ' Nothing, is the second.
            Dim oReturnCode As enCommunicationErrors = commitWrittenDataToCB(Nothing, lstConnectedControlboxInfo)

            If oReturnCode <> enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("commitDataToCB", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("commitDataToCB", "STOP", "CT-CMD")
            End If

            Return oReturnCode
        End Function
#End Region

#Region "Parametrization Info"
        Public Overloads Function readParametrizationInfos(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationUserDateTimeInfo As String) As Boolean
            ' Box-specific read with no logging. The uploadControlboxIDDataSummary methods use
            ' this overload for individual boxes.
            Return MyBase.readParametrizationInfos(oConnectedControlboxInfo, strParametrizationUserDateTimeInfo)
        End Function

        Public Overloads Function readParametrizationInfos(ByRef strParametrizationUserDateTimeInfo As String) As Boolean
            clsFastDebugLogger.doFastLoggingDebugMode("readParametrizationInfos", "START", "CT-CMD")
            ' Unlike the error-code wrappers, a False result is logged as WARNING with FAILURE
            ' status instead of ERROR.
            Dim bReturnCode As Boolean = MyBase.readParametrizationInfos(FirstConnectedControlboxInfo, strParametrizationUserDateTimeInfo)

            If bReturnCode Then
                clsFastDebugLogger.doFastLoggingDebugMode("readParametrizationInfos", "STOP", "CT-CMD")
                Return bReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("readParametrizationInfos", "STOP", "CT-CMD", enLogType.WARNING, enLogStatus.FAILURE)
            Return bReturnCode
        End Function

        Public Overloads Function readParametrizationInfosAllConnectedControlboxList(ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' Per-box info strings come back through the ByRef dictionary, and failing boxes
            ' through the ByRef list.
            Return MyBase.readParametrizationInfosAllConnectedControlboxList(dictParametrizationUserDateTimeInfo, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function writeParametrizationInfos() As Boolean
            clsFastDebugLogger.doFastLoggingDebugMode("writeParametrizationInfos", "START", "CT-CMD")
            ' Writes to the first box, with the same WARNING-on-False logging as
            ' readParametrizationInfos.
            Dim bReturnCode As Boolean = writeParametrizationInfos(FirstConnectedControlboxInfo)

            If bReturnCode Then
                clsFastDebugLogger.doFastLoggingDebugMode("writeParametrizationInfos", "STOP", "CT-CMD")
                Return bReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("writeParametrizationInfos", "STOP", "CT-CMD", enLogType.WARNING, enLogStatus.FAILURE)
            Return bReturnCode
        End Function

        Public Overloads Function writeParametrizationInfosAllConnectedControlboxList(Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' List variant; boxes whose write fails come back through the ByRef list.
            Return MyBase.writeParametrizationInfosAllConnectedControlboxList(lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "Display Controlbox Name - Optima - UsereID"

        Public Function readControlboxName(ByRef strCustomStationID As String) As Boolean
            ' Remains False unless one of the attempts succeeds.
            Dim bReturnCode As Boolean = False

            ' Logged as uploadControlboxName, not readControlboxName.
            clsFastDebugLogger.doFastLoggingDebugMode("uploadControlboxName", "START", "CT-CMD")
            Dim iRetryCounterFlow As Integer
            ' Up to three attempts (0 To 2), stopping at the first success. For example, if
            ' attempts one and two return False and the third returns True, the loop exits with
            ' True and a success STOP entry. strCustomStationID is passed to every attempt, so its
            ' final value is whatever the last attempt left there.
            For iRetryCounterFlow = 0 To 2
                bReturnCode = readDisplayedControlboxName(FirstConnectedControlboxInfo, strCustomStationID)
                If bReturnCode Then Exit For
            Next

            If bReturnCode Then
                clsFastDebugLogger.doFastLoggingDebugMode("uploadControlboxName", "STOP", "CT-CMD")
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("uploadControlboxName", "STOP", "CT-CMD", enLogType.WARNING, enLogStatus.FAILURE)
            End If

            Return bReturnCode
        End Function

        Public Overloads Function readDisplayedControlboxNameAllConnectedControlboxList(ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' List variant with no retries; names come back per box in the ByRef dictionary.
            Return MyBase.readDisplayedControlboxNameAllConnectedControlboxList(dictDisplayedControlboxName, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function writeAndVerifyDisplayedControlboxName(ByVal strCustomControlboxName As String) As Boolean
            ' Logged as downloadControlboxName. writeInternalProductInfo also calls this method,
            ' so its entries appear inside those logs.
            clsFastDebugLogger.doFastLoggingDebugMode("downloadControlboxName", "START", "CT-CMD")
            ' One attempt only; unlike readControlboxName there is no retry loop.
            Dim bReturnCode As Boolean = writeAndVerifyDisplayedControlboxName(FirstConnectedControlboxInfo, strCustomControlboxName)

            If bReturnCode Then
                clsFastDebugLogger.doFastLoggingDebugMode("downloadControlboxName", "STOP", "CT-CMD")
                Return bReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("downloadControlboxName", "STOP", "CT-CMD", enLogType.WARNING, enLogStatus.FAILURE)
            Return bReturnCode
        End Function

        Public Overloads Function writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' The same name goes to every listed box; boxes that fail are collected in the ByRef
            ' list.
            Return MyBase.writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

#End Region

#Region "Summaries and other special parameters"

        Public Overloads Function uploadControlboxIDDataSummary(ByVal oSessionData As ISessionData, ByVal bIsSoftwareActivated As Boolean, ByRef dictCBSummary As Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)) As enCommunicationErrors
            ' Starts at the zero-valued enum member. That value is returned whenever no metadata
            ' upload runs, for example when no box's parametrization info could be read.
            Dim oErrorCode As enCommunicationErrors = 0
            Dim strNetworkSerial As String = ""

            ' A new dictionary always replaces whatever the caller passed in, so on return it
            ' holds only entries built here. For a non-ETH first box with bIsSoftwareActivated
            ' False it stays empty.
            dictCBSummary = New Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)

            ' The branch is chosen by the first box's DeviceClassType alone. For eETH every box in
            ' ConnectedControlboxInfoList is summarised; otherwise only the first box is.
            ' FirstConnectedControlboxInfo and its Controlbox must not be Nothing here.
            If FirstConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.eETH Then
                ' All per-box strings are declared inside the loop, so values uploaded for one box
                ' can never carry over into the next box's summary.
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
                    Dim strUserChanged As String = ""
                    Dim strDateChanged As String = ""
                    Dim strUserCreator As String = ""
                    Dim strDateCreator As String = ""
                    Dim strLatestFilename As String = ""
                    ' In this branch the serial text is built from the version info already held
                    ' on the box object, prefixed with "Network Serial: ".
                    strNetworkSerial = "Network Serial: " & oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString
                    Dim strMetaDataString As String = ""
                    Dim oBoxErrorCode As enCommunicationErrors = 0

                    ' Metadata is uploaded only if parametrization info could be read. Otherwise
                    ' oBoxErrorCode stays at zero and the summary gets empty strings for the
                    ' metadata fields.
                    If readParametrizationInfos(oConnectedControlboxInfo, strMetaDataString) Then
                        oBoxErrorCode = uploadMetaData(oConnectedControlboxInfo, strLatestFilename, strUserChanged, strDateChanged, strUserCreator, strDateCreator)
                        ' Overwritten for every box that reached the upload, so the method returns
                        ' the code of the last such box. Example: with boxes A, B and C, where A's
                        ' upload fails, B's succeeds and C has no parametrization info, the result
                        ' is B's code, and A's failure appears only in A's own summary entry.
                        oErrorCode = oBoxErrorCode
                    End If

                    ' A box listed twice keeps its first summary; the second is built and then
                    ' dropped.
                    If Not dictCBSummary.ContainsKey(oConnectedControlboxInfo) Then dictCBSummary.Add(
                        oConnectedControlboxInfo,
                        New SControlboxIDDataSummary(oBoxErrorCode, strMetaDataString, strNetworkSerial,
                                                     strLatestFilename, strUserChanged, strDateChanged,
                                                     strUserCreator, strDateCreator))
                Next oConnectedControlboxInfo
            Else
                ' In the non-ETH path the serial is the parsed NETWORK_NODE_ID string from
                ' readIDDataParsed, without the "Network Serial: " prefix used in the ETH path.
                strNetworkSerial = readIDDataParsed(FirstConnectedControlboxInfo, ECBIDData.NETWORK_NODE_ID)

                ' Without software activation no metadata is read and nothing is added, so
                ' dictCBSummary comes back empty and the result is the zero code, even though the
                ' serial was read above.
                If bIsSoftwareActivated Then
                    Dim strUserChanged As String = ""
                    Dim strDateChanged As String = ""
                    Dim strUserCreator As String = ""
                    Dim strDateCreator As String = ""
                    Dim strLatestFilename As String = ""

                    Dim strMetaDataString As String = ""
                    ' Uses the first-box overloads of readParametrizationInfos and uploadMetaData;
                    ' the first of these logs its own START/STOP entries.
                    If readParametrizationInfos(strMetaDataString) Then
                        oErrorCode = uploadMetaData(strLatestFilename, strUserChanged, strDateChanged, strUserCreator, strDateCreator)
                    End If

                    ' The key is a newly constructed clsConnectedControlboxInfo around a new
                    ' ControlBox and the given oSessionData, not FirstConnectedControlboxInfo. A
                    ' caller looking up the connected box object in dictCBSummary finds this entry
                    ' only if that type's equality treats the two as equal.
                    dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData),
                                      New SControlboxIDDataSummary(oErrorCode, strMetaDataString, strNetworkSerial,
                                                                   strLatestFilename, strUserChanged, strDateChanged,
                                                                   strUserCreator, strDateCreator))
                End If
            End If

            Return oErrorCode
        End Function
        Public Overloads Function uploadControlboxIDDataSummaryFirstConnectedDevice(ByVal oSessionData As ISessionData, ByVal bIsSoftwareActivated As Boolean, ByRef dictCBSummary As Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)) As enCommunicationErrors
            ' Same zero start as uploadControlboxIDDataSummary. This variant differs only in the
            ' ETH branch, which summarises the first box alone.
            Dim oErrorCode As enCommunicationErrors = 0
            Dim strNetworkSerial As String = ""

            ' As in the list variant, the caller's dictionary is always replaced by a new empty
            ' one.
            dictCBSummary = New Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)

            If FirstConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.eETH Then
                readIDDataParsed(FirstConnectedControlboxInfo, ECBIDData.NETWORK_NODE_ID)

                Dim strUserChanged As String = ""
                Dim strDateChanged As String = ""
                Dim strUserCreator As String = ""
                Dim strDateCreator As String = ""
                Dim strLatestFilename As String = ""
                ' The serial text is built from the first box's stored version info with the same
                ' prefix as in the list variant.
                strNetworkSerial = "Network Serial: " & FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString
                Dim strMetaDataString As String = ""

                ' Upload only after a successful parametrization read; otherwise oErrorCode keeps
                ' its zero start.
                If readParametrizationInfos(FirstConnectedControlboxInfo, strMetaDataString) Then
                    oErrorCode = uploadMetaData(FirstConnectedControlboxInfo, strLatestFilename, strUserChanged, strDateChanged, strUserCreator, strDateCreator)
                End If

                ' Keyed by FirstConnectedControlboxInfo itself, unlike the non-ETH branch. The
                ' dictionary was created empty above and gets this single entry, so Add cannot
                ' meet a duplicate key.
                dictCBSummary.Add(FirstConnectedControlboxInfo,
                                  New SControlboxIDDataSummary(oErrorCode, strMetaDataString, strNetworkSerial,
                                                               strLatestFilename, strUserChanged, strDateChanged,
                                                               strUserCreator, strDateCreator))
            Else
                ' Same non-ETH path as the list variant: the serial is parsed without a prefix.
                strNetworkSerial = readIDDataParsed(FirstConnectedControlboxInfo, ECBIDData.NETWORK_NODE_ID)

                If bIsSoftwareActivated Then
                    Dim strUserChanged As String = ""
                    Dim strDateChanged As String = ""
                    Dim strUserCreator As String = ""
                    Dim strDateCreator As String = ""
                    Dim strLatestFilename As String = ""

                    Dim strMetaDataString As String = ""
                    If readParametrizationInfos(strMetaDataString) Then
                        oErrorCode = uploadMetaData(strLatestFilename, strUserChanged, strDateChanged, strUserCreator, strDateCreator)
                    End If

                    ' As in the list variant, the key is a newly built info object rather than
                    ' FirstConnectedControlboxInfo.
                    dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData),
                                      New SControlboxIDDataSummary(oErrorCode, strMetaDataString, strNetworkSerial,
                                                                   strLatestFilename, strUserChanged, strDateChanged,
                                                                   strUserCreator, strDateCreator))
                End If
            End If

            Return oErrorCode
        End Function

#End Region

#Region "Internal app info"
        ''' <summary>
        ''' Read current metadata for given connected controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Connected controlbox for read the values</param>
        ''' <param name="strFilename">File name return value</param>
        ''' <param name="strUserChanged">UserChanged return value</param>
        ''' <param name="strDateChanged">DateChanged return value</param>
        ''' <param name="strUserCreator">User creator return value</param>
        ''' <param name="strDateCreator">Date creator return value</param>
        ''' <returns>Error code</returns>
        Public Function uploadMetaData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors
            ' Starts at OK, but the loop below always runs at least once and overwrites it.
            Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK
            Dim lstMetadata As New List(Of clsMetadataElement)
            ' At most two attempts; the second runs only after the first returned non-OK. The same
            ' list object is handed to both attempts.
            For iRetryCounterFlow As Integer = 0 To 1
                oErrorCode = readMetadata(oConnectedControlboxInfo, lstMetadata)

                If oErrorCode = enCommunicationErrors.OK Then Exit For
            Next

            ' Parsed even when both attempts failed, using whatever the list holds. Each matched
            ' type overwrites its ByRef output, so a type missing from the list leaves the
            ' caller's value unchanged, and if a type appears twice the later element wins. Other
            ' metadata types are ignored.
            For Each oMetadata As clsMetadataElement In lstMetadata
                Select Case oMetadata.MetadataTypeEn
                    Case enMetadataType.PARAMFILE
                        strFilename = oMetadata.Value
                    Case enMetadataType.[USER]
                        strUserChanged = oMetadata.Value
                    Case enMetadataType.DATETIMEOFCHANGE
                        strDateChanged = oMetadata.Value
                    Case enMetadataType.ORIGINATOR
                        strUserCreator = oMetadata.Value
                    Case enMetadataType.CREATIONDATE
                        strDateCreator = oMetadata.Value
                End Select
            Next
            ' The returned code is that of the last attempt, and it is independent of how many
            ' outputs were filled.
            Return oErrorCode
        End Function
        ''' <summary>
        ''' Run uploadMetadata with FirstConnectedControlboxInfo
        ''' </summary>
        Public Function uploadMetaData(ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors
            Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK
            Dim lstMetadata As New List(Of clsMetadataElement)
            ' Same two-attempt retry and the same type-to-output mapping as the box-taking
            ' overload, but through readMetadataFirstConnectedControlbox. The two bodies must be
            ' kept in step when a metadata type is added.
            For iRetryCounterFlow As Integer = 0 To 1
                oErrorCode = readMetadataFirstConnectedControlbox(lstMetadata)

                If oErrorCode = enCommunicationErrors.OK Then Exit For
            Next

            ' As above, a type absent from the list leaves the caller's ByRef string untouched, so
            ' initialise the outputs before calling.
            For Each oMetadata As clsMetadataElement In lstMetadata
                Select Case oMetadata.MetadataTypeEn
                    Case enMetadataType.PARAMFILE
                        strFilename = oMetadata.Value
                    Case enMetadataType.[USER]
                        strUserChanged = oMetadata.Value
                    Case enMetadataType.DATETIMEOFCHANGE
                        strDateChanged = oMetadata.Value
                    Case enMetadataType.ORIGINATOR
                        strUserCreator = oMetadata.Value
                    Case enMetadataType.CREATIONDATE
                        strDateCreator = oMetadata.Value
                End Select
            Next
            Return oErrorCode
        End Function

#End Region

#Region "FirmwareVersion"
        Public Overloads Function readIDFWVersion(ByRef oFWVersion As Version) As Boolean
            ' oFWVersion is ByRef and receives the first box's firmware version when the read
            ' succeeds.
            Return readIDFWVersion(FirstConnectedControlboxInfo, oFWVersion)
        End Function
        Public Overloads Function readIDFWVersionAllConnectedControlboxList(ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' lstConnectedControlboxInfoWithErrors is ByVal here, so failing boxes reach the
            ' caller only if the base adds them to a list the caller passed in.
            Return MyBase.readIDFWVersionAllConnectedControlboxList(dictVersionInfo, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "production info"

        Public Overloads Function writeProductionData(ByVal sDataString As String) As enCommunicationErrors
            ' Writes the production string to the first box.
            Return writeProductionData(FirstConnectedControlboxInfo, sDataString)
        End Function

        Public Overloads Function readProductionData(ByRef sProductionData As String, Optional ByVal bReadProductionDataFromImage As Boolean = False) As enCommunicationErrors
            ' The flag chooses between the box and its image as the source; the default is False,
            ' and the text comes back through the ByRef string.
            Return readProductionData(FirstConnectedControlboxInfo, sProductionData, bReadProductionDataFromImage)
        End Function
        Public Overloads Function readProductionDataAllConnectedControlboxList(ByRef dictProductionData As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByVal bReadProductionDataFromImage As Boolean = False, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant with the same flag; per-box strings come back through the ByRef
            ' dictionary.
            Return MyBase.readProductionDataAllConnectedControlboxList(dictProductionData, bReadProductionDataFromImage, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function readIDProductionDataParsed(ByRef sTypePlateSerial As String, ByRef sProductionDataHexString As String, Optional ByVal bReadProductionDataFromImage As Boolean = False) As String
            ' Returns a String and also fills the two ByRef outputs for the first box.
            Return readIDProductionDataParsed(FirstConnectedControlboxInfo, sTypePlateSerial, sProductionDataHexString, bReadProductionDataFromImage)
        End Function

        Public Overloads Function readIDProductionDataParsedAllConnectedControlboxList(Optional ByVal bReadProductionDataFromImage As Boolean = False, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            ' Returns one parsed string per box in the result dictionary.
            Return MyBase.readIDProductionDataParsedAllConnectedControlboxList(bReadProductionDataFromImage, lstConnectedControlboxInfo)
        End Function

#End Region

#Region "hardcoded value DataFlash not erasable"

        Public Overloads Function readHasControlboxEEPROMProcessorBugDataFlashNotErasable() As enCommunicationErrors
            ' First-box form of the EEPROM check, returning the base's error code.
            Return readHasControlboxEEPROMProcessorBugDataFlashNotErasable(FirstConnectedControlboxInfo)
        End Function

#End Region

#Region "Internal product info, IU characteristic and HW calibration"

        Public Function readInternalProdcutInfo(ByRef strInternalProductInfoString As String) As enCommunicationErrors
            ' The log name matches this public method, while the inherited method called below is
            ' readInternalProductInfo.
            clsFastDebugLogger.doFastLoggingDebugMode("readInternalProdcutInfo", "START", "CT-CMD")
            ' Application.DoEvents processes pending window messages before the blocking call so
            ' the UI can repaint, and it also lets other queued UI event handlers run at this
            ' point.
            Application.DoEvents()
            ' False is passed as the third argument, and the text comes back through the ByRef
            ' string.
            Dim oReturnCode As enCommunicationErrors = readInternalProductInfo(FirstConnectedControlboxInfo, strInternalProductInfoString, False)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("readInternalProdcutInfo", "STOP", "CT-CMD")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("readInternalProdcutInfo", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function writeInternalProductInfo(ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "START", "CT-CMD")
            Application.DoEvents()
            ' The structure is serialised with ToHexString first, so both writeInternalProductInfo
            ' overloads hand a string to the same inherited method.
            Dim oReturnCode As enCommunicationErrors = writeInternalProductInfo(FirstConnectedControlboxInfo, oInternalProductInfo.ToHexString())

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP", "CT-CMD")
                ' After a successful write, the displayed controlbox name is written as an empty
                ' string through the logging wrapper above. Its Boolean result is ignored, so a
                ' failed name write does not change the OK returned here, and nothing is written
                ' when the product info write fails.
                writeAndVerifyDisplayedControlboxName("")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function writeInternalProductInfo(ByVal strProdInfo As String) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "START", "CT-CMD")
            Application.DoEvents()
            ' The string is passed as given, with no ToHexString conversion, so it must already be
            ' in the form the inherited writer expects.
            Dim oReturnCode As enCommunicationErrors = writeInternalProductInfo(FirstConnectedControlboxInfo, strProdInfo)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP", "CT-CMD")
                ' Same follow-up write of an empty displayed name as the structure overload, again
                ' with its result ignored.
                writeAndVerifyDisplayedControlboxName("")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function readIUCharacteristic(ByRef strIUCharacteristicString As String) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("readIUCharacteristic", "START", "CT-CMD")
            Application.DoEvents()
            ' False third argument, as in readInternalProdcutInfo; the text returns through the
            ' ByRef string.
            Dim oReturnCode As enCommunicationErrors = readIUCharacteristic(FirstConnectedControlboxInfo, strIUCharacteristicString, False)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("readIUCharacteristic", "STOP", "CT-CMD")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("readIUCharacteristic", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function writeIUCharacteristic(ByVal strIUCharacteristicString As String) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("writeIUCharacteristic", "START", "CT-CMD")
            Application.DoEvents()
            ' Writes the caller's string to the first box unchanged.
            Dim oReturnCode As enCommunicationErrors = writeIUCharacteristic(FirstConnectedControlboxInfo, strIUCharacteristicString)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("writeIUCharacteristic", "STOP", "CT-CMD")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("writeIUCharacteristic", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function readHWCalibData(ByRef strHWCalibDataString As String) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("readHWCalibData", "START", "CT-CMD")
            Application.DoEvents()
            ' False third argument, with the result in the ByRef string, following the same
            ' pattern as the other read wrappers.
            Dim oReturnCode As enCommunicationErrors = readHWCalibData(FirstConnectedControlboxInfo, strHWCalibDataString, False)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("readHWCalibData", "STOP", "CT-CMD")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("readHWCalibData", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function writeHWCalibData(ByVal strHWCalibDataString As String) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("writeHWCalibData", "START", "CT-CMD")
            Application.DoEvents()
            ' Writes the whole calibration string to the first box as given.
            Dim oReturnCode As enCommunicationErrors = writeHWCalibData(FirstConnectedControlboxInfo, strHWCalibDataString)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("writeHWCalibData", "STOP", "CT-CMD")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("writeHWCalibData", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function mergeAndWriteHWCalibData(ByVal strHWCalibDataString As String, ByVal strHWCalibDataMergePattern As String) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("mergeAndWriteHWCalibData", "START", "CT-CMD")
            Application.DoEvents()
            ' The merge pattern goes with the box to the inherited overload, which merges and
            ' writes in one step; the pure merge below touches no box.
            Dim oReturnCode As enCommunicationErrors = mergeAndWriteHWCalibData(FirstConnectedControlboxInfo, strHWCalibDataString, strHWCalibDataMergePattern)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("mergeAndWriteHWCalibData", "STOP", "CT-CMD")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("mergeAndWriteHWCalibData", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

        Public Overloads Function mergeHWCalibData(ByVal strHWCalibDataString As String, ByVal strUploadedHWCalibData As String, ByVal strHWCalibDataMergePattern As String, ByRef strMergedHWCalibDataString As String) As enCommunicationErrors
            clsFastDebugLogger.doFastLoggingDebugMode("mergeHWCalibData", "START", "CT-CMD")
            Application.DoEvents()
            ' Pure merge with no box: both calibration strings come from the caller, and the
            ' merged string returns through the ByRef parameter. Logging follows the same
            ' START/STOP pattern.
            Dim oReturnCode As enCommunicationErrors = MyBase.mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibData, strHWCalibDataMergePattern, strMergedHWCalibDataString)

            If oReturnCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("mergeHWCalibData", "STOP", "CT-CMD")
                Return oReturnCode
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("mergeHWCalibData", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.FAILURE)
            Return oReturnCode
        End Function

#End Region

#Region "Bridge"

        Public Overloads Function sendBridgeCommand(ByVal enableDisable As ControlBoxXCP.ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As enCommunicationErrors
            ' The enum value picks the sub-command of the adapter interface settings command,
            ' which is sent to the first box.
            Return sendBridgeCommand(FirstConnectedControlboxInfo, enableDisable)
        End Function

#End Region

#Region "Bootloader"

        Public Function isBootloaderAlive() As Boolean
            ' Asks the info object directly instead of going through a base routine;
            ' FirstConnectedControlboxInfo must be set.
            Return FirstConnectedControlboxInfo.isBootloaderAlive()
        End Function
        Public Overloads Function isBootloaderAliveAllConnectedControlboxList(Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' Boxes whose bootloader does not answer come back through the ByRef list.
            Return MyBase.isBootloaderAliveAllConnectedControlboxList(lstNotConnectedControlboxInfo, lstConnectedControlboxInfo)
        End Function

        Public Function isBootloaderAlive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            ' Same direct check for a given box; a Nothing argument raises NullReferenceException.
            Return oConnectedControlboxInfo.isBootloaderAlive
        End Function

        Public Shadows Function initBootloader() As Boolean
            ' Shadows hides every inherited initBootloader overload from callers holding this
            ' type, though a base-typed reference still reaches them. This overload takes the
            ' bootloader class from the communication object's port type and fixes the
            ' classification to CB_CAN.
            Return MyBase.initBootloader(CommunicationHelper.CBCommunicationObject.GetPortTypeBootloaderClass, EDeviceClassifications.CB_CAN)
        End Function
        Public Shadows Function initBootloader(ByVal oLimitedDetectedDeviceEnumClass As EBootloaderClasses, Optional ByVal oDeviceClassification As EDeviceClassifications = EDeviceClassifications.CB_CAN) As Boolean
            ' Explicit class, with the classification defaulting to CB_CAN, forwarded to the base
            ' overload hidden by Shadows.
            Return MyBase.initBootloader(oLimitedDetectedDeviceEnumClass, oDeviceClassification)
        End Function

        Public Overloads Function getBootloaderVersionInfo(Optional ByRef strBootloaderVersion As String = "") As String
            ' The version is both returned and written into the ByRef string, which defaults to
            ' empty.
            Return MyBase.getBootloaderVersionInfo(FirstConnectedControlboxInfo, strBootloaderVersion)
        End Function

        Public Overloads Function getBootloaderVersionInfoAllConnectedControlboxList(Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            ' The ByRef dictionary and the return value both carry the per-box versions from the
            ' base.
            Return MyBase.getBootloaderVersionInfoAllConnectedControlboxList(dictBootloaderVersion, lstConnectedControlboxInfo)
        End Function

        Public Overloads Function getBootloaderVersionInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strBootloaderVersion As String = "") As String
            ' Same as the first-box overload, for an explicit box.
            Return MyBase.getBootloaderVersionInfo(oConnectedControlboxInfo, strBootloaderVersion)
        End Function

        Public Overloads Function readBLVersion(ByRef oBLVersion As Version) As Boolean
            ' oBLVersion is ByRef and receives the first box's bootloader version.
            Return MyBase.readBLVersion(FirstConnectedControlboxInfo, oBLVersion)
        End Function
        Public Overloads Function readBLVersionAllConnectedControlboxList(ByRef dictBLVersion As Dictionary(Of clsConnectedControlboxInfo, Version), Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' The error list is ByVal, so failing boxes reach the caller only through a list the
            ' caller passed in.
            Return MyBase.readBLVersionAllConnectedControlboxList(dictBLVersion, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
        Public Overloads Function readBLVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBLVersion As Version) As Boolean
            ' Explicit-box form of readBLVersion.
            Return MyBase.readBLVersion(oConnectedControlboxInfo, oBLVersion)
        End Function

#End Region

#Region "clsDiagnosisHandler"
        Public Overloads Function uploadAndGenerateDiagnosisData(ByVal oController As IPSCreator, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
            ' oController is forwarded ahead of the box, and the diagnosis file returns through
            ' the ByRef parameter.
            Return uploadAndGenerateDiagnosisData(oController, FirstConnectedControlboxInfo, oDiagnosisData)
        End Function
        Public Overloads Function uploadAndGenerateDiagnosisDataAllConnectedControlboxList(ByVal oController As IPSCreator, ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant; per-box diagnosis files come back in the ByRef dictionary.
            Return MyBase.uploadAndGenerateDiagnosisDataAllConnectedControlboxList(oController, dictDiagnosisData, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
#End Region

#Region "IDMarking"
        Public Overloads Function uploadControlboxInfo(ByVal lstCBIDFilter As List(Of ECBIDData), ByRef sControlboxInfo As String, Optional ByVal bCBIDRawHexOutput As Boolean = False) As enCommunicationErrors
            ' The argument order differs: the filter comes first here, while the base call takes
            ' the box, the output string and then the filter.
            Return MyBase.uploadControlboxInfo(FirstConnectedControlboxInfo, sControlboxInfo, lstCBIDFilter, bCBIDRawHexOutput)
        End Function

        Public Overloads Function uploadControlboxInfo(ByRef sControlboxInfo As String) As enCommunicationErrors
            ' Nothing is passed as the filter, and the base decides what an absent filter returns.
            Return MyBase.uploadControlboxInfo(FirstConnectedControlboxInfo, sControlboxInfo, Nothing)
        End Function
#End Region

#Region "end user bridge commands"

#End Region

    End Class
End Namespace
