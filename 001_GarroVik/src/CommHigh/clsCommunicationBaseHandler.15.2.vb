' Provides the controlbox-facing operations of the communication handler: writing and verifying
' the displayed controlbox name, collecting diagnosis data, loading and saving diagnosis and
' drive-test files, and reading ID data and fault entries. Most operations are layered. A short
' wrapper picks FirstConnectedControlboxInfo or ConnectedControlboxInfoList, a list overload loops
' over the boxes and collects the ones that fail, and a private per-box overload does the actual
' work. ID data is first read into the clsConnectedControlboxInfo object through
' setControlboxIDData and then parsed from that object, and fault entries are likewise parsed from
' its FaultEntries. The diagnosis upload reconnects through connectControlbox between stages, and
' file loading and saving is handed to XmlZipFileHandler.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Garrovik.Communication
Imports Garrovik.Communication.Communication
Imports Garrovik.Communication.ControlBox
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.DriveTest
Imports Garrovik.ObjectData
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools
Imports GarroVik.FlashTool
Imports Garrovik.Communication.ControlBoxXCP

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Base implementation"

#End Region

#Region "Displayed ControlboxName"

#Region "write"

    ''' <summary>
    ''' Applies the name to every box in ConnectedControlboxInfoList, so the result is True only if
    ''' every box accepted it.
    ''' </summary>
    Protected Function writeDisplayedControlboxNameAllConnectedControlboxList(ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Return writeDisplayedControlboxName(ConnectedControlboxInfoList, strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
    End Function

    Protected Function writeDisplayedControlboxName(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim bSuccess As Boolean = True
        ' The error list is replaced on every call, even when the caller passes one in, so it only
        ' holds failures from this run. An empty input list returns True with an empty error list.
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' A failing box does not stop the loop, so the remaining boxes are still written. The
            ' boxes that failed are returned in lstConnectedControlboxInfoWithErrors.
            If writeDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName) = False Then
                bSuccess = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Encodes the name as one byte per character into a buffer sized for the
    ''' DISPLAYEDCONTROLBOXNAME ID, writes it with retries, and reports success from the written
    ''' length.
    ''' </summary>
    Private Function writeDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strDisplayedControlboxName As String) As Boolean
        Dim iWriteAccessLength As Integer = 0
        ' The maximum name length comes from the box's ID parser, so it can differ between box
        ' types.
        Dim iResultCodeLengthOfControlboxID As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.DISPLAYEDCONTROLBOXNAME)
        ' Names longer than that limit are cut down to the limit. For example, with a limit of 16
        ' a 20-character name keeps its first 16 characters. Only this ByVal copy is shortened,
        ' not the caller's string.
        If strDisplayedControlboxName.Length > iResultCodeLengthOfControlboxID Then
            strDisplayedControlboxName = strDisplayedControlboxName.Substring(0, iResultCodeLengthOfControlboxID)
        End If

        ' An uninitialized box is rejected before any buffer is created or anything is sent.
        If oConnectedControlboxInfo.IsInitialized = False Then
            Return False
        End If

        ' The buffer comes from the parser with the ID's full size. A shorter name leaves the
        ' remaining bytes as the parser created them.
        Dim byteArray As Byte() = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.DISPLAYEDCONTROLBOXNAME)

        ' Each character's Asc code is stored at the same index, so the bytes line up one to one
        ' with the characters of the truncated name.
        For i As Integer = 0 To strDisplayedControlboxName.Length - 1
            byteArray(i) = CByte(Microsoft.VisualBasic.Asc(strDisplayedControlboxName.Chars(i)))
        Next

        ' The number of bytes actually written comes back through iWriteAccessLength. A failed
        ' write leaves it at 0 or at some other value that differs from the expected length.
        writeAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.DISPLAYEDCONTROLBOXNAME, byteArray, iWriteAccessLength)

        ' The write only counts as successful when the full ID length was written and that length
        ' is positive. A partial write, or a parser length of 0, returns False.
        If iWriteAccessLength = oConnectedControlboxInfo.CBIDInfoParser.getLength(enCBIDData.DISPLAYEDCONTROLBOXNAME) Then
            Return iWriteAccessLength > 0
        End If

        Return False
    End Function

#End Region

#Region "write and verify"
    ''' <summary>
    ''' Chooses where the name comes from. With bUseImageFile it comes from the parameter file
    ''' loaded by XmlZipFileHandler; otherwise it comes from the active parameter set collection of
    ''' the session firmware.
    ''' </summary>
    Private Function writeAndVerifyDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bUseImageFile As Boolean = True) As Boolean
        Dim bSuccess As Boolean = False
        If bUseImageFile Then
            ' When the parameter file has no displayed name, an empty string is written and
            ' verified instead. This blanks the name on the box rather than leaving it unchanged.
            If XmlZipFileHandler.ParameterFile.HasDisplayedControlboxName Then
                bSuccess = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, XmlZipFileHandler.ParameterFile.DisplayedControlboxName)
            Else
                bSuccess = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, "")
            End If
        Else
            bSuccess = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, SessionData.getFirmware.ActiveParameterSetCollection)
        End If

        Return bSuccess
    End Function
    ''' <summary>
    ''' Writes the displayed controlbox name using OPSC data
    ''' </summary>
    ''' <remarks>uses the first entry of the controlbox list</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function writeAndVerifyDisplayedControlboxName(ByVal oPSC As clsParameterSetCollection) As Boolean
        ' Uses the first connected box only. The Synchronized attribute locks on the handler
        ' instance, so concurrent calls to this method on one handler run one after another.
        Return writeAndVerifyDisplayedControlboxName(FirstConnectedControlboxInfo, oPSC)
    End Function

    ''' <summary>
    ''' Synchronized on the instance, so this overload is serialized with other calls that lock the
    ''' same handler object.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function writeAndVerifyDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oPSC As clsParameterSetCollection) As Boolean
        Dim bSuccess As Boolean = False
        ' A missing collection returns False without contacting the box at all.
        If oPSC IsNot Nothing Then
            ' A collection without a displayed name makes the box's name empty, the same way the
            ' image-file path does.
            If oPSC.HasDisplayedControlboxName Then
                bSuccess = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, oPSC.DisplayedControlboxName)
            Else
                bSuccess = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, "")
            End If
        Else
            bSuccess = False
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Targets FirstConnectedControlboxInfo only; the list overloads below cover all connected
    ''' boxes.
    ''' </summary>
    Protected Function writeAndVerifyDisplayedControlboxName(ByVal strDisplayedControlboxName As String) As Boolean
        Return writeAndVerifyDisplayedControlboxName(FirstConnectedControlboxInfo, strDisplayedControlboxName)
    End Function

    Protected Function writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Return writeAndVerifyDisplayedControlboxName(ConnectedControlboxInfoList, strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
    End Function

    ''' <summary>
    ''' Runs write-then-verify for each box and keeps going after a failure. It returns True only
    ''' when every box verified, and the failing boxes are returned through the ByRef list, which is
    ''' recreated on each call.
    ''' </summary>
    Protected Function writeAndVerifyDisplayedControlboxName(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim bSuccess As Boolean = True
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            If writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName) = False Then
                bSuccess = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next

        Return bSuccess
    End Function

    ''' <summary>
    ''' Verification is a round trip: write the name, read it back from the box, and compare. Each
    ''' step runs only if the one before it succeeded.
    ''' </summary>
    Private Function writeAndVerifyDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strDisplayedControlboxName As String) As Boolean
        Dim bOverallSuccess As Boolean = False
        Dim strReadOut As String = ""

        bOverallSuccess = writeDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName)
        If bOverallSuccess Then
            bOverallSuccess = readDisplayedControlboxName(oConnectedControlboxInfo, strReadOut)
            If bOverallSuccess Then
                ' The comparison is an exact, case-sensitive string match against the string as
                ' passed in, not against the truncated copy used inside the write.
                bOverallSuccess = strDisplayedControlboxName.Equals(strReadOut)
            End If
        End If

        Return bOverallSuccess
    End Function

#End Region

#End Region

#Region "LDDDiagnosisFile"
    ''' <summary>
    ''' A fresh diagnosis object bound to SessionData is handed out before loading, so the caller
    ''' gets a new instance even when the load reports an error.
    ''' </summary>
    Public Function loadLDDDiagnosisFile(ByVal strPath As String, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
        oDiagnosisData = New clsDiagnosisDataFile(SessionData)
        ' DoEvents lets pending UI messages run before the potentially long file load starts.
        Application.DoEvents()

        Dim eRetVal As enCommunicationErrors = XmlZipFileHandler.loadLDDDiagnosisFile(strPath, oDiagnosisData)

        Return eRetVal
    End Function

    ''' <summary>
    ''' Saving is delegated entirely to XmlZipFileHandler. This overload stores several diagnosis
    ''' records in one file, the next overload stores a single one.
    ''' </summary>
    Public Function saveLDDDiagnosisFile(ByVal strPath As String, ByVal lstDiagnosisData As List(Of clsDiagnosisDataFile)) As enCommunicationErrors
        Return XmlZipFileHandler.saveLDDDiagnosisFile(strPath, lstDiagnosisData)
    End Function

    Public Function saveLDDDiagnosisFile(ByVal strPath As String, ByVal oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
        Return XmlZipFileHandler.saveLDDDiagnosisFile(strPath, oDiagnosisData)
    End Function

    ''' <summary>
    ''' Single-box form that uses FirstConnectedControlboxInfo and hands back one diagnosis object.
    ''' </summary>
    Protected Function uploadAndGenerateDiagnosisData(ByVal oController As IPSCreator, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
        Return uploadAndGenerateDiagnosisData(oController, FirstConnectedControlboxInfo, oDiagnosisData)
    End Function

    Protected Function uploadAndGenerateDiagnosisData(ByVal oController As IPSCreator, ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return uploadAndGenerateDiagnosisData(oController, ConnectedControlboxInfoList, dictDiagnosisData, dictConnectedControlboxInfoWithErrors)
    End Function

    ''' <summary>
    ''' Collects diagnosis data for each box. Each box ends up in exactly one dictionary:
    ''' dictDiagnosisData on success, dictConnectedControlboxInfoWithErrors on failure. Both
    ''' dictionaries are recreated on every call.
    ''' </summary>
    Protected Function uploadAndGenerateDiagnosisData(ByVal oController As IPSCreator, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.SUCCESS
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        dictDiagnosisData = New Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim oDiagnosisDataLoop As New clsDiagnosisDataFile(SessionData)
            Dim eRetValLoop As enCommunicationErrors = uploadAndGenerateDiagnosisData(oController, oConnectedControlboxInfo, oDiagnosisDataLoop)
            If eRetValLoop <> enCommunicationErrors.SUCCESS Then
                ' The return value is the error of the last failing box. For example, if box 1
                ' succeeds, box 2 fails with X and box 3 fails with Y, the method returns Y, the
                ' error dictionary holds {2:X, 3:Y} and the data dictionary holds {1}. When no box
                ' fails, SUCCESS is returned.
                eRetVal = eRetValLoop
                ' Dictionary.Add throws if the same box object appears twice in the input list.
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eRetValLoop)
            Else
                dictDiagnosisData.Add(oConnectedControlboxInfo, oDiagnosisDataLoop)
            End If
        Next

        Return eRetVal
    End Function

    ''' <summary>
    ''' Per-box upload in stages: connect and check the device class, read the parameter image, then
    ''' the optional LCL, factory and adaptive images, then identity and production fields, then the
    ''' parsed ID data, and finally the fault entries. Stages after the first are gated on eRetVal.
    ''' A failure at any gate skips everything after it, but data already collected stays in
    ''' oDiagnosisData.
    ''' </summary>
    Private Function uploadAndGenerateDiagnosisData(ByVal oController As IPSCreator, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.SUCCESS
        ' Always starts from a new object, so a failed upload never hands back data from an
        ' earlier call.
        oDiagnosisData = New clsDiagnosisDataFile(SessionData)

        eRetVal = connectControlbox(oConnectedControlboxInfo)
        If eRetVal = enCommunicationErrors.SUCCESS Then
            ' The listed CM classes, BACKUP and GMPAC keep SUCCESS. SUI, DS_CAN, PIM, NONE and
            ' DS_DC classes are refused with DRIVECOMMANDNOTAVAILABLE. Any class not named in a
            ' Case keeps SUCCESS, because the Select has no Case Else.
            Select Case oConnectedControlboxInfo.DeviceClassType
                Case EnumDeviceClass.CM_BRIDGE, EnumDeviceClass.CM_ADVANCED, EnumDeviceClass.CM_BASIC, EnumDeviceClass.CM_BACANISLAVE, EnumDeviceClass.BACKUP, EnumDeviceClass.GMPAC
                    'dongles are ok, so do remain in the case label the upload of diagnosis data should be possible for dongle.
                Case EnumDeviceClass.CM_SUI, EnumDeviceClass.DS_CAN
                    eRetVal = enCommunicationErrors.DRIVECOMMANDNOTAVAILABLE
                Case EnumDeviceClass.PIM, EnumDeviceClass.PIM_BPC
                    eRetVal = enCommunicationErrors.DRIVECOMMANDNOTAVAILABLE
                Case EnumDeviceClass.NONE
                    eRetVal = enCommunicationErrors.DRIVECOMMANDNOTAVAILABLE
                Case EnumDeviceClass.DS_DC1, EnumDeviceClass.DS_DC2
                    eRetVal = enCommunicationErrors.DRIVECOMMANDNOTAVAILABLE
            End Select
        End If

        If eRetVal = enCommunicationErrors.SUCCESS Then
            checkCBIsAlive(oConnectedControlboxInfo)
            Dim iImageLength As Integer = 0
            If oConnectedControlboxInfo.IsInitialized Then
                ' Asks the box for the global parameter image size up to four times (iLoop 0 to 3)
                ' and stops at the first positive answer. An uninitialized box skips the query
                ' entirely.
                For iLoop As Integer = 0 To 3
                    iImageLength = readGlobalParameterImageSize(oConnectedControlboxInfo)
                    If iImageLength > 0 Then
                        Exit For
                    End If
                Next
            End If

            ' If the box gives no positive size, getGlobalParameterImageSize(False, box) supplies
            ' the length instead.
            If iImageLength <= 0 Then
                'in case the IS or OS return error message, then use the fallback length
                iImageLength = getGlobalParameterImageSize(False, oConnectedControlboxInfo)
            End If

            ' With no usable length from either source the method returns at once with
            ' UNKNOWN_FIRMWARE. The output object stays empty apart from its construction.
            If iImageLength <= 0 Then
                Return enCommunicationErrors.UNKNOWN_FIRMWARE
            End If

            ' The buffer is exactly iImageLength bytes, for example indexes 0 to 4095 for a size
            ' of 4096, and readDataFromCB fills it in place.
            Dim aryImageData(0 To iImageLength - 1) As Byte

            eRetVal = readDataFromCB(oConnectedControlboxInfo, aryImageData)

            If eRetVal = enCommunicationErrors.SUCCESS Then
                oDiagnosisData.BinaryImage = aryImageData

                ' The LCL, factory and adaptive images are optional. A failed upload only leaves
                ' that property unset and does not change eRetVal.
                If uploadLCL(oController, oConnectedControlboxInfo, True) = enCommunicationErrors.SUCCESS Then
                    ' The LCL bytes are taken from the handler's LCLImage member, and only when
                    ' uploadLCL reports success.
                    oDiagnosisData.BinaryLCLImage = LCLImage
                End If

                Dim iFactoryParameterSize As Integer = readFactoryParameterSize(oConnectedControlboxInfo)
                ' A size of 0 or less means the factory image is skipped without an upload
                ' attempt; the same rule applies to the adaptive image below.
                If iFactoryParameterSize > 0 Then
                    Dim aryFactory As Byte() = New Byte(0 To iFactoryParameterSize - 1) {}
                    If uploadFactoryImage(oConnectedControlboxInfo, aryFactory, iFactoryParameterSize) = enCommunicationErrors.SUCCESS Then
                        oDiagnosisData.FactoryImage = aryFactory
                    End If
                End If

                Dim iAdaptiveParameterSize As Integer = readAdaptiveParameterSize(oConnectedControlboxInfo)
                If iAdaptiveParameterSize > 0 Then
                    Dim aryAdaptive As Byte() = New Byte(0 To iAdaptiveParameterSize - 1) {}
                    If uploadAdaptiveImage(oConnectedControlboxInfo, aryAdaptive, iAdaptiveParameterSize) = enCommunicationErrors.SUCCESS Then
                        oDiagnosisData.AdaptiveImage = aryAdaptive
                    End If
                End If

                ' Reconnects after the image uploads. This result decides whether the identity
                ' stage runs.
                eRetVal = connectControlbox(oConnectedControlboxInfo)
            End If

            If eRetVal = enCommunicationErrors.SUCCESS Then
                oDiagnosisData.ControlboxDeviceType = oConnectedControlboxInfo.DeviceType
                oDiagnosisData.CustomControlboxName = oConnectedControlboxInfo.DisplayedControlboxName
                Dim oControlbox As clsControlbox = SessionData.getControlbox(oConnectedControlboxInfo.DeviceType, False)
                If oControlbox IsNot Nothing Then
                    oDiagnosisData.FK_ControlboxID = oControlbox.ID
                Else
                    ' -1 marks a device type with no matching controlbox record in SessionData.
                    oDiagnosisData.FK_ControlboxID = -1
                End If
                oDiagnosisData.FWRevision = oConnectedControlboxInfo.FirmwareRevisionString
                oDiagnosisData.ConfigRevision = oConnectedControlboxInfo.ConfigVersionString

                Dim sParametrizationDateTimeInfo As String = ""
                ' The parameterization date/time and user info are only copied when the read
                ' returns a positive value. Otherwise the properties keep their defaults from the
                ' new object.
                If readParametrizationDateTimeInfo(oConnectedControlboxInfo, sParametrizationDateTimeInfo) > 0 Then
                    oDiagnosisData.ParametrizationDateTimeInfo = sParametrizationDateTimeInfo
                End If

                Dim strUserInfo As String = ""
                If readParametrizationUserInfo(oConnectedControlboxInfo, strUserInfo) > 0 Then
                    oDiagnosisData.ParametrizationUserInfo = strUserInfo
                End If

                oDiagnosisData.ProductionData = readIDDataParsed(oConnectedControlboxInfo, enCBIDData.PRODUCTION_INFORMATION)
                oDiagnosisData.ProductionRawData = readProductionDataHexString(oConnectedControlboxInfo)

                ' Branding starts at the -1 value, which is stored as-is if readIDBrandingParsed
                ' does not replace it.
                Dim iBranding As enBranding = CType(-1, enBranding)
                readIDBrandingParsed(oConnectedControlboxInfo, iBranding)
                oDiagnosisData.Branding = iBranding

                ' Reconnects again before the ID data is read.
                eRetVal = connectControlbox(oConnectedControlboxInfo)
            End If

            If eRetVal = enCommunicationErrors.SUCCESS Then
                ' Reads fresh ID data from the box (bReadOut True) and ignores security filtering
                ' (bIgnoreSecurity True) so the diagnosis record is complete.
                Dim lstIDData As List(Of CBCommunicationDataElement.IDataElement) = getCBIDData(oConnectedControlboxInfo, True, True)
                Dim lstDiagnosisCBInfoData As New List(Of clsDiagnosisCBInfoData)
                ' The For Each casts each IDataElement to IIDElement, so every element returned
                ' here must implement that interface or the loop throws InvalidCastException.
                For Each oIDElement As IIDElement In lstIDData
                    Dim oDiagnosisCBInfoData As clsDiagnosisCBInfoData = clsDiagnosisCBInfoData.transferCBID2DiagnosisCBID(oIDElement)
                    lstDiagnosisCBInfoData.Add(oDiagnosisCBInfoData)
                Next
                oDiagnosisData.DiagnosisCBInfoDataList = lstDiagnosisCBInfoData
                ' The reconnect result here decides whether the fault entries are read.
                eRetVal = connectControlbox(oConnectedControlboxInfo)
            End If

            If eRetVal = enCommunicationErrors.SUCCESS Then
                Dim lstFaultData As List(Of CBCommunicationDataElement.IDataElement) = getFaultEntriesData(oConnectedControlboxInfo, True, True)
                Dim lstDiagnosisFaultsData As New List(Of clsDiagnosisFaultsData)
                ' As with the ID data, each returned element must implement IFaultElement for the
                ' cast in For Each to succeed.
                For Each FaultElement As IFaultElement In lstFaultData
                    Dim oDiagnosisFaultData As clsDiagnosisFaultsData = clsDiagnosisFaultsData.transferFaultEntry2DiagnosisFault(FaultElement)
                    lstDiagnosisFaultsData.Add(oDiagnosisFaultData)
                Next
                oDiagnosisData.DiagnosisFaultsDataList = lstDiagnosisFaultsData
            End If
        End If

        Return eRetVal
    End Function

    ''' <summary>
    ''' Produces a text dump of the box's ID data, one "Name,FormattedValue" line per element. The
    ''' string is empty if the connection fails.
    ''' </summary>
    Protected Overridable Function uploadControlboxInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sControlboxInfo As String) As enCommunicationErrors
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.SUCCESS
        sControlboxInfo = ""

        eRetVal = connectControlbox(oConnectedControlboxInfo)

        If eRetVal = enCommunicationErrors.SUCCESS Then
            checkCBIsAlive(oConnectedControlboxInfo)

            ' Reads the ID data fresh from the box, but here without ignoring security, so the
            ' parser can filter elements.
            Dim oList As List(Of IDataElement) = getCBIDData(oConnectedControlboxInfo, True)

            Dim sb As New System.Text.StringBuilder()
            For Each oData As IDataElement In oList
                ' CRLF inside a value is turned into a tab so each element stays on its own line
                ' of the output.
                sb.AppendLine(oData.Name & "," & oData.FormattedValue.Replace(vbCrLf, vbTab))
            Next
            sControlboxInfo = sb.ToString()

        End If

        Return eRetVal
    End Function

#End Region

#Region "LDT load data"

    ''' <summary>
    ''' Like the diagnosis loader, it creates a new sequence object and pumps UI messages before
    ''' handing off to XmlZipFileHandler. Note that the sequence is passed before the path here.
    ''' </summary>
    Public Function loadLDTDriveTestTestSequenceFile(ByVal strPath As String, ByRef oDriveTestTestSequence As clsDriveTestTestSequence) As enCommunicationErrors

        oDriveTestTestSequence = New clsDriveTestTestSequence
        Application.DoEvents()
        Dim eRetVal As enCommunicationErrors = XmlZipFileHandler.loadLDTDriveTestTestSequenceFile(oDriveTestTestSequence, strPath)

        Return eRetVal

    End Function

#End Region

#Region "LDT save data"

    ''' <summary>
    ''' Saving the drive-test sequence is delegated entirely to XmlZipFileHandler.
    ''' </summary>
    Public Function saveLDTDriveTestTestSequenceFile(ByVal strPath As String, ByVal oDriveTestTestSequence As clsDriveTestTestSequence) As enCommunicationErrors

        Return XmlZipFileHandler.saveLDTDriveTestTestSequenceFile(strPath, oDriveTestTestSequence)

    End Function

#End Region

#Region "read IData from controlbox"

    ''' <summary>
    ''' Reads every enCBIDData value from the box into its ID table, skipping IDs that are marked
    ''' ignored or excluded below. It returns False as soon as the box stops responding; otherwise
    ''' it returns False only when some ID could not be read even on the fallback read.
    ''' </summary>
    Private Function readIDDataFromCBAll(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
        Dim bOverallSuccess As Boolean = True
        Dim bRead As Boolean

        ' Or evaluates both sides, but the OrElse inside the parentheses keeps a null box from
        ' being dereferenced. A dead box or a closed COM port returns False before anything is
        ' read.
        If (oConnectedControlboxInfo Is Nothing OrElse oConnectedControlboxInfo.IsControlboxAlive = False) Or (Not IsCOMPortOpen) Then
            Return False
        End If

        Dim aryIDData As Byte()
        Dim iRetUnited As Integer = 0
        ' The dongle check is done once up front and gates the dongle-only IDs in the Select
        ' below.
        Dim bIsDongleConnected As Boolean = checkIsDongleConnected(oConnectedControlboxInfo, False)
        Dim enXCPErrorCode As EnumXCPErrorPacketCode
        For Each enCBIDData As enCBIDData In System.Enum.GetValues(GetType(enCBIDData))
            ' Enum members marked with the ControlBox.IDDefaultIgnore attribute are never read in
            ' this pass; the check uses reflection on the enum field.
            If GetType(enCBIDData).GetField(enCBIDData.ToString).IsDefined(GetType(ControlBox.IDDefaultIgnore), False) = False Then
                Select Case enCBIDData
                    Case enCBIDData.CM_BACANISLAVE_PBUS_HSD_VARIABLE_MAPPING
                        Continue For
                    ' These OPSC, image and dongle IDs are read only when a dongle is connected.
                    ' If one is, the Case falls through to the read below.
                    Case enCBIDData.DONGLEDATA_PARAMETERIZATIONINFO_DATETIME, enCBIDData.DONGLEDATA_OPSCRECORDER, enCBIDData.OPSC_CRC, enCBIDData.DESIRED_OPSC_IMAGE, enCBIDData.ACTUAL_OPSC_IMAGE, enCBIDData.DESIRED_PARAMSET_IMAGE, enCBIDData.DONGLEDATA_PRODUCTION
                        If bIsDongleConnected = False Then
                            Continue For
                        End If
                    Case enCBIDData.MFK_FRAME_ERROR
                        Continue For
                    Case enCBIDData.DS_CAN_WATCHDOG_RESET
                        Continue For
                    ' Both DS_CAN IDs are always skipped in this full pass.
                    Case enCBIDData.DS_CAN_INSTALLATION_INFO,
                        enCBIDData.DS_CAN_WDG_CONFIG
                        ' Adapting to multi-word-datatypes, first step: do read this two ID's only in special case
                        Continue For
                End Select
                aryIDData = Nothing
                ' If the parser cannot create a buffer for an ID, that ID is skipped silently and
                ' the loop goes on.
                Try
                    aryIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData)
                Catch ex As Exception
                    Continue For
                End Try
                ' iRetUnited and enXCPErrorCode are passed along so the retrying read can report
                ' its result and the XCP error packet code.
                bRead = readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData, aryIDData, iRetUnited, , enXCPErrorCode)
                If bRead Then
                    oConnectedControlboxInfo.setControlboxIDData(enCBIDData, aryIDData)
                Else
                    ' On an Overrun error nothing is stored and bOverallSuccess stays unchanged,
                    ' so that ID simply keeps whatever table entry it had before.
                    If enXCPErrorCode = EnumXCPErrorPacketCode.Overrun Then
                        'do nothing, only do not went to code in "else" case
                    ElseIf checkCBIsAlive(oConnectedControlboxInfo) Then
                        ' While the box is still alive, one more plain read is tried with
                        ' EnumXCPErrorPacketCode.Unsupported_Cmd passed in. A negative result
                        ' stores Nothing for the ID and marks the pass as failed.
                        iRetUnited = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData, aryIDData, EnumXCPErrorPacketCode.Unsupported_Cmd)
                        If iRetUnited < 0 Then
                            oConnectedControlboxInfo.setControlboxIDData(enCBIDData, Nothing)
                            bOverallSuccess = False
                        Else
                            oConnectedControlboxInfo.setControlboxIDData(enCBIDData, aryIDData)
                        End If
                    Else
                        ' If the box is no longer alive the whole pass stops with False. IDs
                        ' stored earlier in the loop stay in the box's table.
                        Return False
                    End If
                End If

                ' Pumps UI messages after each ID so the interface keeps responding during the
                ' many reads.
                Application.DoEvents()
            End If
        Next

        Return bOverallSuccess
    End Function

#End Region

#Region "get IDData"

    Protected Function getCBIDData(ByVal bReadOut As Boolean, Optional ByVal bIgnoreSecurity As Boolean = False) As Dictionary(Of clsConnectedControlboxInfo, List(Of CBCommunicationDataElement.IDataElement))
        Return getCBIDData(ConnectedControlboxInfoList, bReadOut, bIgnoreSecurity)
    End Function

    ''' <summary>
    ''' Builds a dictionary keyed by box. A box with wrong branding gets an empty list and is never
    ''' read.
    ''' </summary>
    Protected Function getCBIDData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal bReadOut As Boolean, Optional ByVal bIgnoreSecurity As Boolean = False) As Dictionary(Of clsConnectedControlboxInfo, List(Of CBCommunicationDataElement.IDataElement))
        Dim dictRetVal As New Dictionary(Of clsConnectedControlboxInfo, List(Of CBCommunicationDataElement.IDataElement))
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            If oConnectedControlboxInfo.WrongCBBranding = False Then
                Dim lstIDData As List(Of CBCommunicationDataElement.IDataElement) = getCBIDData(oConnectedControlboxInfo, bReadOut, bIgnoreSecurity)
                ' When the same box appears more than once, it is read again each time, but only
                ' the first result is kept.
                If dictRetVal.ContainsKey(oConnectedControlboxInfo) = False Then
                    dictRetVal.Add(oConnectedControlboxInfo, lstIDData)
                End If
            Else
                dictRetVal.Add(oConnectedControlboxInfo, New List(Of CBCommunicationDataElement.IDataElement))
            End If
        Next
        Return dictRetVal
    End Function

    ''' <summary>
    ''' If bReadOut is set, the ID table is refreshed from the box first. The list is then parsed
    ''' from the box's stored hashtable, using SessionData.IsLDMember and bIgnoreSecurity for
    ''' filtering.
    ''' </summary>
    Private Function getCBIDData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bReadOut As Boolean, Optional ByVal bIgnoreSecurity As Boolean = False) As List(Of CBCommunicationDataElement.IDataElement)
        Dim lstList As New List(Of CBCommunicationDataElement.IDataElement)

        'do not read common data if control box has wrong branding
        If oConnectedControlboxInfo.WrongCBBranding = False Then
            If bReadOut Then
                readIDDataFromCBAll(oConnectedControlboxInfo)
            End If

            ' Parsing needs ShouldReadIDData to be False and the COM port to be open. Otherwise an
            ' empty list comes back, even after a read.
            If oConnectedControlboxInfo.ShouldReadIDData = False And IsCOMPortOpen Then
                lstList = clsControlboxIDDataAbstract.parseCBIDData(oConnectedControlboxInfo.getControlboxIDHashtable, oConnectedControlboxInfo.CBIDInfoParser, bIgnoreSecurity, SessionData.IsLDMember)
            End If
        End If

        Return lstList
    End Function

#End Region

#Region "get Fault-Entries"

    Protected Function getFaultEntriesData(ByVal bReadOut As Boolean, Optional ByVal bIgnoreSecurity As Boolean = False) As List(Of CBCommunicationDataElement.IDataElement)
        Return getFaultEntriesData(ConnectedControlboxInfoList, bReadOut, bIgnoreSecurity)
    End Function

    ''' <summary>
    ''' Merges the fault entries of all boxes into one flat list in box order. If any box is of
    ''' class ALL_CB_MICROCONTROLLER, the merged list is re-sorted by system time, newest first.
    ''' </summary>
    Protected Function getFaultEntriesData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal bReadOut As Boolean, Optional ByVal bIgnoreSecurity As Boolean = False) As List(Of CBCommunicationDataElement.IDataElement)
        Dim lstList As New List(Of CBCommunicationDataElement.IDataElement)

        Dim bAllCBMicrocontrollers As Boolean = False

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            If oConnectedControlboxInfo.DeviceClassType = EnumDeviceClass.ALL_CB_MICROCONTROLLER Then
                bAllCBMicrocontrollers = True
            End If
            lstList.AddRange(getFaultEntriesData(oConnectedControlboxInfo, bReadOut, bIgnoreSecurity))
        Next

        If bAllCBMicrocontrollers Then
            ' clsFaultEntryComparer wraps clsSystemTimeComparer with a descending direction, so
            ' entries from different microcontrollers end up interleaved by time.
            lstList.Sort(New clsFaultEntryComparer(New clsSystemTimeComparer(), ListSortDirection.Descending))
        End If

        Return lstList
    End Function

    ''' <summary>
    ''' Optionally refreshes the fault entries from the box, then parses them with the same security
    ''' and member flags as the ID data. A box with wrong branding, or with FaultEntries still
    ''' Nothing, gives an empty list.
    ''' </summary>
    Private Function getFaultEntriesData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bReadOut As Boolean, Optional ByVal bIgnoreSecurity As Boolean = False) As List(Of CBCommunicationDataElement.IDataElement)
        Dim lstList As New List(Of CBCommunicationDataElement.IDataElement)

        'do not read fault entries if control box has wrong branding
        If oConnectedControlboxInfo.WrongCBBranding = False Then
            If bReadOut Then
                readAllFaultEntries(oConnectedControlboxInfo)
            End If

            If oConnectedControlboxInfo.FaultEntries IsNot Nothing Then
                lstList = clsControlboxFaultEntryAbstract.parseFaultEntriesData(oConnectedControlboxInfo.FaultEntries, bIgnoreSecurity, SessionData.IsLDMember)
            End If
        End If
        Return lstList
    End Function

#End Region

#Region "Set serial number"
#End Region

#Region "Set controlbox name"

#End Region

#Region "Get production data"
#End Region

#Region "Dongle production data"
#End Region

#Region "Adjust controlbox"
#End Region

#Region "Flashing process"

#End Region

#Region "Load CB communication data"
#End Region

#Region "Store CB comunication data"
#End Region

#Region "Load Parameter change list"
#End Region

#Region "Store Parameter change list"
#End Region

#Region "Load CB data set"
#End Region

#Region "Store CB data set"

#End Region


#Region "Diagnosis file creation"

#End Region

#Region "Firmware Upgrade and Verification"

#End Region

End Class
End Namespace
