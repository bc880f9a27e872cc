' Checks connected controlboxes for a supported type and firmware revision, hands parameter-file
' loading and saving to XmlZipFileHandler, and moves adaptive parameter images to and from the
' controlbox EEPROM, with an entry point for factory image downloads. Most single-box methods have
' an AllConnectedControlboxList wrapper. Each wrapper defaults to ConnectedControlboxInfoList,
' runs the single-box method for each entry, puts every failing entry in a new dictionary returned
' ByRef, and returns the last failing code. Adaptive data follows a fixed order: begin a parameter
' download, write to EEPROM, optionally read it back and compare, then commit. Shared state used
' here includes EpromImage, LastCommitError and each entry's ConnectedDongle.
Option Explicit On
Option Strict On

Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Logging

Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

#Region "1) Validation Control Commands"

        ''' <summary>
        ''' For a List of CB this method validates the FW image and the connected ControlboxType against the values set in the LOGIC-Framework 
        ''' Complements a single Valdiation of one single CB
        ''' </summary>
        Protected Function checkImageVersionAllConnectedControlboxList(bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean,
                                                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                       Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            ' Without an explicit list, the check covers every box in ConnectedControlboxInfoList;
            ' every list wrapper below defaults the same way.
            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            ' Starts at OK and is overwritten by each failing box. If box A fails the firmware
            ' check and box B later fails the type check, the caller gets B's code, while the
            ' dictionary keeps both entries.
            Dim enResultFWImageCheck As enCommunicationErrors = enCommunicationErrors.OK

            ' The ByRef dictionary is always replaced by a new one, so any dictionary the caller
            ' passed in is dropped, and it only holds boxes whose result was not OK.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            ' All boxes of the list share one MulticastCBContainer for the whole loop; Using
            ' disposes it after the last box, also when a check throws.
            Using cBox As New CB.MulticastCBContainer(lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList)

                For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                    ' bDongle is passed as False, so the list check never re-reads dongle data and
                    ' always works with the dongle already stored on each entry.
                    Dim enResult As enCommunicationErrors = Me.checkImageVersion(oConnectedControlboxInfo, [bDongle]:=False, bUseImageFileInfo, bDownwardCompatibilityOnly)

                    If enResult <> enCommunicationErrors.OK Then

                        enResultFWImageCheck = enResult

                        ' The list must not hold the same info object twice, because
                        ' Dictionary.Add throws ArgumentException for a repeated key once both
                        ' entries fail; the same holds for every wrapper below.
                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enResult)

                    End If

                Next

            End Using

            Return enResultFWImageCheck

        End Function

        ''' <summary>
        ''' Syntaktische Prüfung der FW-Image-Version eines CTs gegen FW-Versionsliste aus dem LOGIC-Framework
        ''' Damit ist die Versionsnummer gültig und unterstützt und das Produkt-Image nach außen wie nach innen hin geändert worden sein und ist unverändert
        ''' </summary>
        ''' <remarks>
        ''' Bei einer CB-Firmware-Downgrade-Prüfung (Downward_Compatibility) gegen die Filsystem-Firmware-Version, kann keine Prüfung gegen eine Firmware-Versionsliste erfolgen.
        ''' Cause: gegen was soll beim Downgrade die Firmware-Versionliste konsultiert werden, wenn man per Versionsliste immer erst nachsieht, 
        ''' welches das aktuellste und unterstütze HW/SW-Upgrade ist? Per Definition sind Downgrades erlaubt, aber Upgrades nicht!
        ''' </remarks>
        Protected Function checkImageVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, [bDongle] As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors

            ' Holds the enum's default only until connectControlbox overwrites it; every later
            ' step tests the value that step returned.
            Dim enResult As enCommunicationErrors = Nothing

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(checkImageVersion), "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

            ' Saves the dongle data present on entry so it can be restored at the end. A dongle
            ' parsed below is only visible to the compatibility checks of this call.
            Dim oSDongleData As SDongleData = oConnectedControlboxInfo.ConnectedDongle

            'Connect to CT or load File-Image-Info
            enResult = connectControlbox(oConnectedControlboxInfo)

            If enResult = enCommunicationErrors.OK Then
                ' Dongle data is uploaded and parsed only when bDongle is set. A failure in upload
                ' or parse skips all later checks and returns that error, leaving ConnectedDongle
                ' unchanged.
                If [bDongle] Then
                    ' The parse goes into a fresh SDongleData, so a failed parse never touches the
                    ' stored dongle.
                    Dim oNewDongleData = New SDongleData(True)
                    enResult = uploadDongleData(oConnectedControlboxInfo)
                    If enResult = enCommunicationErrors.OK Then
                        enResult = parseDongleData(oConnectedControlboxInfo, oNewDongleData)
                        If enResult = enCommunicationErrors.OK Then
                            ' The parsed dongle temporarily replaces the stored one so that the
                            ' type and firmware checks below work with it.
                            oConnectedControlboxInfo.ConnectedDongle = oNewDongleData
                        End If
                    End If
                End If

                If enResult = enCommunicationErrors.OK Then

                    Dim strCPErrInfo As String = ""

                    Dim strExpectedIDs As String = ""

                    ' The controlbox type is checked before any version query. A wrong box type is
                    ' therefore logged and returned without updateGetVersionInfo ever running.
                    enResult = oConnectedControlboxInfo.isCorrectControlboxSetForCBComm(bUseImageFileInfo, [bDongle], strCPErrInfo, strExpectedIDs, False)

                    If enResult = enCommunicationErrors.OK Then

                        ' Runs only after the type check passed. Whatever error it returns is
                        ' replaced by RetrieveFWVersionInfo in the Else branch, so callers cannot
                        ' tell which version failure occurred.
                        enResult = updateGetVersionInfo(oConnectedControlboxInfo)

                        If enResult = enCommunicationErrors.OK Then

                            Dim strFirmwareErrInfo As String = ""
                            Dim strFirmwareExpectedInfos As String = ""

                            ' bUseImageFileInfo, bDongle and bDownwardCompatibilityOnly are all
                            ' passed on. The list wrapper therefore gets the same revision rule,
                            ' always with bDongle False.
                            enResult = oConnectedControlboxInfo.isCorrectFWRevisionSetForCBComm(bUseImageFileInfo,
                                                                                                [bDongle],
                                                                                                bDownwardCompatibilityOnly,
                                                                                                strFirmwareErrInfo,
                                                                                                strFirmwareExpectedInfos)

                            ' Only a revision mismatch is logged here; the code from the revision
                            ' check is returned unchanged.
                            If enResult <> enCommunicationErrors.OK Then
                                clsFastDebugLogger.doFastLoggingDebugMode("INCOMPATIBLE_FIRMWARE_REV", strFirmwareErrInfo & " <> " & strFirmwareExpectedInfos, "CT-CMD", enLogType.ERROR, enLogStatus.[Error])
                            End If
                        Else
                            'can't get Version-Info
                            enResult = enCommunicationErrors.RetrieveFWVersionInfo
                        End If
                    Else
                        ' Logs the two strings that were handed to the type check, joined by " <>
                        ' ", next to the mismatch code.
                        clsFastDebugLogger.doFastLoggingDebugMode("INCOMPATIBLE_CONTROLBOX", strCPErrInfo & " <> " & strExpectedIDs, "CT-CMD", enLogType.ERROR, enLogStatus.[Error])
                    End If

                    ' Puts back the dongle data saved at entry whenever the connect and dongle
                    ' steps succeeded, whatever the type, version and revision checks returned, so
                    ' a temporarily parsed dongle does not stay on the entry.
                    oConnectedControlboxInfo.ConnectedDongle = oSDongleData
                End If

            End If

            ' The method has no early return, so STOP is logged on every path, failing ones
            ' included.
            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(checkImageVersion), "STOP", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

            Return enResult

        End Function

#End Region


#Region "User Input Control Commands Load/Save User-Parameters"

#Region "Load User-Parameters BASE"

        ''' <summary>
        ''' Loads a User-Parameter File into a Definition Class
        ''' </summary>
        Public Function loadAndParseLDAAdaptiveParameterFile(strPath As String, ByRef oAdaptiveParameter As ObjectData.clsLOGICdriveAFParameterDefinition) As enCommunicationErrors

            ' Passes the path and the ByRef definition unchanged to XmlZipFileHandler and returns
            ' its error code.
            Return XmlZipFileHandler.loadLDAAdaptiveParameterFile(strPath, oAdaptiveParameter)

        End Function

        ''' <summary>
        ''' Saves an filled User-Parameter Definition Class into a File 
        ''' </summary>
        Public Function saveLDAAdaptiveParameterFile(strPath As String, oAdaptiveParameter As ObjectData.clsLOGICdriveAFParameterDefinition) As enCommunicationErrors

            ' Saving is the counterpart of the loader above and likewise only forwards to
            ' XmlZipFileHandler.
            Return XmlZipFileHandler.saveLDAAdaptiveParameterFile(strPath, oAdaptiveParameter)

        End Function

#End Region

#Region "2b) Loading Factory-Parameter-File BASE and reading them into Parameter-Definition-Classes for diverse APP usage LFP"

        ''' <summary>
        ''' Loads a LFP-File into a Definition Class
        ''' </summary>
        Public Function loadAndParseLFPFactoryParameterFile(strPath As String, ByRef oFactoryParameter As ObjectData.clsLOGICdriveAFParameterDefinition) As enCommunicationErrors

            ' This overload and the one taking clsLOGICdrive2FactoryParameterSetDefinition differ
            ' only in the definition type; the compiler picks one by the static type of the
            ' argument.
            Return XmlZipFileHandler.loadLFPFactoryParameterFile(strPath, oFactoryParameter)

        End Function

        ''' <summary>
        ''' Saves a clsLOGICdriveAFParameterDefinition through
        ''' XmlZipFileHandler.saveLFPFactoryParameterFile, the counterpart of the loader above.
        ''' </summary>
        Public Function saveLDFFactoryParameterFile(strPath As String, oFactoryParameter As ObjectData.clsLOGICdriveAFParameterDefinition) As enCommunicationErrors

            Return XmlZipFileHandler.saveLFPFactoryParameterFile(strPath, oFactoryParameter)

        End Function

        ''' <summary>
        ''' Same file loader as above, resolved for the clsLOGICdrive2FactoryParameterSetDefinition
        ''' type.
        ''' </summary>
        Public Function loadAndParseLFPFactoryParameterFile(strPath As String, ByRef oFactoryParameter As ObjectData.clsLOGICdrive2FactoryParameterSetDefinition) As enCommunicationErrors

            Return XmlZipFileHandler.loadLFPFactoryParameterFile(strPath, oFactoryParameter)

        End Function

        ''' <summary>
        ''' Save counterpart for clsLOGICdrive2FactoryParameterSetDefinition, again a pure
        ''' pass-through.
        ''' </summary>
        Public Function saveLDFFactoryParameterFile(strPath As String, oFactoryParameter As ObjectData.clsLOGICdrive2FactoryParameterSetDefinition) As enCommunicationErrors

            Return XmlZipFileHandler.saveLFPFactoryParameterFile(strPath, oFactoryParameter)

        End Function

#End Region

#End Region

#Region "3) Start Control Commands Download-Image to Control-Box/Verify-Image with Control-Box BASE"

#Region "Adaptive-Image Download"

        Protected Function downloadAdaptiveImageAllConnectedControlboxList(aDataWrite As Byte(),
                                                                           Optional bSendConnect As Boolean = True,
                                                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                           Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            ' Starts at OK and ends as the code of the last failing box, or OK when none failed.
            Dim enResultDownload As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                ' The connect result is ignored. The download runs either way, and only its own
                ' result decides whether the box is counted as failed.
                If bSendConnect Then
                    Me.connectControlbox(oConnectedControlboxInfo)
                End If

                ' Uses the two-argument overload, so each box gets a begin-parameter-download
                ' before the write and a commit after it.
                Dim enResult As enCommunicationErrors = Me.downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite)

                If enResult <> enCommunicationErrors.OK Then

                    enResultDownload = enResult

                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enResult)

                End If

            Next

            Return enResultDownload

        End Function

        Protected Function downloadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte()) As enCommunicationErrors

            ' Convenience overload that both opens the parameter download and commits after a
            ' successful write.
            Return downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite, True, True)

        End Function

        Protected Function downloadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte(), bCommit As Boolean, bBeginParameterDownload As Boolean) As enCommunicationErrors

            ' Assigning the function name sets the return value used by the commit branch, which
            ' ends without an explicit Return.
            downloadAdaptiveImage = Nothing
            Dim iResult As Integer = 0

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.downloadAdaptiveImage), "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

            'Is Image Data available?
            If aDataWrite Is Nothing Then
                ' A missing array is rejected before anything is sent to the box.
                Return enCommunicationErrors.NoImageData
            End If

            'Write Adaptive Image
            iResult = writeAdaptiveDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)

            ' writeAdaptiveDataToCB returns -1 for a failed begin or write, otherwise the byte
            ' count the device reports.
            If iResult < 0 Then
                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.downloadAdaptiveImage), "STOP - ErrorCode " & iResult, "CT-CMD", enLogType.ERROR, enLogStatus.[Error])
                Return enCommunicationErrors.DeviceIO
            Else
                ' A reported count of 0 skips the length check; only a positive count must match
                ' exactly. Writing a 512-byte image that reports 510 bytes returns DeviceIO, while
                ' a report of 0 goes on to the commit.
                If iResult > 0 Then
                    If iResult <> aDataWrite.Length Then
                        Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.downloadAdaptiveImage), "STOP - ByteCount " & iResult, "CT-CMD", enLogType.ERROR, enLogStatus.[Error])
                        Return enCommunicationErrors.DeviceIO
                    End If
                End If
            End If

            'Commit Data to the EEPROM
            If bCommit Then
                ' With bCommit set, the result is whatever commitWrittenAdaptiveDataToCB returns,
                ' so a good write followed by a failed commit gives CommitData.
                downloadAdaptiveImage = commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo)
            Else
                ' Without a commit the data stays written but uncommitted;
                ' downloadAdaptiveImageAndVerify uses this to compare the data before committing.
                Return enCommunicationErrors.OK
            End If

        End Function

#End Region

#Region "Adaptive-Image Download and Verify"

        Protected Function downloadVerifyAdaptiveImageAllConnectedControlboxList(aDataWrite As Byte(),
                                                                                 Optional bSendConnect As Boolean = True,
                                                                                 Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                                 Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enResultDownload As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                If bSendConnect Then
                    Me.connectControlbox(oConnectedControlboxInfo)
                End If

                Dim enResult As enCommunicationErrors = Me.downloadAdaptiveImageAndVerify(oConnectedControlboxInfo, aDataWrite)

                If enResult <> enCommunicationErrors.OK Then

                    enResultDownload = enResult

                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enResult)

                End If

            Next

            Return enResultDownload

        End Function


        Protected Function downloadAdaptiveImageAndVerify(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte()) As enCommunicationErrors

            downloadAdaptiveImageAndVerify = Nothing

            ' Any failure of the uncommitted write is reported as DeviceIO, NoImageData for a
            ' missing array included.
            If downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite, bCommit:=False, bBeginParameterDownload:=True) <> enCommunicationErrors.OK Then
                Return enCommunicationErrors.DeviceIO
            End If

            ' Passing True for bCommit means the commit happens only after the read-back matches;
            ' a mismatch leaves the written data uncommitted.
            Return verifyAdaptiveImage(oConnectedControlboxInfo, aDataWrite, True)

        End Function

        ''' <summary>
        ''' For Old System-Variables (like the baseAddress and lockStatus of the CB-Firmware-Partitions on Server CBs)
        ''' </summary>
        Protected Function writeAdaptiveDataToCBAllConnectedControlboxList(aDataWrite As Byte(), Optional bBeginParameterDownload As Boolean = True,
                                                                           Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing,
                                                                           Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Integer

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim iResult As Integer = 0

            ' Unlike the other wrappers, this dictionary records every box with its raw result,
            ' the byte count or -1, not only the failures.
            dictConnectedControlboxInfo = New Dictionary(Of clsConnectedControlboxInfo, Integer)

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim iResultItem As Integer = writeAdaptiveDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)

                dictConnectedControlboxInfo.Add(oConnectedControlboxInfo, iResultItem)

                ' Or evaluates both sides. The rule keeps the first nonzero count until a negative
                ' result appears, and from then on the last negative. Counts 0, 100, 50, -1, 100
                ' move iResult through 0, 100, 100, -1, -1 and return -1; counts 100, 50 return
                ' 100.
                If iResult = 0 Or iResultItem < 0 Then
                    iResult = iResultItem
                End If

            Next

            Return iResult

        End Function

        ''' <summary>
        ''' For Old System-Variables (like the baseAddress and lockStatus of the CB-Firmware-Partitions on Server CBs)
        ''' </summary>
        Protected Function writeAdaptiveDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte(), Optional bBeginParameterDownload As Boolean = True) As Integer

            ' Starts as NO_ERROR so that, when bBeginParameterDownload is False, the IsError test
            ' passes and the write below still runs.
            Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "writeAdaptiveDataToCB", 5231)

            If bBeginParameterDownload Then
                ' Opens an adaptive parameter download before the EEPROM write; callers that
                ' already opened one pass False.
                oResult = oConnectedControlboxInfo.Controlbox.BeginParameterDownload(EParameterTypes.PARAMETER_ADAPTIVE)
            End If

            If Not oResult.IsError Then
                ' Writes the whole array to the EEPROM location starting at offset 0. aDataWrite
                ' must not be Nothing because Length is read directly; downloadAdaptiveImage
                ' checks this first, and callers of the list wrapper must make sure of it
                ' themselves.
                oResult = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.EEPROM, aDataWrite, 0, aDataWrite.Length)
            End If

            ' A failed begin and a failed write both map to -1.
            If oResult.IsError Then
                Return -1
            Else
                ' Returns the count of bytes or elements the device reports as affected, which
                ' downloadAdaptiveImage compares with the array length.
                Return oResult.AffectedDataBytesOrElements
            End If

        End Function

        Protected Function commitWrittenAdaptiveDataToCBAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                                   Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enResultCommit As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                ' Nothing is written here; each box commits whatever it holds from an earlier
                ' uncommitted write, such as writeAdaptiveDataToCBAllConnectedControlboxList or a
                ' download with bCommit False.
                Dim enResult As enCommunicationErrors = Me.commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo)

                If enResult <> enCommunicationErrors.OK Then

                    enResultCommit = enResult

                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enResult)

                End If

            Next

            Return enResultCommit

        End Function

        ''' <summary>
        ''' For Old System-Variables (like the baseAddress and lockStatus of the CB-Firmware-Partitions on Server CBs)
        ''' </summary>
        Protected Function commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

            ' On success the function returns this enum default, because only the error branch
            ' assigns another value.
            commitWrittenAdaptiveDataToCB = Nothing
            Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "commitWrittenAdaptiveDataToCB", 5281)

            'Commit Data to the EEPROM
            oResult = oConnectedControlboxInfo.Controlbox.ParameterCommit(EParameterTypes.PARAMETER_ADAPTIVE, True)

            ' Any commit error from the device maps to CommitData.
            If oResult.IsError Then
                Return enCommunicationErrors.CommitData
            End If

        End Function

#End Region

#End Region

#Region "4b) Upload/Read ControlBox-Parameter-Image"

        Protected Function uploadAdaptiveImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                                                         intEPROMImageSize As Integer,
                                                                         Optional bSendConnect As Boolean = True,
                                                                         Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                         Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enResultUpload As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            ' Results are collected locally and assigned to the ByRef argument only after the
            ' loop, so the caller's dictionary is replaced once, with one entry per box.
            Dim dictDataReadTemp = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                If bSendConnect Then
                    ' The connect result is ignored here as well; the upload alone decides whether
                    ' the box failed.
                    Me.connectControlbox(oConnectedControlboxInfo)
                End If

                ' Allocates intEPROMImageSize + 1 elements, but uploadAdaptiveImage re-dimensions
                ' the ByRef array to exactly intEPROMImageSize. A size of 256 gives 257 elements
                ' here and 256 after a successful upload.
                Dim aDataRead As Byte() = New Byte(intEPROMImageSize) {}

                Dim enResult As enCommunicationErrors = Me.uploadAdaptiveImage(oConnectedControlboxInfo, aDataRead, intEPROMImageSize)

                If enResult <> enCommunicationErrors.OK Then

                    enResultUpload = enResult

                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enResult)

                    ' A failed box still gets an entry, an empty array, so every box of the list
                    ' is a key in dictDataRead and callers can find failures by the array length
                    ' of 0.
                    dictDataReadTemp.Add(oConnectedControlboxInfo, New Byte() {})

                Else

                    dictDataReadTemp.Add(oConnectedControlboxInfo, aDataRead)

                End If

            Next

            dictDataRead = dictDataReadTemp

            Return enResultUpload

        End Function

        ''' <summary>
        ''' Starts the Uploading of EEPROM-User-Parameter-Image from Controlbox
        ''' See intern same function, but with exposed oDataRead
        ''' </summary>
        ''' <param name="intEPROMImageSize">Size of Byte-Array which holds the Data</param>
        Protected Function uploadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, intEPROMImageSize As Integer) As enCommunicationErrors

            ' Same +1 allocation as in the list wrapper; the three-argument overload replaces it
            ' with an array of exactly the requested size.
            Dim aDataRead As Byte() = New Byte(intEPROMImageSize) {}

            Dim enResult As enCommunicationErrors = uploadAdaptiveImage(oConnectedControlboxInfo, aDataRead, intEPROMImageSize)
            ' EpromImage changes only on success; after a failed upload it keeps its previous
            ' value.
            If enResult = enCommunicationErrors.OK Then

                'Set EpromImage as new Elegant upload way...
                Me.EpromImage = aDataRead

            End If

            Return enResult

        End Function

        ''' <summary>
        ''' Starts the Uploading of EEPROM-User-Parameter-Image from Controlbox
        ''' </summary>
        ''' <param name="aDataRead">Provides new or existing Data Byte()</param>
        ''' <param name="intEPROMImageSize">Size of Byte-Array which holds the Data</param>
        Protected Function uploadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte(), intEPROMImageSize As Integer) As enCommunicationErrors

            uploadAdaptiveImage = Nothing
            Dim enResult As enCommunicationErrors = Nothing

            ' A size of zero or less returns EpromImageSizeInvalid before any logging or device
            ' access, leaving aDataRead as passed in.
            If intEPROMImageSize <= 0 Then
                Return enCommunicationErrors.EpromImageSizeInvalid
            End If

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.uploadAdaptiveImage), "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

            ' ReDim without Preserve creates a new zeroed array with indices 0 to size - 1.
            ' Because aDataRead is ByRef, the caller's variable now refers to this array.
            ReDim aDataRead(0 To intEPROMImageSize - 1)

            'READ Parameter-Image into aDataRead ByteArray
            enResult = Me.readAdaptiveDataFromCB(oConnectedControlboxInfo, aDataRead)
            ' An error from the read is returned unchanged and logged as STOP with error status.
            If enResult <> enCommunicationErrors.OK Then
                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.uploadAdaptiveImage), "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.[Error])
                Return enResult
            Else
                Return enCommunicationErrors.OK
            End If

        End Function

        ''' <summary>
        ''' Returns the read Controlbox adaptive data into a byte array
        ''' </summary>
        Protected Function readAdaptiveDataFromCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte()) As enCommunicationErrors

            ' The seed is replaced by the Read result. Read fills aDataRead from EEPROM offset 0
            ' for its full length, so the array size decides how many bytes are read.
            Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "readAdaptiveDataFromCB", 5436)
            readAdaptiveDataFromCB = enCommunicationErrors.OK

            'Read
            oResult = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.EEPROM, aDataRead, 0, aDataRead.Length)

            ' Any read error maps to ReadData; otherwise the OK preset above remains the result.
            If oResult.IsError Then
                Return enCommunicationErrors.ReadData
            End If

        End Function

#End Region

#Region "4c) Verify-EEPROM-Image"

        Protected Function verifyAdaptiveImageAllConnectedControlboxList(aDataVerify As Byte(),
                                                                         Optional bCommit As Boolean = False,
                                                                         Optional bSendConnect As Boolean = True,
                                                                         Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                         Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enResultVerify As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                ' The connect result is ignored; the verify itself decides the box's entry.
                If bSendConnect Then
                    Me.connectControlbox(oConnectedControlboxInfo)
                End If

                ' bCommit is passed on, so with True each box commits only after its own
                ' comparison succeeded.
                Dim enResult As enCommunicationErrors = Me.verifyAdaptiveImage(oConnectedControlboxInfo, aDataVerify, bCommit)

                If enResult <> enCommunicationErrors.OK Then

                    enResultVerify = enResult

                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enResult)

                End If

            Next

            Return enResultVerify

        End Function

        ''' <summary>
        ''' Starts the Verification of EEPROM-User-Parameter-Image against Controlbox
        ''' Compares given and uploaded Data
        ''' Can be used in AllConnectedControlboxList-Versions as featured.
        ''' </summary>
        ''' <param name="aDataVerify">Caller given Content of EEPROM-User-Parameter-Image</param>
        Protected Function verifyAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataVerify As Byte(), Optional bCommit As Boolean = False) As enCommunicationErrors

            verifyAdaptiveImage = Nothing

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.verifyAdaptiveImage), "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

            'READ/UPLOAD USER-Image Parameter-Image and compare with aDataVerify ByteArray
            verifyAdaptiveImage = verifyAdaptiveImageUploadCompareCheck(oConnectedControlboxInfo, aDataVerify)

            ' On a mismatch or read error nothing is committed, even when bCommit is True.
            If verifyAdaptiveImage <> enCommunicationErrors.OK Then
                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.verifyAdaptiveImage), "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.[Error])
            Else
                'OK
                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.verifyAdaptiveImage), "STOP", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

                ' The commit result replaces the comparison result, so a matching image with a
                ' failed commit returns CommitData.
                If bCommit Then
                    verifyAdaptiveImage = commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo)
                End If

            End If
            Return verifyAdaptiveImage

        End Function

        ''' <summary>
        ''' READ/UPLOAD Product-Parameter-Image and compare with aDataVerify ByteArray for MATCH
        ''' </summary>
        ''' <param name="aDataVerify">Uploaded Product-Parameter-Image Byte-Array</param>
        Private Function verifyAdaptiveImageUploadCompareCheck(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataVerify As Byte()) As enCommunicationErrors

            verifyAdaptiveImageUploadCompareCheck = Nothing

            Dim enResult As enCommunicationErrors = Nothing

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.verifyAdaptiveImageUploadCompareCheck), "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

            'Read Image-Size from Eprom
            Dim iImageSize As Integer = Me.readAdaptiveParameterSize(oConnectedControlboxInfo)

            ' A negative size from readAdaptiveParameterSize is reported as
            ' VerifyDataAreDifferent, not as a read error. A size of 0 passes here, but
            ' uploadAdaptiveImage then returns EpromImageSizeInvalid, which is passed on.
            If iImageSize >= 0 Then

                ' Declared with iImageSize + 1 elements; the ByRef ReDim in uploadAdaptiveImage
                ' sets it to exactly iImageSize bytes before the comparison.
                Dim aCBImage(0 To iImageSize) As Byte

                'read Image from CB into Byte Array
                enResult = Me.uploadAdaptiveImage(oConnectedControlboxInfo, aCBImage, iImageSize)

                If enResult = enCommunicationErrors.OK Then

                    'Compare source and copy
                    If aDataVerify.Length > aCBImage.Length Then
                        ' Reference data longer than the device image cannot match. Verifying 300
                        ' bytes against a 256-byte image fails here without a byte comparison.
                        verifyAdaptiveImageUploadCompareCheck = enCommunicationErrors.VerifyDataAreDifferent
                        Exit Function
                    End If

                    ' Only the first aDataVerify.Length bytes are compared, so device bytes past
                    ' the reference are ignored. A 256-byte reference against a 300-byte image
                    ' compares indices 0 to 255, and an empty reference matches any image.
                    For i As Integer = 0 To aDataVerify.Length - 1
                        ' The first differing byte ends the comparison and the function.
                        If aCBImage(i) <> aDataVerify(i) Then
                            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.verifyAdaptiveImageUploadCompareCheck) & "-ByteCompare", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.[Error])
                            verifyAdaptiveImageUploadCompareCheck = enCommunicationErrors.VerifyDataAreDifferent
                            Exit Function
                        End If

                    Next

                    Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode(NameOf(Me.verifyAdaptiveImageUploadCompareCheck), "STOP", "CT-CMD", enLogType.INFORMATION, enLogStatus.INFO)

                Else
                    'READ/UPLOAD Error
                    Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.[Error])

                    ' Passes on the upload error itself, such as ReadData or
                    ' EpromImageSizeInvalid, rather than a verify code.
                    verifyAdaptiveImageUploadCompareCheck = enResult
                    Exit Function
                End If


            Else
                verifyAdaptiveImageUploadCompareCheck = enCommunicationErrors.VerifyDataAreDifferent
                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.ERROR, enLogStatus.[Error])

                Exit Function
            End If

            ' After a full match this is still the enum default assigned at the start.
            Return verifyAdaptiveImageUploadCompareCheck

        End Function

#End Region

#Region "5) Factory-High-Level-Functions Base: 5a) Download Factory-Image to Control-Box/5b) Verify Factory-Image with Control-Box"

#Region "5a) Download Factory-Image to Control-Box"

        ''' <summary>
        ''' Intermediate BaseClass function
        ''' Only for Old No-XCP-Versions
        ''' </summary>
        Protected Function downloadFactoryImage(aDataWrite As Byte()) As enCommunicationErrors

            downloadFactoryImage = Nothing

            ' Works only on FirstConnectedControlboxInfo and passes LastCommitError as the ByRef
            ' slot for that box's commit error.
            downloadFactoryImage = downloadFactoryImage(FirstConnectedControlboxInfo, aDataWrite, LastCommitError)

        End Function

        Protected Function downloadFactoryImageAllConnectedControlboxList(aDataWrite As Byte(),
                                                                          Optional bSendConnect As Boolean = True,
                                                                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                          Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enResultDownload As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            ' Receives each box's commit error from the three-argument downloadFactoryImage on
            ' every pass of the loop.
            Dim oCommitError As CB.ControlBoxXCP.EXCPCommitErrors

            ' Cleared before the loop so the combined value built below reflects only this run.
            LastCommitError = Nothing

            ' As in the firmware check, the boxes share one MulticastCBContainer that Using
            ' disposes after the loop.
            Using oCBMulticastCP As New CB.MulticastCBContainer(lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList)

                For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                    If bSendConnect Then
                        Me.connectControlbox(oConnectedControlboxInfo)
                    End If

                    ' The connect result above is ignored, as in the adaptive wrappers; only this
                    ' download result marks a box as failed.
                    Dim enResult As enCommunicationErrors = Me.downloadFactoryImage(oConnectedControlboxInfo, aDataWrite, oCommitError)

                    ' Commit errors are combined with a bitwise Or across all boxes, so
                    ' LastCommitError ends up with every bit reported by any box, not only by the
                    ' last one.
                    LastCommitError = LastCommitError Or oCommitError

                    If enResult <> enCommunicationErrors.OK Then

                        enResultDownload = enResult

                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enResult)

                    End If

                Next

            End Using

            Return enResultDownload

        End Function

        ''' <summary>
        ''' Download Factory-Image to Control-Box
        ''' </summary>
        Protected Function downloadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte(), ByRef oCommitError As CB.ControlBoxXCP.EXCPCommitErrors) As enCommunicationErrors

            ' Delegates with both flags set to True, passing the commit-error slot through ByRef.
            Return downloadFactoryImage(oConnectedControlboxInfo, aDataWrite, True, True, oCommitError)

        End Function

#End Region

#End Region

    End Class

End Namespace
