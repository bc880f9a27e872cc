' Reads and writes a controlbox's displayed name as the DISPLAYED_PRODUCT_NAME ID record, builds
' diagnosis data by uploading images, ID records and fault entries from a device, and combines the
' stored parametrization user and date/time into one text. Each single-device operation has a
' batch wrapper that runs over a given list, or over ConnectedControlboxInfoList when none is
' given, and collects the failing devices instead of stopping. Writing is checked by reading the
' name back through the same decode path the reader uses. The diagnosis upload calls
' connectControlbox again before each stage. Loading and saving of diagnosis and drive-test files
' are passed on to XmlZipFileHandler.
Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.LIN.Base
Imports GarroVik.DriveTest
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities

Namespace CommHigh

Partial Public MustInherit Class clsCommunicationBaseHandler
    Implements IDisposable

#Region "Methods"

#Region "Utility"
    ''' <summary>
    ''' Reads the 30 chars displayed controlbox name
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function readDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oPSC As clsParameterSetCollection) As Boolean

        ' The Synchronized attribute serializes calls to this method on the same handler instance,
        ' and the name is read through the ByRef overload below.
        Dim strDisplayedControlboxName As String = ""
        Dim bSuccess As Boolean = False
        bSuccess = readDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName)

        ' Both branches need a non-null oPSC; a failed read clears the collection's name to ""
        ' rather than leaving an earlier value in place, and a null oPSC is simply not updated.
        If Not (oPSC Is Nothing) And bSuccess Then
            oPSC.DisplayedControlboxName = strDisplayedControlboxName
        ElseIf Not (oPSC Is Nothing) Then
            oPSC.DisplayedControlboxName = ""
        End If

        ' The return value reports only the device read, not whether a collection was updated.
        Return bSuccess
    End Function

    ''' <summary>
    ''' Both ByRef outputs are replaced with new instances, so anything the caller put in them is
    ''' discarded. Returns True only when every device's read succeeds; an empty list gives True
    ''' with empty outputs.
    ''' </summary>
    Protected Function readDisplayedControlboxNameAllConnectedControlboxList(ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String),
                                       Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing,
                                       Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        readDisplayedControlboxNameAllConnectedControlboxList = True
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        dictDisplayedControlboxName = New Dictionary(Of clsConnectedControlboxInfo, String)

        ' The container is built over the controlboxes of the same list and is disposed by Using
        ' after the loop; the devices are still read one at a time inside it.
        Using oMulticastControlboxList As New MulticastCBContainer(lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList())
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim strDisplayedControlboxName As String = ""

                If readDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName) Then
                    ' If the same connected-info entry appears twice in the list, the second
                    ' successful Add throws because the key already exists.
                    dictDisplayedControlboxName.Add(oConnectedControlboxInfo, strDisplayedControlboxName)
                Else
                    ' error
                    readDisplayedControlboxNameAllConnectedControlboxList = False
                    ' A failing device does not stop the loop; it is recorded and the remaining
                    ' devices are still read.
                    lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
                End If
            Next oConnectedControlboxInfo
        End Using
    End Function


    ''' <summary>
    ''' Read Displayed Controlbox Name if Controlbox is initialized
    ''' For ECBIDData.DISPLAYED_PRODUCT_NAME and for internal use
    ''' </summary>
    Protected Function readDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strDisplayedControlboxName As String) As Boolean
        ' read the 30 char displayed ontrolbox name   - get displayed controlbox name even on upper/lower level
        Dim nByteRead As Integer = 0
        ' The expected length comes from the CBID parser for this device type; the read is
        ' accepted only if exactly this many bytes come back.
        Dim nCBIDLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)
        Dim nByteArray As Byte()

        ' Set first so that every False path leaves the caller with "" rather than a value from an
        ' earlier call.
        strDisplayedControlboxName = ""

        ' Read displayed controlbox name only if controlbox is initialized
        If Not oConnectedControlboxInfo.IsControlboxInitialized Then
            ' An uninitialized controlbox is never queried.
            Return False
        End If

        'Create empty 30 bytes char array
        nByteArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)
        ' The buffer is zeroed so that bytes the device leaves unfilled decode as NUL and are
        ' trimmed away below.
        Array.Clear(nByteArray, 0, nByteArray.Length)

        ' The routine's own return value is not used; only the byte count in nByteRead decides
        ' success. The two empty trailing arguments take the optional defaults.
        readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.DISPLAYED_PRODUCT_NAME, nByteArray, nByteRead,, )

        ' returned length must be 30 to interprete values!
        If nByteRead = nCBIDLength Then
            ' create string with 30 bytes, remove null characters
            strDisplayedControlboxName = Encoding.ASCII.GetString(nByteArray, 0, nCBIDLength).Trim(ControlChars.NullChar)

            'remove control characters from the string
            strDisplayedControlboxName = Regex.Replace(strDisplayedControlboxName, "\p{C}+", String.Empty)
        Else
            ' A read of any other length returns False with the name left "". On the accepted path
            ' the bytes were decoded as ASCII (bytes above 127 become '?'), NUL padding was
            ' trimmed from both ends and every \p{C} run was removed, so bytes 41 42 00 00 give
            ' "AB".
            Return False
        End If

        ' This line is reached only when nByteRead equals nCBIDLength, so it is True unless the
        ' parser reports a length of zero. A device that returns only NUL bytes therefore yields
        ' True with an empty name.
        Return nByteRead > 0
    End Function

    ' Read displayed ControlboxName if Controlbox is initialized before reading CBID-Data (calls readID15 for CBID Data
    ' whereby connection, login will be done automatically)
    ' For internal use at connectCB
    Private Function readAndSetDisplayedControlboxNameToConnectedCBInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
        ' Used while connecting, the result is stored on the connected info itself instead of
        ' being handed back to the caller.
        Dim strDisplayedControlboxName As String = ""
        Dim bSuccess As Boolean = False
        bSuccess = readDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName)

        ' A non-empty name always counts as success. A read that returns True with an empty name
        ' still returns True here, but the stored name is cleared.
        If strDisplayedControlboxName <> "" Then
            oConnectedControlboxInfo.DisplayedControlboxName = strDisplayedControlboxName
            bSuccess = True
        Else
            oConnectedControlboxInfo.DisplayedControlboxName = ""
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Uses the same list default and error list as the batch reader, but collects no values. It
    ''' returns True only if every device's write succeeds.
    ''' </summary>
    Protected Function writeDisplayedControlboxNameAllConnectedControlboxList(ByVal strDisplayedControlboxName As String,
                                       Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing,
                                       Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        writeDisplayedControlboxNameAllConnectedControlboxList = True
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

            ' The success branch is empty because only failures need recording.
            If writeDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName) Then

            Else
                ' error
                writeDisplayedControlboxNameAllConnectedControlboxList = False
                ' Failures are collected and the loop goes on with the next device.
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next oConnectedControlboxInfo
    End Function


    ''' <summary>
    ''' WRITE Displayed Controlbox Name if Controlbox is initialized
    ''' For ECBIDData.DISPLAYED_PRODUCT_NAME and for internal use
    ''' </summary>
    Protected Function writeDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strDisplayedControlboxName As String) As Boolean
        Dim nByteWriteRead As Integer = 0
        ' This is the maximum name length for the device type. With a length of 30, a 35-character
        ' name keeps only its first 30 characters.
        Dim nCBIDLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)
        Dim nByteArray As Byte()
        ' Truncation happens before the initialization check, so it also runs on calls that then
        ' return False.
        If strDisplayedControlboxName.Length > nCBIDLength Then
            strDisplayedControlboxName = strDisplayedControlboxName.Substring(0, nCBIDLength)
        End If

        ' assign display controlbox name only if controlbox is initialized
        If Not oConnectedControlboxInfo.IsControlboxInitialized Then
            ' An uninitialized controlbox is not written to.
            Return False
        End If

        'Create empty byte array with 30 chars (0x20)
        nByteArray = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType)

        'filling byte array to 30 chars with controlbox name
        For i As Integer = 0 To strDisplayedControlboxName.Length - 1
            ' Each character becomes one byte through Asc. Positions after the name keep the
            ' values the parser's array was created with.
            nByteArray(i) = CByte(Asc(strDisplayedControlboxName(i)))
        Next i

        ' The number of bytes transferred is returned through nByteWriteRead.
        writeAndRetryIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.DISPLAYED_PRODUCT_NAME, nByteArray, nByteWriteRead)

        ' Success needs the transferred count to equal the length that getLength reports for this
        ' ID and device type with False as the third argument. This is a different parser call
        ' from the one used for truncation above.
        If Not (nByteWriteRead = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.DISPLAYED_PRODUCT_NAME, oConnectedControlboxInfo.Controlbox.DeviceType, False)) Then
            Return False
        End If

        ' A zero-byte transfer is also treated as failure.
        Return nByteWriteRead > 0
    End Function


    ''' <summary>Writes and verifiys the displayed controlbox name (empty string if no name). The device needs be initialized.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">the devcie to write the displayed controlbox name to. Essentially the SerialID must be accessible</param>
    ''' <param name="bUseImageFile">whether to use the name from the file or from the SessionData</param>
    Private Function writeAndVerifyDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bUseImageFile As Boolean = True) As Boolean
        ' True takes the name from the image's parameter file; False takes it from the session
        ' firmware's active parameter set collection. When no name is present, "" is written,
        ' which blanks the name on the device.
        If bUseImageFile Then
            If (XmlZipFileHandler.ParameterFile.HasDisplayedControlboxName) Then
                ' The String argument selects the string overload, which writes the name and then
                ' reads it back.
                writeAndVerifyDisplayedControlboxName = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, XmlZipFileHandler.ParameterFile.DisplayedControlboxName)
            Else
                writeAndVerifyDisplayedControlboxName = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, "")
            End If
        Else
            ' The collection overload returns False without touching the device when the active
            ' collection is Nothing.
            writeAndVerifyDisplayedControlboxName = writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, SessionData.getFirmware().ActiveParameterSetCollection)
        End If
    End Function

    ''' <summary>Writes and verifies the displayed controlbox name of the parameter set collection (empty string if no name). The device needs be initialized.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">the devcie to write the displayed controlbox name to. Essentially the SerialID must be accessible</param>
    ''' <param name="oPSC">the parameter collection the displayed controlbox name is taken from</param>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Protected Function writeAndVerifyDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oPSC As clsParameterSetCollection) As Boolean
        ' Synchronized like the reader; a null collection returns False without any device access.
        If Not (oPSC Is Nothing) Then
            If (oPSC.HasDisplayedControlboxName) Then
                Return writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, oPSC.DisplayedControlboxName)
            Else
                ' A collection without a name writes "", so the device's name is cleared rather
                ' than left as it was.
                Return writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, "")
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Writes the same name to every listed device, verifying each one, and returns True only if
    ''' all of them verify.
    ''' </summary>
    Protected Function writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(ByVal strDisplayedControlboxName As String,
                                       Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing,
                                       Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList = True
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' A device that fails either the write or the read-back is recorded, and the loop goes
            ' on.
            If Not (writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName)) Then
                ' error
                writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next oConnectedControlboxInfo
    End Function
    ''' <summary> Writes and verifiys the displayed controlbox name (empty string if no name). The device needs be initialized.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">the devcie to write the displayed controlbox name to. Essentially the SerialID must be accessible</param>
    ''' <param name="strDisplayedControlboxName">the controlbox name</param>
    Protected Function writeAndVerifyDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strDisplayedControlboxName As String) As Boolean
        ' The flag carries the outcome through both steps: write, then optionally read back and
        ' compare.
        Dim bDisplayedControlboxNameWasSet As Boolean = False
        Dim strWriteAndVerifyDisplayedControlboxName As String = ""
        bDisplayedControlboxNameWasSet = writeDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName)
        ' For the CB_LIN_XCP device class, a successful write alone counts as success and no
        ' read-back is done. Every other class must also pass the read and the comparison.
        If bDisplayedControlboxNameWasSet And Not (oConnectedControlboxInfo.Controlbox?.DeviceClassType = EDeviceClasses.CB_LIN_XCP) Then
            bDisplayedControlboxNameWasSet = readDisplayedControlboxName(oConnectedControlboxInfo, strWriteAndVerifyDisplayedControlboxName)
            If bDisplayedControlboxNameWasSet Then
                ' This is an exact, case-sensitive comparison of the requested name with the
                ' decoded read-back. Passing "" verifies when the device returns an all-NUL name.
                bDisplayedControlboxNameWasSet = strDisplayedControlboxName.Equals(strWriteAndVerifyDisplayedControlboxName)
            End If
        End If

        ' False covers an uninitialized device, a failed or wrong-length write, a failed
        ' read-back, or a mismatch.
        Return bDisplayedControlboxNameWasSet
    End Function

#End Region ' Utility

#Region "Diagnosis"
    ' Load a *.ldd file for Diagnosis Data
    Public Function loadLDDDiagnosisFile(ByVal strPath As String, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
        ' A new diagnosis object bound to this handler's SessionData replaces whatever the caller
        ' passed in. DoEvents lets pending UI messages run before the load starts.
        oDiagnosisData = New clsDiagnosisDataFile(Me.SessionData)   ' must then be initializes if new saved to file system later
        Windows.Forms.Application.DoEvents()
        Return XmlZipFileHandler.loadLDDDiagnosisFile(strPath, oDiagnosisData)
    End Function

    ' Save a *.ldd file for Diagnosis Data
    Public Function saveLDDDiagnosisFile(ByVal strPath As String, ByVal lstDiagnosisData As List(Of clsDiagnosisDataFile)) As enCommunicationErrors
        ' Saves several diagnosis data sets into one file; the result code comes straight from
        ' XmlZipFileHandler.
        Return XmlZipFileHandler.saveLDDDiagnosisFile(strPath, lstDiagnosisData)
    End Function

    ' Save a *.ldd file for Diagnosis Data
    Public Function saveLDDDiagnosisFile(ByVal strPath As String, ByVal oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
        ' Single-object variant of the save above.
        Return XmlZipFileHandler.saveLDDDiagnosisFile(strPath, oDiagnosisData)
    End Function

    ''' <summary>
    ''' Returns OK unless some device fails; then it returns the error of the last failing device.
    ''' For example, if device 1 fails with X and device 3 fails with Y, Y is returned and both
    ''' appear in the error dictionary.
    ''' </summary>
    Protected Function uploadAndGenerateDiagnosisDataAllConnectedControlboxList(ByVal oController As IPSCreator, ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile),
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                        Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors


        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        uploadAndGenerateDiagnosisDataAllConnectedControlboxList = enCommunicationErrors.OK
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        dictDiagnosisData = New Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile)
        Dim nDeviceNumber As Integer = 1

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' The optional progress delegate is started asynchronously with the 1-based device
            ' number and the list count. Nothing is called when no delegate is set.
            Me.UpDownloadDeviceCounteDelegate?.BeginInvoke(nDeviceNumber, lstConnectedControlboxInfo.Count, Nothing, Nothing)
            ' Because the parameter is ByRef, the called method replaces this object, and the
            ' instance added below is the one it created.
            Dim oDiagnosisData As New clsDiagnosisDataFile(Me.SessionData)
            Dim nResult As enCommunicationErrors = uploadAndGenerateDiagnosisData(oController, oConnectedControlboxInfo, oDiagnosisData)
            If Not (nResult = enCommunicationErrors.OK) Then
                ' error
                uploadAndGenerateDiagnosisDataAllConnectedControlboxList = nResult
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, nResult)
            Else
                ' Only fully successful uploads end up in dictDiagnosisData.
                dictDiagnosisData.Add(oConnectedControlboxInfo, oDiagnosisData)
            End If
            ' Counted for every device, failed or not, so the progress numbers stay in step with
            ' the list position.
            nDeviceNumber += 1

        Next oConnectedControlboxInfo
    End Function


    ''' <summary>
    ''' Connects and checks the device class, then reads the global image, the LCL, factory and
    ''' adaptive images, the version and parametrization info, the ID records and the fault entries.
    ''' Only the global image and the reconnects are fatal; the other reads leave their fields unset
    ''' when they fail.
    ''' </summary>
    Protected Function uploadAndGenerateDiagnosisData(ByVal oController As IPSCreator, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
        ' online modus must must is active
        Dim nResult As enCommunicationErrors = enCommunicationErrors.OK
        ' A fresh object replaces the caller's. On an early return it keeps whatever fields had
        ' already been filled.
        oDiagnosisData = New clsDiagnosisDataFile(Me.SessionData)

        ' start online modus
        nResult = connectControlbox(oConnectedControlboxInfo)
        ' The listed LIN XCP classes go on. The listed UART, CAN and LIN KWP classes and None are
        ' rejected. Any class not named in the Select keeps OK and also goes on.
        If nResult = enCommunicationErrors.OK Then
            Select Case oConnectedControlboxInfo.Controlbox.DeviceClassType
                Case EDeviceClasses.IXDALIN_MHA_TSL1B7_1_Unknown,
                     EDeviceClasses.IXDALIN_MHA_TSL1B7_2_Unknown,
                     EDeviceClasses.IXDALIN_MHA_TSL1b7_3_Unknown,
                     EDeviceClasses.CB_LIN_XCP,
                     EDeviceClasses.CB_LIN_XCP_NIDPS,
                     EDeviceClasses.CB_LIN_XCP_DS4LV,
                     EDeviceClasses.CB_LIN_XCP_B1WA10,
                     EDeviceClasses.CB_LIN_XCP_DS4LVSafeMode,
                     EDeviceClasses.CB_LIN_XCP_Unknown
                    'allowed configuration
                Case EDeviceClasses.CB_AA_UART_XCP
                    ' catch this before anyting else
                    nResult = enCommunicationErrors.DEVICE_NOT_SUPPORTED
                Case EDeviceClasses.CB_CAN_KWP
                    ' catch this before anyting else
                    nResult = enCommunicationErrors.DEVICE_NOT_SUPPORTED
                Case EDeviceClasses.CB_LIN_KWP,
                     EDeviceClasses.CB_LIN_KWP_Unknown
                    ' catch this before anyting else
                    nResult = enCommunicationErrors.DEVICE_NOT_SUPPORTED
                Case EDeviceClasses.None
                    'not allowed configuration
                    nResult = enCommunicationErrors.DEVICE_NOT_SUPPORTED
            End Select
        End If

        ' Everything below runs only for a connected device with an accepted class.
        If nResult = enCommunicationErrors.OK Then

            ' make sure controlbox is online in case of connectCB is called within readDiagnosisData()
            checkCBIsAlive(oConnectedControlboxInfo)

            Dim Data As Byte()
            ' 1. Controlbox Binary
            Dim nGlobalSize As Integer = 0
            ' An initialized device is asked for its image size up to four times, stopping at the
            ' first positive answer.
            If oConnectedControlboxInfo.IsControlboxInitialized Then
                For i As Integer = 0 To 3
                    nGlobalSize = readGlobalParameterImageSize(oConnectedControlboxInfo)
                    If nGlobalSize > 0 Then Exit For
                Next i
            End If

            ' Falls back to getGlobalParameterImageSize with False when the device gave no size or
            ' is not initialized.
            If nGlobalSize <= 0 Then
                nGlobalSize = getGlobalParameterImageSize(False, oConnectedControlboxInfo)
            End If
            ' A size of zero or less aborts before any buffer is allocated.
            If nGlobalSize <= 0 Then
                Return enCommunicationErrors.SIZE_NOT_SET
            End If

            ' ReDim takes the upper bound, so a size of 4096 gives indices 0 to 4095.
            ReDim Data(nGlobalSize - 1)
            ' Failing to read the main image aborts the whole upload; the later image reads are
            ' allowed to fail.
            nResult = readDataFromCB(oConnectedControlboxInfo, Data)
            If nResult <> enCommunicationErrors.OK Then
                Return nResult
            End If

            oDiagnosisData.BinaryImage = Data

            Dim nLCLResult As enCommunicationErrors
            nLCLResult = uploadLCL(oController, oConnectedControlboxInfo)
            If nLCLResult = enCommunicationErrors.OK Then
                ' The handler's LCLImage is copied only when uploadLCL reports OK; otherwise the
                ' LCL field stays unset.
                oDiagnosisData.BinaryLCLImage = LCLImage
            End If


            ' 2. Factory Data
            Dim nFactorySize As Integer = readFactoryParameterSize(oConnectedControlboxInfo)
            ' A non-positive factory size skips the upload and leaves FactoryImage unset.
            If nFactorySize > 0 Then
                Dim FactoryData(nFactorySize - 1) As Byte
                Dim nFactoryResult As enCommunicationErrors
                nFactoryResult = uploadFactoryImage(oConnectedControlboxInfo, FactoryData, nFactorySize)
                If nFactoryResult = enCommunicationErrors.OK Then
                    oDiagnosisData.FactoryImage = FactoryData
                End If
            End If


            '3. Adaptive Data
            Dim nAdaptiveSize As Integer = readAdaptiveParameterSize(oConnectedControlboxInfo)
            ' The adaptive image follows the same rule: the size must be positive and the upload
            ' must report OK.
            If nAdaptiveSize > 0 Then
                Dim AdaptiveData(nAdaptiveSize - 1) As Byte
                Dim nAdaptiveResult As enCommunicationErrors
                nAdaptiveResult = uploadAdaptiveImage(oConnectedControlboxInfo, AdaptiveData, nAdaptiveSize)
                If nAdaptiveResult = enCommunicationErrors.OK Then
                    oDiagnosisData.AdaptiveImage = AdaptiveData
                End If
            End If

            ' Reconnects before the ID reads. A failure here returns the error, with the images
            ' already stored in oDiagnosisData.
            nResult = connectControlbox(oConnectedControlboxInfo)
            If nResult <> enCommunicationErrors.OK Then
                Return nResult
            End If

            ' The device type is stored as its integer value, next to the display name cached on
            ' the connected info.
            oDiagnosisData.ControlboxDeviceType = CInt(oConnectedControlboxInfo.Controlbox.DeviceType)
            oDiagnosisData.CustomControlboxName = oConnectedControlboxInfo.DisplayedControlboxName

            ' FK_ControlboxID is -1 when the session data has no controlbox for this device type.
            Dim oControlboxType As clsControlbox = Me.SessionData.getControlbox(oConnectedControlboxInfo.Controlbox.DeviceType, False)
            If Not oControlboxType Is Nothing Then
                oDiagnosisData.FK_ControlboxID = oControlboxType.ID
            Else
                oDiagnosisData.FK_ControlboxID = -1
            End If

            '-Controlbox Firmware Revision
            '-Configuration Revision
            '-Factory And Adaptive Version
            oDiagnosisData.FWRevision = oConnectedControlboxInfo.CTFirmwareRevisionString
            oDiagnosisData.ConfigRevision = oConnectedControlboxInfo.ConfigVersionString
            ' The factory and adaptive versions are passed through clsConvert.getParsedVersion
            ' with 3 components and formatted with 3.
            oDiagnosisData.FactoryConfigRevision = clsConvert.getParsedVersion(oConnectedControlboxInfo.CBVersionInfo.FactoryConfigVersion.ToString(), 3).ToString(3)
            oDiagnosisData.AdaptiveConfigRevision = clsConvert.getParsedVersion(oConnectedControlboxInfo.CBVersionInfo.AdaptiveConfigVersion.ToString(), 3).ToString(3)


            '-Parametrization Date & Time
            Dim strParTime As String = ""
            ' The date/time text is stored only for a positive result.
            Dim nResultPar As Integer = readParametrizationDateTimeInfo(oConnectedControlboxInfo, strParTime)
            If nResultPar > 0 Then
                oDiagnosisData.ParametrizationDateTimeInfo = strParTime
            End If


            ' read user information from Parameterization Data if LDD User info ist not set by the user
            Dim strUser As String = ""
            ' The same result variable is reused; the user text is likewise stored only when the
            ' result is positive.
            nResultPar = readParametrizationUserInfo(oConnectedControlboxInfo, strUser)

            If nResultPar > 0 Then
                oDiagnosisData.ParametrizationUserInfo = strUser
            End If

            ' The parsed production information is stored as is; the raw text follows.
            oDiagnosisData.ProductionData = readIDDataParsed(oConnectedControlboxInfo, ECBIDData.PRODUCTION_INFORMATION)

            Dim strProductionRawData As String = ""
            ' The result from readProductionData is overwritten by the next reconnect before it is
            ' checked, so it does not affect the return value.
            nResult = readProductionData(oConnectedControlboxInfo, strProductionRawData, False)
            oDiagnosisData.ProductionRawData = strProductionRawData

            ' The -1 value cast to enBranding remains if readIDBrandingParsed does not set the
            ' branding.
            Dim eBranding As enBranding = CType(-1, enBranding)
            readIDBrandingParsed(oConnectedControlboxInfo, eBranding)
            oDiagnosisData.Branding = eBranding

            ' Reconnects again before the full CBID read.
            nResult = connectControlbox(oConnectedControlboxInfo)
            If nResult <> enCommunicationErrors.OK Then
                Return nResult
            End If
            ' Every CBID element is converted with -1 as the second argument. CType throws if an
            ' element does not implement IIDElement.
            Dim lstCBIDLL As List(Of IDataElement) = getCBIDData(oConnectedControlboxInfo, True, True)
            Dim lstDiagnosisCBInfoData As New List(Of clsDiagnosisCBInfoData)
            For Each o In lstCBIDLL
                Dim oDiagnosisCBInfoData As clsDiagnosisCBInfoData = clsDiagnosisCBInfoData.transferCBID2DiagnosisCBID(CType(o, IIDElement), -1)
                lstDiagnosisCBInfoData.Add(oDiagnosisCBInfoData)
            Next
            Dim strSerialNumber As String = ""
            ' The serial number is parsed from the PRODUCTION_INFORMATION entry; when there is no
            ' such entry it stays "".
            Dim oDiagnosisCBInfoDataSerialNumber As clsDiagnosisCBInfoData = lstDiagnosisCBInfoData.Find(Function(o As clsDiagnosisCBInfoData) o.CBInfoID = CInt(ECBIDData.PRODUCTION_INFORMATION))
            If Not oDiagnosisCBInfoDataSerialNumber Is Nothing Then
                ' Only a CB_LIN_XCP device whose controlbox object is an UnknownXCPOnLINControlbox
                ' takes the LIN XCP parser. That call is compiled only when PRODUCTION_DATA_LAYOUT
                ' is defined, and otherwise the serial number stays "". Every other case uses the
                ' UART XCP parser.
                If oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.CB_LIN_XCP AndAlso TypeOf oConnectedControlboxInfo.Controlbox Is UnknownXCPOnLINControlbox Then
                    'serial number has 10 bytes
#If PRODUCTION_DATA_LAYOUT Then
                    ' the LIN XCP production-data layout is held by no file of the repo
                    strSerialNumber = clsCBIDData.parseProductionDataToSerialNumberLINXCP(oDiagnosisCBInfoDataSerialNumber.RawData, False, False)
#End If
                Else
                    'Serial number has 6 bytes
                    strSerialNumber = clsCBIDData.parseProductionDataToSerialNumberUARTXCP(oDiagnosisCBInfoDataSerialNumber.RawData, False)
                End If
            End If
            oDiagnosisData.SerialNumber = strSerialNumber

            oDiagnosisData.DiagnosisCBInfoDataList = lstDiagnosisCBInfoData

            ' The last reconnect, made before the fault entries are read.
            nResult = connectControlbox(oConnectedControlboxInfo)
            If nResult <> enCommunicationErrors.OK Then
                Return nResult
            End If

            ' Each fault entry is converted with -1 and must implement IFaultElement, or CType
            ' throws.
            Dim lstFaultEntriesData As List(Of IDataElement) = getFaultEntriesData(oConnectedControlboxInfo, True)
            Dim lstDiagnosisFaultsData As New List(Of clsDiagnosisFaultsData)
            For Each o In lstFaultEntriesData
                Dim oDiagnosisFaultsData As clsDiagnosisFaultsData = clsDiagnosisFaultsData.transferFaultEntry2DiagnosisFault(CType(o, IFaultElement), -1)
                lstDiagnosisFaultsData.Add(oDiagnosisFaultsData)
            Next
            oDiagnosisData.DiagnosisFaultsDataList = lstDiagnosisFaultsData
        End If

        ' Returns OK after a full upload, or the rejection or connect error from the first stage.
        Return nResult
    End Function

    ''' <summary>
    ''' Upload Controlbox Info Data
    ''' </summary>
    Protected Overridable Function uploadControlboxInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sControlboxInfo As String, Optional ByVal lstCBIDFilter As List(Of ECBIDData) = Nothing, Optional bCBIDRawHexOutput As Boolean = False) As enCommunicationErrors
        ' Builds one "Name,value" line for each CBID element, optionally limited by lstCBIDFilter.
        ' On a failed connect it returns the error with sControlboxInfo left "".
        Dim nResult As enCommunicationErrors = enCommunicationErrors.OK
        sControlboxInfo = ""

        '1.Connect Control Box
        nResult = connectControlbox(oConnectedControlboxInfo)

        If nResult = enCommunicationErrors.OK Then

            ' make sure controlbox is online in case of connectCB is called within readDiagnosisData()
            checkCBIsAlive(oConnectedControlboxInfo)

            ' read all CBID-data
            Dim lstCBIDData As List(Of IDataElement) = getCBIDData(oConnectedControlboxInfo, True, False, lstCBIDFilter)

            ' Newlines inside a value are replaced with tabs so that each element stays on one
            ' line. In hex mode spaces are also removed, so "01 02" followed by a newline and "03"
            ' becomes "0102", a tab and "03".
            Dim sb As New System.Text.StringBuilder
            For Each cbidData As IDataElement In lstCBIDData
                ' property "HexOutput" will be ignored by normal functions like getFormattedString()
                ' OPX upload info values will be shown in hex-format, all other infos will be converted to readable string as before
                If bCBIDRawHexOutput Then
                    ' The flags are set on the element objects returned by getCBIDData, so they
                    ' change how FormattedValue renders those objects.
                    cbidData.HexOutput = True
                    cbidData.PrintRawData = True
                    sb.AppendLine(cbidData.Name & "," & cbidData.FormattedValue.Replace(" ", "").Replace(ControlChars.NewLine, ControlChars.Tab))
                Else
                    sb.AppendLine(cbidData.Name & "," & cbidData.FormattedValue.Replace(ControlChars.NewLine, ControlChars.Tab))
                End If
            Next cbidData
            ' An empty element list yields "".
            sControlboxInfo = sb.ToString()
        End If

        ' The result reflects only the connect step; formatting the data does not change it.
        Return nResult
    End Function
#End Region ' Diagnosis

#Region "DriveTest"
    ' Load a *.ldt for DriveTestTestSequence
    Public Function loadLDTDriveTestTestSequenceFile(ByVal strPath As String, ByRef oDriveTestTestSequence As clsDriveTestTestSequence) As enCommunicationErrors
        ' A new sequence object replaces the caller's, and DoEvents lets pending UI messages run
        ' before the load.
        oDriveTestTestSequence = New clsDriveTestTestSequence
        Windows.Forms.Application.DoEvents()
        ' The argument order differs from the save call: the object comes first and the path
        ' second.
        Return XmlZipFileHandler.loadLDTDriveTestTestSequenceFile(oDriveTestTestSequence, strPath)
    End Function

    ' Save a *.ldt for DriveTestTestSequence
    Public Function saveLDTDriveTestTestSequenceFile(ByVal strPath As String, ByVal oDriveTestTestSequence As clsDriveTestTestSequence) As enCommunicationErrors
        ' The save is passed straight on to XmlZipFileHandler, and its result code is returned.
        Return XmlZipFileHandler.saveLDTDriveTestTestSequenceFile(strPath, oDriveTestTestSequence)
    End Function

#End Region

#Region "Parameterization user/date/time"

    ''' <summary>
    ''' Same batch pattern as the name reader. Both outputs are replaced, and the result is True
    ''' only if every device's info is read.
    ''' </summary>
    Protected Function readParametrizationInfosAllConnectedControlboxList(ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String),
                                       Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing,
                                       Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        readParametrizationInfosAllConnectedControlboxList = True
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        dictParametrizationUserDateTimeInfo = New Dictionary(Of clsConnectedControlboxInfo, String)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim strParametrizationUserDateTimeInfo As String = ""

            If readParametrizationInfos(oConnectedControlboxInfo, strParametrizationUserDateTimeInfo) Then
                ' A duplicated entry in the list makes this Add throw on its second success.
                dictParametrizationUserDateTimeInfo.Add(oConnectedControlboxInfo, strParametrizationUserDateTimeInfo)
            Else
                ' error
                readParametrizationInfosAllConnectedControlboxList = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next oConnectedControlboxInfo
    End Function

    ''' <summary>
    ''' Combines the user and date/time as "user (time)". For example, user U and time T give "U
    ''' (T)", and an empty time gives just "U".
    ''' </summary>
    Protected Function readParametrizationInfos(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationUserDateTimeInfo As String) As Boolean
        Dim bSuccess As Boolean = True
        Dim nResource As Integer = 0
        Dim strParUserInfo As String = ""
        Dim strParDateTimeInfo As String = ""

        nResource = readParametrizationUserInfo(oConnectedControlboxInfo, strParUserInfo)

        ' When the user read succeeds (zero counts here), the date/time result decides the
        ' outcome. When it fails, the date/time is still read for the text, but nResource stays
        ' negative.
        If nResource >= 0 Then

            nResource = readParametrizationDateTimeInfo(oConnectedControlboxInfo, strParDateTimeInfo)

        Else

            readParametrizationDateTimeInfo(oConnectedControlboxInfo, strParDateTimeInfo)

        End If

        ' The combined text is built even on failure, so the caller gets whatever parts could be
        ' read.
        strParametrizationUserDateTimeInfo = strParUserInfo
        If strParDateTimeInfo <> "" Then
            strParametrizationUserDateTimeInfo &= " (" & strParDateTimeInfo & ")"
        End If

        ' Only a negative code counts as failure; zero and positive codes succeed.
        If nResource < 0 Then
            bSuccess = False
        End If

        Return bSuccess
    End Function

#End Region ' Parameterization user/date/time

#End Region ' Methods

End Class

End Namespace
