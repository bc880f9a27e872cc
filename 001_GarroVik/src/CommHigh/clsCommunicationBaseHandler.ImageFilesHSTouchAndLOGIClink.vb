Option Strict On
Option Explicit On
Imports GarroVik.SQLDBXMLStore.clsXmlZipFileHandler
Imports GarroVik.Communication
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities.clsConvert
Imports GarroVik.Communication.UART.Ixdalin

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler
    Implements IDisposable

#Region "Communication Basic Application Handling"

    ''' <summary>
    ''' will call communication read action for controlbox version information and format the result to a human readable format
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">connected controlbox information which will be exported to a string</param>
    ''' <param name="strConfigVersion">will contain machine readable config version of instrument (only LOGIC)</param>
    ''' <remarks>protected function to avoid sharing</remarks>
    Protected Function readAndGetConnectedControlboxVersionInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strConfigVersion As String = "") As String

        Dim strControlboxInfoShort As String = ""
        Dim iVersionInfoLoopCounter As Integer = 0

        ' Name and branding are read into the same info object that the returned text is built
        ' from, and this happens before the version check.
        readAndSetDisplayedControlboxNameToConnectedCBInfo(oConnectedControlboxInfo)
        readAndSetBranding(oConnectedControlboxInfo)

        ' At most two refresh attempts are made. The loop ends as soon as the short info string is
        ' non-blank and holds no '?'. If both attempts leave it incomplete, the text is still
        ' returned and no error is signalled.
        For iVersionInfoLoopCounter = 0 To 1
            strControlboxInfoShort = oConnectedControlboxInfo.CBShortInfoDisplayString
            ' A '?' anywhere in the short string counts as incomplete version data, the same as a
            ' blank string. Trim is called on the value directly, so a Nothing string throws
            ' before the '?' test.
            If (strControlboxInfoShort.Trim = "" Or strControlboxInfoShort.Contains("?")) Then
                updateGetVersionInfo(oConnectedControlboxInfo)
            Else
                Exit For
            End If
        Next

        ' strConfigVersion is passed through ByRef, so the caller receives whatever this call
        ' writes to it.
        Return oConnectedControlboxInfo.getConnectedControlboxVersionInfo(strConfigVersion, False)

    End Function


#End Region

#Region "File Handling"

    ''' <summary>
    ''' read binary file with all parameter in a specific instrument firmware revision
    ''' </summary>
    ''' <param name="strPath">full path to image file</param>
    ''' <remarks>funtionality only implemented for LOGIC devices</remarks>
    Protected Function readBinaryFactoryImage(ByVal strPath As String) As enCommunicationErrors
        ' This buffer starts empty, and FactoryImage is only replaced on NO_ERROR. A failed read
        ' keeps the previous factory image.
        Dim btarFactoryImage() As Byte = {}

        ' Assigning to the function name sets the return value. The same code is tested below and
        ' returned unchanged.
        readBinaryFactoryImage = readBinaryImage(strPath, btarFactoryImage)
        If (readBinaryFactoryImage = enCommunicationErrors.OK) Then
            FactoryImage = btarFactoryImage
        End If

    End Function

    ''' <summary>
    ''' save binary image for all paramters of one firmware revision
    ''' </summary>
    ''' <param name="strPath">full path to save image file</param>
    ''' <remarks>funtionality only implemented for LOGIC devices</remarks>
    Protected Function saveBinaryFactoryImage(ByVal strPath As String) As enCommunicationErrors
        Dim etmpError As enCommunicationErrors

        ' Any failure from the save helper maps to ERR_FILE_SAVE, and no other code is returned.
        If clsFileTypes.saveBinaryToHDD(strPath, FactoryImage, True) = False Then
            etmpError = enCommunicationErrors.ERR_FILE_SAVE
        Else
            etmpError = enCommunicationErrors.OK
        End If

        Return etmpError

    End Function
    ''' <summary>
    ''' read binary file with all parameter for a controlbox
    ''' </summary>
    ''' <param name="strPath">full path to binary image file</param>
    Protected Function readBinaryImage(ByVal strPath As String) As enCommunicationErrors
        ' EpromImage is replaced only after a successful read. On failure it keeps its previous
        ' content.
        Dim btarEpromImage() As Byte = {}

        If clsFileTypes.readBinaryFromHDD(strPath, btarEpromImage) = True Then
            EpromImage = btarEpromImage
        Else
            Return enCommunicationErrors.ERR_FILE_LOAD
        End If

        Return enCommunicationErrors.OK

    End Function

    ''' <summary>
    ''' read binary file with all parameter for a controlbox
    ''' </summary>
    ''' <param name="btImage">reference where image content should be saved</param>
    ''' <param name="strPath">full path to binary image file</param>
    ''' <remarks>with standalone byte-array for image</remarks>
    Public Function readBinaryImage(ByVal strPath As String, ByRef btImage() As Byte) As enCommunicationErrors
        Dim btarEpromImage() As Byte = {}

        ' On failure btImage is left as the caller passed it.
        If clsFileTypes.readBinaryFromHDD(strPath, btarEpromImage) = True Then
            btImage = btarEpromImage
        Else
            Return enCommunicationErrors.ERR_FILE_LOAD
        End If

        Return enCommunicationErrors.OK

    End Function

    ''' <summary>
    ''' save binary file with all parameter of a controlbox
    ''' </summary>
    ''' <param name="strPath">full path to save image file</param>
    Protected Function saveBinaryImage(ByVal strPath As String) As enCommunicationErrors

        ' This overload saves whatever EpromImage holds at this moment.
        If clsFileTypes.saveBinaryToHDD(strPath, EpromImage, True) = False Then
            Return enCommunicationErrors.ERR_FILE_SAVE
        End If

        Return enCommunicationErrors.OK

    End Function

    ''' <summary>
    ''' save binary file with all parameter of a controlbox
    ''' </summary>
    ''' <param name="btImage">with standalone byte-array for image</param>
    ''' <param name="strPath">full path to save image file</param>
    Public Function saveBinaryImage(ByVal strPath As String, ByVal btImage() As Byte) As enCommunicationErrors

        If clsFileTypes.saveBinaryToHDD(strPath, btImage, True) = False Then
            Return enCommunicationErrors.ERR_FILE_SAVE
        End If

        Return enCommunicationErrors.OK

    End Function

    ''' <summary>
    ''' build and save whole controlbox eprom image for a controlbox
    ''' </summary>
    ''' <param name="strPath">full path to save image file</param>
    ''' <param name="oController">controlbox to be read</param>
    ''' <param name="oFirmwarePlatform">stores the version and dll information</param>
    Protected Function buildBinaryImageAndSave(ByVal strPath As String, ByVal oController As IPSCreator, ByVal oFirmwarePlatform As EFirmwareFamily, ByVal oFirmware As clsFirmware) As enCommunicationErrors

        Dim eTmpError As enCommunicationErrors = enCommunicationErrors.OK

        ' A build error returns before saving, so no file is written for a failed build.
        eTmpError = buildImage(oController, oFirmwarePlatform, oFirmware)

        If eTmpError <> enCommunicationErrors.OK Then Return eTmpError

        ' The one-argument overload saves EpromImage, not a standalone array.
        eTmpError = saveBinaryImage(strPath)

        Return eTmpError

    End Function

    ''' <summary>
    ''' read information from LPF file but do NOT match the branding of the file with the connected controlbox
    ''' </summary>
    ''' <param name="strPath">full path to LPF file</param>
    ''' <param name="dictPSCMetadata">containing the PSC metadata of the LPF file</param>
    ''' <remarks>will read the metadata dictionary from LPF file</remarks>
    Public Function readImageFilePSCMetadata(ByVal strPath As String, ByRef dictPSCMetadata As Dictionary(Of GarroVik.ObjectData.enMetadataType, String)) As enCommunicationErrors
        ' No branding comparison is made here; only the metadata comes back through
        ' dictPSCMetadata.
        Return XmlZipFileHandler.getPSCMetadataFromLPFFile(strPath, dictPSCMetadata)
    End Function

    ''' <summary>
    ''' read information from LPF file but also do NOT check the branding
    ''' </summary>
    ''' <param name="strPath">full path to LPF file</param>
    ''' <param name="oParameterStructureType">contains the parameter structure type analog or digital if file is screening parameter file</param>
    ''' <param name="intControlboxID">contains the controlbox teypid</param>
    ''' <param name="strFWRevisionOfFile">contains the firmware revision of the lpf file</param>
    ''' <returns>error if file cannot be loaded</returns>
    ''' <remarks>will read the two metadata value from a LPF file</remarks>
    Public Function readImageFileInfos(ByVal strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef intControlboxID As Int32, ByRef strFWRevisionOfFile As String) As enCommunicationErrors
        ' A constant device type is passed, so no device type read from the file reaches the
        ' caller. The firmware ID slot gets -1.
        Return XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, EDevice.LOGIC_A, strFWRevisionOfFile, intControlboxID, -1)
    End Function

    ''' <summary>
    ''' read information from LPF file but also do NOT check the branding
    ''' </summary>
    ''' <param name="strPath">full path to LPF file</param>
    ''' <param name="oParameterStructureType">contains the parameter structure type analog or digital if file is screening parameter file</param>
    ''' <param name="intControlboxID">contains the controlbox teypid</param>
    ''' <param name="intFWID">contains the firmware revision of the lpf file</param>
    ''' <returns>error if file cannot be loaded</returns>
    ''' <remarks>will read the two metadata value from a LPF file</remarks>
    Public Function readImageFileInfos(ByVal strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef intControlboxID As Int32, ByRef intFWID As Int32) As enCommunicationErrors
        ' The revision string slot gets an empty literal, so only the numeric controlbox and
        ' firmware IDs come back.
        Return XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, EDevice.LOGIC_A, "", intControlboxID, intFWID)
    End Function

    ''' <summary>
    ''' read information from LPF file but also do NOT check the branding
    ''' </summary>
    ''' <param name="strPath">full path to LPF file</param>
    ''' <param name="oParameterStructureType">contains the parameter structure type analog or digital if file is screening parameter file</param>
    ''' <param name="oCBTypeOfFile">contains the controlbox type of the lpf file</param>
    ''' <param name="strFWRevisionOfFile">contains the firmware revision of the lpf file</param>
    ''' <returns>error if file cannot be loaded</returns>
    ''' <remarks>will read the two metadata value from a LPF file</remarks>
    Public Function readImageFileInfos(ByVal strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef oCBTypeOfFile As EDevice, ByRef strFWRevisionOfFile As String) As enCommunicationErrors
        ' Both numeric ID slots get -1 literals, so only the structure type, device type and
        ' revision string come back.
        Return XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, oCBTypeOfFile, strFWRevisionOfFile, -1, -1)
    End Function

    Public Function readImageFileInfos(ByVal strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef oCBTypeOfFile As EDevice, ByRef strFWRevisionOfFile As String, ByRef intControlboxID As Int32, ByRef intFWID As Int32) As enCommunicationErrors
        ' This overload passes every output through to the caller.
        Return XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, oCBTypeOfFile, strFWRevisionOfFile, intControlboxID, intFWID)
    End Function

    ''' <summary>
    ''' load the whole EEPROM image from a LPF file
    ''' </summary>
    ''' <param name="strPath">full path to load image file</param>
    ''' <remarks>keep controlbox content</remarks>
    Public Function loadEEPROMImageLPFFile(ByVal strPath As String) As enCommunicationErrors
        ' Both checks are off here. The file's branding and device type are not compared with the
        ' connected controlbox.
        Return loadEEPROMImageLPFFile(strPath, False, False)
    End Function

    ''' <summary>
    ''' load the whole EEPROM image from a LPF file
    ''' </summary>
    ''' <param name="strPath">full path to load image file</param>
    ''' <param name="bCheckBranding">matching branding of file and controlbox</param>
    ''' <param name="bCheckDeviceType">check if file device type matches controlbox type</param>
    ''' <remarks>keep controlbox content</remarks>
    Public Function loadEEPROMImageLPFFile(ByVal strPath As String, ByVal bCheckBranding As Boolean, ByVal bCheckDeviceType As Boolean) As enCommunicationErrors
        Dim btarEEPROMImage() As Byte = {}
        Dim etmpError As enCommunicationErrors

        etmpError = XmlZipFileHandler.loadEEPROMImageLPFFile(strPath, bCheckBranding, bCheckDeviceType, btarEEPROMImage)

        ' EpromImage is replaced only on NO_ERROR. A file rejected by the branding or device type
        ' check leaves the current image in place.
        If etmpError = enCommunicationErrors.OK Then
            Me.EpromImage = btarEEPROMImage
        End If

        Return etmpError

    End Function

    ''' <summary>
    ''' load the whole EEPROM image from a LFP file
    ''' </summary>
    ''' <param name="strPath">full path to load image file</param>
    ''' <returns>error if file cannot be loaded</returns>
    Public Function loadEEPROMImageLFPFile(ByVal strPath As String) As enCommunicationErrors

        Dim btarEEPROMImage() As Byte = {}
        Dim etmpError As enCommunicationErrors

        etmpError = loadEEPROMImageLFPFile(strPath, btarEEPROMImage)

        ' The result goes to FactoryImage, not EpromImage. It is only replaced on NO_ERROR, so a
        ' failed load keeps the previous factory image.
        If etmpError = enCommunicationErrors.OK Then FactoryImage = btarEEPROMImage

        Return etmpError

    End Function

    ''' <summary>
    ''' load the whole EEPROM image from a LFP file
    ''' </summary>
    ''' <param name="strPath">full path to load image file</param>
    ''' <param name="btarFactoryImage">byte array containing factory default</param>
    ''' <returns>error if file cannot be loaded</returns>
    Public Function loadEEPROMImageLFPFile(ByVal strPath As String, ByRef btarFactoryImage() As Byte) As enCommunicationErrors
        Return XmlZipFileHandler.loadEEPROMFactoryImageLFPFile(strPath, btarFactoryImage)
    End Function
    ''' <summary>
    ''' load the whole EEPROM image from a LPF file
    ''' </summary>
    ''' <param name="strPath">full path to load image file</param>
    Public Function loadLPFImageFile(ByVal strPath As String, ByVal oFileCheck As enFileCheck, ByVal bCheckBranding As Boolean, ByVal bCheckDeviceType As Boolean) As enCommunicationErrors
        Dim btarEEPROMImage() As Byte = {}
        Dim etmpError As enCommunicationErrors

        ' This is the same as loadEEPROMImageLPFFile, with an explicit file-check mode handed to
        ' the file handler.
        etmpError = XmlZipFileHandler.loadEEPROMImageLPFFile(strPath, oFileCheck, bCheckBranding, bCheckDeviceType, btarEEPROMImage)

        If etmpError = enCommunicationErrors.OK Then
            Me.EpromImage = btarEEPROMImage
        End If

        Return etmpError

    End Function

    ''' <summary>
    ''' load all parameter from LPT file
    ''' </summary>
    ''' <param name="strPath">full path to load parameter file</param>
    ''' <param name="oTouchParameter">TouchParameter-structure filled with the file content</param>
    ''' <returns>error if file cannot be loaded</returns>
    Public Function loadLPTParameterFile(ByVal strPath As String, ByRef oTouchParameter As STouchParameter) As enCommunicationErrors
        ' The structure is reset before the load, so the caller gets an empty structure even when
        ' the file cannot be read.
        oTouchParameter = New STouchParameter(True)

        'important, without application would hang (Problem: loadLPFParameterFile
        System.Windows.Forms.Application.DoEvents()

        ' DoEvents on the line above pumps pending window messages before the blocking file load.
        ' Other UI event handlers can run re-entrantly at that point, so state they touch may
        ' change before the load starts.
        Return XmlZipFileHandler.loadLPTParameterFile(strPath, oTouchParameter)

    End Function

    ''' <summary>
    ''' save all parameter to LPT file
    ''' </summary>
    ''' <param name="strFilename">full path to save parameter file</param>
    Public Function saveLPTParameterFile(ByVal strFilename As String, ByVal oTouchParameter As STouchParameter) As enCommunicationErrors
        Return XmlZipFileHandler.saveLPTParameterFile(strFilename, oTouchParameter)
    End Function

#End Region

#Region "Communication Touch Parameter"
    ''' <summary>
    ''' loop for all connecteted controlbox and try to read all parameter
    ''' </summary>
    ''' <param name="dictHSTouchParameter">read touch parameter of each controlbox</param>
    ''' <returns>last communication error</returns>
    Protected Function uploadHSTouchParameterAllConnectedControlboxList(ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, STouchParameter), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        ' When no list is given, every controlbox in ConnectedControlboxInfoList is processed. The
        ' same rule applies to the other list loops below.
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        Dim lastError As enCommunicationErrors = enCommunicationErrors.OK
        ' Both output dictionaries are always created new. Any dictionary the caller passed in is
        ' replaced, not extended, even when the list is empty.
        dictHSTouchParameter = New Dictionary(Of clsConnectedControlboxInfo, STouchParameter)
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        ' An empty list returns NO_ERROR with empty dictionaries. A failing controlbox does not
        ' stop the loop, so the remaining ones are still read.
        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim tmpHSTouchParameter As New STouchParameter(True)
            Dim lasttmpError As enCommunicationErrors

            lasttmpError = uploadHSTouchParameter(oConnectedControlboxInfo, tmpHSTouchParameter)

            ' Every controlbox gets an entry, even on failure, where it holds the empty default
            ' structure. Add throws if the same info object appears twice in the list.
            dictHSTouchParameter.Add(oConnectedControlboxInfo, tmpHSTouchParameter)

            If lasttmpError <> enCommunicationErrors.OK Then
                ' Only the code of the last failing controlbox is returned. The code for each
                ' failing box is kept in the error dictionary.
                lastError = lasttmpError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lasttmpError)
            End If
        Next

        Return lastError

    End Function

    ''' <summary>
    ''' read all parameter from controlbox
    ''' </summary>
    ''' <param name="oTouchParameter">TouchParameter-structure filled with the read parameter</param>
    ''' <returns>communication error</returns>
    Protected Function uploadHSTouchParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oTouchParameter As STouchParameter) As enCommunicationErrors

        Dim eComError As enCommunicationErrors = enCommunicationErrors.OK
        Dim oSCommunicationError = New SCommunicationError(ECommunicationError.NO_ERROR)
        ' Any device type other than the three named below keeps these defaults. It is then read
        ' as 256 bytes in the HS family.
        Dim iReadLength As Int32 = 256
        Dim eDeviceFamily As EnDeviceFamily = EnDeviceFamily.TOUCH
        Dim strCommParameter As String = ""
        Dim strVersion As String = ""

        oTouchParameter = New STouchParameter(True)

        If oConnectedControlboxInfo?.Controlbox.DeviceType = EDevice.HSTOUCH Then
            eDeviceFamily = EnDeviceFamily.TOUCH
            iReadLength = 256
        ElseIf oConnectedControlboxInfo?.Controlbox.DeviceType = EDevice.HSTOUCH_UI OrElse oConnectedControlboxInfo?.Controlbox.DeviceType = EDevice.IXDALIN_HS_B02 Then
            eDeviceFamily = EnDeviceFamily.TOUCH_UI
            ' B01 and B02 share the HSB0 family and need a 512-byte read buffer.
            iReadLength = 512
        End If

        If iReadLength > 0 Then
            ' VB array bounds are inclusive, so (iReadLength - 1) gives exactly iReadLength bytes,
            ' for example indices 0 to 255 for 256.
            Dim btarReadBuffer(iReadLength - 1) As Byte
            oSCommunicationError = oConnectedControlboxInfo.Controlbox.Read(btarReadBuffer, 0, btarReadBuffer.Length)
            If oSCommunicationError.IsError Then
                strCommParameter = ""
                eComError = enCommunicationErrors.ERR_READ_PARAMETER_IO
            Else
                ' get parameter lengt to store in file
                Dim iparameterLenght = 0
                ' For HS Touch only the used part of the 256-byte read is kept, and its size is
                ' taken from the buffer content. The used size must not exceed the buffer length,
                ' or the copy below fails.
                If oConnectedControlboxInfo?.Controlbox.DeviceType = EDevice.HSTOUCH Then
                    ' get HS Touch parameter lenght
                    iparameterLenght = Communication.UART.Accessory.HSTOUCH.GetParameterImageSizeUsed(btarReadBuffer)
                Else
                    ' get B01 and B02
                    If btarReadBuffer Is Nothing Then
                        iparameterLenght = 0
                    Else
                        ' For B01 and B02 the whole buffer is kept, so the stored image is always
                        ' 512 bytes.
                        iparameterLenght = btarReadBuffer.Length
                    End If
                End If

                ' A used size of 0 is treated as a read failure, and the caller gets the empty
                ' default structure with ERR_READ_PARAMETER_IO.
                If iparameterLenght > 0 Then
                    Dim btarReadBuffer2(iparameterLenght - 1) As Byte
                    Array.Copy(btarReadBuffer, btarReadBuffer2, iparameterLenght)
                    strCommParameter = convertBytesToHexString(btarReadBuffer2)
                    ' The structure version stored with the parameters is the controlbox config
                    ' version at the time of the read.
                    strVersion = oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.ConfigVersion.ToString
                    oTouchParameter = New STouchParameter(eDeviceFamily, strVersion, strCommParameter)
                Else
                    eComError = enCommunicationErrors.ERR_READ_PARAMETER_IO
                    oTouchParameter = New STouchParameter(True)
                End If
            End If
        Else
            eComError = enCommunicationErrors.ERR_READ_PARAMETER_IO
            oTouchParameter = New STouchParameter(True)
        End If

        Return eComError

    End Function

    ''' <summary>
    ''' loop for all connected controlboxes and check device with given touch parameter information
    ''' </summary>
    ''' <param name="oTouchParameter">touch parameter which should be verified</param>
    Protected Function verifyHSTouchParameterAllConnectedControlboxList(ByVal oTouchParameter As STouchParameter, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        Dim lastError As enCommunicationErrors = enCommunicationErrors.OK
        ' The error dictionary is always created new. Controlboxes that verify without error get
        ' no entry.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim lasttmpError As enCommunicationErrors

            lasttmpError = verifyHSTouchParameter(oConnectedControlboxInfo, oTouchParameter)

            If lasttmpError <> enCommunicationErrors.OK Then
                lastError = lasttmpError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lasttmpError)
            End If
        Next

        Return lastError

    End Function

    ''' <summary>
    ''' check the connected device with given touch parameter information
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">controlbox-info to check the device type which is connected</param>
    ''' <param name="deviceType">contains the device-type of the parameter which should be written</param>
    ''' <param name="structureVersion">version of the parameter verify to check</param>
    Private Function commTouchDeviceCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal deviceType As EnDeviceFamily, ByVal structureVersion As Version) As enCommunicationErrors
        Dim eComError As enCommunicationErrors = enCommunicationErrors.OK

        ' A missing Controlbox yields ERR_CONTROLBOX_NULL. oConnectedControlboxInfo itself must
        ' not be Nothing.
        If Not oConnectedControlboxInfo.Controlbox Is Nothing Then
            ' HSB0 parameters may only go to a B01 or B02 controlbox. Any other type is rejected
            ' before the revision check.
            If deviceType = EnDeviceFamily.TOUCH_UI Then
                ' check if device type is correct
                If (oConnectedControlboxInfo.Controlbox.DeviceType <> EDevice.HSTOUCH_UI AndAlso oConnectedControlboxInfo.Controlbox.DeviceType <> EDevice.IXDALIN_HS_B02) Then
                    eComError = enCommunicationErrors.ERR_INCOMPATIBLE_FILE_DEVICE
                    Return eComError
                End If


            End If

            If deviceType = EnDeviceFamily.TOUCH_UI AndAlso (oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.HSTOUCH_UI OrElse oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.IXDALIN_HS_B02) Then
                ' check if structure version is correct for B0
                If (oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.ConfigVersion.CompareTo(structureVersion) <> 0) Then
                    eComError = enCommunicationErrors.ERR_DIFFERENT_REVISION
                    Return eComError
                End If
            End If

            ' For the HS family only the device type is checked; no version comparison is made.
            If deviceType = EnDeviceFamily.TOUCH AndAlso oConnectedControlboxInfo.Controlbox.DeviceType <> EDevice.HSTOUCH Then
                ' check if device type is correct
                eComError = enCommunicationErrors.ERR_INCOMPATIBLE_FILE_DEVICE
            End If
        Else
            eComError = enCommunicationErrors.ERR_CONTROLBOX_NULL
        End If

        Return eComError

    End Function

    ''' <summary>
    ''' loop for all connected controlboxes and try to write all touch given touch parameter information
    ''' </summary>
    ''' <param name="oTouchParameter">touch parameter which should be download in all connected devices</param>
    Protected Function downloadHSTouchParameterAllConnectedControlboxList(ByVal oTouchParameter As STouchParameter, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        Dim lastError As enCommunicationErrors = enCommunicationErrors.OK
        ' A failing controlbox does not stop the loop. Every box in the list gets a write attempt,
        ' and only the last failure's code is returned.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim lasttmpError As enCommunicationErrors

            lasttmpError = downloadHSTouchParameter(oConnectedControlboxInfo, oTouchParameter)

            If lasttmpError <> enCommunicationErrors.OK Then
                lastError = lasttmpError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lasttmpError)
            End If
        Next

        Return lastError

    End Function

    ''' <summary>
    ''' try to write all touch given touch parameter information to a controlbox
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">controlbox-info of controlbox to write</param>
    ''' <param name="oTouchParameter">touch parameter which should be download in all connected devices</param>
    Protected Function downloadHSTouchParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oTouchParameter As STouchParameter) As enCommunicationErrors
        Dim eComError As enCommunicationErrors = enCommunicationErrors.OK
        Dim oSCommunicationError = New SCommunicationError(ECommunicationError.NO_ERROR)

        ' The device family and structure version must fit the connected controlbox before
        ' anything is written. On a mismatch nothing is sent to the device.
        eComError = commTouchDeviceCheck(oConnectedControlboxInfo, oTouchParameter.DeviceFamily, oTouchParameter.ParameterStructureVersionAsVersion)
        If eComError <> enCommunicationErrors.OK Then
            Return eComError
        End If

        ' write binary data
        Dim btarParameter() As Byte = convertHexStringToBytes(oTouchParameter.Parameter)
        ' The whole stored parameter string is converted and written from offset 0 in one call.
        ' For images read by uploadHSTouchParameter that is at most 256 bytes for HS Touch and 512
        ' for B01/B02.
        oSCommunicationError = oConnectedControlboxInfo.Controlbox.Write(btarParameter, 0, btarParameter.Length)
        If oSCommunicationError.IsError Then
            ' Any write failure maps to ERR_WRITE_PARAMETER_IO, and the detail in
            ' SCommunicationError is not passed on.
            eComError = enCommunicationErrors.ERR_WRITE_PARAMETER_IO
        End If

        Return eComError

    End Function

    ''' <summary>
    ''' loop for all connected controlboxes and download and verify given touch parameter
    ''' </summary>
    ''' <param name="oTouchParameter">touch parameter which should be download in all connected devices</param>
    ''' <remarks>give return value NO_ERROR if no problem occurs</remarks>
    Protected Function downloadAndVerifyHSTouchParameterAllConnectedControlboxList(ByVal oTouchParameter As STouchParameter, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        Dim lastError As enCommunicationErrors = enCommunicationErrors.OK
        ' Download and verify run per controlbox, so a box that fails does not keep the next one
        ' from being written.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim lasttmpError As enCommunicationErrors

            lasttmpError = downloadAndVerifyHSTouchParameter(oConnectedControlboxInfo, oTouchParameter)

            If lasttmpError <> enCommunicationErrors.OK Then
                lastError = lasttmpError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lasttmpError)
            End If
        Next

        Return lastError

    End Function

    ''' <summary>
    ''' download and verify data with controlbox
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">controlbox-info of controlbox to write</param>
    ''' <param name="oTouchParameter">touch parameter which should be download in all connected devices</param>
    Protected Function downloadAndVerifyHSTouchParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oTouchParameter As STouchParameter) As enCommunicationErrors
        Dim eComError As enCommunicationErrors

        ' Verification runs only after a successful write. A failed write is returned as is,
        ' without reading anything back.
        eComError = downloadHSTouchParameter(oConnectedControlboxInfo, oTouchParameter)
        If eComError <> enCommunicationErrors.OK Then
            Return eComError

        End If

        eComError = verifyHSTouchParameter(oConnectedControlboxInfo, oTouchParameter)
        Return eComError

    End Function

    ''' <summary>
    ''' read device parameter and compare with given compare information
    ''' </summary>
    ''' <param name="oTouchParameter">touch parameter which should be verified</param>
    Protected Function verifyHSTouchParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oTouchParameter As STouchParameter) As enCommunicationErrors

        Dim eComError As enCommunicationErrors = enCommunicationErrors.OK
        Dim btarParameter As String = ""
        ' set default return value

        ' read and check parameter data with adapter
        eComError = commTouchDeviceCheck(oConnectedControlboxInfo, oTouchParameter.DeviceFamily, oTouchParameter.ParameterStructureVersionAsVersion)
        ' The device check runs before any read, so an incompatible controlbox is reported as such
        ' rather than as a read error.
        If eComError <> enCommunicationErrors.OK Then Return eComError

        Dim oDeviceParameter As STouchParameter = Nothing
        eComError = uploadHSTouchParameter(oConnectedControlboxInfo, oDeviceParameter)
        If eComError <> enCommunicationErrors.OK Then Return eComError
        btarParameter = oDeviceParameter.Parameter

        If btarParameter.Length > 0 Then

            Dim min = Math.Min(oTouchParameter.Parameter.Length, btarParameter.Length)
            btarParameter = btarParameter.Substring(0, min)

            If String.Compare(oTouchParameter.Parameter, btarParameter) = 0 Then
                eComError = enCommunicationErrors.OK
            Else
                eComError = enCommunicationErrors.ERR_FILE_INCONSISTENCY
            End If

        End If

        Return eComError
    End Function

#End Region

#Region "Communication LOGIClink Application Parameter"

    ''' <summary>
    ''' clear none or all layers depending on EParameterLayers oParameterType and Boolean bAllLayerAbove
    ''' </summary>
    ''' <param name="oParameterType">parameter layer code defines the source layer which should be cleared</param>
    ''' <param name="bAllLayerAbove">should all layer above get cleared</param>
    ''' <param name="bClearActiveLayer">should active layer also be cleared</param>
    ''' <remarks>if clear is successful then also the shadow (above) react correctly</remarks>
    Protected Function clearLayers(ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, ByVal bAllLayerAbove As Boolean, ByVal bClearActiveLayer As Boolean) As enCommunicationErrors
        Dim eComError As enCommunicationErrors = enCommunicationErrors.OK

        ' Only the first connected controlbox is used. If it is not a LOGIClink,
        ' ERR_INCOMPATIBLE_FILE_DEVICE is returned and nothing is sent.
        If Me.FirstConnectedControlboxInfo.Controlbox.DeviceType = EDevice.LOGICLINK Then
            Dim oLOGIClink As GarroVik.Communication.Accessory.LOGIClink = DirectCast(Me.FirstConnectedControlboxInfo.Controlbox, GarroVik.Communication.Accessory.LOGIClink)
            ' Any error reported by ClearLayers maps to ERR_CLEAR_LAYERS.
            If oLOGIClink.ClearLayers(oParameterType, bAllLayerAbove, bClearActiveLayer).IsError Then
                eComError = enCommunicationErrors.ERR_CLEAR_LAYERS
            End If
        Else
            eComError = enCommunicationErrors.ERR_INCOMPATIBLE_FILE_DEVICE
        End If

        Return eComError
    End Function

    ''' <summary>
    ''' load and parse the controlbox version information of the LLP file
    ''' </summary>
    ''' <param name="strPath">full path parameter file</param>
    ''' <param name="oLOGIClinkDefinition">LOGIClink-file-definition information</param>
    ''' <param name="lstLOGIClinkParameter">all LLP file data</param>
    Public Function loadAndParseLLPLOGIClinkProductionParameterFile(ByVal strPath As String, ByRef oLOGIClinkDefinition As GarroVik.ObjectData.LOGIClinkLLParameterDefinition, ByRef lstLOGIClinkParameter As List(Of GarroVik.ObjectData.LogicLinkProductionParameter)) As enCommunicationErrors
        Return XmlZipFileHandler.loadLLPLOGIClinkProductionParameter(strPath, oLOGIClinkDefinition, lstLOGIClinkParameter)
    End Function

    ''' <summary>
    ''' load and parse the controlbox version information of the LLP file
    ''' </summary>
    ''' <param name="strPath">full path to LLP parameter file</param>
    ''' <param name="oLOGIClinkParameter">LOGIClink structure to fill with content of file</param>
    ''' <returns>parse or check error of controlbox version information of the LLP file</returns>
    Public Function loadAndParseLLPLOGIClinkParameterFile(ByVal strPath As String, ByRef oLOGIClinkParameter As GarroVik.ObjectData.LOGIClinkLLParameterDefinition) As enCommunicationErrors
        Return XmlZipFileHandler.loadLLPLOGIClinkParameterFile(strPath, oLOGIClinkParameter)
    End Function

    ''' <summary>
    ''' save LLP parameter content to a file
    ''' </summary>
    ''' <param name="strPath">full path of the LLP output file</param>
    ''' <param name="oLogicLinkParameter">logiclink parameter structure which should be set to the file</param>
    Public Function saveLLPLOGIClinkParameterFile(ByVal strPath As String, ByVal oLogicLinkParameter As GarroVik.ObjectData.LOGIClinkLLParameterDefinition) As enCommunicationErrors
        Return XmlZipFileHandler.saveLLPLOGIClinkParameterFile(strPath, oLogicLinkParameter)
    End Function

    ''' <summary>
    ''' check if the LogicLink parameter image variant and the revison match the connected controlbox
    ''' </summary>
    ''' <param name="oLOGIClinkLLParameterDefinition">logiclink parameter definition which should be checked with the connected controlbox-version</param>
    ''' <remarks>will always check with the first connected controlbox</remarks>
    Protected Function checkLOGIClinkImageVersion(ByVal oLOGIClinkLLParameterDefinition As GarroVik.ObjectData.LOGIClinkLLParameterDefinition) As enCommunicationErrors

        Dim enCom As enCommunicationErrors = enCommunicationErrors.OK
        ' The check is always made against the first connected controlbox, even when several are
        ' connected.
        Dim oConnectedControlboxInfo As clsConnectedControlboxInfo = Me.FirstConnectedControlboxInfo

        ' A missing definition is rejected before any access to the controlbox.
        If oLOGIClinkLLParameterDefinition Is Nothing Then
            Return enCommunicationErrors.ERR_NO_PARAMETER_IMAGE
        Else
            ' check device type
            Try
                ' The three checks below run in order, and each failing check overwrites enCom.
                ' The returned code is therefore the last check that failed, so a revision
                ' mismatch is reported even when the device type also differs. An exception inside
                ' a check counts as a failure of that check.
                If (oLOGIClinkLLParameterDefinition.DeviceTypeEn <> oConnectedControlboxInfo.Controlbox.DeviceType) Then
                    enCom = enCommunicationErrors.ERR_INCOMPATIBLE_FILE_DEVICE
                End If
            Catch ex As Exception
                enCom = enCommunicationErrors.ERR_INCOMPATIBLE_FILE_DEVICE
            End Try

            ' check internal product variant inside device type (CENTER-DIN, MOBIL-DIN)
            Try
                ' A product variant mismatch within the same device type is reported with the same
                ' code as a device type mismatch.
                If (oLOGIClinkLLParameterDefinition.InternalProductVariant <> oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.ProductVariant) Then
                    enCom = enCommunicationErrors.ERR_INCOMPATIBLE_FILE_DEVICE
                End If
            Catch ex As Exception
                enCom = enCommunicationErrors.ERR_INCOMPATIBLE_FILE_DEVICE
            End Try

            ' check revision
            Try
                ' The revision is compared as text, so the file definition and the controlbox must
                ' format it the same way. Two values that differ only in formatting count as
                ' ERR_DIFFERENT_REVISION.
                If Not String.Equals(oLOGIClinkLLParameterDefinition.Version.ToString(), oConnectedControlboxInfo.ComparableFormattedConfigRevision) Then
                    enCom = enCommunicationErrors.ERR_DIFFERENT_REVISION
                End If
            Catch ex As Exception
                ' An exception while reading either revision is reported as
                ' ERR_NO_PARAMETER_IMAGE, not as a revision mismatch.
                enCom = enCommunicationErrors.ERR_NO_PARAMETER_IMAGE
            End Try

            Return enCom
        End If

    End Function

    ''' <summary>
    ''' will read a single parameter from the device (against list of parameter)
    ''' </summary>
    ''' <param name="ErrorPacketInfo">information from communication error</param>
    ''' <param name="oConnectedControlboxInfo">contains the information of the connected ControlBox</param>
    ''' <param name="oParameterType">TSR or DSR parameter file</param>
    ''' <param name="lstParameterList">defines the parameter ID's of the LOGIClink parameter which should be read</param>
    ''' <param name="lstSingleParameterList">output with all read parameter and the ID and the byte-array</param>
    ''' <returns>if communication has error</returns>
    Protected Function uploadLOGIClinkParameter(ByRef ErrorPacketInfo As SPacketInfo, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, ByVal lstParameterList As List(Of Integer), ByRef lstSingleParameterList As List(Of KeyValuePair(Of Int32, Byte()))) As enCommunicationErrors
        Return uploadSingleParameter(ErrorPacketInfo, oConnectedControlboxInfo, lstParameterList, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes), lstSingleParameterList)
    End Function

    ''' <summary>
    ''' will read a single parameter from the device 
    ''' </summary>
    ''' <param name="ErrorPacketInfo">information from communication error</param>
    ''' <param name="oConnectedControlboxInfo">contains the information of the connected ControlBox</param>
    ''' <param name="oParameterType">TSR or DSR parameter file</param>
    ''' <param name="iParameterID">defines the parameter ID's or the LOGIClink parameter which should be read</param>
    ''' <param name="aSingleParameter">output with the read parameter and byte-array</param>
    ''' <param name="bFirstDeviceAccess">will activate/de-activate the device access</param>
    ''' <returns>if communication has error</returns>
    Protected Function uploadLOGIClinkParameter(ByRef ErrorPacketInfo As SPacketInfo, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, ByVal iParameterID As Integer, ByRef aSingleParameter() As Byte, ByVal bFirstDeviceAccess As Boolean) As enCommunicationErrors
        Return uploadSingleParameter(ErrorPacketInfo, oConnectedControlboxInfo, iParameterID, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes), aSingleParameter, bFirstDeviceAccess)
    End Function

    ''' <summary>
    ''' verify list of single LOGIClink parameter
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">contains the information of the connected ControlBox</param>
    ''' <param name="oParameterType">DSR or TSR layer</param>
    ''' <param name="lstSingleParameterList">list of parameter pair in a list, key ist parameter ID and value byte array of parameter</param>
    ''' <param name="bCommit">if changed parameter should be commited</param>
    ''' <param name="bFirstDeviceAccess">will activate/de-activate the device access</param>
    ''' <returns>if parameter verification is successful then show no error else give error</returns>
    Protected Function verifyLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, ByVal lstSingleParameterList As List(Of KeyValuePair(Of Int32, Byte())), Optional ByVal bCommit As Boolean = False, Optional ByVal bFirstDeviceAccess As Boolean = True) As enCommunicationErrors
        ' verifySingleParameter takes the layer as its last argument, so the arguments are
        ' reordered here.
        Return verifySingleParameter(oConnectedControlboxInfo, lstSingleParameterList, bCommit, bFirstDeviceAccess, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes))
    End Function

    ''' <summary>
    ''' download list of single LOGIClink parameter
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">contains the information of the connected ControlBox</param>
    ''' <param name="oParameterType">DSR or TSR layer</param>
    ''' <param name="lstSingleParameterParameterization">list of parameter pair in a list, key ist parameter ID and value byte array of parameter</param>
    ''' <param name="bCommit">if changed parameter should be commited</param>
    ''' <param name="bVerify">if changed parameter should be verified</param>
    ''' <returns>if parameter verification is successful then show no error else give error</returns>
    Protected Function downloadLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Int32, Byte())), ByVal bCommit As Boolean, ByVal bVerify As Boolean) As enCommunicationErrors
        ' downloadSingleParameter takes the list before the layer, unlike this wrapper's own
        ' order.
        Return downloadSingleParameter(oConnectedControlboxInfo, lstSingleParameterParameterization, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes), bCommit, bVerify)
    End Function

    ''' <summary>
    ''' download single LOGIClink parameter
    ''' </summary>
    ''' <param name="ErrorPacketInfo">information from communication error</param>
    ''' <param name="oConnectedControlboxInfo">contains the information of the connected ControlBox</param>
    ''' <param name="oParameterType">DSR or TSR layer</param>
    ''' <param name="kvpSingleParameter">parameter pair as keyvaluepair, key ist parameter ID and value byte array of parameter</param>
    ''' <param name="bCommit">if changed parameter should be commited</param>
    ''' <param name="bFirstAccess">if device access is the first of the device</param>
    ''' <returns>if parameter verification is successful then show no error else give error</returns>
    Protected Function downloadLOGIClinkParameter(ByRef ErrorPacketInfo As SPacketInfo, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, ByVal kvpSingleParameter As KeyValuePair(Of Int32, Byte()), ByVal bCommit As Boolean, ByVal bFirstAccess As Boolean) As enCommunicationErrors
        Return downloadSingleParameter(ErrorPacketInfo, oConnectedControlboxInfo, kvpSingleParameter, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes), bCommit, bFirstAccess)
    End Function

    ''' <summary>
    ''' commit changed LOGIClink parameter of the first connected controlbox
    ''' </summary>
    ''' <param name="oParameterType">DSR or TSR layer</param>
    Protected Function commitLOGIClinkParameter(ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers) As enCommunicationErrors
        ' The commit only goes to the first connected controlbox. Use the overload below for any
        ' other one.
        Return commitSingleParameter(Me.FirstConnectedControlboxInfo, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes))
    End Function

    ''' <summary>
    ''' commit changed LOGIClink parameter
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">contains the information of the connected ControlBox</param>
    ''' <param name="oParameterType">DSR or TSR layer</param>
    Protected Function commitLOGIClinkParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As GarroVik.Communication.Accessory.LOGIClink.EParameterLayers) As enCommunicationErrors
        Return commitSingleParameter(oConnectedControlboxInfo, CType(oParameterType, Communication.Base.CB.DataTypes.EParameterTypes))
    End Function

    ''' <summary>
    ''' load the LOGIClink production parameter from a LLP file
    ''' </summary>
    ''' <param name="strPath">full path to load parameter file</param>
    ''' <returns>error if file cannot be loaded</returns>
    Public Function loadLLPImageFile(ByVal strPath As String, ByVal oFileCheck As enFileCheck, ByVal bCheckBranding As Boolean, ByVal bCheckDeviceType As Boolean) As enCommunicationErrors
        ' Fresh objects are passed in, so LL_ProductionList and LL_SelectedLayer are only replaced
        ' on NO_ERROR. A failed load keeps the earlier values.
        Dim oLOGIClinkDefinition As New GarroVik.ObjectData.LOGIClinkLLParameterDefinition()
        Dim lstProductionParameter As New List(Of GarroVik.ObjectData.LogicLinkProductionParameter)
        Dim etmpError As enCommunicationErrors

        etmpError = XmlZipFileHandler.loadLLPLOGIClinkProductionParameter(strPath, oLOGIClinkDefinition, lstProductionParameter)

        If etmpError = enCommunicationErrors.OK Then
            ' Both properties are set together, so the list and the selected layer always come
            ' from the same file.
            Me.LL_ProductionList = lstProductionParameter
            Me.LL_SelectedLayer = oLOGIClinkDefinition.Parameter_Layer
        End If

        Return etmpError

    End Function
#End Region

End Class
End Namespace
