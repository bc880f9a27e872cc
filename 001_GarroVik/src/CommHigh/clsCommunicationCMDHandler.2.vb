Imports System.Windows.Forms
Imports Garrovik.Communication
Imports Garrovik.Communication.Communication
Imports Garrovik.ObjectData
Imports Garrovik.Flashtool
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging

Namespace CommHigh
    ''' <summary>
    ''' A command-style handler built on clsCommunicationBaseHandler. Most members forward to a
    ''' base-class method of the same name, often fixing one flag argument. A few add START/STOP
    ''' entries in clsFastDebugLogger, retry loops or follow-up writes. Many operations come in
    ''' three overloads: one for the first connected controlbox (no list argument), one for every
    ''' entry of the connected list (AllConnectedControlboxList suffix), and one for an explicit
    ''' lstConnectedControlboxInfo. The list forms report per-device failures through an optional
    ''' ByRef dictionary or list. Instances come only from getInstance, because the constructor is
    ''' private.
    ''' </summary>
    Public Class clsCommunicationCMDHandler
        Inherits clsCommunicationBaseHandler

        ''' <summary>
        ''' Holds the single shared handler. getInstance fills it on first use, and nothing in this
        ''' class sets it back to Nothing, so one instance serves every later caller.
        ''' </summary>
        Private Shared oCommunicationHandler As clsCommunicationCMDHandler = Nothing


        ''' <summary>
        ''' The constructor is private, so getInstance is the only way to get a handler. The helper
        ''' goes straight to the base constructor and is not stored separately here.
        ''' </summary>
        Private Sub New(oCommunicationHelper As clsCommunicationBaseHelper)
            MyBase.New(oCommunicationHelper)
        End Sub

        ''' <summary>
        ''' Returns the shared handler and creates it on the first call. The helper argument matters
        ''' only on that first call. If the first caller passes helper A and a later caller passes
        ''' helper B, both get the instance built with A.
        ''' </summary>
        Friend Shared Function getInstance(oCommunicationHelper As clsCommunicationBaseHelper) As clsCommunicationCMDHandler
            ' Waits at most 50 ms for padlock0 rather than blocking without limit. bLockTaken
            ' records whether the monitor was actually entered, so the Finally block knows whether
            ' it must release it.
            Dim bLockTaken As Boolean = Threading.Monitor.TryEnter(padlock0, 50)
            Try
                ' The instance is created only when none exists yet. Every call, including ones
                ' made while the field is already set, returns the same object reference.
                If oCommunicationHandler Is Nothing Then oCommunicationHandler = New clsCommunicationCMDHandler(oCommunicationHelper)
                Return oCommunicationHandler
            Finally
                ' Monitor.Exit is called only when TryEnter succeeded, because releasing a monitor
                ' the thread does not own throws SynchronizationLockException. That exception
                ' would otherwise replace the normal return.
                If bLockTaken Then Threading.Monitor.Exit(padlock0)
            End Try
        End Function

        ''' <summary>
        ''' 'Manual setting of the COM port
        ''' </summary>
        ''' <param name="strCOMPort"></param>
        Public Sub setCOMPort(strCOMPort As String)
            ' Stores the port name in the inherited COMPort member without checking it against
            ' COMPorts. Callers who want validation should call isCOMPortAvailable with the same
            ' name first.
            Me.COMPort = strCOMPort
        End Sub

        ''' <summary>
        ''' Overrides the base lookup so that it works before any initialization has filled
        ''' COMPorts. The port list is enumerated lazily and the base method then answers from that
        ''' list.
        ''' </summary>
        Public Overrides Function isCOMPortAvailable(strCOMPort As String) As Boolean
            ' CMD can be run without init => so get available ports if they were not yet detected
            If COMPorts Is Nothing OrElse COMPorts.Count <= 0 Then
                ' If enumeration finds no ports, COMPorts stays empty or Nothing. The next call
                ' therefore enumerates again instead of reusing a cached empty result.
                acquireAvailableCOMPorts()
            End If
            ' The decision whether strCOMPort is present is left entirely to the base
            ' implementation, which now sees a filled port list whenever any port was found.
            Return MyBase.isCOMPortAvailable(strCOMPort)
        End Function

        ''' <summary>
        ''' Same lazy pattern as isCOMPortAvailable, but fills the list through the WMI-based
        ''' enumeration. If COMPorts already holds entries from either enumeration path, no new
        ''' query is made, so the answer comes from whichever path filled the list first.
        ''' </summary>
        Public Function isCOMPortAvailableWMI(strCOMPort As String) As Boolean
            ' CMD can be run without init => so get available ports if they were not yet detected
            If COMPorts Is Nothing OrElse COMPorts.Count <= 0 Then
                acquireAvailableCOMPortsWMI()
            End If
            ' Calls MyBase rather than Me.isCOMPortAvailable. This keeps the override above from
            ' running its own non-WMI enumeration on top of the WMI one.
            Return MyBase.isCOMPortAvailable(strCOMPort)
        End Function

        ''' <summary>
        ''' Shorthand that applies the connected-type selection to FirstConnectedControlboxInfo.
        ''' </summary>
        Public Function setControlboxOfConnectedCBType() As Boolean
            Return setControlboxOfConnectedCBType(FirstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Copies the device type of an initialized connected controlbox into SessionData. The
        ''' result is False when the info is not initialized; otherwise it is whatever
        ''' SessionData.setControlbox returns.
        ''' </summary>
        Public Function setControlboxOfConnectedCBType(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            Dim bResult As Boolean = False

            ' An uninitialized info leaves SessionData untouched and the method returns the
            ' starting value False.
            If oConnectedControlboxInfo.IsInitialized Then
                ' The device type is passed with False as the second argument of setControlbox.
                ' The firmware setter below passes True to setFirmware.
                bResult = SessionData.setControlbox(oConnectedControlboxInfo.DeviceType, False)
            End If

            Return bResult
        End Function

        ''' <summary>
        ''' Chooses the controlbox in SessionData from the loaded parameter file's ControlboxTypeEn,
        ''' not from any connected device, so no communication with hardware takes place.
        ''' </summary>
        Public Function setControlboxOfParameterfile() As Boolean
            Dim bResult As Boolean = False

            ' The initial False is always overwritten, so the result is exactly
            ' SessionData.setControlbox's return value.
            bResult = SessionData.setControlbox(XmlZipFileHandler.ParameterFile.ControlboxTypeEn, False)

            Return bResult
        End Function

        ''' <summary>
        ''' Shorthand that takes the firmware revision from FirstConnectedControlboxInfo.
        ''' </summary>
        Public Function setFirmwareOfConnectedCBFWRevision() As Boolean
            Return setFirmwareOfConnectedCBFWRevision(FirstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Sets the SessionData firmware to the comparable formatted config revision of an
        ''' initialized connected controlbox. It returns False without calling SessionData when the
        ''' info is not initialized.
        ''' </summary>
        Public Function setFirmwareOfConnectedCBFWRevision(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            Dim bResult As Boolean = False

            If oConnectedControlboxInfo.IsInitialized Then
                ' ComparableFormattedConfigRevision supplies the value, and True is passed as
                ' setFirmware's second argument.
                bResult = SessionData.setFirmware(oConnectedControlboxInfo.ComparableFormattedConfigRevision, True)
            End If

            Return bResult
        End Function

        ''' <summary>
        ''' Shorthand that runs the combined controlbox-and-firmware selection for
        ''' FirstConnectedControlboxInfo.
        ''' </summary>
        Public Function setControlboxAndFirmwareOfConnectedCBType() As Boolean
            Return setControlboxAndFirmwareOfConnectedCBType(FirstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Runs two steps in order: set the controlbox type, then the firmware revision. Either
        ''' step failing makes the result False.
        ''' </summary>
        Public Function setControlboxAndFirmwareOfConnectedCBType(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            Dim bResult As Boolean = False

            ' The controlbox must be chosen first. setFirmwareOfConnectedCBFWRevision is attempted
            ' only after this succeeds.
            bResult = setControlboxOfConnectedCBType(oConnectedControlboxInfo)

            If bResult Then
                ' If the type was set but the firmware step fails, the method returns False while
                ' SessionData already holds the new controlbox type. There is no rollback.
                bResult = setFirmwareOfConnectedCBFWRevision(oConnectedControlboxInfo)
            End If

            Return bResult
        End Function

        ''' <summary>
        ''' The parameter-file counterpart of the combined setter: controlbox type first, then
        ''' firmware. Both values come from XmlZipFileHandler.ParameterFile instead of a connected
        ''' device.
        ''' </summary>
        Public Function setControlboxAndFirmwareOfParameterfile() As Boolean
            Dim bResult As Boolean = False

            bResult = setControlboxOfParameterfile()

            If bResult Then
                ' Uses the parameter file's CBRevisionNrToCompareWithFirmwareRev as the firmware
                ' value, with True as the second argument, matching the connected-device variant.
                bResult = SessionData.setFirmware(XmlZipFileHandler.ParameterFile.CBRevisionNrToCompareWithFirmwareRev, True)
            End If

            Return bResult
        End Function

        ''' <summary>
        ''' Opens the port with the first base argument fixed at False and device detection not
        ''' restricted (EnumDeviceClass.ALL).
        ''' </summary>
        Public Overloads Function initControlboxOpenPort() As Boolean
            Return MyBase.initControlboxOpenPort(False, EnumDeviceClass.ALL)
        End Function

        ''' <summary>
        ''' Connects the first controlbox. When that controlbox is not yet alive, it first opens the
        ''' port and initializes, with detection limited to oDetectedDeviceEnumClass. The result of
        ''' MyBase.connectControlbox is then logged and returned.
        ''' </summary>
        Public Overloads Function connectControlbox(Optional oDetectedDeviceEnumClass As EnumDeviceClass = EnumDeviceClass.ALL) As enCommunicationErrors
            ' Each logged wrapper in this class writes a START entry before and a STOP entry after
            ' the base call. On failure the STOP entry carries the tag CT-CMD and an error or
            ' warning type.
            Call clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "START")

            ''Change 01 Start
            If (FirstConnectedControlboxInfo.IsControlboxAlive = False) Then
                'Init Controlbox First
                If (initControlboxOpenPort(False, oDetectedDeviceEnumClass) = False) Then
                    ' This early return skips both the base connect and the STOP log entry. An
                    ' init failure therefore shows up in the log as a START without a matching
                    ' STOP.
                    Return enCommunicationErrors.INIT
                End If
            End If
            ''Change 01 End

            Dim eCommunicationError As enCommunicationErrors = MyBase.connectControlbox()
            ' Success means equality with OK_NoERR. Any other code is logged as T_ERROR/ERR and
            ' still returned unchanged to the caller.
            If eCommunicationError <> enCommunicationErrors.OK_NoERR Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("connectControlbox", "STOP", "CT-CMD")
            End If

            Return eCommunicationError
        End Function

        ''' <summary>
        ''' List-wide counterpart of connectControlbox. It uses the same init-first step and logging
        ''' and then connects every entry of the connected list through the base method.
        ''' </summary>
        Public Overloads Function connectControlboxAllConnectedControlboxList(Optional oDetectedDeviceEnumClass As EnumDeviceClass = EnumDeviceClass.ALL) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("connectControlboxAllConnectedControlboxList", "START")

            ''Change 01 Start
            If (FirstConnectedControlboxInfo.IsControlboxAlive = False) Then
                'Init Controlbox First
                If (initControlboxOpenPort(False, oDetectedDeviceEnumClass) = False) Then
                    ' Only FirstConnectedControlboxInfo is checked for aliveness before
                    ' connecting. The other list entries get no liveness check here, and an init
                    ' failure returns INIT without logging STOP.
                    Return enCommunicationErrors.INIT
                End If
            End If
            ''Change 01 End

            Dim eCommunicationError As enCommunicationErrors = MyBase.connectControlboxAllConnectedControlboxList()
            ' As in connectControlbox, any code other than OK_Noerr is logged as T_ERROR/ERR and
            ' returned unchanged.
            If eCommunicationError <> enCommunicationErrors.OK_Noerr Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("connectControlboxAllConnectedControlboxList", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("connectControlboxAllConnectedControlboxList", "STOP", "CT-CMD")
            End If

            Return eCommunicationError
        End Function

        ''' <summary>
        ''' Disconnects the first controlbox after a fixed pause and logs START/STOP around it. By
        ''' default bCloseCOMPort is False, so the base call receives False unless the caller asks
        ''' to close the port.
        ''' </summary>
        Public Overloads Function disconnectControlbox(Optional bCloseCOMPort As Boolean = False) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("disconnectControlbox", "START")

            ' Blocks the calling thread for 250 ms before disconnecting. On the UI thread this
            ' also stalls window message processing for that time.
            Threading.Thread.Sleep(250)
            Dim eCommunicationError As enCommunicationErrors = MyBase.disconnectControlbox(bCloseCOMPort)

            If eCommunicationError <> enCommunicationErrors.OK_Noerr Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("disconnectControlbox", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                ' A failed disconnect returns the base error code directly after logging it as
                ' T_ERROR/ERR.
                Return eCommunicationError
            End If
            Call clsFastDebugLogger.doFastLoggingDebugMode("disconnectControlbox", "STOP", "CT-CMD")

            ' This point is reached only when the base returned OK_Noerr, so the constant returned
            ' here equals eCommunicationError.
            Return enCommunicationErrors.OK_Noerr
        End Function

        ''' <summary>
        ''' Disconnects the given list with False as the base method's second argument. Unlike the
        ''' parameterless overload, there is no 250 ms pause and no logging.
        ''' </summary>
        Public Overloads Function disconnectControlbox(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As enCommunicationErrors
            Return MyBase.disconnectControlbox(lstConnectedControlboxInfo, False)
        End Function

        ''' <summary>
        ''' Single-device disconnect with False as the second base argument. It has no pause and no
        ''' logging.
        ''' </summary>
        Public Overloads Function disconnectControlbox(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Return MyBase.disconnectControlbox(oConnectedControlboxInfo, False)
        End Function

        ''' <summary>
        ''' Checks the first controlbox with the base flag fixed at False. A call with no arguments
        ''' binds here rather than to the all-optional overload below, because VB prefers a
        ''' candidate that needs no default arguments.
        ''' </summary>
        Public Overloads Function checkCBIsAlive() As Boolean
            Return MyBase.checkCBIsAlive(False)
        End Function

        ''' <summary>
        ''' Alive check over the whole connected list, with the leading base flag fixed at False.
        ''' oLimitCBClassesCheck restricts which device classes are checked, and
        ''' bBreakOnFirstLostDevice asks the base to stop at the first lost device. The two ByRef
        ''' lists can return which devices answered and which did not.
        ''' </summary>
        Public Overloads Function checkCBIsAliveAllConnectedControlboxList(Optional oLimitCBClassesCheck As EnumDeviceClass = EnumDeviceClass.ALL, _
                                                                 Optional bBreakOnFirstLostDevice As Boolean = False, _
                                                                 Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, _
                                                                 Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' The argument order changes here: False goes first, and the caller's arguments follow
            ' in their declared order.
            Return MyBase.checkCBIsAliveAllConnectedControlboxList(False, oLimitCBClassesCheck, bBreakOnFirstLostDevice, lstAliveControlboxInfo, lstNotAliveControlboxInfo)
        End Function

        ''' <summary>
        ''' Alive check for an explicit list. lstConnectedControlboxInfo is the third parameter here
        ''' but becomes the first base argument, with the fixed False flag second. The ByRef alive
        ''' and not-alive lists pass straight through.
        ''' </summary>
        Public Overloads Function checkCBIsAlive(Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = EnumDeviceClass.ALL, _
                                       Optional ByVal bBreakOnFirstLostDevice As Boolean = False, _
                                       Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, _
                                       Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, _
                                       Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.checkCBIsAlive(lstConnectedControlboxInfo, False, oLimitCBClassesCheck, bBreakOnFirstLostDevice, lstAliveControlboxInfo, lstNotAliveControlboxInfo)
        End Function


        ''' <summary>
        ''' Single-device alive check. The False flag is inserted between the info and the class
        ''' limit.
        ''' </summary>
        Public Overloads Function checkCBIsAlive(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal oLimitCBClassesCheck As EnumDeviceClass = EnumDeviceClass.ALL) As Boolean
            Return MyBase.checkCBIsAlive(oConnectedControlboxInfo, False, oLimitCBClassesCheck)
        End Function

        ''' <summary>
        ''' Reads version information from the first connected controlbox and returns the base error
        ''' code unchanged.
        ''' </summary>
        Public Overloads Function getVersionFromCB() As enCommunicationErrors
            Return MyBase.getVersionFromCB()
        End Function

        ''' <summary>
        ''' Reads versions from every connected controlbox. Per-device failures come back through
        ''' the optional ByRef error dictionary.
        ''' </summary>
        Public Overloads Function getVersionFromCBAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.getVersionFromCBAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Version read for an explicit device list, with per-device errors in the ByRef
        ''' dictionary.
        ''' </summary>
        Public Overloads Function getVersionFromCB(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.getVersionFromCB(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Inserts True between bDongle and bDownwardCompatibilityOnly and calls the three-argument
        ''' overload, which is not declared in this class and therefore resolves to the base.
        ''' </summary>
        Public Overloads Function checkImageVersion(bDongle As Boolean, bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors
            Return checkImageVersion(bDongle, True, bDownwardCompatibilityOnly)
        End Function

        ''' <summary>
        ''' List-wide image version check. The base call receives True as its first argument,
        ''' followed by the downward-compatibility flag and the error dictionary.
        ''' </summary>
        Public Overloads Function checkImageVersionAllConnectedControlboxList(bDongle As Boolean, bDownwardCompatibilityOnly As Boolean, _
                                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.checkImageVersionAllConnectedControlboxList(True, bDownwardCompatibilityOnly, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Explicit-list image version check. True is passed after the list, followed by the
        ''' downward-compatibility flag and the error dictionary.
        ''' </summary>
        Public Overloads Function checkImageVersion(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), bDongle As Boolean, bDownwardCompatibilityOnly As Boolean, _
                                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.checkImageVersion(lstConnectedControlboxInfo, True, bDownwardCompatibilityOnly, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads a binary image from the file at strPath through the base method. Path handling and
        ''' file errors are left to the base.
        ''' </summary>
        Public Overloads Function readBinaryImage(strPath As String) As enCommunicationErrors
            Return MyBase.readBinaryImage(strPath)
        End Function

        ''' <summary>
        ''' Writes the binary image to strPath through the base method and returns its error code.
        ''' </summary>
        Public Overloads Function saveBinaryImage(strPath As String) As enCommunicationErrors
            Return MyBase.saveBinaryImage(strPath)
        End Function

        ''' <summary>
        ''' Returns only the version text. The error message filled by the ByRef overload goes into
        ''' a local variable and is discarded, so callers who need the reason must call the overload
        ''' that takes strErrMsg.
        ''' </summary>
        Public Overloads Function readAndGetConnectedControlboxVersionInfo() As String
            Dim strErrMsg As String = ""

            Return readAndGetConnectedControlboxVersionInfo(strErrMsg)
        End Function

        ''' <summary>
        ''' Reads the version text of every connected controlbox. The returned dictionary and the
        ''' ByRef dictConfigVersion both come from the base method.
        ''' </summary>
        Public Overloads Function readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(dictConfigVersion)
        End Function

        ''' <summary>
        ''' Version text for an explicit list of controlboxes, keyed by their info objects.
        ''' </summary>
        Public Overloads Function readAndGetConnectedControlboxVersionInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.readAndGetConnectedControlboxVersionInfo(lstConnectedControlboxInfo, dictConfigVersion)
        End Function

        ''' <summary>
        ''' Protected metadata read for one device, used by the uploadMetaData retry loop below. It
        ''' forwards to uploadMetadataFromCB, which fills lstMetadata through ByRef.
        ''' </summary>
        Protected Overloads Function readMetadata(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lstMetadata As List(Of Garrovik.ObjectData.clsMetadataElement)) As enCommunicationErrors
            Return uploadMetadataFromCB(oConnectedControlboxInfo, lstMetadata)
        End Function

        ''' <summary>
        ''' Reads the metadata list of the first connected controlbox through the single-argument
        ''' uploadMetadataFromCB overload.
        ''' </summary>
        Public Function readMetadataFirstConnectedControlbox(ByRef lstMetadata As List(Of Garrovik.ObjectData.clsMetadataElement)) As enCommunicationErrors
            Return uploadMetadataFromCB(lstMetadata)
        End Function

        ''' <summary>
        ''' Collects metadata for every connected controlbox into dictMetadata. The error dictionary
        ''' is ByVal here, so the caller's variable is never reassigned; only a dictionary the
        ''' caller already created can carry errors back.
        ''' </summary>
        Public Function readMetadataAllConnectedControlboxList(ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of ObjectData.clsMetadataElement)), _
                                                    Optional dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return uploadMetadataFromCBAllConnectedControlboxList(dictMetadata, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Metadata read for an explicit list. As in the list-wide form, the error dictionary
        ''' parameter is ByVal.
        ''' </summary>
        Public Overloads Function readMetadata(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of ObjectData.clsMetadataElement)), _
                                     Optional dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return uploadMetadataFromCB(lstConnectedControlboxInfo, dictMetadata, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes an adaptive image byte array to the first connected controlbox. The bytes go to
        ''' the base method unchanged.
        ''' </summary>
        Public Overloads Function downloadAdaptiveImage(aDataWrite() As Byte) As enCommunicationErrors
            Return MyBase.downloadAdaptiveImage(aDataWrite)
        End Function

        ''' <summary>
        ''' Writes the same adaptive image to every connected controlbox. bSendConnect defaults to
        ''' True and is passed through with the ByRef error dictionary.
        ''' </summary>
        Public Overloads Function downloadAdaptiveImageAllConnectedControlboxList(aDataWrite() As Byte, _
                                                             Optional bSendConnect As Boolean = True, _
                                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Adaptive image download for an explicit device list. It passes bSendConnect and the
        ''' per-device error dictionary straight through.
        ''' </summary>
        Public Overloads Function downloadAdaptiveImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                               aDataWrite() As Byte, _
                                               Optional bSendConnect As Boolean = True, _
                                               Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadAdaptiveImage(lstConnectedControlboxInfo, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Downloads and verifies the adaptive image on every connected controlbox in one base
        ''' call.
        ''' </summary>
        Public Overloads Function downloadVerifyAdaptiveImageAllConnectedControlboxList(aDataWrite() As Byte, _
                                                                   Optional bSendConnect As Boolean = True, _
                                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadVerifyAdaptiveImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Download-and-verify for an explicit list. aDataWrite is ByRef here, so any reassignment
        ''' of the array by the base reaches the caller's variable.
        ''' </summary>
        Public Overloads Function downloadVerifyAdaptiveImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef aDataWrite() As Byte, _
                                                    Optional bSendConnect As Boolean = True, _
                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadVerifyAdaptiveImage(lstConnectedControlboxInfo, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Overload without a data argument. It downloads and verifies the inherited EpromImage, so
        ''' that member must already hold the intended image before this is called.
        ''' </summary>
        Public Overloads Function downloadVerifyAdaptiveImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                    Optional bSendConnect As Boolean = True, _
                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadVerifyAdaptiveImage(lstConnectedControlboxInfo, EpromImage, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Commits previously written adaptive data on the connected controlboxes. It is meant to
        ''' follow a download that was not committed.
        ''' </summary>
        Public Overloads Function commitWrittenAdaptiveDataToCB(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.commitWrittenAdaptiveDataToCB(dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Adaptive-data commit for an explicit list of controlboxes, with failures in the ByRef
        ''' dictionary.
        ''' </summary>
        Public Overloads Function commitWrittenAdaptiveDataToCB(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.commitWrittenAdaptiveDataToCB(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads an adaptive image of intEPROMImageSize bytes from the first connected controlbox.
        ''' Where the bytes are stored is up to the base method.
        ''' </summary>
        Public Overloads Function uploadAdaptiveImage(ByVal intEPROMImageSize As Integer) As enCommunicationErrors
            Return MyBase.uploadAdaptiveImage(intEPROMImageSize)
        End Function

        ''' <summary>
        ''' Reads the adaptive image of every connected controlbox into dictDataRead, keyed by
        ''' device info, each with the same requested size.
        ''' </summary>
        Public Overloads Function uploadAdaptiveImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                    intEPROMImageSize As Integer, _
                                    Optional bSendConnect As Boolean = True, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadAdaptiveImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Adaptive upload overload taking the result dictionary and a single size. The list it
        ''' covers is decided by the base overload.
        ''' </summary>
        Public Overloads Function uploadAdaptiveImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                            intEPROMImageSize As Integer, _
                                            Optional bSendConnect As Boolean = True, _
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadAdaptiveImage(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Compares aDataVerify with the adaptive image of the first controlbox. bCommit defaults
        ''' to False and is passed through.
        ''' </summary>
        Public Overloads Function verifyAdaptiveImage(aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
            Return MyBase.verifyAdaptiveImage(aDataVerify, bCommit)
        End Function

        ''' <summary>
        ''' Verifies the adaptive image on every connected controlbox. bCommit defaults to False and
        ''' bSendConnect to True.
        ''' </summary>
        Public Overloads Function verifyAdaptiveImageAllConnectedControlboxList(aDataVerify() As Byte, _
                                                           Optional bCommit As Boolean = False, _
                                                           Optional bSendConnect As Boolean = True, _
                                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyAdaptiveImageAllConnectedControlboxList(aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Adaptive verify for an explicit list, with per-device errors collected in the ByRef
        ''' dictionary.
        ''' </summary>
        Public Overloads Function verifyAdaptiveImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                            aDataVerify() As Byte, _
                                            Optional bCommit As Boolean = False, _
                                            Optional bSendConnect As Boolean = True, _
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyAdaptiveImage(lstConnectedControlboxInfo, aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Factory-image counterpart of downloadAdaptiveImage for the first connected controlbox.
        ''' </summary>
        Public Overloads Function downloadFactoryImage(aDataWrite() As Byte) As enCommunicationErrors
            Return MyBase.downloadFactoryImage(aDataWrite)
        End Function

        ''' <summary>
        ''' Writes the factory image to every connected controlbox. Its arguments mirror the
        ''' adaptive list-wide download.
        ''' </summary>
        Public Overloads Function downloadFactoryImageAllConnectedControlboxList(aDataWrite() As Byte, _
                                                             Optional bSendConnect As Boolean = True, _
                                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadFactoryImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Factory image download for an explicit device list.
        ''' </summary>
        Public Overloads Function downloadFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                aDataWrite() As Byte, _
                                                Optional bSendConnect As Boolean = True, _
                                                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadFactoryImage(lstConnectedControlboxInfo, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Downloads and verifies the factory image on every connected controlbox.
        ''' </summary>
        Public Overloads Function downloadVerifyFactoryImageAllConnectedControlboxList(aDataWrite() As Byte, _
                                                   Optional bSendConnect As Boolean = True, _
                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadVerifyFactoryImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Factory download-and-verify for an explicit list, with the data passed ByVal here,
        ''' unlike the adaptive counterpart.
        ''' </summary>
        Public Overloads Function downloadVerifyFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), aDataWrite() As Byte, _
                                                   Optional bSendConnect As Boolean = True, _
                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadVerifyFactoryImage(lstConnectedControlboxInfo, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Like the adaptive overload without data, this uses the inherited EpromImage as the
        ''' factory image to write and verify.
        ''' </summary>
        Public Overloads Function downloadVerifyFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                   Optional bSendConnect As Boolean = True, _
                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadVerifyFactoryImage(lstConnectedControlboxInfo, EpromImage, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Commits previously written factory data on the connected controlboxes.
        ''' </summary>
        Public Overloads Function commitWrittenFactoryDataToCB(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.commitWrittenFactoryDataToCB(dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Factory-data commit for an explicit list of controlboxes.
        ''' </summary>
        Public Overloads Function commitWrittenFactoryDataToCB(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.commitWrittenFactoryDataToCB(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End Function


        ''' <summary>
        ''' Reads a factory image of intEPROMImageSize bytes from the first connected controlbox.
        ''' </summary>
        Public Overloads Function uploadFactoryImage(ByVal intEPROMImageSize As Integer) As enCommunicationErrors
            Return MyBase.uploadFactoryImage(intEPROMImageSize)
        End Function

        ''' <summary>
        ''' Reads the factory image of every connected controlbox into dictDataRead with the same
        ''' requested size for each.
        ''' </summary>
        Public Overloads Function uploadFactoryImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                    intEPROMImageSize As Integer, _
                                    Optional bSendConnect As Boolean = True, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadFactoryImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Factory upload overload taking the result dictionary and one size. It is passed straight
        ''' to the base.
        ''' </summary>
        Public Overloads Function uploadFactoryImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                            intEPROMImageSize As Integer, _
                                            Optional bSendConnect As Boolean = True, _
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadFactoryImage(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verifies aDataVerify against the factory image of the first controlbox. bCommit defaults
        ''' to False.
        ''' </summary>
        Public Overloads Function verifyFactoryImage(aDataVerify() As Byte, Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
            Return MyBase.verifyFactoryImage(aDataVerify, bCommit)
        End Function

        ''' <summary>
        ''' Factory verify across every connected controlbox.
        ''' </summary>
        Public Overloads Function verifyFactoryImageAllConnectedControlboxList(aDataVerify() As Byte, _
                                                          Optional bCommit As Boolean = False, _
                                                          Optional bSendConnect As Boolean = True, _
                                                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyFactoryImageAllConnectedControlboxList(aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Factory verify for an explicit list, with per-device errors in the ByRef dictionary.
        ''' </summary>
        Public Overloads Function verifyFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                           aDataVerify() As Byte, _
                                           Optional bCommit As Boolean = False, _
                                           Optional bSendConnect As Boolean = True, _
                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyFactoryImage(lstConnectedControlboxInfo, aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Sends the S0 reset command to every connected controlbox and reports per-device failures
        ''' in the dictionary.
        ''' </summary>
        Public Overloads Function sendS0ResetCMDAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.sendS0ResetCMDAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Sends the S0 reset command to the listed controlboxes only.
        ''' </summary>
        Public Overloads Function sendS0ResetCMD(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.sendS0ResetCMD(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Sends the S0 default-adaptive command to every connected controlbox.
        ''' </summary>
        Public Overloads Function sendS0DefaultAdaptiveAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.sendS0DefaultAdaptiveAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Sends the S0 default-adaptive command to the listed controlboxes.
        ''' </summary>
        Public Overloads Function sendS0DefaultAdaptive(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.sendS0DefaultAdaptive(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Forwards the restart broadcast. It takes no device argument, so the target is decided by
        ''' the base method.
        ''' </summary>
        Public Overloads Function sendRestartBroadcast() As enCommunicationErrors
            Return MyBase.sendRestartBroadcast()
        End Function

        ''' <summary>
        ''' Uploads an image of the given size from the first controlbox. bDongle defaults to False
        ''' and is passed as given.
        ''' </summary>
        Public Overloads Function uploadImage(ByVal intEPROMImageSize As Integer, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            Return MyBase.uploadImage(intEPROMImageSize, bDongle)
        End Function

        ''' <summary>
        ''' Protected overload that takes a separate image size per device through
        ''' dictEPROMImageSize, for callers inside the class hierarchy only.
        ''' </summary>
        Protected Overloads Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                    dictEPROMImageSize As Dictionary(Of clsConnectedControlboxInfo, Integer), _
                                    Optional bSendConnect As Boolean = True, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadImageAllConnectedControlboxList(dictDataRead, dictEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Public list-wide upload in which one size, intEPROMImageSize, applies to every connected
        ''' controlbox.
        ''' </summary>
        Public Overloads Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                    intEPROMImageSize As Integer, _
                                    Optional bSendConnect As Boolean = True, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Image upload into dictDataRead with one size for all devices, forwarded unchanged.
        ''' </summary>
        Public Overloads Function uploadImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                    intEPROMImageSize As Integer, _
                                    Optional bSendConnect As Boolean = True, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadImage(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Upload without a size argument. The size is whatever the base method uses when none is
        ''' given.
        ''' </summary>
        Public Overloads Function uploadImage(Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            Return MyBase.uploadImage(bDongle)
        End Function

        ''' <summary>
        ''' List-wide image upload without a size, with the size left to the base method.
        ''' </summary>
        Public Overloads Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                                              Optional bSendConnect As Boolean = True, _
                                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadImageAllConnectedControlboxList(dictDataRead, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Dictionary-based image upload without a size argument.
        ''' </summary>
        Public Overloads Function uploadImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                    Optional bSendConnect As Boolean = True, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadImage(dictDataRead, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Inserts True and False as the third and fourth arguments of the five-argument
        ''' downloadImage. The caller's name flag moves to fifth place.
        ''' bWriteDisplayedControlboxName defaults to True.
        ''' </summary>
        Public Overloads Function downloadImage(bCommit As Boolean, bBeginParameterDownload As Boolean, _
                                      Optional bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
            Return downloadImage(bCommit, bBeginParameterDownload, True, False, bWriteDisplayedControlboxName)
        End Function

        ''' <summary>
        ''' List-wide image download. True is inserted as the third argument, ahead of the caller's
        ''' name, send-connect and error-dictionary arguments.
        ''' </summary>
        Public Overloads Function downloadImageAllConnectedControlboxList(ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, _
                                                    Optional bWriteDisplayedControlboxName As Boolean = True, _
                                                    Optional ByVal bSendConnect As Boolean = True, _
                                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadImageAllConnectedControlboxList(bCommit, bBeginParameterDownload, True, bWriteDisplayedControlboxName, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Explicit-list image download. True is inserted after bBeginParameterDownload, and the
        ''' remaining arguments follow unchanged.
        ''' </summary>
        Public Overloads Function downloadImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                      ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, _
                                      Optional ByVal bWriteDisplayedControlboxName As Boolean = True, _
                                      Optional ByVal bSendConnect As Boolean = True, _
                                      Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadImage(lstConnectedControlboxInfo, bCommit, bBeginParameterDownload, True, bWriteDisplayedControlboxName, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Single-device download-and-verify. It expands to (bUseImageFile, False, True, -1), with
        ''' -1 in the last position of the four-argument overload.
        ''' </summary>
        Public Overloads Function downloadImageAndVerify(bUseImageFile As Boolean) As enCommunicationErrors
            Return downloadImageAndVerify(bUseImageFile, False, True, -1)
        End Function

        ''' <summary>
        ''' List-wide download-and-verify with True inserted after bUseImageFile.
        ''' </summary>
        Public Overloads Function downloadImageAndVerifyAllConnectedControlboxList(bUseImageFile As Boolean, _
                                                        Optional bSendConnect As Boolean = True, _
                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadImageAndVerifyAllConnectedControlboxList(bUseImageFile, True, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Explicit-list download-and-verify with True inserted after bUseImageFile.
        ''' </summary>
        Public Overloads Function downloadImageAndVerify(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                               bUseImageFile As Boolean, _
                                               Optional bSendConnect As Boolean = True, _
                                               Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadImageAndVerify(lstConnectedControlboxInfo, bUseImageFile, True, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verify of the first controlbox. -1 is appended as the third argument of the
        ''' three-argument verifyImage. Both flags default to False.
        ''' </summary>
        Public Overloads Function verifyImage(Optional ByVal bCommit As Boolean = False, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            Return verifyImage(bCommit, bDongle, -1)
        End Function

        ''' <summary>
        ''' Verifies the image on every connected controlbox through the base method. bCommit
        ''' defaults to False.
        ''' </summary>
        Public Overloads Function verifyImageAllConnectedControlboxList(Optional bCommit As Boolean = False, _
                                                          Optional bSendConnect As Boolean = True, _
                                                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyImageAllConnectedControlboxList(bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Image verify for an explicit device list.
        ''' </summary>
        Public Overloads Function verifyImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                        Optional bCommit As Boolean = False, _
                                        Optional bSendConnect As Boolean = True, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyImage(lstConnectedControlboxInfo, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes single parameters, given as index-to-bytes pairs, to the first controlbox.
        ''' bCommit and bVerify are passed through.
        ''' </summary>
        Public Overloads Function downloadSingleParameter(lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), _
                                                bCommit As Boolean, _
                                                oParameterType As IControlBox.EnumParameterType, _
                                                bVerify As Boolean) As enCommunicationErrors
            Return MyBase.downloadSingleParameter(lstSingleParameterParameterization, bCommit, oParameterType, bVerify)
        End Function

        ''' <summary>
        ''' Single-parameter download to every connected controlbox, with the same list for each
        ''' device.
        ''' </summary>
        Public Overloads Function downloadSingleParameterAllConnectedControlboxList(lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), _
                                                                  bCommit As Boolean, _
                                                                  oParameterType As IControlBox.EnumParameterType, _
                                                                  bVerify As Boolean, _
                                                                  Optional bSendConnect As Boolean = True, _
                                                                  Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadSingleParameterAllConnectedControlboxList(lstSingleParameterParameterization, bCommit, oParameterType, bVerify, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Single-parameter download to an explicit list of controlboxes.
        ''' </summary>
        Public Overloads Function downloadSingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), _
                                                bCommit As Boolean, _
                                                oParameterType As IControlBox.EnumParameterType, _
                                                bVerify As Boolean, _
                                                Optional bSendConnect As Boolean = True, _
                                                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadSingleParameter(lstConnectedControlboxInfo, lstSingleParameterParameterization, bCommit, oParameterType, bVerify, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads the parameters numbered in lstParameterList from the first controlbox. The values
        ''' come back through the ByRef list of index-to-bytes pairs.
        ''' </summary>
        Public Overloads Function uploadSingleParameter(ByVal lstParameterList As List(Of Integer), ByVal oParameterType As IControlBox.EnumParameterType, _
                                              ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors
            Return MyBase.uploadSingleParameter(lstParameterList, oParameterType, lstSingleParameterList)
        End Function

        ''' <summary>
        ''' Reads the same parameter numbers from every connected controlbox into
        ''' dictSingleParameterList, keyed by device.
        ''' </summary>
        Public Overloads Function uploadSingleParameterAllConnectedControlboxList(lstParameterList As List(Of Integer), ByVal oParameterType As IControlBox.EnumParameterType, _
                                                              ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))), _
                                                              Optional bSendConnect As Boolean = True, _
                                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadSingleParameterAllConnectedControlboxList(lstParameterList, oParameterType, dictSingleParameterList, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function


        ''' <summary>
        ''' Single-parameter upload for an explicit device list.
        ''' </summary>
        Public Overloads Function uploadSingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                              lstParameterList As List(Of Integer), ByVal oParameterType As IControlBox.EnumParameterType, _
                                              ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))), _
                                              Optional bSendConnect As Boolean = True, _
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadSingleParameter(lstConnectedControlboxInfo, lstParameterList, oParameterType, dictSingleParameterList, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verifies single parameters on the first controlbox. oParameterType defaults to NORM,
        ''' bFirstDeviceAccess to True and bCommit to False.
        ''' </summary>
        Public Overloads Function verifySingleParameter(lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, _
                                              Optional bFirstDeviceAccess As Boolean = True, _
                                              Optional ByVal oParameterType As IControlBox.EnumParameterType = IControlBox.EnumParameterType.NORM) As enCommunicationErrors
            Return MyBase.verifySingleParameter(lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType)
        End Function

        ''' <summary>
        ''' Single-parameter verify across every connected controlbox, with the same defaults as the
        ''' single-device form.
        ''' </summary>
        Public Overloads Function verifySingleParameterAllConnectedControlboxList(lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, _
                                                            Optional bFirstDeviceAccess As Boolean = True, _
                                                            Optional ByVal oParameterType As IControlBox.EnumParameterType = IControlBox.EnumParameterType.NORM, _
                                                            Optional bSendConnect As Boolean = True, _
                                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifySingleParameterAllConnectedControlboxList(lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Single-parameter verify for an explicit list of controlboxes.
        ''' </summary>
        Public Overloads Function verifySingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                              lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), _
                                              Optional ByVal bCommit As Boolean = False, _
                                              Optional bFirstDeviceAccess As Boolean = True, _
                                              Optional ByVal oParameterType As IControlBox.EnumParameterType = IControlBox.EnumParameterType.NORM, _
                                              Optional bSendConnect As Boolean = True, _
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifySingleParameter(lstConnectedControlboxInfo, lstSingleParameterList, bCommit, bFirstDeviceAccess, oParameterType, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Commits single parameters of the given parameter type on the first controlbox.
        ''' </summary>
        Public Overloads Function commitSingleParameter(oParameterType As IControlBox.EnumParameterType) As enCommunicationErrors
            Return MyBase.commitSingleParameter(oParameterType)
        End Function

        ''' <summary>
        ''' Commits single parameters of the given type on every connected controlbox.
        ''' </summary>
        Public Overloads Function commitSingleParameterAllConnectedControlboxList(oParameterType As IControlBox.EnumParameterType, _
                                                             Optional bSendConnect As Boolean = True, _
                                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.commitSingleParameterAllConnectedControlboxList(oParameterType, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Single-parameter commit for an explicit device list.
        ''' </summary>
        Public Overloads Function commitSingleParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                              ByVal oParameterType As IControlBox.EnumParameterType, _
                                              Optional bSendConnect As Boolean = True, _
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.commitSingleParameter(lstConnectedControlboxInfo, oParameterType, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Asks whether a dongle is attached to the first controlbox. bFastMode is passed through
        ''' unchanged.
        ''' </summary>
        Public Overloads Function checkIsDongleConnected(bFastMode As Boolean) As Boolean
            Return MyBase.checkIsDongleConnected(bFastMode)
        End Function

        ''' <summary>
        ''' Dongle presence check for one specific controlbox.
        ''' </summary>
        Public Overloads Function checkIsDongleConnected(oConnectedControlboxInfo As clsConnectedControlboxInfo, bFastMode As Boolean) As Boolean
            Return MyBase.checkIsDongleConnected(oConnectedControlboxInfo, bFastMode)
        End Function

        ''' <summary>
        ''' Inserts True ahead of iVerifyImageSize and calls the five-argument parametrizeDongle.
        ''' iVerifyImageSize defaults to -1 and is passed as given.
        ''' </summary>
        Public Overloads Function parametrizeDongle(bCommit As Boolean, bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Return parametrizeDongle(bCommit, bVerifyDongleData, bVerifyEpromImage, True, iVerifyImageSize)
        End Function

        ''' <summary>
        ''' Per-device dongle parametrization. True is inserted after bVerifyEpromImage, as in the
        ''' first-device form.
        ''' </summary>
        Public Overloads Function parametrizeDongle(oConnectedControlboxInfo As clsConnectedControlboxInfo, bCommit As Boolean, bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Return parametrizeDongle(oConnectedControlboxInfo, bCommit, bVerifyDongleData, bVerifyEpromImage, True, iVerifyImageSize)
        End Function

        ''' <summary>
        ''' Reads dongle data from the given controlbox through the base method.
        ''' </summary>
        Public Overloads Function uploadDongle(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Return MyBase.uploadDongle(oConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Reads dongle data from the first connected controlbox.
        ''' </summary>
        Public Overloads Function uploadDongle() As enCommunicationErrors
            Return MyBase.uploadDongle()
        End Function

        ''' <summary>
        ''' Reads the dongle data image of the first controlbox without returning parsed data.
        ''' </summary>
        Public Overloads Function readDongleDataImage() As enCommunicationErrors
            Return MyBase.readDongleDataImage()
        End Function

        ''' <summary>
        ''' Reads the dongle data image of a specific controlbox.
        ''' </summary>
        Public Overloads Function readDongleDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Return MyBase.readDongleDataImage(oConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Reads the dongle data image and returns the parsed content through the ByRef
        ''' SDongleData.
        ''' </summary>
        Public Overloads Function readDongleDataImage(ByRef oParsedDongleData As SDongleData) As enCommunicationErrors
            Return MyBase.readDongleDataImage(oParsedDongleData)
        End Function

        ''' <summary>
        ''' Per-device variant that also returns the parsed dongle data through ByRef.
        ''' </summary>
        Public Overloads Function readDongleDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedDongleData As SDongleData) As enCommunicationErrors
            Return MyBase.readDongleDataImage(oConnectedControlboxInfo, oParsedDongleData)
        End Function

        ''' <summary>
        ''' Prepends True to the caller's commit flag and image size. iVerifyImageSize defaults to
        ''' -1.
        ''' </summary>
        Public Overloads Function verifyDongleParameterFileAndDongleData(Optional bCommit As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Return verifyDongleParameterFileAndDongleData(True, bCommit, iVerifyImageSize)
        End Function

        ''' <summary>
        ''' Per-device form of the parameter-file and dongle-data check, with True inserted after
        ''' the device info.
        ''' </summary>
        Public Overloads Function verifyDongleParameterFileAndDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bCommit As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Return verifyDongleParameterFileAndDongleData(oConnectedControlboxInfo, True, bCommit, iVerifyImageSize)
        End Function

        ''' <summary>
        ''' Runs the base upload-and-compare dongle check on the first controlbox.
        ''' </summary>
        Public Overloads Function verifyDongleDataUploadCompareCheck() As enCommunicationErrors
            Return MyBase.verifyDongleDataUploadCompareCheck()
        End Function

        ''' <summary>
        ''' Upload-and-compare dongle check for a specific controlbox.
        ''' </summary>
        Public Overloads Function verifyDongleDataUploadCompareCheck(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Return MyBase.verifyDongleDataUploadCompareCheck(oConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Calls the one-argument overload with True, which, not being declared here, resolves to
        ''' the base.
        ''' </summary>
        Public Overloads Function verifyDongleDataUploadFormatAndCRC() As enCommunicationErrors
            Return verifyDongleDataUploadFormatAndCRC(True)
        End Function

        ''' <summary>
        ''' Per-device format and CRC check with True appended after the device info.
        ''' </summary>
        Public Overloads Function verifyDongleDataUploadFormatAndCRC(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Return verifyDongleDataUploadFormatAndCRC(oConnectedControlboxInfo, True)
        End Function

        ''' <summary>
        ''' Reads the HS touch parameter text of the first controlbox into the ByRef string.
        ''' </summary>
        Public Overloads Function uploadHSTouchParameter(ByRef sHSTouchParameter As String) As enCommunicationErrors
            Return MyBase.uploadHSTouchParameter(sHSTouchParameter)
        End Function


        ''' <summary>
        ''' Reads the HS touch parameter text of every connected controlbox into a device-keyed
        ''' dictionary.
        ''' </summary>
        Public Overloads Function uploadHSTouchParameterAllConnectedControlboxList(ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, String), _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadHSTouchParameterAllConnectedControlboxList(dictHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' HS touch upload for an explicit list, with failures in the ByRef error dictionary.
        ''' </summary>
        Public Overloads Function uploadHSTouchParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, String), _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadHSTouchParameter(lstConnectedControlboxInfo, dictHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes the HS touch parameter text to the first controlbox.
        ''' </summary>
        Public Overloads Function downloadHSTouchParameter(sHSTouchParameter As String) As enCommunicationErrors
            Return MyBase.downloadHSTouchParameter(sHSTouchParameter)
        End Function

        ''' <summary>
        ''' Writes the same HS touch text to every connected controlbox.
        ''' </summary>
        Public Overloads Function downloadHSTouchParameterAllConnectedControlboxList(sHSTouchParameter As String, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadHSTouchParameterAllConnectedControlboxList(sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' HS touch download for an explicit device list.
        ''' </summary>
        Public Overloads Function downloadHSTouchParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), sHSTouchParameter As String, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.downloadHSTouchParameter(lstConnectedControlboxInfo, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verifies the HS touch text on the first controlbox.
        ''' </summary>
        Public Overloads Function verifyHSTouchParameter(sHSTouchParameter As String) As enCommunicationErrors
            Return MyBase.verifyHSTouchParameter(sHSTouchParameter)
        End Function

        ''' <summary>
        ''' HS touch verify across every connected controlbox.
        ''' </summary>
        Public Overloads Function verifyHSTouchParameterAllConnectedControlboxList(sHSTouchParameter As String, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyHSTouchParameterAllConnectedControlboxList(sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' HS touch verify for an explicit device list.
        ''' </summary>
        Public Overloads Function verifyHSTouchParameter(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), sHSTouchParameter As String, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.verifyHSTouchParameter(lstConnectedControlboxInfo, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Checks the LOGIClink image version against the given parameter definition.
        ''' </summary>
        Public Overloads Function checkLOGIClinkImageVersion(oLogicLinkLLParameterDefinition As ObjectData.LogicLinkLLParameterDefinition) As enCommunicationErrors
            Return MyBase.checkLOGIClinkImageVersion(oLogicLinkLLParameterDefinition)
        End Function

        ''' <summary>
        ''' Verifies LOGIClink parameters of the given layer. bCommit defaults to False and
        ''' bFirstDeviceAccess to True.
        ''' </summary>
        Public Overloads Function verifyLOGIClinkParameter(oParameterType As LogicLink.EnumParameterLayer, lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), Optional ByVal bCommit As Boolean = False, Optional bFirstDeviceAccess As Boolean = True) As enCommunicationErrors
            Return MyBase.verifyLOGIClinkParameter(oParameterType, lstSingleParameterList, bCommit, bFirstDeviceAccess)
        End Function

        ''' <summary>
        ''' Writes LOGIClink parameters of the given layer, optionally committing and verifying.
        ''' </summary>
        Public Overloads Function downloadLOGIClinkParameter(oParameterType As LogicLink.EnumParameterLayer, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), _
                                         ByVal bCommit As Boolean, ByVal bVerify As Boolean) As enCommunicationErrors
            Return MyBase.downloadLOGIClinkParameter(oParameterType, lstSingleParameterParameterization, bCommit, bVerify)
        End Function

        ''' <summary>
        ''' Reads the power supply parameter text into the ByRef string.
        ''' </summary>
        Public Overloads Function uploadPowerSupplyParameter(ByRef sPowerSupplyParameter As String) As enCommunicationErrors
            Return MyBase.uploadPowerSupplyParameter(sPowerSupplyParameter)
        End Function

        ''' <summary>
        ''' Writes the power supply parameter text. The Version argument is passed to the base
        ''' unchanged.
        ''' </summary>
        Public Overloads Function downloadPowerSupplyParameter(sPowerSupplyParameter As String, oVersion As Version) As enCommunicationErrors
            Return MyBase.downloadPowerSupplyParameter(sPowerSupplyParameter, oVersion)
        End Function

        ''' <summary>
        ''' Verifies the power supply parameter text for the given Version.
        ''' </summary>
        Public Overloads Function verifyPowerSupplyParameter(sPowerSupplyParameter As String, oVersion As Version) As enCommunicationErrors
            Return MyBase.verifyPowerSupplyParameter(sPowerSupplyParameter, oVersion)
        End Function

        ''' <summary>
        ''' Loads and parses a flash hex file from strFilePath. It must succeed before a firmware
        ''' flash has data to write.
        ''' </summary>
        Public Overloads Function loadAndParseFlashHexFile(strFilePath As String) As enCommunicationErrors
            Return MyBase.loadAndParseFlashHexFile(strFilePath)
        End Function

        ''' <summary>
        ''' Flashes firmware with the first two arguments fixed at False and True and the caller's
        ''' auto-detect flag third. The call is logged under the name doFlashFirmwareProduction.
        ''' </summary>
        Public Overloads Function flashFirmwareProduction(bFlashImageDeviceAutoDetect As Boolean) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("doFlashFirmwareProduction", "START")

            Dim eRet As enCommunicationErrors = Me.flashFirmware(False, True, bFlashImageDeviceAutoDetect)

            ' The enum value is compared with zero to decide the log level. A non-zero code is
            ' logged as T_ERROR/ERR, and both branches return the same eRet.
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("doFlashFirmwareProduction", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("doFlashFirmwareProduction", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If

        End Function

        ''' <summary>
        ''' Same logged flash as the overload above, with False in the third position instead of a
        ''' caller-supplied auto-detect flag.
        ''' </summary>
        Public Overloads Function flashFirmwareProduction() As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("doFlashFirmwareProduction", "START")

            Dim eRet As enCommunicationErrors = Me.flashFirmware(False, True, False)

            ' Zero counts as success for logging. Both branches return eRet unchanged.
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("doFlashFirmwareProduction", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("doFlashFirmwareProduction", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If

        End Function

        ''' <summary>
        ''' Asks the base whether the branding permits communication with the first controlbox.
        ''' </summary>
        Public Overloads Function isCBCommunicationAllowedOfBranding() As Boolean
            Return MyBase.isCBCommunicationAllowedOfBranding()
        End Function

        ''' <summary>
        ''' Branding check across every connected controlbox. The optional allowed and not-allowed
        ''' lists are ByVal, so only lists the caller already created can receive entries.
        ''' </summary>
        Public Overloads Function isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(Optional ByVal lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(lstAllowedConnectedControlboxInfo, lstNotAllowedConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Branding check for an explicit device list. The result lists are ByVal here as well.
        ''' </summary>
        Public Overloads Function isCBCommunicationAllowedOfBranding(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByVal lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.isCBCommunicationAllowedOfBranding(lstConnectedControlboxInfo, lstAllowedConnectedControlboxInfo, lstNotAllowedConnectedControlboxInfo)
        End Function


        ''' <summary>
        ''' Sends the go-to-bootloader command through the base method.
        ''' </summary>
        Public Overloads Function sendGotoBootloaderCommand() As enCommunicationErrors
            Return MyBase.sendGotoBootloaderCommand()
        End Function


        ''' <summary>
        ''' Returns the global parameter image size of the first connected device. bReadSizeFromCB
        ''' is passed through.
        ''' </summary>
        Public Overloads Function getGlobalParameterImageSizeFirstConnectedDevice(bReadSizeFromCB As Boolean) As Integer
            Return MyBase.getGlobalParameterImageSizeFirstConnectedDevice(bReadSizeFromCB)
        End Function

        ''' <summary>
        ''' Returns the global parameter image size per connected controlbox as a device-keyed
        ''' dictionary.
        ''' </summary>
        Public Overloads Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean) As Dictionary(Of clsConnectedControlboxInfo, Integer)
            Return MyBase.getGlobalParameterImageSize(bReadSizeFromCB)
        End Function

        ''' <summary>
        ''' Image sizes for an explicit device list.
        ''' </summary>
        Public Overloads Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, Integer)
            Return MyBase.getGlobalParameterImageSize(bReadSizeFromCB, lstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Reads raw data from the first controlbox into the ByRef byte array.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByRef aDataRead() As Byte) As enCommunicationErrors
            Return MyBase.readDataFromCB(aDataRead)
        End Function

        ''' <summary>
        ''' Writes raw data. Unlike most members it returns an Integer instead of
        ''' enCommunicationErrors, and bBeginParameterDownload defaults to True.
        ''' </summary>
        Public Overloads Function writeDataToCB(ByRef aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True) As Integer
            Return MyBase.writeDataToCB(aDataWrite, bBeginParameterDownload)
        End Function

        ''' <summary>
        ''' Logged commit, recorded as commitDataToCB. It delegates to the commitWrittenDataToCB
        ''' overload that takes one argument and passes it Nothing.
        ''' </summary>
        Public Overloads Function commitWrittenDataToCB() As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("commitDataToCB", "START")

            Dim eRet As enCommunicationErrors = commitWrittenDataToCB(Nothing)

            ' Zero is the success test for logging. A non-zero code is logged as T_ERROR/ERR and
            ' returned unchanged.
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("commitDataToCB", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("commitDataToCB", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' Reads the parametrization user and date text of a specific controlbox through ByRef. It
        ''' is unlogged, unlike the first-device overload below.
        ''' </summary>
        Public Overloads Function readParametrizationInfos(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationUserDateTimeInfo As String) As Boolean
            Return MyBase.readParametrizationInfos(oConnectedControlboxInfo, strParametrizationUserDateTimeInfo)
        End Function

        ''' <summary>
        ''' Reads parametrization info from the first controlbox. A False result is logged as
        ''' T_WARNING rather than T_ERROR.
        ''' </summary>
        Public Overloads Function readParametrizationInfos(ByRef strParametrizationUserDateTimeInfo As String) As Boolean
            Call clsFastDebugLogger.doFastLoggingDebugMode("readParametrizationInfos", "START")

            Dim bRetVal = MyBase.readParametrizationInfos(strParametrizationUserDateTimeInfo)

            If bRetVal = True Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("readParametrizationInfos", "STOP")
                Return bRetVal
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("readParametrizationInfos", "STOP", "CT-CMD", Logging.enLogType.T_WARNING, Logging.enLogStatus.ERR)
                Return bRetVal
            End If
        End Function

        ''' <summary>
        ''' Reads parametrization info from every connected controlbox. Devices that failed come
        ''' back in a plain list, not an error-code dictionary.
        ''' </summary>
        Public Overloads Function readParametrizationInfosAllConnectedControlboxList(ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                    Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readParametrizationInfosAllConnectedControlboxList(dictParametrizationUserDateTimeInfo, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Parametrization info read for an explicit device list, with failed devices collected in
        ''' the ByRef list.
        ''' </summary>
        Public Overloads Function readParametrizationInfos(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String), _
                                    Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readParametrizationInfos(lstConnectedControlboxInfo, dictParametrizationUserDateTimeInfo, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes parametrization info to the first controlbox. A False result is logged as a
        ''' warning.
        ''' </summary>
        Public Overloads Function writeParametrizationInfos() As Boolean
            Call clsFastDebugLogger.doFastLoggingDebugMode("writeParametrizationInfos", "START")

            Dim bRetVal = MyBase.writeParametrizationInfos()

            If bRetVal = True Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeParametrizationInfos", "STOP")
                Return bRetVal
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeParametrizationInfos", "STOP", "CT-CMD", Logging.enLogType.T_WARNING, Logging.enLogStatus.ERR)
                Return bRetVal
            End If
        End Function

        ''' <summary>
        ''' Writes parametrization info to every connected controlbox and returns failed devices in
        ''' the ByRef list.
        ''' </summary>
        Public Overloads Function writeParametrizationInfosAllConnectedControlboxList(Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.writeParametrizationInfosAllConnectedControlboxList(lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Parametrization info write for an explicit device list.
        ''' </summary>
        Public Overloads Function writeParametrizationInfos(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.writeParametrizationInfos(lstConnectedControlboxInfo, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads the displayed controlbox name, with retries, into strCustomStationID. It returns
        ''' True as soon as one read succeeds.
        ''' </summary>
        Public Function readControlboxName(ByRef strCustomStationID As String) As Boolean
            Dim bRetVal As Boolean = False

            ' Read Controlbox name from CustomStationID or PLC Name
            Call clsFastDebugLogger.doFastLoggingDebugMode("uploadControlboxName", "START")
            ' The counter runs 0, 1, 2, so there are up to three attempts. If the first two fail
            ' and the third succeeds, i is 2 when the loop exits. A failure on all three leaves
            ' bRetVal False.
            Dim i As Integer = 0
            While i <= 2
                ' Each attempt calls the same ByRef read, so strCustomStationID holds whatever the
                ' last attempt wrote, including after a failed attempt.
                bRetVal = readDisplayedControlboxName(strCustomStationID)
                If bRetVal = True Then Exit While
                i = i + 1
            End While

            If bRetVal = True Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("uploadControlboxName", "STOP")
            Else
                ' After three failed attempts the STOP entry is logged as T_WARNING/ERR under the
                ' name uploadControlboxName.
                Call clsFastDebugLogger.doFastLoggingDebugMode("uploadControlboxName", "STOP", "CT-CMD", Logging.enLogType.T_WARNING, Logging.enLogStatus.ERR)
            End If

            Return bRetVal
        End Function

        ''' <summary>
        ''' Reads the displayed names of every connected controlbox into a device-keyed dictionary.
        ''' There is no retry loop here.
        ''' </summary>
        Public Overloads Function readDisplayedControlboxNameAllConnectedControlboxList(ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                        Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readDisplayedControlboxNameAllConnectedControlboxList(dictDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Displayed-name read for an explicit device list, with failed devices in the ByRef list.
        ''' </summary>
        Public Overloads Function readDisplayedControlboxName(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String), _
                                        Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readDisplayedControlboxName(lstConnectedControlboxInfo, dictDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes and checks the displayed name on the first controlbox, logged as
        ''' downloadControlboxName. writeInternalProductInfo calls this with an empty string.
        ''' </summary>
        Public Overloads Function writeAndVerifyDisplayedControlboxName(ByVal strCustomControlboxName As String) As Boolean
            Call clsFastDebugLogger.doFastLoggingDebugMode("downloadControlboxName", "START")

            Dim bRetVal = MyBase.writeAndVerifyDisplayedControlboxName(strCustomControlboxName)

            If bRetVal = True Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("downloadControlboxName", "STOP")
                Return bRetVal
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("downloadControlboxName", "STOP", "CT-CMD", Logging.enLogType.T_WARNING, Logging.enLogStatus.ERR)
                Return bRetVal
            End If
        End Function

        ''' <summary>
        ''' Writes and verifies the same displayed name on every connected controlbox without
        ''' logging.
        ''' </summary>
        Public Overloads Function writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(ByVal strDisplayedControlboxName As String, _
                                                                                       Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Displayed-name write and verify for an explicit device list.
        ''' </summary>
        Public Overloads Function writeAndVerifyDisplayedControlboxName(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strDisplayedControlboxName As String, _
                                                         Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.writeAndVerifyDisplayedControlboxName(lstConnectedControlboxInfo, strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Builds a summary per controlbox of product ID, parameter file name, link config and the
        ''' change and creator user and date metadata. LOGIClink networks get one entry per listed
        ''' device. Other controlboxes get at most one entry, and only when the software is
        ''' activated.
        ''' </summary>
        Public Function uploadControlboxIDDataSummary(oSessionData As ObjectData.ISessionData, _
                                                      bIsSoftwareActivated As Boolean, _
                                                      ByRef dictCBSummary As Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)) As enCommunicationErrors
            Dim eErrCode As enCommunicationErrors = enCommunicationErrors.OK_NoERR
            Dim strProductID As String = ""

            ' The caller's dictionary is replaced with a new, empty one, so earlier contents never
            ' survive a call.
            dictCBSummary = New Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)
            ' The branch depends only on the first connected device's class. A mixed list is
            ' handled the same way as its first entry.
            If FirstConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.LOGICLINK Then
                ' loop through all devices in LCB network
                For Each device As clsConnectedControlboxInfo In ConnectedControlboxInfoList
                    ' These strings are declared inside the loop, so each device starts with empty
                    ' values. A device whose metadata read is skipped shows blanks instead of the
                    ' previous device's values.
                    Dim LinkConfig As String = ""
                    Dim BT_UserChanged As String = ""
                    Dim BT_DateChanged As String = ""
                    Dim BT_UserCreator As String = ""
                    Dim BT_DateCreator As String = ""

                    ' The product ID is a text prefix plus the network node identification. A node
                    ' identification of 5 gives "Network Serial: 5".
                    strProductID = "Network Serial: " & device.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString()
                    Dim strParameterfile As String = ""
                    ' A device whose parametrization read fails keeps OK_NoERR as its own code in
                    ' the summary, together with empty metadata strings.
                    Dim eDeviceErrCode As enCommunicationErrors = enCommunicationErrors.OK_NoERR
                    ' Metadata is uploaded only after the parametrization info was read
                    ' successfully. That read also supplies strParameterfile.
                    If readParametrizationInfos(device, strParameterfile) = True Then
                        eDeviceErrCode = uploadMetaData(device, LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator)
                        ' eErrCode is overwritten per device, so the returned code is that of the
                        ' last device whose parametrization read succeeded. With three devices, if
                        ' the second fails that read, the result is the third device's metadata
                        ' code.
                        eErrCode = eDeviceErrCode
                    End If

                    ' Duplicate entries in ConnectedControlboxInfoList are skipped. Only the first
                    ' occurrence of a device produces a summary entry.
                    If dictCBSummary.ContainsKey(device) = False Then
                        dictCBSummary.Add(device, New SControlboxIDDataSummary(eDeviceErrCode, strParameterfile, strProductID, LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator))
                    End If
                Next
            Else
                ' For non-LOGIClink controlboxes the product ID is the parsed CONFIGREV ID data,
                ' read even when no summary entry will be added.
                strProductID = readIDDataParsed(enCBIDData.CONFIGREV)
                ' Without activated software, no entry is added. The method returns an empty
                ' dictionary and OK_NoERR.
                If bIsSoftwareActivated = True Then
                    Dim LinkConfig As String = ""
                    Dim BT_UserChanged As String = ""
                    Dim BT_DateChanged As String = ""
                    Dim BT_UserCreator As String = ""
                    Dim BT_DateCreator As String = ""
                    Dim strParameterfile As String = ""

                    If readParametrizationInfos(strParameterfile) = True Then
                        ' Only a successful parametrization read leads to the metadata upload. On
                        ' a failed read the summary carries OK_NoERR and empty metadata.
                        eErrCode = uploadMetaData(LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator)
                    End If

                    ' The key is a newly constructed clsConnectedControlboxInfo around a new
                    ' ControlBox and oSessionData, not FirstConnectedControlboxInfo.
                    dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox, oSessionData), New SControlboxIDDataSummary(eErrCode, strParameterfile, strProductID, LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator))
                End If
            End If

            ' The return value reflects the metadata upload code only. Failed parametrization
            ' reads do not change it from OK_NoERR.
            Return eErrCode
        End Function

        ''' <summary>
        ''' Same summary as uploadControlboxIDDataSummary but limited to the first connected
        ''' controlbox. For LOGIClink it always adds exactly one entry keyed by
        ''' FirstConnectedControlboxInfo.
        ''' </summary>
        Public Function uploadControlboxIDDataSummaryFirstConnectedDevice(oSessionData As ObjectData.ISessionData, _
                                                      bIsSoftwareActivated As Boolean, _
                                                      ByRef dictCBSummary As Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)) As enCommunicationErrors
            Dim eErrCode As enCommunicationErrors = enCommunicationErrors.OK_NoERR
            Dim strProductID As String = ""

            ' The caller's dictionary is always replaced by a fresh empty one before anything is
            ' read.
            dictCBSummary = New Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)

            If FirstConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.LOGICLINK Then
                Dim strControlboxID As String = readIDDataParsed(FirstConnectedControlboxInfo, enCBIDData.CONFIGREV)

                Dim LinkConfig As String = ""
                Dim BT_UserChanged As String = ""
                Dim BT_DateChanged As String = ""
                Dim BT_UserCreator As String = ""
                Dim BT_DateCreator As String = ""

                ' Product ID format matches the list variant: the "Network Serial: " prefix plus
                ' the node identification as text.
                strProductID = "Network Serial: " & FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString()
                Dim strParameterfile As String = ""
                ' Metadata is fetched only after the parametrization info read succeeds. Otherwise
                ' the entry holds empty strings and OK_NoERR.
                If readParametrizationInfos(FirstConnectedControlboxInfo, strParameterfile) = True Then
                    eErrCode = uploadMetaData(FirstConnectedControlboxInfo, LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator)
                End If

                ' The entry is added unconditionally in this branch, so a LOGIClink call always
                ' returns exactly one summary.
                dictCBSummary.Add(FirstConnectedControlboxInfo, New SControlboxIDDataSummary(eErrCode, strParameterfile, strProductID, LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator))
            Else
                ' Non-LOGIClink product ID is the parsed CONFIGREV ID data of the first
                ' controlbox.
                strProductID = readIDDataParsed(enCBIDData.CONFIGREV)
                ' Without activated software no entry is added, and the result is an empty
                ' dictionary with OK_NoERR.
                If bIsSoftwareActivated = True Then
                    Dim LinkConfig As String = ""
                    Dim BT_UserChanged As String = ""
                    Dim BT_DateChanged As String = ""
                    Dim BT_UserCreator As String = ""
                    Dim BT_DateCreator As String = ""
                    Dim strParameterfile As String = ""

                    If readParametrizationInfos(strParameterfile) = True Then
                        eErrCode = uploadMetaData(LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator)
                    End If

                    ' As in the list variant, the key is a newly built info object rather than
                    ' FirstConnectedControlboxInfo.
                    dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox, oSessionData), New SControlboxIDDataSummary(eErrCode, strParameterfile, strProductID, LinkConfig, BT_UserChanged, BT_DateChanged, BT_UserCreator, BT_DateCreator))
                End If
            End If

            Return eErrCode
        End Function


        ''' <summary>
        ''' Reads a device's metadata, with one retry, and copies selected entries into the five
        ''' ByRef strings. An output whose metadata type is absent keeps the value the caller passed
        ''' in.
        ''' </summary>
        Public Function uploadMetaData(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors
            Dim eErrCode As enCommunicationErrors = enCommunicationErrors.OK_NoERR
            ' The list is created once and passed ByRef to every attempt. The loop below reads
            ' whatever list the last attempt left in lstMetadata.
            Dim lstMetadata As New List(Of ObjectData.clsMetadataElement)
            Dim i As Integer = 0
            ' The counter runs 0 and 1, so there are at most two reads. A first failure followed
            ' by success stops with i = 1. Two failures return the second error code.
            While i <= 1
                eErrCode = readMetadata(oConnectedControlboxInfo, lstMetadata)
                ' Zero is treated as success. Any non-zero code triggers the single retry.
                If eErrCode = 0 Then Exit While
                i = i + 1
            End While

            ' The metadata is parsed even when both attempts failed, so values from a partly
            ' filled list can still reach the outputs alongside a non-zero return code.
            For Each metadata As Garrovik.ObjectData.clsMetadataElement In lstMetadata
                ' Only five metadata types are mapped and all others are ignored. If a type occurs
                ' twice, the later element's value wins because each match simply overwrites the
                ' output.
                Select Case metadata.MetadataTypeEn
                    Case ObjectData.enMetadataType.XML_ORIGINALNAME
                        strFilename = metadata.Value
                    Case ObjectData.enMetadataType.SIG_USER
                        strUserChanged = metadata.Value
                    Case ObjectData.enMetadataType.SIG_DATE
                        strDateChanged = metadata.Value
                    Case ObjectData.enMetadataType.CREATOR_USER
                        strUserCreator = metadata.Value
                    Case ObjectData.enMetadataType.CREATOR_DATE
                        strDateCreator = metadata.Value
                End Select
            Next

            ' Returns the code of the last read attempt, independent of how many outputs were
            ' filled.
            Return eErrCode
        End Function


        ''' <summary>
        ''' First-controlbox variant of the metadata extraction. It has the same two-attempt loop
        ''' and the same five mapped types, but reads through readMetadataFirstConnectedControlbox.
        ''' </summary>
        Public Function uploadMetaData(ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors
            Dim eErrCode As enCommunicationErrors = enCommunicationErrors.OK_NoERR
            Dim lstMetadata As New List(Of ObjectData.clsMetadataElement)
            Dim i As Integer = 0
            While i <= 1
                eErrCode = readMetadataFirstConnectedControlbox(lstMetadata)
                ' Zero ends the retry loop. A second failure leaves eErrCode at that second code.
                If eErrCode = 0 Then Exit While
                i = i + 1
            End While

            ' Parsing runs regardless of eErrCode. Outputs for missing types keep the caller's
            ' values.
            For Each metadata As Garrovik.ObjectData.clsMetadataElement In lstMetadata
                Select Case metadata.MetadataTypeEn
                    Case ObjectData.enMetadataType.XML_ORIGINALNAME
                        strFilename = metadata.Value
                    Case ObjectData.enMetadataType.SIG_USER
                        strUserChanged = metadata.Value
                    Case ObjectData.enMetadataType.SIG_DATE
                        strDateChanged = metadata.Value
                    Case ObjectData.enMetadataType.CREATOR_USER
                        strUserCreator = metadata.Value
                    Case ObjectData.enMetadataType.CREATOR_DATE
                        strDateCreator = metadata.Value
                End Select
            Next

            ' The returned code is the last attempt's, not a summary of how many fields were
            ' found.
            Return eErrCode
        End Function

        ''' <summary>
        ''' Reads the FW version of the first controlbox into the ByRef Version.
        ''' </summary>
        Public Overloads Function readIDFWVersion(ByRef oFWVersion As Version) As Boolean
            Return MyBase.readIDFWVersion(oFWVersion)
        End Function

        ''' <summary>
        ''' Reads FW versions of every connected controlbox. The failed-device list is ByVal here,
        ''' so only a list the caller already created can carry failures back.
        ''' </summary>
        Public Overloads Function readIDFWVersionAllConnectedControlboxList(ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), _
                                                        Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readIDFWVersionAllConnectedControlboxList(dictVersionInfo, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' FW version read for an explicit device list. The failure list is ByVal.
        ''' </summary>
        Public Overloads Function readIDFWVersion(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), _
                                        Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readIDFWVersion(lstConnectedControlboxInfo, dictVersionInfo, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Returns the production data of the first controlbox as a hex string.
        ''' </summary>
        Public Overloads Function readProductionDataHexString() As String
            Return MyBase.readProductionDataHexString()
        End Function

        ''' <summary>
        ''' Production data hex strings for every connected controlbox, keyed by device info.
        ''' </summary>
        Public Overloads Function readProductionDataHexStringAllConnectedControlboxList() As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.readProductionDataHexStringAllConnectedControlboxList()
        End Function

        ''' <summary>
        ''' Production data hex strings for an explicit device list.
        ''' </summary>
        Public Overloads Function readProductionDataHexString(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.readProductionDataHexString(lstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Returns the parsed ID production data of the first controlbox as text.
        ''' </summary>
        Public Overloads Function readIDProductionDataParsed() As String
            Return MyBase.readIDProductionDataParsed()
        End Function

        ''' <summary>
        ''' Parsed ID production data for every connected controlbox.
        ''' </summary>
        Public Overloads Function readIDProductionDataParsedAllConnectedControlboxList() As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.readIDProductionDataParsedAllConnectedControlboxList()
        End Function

        ''' <summary>
        ''' Parsed ID production data for an explicit device list.
        ''' </summary>
        Public Overloads Function readIDProductionDataParsed(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.readIDProductionDataParsed(lstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Queries the connected controlboxes for the EEPROM processor flag named here. Per-device
        ''' results come back through the ByRef error dictionary.
        ''' </summary>
        Public Overloads Function readHasControlboxEEPROMProcessorBugDataFlashNotErasable(Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.readHasControlboxEEPROMProcessorBugDataFlashNotErasable(dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' The same EEPROM processor query restricted to an explicit device list.
        ''' </summary>
        Public Overloads Function readHasControlboxEEPROMProcessorBugDataFlashNotErasable(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.readHasControlboxEEPROMProcessorBugDataFlashNotErasable(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes the internal product info to the first controlbox. On success it also clears the
        ''' displayed controlbox name, and the whole step is logged.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "START")
            ' Application.DoEvents processes pending window messages, so the UI can repaint before
            ' the blocking write.
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.writeInternalProductInfo(oInternalProductInfo)
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP")

                ' Calls this class's logged writeAndVerifyDisplayedControlboxName with an empty
                ' name. Its Boolean result is discarded, so eRet reflects only the product info
                ' write.
                writeAndVerifyDisplayedControlboxName("")
                Return eRet
            Else
                ' On failure the displayed name is left untouched and the base code is returned
                ' after logging T_ERROR/ERR.
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' List-wide product info write. On OK_NoERR it clears the displayed name on every
        ''' connected controlbox through the base method directly, without logging, and ignores that
        ''' result.
        ''' </summary>
        Public Overloads Function writeInternalProductInfoAllConnectedControlboxList(ByVal oInternalProductInfo As SInternalProductInfo, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = MyBase.writeInternalProductInfoAllConnectedControlboxList(oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
            If eRet = enCommunicationErrors.OK_NoERR Then
                MyBase.writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList("")
            End If
            Return eRet
        End Function

        ''' <summary>
        ''' Product info write for an explicit list. When it returns OK_NoERR, the displayed name of
        ''' the same list is cleared and that result is ignored.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oInternalProductInfo As SInternalProductInfo, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = MyBase.writeInternalProductInfo(lstConnectedControlboxInfo, oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
            If eRet = enCommunicationErrors.OK_NoERR Then
                MyBase.writeAndVerifyDisplayedControlboxName(lstConnectedControlboxInfo, "")
            End If
            Return eRet
        End Function

        ''' <summary>
        ''' String-based product info write with the same sequence as the structured form: DoEvents,
        ''' write, then clear the displayed name only on success.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(strProdInfo As String) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "START")
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.writeInternalProductInfo(strProdInfo)
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP")

                ' The name-clearing result is discarded. Only the product info code is returned.
                writeAndVerifyDisplayedControlboxName("")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeInternalProductInfo", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' List-wide string product info write. Name clearing goes through MyBase without logging,
        ''' only on OK_NoERR.
        ''' </summary>
        Public Overloads Function writeInternalProductInfoAllConnectedControlboxList(ByVal strProdInfo As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = MyBase.writeInternalProductInfoAllConnectedControlboxList(strProdInfo, dictConnectedControlboxInfoWithErrors)
            If eRet = enCommunicationErrors.OK_NoERR Then
                MyBase.writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList("")
            End If
            Return eRet
        End Function

        ''' <summary>
        ''' Explicit-list string product info write, followed by clearing the displayed name of
        ''' those devices on success.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strProdInfo As String, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = MyBase.writeInternalProductInfo(lstConnectedControlboxInfo, strProdInfo, dictConnectedControlboxInfoWithErrors)
            If eRet = enCommunicationErrors.OK_NoERR Then
                MyBase.writeAndVerifyDisplayedControlboxName(lstConnectedControlboxInfo, "")
            End If
            Return eRet
        End Function

        ''' <summary>
        ''' Reads the IU characteristic text of the first controlbox with the base's second argument
        ''' fixed at False, and logs the step.
        ''' </summary>
        Public Overloads Function readIUCharacteristic(ByRef strIUCharacteristicString As String) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("readIUCharacteristic", "START")
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.readIUCharacteristic(strIUCharacteristicString, False)
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("readIUCharacteristic", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("readIUCharacteristic", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' Calls the three-argument list-wide overload, which resolves to the base, with False
        ''' inserted before the error dictionary.
        ''' </summary>
        Public Overloads Function readIUCharacteristicAllConnectedControlboxList(ByRef dictIUCharacteristic As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return readIUCharacteristicAllConnectedControlboxList(dictIUCharacteristic, False, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Explicit-list IU characteristic read with False inserted before the error dictionary,
        ''' matching the fixed flag of the single-device read.
        ''' </summary>
        Public Overloads Function readIUCharacteristic(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                             ByRef dictIUCharacteristic As Dictionary(Of clsConnectedControlboxInfo, String), _
                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return readIUCharacteristic(lstConnectedControlboxInfo, dictIUCharacteristic, False, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes the IU characteristic text to the first controlbox. Success here is tested
        ''' against OK_NoERR rather than zero.
        ''' </summary>
        Public Overloads Function writeIUCharacteristic(strIUCharacteristicString As String) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("writeIUCharacteristic", "START")
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.writeIUCharacteristic(strIUCharacteristicString)
            If eRet = enCommunicationErrors.OK_NoERR Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeIUCharacteristic", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeIUCharacteristic", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' Writes the same IU characteristic text to every connected controlbox without logging.
        ''' </summary>
        Public Overloads Function writeIUCharacteristicAllConnectedControlboxList(strIUCharacteristicString As String, _
                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.writeIUCharacteristicAllConnectedControlboxList(strIUCharacteristicString, dictConnectedControlboxInfoWithErrors)
        End Function
        ''' <summary>
        ''' IU characteristic write for an explicit device list.
        ''' </summary>
        Public Overloads Function writeIUCharacteristic(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), strIUCharacteristicString As String, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.writeIUCharacteristic(lstConnectedControlboxInfo, strIUCharacteristicString, dictConnectedControlboxInfoWithErrors)
        End Function


        ''' <summary>
        ''' Reads HW calibration text from the first controlbox with the base's second argument
        ''' fixed at False, and logs the step.
        ''' </summary>
        Public Overloads Function readHWCalibData(ByRef strHWCalibDataString As String) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("readHWCalibData", "START")
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.readHWCalibData(strHWCalibDataString, False)
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("readHWCalibData", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("readHWCalibData", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' List-wide HW calibration read, with False inserted before the error dictionary and
        ''' resolved to the base overload.
        ''' </summary>
        Public Overloads Function readHWCalibDataAllConnectedControlboxList(ByRef dictHWCalibData As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return readHWCalibDataAllConnectedControlboxList(dictHWCalibData, False, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Explicit-list HW calibration read with the same inserted False flag.
        ''' </summary>
        Public Overloads Function readHWCalibData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                             ByRef dictHWCalibData As Dictionary(Of clsConnectedControlboxInfo, String), _
                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return readHWCalibData(lstConnectedControlboxInfo, dictHWCalibData, False, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Writes the HW calibration text to the first controlbox, wrapped in START/STOP logging.
        ''' </summary>
        Public Overloads Function writeHWCalibData(strHWCalibDataString As String) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("writeHWCalibData", "START")
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.writeHWCalibData(strHWCalibDataString)

            If eRet = enCommunicationErrors.OK_NoERR Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeHWCalibData", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("writeHWCalibData", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' Writes the same HW calibration text to every connected controlbox without logging.
        ''' </summary>
        Public Overloads Function writeHWCalibDataAllConnectedControlboxList(strHWCalibDataString As String, _
                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.writeHWCalibDataAllConnectedControlboxList(strHWCalibDataString, dictConnectedControlboxInfoWithErrors)
        End Function
        ''' <summary>
        ''' HW calibration write for an explicit device list.
        ''' </summary>
        Public Overloads Function writeHWCalibData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), strHWCalibDataString As String, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.writeHWCalibData(lstConnectedControlboxInfo, strHWCalibDataString, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Merges strHWCalibDataString into the device data according to strHWCalibDataMergePattern
        ''' and writes the result. How the merge works is up to the base method.
        ''' </summary>
        Public Overloads Function mergeAndWriteHWCalibData(strHWCalibDataString As String, strHWCalibDataMergePattern As String) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("mergeAndWriteHWCalibData", "START")
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.mergeAndWriteHWCalibData(strHWCalibDataString, strHWCalibDataMergePattern)

            If eRet = enCommunicationErrors.OK_NoERR Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("mergeAndWriteHWCalibData", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("mergeAndWriteHWCalibData", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' Merge-and-write of HW calibration data on every connected controlbox.
        ''' </summary>
        Public Overloads Function mergeAndWriteHWCalibDataAllConnectedControlboxList(strHWCalibDataString As String, strHWCalibDataMergePattern As String, _
                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.mergeAndWriteHWCalibDataAllConnectedControlboxList(strHWCalibDataString, strHWCalibDataMergePattern, dictConnectedControlboxInfoWithErrors)
        End Function
        ''' <summary>
        ''' Merge-and-write of HW calibration data for an explicit device list.
        ''' </summary>
        Public Overloads Function mergeAndWriteHWCalibData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), strHWCalibDataString As String, strHWCalibDataMergePattern As String, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.mergeAndWriteHWCalibData(lstConnectedControlboxInfo, strHWCalibDataString, strHWCalibDataMergePattern, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Merges the given calibration text with already uploaded text according to the pattern.
        ''' The merged text is returned through strMergedHWCalibDataString, and the step is logged.
        ''' </summary>
        Public Overloads Function mergeHWCalibData(ByVal strHWCalibDataString As String, strUploadedHWCalibData As String, ByVal strHWCalibDataMergePattern As String, ByRef strMergedHWCalibDataString As String) As enCommunicationErrors
            Call clsFastDebugLogger.doFastLoggingDebugMode("mergeHWCalibData", "START")
            Application.DoEvents()
            Dim eRet As enCommunicationErrors = MyBase.mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibData, strHWCalibDataMergePattern, strMergedHWCalibDataString)
            If eRet = 0 Then
                Call clsFastDebugLogger.doFastLoggingDebugMode("mergeHWCalibData", "STOP")
                Return eRet
            Else
                Call clsFastDebugLogger.doFastLoggingDebugMode("mergeHWCalibData", "STOP", "CT-CMD", Logging.enLogType.T_ERROR, Logging.enLogStatus.ERR)
                Return eRet
            End If
        End Function

        ''' <summary>
        ''' Uploads diagnosis data and builds a clsDiagnosisDataFile through the given IPSCreator.
        ''' The result is returned through ByRef.
        ''' </summary>
        Public Overloads Function uploadAndGenerateDiagnosisData(oController As IPSCreator, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
            Return MyBase.uploadAndGenerateDiagnosisData(oController, oDiagnosisData)
        End Function

        ''' <summary>
        ''' Dictionary form that always uses the full ConnectedControlboxInfoList as the device
        ''' list.
        ''' </summary>
        Public Overloads Function uploadAndGenerateDiagnosisData(oController As IPSCreator, ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile), _
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadAndGenerateDiagnosisData(oController, ConnectedControlboxInfoList, dictDiagnosisData, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Diagnosis upload for a caller-chosen device list, with results keyed by device info.
        ''' </summary>
        Public Overloads Function uploadAndGenerateDiagnosisData(oController As IPSCreator, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile), _
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return MyBase.uploadAndGenerateDiagnosisData(oController, lstConnectedControlboxInfo, dictDiagnosisData, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads controlbox info text from FirstConnectedControlboxInfo only. No list overload
        ''' exists in this class.
        ''' </summary>
        Public Overloads Function uploadControlboxInfo(ByRef sControlboxInfo As String) As enCommunicationErrors
            Return MyBase.uploadControlboxInfo(FirstConnectedControlboxInfo, sControlboxInfo)
        End Function

        ''' <summary>
        ''' Sends the bridge command with the given adapter-interface setting value.
        ''' </summary>
        Public Overloads Function sendBridgeCommand(ByVal enableDisable As ControlBoxXCP.EnumCMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As enCommunicationErrors
            Return MyBase.sendBridgeCommand(enableDisable)
        End Function

        ''' <summary>
        ''' Asks whether the bootloader of the first controlbox answers.
        ''' </summary>
        Public Overloads Function isBootloaderAlive() As Boolean
            Return MyBase.isBootloaderAlive()
        End Function

        ''' <summary>
        ''' Bootloader alive check across every connected controlbox. Unresponsive devices come back
        ''' in the ByRef list.
        ''' </summary>
        Public Overloads Function isBootloaderAliveAllConnectedControlboxList(Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.isBootloaderAliveAllConnectedControlboxList(lstNotConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Bootloader alive check for an explicit list, with non-responding devices returned
        ''' through ByRef.
        ''' </summary>
        Public Overloads Function isBootloaderAlive(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.isBootloaderAlive(lstConnectedControlboxInfo, lstNotConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Bootloader alive check for a single controlbox.
        ''' </summary>
        Public Overloads Function isBootloaderAlive(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            Return MyBase.isBootloaderAlive(oConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Initializes the bootloader connection, limited to the given bootloader class.
        ''' </summary>
        Public Overloads Function initBootloader(oLimitedDetectedDeviceEnumClass As Garrovik.Communication.Communication.EnumBootloaderClass) As Boolean
            Return MyBase.initBootloader(oLimitedDetectedDeviceEnumClass)
        End Function

        ''' <summary>
        ''' Returns the bootloader version text of the first controlbox and also writes it to the
        ''' optional ByRef string.
        ''' </summary>
        Public Overloads Function getBootloaderVersionInfo(Optional ByRef strBootloaderVersion As String = "") As String
            Return MyBase.getBootloaderVersionInfo(strBootloaderVersion)
        End Function

        ''' <summary>
        ''' Bootloader version text for every connected controlbox, both returned and written to the
        ''' optional ByRef dictionary.
        ''' </summary>
        Public Overloads Function getBootloaderVersionInfoAllConnectedControlboxList(Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.getBootloaderVersionInfoAllConnectedControlboxList(dictBootloaderVersion)
        End Function

        ''' <summary>
        ''' Bootloader version text for an explicit device list.
        ''' </summary>
        Public Overloads Function getBootloaderVersionInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Return MyBase.getBootloaderVersionInfo(lstConnectedControlboxInfo, dictBootloaderVersion)
        End Function

        ''' <summary>
        ''' Bootloader version text of a single controlbox.
        ''' </summary>
        Public Overloads Function getBootloaderVersionInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strBootloaderVersion As String = "") As String
            Return MyBase.getBootloaderVersionInfo(oConnectedControlboxInfo, strBootloaderVersion)
        End Function

        ''' <summary>
        ''' Reads the BL version of the first controlbox into the ByRef Version and returns success
        ''' as a Boolean.
        ''' </summary>
        Public Overloads Function readBLVersion(ByRef oBLVersion As Version) As Boolean
            Return MyBase.readBLVersion(oBLVersion)
        End Function

        ''' <summary>
        ''' BL versions for every connected controlbox. The failure list is ByVal, so the caller
        ''' must supply an existing list to see failures.
        ''' </summary>
        Public Overloads Function readBLVersionAllConnectedControlboxList(ByRef dictBLVersion As Dictionary(Of clsConnectedControlboxInfo, Version), _
                                                       Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readBLVersionAllConnectedControlboxList(dictBLVersion, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' BL version read for an explicit device list, with the same ByVal failure list.
        ''' </summary>
        Public Overloads Function readBLVersion(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictBLVersion As Dictionary(Of clsConnectedControlboxInfo, Version), _
                                       Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return MyBase.readBLVersion(lstConnectedControlboxInfo, dictBLVersion, lstConnectedControlboxInfoWithErrors)
        End Function


        ''' <summary>
        ''' BL version of one specific controlbox, returned through the ByRef Version.
        ''' </summary>
        Public Overloads Function readBLVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBLVersion As Version) As Boolean
            Return MyBase.readBLVersion(oConnectedControlboxInfo, oBLVersion)
        End Function
    End Class
End Namespace
