Imports System.IO
Imports System.Text
Imports System.Xml

Imports Garrovik.Tools.Utilities
Imports Garrovik.Tools.Logging
Imports Garrovik.Communication
Imports Garrovik.Communication.Communication
Imports Garrovik.SRG
Imports Garrovik.ObjectData
Imports Garrovik.Converter
Imports Garrovik.Comparer
Imports Garrovik.DriveTest
Imports Garrovik.Logging
Imports Garrovik.GUICommunication

Namespace SQLDBXMLStore
    ''' <summary>
    ''' handles import and export of data of config files from xml file. Stores also all changes for different commands
    ''' </summary>
    ''' <remarks></remarks>
    Public Class clsXmlZipFileHandler
        ''' <summary>
        ''' holds data of configuration
        ''' </summary>
        ''' <remarks></remarks>
        Private oConfigXmlDocument As XmlDocument = Nothing
        ''' <summary>
        ''' holds data of loaded a parameter file
        ''' </summary>
        ''' <remarks></remarks>
        Private oDataXmlDocument As XmlDocument = Nothing
        ''' <summary>
        ''' holds help file data
        ''' </summary>
        ''' <remarks></remarks>
        Private oHelpXmlDocument As XmlDocument = Nothing

        ''' <summary>
        ''' holds config file content when starting import of config file
        ''' </summary>
        ''' <remarks></remarks>
        Private strConfigXml As New StringBuilder("<parameterConfig>")
        ''' <summary>
        ''' holds help file content when starting import of config file
        ''' </summary>
        ''' <remarks></remarks>
        Private strHelpXml As New StringBuilder("<parameterHelp>")
        ''' <summary>
        ''' holds exported pc groups of actual parameterset collection loading
        ''' </summary>
        ''' <remarks></remarks>
        Private lstExportedPCGroupHelper As List(Of Integer)
        ''' <summary>
        ''' reference to xml helper class
        ''' </summary>
        ''' <remarks></remarks>
        Private XmlHelper As clsXmlHelper = Nothing

#Region " ISessionData "
        ''' <summary>
        ''' reference to all session data stored in application
        ''' </summary>
        ''' <remarks></remarks>
        Private Property SessionData As ISessionData = Nothing
#End Region

#Region " default container "
        ''' <summary>
        ''' defines the name of the container of the default config and help xml/lcf/lpf file - syntax: Name without ending!
        ''' </summary>
        ''' <remarks></remarks>
        Public Const C_DEFAULT_XML_CONFIG_NAME As String = "DEFAULT"
#End Region

#Region " user containers "
        ''' <summary>
        ''' defines the name of the user containers of the config and help xml/lcf/lpf file - syntax: Name with ending!
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property ParameterConfigUserContainer As String = "default_parameterConfig.lcf"
        ''' <summary>
        ''' defines the name of the user containers of the config and help xml/lcf/lpf file - syntax: Name with ending!
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property ParameterHelpUserContainer As String = "default_parameterHelp.lcf"
        ''' <summary>
        ''' defines which file has to be loaded before handled!
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property XMLStartMethod As enXMLStartMethod = enXMLStartMethod.Standard
#End Region

#Region " config file container "
        ''' <summary>
        ''' this property defines which config file case is activated and can be checked
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Property UsedXMLConfig As String = C_DEFAULT_XML_CONFIG_NAME
        ''' <summary>
        ''' checks if used zipped config file is the default one!
        ''' </summary>
        ''' <param name="strUsedXMLConfig"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsDefaultXMLConfig(strUsedXMLConfig As String) As Boolean
            Get
                ' A result of True means the caller should use the DEFAULT container rather than
                ' the named one. The only path to False is a named container that passes every
                ' check: it exists as a valid zipped config under the startup folder, it loads,
                ' the running application version lies inside its optional min/max window, and its
                ' Active flag is set. Any failure along the way falls back to True, so an
                ' unreadable or foreign file never blocks startup.
                If strUsedXMLConfig = C_DEFAULT_XML_CONFIG_NAME Then
                    Return True
                Else
                    'File exists?!
                    If clsFileTypes.isValidZippedConfigFile(clsSysInfo.getStartupPath(True) & strUsedXMLConfig) = True Then
                        ' The container is fully loaded into a throwaway clsConfig only to read
                        ' its version window and Active flag. The extracted config and help
                        ' binaries are discarded when the property returns. Each call reads the
                        ' file again, because the result is not cached.
                        Dim oConfig As New clsConfig
                        Dim eRet As enCommunicationErrors = loadZippedConfigFile(oConfig, clsSysInfo.getStartupPath(True) & strUsedXMLConfig)
                        If eRet = enCommunicationErrors.OK Then
                            'check min max ct version
                            Dim verAppVersionAsVersion As Version = clsConvert.getParsedVersion(My.Application.Info.Version.ToString, 4)
                            If oConfig.HasCTMinRevison AndAlso verAppVersionAsVersion < oConfig.CTMinRevision Then
                                Return True
                            ElseIf oConfig.HasCTMaxRevison AndAlso verAppVersionAsVersion > oConfig.CTMaxRevision Then
                                Return True
                            ElseIf Not oConfig.Active Then
                                ' A container whose version window fits can still be switched off
                                ' through its Active flag. An inactive container falls back to the
                                ' default just as an incompatible one does.
                                Return True
                            Else
                                Return False 'ok
                            End If
                        Else
                            ' A container that passed the validity check but failed to load is
                            ' handled like a missing one. The caller is sent to the default rather
                            ' than given an error code.
                            Return True 'cannot read config file even the default one - so it will bereturned ok...shouldnt happen
                        End If
                    Else
                        ' A name that does not point to a valid zipped config under the startup
                        ' path lands here. That includes a misspelled or deleted user container,
                        ' and it yields True.
                        Return True
                    End If
                End If
            End Get
        End Property
        ''' <summary>
        ''' checks if used zipped config file is the default one!
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsDefaultXMLConfig() As Boolean
            Get
                ' Uses the shared UsedXMLConfig. Its initial value is the DEFAULT constant, so
                ' this returns True at once until some caller assigns another container name.
                Return IsDefaultXMLConfig(UsedXMLConfig)
            End Get
        End Property
#End Region

#Region " parameter file "
        ''' <summary>
        ''' holds lpf parameter file informations of loaded one
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ParameterFile As clsParameterFile

        ''' <summary>
        ''' returns help for exported pc groups of actual parameterset collection loading
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ExportedPCGroupHelper As List(Of Integer)
            Get
                ' The list reference itself is handed out. A caller that adds to or clears the
                ' returned list changes the list held by this handler.
                Return lstExportedPCGroupHelper
            End Get
            Set(value As List(Of Integer))
                lstExportedPCGroupHelper = value
            End Set
        End Property
        ''' <summary>
        ''' holds data of loaded a lpf parameter file
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DataXmlDocument As XmlDocument
            Get
                ' Holds the parsed parameterData.xml of the last lpf file that loaded successfully
                ' through the stateful load path. A failed load leaves the previous document in
                ' place.
                Return oDataXmlDocument
            End Get
            Set(value As XmlDocument)
                oDataXmlDocument = value
            End Set
        End Property
#End Region

#Region " config xml file handling "

        ''' <summary>
        ''' holds config file content additional data?!
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ConfigXml As System.Text.StringBuilder
            Get
                ' The live StringBuilder is returned, so callers append directly into the content
                ' that writeXmlConfigFile later closes and saves. clearConfigXML swaps in a new
                ' builder. A reference taken before clearing still points to the old builder and
                ' is no longer saved.
                Return strConfigXml
            End Get
        End Property
        ''' <summary>
        ''' holds help file content additional data?!
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HelpXml As System.Text.StringBuilder
            Get
                ' This is the same live-builder contract as ConfigXml, applied to the help
                ' content. Callers append to it, writeXmlHelpFile closes and saves it, and
                ' clearHelpXML replaces it.
                Return strHelpXml
            End Get
        End Property

#End Region

#Region " class handling "

        ''' <summary>
        ''' constructor of class
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal oSessionData As ISessionData)
            'SessionData
            Me.SessionData = oSessionData
            ' An empty clsParameterFile is created up front, so ParameterFile members can be read
            ' and clearParameterFilePath can run before any lpf file has been loaded. XmlHelper is
            ' created after SessionData is assigned because it is built from that session
            ' reference.
            Me.ParameterFile = New clsParameterFile()
            'init
            Me.XmlHelper = New clsXmlHelper(Me.SessionData)
            ' Both builders are reset to their bare opening root tags. This matches the field
            ' initializers and makes the clear methods the single place that defines the starting
            ' content.
            clearConfigXML()
            clearHelpXML()
        End Sub
#End Region

#Region " parameter file handling "

        ''' <summary>
        ''' clears the file path of the loaded parameter file
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub clearParameterFilePath()
            ' Only the path is cleared. Branding, ids, revisions and the EEPROM image of the last
            ' loaded file stay in ParameterFile until the next load replaces the whole object.
            ParameterFile.FilePath = Nothing
        End Sub

        ''' <summary>
        ''' This method reads the last revision of the parameterset collection by the given parameters from the DB. Afterwards it will return the xml string of the parameterset collection.
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getXmlFromParameterSetCollection(ByVal oFW As clsFirmware, ByVal oPsc As clsParameterSetCollection, Optional ByVal oPs As clsParameterSet = Nothing) As String

            ' This is a thin pass-through: the firmware object builds the XML for the collection.
            ' When oPs is left as Nothing, that Nothing is forwarded unchanged to the firmware
            ' call. oFW must be set, because a Nothing firmware raises NullReferenceException on
            ' the call below.
            Dim strRet As String = String.Empty

            strRet = oFW.getParameterDataPscString(oPsc, oPs)

            Return strRet
        End Function
#Region " lpf "
        Public Overloads Function loadEEPROMImageLPFFile(ByVal strPath As String, bCheckBranding As Boolean, bCheckDeviceType As Boolean) As enCommunicationErrors
            Dim btImage() As Byte = New Byte() {}
            ' This convenience overload always uses the STRICT file check and passes a local empty
            ' array. The caller learns only the result code, and the image itself is dropped.
            Return Me.loadEEPROMImageLPFFile(strPath, enFileCheck.STRICT, bCheckBranding, bCheckDeviceType, btImage)
        End Function
        ''' <summary>
        ''' loads eeprom image of lpf file
        ''' </summary>
        ''' <param name="strPath">Path value holds path of parameter file</param>
        ''' <param name="btImage">image array reference value</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function loadEEPROMImageLPFFile(ByVal strPath As String, bCheckBranding As Boolean, bCheckDeviceType As Boolean, ByRef btImage As Byte()) As enCommunicationErrors
            ' This is the same as the overload without btImage, except that the caller's array
            ' receives the image. The array is written only when the whole load and all enabled
            ' checks succeed.
            Return Me.loadEEPROMImageLPFFile(strPath, enFileCheck.STRICT, bCheckBranding, bCheckDeviceType, btImage)
        End Function
        ''' <summary>
        ''' loads eeprom image of lpf file
        ''' </summary>
        ''' <param name="strPath">Path value holds path of parameter file</param>
        ''' <param name="oFileCheck">File check criteria setting</param>
        ''' <param name="bCheckBranding">enable/disable the branding check</param>
        ''' <param name="bCheckDeviceType">enable/disable the device type check</param>
        ''' <param name="btImage">image array reference value</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function loadEEPROMImageLPFFile(ByVal strPath As String, oFileCheck As enFileCheck, _
                                                         bCheckBranding As Boolean, bCheckDeviceType As Boolean, _
                                                         ByRef btImage As Byte()) As enCommunicationErrors
            Dim eRet As enCommunicationErrors
            ' Loads through the stateful wrapper, so ParameterFile and DataXmlDocument are already
            ' replaced by the new file before branding and device checks run. A file later
            ' rejected as incompatible therefore still remains the handler's current parameter
            ' file.
            eRet = loadAndParseLPFParameterFile(strPath, oFileCheck)
            If eRet = enCommunicationErrors.OK Then
                ' The branding comes from BrandingID as stored in the file. A file without a
                ' branding value keeps BrandingID 0 or -1 depending on the helper. A value of 0 is
                ' always rejected by isImageFileLoadPermittedForUserBranding.
                If bCheckBranding = True Then
                    Dim oBrand As enBranding = ParameterFile.Branding
                    If isImageFileLoadPermittedForUserBranding(oBrand) = False Then
                        'Actually German customers tried to flash wrong images - if the CT is not on the server, the customer will be the german one assigned 
                        Return enCommunicationErrors.IMAGEFILE_INCOMPATIBLE_ERROR
                    End If
                End If
                ' The device check uses the controlbox type read from the file. It is independent
                ' of the branding check, and both must pass when enabled.
                If bCheckDeviceType = True Then
                    If isImageFileLoadPermittedForControlboxType(ParameterFile.ControlboxTypeEn) = False Then
                        Return enCommunicationErrors.IMAGEFILE_INCOMPATIBLE_ERROR
                    End If
                End If

                ' A parsed file without an image is reported as a read error, and btImage keeps
                ' whatever the caller passed in. The check runs only after the optional checks
                ' passed, so an incompatible file returns IMAGEFILE_INCOMPATIBLE_ERROR even if it
                ' has no image.
                If ParameterFile.EEPROMImage Is Nothing Then
                    eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
                Else
                    btImage = ParameterFile.EEPROMImage
                End If
            End If

            Return eRet
        End Function

        ''' <summary>
        ''' This function loads some essential data from the parameterdata.xml (included in the LPF).
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Overloads Function loadAndParseLPFParameterFile(ByVal strPath As String) As enCommunicationErrors
            ' This is the default-strictness variant used by readImageFileInfos. It validates with
            ' isValidLPF before parsing.
            Return loadAndParseLPFParameterFile(strPath, enFileCheck.STRICT)
        End Function
        ''' <summary>
        ''' imports single values of lpf file and sets it into the class
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <param name="oFileCheck"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Overloads Function loadAndParseLPFParameterFile(ByVal strPath As String, oFileCheck As enFileCheck) As enCommunicationErrors
            ' The parsed results are committed to the handler only on OK. On failure ParameterFile
            ' is reset to a fresh empty instance, but DataXmlDocument keeps the document of the
            ' previous successful load. Code that reads both after a failure sees mismatched
            ' state.
            Dim oParameterFile As clsParameterFile = Nothing
            Dim oDataXmlDocument As XmlDocument = Nothing

            'intern
            Dim eRet As enCommunicationErrors = loadAndParseLPFParameterFile(strPath, oFileCheck, oParameterFile, oDataXmlDocument)

            If eRet = enCommunicationErrors.OK Then
                Me.ParameterFile = oParameterFile
                Me.DataXmlDocument = oDataXmlDocument

                Return eRet
            Else
                Me.ParameterFile = New clsParameterFile()

                Return eRet
            End If
        End Function
        ''' <summary>
        ''' (intern method - doesnt change application data object) imports single values of lpf file on references.
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <param name="oParameterFile"></param>
        ''' <param name="oDataXmlDocument"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Overloads Function loadAndParseLPFParameterFile(ByVal strPath As String, oFileCheck As enFileCheck, ByRef oParameterFile As clsParameterFile, ByRef oDataXmlDocument As XmlDocument) As enCommunicationErrors
            ' This worker builds results purely into the ByRef parameters and does not touch
            ' handler fields. The stateful wrapper decides whether to commit them.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            Dim strParamImageData As String = String.Empty

            ' BASIC only requires the archive to contain parameterData.xml. STRICT, and any other
            ' integer cast into enFileCheck, run the full isValidLPF validation instead.
            Select Case (oFileCheck)
                Case enFileCheck.BASIC
                    If clsFileTypes.isFileInZipFile(strPath, "parameterData.xml") = False Then
                        Return enCommunicationErrors.IMAGEFILE_READ_ERROR
                    End If
                Case enFileCheck.STRICT
                    If clsFileTypes.isValidLPF(strPath) = False Then
                        Return enCommunicationErrors.IMAGEFILE_READ_ERROR
                    End If
                Case Else
                    If clsFileTypes.isValidLPF(strPath) = False Then
                        Return enCommunicationErrors.IMAGEFILE_READ_ERROR
                    End If
            End Select

            Try
                ' The XML entry is read from the zip into a string. A FILE_READ_ERROR from this
                ' call is rewritten to IMAGEFILE_READ_ERROR further down, while other non-OK codes
                ' are returned unchanged.
                eRet = clsFileTypes.loadZipFileToString(strParamImageData, strPath, "parameterData.xml")
                If eRet = enCommunicationErrors.OK Then
                    Dim oXmlDocument As New XmlDocument
                    ' With no resolver, LoadXml does not fetch external DTDs or entities that the
                    ' file references. Parsing depends only on the archive content.
                    oXmlDocument.XmlResolver = Nothing
                    ' Malformed XML throws here, and the catch at the end of the method turns it
                    ' into IMAGEFILE_READ_ERROR.
                    oXmlDocument.LoadXml(strParamImageData)
                    ' The document is handed back before the content is inspected. The wrapper
                    ' discards it anyway whenever the returned code is not OK.
                    oDataXmlDocument = oXmlDocument

                    If strParamImageData.Length > 1 Then
                        ' A new clsParameterFile is filled field by field from the document.
                        ' Defaults from the class apply to anything not set below.
                        oParameterFile = New clsParameterFile
                        oParameterFile.FilePath = New SFilePath(strPath)
                        ' The file records whether it was exported as a single parameter set or as
                        ' a whole collection, and that flag is kept as read.
                        oParameterFile.SingleSet = clsXMLHelperLPFParameterFile.isSingleExportedSet(oXmlDocument)

                        ' An Unknown platform in the file is replaced by PC, which is also the
                        ' class default. Later code can therefore rely on a concrete platform
                        ' value.
                        Dim eFirmwarePlatform As enFirmwareFamily = clsXMLHelperLPFParameterFile.getFirmwarePlatform(oXmlDocument)
                        If eFirmwarePlatform = EnumDevice.Unknown Then
                            eFirmwarePlatform = EnumDevice.PC
                        End If
                        oParameterFile.FirmwarePlatform = eFirmwarePlatform

                        ' Files that carry no structure marker are treated as MultiPS, which
                        ' matches the class default. Only files that declare FWInterlock take the
                        ' interlock branch below.
                        Dim eParameterStructureType As enParameterStructureType = clsXMLHelperLPFParameterFile.getParameterStructureType(oXmlDocument) '< 2.2.5 >= 2.2.5
                        If eParameterStructureType = enParameterStructureType.NotDefined Then
                            eParameterStructureType = enParameterStructureType.MultiPS
                        End If
                        oParameterFile.ParameterStructureType = eParameterStructureType '< 2.2.5 >= 2.2.5

                        ' Only the raw branding number is stored. The Branding property casts it
                        ' to enBranding when it is read.
                        oParameterFile.BrandingID = clsXMLHelperLPFParameterFile.getBrandingForImage(oXmlDocument)
                        ' FWInterlock files do not carry the firmware id directly. It is derived
                        ' below from the extended parameter blocks together with the firmware
                        ' known for the controlbox. Other structure types read the firmware and
                        ' controlbox ids straight from the file in the Else branch.
                        If oParameterFile.ParameterStructureType = enParameterStructureType.FWInterlock Then
                            oParameterFile.ControlboxID = clsXMLHelperLPFParameterFile.getControlboxID(oXmlDocument)
                            oParameterFile.FWInterlockActiveConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockActive(oXmlDocument)
                            oParameterFile.FWInterlockEndpointConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockEndpoint(oXmlDocument)
                            oParameterFile.FWInterlockExtendedParameterEndpointConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockExtendedParameterBlockEndpoint(oXmlDocument)
                            oParameterFile.FWInterlockBaseConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockBase(oXmlDocument)

                            ' Every extended parameter block in the document is read, because the
                            ' empty table name is passed to the helper. The result may be Nothing,
                            ' and in that case all block dictionaries stay at their empty
                            ' defaults.
                            Dim lstExtendedParameterBlocks As List(Of clsExtendedParameterBlock) = Me.XmlHelper.getObjectsFromXml(Of clsExtendedParameterBlock)(oXmlDocument, "", False)
                            ' The controlbox comes from the session by the id in the file and may
                            ' be Nothing. Later steps check it before asking the session about
                            ' available firmware.
                            Dim oControlbox As clsControlbox = Me.SessionData.getControlbox(oParameterFile.ControlboxID, False)
                            Dim oControlboxFirmware As clsFirmware = Nothing
                            If Not lstExtendedParameterBlocks Is Nothing Then
                                ' Both dictionaries are keyed and sorted by block config revision.
                                ' A file with two blocks of the same revision makes Add throw, and
                                ' the load ends as IMAGEFILE_READ_ERROR.
                                Dim dictExtendedParameterBlockCollection As New SortedDictionary(Of Version, clsExtendedParameterBlock)
                                Dim dictFileStoredNonParsableExtendedParameterBlockCollection As New SortedDictionary(Of Version, clsExtendedParameterBlock)

                                ' This search finds the controlbox firmware whose interlock base
                                ' revision matches the revision of any block in the file. The
                                ' inner Exit For stops at the first matching block, and the outer
                                ' check stops at the first matching firmware in FirmwareList
                                ' order.
                                If Not oControlbox Is Nothing AndAlso Not oControlbox.FirmwareList Is Nothing Then
                                    For Each oCBFW As clsFirmware In oControlbox.FirmwareList
                                        For Each oFWInterlockExtendedParameterBlock As clsExtendedParameterBlock In lstExtendedParameterBlocks
                                            ' Worked example: the firmware list has bases 2.1.0
                                            ' and 2.2.0, and the file has blocks 2.2.0 and 2.3.0.
                                            ' Firmware 2.1.0 matches no block. Firmware 2.2.0
                                            ' matches block 2.2.0 and is chosen as
                                            ' oControlboxFirmware.
                                            If oCBFW.FWInterlockBase.ConfigRevisionVersion.CompareTo(oFWInterlockExtendedParameterBlock.ConfigRevisionVersion) = 0 Then
                                                oControlboxFirmware = oCBFW
                                                Exit For
                                            End If
                                        Next
                                        If Not oControlboxFirmware Is Nothing Then
                                            Exit For
                                        End If
                                    Next
                                End If

                                ' The firmware id is taken from the first block whose revision
                                ' string equals the file's active interlock version. If no block
                                ' matches, FirmwareID stays at -1.
                                For Each oFWInterlockExtendedParameterBlock As clsExtendedParameterBlock In lstExtendedParameterBlocks
                                    If oFWInterlockExtendedParameterBlock.ConfigRevision.CompareTo(oParameterFile.FWInterlockActiveConfigVersion) = 0 Then
                                        oParameterFile.FirmwareID = oFWInterlockExtendedParameterBlock.FK_FirmwareID
                                        Exit For
                                    End If
                                Next

                                ' Each block is added to the parse dictionary. A block is also
                                ' marked as stored-but-not-parsable when no matching controlbox
                                ' firmware was found, or when the block is newer than that
                                ' firmware's interlock endpoint.
                                For Each oFWInterlockExtendedParameterBlock As clsExtendedParameterBlock In lstExtendedParameterBlocks
                                    'keep all blocks until CT update release!
                                    If oControlboxFirmware Is Nothing OrElse oFWInterlockExtendedParameterBlock.ConfigRevisionVersion.CompareTo(oControlboxFirmware.FWInterlockEndpoint.ConfigRevisionVersion) > 0 Then
                                        ' Example: the matched firmware has endpoint 2.2.0 and the
                                        ' file holds blocks 2.1.0, 2.2.0 and 2.3.0. Only 2.3.0 is
                                        ' newer, so only it enters this dictionary. When
                                        ' oControlboxFirmware is Nothing, all three enter it.
                                        dictFileStoredNonParsableExtendedParameterBlockCollection.Add(oFWInterlockExtendedParameterBlock.ConfigRevisionVersion, oFWInterlockExtendedParameterBlock)
                                    End If
                                    'parsing always
                                    dictExtendedParameterBlockCollection.Add(oFWInterlockExtendedParameterBlock.ConfigRevisionVersion, oFWInterlockExtendedParameterBlock)
                                Next
                                ' Both dictionaries replace the empty defaults of the new object.
                                ' If the block list was Nothing, this step is skipped and the
                                ' defaults remain.
                                oParameterFile.FWInterlockParameterBlocks = dictExtendedParameterBlockCollection
                                oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList = dictFileStoredNonParsableExtendedParameterBlockCollection
                            End If

                            'FWInterlockSource
                            Dim oParseFWInterlockActiveConfigVersion As String = oParameterFile.FWInterlockBaseConfigVersion
                            ' Source and endpoint both start at the file's interlock base version.
                            ' They move forward only when the session has firmware for a newer
                            ' revision of this controlbox.
                            Dim oParseFWInterlockEndpointConfigVersion As String = oParameterFile.FWInterlockBaseConfigVersion
                            ' These locals collect the outcome before anything is written to the
                            ' object. The late-parsing and non-parsable properties are set only
                            ' when the matching flag turns True, and otherwise keep their empty
                            ' defaults.
                            Dim bFWInterlockLateParsingNecessary As Boolean = False
                            Dim oFWInterlockLateParsingConfigVersion As String = String.Empty
                            Dim bFWInterlockNonParsableExtendedParameterBlocksAvailable As Boolean = False
                            Dim oFWInterlockNonParsableExtendedParameterBlockConfigVersion As String = String.Empty
                            Dim dictFWInterlockExtendedParameterBlockCollectionForLateParsing As New SortedDictionary(Of Version, clsExtendedParameterBlock)
                            Dim dictFWInterlockNonParsableExtendedParameterBlockCollection As New SortedDictionary(Of Version, clsExtendedParameterBlock)
                            ' The first branch runs when the session knows the controlbox and has
                            ' firmware for the file's active interlock version. The file can then
                            ' be read at its active version. The endpoint moves further only if
                            ' firmware for the endpoint version is also available.
                            If Not oControlbox Is Nothing AndAlso Me.SessionData.isFirmwareAvailable(oControlbox, oParameterFile.FWInterlockActiveConfigVersion, True) Then
                                'Source
                                oParseFWInterlockActiveConfigVersion = oParameterFile.FWInterlockActiveConfigVersion
                                oParseFWInterlockEndpointConfigVersion = oParameterFile.FWInterlockActiveConfigVersion
                                If Me.SessionData.isFirmwareAvailable(oControlbox, oParameterFile.FWInterlockEndpointConfigVersion, True) Then
                                    'Interrupted
                                    oParseFWInterlockEndpointConfigVersion = oParameterFile.FWInterlockEndpointConfigVersion
                                End If
                                If Not oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList Is Nothing OrElse oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList.Count = 0 Then
                                    ' SortedDictionary values enumerate in ascending version
                                    ' order.
                                    ' oFWInterlockNonParsableExtendedParameterBlockConfigVersion
                                    ' is overwritten on each unavailable block, so it ends at the
                                    ' highest revision that has no firmware in the session.
                                    For Each oExtendedParameterBlock As clsExtendedParameterBlock In oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList.Values
                                        ' A stored block whose firmware exists in the session is
                                        ' queued for late parsing. In this branch the late-parsing
                                        ' version is the file's active version, not the block's
                                        ' own revision.
                                        If Me.SessionData.isFirmwareAvailable(oControlbox, oExtendedParameterBlock.ConfigRevision, True) Then
                                            bFWInterlockLateParsingNecessary = True
                                            oFWInterlockLateParsingConfigVersion = oParameterFile.FWInterlockActiveConfigVersion
                                            dictFWInterlockExtendedParameterBlockCollectionForLateParsing.Add(oExtendedParameterBlock.ConfigRevisionVersion, oExtendedParameterBlock)
                                        Else
                                            ' A block with no firmware in the session stays
                                            ' unparsed. It is collected so that callers can report
                                            ' or preserve it.
                                            bFWInterlockNonParsableExtendedParameterBlocksAvailable = True
                                            oFWInterlockNonParsableExtendedParameterBlockConfigVersion = oExtendedParameterBlock.ConfigRevision
                                            dictFWInterlockNonParsableExtendedParameterBlockCollection.Add(oExtendedParameterBlock.ConfigRevisionVersion, oExtendedParameterBlock)
                                        End If
                                    Next
                                End If
                            Else
                                ' The second branch runs when the controlbox is unknown or the
                                ' active version has no firmware. Every block is walked in
                                ' ascending order, and each block with available firmware becomes
                                ' the new source, endpoint and late-parsing version. After the
                                ' loop these hold the highest available block.
                                If Not oParameterFile.FWInterlockParameterBlocks Is Nothing OrElse oParameterFile.FWInterlockParameterBlocks.Count = 0 Then
                                    For Each oExtendedParameterBlock As clsExtendedParameterBlock In oParameterFile.FWInterlockParameterBlocks.Values
                                        ' Example: blocks 2.1.0 and 2.2.0 have firmware and 2.3.0
                                        ' does not. Source, endpoint and late-parsing version end
                                        ' as 2.2.0, and 2.3.0 is the only non-parsable block. With
                                        ' no controlbox, every block goes to the non-parsable
                                        ' side.
                                        If Not oControlbox Is Nothing AndAlso Me.SessionData.isFirmwareAvailable(oControlbox, oExtendedParameterBlock.ConfigRevision, True) Then
                                            bFWInterlockLateParsingNecessary = True
                                            oFWInterlockLateParsingConfigVersion = oExtendedParameterBlock.ConfigRevision
                                            dictFWInterlockExtendedParameterBlockCollectionForLateParsing.Add(oExtendedParameterBlock.ConfigRevisionVersion, oExtendedParameterBlock)
                                            oParseFWInterlockActiveConfigVersion = oExtendedParameterBlock.ConfigRevision
                                            oParseFWInterlockEndpointConfigVersion = oExtendedParameterBlock.ConfigRevision
                                        Else
                                            bFWInterlockNonParsableExtendedParameterBlocksAvailable = True
                                            oFWInterlockNonParsableExtendedParameterBlockConfigVersion = oExtendedParameterBlock.ConfigRevision
                                            dictFWInterlockNonParsableExtendedParameterBlockCollection.Add(oExtendedParameterBlock.ConfigRevisionVersion, oExtendedParameterBlock)
                                        End If
                                    Next
                                End If
                            End If

                            ' These two are written for every FWInterlock file. When nothing newer
                            ' was found they simply carry the base version.
                            oParameterFile.FWInterlockSwitchEndPointConfigVersion = oParseFWInterlockEndpointConfigVersion '< 2.2.05 >= 2.2.05
                            oParameterFile.FWInterlockSourceReadableConfigVersion = oParseFWInterlockActiveConfigVersion '< 2.2.05 >= 2.2.05
                            ' The late-parsing version is written only when a block qualified.
                            ' FWInterlockIsLateParsingNecessary depends on it being non-empty, so
                            ' it stays False otherwise.
                            If bFWInterlockLateParsingNecessary = True Then
                                oParameterFile.FWInterlockLateParsingConfigVersion = oFWInterlockLateParsingConfigVersion '< 2.2.5 >= 2.2.5
                                oParameterFile.FWInterlockLateParsingExtendedParameterBlocks = dictFWInterlockExtendedParameterBlockCollectionForLateParsing '< 2.2.5 >= 2.2.5
                            End If
                            ' As with late parsing, the non-parsable version and blocks are
                            ' written only when at least one block lacked firmware.
                            ' FWInterlockAreNonParsableExtendedParameterBlocksAvailable reflects
                            ' exactly that.
                            If bFWInterlockNonParsableExtendedParameterBlocksAvailable = True Then
                                oParameterFile.FWInterlockNonParsableExtendedParameterBlockConfigVersion = oFWInterlockNonParsableExtendedParameterBlockConfigVersion '< 2.2.5 >= 2.2.5
                                oParameterFile.FWInterlockCurrentNonParsableExtendedParameterBlocks = dictFWInterlockNonParsableExtendedParameterBlockCollection '< 2.2.5 >= 2.2.5
                            End If
                        Else
                            ' Files without the FWInterlock structure carry their firmware and
                            ' controlbox ids directly. No session lookup is needed for them.
                            oParameterFile.FirmwareID = clsXMLHelperLPFParameterFile.getFirmwareIdFromLpfFile(oXmlDocument)
                            oParameterFile.ControlboxID = clsXMLHelperLPFParameterFile.getControlboxIdFromLpfFile(oXmlDocument) '< 2.2.05 >= 2.2.05
                        End If
                        ' The controlbox type is read for every structure type.
                        ' isImageFileLoadPermittedForControlboxType uses it to check the device.
                        oParameterFile.ControlboxTypeEn = clsXMLHelperLPFParameterFile.getControlBoxTypeForImage(oXmlDocument)
                        ' A missing or empty station id yields an empty display name. The property
                        ' setter also maps Nothing to an empty string, so DisplayedControlboxName
                        ' is never Nothing.
                        Dim strCBID As String = clsXMLHelperLPFParameterFile.getCustomStationIDForImage(oXmlDocument)
                        If Not strCBID Is Nothing AndAlso strCBID <> "" Then 'may be empty 
                            oParameterFile.DisplayedControlboxName = strCBID
                        Else
                            oParameterFile.DisplayedControlboxName = ""
                        End If
                        ' The build number and the short firmware revision are copied as read.
                        ' ShortFWRevision also serves as the fallback for ConfigRevision below.
                        oParameterFile.BuildNr = clsXMLHelperLPFParameterFile.getBuildNrForImage(oXmlDocument)
                        oParameterFile.ShortFWRevision = clsXMLHelperLPFParameterFile.getFWRevisionForImage(oXmlDocument)
                        ' The config revision is stored as a three-part version string. When the
                        ' file has none, the short firmware revision is used instead. For example,
                        ' no config revision and ShortFWRevision "2.2.5" give ConfigRevision
                        ' "2.2.5".
                        Dim strConfigRev As String = clsXMLHelperLPFParameterFile.getConfigRevisonForImage(oXmlDocument) '< 2.2.5 >= 2.2.5
                        If strConfigRev Is Nothing OrElse strConfigRev = "" Then
                            oParameterFile.ConfigRevision = clsConvert.getParsedVersion(oParameterFile.ShortFWRevision, 3).ToString(3)
                        Else
                            oParameterFile.ConfigRevision = clsConvert.getParsedVersion(strConfigRev, 3).ToString(3)
                        End If
                        ' The image bytes are extracted last. A Nothing result is reported later
                        ' by loadEEPROMImageLPFFile as IMAGEFILE_READ_ERROR rather than here.
                        oParameterFile.EEPROMImage = clsXMLHelperLPFParameterFile.getEpromImageFromLpfFile(oXmlDocument)

                        ' These lines are debug traces of the identifying values just parsed. They
                        ' run only on the path where the object was fully built, so FilePath is
                        ' set at this point.
                        clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile loaded: " & oParameterFile.FilePath.ToString, "", "CT-CMD", enLogType.DEBUG, enLogStatus.NOT_OK)
                        clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile CBID: " & oParameterFile.ControlboxID, "", "CT-CMD", enLogType.DEBUG, enLogStatus.NOT_OK)
                        clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile FWID: " & oParameterFile.FirmwareID, "", "CT-CMD", enLogType.DEBUG, enLogStatus.NOT_OK)
                        clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile CB/FWRev: " & oParameterFile.ControlboxTypeEn.ToString & " / " & oParameterFile.ShortFWRevision, "", "CT-CMD", enLogType.DEBUG, enLogStatus.NOT_OK)
                        clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile ConfigRev: " & oParameterFile.ConfigRevision, "", "CT-CMD", enLogType.DEBUG, enLogStatus.NOT_OK)

                    Else
                        ' This branch is the short-payload case. The caller receives a read error
                        ' with oParameterFile left unassigned.
                        eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
                    End If
                ElseIf eRet = enCommunicationErrors.FILE_READ_ERROR Then
                    ' Zip read failures are reported in the image-file error family so that
                    ' callers of this loader handle a single code.
                    eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
                End If
            Catch ex As Exception
                ' Any exception from parsing, helper lookups or duplicate block revisions ends the
                ' load as a read error. ByRef outputs already assigned before the exception stay
                ' assigned.
                eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
            End Try

            Return eRet
        End Function
        ''' <summary>
        ''' Reads out information about loaded lpf imagefile such as controlboxtype, firmware version of image file and other general data.
        ''' </summary>
        ''' <param name="strPath">Path of the ImageFile to analyse</param>
        ''' <param name="oCBTypeOfFile">CB Type (in future)</param>
        ''' <param name="strFWRevisionOfFile">FW Revision</param>
        ''' <param name="intControlboxID">CB ID</param>
        ''' <returns>Return if reading of ImageFile and analysing it was successfull</returns>
        ''' <remarks></remarks>
        Public Function readImageFileInfos(ByVal strPath As String, _
                                           Optional ByRef oParameterStructureType As enParameterStructureType = enParameterStructureType.Unknown, _
                                           Optional ByRef oCBTypeOfFile As EnumDevice = EnumDevice.PC, _
                                           Optional ByRef strFWRevisionOfFile As String = "", _
                                           Optional ByRef intControlboxID As Integer = -1, _
                                           Optional ByRef intFWID As Integer = -1) As enCommunicationErrors
            ' Goes through the stateful wrapper, so a call replaces ParameterFile and
            ' DataXmlDocument as a side effect. Each optional output is written only on OK and
            ' otherwise keeps the caller's value.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            Try
                eRet = loadAndParseLPFParameterFile(strPath)
            Catch ex As Exception
                eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
            End Try
            If eRet = enCommunicationErrors.OK Then
                oParameterStructureType = ParameterFile.ParameterStructureType '< 2.2.5 >= 2.2.5
                ' Revision prefers ConfigRevision and falls back to ShortFWRevision. The value
                ' returned here is therefore the config revision whenever the file has one.
                strFWRevisionOfFile = ParameterFile.Revision
                oCBTypeOfFile = ParameterFile.ControlboxTypeEn
                intControlboxID = ParameterFile.ControlboxID
                intFWID = ParameterFile.FirmwareID
            End If
            Return eRet
        End Function

        ''' <summary>
        ''' getPSCVersionFromLPF
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getPSCMetadataFromLPFFile(ByVal strPath As String, ByRef dictPSCMetadata As Dictionary(Of enMetadataType, String)) As enCommunicationErrors
            ' This reads metadata straight from the archive without the isValidLPF check, and
            ' without changing ParameterFile or DataXmlDocument.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            Dim strParamImageData As String = String.Empty
            Dim dictMetadata As New Dictionary(Of enMetadataType, String)

            Try
                eRet = clsFileTypes.loadZipFileToString(strParamImageData, strPath, "parameterData.xml")
                If eRet = enCommunicationErrors.OK Then
                    ' A config-tool store is created so that the select calls can resolve rows and
                    ' foreign-key relations inside the loaded document.
                    Dim oStore As clsDBXMLStore = New clsXMLConfigToolStore(SessionData)
                    Dim oXmlDocument As New XmlDocument
                    oXmlDocument.XmlResolver = Nothing
                    oXmlDocument.LoadXml(strParamImageData)
                    'Ohne Firmware könnten wir die Metadata nicht einsortieren
                    Dim oFWList As List(Of clsFirmware) = oStore.select(Of clsFirmware)(oXmlDocument)


                    ' Only the first firmware and, below, its first parameter set collection are
                    ' used. Metadata of further collections in the same file is not read.
                    If Not oFWList Is Nothing AndAlso oFWList.Count > 0 Then
                        Dim oPscList As List(Of clsParameterSetCollection) = oStore.select(Of clsParameterSetCollection, clsFirmware)(True, False, oXmlDocument, oFWList(0), clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                        If oPscList.Count > 0 Then
                            ' When several metadata rows share a type, the first one encountered
                            ' wins and later duplicates are skipped. The loop never throws on a
                            ' repeated key.
                            oStore.select(Of clsMetadataElement, clsParameterSetCollection)(True, True, oXmlDocument, oPscList(0), clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation).ForEach(
                                Sub(oMetadata As clsMetadataElement)
                                    If Not dictMetadata.ContainsKey(oMetadata.MetadataTypeEn) Then
                                        dictMetadata.Add(oMetadata.MetadataTypeEn, oMetadata.Value)
                                    End If
                                End Sub)
                            ' The caller's dictionary is replaced only when a collection was
                            ' found. When no firmware or collection exists, the caller keeps its
                            ' dictionary and the result is still OK.
                            dictPSCMetadata = dictMetadata
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception, including malformed XML, is reported as FILE_READ_ERROR, and
                ' dictPSCMetadata is left unchanged.
                eRet = enCommunicationErrors.FILE_READ_ERROR
            End Try

            Return eRet
        End Function

        Public Function isImageFileLoadPermittedForControlboxType(oDeviceType As EnumDevice) As Boolean
            ' Session members flagged IsLDMember may load images for any device type, before any
            ' controlbox lookup.
            If SessionData.IsLDMember = True Then
                Return True
            End If

            ' The file's device type is used to find the controlbox in the session. The second
            ' argument is False, as elsewhere in this class.
            Dim oControlbox As clsControlbox = SessionData.getControlbox(oDeviceType, False)

            ' The decision table works as follows. A known controlbox that is visible under a
            ' loaded security role is allowed. An unknown controlbox, or an invisible one under a
            ' loaded role, is refused. A known controlbox while no role is loaded is allowed
            ' regardless of visibility.
            If Not oControlbox Is Nothing AndAlso SessionData.IsSecurityRoleLoaded AndAlso oControlbox.IsVisible Then
                Return True
            ElseIf oControlbox Is Nothing OrElse (SessionData.IsSecurityRoleLoaded AndAlso Not oControlbox.IsVisible) Then
                Return False
            ElseIf Not oControlbox Is Nothing Then
                Return True
            End If

            Return False
        End Function

        Public Function isImageFileLoadPermittedForUserBranding(oCBBranding As enBranding) As Boolean
            ' A branding value of 0 is refused first, before the membership check, so it fails
            ' even for members.
            If oCBBranding = 0 Then
                Return False
            End If

            ' Members accept any non-zero branding. For other users the LD branding is always
            ' accepted, and any other branding must equal the branding of the session customer.
            ' That last comparison needs SessionData.Customer to be set.
            If SessionData.IsLDMember = True Then
                Return True
            End If

            If oCBBranding = enBranding.LD Then
                Return True
            End If

            If oCBBranding = SessionData.Customer.Branding.BrandingEn Then
                Return True
            Else
                Return False
            End If
        End Function
#End Region
#Region " lpt "

        ''' <summary>
        ''' Loads lpt file - must implement better selection of parameter - now only HS-Touch (HST-10029)
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <param name="sHSTouchParameter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadLPTParameterFile(ByVal strPath As String, ByRef sHSTouchParameter As String) As enCommunicationErrors
            ' The parameter string is cleared first, so every failure path returns an empty
            ' string.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            Dim strParamFileData As String = ""
            sHSTouchParameter = String.Empty

            ' Both read-error codes from the zip load map to IMAGEFILE_READ_ERROR. Any other
            ' non-OK code is returned as it came.
            eRet = clsFileTypes.loadZipFileToString(strParamFileData, strPath, "parameter.txt")
            If eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse eRet = enCommunicationErrors.FILE_READ_ERROR Then
                eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
                Return eRet
            ElseIf eRet <> enCommunicationErrors.OK Then
                Return eRet
            End If

            ' Lines are split on the platform newline with empty lines dropped. A file that uses
            ' only LF therefore arrives as a single line and takes the single-line path below.
            Dim arrParameterLines() As String = strParamFileData.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            ' A single line is taken whole as the parameter, which is the format written by
            ' saveLPTParameterFile. With two or more lines, the file is read as key=value pairs.
            If arrParameterLines.Length = 1 Then 'First version for HSTouch needed
                sHSTouchParameter = arrParameterLines(0)
            Else
                Try

                    For Each strParameterLine As String In arrParameterLines
                        ' Splitting on every '=' means only the text between the first and second
                        ' '=' is kept. For example, "Data=AB=CD" yields "AB". A "Data" line
                        ' without '=' throws, and the catch maps it to IMAGEFILE_READ_ERROR.
                        Dim aEqualsSplit() As String = strParameterLine.Split(New Char() {"="c})
                        ' Version and DeviceType are recognised but ignored, and unknown keys are
                        ' skipped. If several Data lines exist, the last one wins.
                        Select Case aEqualsSplit(0)
                            Case "Version"
                            Case "DeviceType"
                            Case "Data"
                                sHSTouchParameter = aEqualsSplit(1)
                        End Select
                    Next

                Catch ex As Exception
                    eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
                End Try
            End If

            Return eRet
        End Function


        ''' <summary>
        ''' Saves converter parameters to lpt file - must implement better selection of parameter - now only HS-Touch (HST-10029)
        ''' </summary>
        ''' <param name="strFilename"></param>
        ''' <param name="sHSTouchParameter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function saveLPTParameterFile(ByVal strFilename As String, sHSTouchParameter As String) As enCommunicationErrors
            ' The raw string is written as the single entry parameter.txt with no key=value
            ' header. loadLPTParameterFile reads it back through its single-line path.
            Return clsFileTypes.saveStringToZipFile(sHSTouchParameter, strFilename, "parameter.txt")
        End Function


#End Region
#Region " ldt "
        ''' <summary>
        ''' This function loads a Drive Test file if there is one.
        ''' </summary>
        ''' <param name="oTestSequenceData"></param>
        ''' <param name="strPath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadLDTDriveTestTestSequenceFile(ByRef oTestSequenceData As clsDriveTestTestSequence, _
                                                  ByVal strPath As String) As enCommunicationErrors
            ' The out parameter is replaced with a new empty sequence before anything is read.
            ' Callers therefore never receive Nothing, even when the load fails.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlDriveTestFile As New Xml.XmlDocument
            xmlDriveTestFile.XmlResolver = Nothing
            Dim strDataDriveTestFile As String = String.Empty

            oTestSequenceData = New clsDriveTestTestSequence

            ' A zero result from the zip load continues. Any other code is returned unchanged,
            ' together with the empty sequence.
            eRet = clsFileTypes.loadZipFileToString(strDataDriveTestFile, strPath, "parameterDriveTestTestSequence.xml")
            If eRet = 0 Then
                Try
                    ' Malformed XML throws inside the Try and becomes
                    ' IMAGEFILE_INCOMPATIBLE_ERROR.
                    xmlDriveTestFile.LoadXml(strDataDriveTestFile)
                    Dim oStoreDriveTest As New clsXMLStore(SessionData, xmlDriveTestFile)


                    '-------------------------------------------------------------------------------------------------------
                    'Adding Drive Test Sequence Data to components
                    Dim lstDriveTestTestSequences As List(Of clsDriveTestTestSequence) = Me.XmlHelper.getObjectsFromXml(Of clsDriveTestTestSequence)(xmlDriveTestFile, "ldtestsequence", False)
                    ' A file without any ldtestsequence element is treated as incompatible. Only
                    ' the first element is used when several exist.
                    If lstDriveTestTestSequences Is Nothing OrElse lstDriveTestTestSequences.Count < 1 Then
                        eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                    End If

                    If eRet = 0 Then
                        oTestSequenceData = lstDriveTestTestSequences(0)
                        Dim lstCommonDriveTestMeasurements As New List(Of clsDriveTestMeasurementBaseV2)
                        Dim lstFWDependendDriveTestMeasurements As New List(Of clsDriveTestMeasurementBaseV2)


                        ' The measurement layout depends on the declared file format version.
                        ' Version 1 rows are read as V1 objects and wrapped into V2. Version 2
                        ' rows are read as V2 with their range children. Any other value stops the
                        ' load.
                        Select Case oTestSequenceData.FileFormatVersionEnum
                            Case clsDriveTestTestSequence.enFileFormatVersion.Version_1
                                '------------------------------------------------------------------------------------------------------------------------------------
                                Dim strTableName As String = clsXmlHelper.getTableNameFromObjType(GetType(clsDriveTestMeasurementBaseV2))
                                ' Version 1 files are looked up under the table name derived from
                                ' the V2 type. Each node is initialised as V1 and then converted
                                ' through the V2 constructor.
                                For Each xDriveTestMeasurement As XmlNode In clsXmlHelper.getNodeList(xmlDriveTestFile, strTableName, "CommonParameter", Nothing)
                                    lstCommonDriveTestMeasurements.Add(New clsDriveTestMeasurementBaseV2(Me.XmlHelper.initObject(Of clsDriveTestMeasurementBaseV1)(xDriveTestMeasurement, strTableName, False)))
                                Next
                                '------------------------------------------------------------------------------------------------------------------------------------
                                For Each xDriveTestMeasurement As XmlNode In clsXmlHelper.getNodeList(xmlDriveTestFile, strTableName, "FWDependendParameter", Nothing)
                                    lstFWDependendDriveTestMeasurements.Add(New clsDriveTestMeasurementBaseV2(Me.XmlHelper.initObject(Of clsDriveTestMeasurementBaseV1)(xDriveTestMeasurement, strTableName, False)))
                                Next
                                '------------------------------------------------------------------------------------------------------------------------------------


                            Case clsDriveTestTestSequence.enFileFormatVersion.Version_2
                                '------------------------------------------------------------------------------------------------------------------------------------
                                For Each xDriveTestMeasurement As XmlNode In clsXmlHelper.getNodeList(xmlDriveTestFile, clsXmlHelper.getTableNameFromObjType(GetType(clsDriveTestMeasurementBaseV2)), "CommonParameter", Nothing)
                                    Dim oDriveTestMeasurementBaseV2 As clsDriveTestMeasurementBaseV2 = Me.XmlHelper.initObject(Of clsDriveTestMeasurementBaseV2)(xDriveTestMeasurement, False)
                                    ' TrimEnd removes every trailing asterisk, so "Speed**"
                                    ' becomes "Speed". Names without a trailing asterisk are left
                                    ' untouched.
                                    If oDriveTestMeasurementBaseV2.DriveTestParameterName.EndsWith("*") Then
                                        oDriveTestMeasurementBaseV2.DriveTestParameterName = oDriveTestMeasurementBaseV2.DriveTestParameterName.TrimEnd("*"c)
                                    End If
                                    ' Each measurement's ranges are its child nodes. The
                                    ' collection is rebuilt from them, so a measurement with no
                                    ' range children gets an empty collection.
                                    Dim lstRanges As List(Of clsDriveTestRange) = Me.XmlHelper.getChildObjectsFromNode(Of clsDriveTestRange)(xDriveTestMeasurement, False)
                                    oDriveTestMeasurementBaseV2.RangeCollection = New clsDriveTestRangeCollection(lstRanges)
                                    lstCommonDriveTestMeasurements.Add(oDriveTestMeasurementBaseV2)
                                Next
                                '------------------------------------------------------------------------------------------------------------------------------------
                                For Each xDriveTestMeasurement As XmlNode In clsXmlHelper.getNodeList(xmlDriveTestFile, clsXmlHelper.getTableNameFromObjType(GetType(clsDriveTestMeasurementBaseV2)), "FWDependendParameter", Nothing)
                                    Dim oDriveTestMeasurementBaseV2 As clsDriveTestMeasurementBaseV2 = Me.XmlHelper.initObject(Of clsDriveTestMeasurementBaseV2)(xDriveTestMeasurement, False)
                                    If oDriveTestMeasurementBaseV2.DriveTestParameterName.EndsWith("*") Then
                                        oDriveTestMeasurementBaseV2.DriveTestParameterName = oDriveTestMeasurementBaseV2.DriveTestParameterName.TrimEnd("*"c)
                                    End If
                                    Dim lstRanges As List(Of clsDriveTestRange) = Me.XmlHelper.getChildObjectsFromNode(Of clsDriveTestRange)(xDriveTestMeasurement, False)
                                    oDriveTestMeasurementBaseV2.RangeCollection = New clsDriveTestRangeCollection(lstRanges)
                                    lstFWDependendDriveTestMeasurements.Add(oDriveTestMeasurementBaseV2)
                                Next
                                '------------------------------------------------------------------------------------------------------------------------------------
                            Case Else
                                ' Unknown format versions return here. oTestSequenceData already
                                ' holds the parsed sequence element, but its measurement lists are
                                ' not filled.
                                Return enCommunicationErrors.DRIVETEST_DATA_NOT_AVAILABLE
                        End Select


                        ' Both lists are assigned only after both sections were read completely. A
                        ' failure partway through leaves the sequence without measurement lists.
                        oTestSequenceData.CommonParameter = lstCommonDriveTestMeasurements
                        oTestSequenceData.FWDependendParameter = lstFWDependendDriveTestMeasurements

                    End If
                Catch ex As Exception
                    ' Parse and initialisation errors are reported as image-incompatible. The
                    ' caller may get the partially filled sequence element.
                    eRet = enCommunicationErrors.IMAGEFILE_INCOMPATIBLE_ERROR
                End Try
            End If

            Return eRet
        End Function

        ''' <summary>
        ''' saves Drive Test test sequence data into file
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function saveLDTDriveTestTestSequenceFile(ByVal strPath As String, oTestSequence As clsDriveTestTestSequence) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' A Nothing sequence returns DRIVETEST_FILE_NOT_FOUND without touching the file
            ' system. Otherwise the serialised XML becomes the single zip entry that the load
            ' method reads.
            If Not oTestSequence Is Nothing Then
                eRet = clsFileTypes.saveStringToZipFile(oTestSequence.toXML, strPath, "parameterDriveTestTestSequence.xml")
            Else
                eRet = enCommunicationErrors.DRIVETEST_FILE_NOT_FOUND
            End If

            Return eRet
        End Function

#End Region
#Region " ldpsmod "
        ''' <summary>
        ''' Loads a Parameterset-Modification-File for LOGICdrive.
        ''' </summary>
        ''' <param name="oParamSetModificationFile"></param>
        ''' <param name="strPath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadParamSetModificationFile(ByRef oParamSetModificationFile As clsParameterSetModificationFile, _
                                                     ByVal strPath As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlPSModificationFile As New Xml.XmlDocument
            xmlPSModificationFile.XmlResolver = Nothing
            Dim strPSModificationFileData As String = String.Empty

            ' The out parameter is replaced first, so callers never receive Nothing. Unlike the
            ' other loaders, this file is read as plain XML text and not from a zip archive.
            oParamSetModificationFile = New clsParameterSetModificationFile

            Try
                strPSModificationFileData = My.Computer.FileSystem.ReadAllText(strPath)
            Catch ex As Exception
                ' Any file system exception, such as a missing file, access denied or a bad path,
                ' becomes FILE_READ_ERROR.
                eRet = enCommunicationErrors.FILE_READ_ERROR
            End Try

            If eRet = 0 Then
                Try
                    xmlPSModificationFile.LoadXml(strPSModificationFileData)
                    Dim oStore As New clsXMLStore(SessionData, xmlPSModificationFile)
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstParameterSetModificationFile As List(Of clsParameterSetModificationFile) = Me.XmlHelper.getObjectsFromXml(Of clsParameterSetModificationFile)(xmlPSModificationFile, "ldpsmod", False)

                    ' The first ldpsmod element is the file header. A file without one is
                    ' incompatible.
                    If lstParameterSetModificationFile Is Nothing OrElse lstParameterSetModificationFile.Count < 1 Then
                        eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                    End If

                    If eRet = 0 Then
                        oParamSetModificationFile = lstParameterSetModificationFile(0)

                        ' The modification parameters are selected from the same document in
                        ' relation to the file type.
                        Dim lstParamSetModificationParameter As List(Of clsParameterSetModificationParameter) = _
                            oStore.select(Of clsParameterSetModificationParameter, clsParameterSetModificationFile) _
                                (False, xmlPSModificationFile)

                        ' A header without any parameters returns DATA_NOT_AVAILABLE. The out
                        ' parameter then holds the header with no FilePath and no parameter list.
                        If lstParamSetModificationParameter Is Nothing OrElse lstParamSetModificationParameter.Count < 1 Then
                            eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
                        Else
                            ' FilePath and the parameter list are set only on full success. A set
                            ' FilePath therefore marks a completely loaded modification file.
                            oParamSetModificationFile.FilePath = New SFilePath(strPath)
                            oParamSetModificationFile.ParameterModificationParameterList = lstParamSetModificationParameter
                        End If
                    End If
                Catch ex As Exception
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End Try
            End If

            Return eRet
        End Function
#End Region
#Region " ldc "
        ''' <summary>
        ''' Loads a Config File.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadZippedConfigFile(ByRef oConfig As clsConfig, ByVal strPath As String) As enCommunicationErrors

            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlConfigFile As New Xml.XmlDocument
            xmlConfigFile.XmlResolver = Nothing
            Dim strConfigData As String = String.Empty

            ' oConfig is replaced before reading, so a failed read returns an empty clsConfig
            ' rather than the caller's object.
            oConfig = New clsConfig()
            ' info.xml carries the metadata of the container. The two binary entries are extracted
            ' further down.
            eRet = clsFileTypes.loadZipFileToString(strConfigData, strPath, "info.xml")

            If eRet = enCommunicationErrors.OK Then
                Try
                    xmlConfigFile.LoadXml(strConfigData)
                Catch ex As Exception
                    ' Malformed info.xml returns immediately with the empty config created above.
                    Return enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End Try
                Dim oStore As New clsXMLStore(SessionData, xmlConfigFile)
                '-------------------------------------------------------------------------------------------------------
                Dim lstConfig As List(Of clsConfig) = Me.XmlHelper.getObjectsFromXml(Of clsConfig)(xmlConfigFile, "", False)

                ' The first config element in info.xml describes the container. A file without one
                ' is incompatible.
                If lstConfig Is Nothing OrElse lstConfig.Count < 1 Then
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                Else
                    'set configuration of config element
                    oConfig = lstConfig(0)
                    ' ConfigData is created fresh with ID -1 before the binaries are attached.
                    ' Nothing read from info.xml supplies it.
                    oConfig.ConfigData = New clsConfigData()
                    oConfig.ConfigData.ID = -1
                    'set binaries
                    Dim btData() As Byte = New Byte() {}
                    ' The parameterConfig.lcf entry is copied as raw bytes, so it stays an archive
                    ' of its own. getConfigXmlDocument later unpacks parameterConfig.xml from it.
                    If clsFileTypes.extractThisFile(strPath, "parameterConfig.lcf", btData) Then
                        oConfig.ConfigData.ParameterConfig = btData
                    Else
                        eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                    End If
                    'set help file
                    If eRet = enCommunicationErrors.OK Then
                        ' The help entry is tried only after the config entry succeeded. A missing
                        ' help entry also makes the whole container incompatible, with
                        ' ParameterConfig already set.
                        If clsFileTypes.extractThisFile(strPath, "parameterHelp.lcf", btData) Then
                            oConfig.ConfigData.ParameterHelp = btData
                        Else
                            eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                        End If
                    End If
                End If
            End If
            Return eRet
        End Function
        Public Function saveZippedConfigFile(oConfig As clsConfig) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            ' The three entries mirror exactly what loadZippedConfigFile reads back. The target is
            ' the startup folder joined with oConfig.FileName, and ConfigData must not be Nothing.
            Dim strXML As String = oConfig.toXML()
            'helper class
            If clsFileTypes.createZip(New List(Of clsFileTypes.SZipFileData)(New clsFileTypes.SZipFileData() {New clsFileTypes.SZipFileData("info.xml", clsConvert.convertStringToByteArray(strXML)), New clsFileTypes.SZipFileData("parameterConfig.lcf", oConfig.ConfigData.ParameterConfig), New clsFileTypes.SZipFileData("parameterHelp.lcf", oConfig.ConfigData.ParameterHelp)}), clsSysInfo.getStartupPath(True) & oConfig.FileName, 5) Then
                eRet = enCommunicationErrors.OK
            Else
                eRet = enCommunicationErrors.FILE_SAVE_ERROR
            End If
            Return eRet
        End Function
#End Region
#Region " ldd "
        ''' <summary>
        ''' This function loads a diagnosis file.
        ''' </summary>
        ''' <param name="strPath">Path of File</param>
        ''' <param name="oDiagnosisData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadLDDDiagnosisFile(ByVal strPath As String, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
            ' A new diagnosis object bound to the session is handed out first, so the caller never
            ' gets Nothing.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlDiagnosisFile As New Xml.XmlDocument
            xmlDiagnosisFile.XmlResolver = Nothing
            Dim strDataDiagnosisFile As String = String.Empty

            oDiagnosisData = New clsDiagnosisDataFile(SessionData)

            eRet = clsFileTypes.loadZipFileToString(strDataDiagnosisFile, strPath, "parameterDiagnosis.xml")
            If eRet = 0 Then
                Try
                    ' Malformed XML returns GENERAL_ERROR here. This code differs from the other
                    ' loaders, which use FILE_INCOMPATIBLE_ERROR for this case.
                    xmlDiagnosisFile.LoadXml(strDataDiagnosisFile)
                Catch ex As Exception
                    Return enCommunicationErrors.GENERAL_ERROR
                End Try

                Dim oStore As New clsXMLStore(SessionData, xmlDiagnosisFile)
                '-------------------------------------------------------------------------------------------------------
                Dim lstDiagnosisFile As List(Of clsDiagnosisDataFile) = Me.XmlHelper.getObjectsFromXml(Of clsDiagnosisDataFile)(xmlDiagnosisFile, "lddiag", False)

                ' The lddiag element is the file header, and without it the file is incompatible.
                If lstDiagnosisFile Is Nothing OrElse lstDiagnosisFile.Count < 1 Then
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If

                If eRet = 0 Then
                    Try
                        oDiagnosisData = lstDiagnosisFile(0)
                        ' Controlbox info and fault rows are required. An exception while
                        ' selecting them makes the file incompatible.
                        Dim lstDiagnosisCBInfoData As List(Of clsDiagnosisCBInfoData) = oStore.select(Of clsDiagnosisCBInfoData, clsDiagnosisDataFile)(False, False, xmlDiagnosisFile, oDiagnosisData, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                        Dim lstDiagnosisFaultsData As List(Of clsDiagnosisFaultsData) = oStore.select(Of clsDiagnosisFaultsData, clsDiagnosisDataFile)(False, False, xmlDiagnosisFile, oDiagnosisData, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                        oDiagnosisData.DiagnosisCBInfoDataList = lstDiagnosisCBInfoData
                        oDiagnosisData.DiagnosisFaultsDataList = lstDiagnosisFaultsData
                    Catch ex As Exception
                        Return enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                    End Try
                    Try
                        ' The extended parameter revisions are optional. When selecting them
                        ' fails, the property is left as it was and the load still succeeds.
                        Dim lstDiagnosisExtendedParameterConfigRev As List(Of clsDiagnosisExtendedParameterConfigRev) = oStore.select(Of clsDiagnosisExtendedParameterConfigRev, clsDiagnosisDataFile)(False, False, xmlDiagnosisFile, oDiagnosisData, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                        oDiagnosisData.ExtendedParameterConfigRevList = lstDiagnosisExtendedParameterConfigRev
                    Catch ex As Exception
                        'Nothing to load because it is a old file
                    End Try
                End If
            End If

            Return eRet
        End Function

        ''' <summary>
        ''' This function saves a List of clsDiagnosisDataFiles to one single zip directory. The filenames are declared by the given filepath +iterating number
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <param name="lstDiagnosisData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function saveLDDDiagnosisFile(ByVal strPath As String, ByVal lstDiagnosisData As List(Of clsDiagnosisDataFile)) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' A Nothing list returns DATA_NOT_AVAILABLE. An empty list still reaches createZip,
            ' with no entries.
            If Not lstDiagnosisData Is Nothing Then
                Dim lstDataFiles As New List(Of clsFileTypes.SZipFileData)
                Dim intCounter As Integer = 0
                '---------Data-Config
                For Each oDiagnosisData As clsDiagnosisDataFile In lstDiagnosisData
                    Dim strXmlData As String = oDiagnosisData.toXML()
                    Dim btCompressedData() As Byte = New Byte() {}
                    ' Each item becomes its own inner archive named after the target file plus an
                    ' index. For example, with strPath "C:\out\diag.zip" and two items, the
                    ' entries are "diag[0].ldd" and "diag[1].ldd".
                    Dim strFilename As String = IO.Path.GetFileNameWithoutExtension(strPath) & String.Format("[{0}]", intCounter) & ".ldd"

                    ' Each inner archive is built in memory and then added as a byte entry to the
                    ' outer archive written at strPath.
                    clsFileTypes.saveStringToZipFileMemory(strXmlData, strFilename, "parameterDiagnosis.xml", btCompressedData)
                    lstDataFiles.Add(New clsFileTypes.SZipFileData(strFilename, btCompressedData))
                    intCounter += 1
                Next
                ' FILE_SAVE_ERROR is the only failure reported for the outer archive. Building the
                ' inner archives does not change eRet.
                If Not clsFileTypes.createZip(lstDataFiles, strPath, 5) Then
                    eRet = enCommunicationErrors.FILE_SAVE_ERROR
                End If
            Else
                eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
            End If

            Return eRet
        End Function

        ''' <summary>
        ''' This function saves the clsDiagnosisDataFile to a single file given by given filepath
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <param name="oDiagnosisData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function saveLDDDiagnosisFile(ByVal strPath As String, ByVal oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
            ' Writes one diagnosis object as a single archive with the entry name that
            ' loadLDDDiagnosisFile expects. Nothing yields DATA_NOT_AVAILABLE.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            If Not oDiagnosisData Is Nothing Then
                eRet = clsFileTypes.saveStringToZipFile(oDiagnosisData.toXML, strPath, "parameterDiagnosis.xml")
            Else
                eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
            End If

            Return eRet
        End Function
#End Region
#Region " dorterio "
        ''' <summary>
        ''' This function loads a differential parameter file for LOGICdrive.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadDORTERIODifferentialParameterFile(ByVal strPath As String, _
                                                         oController As IPSCreator, _
                                                         ByRef oDifferentialParameterFile As clsFWRevisionComparer.clsDifferentialParameterFile) As enCommunicationErrors
            ' The ByRef result is assigned only at the very end, after every lookup succeeded. On
            ' any failure the caller's variable is left as passed.
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlDifferentialParameterFile As New Xml.XmlDocument
            xmlDifferentialParameterFile.XmlResolver = Nothing
            Dim strDataDifferentialParameterFile As String = String.Empty

            Dim lstComparerElementCollection As New List(Of clsFWRevisionComparerAbstract.clsComparerElement)

            ' The differential data comes from the parameterDifferential.xml entry. A non-zero zip
            ' result is returned unchanged.
            eRet = clsFileTypes.loadZipFileToString(strDataDifferentialParameterFile, strPath, "parameterDifferential.xml")
            If eRet = 0 Then
                Try
                    ' A parse failure sets FILE_INCOMPATIBLE_ERROR, and the following If then
                    ' skips all further reading.
                    xmlDifferentialParameterFile.LoadXml(strDataDifferentialParameterFile)
                Catch ex As Exception
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End Try
                '-------------------------------------------------------------------------------------------------------
                If eRet = 0 Then
                    '-------------------------------------------------------------------------------------------------------
                    Dim oReadAttrList As New List(Of String)
                    ' These header attributes of the lddiff element identify the controlbox,
                    ' branding and the source and target firmware. Later code reads some of them
                    ' with a ContainsKey guard and others by direct index.
                    oReadAttrList.Add("FILEVERSION")
                    oReadAttrList.Add("FK_ControlboxID")
                    oReadAttrList.Add("ControlboxType")
                    oReadAttrList.Add("Branding")
                    oReadAttrList.Add("Override_Branding")
                    oReadAttrList.Add("FK_FirmwareID_Source")
                    oReadAttrList.Add("Revision_Source")
                    oReadAttrList.Add("ConfigRevision_Source")
                    oReadAttrList.Add("FK_FirmwareID_Target")
                    oReadAttrList.Add("Revision_Target")
                    oReadAttrList.Add("ConfigRevision_Target")
                    Dim dictAttributes As Dictionary(Of String, String) = clsXmlHelper.getAttributes(xmlDifferentialParameterFile, oReadAttrList, "DifferentialParameterFile", "lddiff")
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstHeaders As New List(Of clsFWRevisionComparerAbstract.clsHeader)
                    ' Header rows are initialised from the HeaderCollection section and later
                    ' become the header array of the result.
                    For Each xDifferentialHeaderElement As XmlNode In clsXmlHelper.getNodeList(xmlDifferentialParameterFile, clsXmlHelper.getTableNameFromObjType(GetType(clsFWRevisionComparerAbstract.clsHeader)), "HeaderCollection", Nothing)
                        lstHeaders.Add(XmlHelper.initObject(Of clsFWRevisionComparerAbstract.clsHeader)(xDifferentialHeaderElement, True))
                    Next
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstCompareElements As New List(Of clsFWRevisionComparerAbstract.clsComparerElement)
                    ' The element counter restarts per comparer element and indexes attribute
                    ' lookups inside that element. The row counter is never reset, because
                    ' getAttribute indexes all EDGVDataRowDataElement nodes of the document. For
                    ' example, if element 0 has three rows, element 1's first row is index 3.
                    Dim intComponentDataCounter As Integer = 0
                    Dim intComponentDataRowDataCounter As Integer = 0
                    ' Exceptions inside this element loop, such as a duplicate Counter, are not
                    ' caught in this method and reach the caller. Only the conversion section and
                    ' the firmware section below have their own catch blocks.
                    For Each xDifferentialElement As XmlNode In clsXmlHelper.getNodeList(xmlDifferentialParameterFile, clsXmlHelper.getTableNameFromObjType(GetType(clsFWRevisionComparerAbstract.clsComparerElement)), "ComparerCollection", Nothing)
                        Dim oNewComparerElement As clsFWRevisionComparerAbstract.clsComparerElement = XmlHelper.initObject(Of clsFWRevisionComparerAbstract.clsComparerElement)(xDifferentialElement, True)
                        ' The element is flagged to use the row data stored in the file instead of
                        ' regenerating it.
                        oNewComparerElement.UseStoredDataRowDataSection = True

                        ' The common parameter definition is looked up by id. If the session does
                        ' not know it, the element keeps whatever value was read from the file.
                        Dim oPCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(oNewComparerElement.PCCommonID)
                        If Not oPCParamCommon Is Nothing Then
                            oNewComparerElement.PCParamCommon = oPCParamCommon
                        End If

                        Dim dictSourceParameter As New Dictionary(Of Integer, clsFirmwareParameterGeneric)
                        Dim dictTargetParameter As New Dictionary(Of Integer, clsFirmwareParameterGeneric)

                        Dim dictComparerElementDataSection As New Dictionary(Of Integer, String)
                        Dim strDataRowDataSection As String() = {}


                        'Data (Source/Current/Actual ...)
                        Dim intArraySize As Integer = 0
                        Dim intArraySizeX As Integer = 0
                        Dim intArraySizeY As Integer = 0

                        Dim intTargetArraySize As Integer = 0
                        Dim intTargetArraySizeX As Integer = 0
                        Dim intTargetArraySizeY As Integer = 0


                        ' Child nodes are dispatched by name into Source, Target and row-data
                        ' sections. Unrecognised children are ignored.
                        For Each xDifferentialElementData As XmlNode In xDifferentialElement.ChildNodes
                            If xDifferentialElementData.Name = "Source" Then
                                Dim intParameterCount As Integer = 0
                                For Each xParameterElement As XmlNode In xDifferentialElementData.ChildNodes
                                    ' Attributes are addressed by element index and by the
                                    ' parameter's position within Source. Counter becomes the
                                    ' dictionary key, and the array sizes define the shape of the
                                    ' generic parameter.
                                    Dim intID As Integer = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "Counter", "ComparerElementData", "Source", intComponentDataCounter, intParameterCount)
                                    intArraySize = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "ArraySize", "ComparerElementData", "Source", intComponentDataCounter, intParameterCount)
                                    intArraySizeX = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "ArraySize_X", "ComparerElementData", "Source", intComponentDataCounter, intParameterCount)
                                    intArraySizeY = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "ArraySize_Y", "ComparerElementData", "Source", intComponentDataCounter, intParameterCount)
                                    Dim oFirmwareParameterGeneric As New clsFirmwareParameterGeneric(intArraySize, intArraySizeX, intArraySizeY)
                                    For Each xParameterDetailElement As XmlNode In xParameterElement.ChildNodes
                                        ' Each detail inherits the value type of the common
                                        ' definition when one was resolved. Details then fill the
                                        ' generic parameter through addParameterSetDetail3D.
                                        Dim oParameterSetDetail As clsParameterSetDetail = XmlHelper.initObject(Of clsParameterSetDetail)(xParameterDetailElement, False)
                                        If Not oNewComparerElement.PCParamCommon Is Nothing Then
                                            oParameterSetDetail.PCValueType = oNewComparerElement.PCParamCommon.ParameterType_Type
                                        End If
                                        oFirmwareParameterGeneric.addParameterSetDetail3D(oParameterSetDetail)
                                        ' The ids are copied from the first detail while
                                        ' PCParameterCommonID is not positive. Once a detail
                                        ' supplies a positive id, later details no longer
                                        ' overwrite it.
                                        If oFirmwareParameterGeneric.PCParameterCommonID <= 0 Then
                                            oFirmwareParameterGeneric.PCParameterCommonID = oParameterSetDetail.FK_Parameter_defID
                                            oFirmwareParameterGeneric.FWParameterCommonID = oParameterSetDetail.FK_F_ParameterID
                                        End If
                                    Next
                                    dictSourceParameter.Add(intID, oFirmwareParameterGeneric)
                                    intParameterCount += 1
                                Next
                            ElseIf xDifferentialElementData.Name = "Target" Then
                                Dim intParameterCount As Integer = 0
                                For Each xParameterElement As XmlNode In xDifferentialElementData.ChildNodes
                                    ' Target parameters follow the same pattern as Source but
                                    ' address the Target section. The two sections are kept in
                                    ' separate dictionaries.
                                    Dim intTargetID As Integer = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "Counter", "ComparerElementData", "Target", intComponentDataCounter, intParameterCount)
                                    intTargetArraySize = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "ArraySize", "ComparerElementData", "Target", intComponentDataCounter, intParameterCount)
                                    intTargetArraySizeX = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "ArraySize_X", "ComparerElementData", "Target", intComponentDataCounter, intParameterCount)
                                    intTargetArraySizeY = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "ArraySize_Y", "ComparerElementData", "Target", intComponentDataCounter, intParameterCount)
                                    Dim oFirmwareParameterGeneric As New clsFirmwareParameterGeneric(intTargetArraySize, intTargetArraySizeX, intTargetArraySizeY)
                                    For Each xParameterDetailElement As XmlNode In xParameterElement.ChildNodes
                                        Dim oParameterSetDetail As clsParameterSetDetail = XmlHelper.initObject(Of clsParameterSetDetail)(xParameterDetailElement, False)
                                        If Not oNewComparerElement.PCParamCommon Is Nothing Then
                                            oParameterSetDetail.PCValueType = oNewComparerElement.PCParamCommon.ParameterType_Type
                                        End If
                                        oFirmwareParameterGeneric.addParameterSetDetail3D(oParameterSetDetail)
                                        If oFirmwareParameterGeneric.PCParameterCommonID <= 0 Then
                                            oFirmwareParameterGeneric.PCParameterCommonID = oParameterSetDetail.FK_Parameter_defID
                                            oFirmwareParameterGeneric.FWParameterCommonID = oParameterSetDetail.FK_F_ParameterID
                                        End If
                                    Next
                                    dictTargetParameter.Add(intTargetID, oFirmwareParameterGeneric)
                                    intParameterCount += 1
                                Next
                            ElseIf xDifferentialElementData.Name = "EDGVDataRowDataSection" Then

                                Dim intParameterCount As Integer = 0
                                For Each xDifferentialElementDataRowData As XmlNode In xDifferentialElementData.ChildNodes
                                    ' Each row's Counter and Value are read by the document-wide
                                    ' row index. A repeated Counter makes Add throw.
                                    Dim intRowDataID As Integer = clsXmlHelper.getAttribute(xmlDifferentialParameterFile, "Counter", "EDGVDataRowDataElement", "EDGVDataRowDataSection", intComponentDataRowDataCounter)
                                    Dim strDataPC As String = clsXmlHelper.getAttribute(xmlDifferentialParameterFile, "Value", "EDGVDataRowDataElement", "EDGVDataRowDataSection", intComponentDataRowDataCounter)

                                    dictComparerElementDataSection.Add(intRowDataID, strDataPC)
                                    intParameterCount += 1
                                    intComponentDataRowDataCounter += 1
                                Next
                                ' The row values are copied into an array sized to the row count.
                                ' An empty section gives New String(-1) {}, which is a zero-length
                                ' array.
                                strDataRowDataSection = New String(dictComparerElementDataSection.Count - 1) {}
                                dictComparerElementDataSection.Values.CopyTo(strDataRowDataSection, 0)
                            End If
                        Next

                        ' An element without a row-data section keeps the empty array from its
                        ' declaration.
                        oNewComparerElement.EDGVDataRowDataSection = strDataRowDataSection

                        '-------------------------------------------------------------------------------------------------------
                        Dim lstSourceParameter As New List(Of clsFirmwareParameterGeneric)
                        ' Source and Target parameters are handed to the element as lists built
                        ' from the dictionary values.
                        lstSourceParameter.AddRange(dictSourceParameter.Values)
                        oNewComparerElement.FWParamGenericPC_Src_List = lstSourceParameter

                        Dim lstTargetParameter As New List(Of clsFirmwareParameterGeneric)
                        lstTargetParameter.AddRange(dictTargetParameter.Values)
                        oNewComparerElement.FWParamGenericPC_Tgt_List = lstTargetParameter

                        'Add DiffSet to ComparerComponent
                        lstCompareElements.Add(oNewComparerElement)
                        ' The counter advances once per comparer element. getAttributeComplex
                        ' calls for the next element then address the right node.
                        intComponentDataCounter += 1
                    Next
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstConversionFormulas As New List(Of clsConversionFormula)
                    Dim intConversionCounter As Integer = 0

                    ' Conversion formulas are optional. An exception ends the loop silently and
                    ' keeps the formulas parsed so far.
                    Try
                        For Each xConversion As XmlNode In clsXmlHelper.getNodeList(xmlDifferentialParameterFile, clsXmlHelper.getTableNameFromObjType(GetType(clsConversionFormula)), "Conversion", Nothing)
                            Dim oConversionFormula As clsConversionFormula = XmlHelper.initObject(Of clsConversionFormula)(xConversion, True)

                            ' The target parameter definition is attached only when the session
                            ' knows its id.
                            Dim oTargetPCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(oConversionFormula.TargetParameterPCCommonID)
                            If Not oTargetPCParamCommon Is Nothing Then
                                oConversionFormula.TargetParameter = oTargetPCParamCommon
                            End If

                            Dim lstSourcePCParamCommon As New List(Of clsPCParamCommon)
                            Dim intSourceParameterCounter As Integer = 0

                            For Each xConversionNode As XmlNode In xConversion.ChildNodes
                                If xConversionNode.Name = "SourceParameter" Then
                                    For Each xSourceParameter As XmlNode In xConversionNode.ChildNodes
                                        ' Source parameter ids are resolved through the session.
                                        ' Unknown ids are dropped, so the source list can be
                                        ' shorter than the file's list.
                                        Dim intSourcePCParamCommonID As Integer = clsXmlHelper.getAttributeComplex(xmlDifferentialParameterFile, "ID", "Parameter", "SourceParameter", intConversionCounter, intSourceParameterCounter)
                                        Dim oSourcePCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(intSourcePCParamCommonID)
                                        If Not oSourcePCParamCommon Is Nothing Then
                                            lstSourcePCParamCommon.Add(oSourcePCParamCommon)
                                        End If

                                        intSourceParameterCounter += 1
                                    Next
                                End If
                            Next
                            oConversionFormula.SourceParameter = lstSourcePCParamCommon
                            lstConversionFormulas.Add(oConversionFormula)

                            intConversionCounter += 1
                        Next
                    Catch ex As Exception

                    End Try

                    '----------------
                    Dim oVersion As New Version("0.0.0")
                    Try
                        ' FILEVERSION is parsed with System.Version. When it is missing, or not a
                        ' valid version string, 0.0.0 is used.
                        If dictAttributes.ContainsKey("FILEVERSION") AndAlso Not dictAttributes("FILEVERSION") Is Nothing Then
                            oVersion = New Version(dictAttributes("FILEVERSION"))
                        End If
                    Catch ex As Exception
                        oVersion = New Version("0.0.0")
                    End Try

                    'Const CB -> bestimmten aus dorterio-Datei
                    Try
                        Dim oCB As clsControlbox = Nothing
                        ' The controlbox type takes precedence over the id. The attribute strings
                        ' are converted implicitly to enum and integer. A non-numeric value throws
                        ' and ends in FILE_INCOMPATIBLE_ERROR.
                        If dictAttributes.ContainsKey("ControlboxType") AndAlso Not dictAttributes("ControlboxType") Is Nothing Then
                            Dim oCBTypeEn As EnumDevice = dictAttributes("ControlboxType")
                            oCB = SessionData.getControlbox(oCBTypeEn, False)
                        ElseIf dictAttributes.ContainsKey("FK_ControlboxID") AndAlso Not dictAttributes("FK_ControlboxID") Is Nothing Then
                            Dim oCBID As Integer = dictAttributes("FK_ControlboxID")
                            oCB = Me.SessionData.getControlbox(oCBID, False)
                        End If
                        ' When the session does not know the controlbox but the file names its
                        ' type, a minimal clsControlbox is built from type and id. A missing
                        ' FK_ControlboxID then throws and ends as incompatible.
                        If oCB Is Nothing AndAlso _
                            dictAttributes.ContainsKey("ControlboxType") AndAlso Not dictAttributes("ControlboxType") Is Nothing Then
                            'create cb
                            Dim oCBTypeEn As EnumDevice = dictAttributes("ControlboxType")
                            Dim intCBID As Integer = dictAttributes("FK_ControlboxID")
                            oCB = New clsControlbox
                            oCB.ID = intCBID
                            oCB.DeviceTypeEn = oCBTypeEn
                        End If

                        ' Without a type or a resolvable id, the file cannot be bound to a
                        ' controlbox.
                        If oCB Is Nothing Then
                            Return enCommunicationErrors.CONTROLBOX_TYPE_NOT_SUPPORTED
                        End If

                        ' Controlbox dependencies must be loaded before firmware can be looked up
                        ' for it. A failure here is reported as an unsupported controlbox type.
                        If Not oCB Is Nothing AndAlso Not oCB.DependenciesLoaded Then
                            Try
                                oController.readCBDependencies(oCB)
                            Catch ex As Exception
                                Return enCommunicationErrors.CONTROLBOX_TYPE_NOT_SUPPORTED
                            End Try
                        End If

                        Dim oFirmwareSrc As clsFirmware = Nothing
                        ' These keys are read by direct index, so a missing key throws and ends in
                        ' FILE_INCOMPATIBLE_ERROR. The firmware is looked up only by its config
                        ' revision.
                        Dim intFWIDSource As Integer = dictAttributes("FK_FirmwareID_Source")
                        Dim strFWRevisionSource As String = dictAttributes("Revision_Source")
                        Dim strFWConfigRevisionSource As String = dictAttributes("ConfigRevision_Source")
                        ' The source firmware must be available for this controlbox at the stated
                        ' config revision. Otherwise the result is FIRMWARE_REV_NOT_SUPPORTED.
                        If Me.SessionData.isFirmwareAvailable(oCB, strFWConfigRevisionSource, True) Then
                            oFirmwareSrc = Me.SessionData.getFirmware(oCB, strFWConfigRevisionSource, True)
                        Else
                            Return enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        End If

                        If oFirmwareSrc Is Nothing Then
                            Return enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        End If

                        Try
                            ' Source firmware dependencies are loaded on demand through the
                            ' controller. A failure there is also reported as an unsupported
                            ' firmware revision.
                            If Not oFirmwareSrc.DependenciesLoaded Then
                                oController.readFWDependencies(oFirmwareSrc)
                            End If
                        Catch ex As Exception
                            Return enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        End Try

                        Dim oFirmwareTgt As clsFirmware = Nothing
                        ' The target firmware goes through the same availability check and
                        ' dependency loading as the source firmware.
                        Dim intFWIDTarget As Integer = dictAttributes("FK_FirmwareID_Target")
                        Dim strFWRevisionTarget As String = dictAttributes("Revision_Target")
                        Dim strFWConfigRevisionTarget As String = dictAttributes("ConfigRevision_Target")
                        If Me.SessionData.isFirmwareAvailable(oCB, strFWConfigRevisionTarget, True) Then
                            oFirmwareTgt = Me.SessionData.getFirmware(oCB, strFWConfigRevisionTarget, True)
                        Else
                            Return enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        End If

                        If oFirmwareTgt Is Nothing Then
                            Return enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        End If

                        Try
                            If Not oFirmwareTgt.DependenciesLoaded Then
                                oController.readFWDependencies(oFirmwareTgt)
                            End If
                        Catch ex As Exception
                            Return enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        End Try

                        ' Branding and the override flag are optional. Both are reset together, so
                        ' an unparsable Override_Branding also discards a valid Branding value.
                        Dim intBranding As Integer = 255
                        Dim bOverrideBranding As Boolean = False
                        Try
                            intBranding = dictAttributes("Branding")
                            bOverrideBranding = dictAttributes("Override_Branding")
                        Catch ex As Exception
                            intBranding = 255
                            bOverrideBranding = False
                        End Try

                        ' The result object is built only after controlbox, source firmware and
                        ' target firmware were all resolved. It receives every section parsed
                        ' above.
                        oDifferentialParameterFile = New clsFWRevisionComparer.clsDifferentialParameterFile(Me.SessionData)
                        oDifferentialParameterFile.FileVersion = oVersion
                        oDifferentialParameterFile.Controlbox = oCB
                        oDifferentialParameterFile.SourceFW = oFirmwareSrc
                        oDifferentialParameterFile.TargetFW = oFirmwareTgt
                        oDifferentialParameterFile.OverrideBranding = intBranding
                        oDifferentialParameterFile.DoOverrideBranding = bOverrideBranding

                        oDifferentialParameterFile.HeaderElements = lstHeaders.ToArray()
                        oDifferentialParameterFile.ComparerElementCollection = lstCompareElements
                        oDifferentialParameterFile.ConversionFormula = lstConversionFormulas

                        ' LoadedDiffFile marks that the comparer data came from a file and was not
                        ' computed.
                        oDifferentialParameterFile.LoadedDiffFile = True
                    Catch
                        ' Any other exception in the firmware and assembly section becomes
                        ' FILE_INCOMPATIBLE_ERROR.
                        eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                    End Try
                End If
            End If

            Return eRet
        End Function

        ''' <summary>
        ''' saves a clsFWRevisionComparer to file
        ''' </summary>
        ''' <param name="strPath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function saveDORTERIODifferentialParameterFile(ByVal strPath As String, oFWRevComparer As clsFWRevisionComparer) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' The comparer's XML becomes the parameterDifferential.xml entry that
            ' loadDORTERIODifferentialParameterFile reads. Nothing yields DATA_NOT_AVAILABLE.
            If Not oFWRevComparer Is Nothing Then
                eRet = clsFileTypes.saveStringToZipFile(oFWRevComparer.toXML, strPath, "parameterDifferential.xml")
            Else
                eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
            End If

            Return eRet
        End Function

#End Region
#Region " license, keys, app state "
        ''' <summary>
        ''' This function loads the License-File for LOGICtool. This is a File what includes the availability of Softwares features. It could have rights or a time restriction.
        ''' </summary>
        ''' <param name="oSoftwareActivation">Container with Informations of License File. The date of the file will be readed and saved in the container</param>
        ''' <param name="oAppMode">What product is going to be loaded and handled</param>
        ''' <param name="bInternal">The purpose of this parameter is to read a different file if internal use of the LOGICdrive GUI is activated (easteregg)</param>
        ''' <param name="bTrust"></param>
        ''' <param name="bUseTPKCheck"></param>
        ''' <param name="strTPKH"></param>
        ''' <param name="strTPK"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadLicense(oSoftwareActivation As clsSoftwareActivation, _
                                    ByRef oAppMode As enLDProducts, _
                                    Optional ByVal bInternal As Boolean = False, _
                                    Optional ByVal bTrust As Boolean = False, _
                                    Optional ByVal bUseTPKCheck As Boolean = False, _
                                    Optional ByVal strTPKH As String = "", _
                                    Optional ByVal strTPK As String = "", _
                                    Optional bUseCTLightMode As Boolean = False) As Boolean
            ' Internal mode activates without reading any file. The light-mode flag additionally
            ' forces the product in both oAppMode and the activation. All other calls read the
            ' license file from the startup folder.
            If bInternal = True Then
                If bUseCTLightMode = True Then
                    oAppMode = enLDProducts.Controlbox_Light
                    Return loadInternalLicense(oSoftwareActivation, enLDProducts.Controlbox_Light)
                Else
                    Return loadInternalLicense(oSoftwareActivation, oAppMode)
                End If
            Else
                Return loadLicenseFile(oSoftwareActivation, oAppMode, bTrust, bUseTPKCheck, strTPKH, strTPK)
            End If
        End Function

        ''' <summary>
        ''' This function loads no license. for LOGICtool. This is a File what includes the availability of Softwares features. It could have rights or a time restriction.
        ''' </summary>
        ''' <param name="oCustomer">Selected Customer constant value from main form of CT...otherwise do use default</param>
        ''' <param name="oSoftwareActivation">Container with Informations of License File. The date of the file will be readed and saved in the container</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function loadAutoFlasherLicense(oCustomer As clsCustomer,
                                                oSoftwareActivation As clsSoftwareActivation) As Boolean
            ' The activation is filled without reading a file, using the customer key of the given
            ' customer. It always reports success.
            oSoftwareActivation.IsActivated = True
            oSoftwareActivation.ProductIDEn = enLDProducts.AutoFlasher
            oSoftwareActivation.CustomerKey = oCustomer.CustomerKey
            oSoftwareActivation.ProductKey = "NONE"
            oSoftwareActivation.ActivationKey = ""
            Return True
        End Function

        ''' <summary>
        ''' This function activates the internal license without reading a license file.
        ''' </summary>
        ''' <param name="oSoftwareActivation">Container with Informations of License File. The date of the file will be readed and saved in the container</param>
        ''' <param name="oAppProdMode">Used to load the license file with elements valid for a parameter mode. def.: equal GUI</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function loadInternalLicense(oSoftwareActivation As clsSoftwareActivation, _
                                             Optional ByVal oAppProdMode As enLDProducts = enLDProducts.All) As Boolean
            ' The activation is filled with fixed internal values and the requested product. It
            ' always reports success.
            oSoftwareActivation.IsActivated = True
            oSoftwareActivation.ProductIDEn = oAppProdMode
            oSoftwareActivation.CustomerKey = "FFFF"
            oSoftwareActivation.ProductKey = "ONLY FOR INTERNAL USE"
            oSoftwareActivation.ActivationKey = ""
            Return True
        End Function

        ''' <summary>
        ''' This function loads the License-File for LOGICdrive in mode of a extra given license file. This is a File what includes the availability of Softwares features. It could have rights or a time restriction.
        ''' </summary>
        ''' <param name="sLicenseFilePath"></param>
        ''' <param name="oSoftwareActivation">Container with Informations of License File. The date of the file will be readed and saved in the container</param>
        ''' <param name="oAppMode"></param>
        ''' <param name="bTrust">Trust the current file to identify the right hardware id</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function loadLicenseFile(ByVal sLicenseFilePath As String, oSoftwareActivation As clsSoftwareActivation,
                                        ByRef oAppMode As enLDProducts,
                                        Optional ByVal bTrust As Boolean = False) As Boolean
            Dim bNewFF As Boolean = True
            ' The file format follows the file name. A name ending in "ldl" (case-insensitive) is
            ' read as the old unencrypted format, and any other name as the new encrypted one.
            If sLicenseFilePath.ToLower.EndsWith("ldl".ToLower) Then
                bNewFF = False
            End If

            Return loadLicenseFile(oSoftwareActivation, sLicenseFilePath, oAppMode, bNewFF, bTrust)
        End Function

        ''' <summary>
        ''' This function loads the License-File for LOGICdrive ("license.ldl" or "license.ldc"). This is a File what includes the availability of Softwares features. It could have rights or a time restriction.
        ''' </summary>
        ''' <param name="oSoftwareActivation">Container with Informations of License File. The date of the file will be readed and saved in the container</param>
        ''' <param name="oAppMode">Used to load the license file with elements valid for a parameter mode. def.: equal GUI</param>
        ''' <param name="bTrust"></param>
        ''' <param name="bUseTPKCheck"></param>
        ''' <param name="strTPKH"></param>
        ''' <param name="strTPK"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function loadLicenseFile(oSoftwareActivation As clsSoftwareActivation,
                                         ByRef oAppMode As enLDProducts,
                                         Optional ByVal bTrust As Boolean = False,
                                         Optional ByVal bUseTPKCheck As Boolean = False,
                                         Optional ByVal strTPKH As String = "",
                                         Optional ByVal strTPK As String = "") As Boolean
            ' license.ldc in the startup folder takes precedence. license.ldl is read only when no
            ' .ldc file exists.
            If checkNewLicenseFileAvailable() = True Then
                Return loadLicenseFile(oSoftwareActivation, clsSysInfo.getStartupPath(True) & "license.ldc", oAppMode, True, bTrust, bUseTPKCheck, strTPKH, strTPK)
            Else
                Return loadLicenseFile(oSoftwareActivation, clsSysInfo.getStartupPath(True) & "license.ldl", oAppMode, False, bTrust, bUseTPKCheck, strTPKH, strTPK)
            End If
        End Function
        Private Function loadOldLicenseFile(oSoftwareActivation As clsSoftwareActivation,
                                         ByRef oAppMode As enLDProducts,
                                         Optional ByVal bTrust As Boolean = False) As Boolean
            ' This variant reads only the old license.ldl, with the TPK checks switched off.
            ' renewLicense uses it to migrate the file.
            Return loadLicenseFile(oSoftwareActivation, clsSysInfo.getStartupPath(True) & "license.ldl", _
                                   oAppMode, False, bTrust, False)
        End Function
        ''' <summary>
        ''' This function loads the License-File for LOGICtool. This is a File what includes the availability of Softwares features. It could have rights or a time restriction.
        ''' </summary>
        ''' <param name="oSoftwareActivation">Container with Informations of License File. The date of the file will be readed and saved in the container</param>
        ''' <param name="oAppMode">Used to load the license file with elements valid for a parameter mode. def.: equal GUI</param>
        ''' <param name="bNewFF"></param>
        ''' <param name="bTrust"></param>
        ''' <param name="bUseTPKCheck"></param>
        ''' <param name="strTPKH"></param>
        ''' <param name="strTPK"></param>
        ''' <param name="sLicenseFilePath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function loadLicenseFile(oSoftwareActivation As clsSoftwareActivation, ByVal sLicenseFilePath As String, _
                                         ByRef oAppMode As enLDProducts, _
                                         Optional ByVal bNewFF As Boolean = True, _
                                         Optional ByVal bTrust As Boolean = False, _
                                         Optional ByVal bUseTPKCheck As Boolean = False, _
                                         Optional ByVal strTPKH As String = "", _
                                         Optional ByVal strTPK As String = "") As Boolean
            Dim sLicenseFileData As String = ""
            Dim eRet As enCommunicationErrors = enCommunicationErrors.GENERAL_ERROR

            ' The new format stores license.xml encrypted with AES256. The old format is a plain
            ' zip entry.
            If bNewFF = True Then
                eRet = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.AES256, sLicenseFileData, sLicenseFilePath, "license.xml")
            Else
                eRet = clsFileTypes.loadZipFileToString(sLicenseFileData, sLicenseFilePath, "license.xml")
            End If
            ' When the archive cannot be read, False is returned and the activation object is left
            ' untouched.
            If eRet <> enCommunicationErrors.OK Then
                Return False
            End If

            Dim oXmlDoc As New XmlDocument()
            oXmlDoc.XmlResolver = Nothing
            ' LoadXml is not wrapped here, so malformed license XML throws to the caller.
            oXmlDoc.LoadXml(sLicenseFileData)
            ' Without the ApplicationLicenseFile root, the activation is marked inactive and False
            ' is returned.
            Dim oXmlNodeHead As XmlNode = oXmlDoc.SelectSingleNode("ApplicationLicenseFile")

            If oXmlNodeHead IsNot Nothing Then
                Dim oSingleNode As XmlNode
                oSingleNode = oXmlNodeHead.SelectSingleNode("HardwareID")
                If oSingleNode IsNot Nothing Then
                    Dim sLicHardwareID As String = oSingleNode.InnerText
                    ' "XXXX" marks that no local hardware id matches the file's license version.
                    ' The fallback checks below use that marker.
                    Dim sCompHardwareID As String = "XXXX"

                    Dim oLicenseActivationDate As DateTime = DateTime.Now

                    ' A missing or non-numeric LicenseVersion counts as version 0, which compares
                    ' against the old-format local id.
                    oSingleNode = oXmlNodeHead.SelectSingleNode("LicenseVersion")
                    If oSingleNode IsNot Nothing Then
                        Try
                            oSoftwareActivation.FileLicenseVersion = CInt(oSingleNode.InnerText)
                        Catch ex As Exception
                            oSoftwareActivation.FileLicenseVersion = 0
                        End Try
                    Else
                        oSoftwareActivation.FileLicenseVersion = 0
                    End If

                    ' The license version selects which local hardware id variant to compare with.
                    ' Versions outside 0 to 7 keep the marker.
                    Select Case oSoftwareActivation.FileLicenseVersion
                        Case 7 'not used
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_V7.ToString()
                        Case 6 'not used
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_V6.ToString()
                        Case 5
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_V5.ToString()
                        Case 4
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_V4.ToString()
                        Case 3
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_V3.ToString()
                        Case 2
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_V2.ToString()
                        Case 1
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_V1.ToString()
                        Case 0
                            sCompHardwareID = oSoftwareActivation.LocalHardwareID_OldFormat.ToString()
                        Case Else
                            sCompHardwareID = "XXXX"
                    End Select

                    ' Trust accepts any hardware. Otherwise the id must equal the variant chosen
                    ' for the version. For an unrecognised version, a match with any variant is
                    ' accepted; for example, a version 9 file whose id equals LocalHardwareID_V3
                    ' passes.
                    Dim bHardwareOK As Boolean = False
                    If bTrust = True Then
                        bHardwareOK = True
                    ElseIf sLicHardwareID = sCompHardwareID Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_V7.ToString() Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_V6.ToString() Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_V5.ToString() Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_V4.ToString() Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_V3.ToString() Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_V2.ToString() Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_V1.ToString() Then
                        bHardwareOK = True
                    ElseIf sCompHardwareID = "XXXX" AndAlso sLicHardwareID = oSoftwareActivation.LocalHardwareID_OldFormat.ToString() Then
                        bHardwareOK = True
                    Else
                        bHardwareOK = False
                    End If 'wenn Trust

                    If bHardwareOK = False Then
                        ' For license versions 5 to 7, a hardware mismatch can still pass through
                        ' the Finger value checked by checkFinger. Errors in that check are
                        ' ignored, leaving the mismatch in place.
                        If oSoftwareActivation.FileLicenseVersion = 5 OrElse _
                            oSoftwareActivation.FileLicenseVersion = 6 OrElse _
                            oSoftwareActivation.FileLicenseVersion = 7 Then
                            Try
                                oSingleNode = oXmlNodeHead.SelectSingleNode("Finger")
                                If oSingleNode IsNot Nothing Then
                                    Dim sLicFinger As String = oSingleNode.InnerText
                                    bHardwareOK = oSoftwareActivation.checkFinger(oSoftwareActivation.FileLicenseVersion, sLicFinger)
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    ' The hash check accepts the file when strTPKH equals the MD5 hash of the
                    ' customer key followed by the product id in hexadecimal. A ProductID of 26
                    ' contributes "1A". A non-numeric ProductID contributes "ERR", and missing
                    ' nodes contribute "NONE" and "N/A".
                    If bHardwareOK = False And bUseTPKCheck = True Then 'kann auch direkt überladen...bisher dabei keine zeitliche modifizierung!!!
                        'old: Check TPK Hash (akzeptiert software key von CustomerKey und ProductID aus Kombi MD5gehasht*)
                        Try
                            If strTPKH <> "" Then
                                Dim sCustKey As String = "NONE"
                                Dim sProdID As String = "N/A"
                                oSingleNode = oXmlNodeHead.SelectSingleNode("CustomerKey")
                                If Not oSingleNode Is Nothing Then
                                    sCustKey = oSingleNode.InnerText
                                End If
                                oSingleNode = oXmlNodeHead.SelectSingleNode("ProductID")
                                If Not oSingleNode Is Nothing Then
                                    sProdID = oSingleNode.InnerText
                                    Try
                                        sProdID = CInt(sProdID).ToString("X")
                                    Catch ex As Exception
                                        sProdID = "ERR"
                                    End Try
                                End If
                                bHardwareOK = strTPKH.Equals(clsCryptor.getMD5Hash(sCustKey & sProdID))
                            End If
                        Catch ex As Exception
                            bHardwareOK = False
                        End Try
                    End If
                    ' The plain check splits strTPK into a four-character customer key and a
                    ' four-character product id. Both must equal the file values. For example,
                    ' "AB121A2C" matches CustomerKey "AB12" with ProductID 6700, whose hex form is
                    ' "1A2C". Because the hex form is not padded, only product ids from 4096 to
                    ' 65535 can match.
                    If bHardwareOK = False And bUseTPKCheck = True Then 'kann auch direkt überladen...bisher dabei keine zeitliche modifizierung!!!
                        'New CT 3.0.3+: Check (akzeptiert software key von CustomerKey und ProductID aus Kombi)
                        Try
                            If strTPK <> "" Then
                                If strTPK.Length >= 8 Then
                                    Dim sSTPKCustKey As String = strTPK.Substring(0, 4)
                                    Dim sSTPKProdID As String = strTPK.Substring(4, 4)

                                    Dim sCustKey As String = "NONE"
                                    Dim sProdID As String = "N/A"
                                    oSingleNode = oXmlNodeHead.SelectSingleNode("CustomerKey")
                                    If Not oSingleNode Is Nothing Then
                                        sCustKey = oSingleNode.InnerText
                                    End If
                                    oSingleNode = oXmlNodeHead.SelectSingleNode("ProductID")
                                    If Not oSingleNode Is Nothing Then
                                        sProdID = oSingleNode.InnerText
                                        Try
                                            sProdID = CInt(sProdID).ToString("X")
                                        Catch ex As Exception
                                            sProdID = "ERR"
                                        End Try
                                    End If
                                    bHardwareOK = sSTPKCustKey.Equals(sCustKey) AndAlso sSTPKProdID.Equals(sProdID)
                                End If
                            End If
                        Catch ex As Exception
                            bHardwareOK = False
                        End Try
                    End If

                    If bHardwareOK = True Then
                        'ok
                        oSingleNode = oXmlNodeHead.SelectSingleNode("CustomerKey")
                        ' With hardware accepted, the customer, product and activation keys are
                        ' copied from the file when present.
                        If oSingleNode IsNot Nothing Then
                            Dim sCustomerKey As String = oSingleNode.InnerText
                            oSoftwareActivation.CustomerKey = sCustomerKey
                        End If
                        oSingleNode = oXmlNodeHead.SelectSingleNode("ProductKey")
                        If oSingleNode IsNot Nothing Then
                            Dim sProductKey As String = oSingleNode.InnerText
                            oSoftwareActivation.ProductKey = sProductKey
                        End If
                        oSingleNode = oXmlNodeHead.SelectSingleNode("ActivationKey")
                        If oSingleNode IsNot Nothing Then
                            Dim sActivationKey As String = oSingleNode.InnerText
                            oSoftwareActivation.ActivationKey = sActivationKey
                        End If
                        oSingleNode = oXmlNodeHead.SelectSingleNode("RequestKey")
                        If oSingleNode IsNot Nothing Then
                            Dim sRequestKey As String = oSingleNode.InnerText
                        End If
                        oSingleNode = oXmlNodeHead.SelectSingleNode("ProductID")
                        If oSingleNode IsNot Nothing Then
                            Dim sProductID As String = oSingleNode.InnerText
                            '--- compat mode : 0- pc data, 1 -logicdrive data
                            Try
                                ' ProductID also sets the application mode. A non-numeric value
                                ' falls back to Controlbox_Light, and the activation's product
                                ' follows oAppMode.
                                oAppMode = CInt(sProductID)
                            Catch ex As Exception
                                oAppMode = enLDProducts.Controlbox_Light
                            End Try
                            oSoftwareActivation.ProductIDEn = oAppMode
                        End If

                        Dim sCustomerKeyFromProdKey As String = ""
                        Dim sProductIDFromProdKey As String = ""
                        ' The product key is decoded into a customer key and a product id. When
                        ' that check fails, approval is withdrawn only if neither decoded value
                        ' matches, with the product id compared in hexadecimal.
                        Dim bProdKeyHWCheck As Boolean = oSoftwareActivation.checkProductKey(oSoftwareActivation.ProductKey, _
                                                                                             sCustomerKeyFromProdKey, sProductIDFromProdKey)
                        If bProdKeyHWCheck = False Then
                            If sCustomerKeyFromProdKey.Equals(oSoftwareActivation.CustomerKey) = False And sProductIDFromProdKey.Equals(oSoftwareActivation.ProductID.ToString("X")) = False Then
                                bHardwareOK = False
                            End If
                        End If 'ProductKey-Check
                        ' IsActivated is only ever set to True here. A hardware or product-key
                        ' mismatch leaves it at its previous value.
                        If bHardwareOK = True Then
                            oSoftwareActivation.IsActivated = True
                        End If
                    End If
                    ' The activation date is read whether or not the file was accepted. A date
                    ' that cannot be parsed is ignored.
                    oSingleNode = oXmlNodeHead.SelectSingleNode("ActivationDate")
                    If oSingleNode IsNot Nothing Then
                        Try
                            Dim oDate As DateTime = CDate(oSingleNode.InnerText)
                            oSoftwareActivation.ActivationDate = oDate
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    ' A license without HardwareID is rejected outright and the activation is
                    ' marked inactive.
                    oSoftwareActivation.IsActivated = False
                    Return False
                End If
            Else
                oSoftwareActivation.IsActivated = False
                Return False
            End If

            ' At this point eRet is still the OK from the archive read, so any structurally
            ' complete file returns True. Callers must look at IsActivated to know whether the
            ' license was accepted.
            Return eRet = enCommunicationErrors.OK
        End Function
#Region " license file handling "
        ''' <summary>
        ''' functions checks if old "license.ldl" file and renames it. Internally activated with flag (sFileExtension) - with the purpose to be able to extract a name...Like ldc in future...
        ''' </summary>
        ''' <param name="sFileExtension"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function renameLicenseFile(Optional ByVal sFileExtension As String = "ldl") As Boolean
            ' Only license.ldl is handled, and the extension parameter only sets the suffix of the
            ' renamed file.
            Dim sLicenseFilePath As String = clsSysInfo.getStartupPath(True) & "license.ldl"
            Dim file As New FileInfo(sLicenseFilePath)
            Dim bRet As Boolean = True
            ' A missing file counts as success. The file is moved to "license.ldl_" followed by a
            ' timestamp and the given extension. A failed move returns False.
            If file.Exists Then
                Try
                    Dim sNewLicenseFilePath As String = clsSysInfo.getStartupPath(True) & file.Name & "_" & Now.ToString("yyyyMMdd-HHmmss") & "." & sFileExtension
                    file.MoveTo(sNewLicenseFilePath)
                Catch ex As Exception
                    bRet = False
                End Try
            End If

            Return bRet
        End Function
        ''' <summary>
        ''' sub to check ldc
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function checkNewLicenseFileAvailable() As Boolean
            Return My.Computer.FileSystem.FileExists(clsSysInfo.getStartupPath(True) & "license.ldc")
        End Function
        ''' <summary>
        ''' Easter-Egg with a new license-manager. If "license.ldl" exists and "license.ldc" not exists, then a key is generated and a new license file appear
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function renewLicense() As Boolean
            ' bRet starts False, so the method reports False when nothing needed migrating.
            Dim bRet As Boolean = False
            Try
                Dim sOldLicenseFilePath As String = clsSysInfo.getStartupPath(True) & "license.ldl"
                Dim sNewLicenseFilePath As String = clsSysInfo.getStartupPath(True) & "license.ldc"
                Dim fileOldTest As New FileInfo(sOldLicenseFilePath)
                Dim fileNewTest As New FileInfo(sNewLicenseFilePath)
                ' Migration runs only when license.ldl exists and license.ldc does not. The old
                ' file is left in place afterwards.
                If fileOldTest.Exists And Not fileNewTest.Exists Then
                    Dim eAppMode As enLDProducts = enLDProducts.Controlbox_Light
                    Dim oSoftwareActivationOldSave As New clsSoftwareActivation()
                    ' The old file is read without the TPK checks. Only a result of True with
                    ' IsActivated set proceeds to saving.
                    bRet = loadOldLicenseFile(oSoftwareActivationOldSave, eAppMode)
                    If bRet = True AndAlso oSoftwareActivationOldSave.IsActivated = True Then
                        Dim oSoftwareActivationNewSave As New clsSoftwareActivation()
                        ' The activation read from the old file is written back in the new
                        ' encrypted format as license.ldc.
                        bRet = saveLicense(oSoftwareActivationOldSave, True)
                    Else
                        bRet = False
                    End If
                End If
            Catch ex As Exception
                bRet = False
            End Try
            Return bRet
        End Function
        ''' <summary>
        ''' This function saves the Software-Activation informations to "licence.ldl" or "licence.ldc" if bNewEF is "True". Using the new file format with the correct PW
        ''' </summary>
        ''' <param name="oSoftwareActivation">Object which contains the Software-Activation informations for LOGICtool</param>
        ''' <param name="bNewFF"></param>
        ''' <returns>Boolean value which returns, whether the save procedure worked correctly</returns>
        ''' <remarks></remarks>
        Public Function saveLicense(oSoftwareActivation As clsSoftwareActivation, Optional ByVal bNewFF As Boolean = True) As Boolean
            Dim sLicenseFileExtension As String = "ldc"
            Dim sLicenseFile As String = "license.ldc"
            ' The save data is taken from the activation before any file is touched.
            Dim sLicenseFileData As String = oSoftwareActivation.getLicenseSaveInfo()
            ' bNewFF False switches both the file name and the suffix used for a backup to the old
            ' ldl format.
            If bNewFF = False Then
                sLicenseFileExtension = "ldl"
                sLicenseFile = "license.ldl"
            End If

            Dim sNewLicenseFilePath As String = clsSysInfo.getStartupPath(True) & sLicenseFile
            'old file delete
            Dim fileNewSave As New FileInfo(sNewLicenseFilePath)
            ' An existing target is deleted first. If deletion fails, it is moved aside with a
            ' timestamp suffix, and failures of that move are ignored.
            If fileNewSave.Exists Then
                Try
                    fileNewSave.Delete()
                Catch ex As Exception
                    Try
                        File.Move(sNewLicenseFilePath, sNewLicenseFilePath & "_" & Now.ToString("yyyyMMdd-HHmmss") & "." & sLicenseFileExtension)
                    Catch ex2 As Exception
                    End Try
                End Try
            End If
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            ' The new format is written with AES256 encryption, which matches the read path in
            ' loadLicenseFile. The result is True only when the zip save reports OK.
            If bNewFF = True Then
                eRet = clsFileTypes.saveStringToZipFile(clsFileTypes.EnumEncr.AES256, sLicenseFileData, sNewLicenseFilePath, "license.xml")
            Else
                eRet = clsFileTypes.saveStringToZipFile(sLicenseFileData, sNewLicenseFilePath, "license.xml")
            End If
            Return eRet = enCommunicationErrors.OK
        End Function
#End Region
#End Region
#Region " JOS "
        ''' <summary>
        ''' loads the JOS encrypted file
        ''' </summary>
        ''' <param name="strPath">Path value holds path of JOS file</param>
        ''' <param name="sData">reference value to handle the raw xml file content</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Function loadJosContainerFile(ByVal strPath As String, ByRef sData As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' The output string is cleared first, so failures return an empty string.
            sData = String.Empty

            ' Images.xml is read from an AES256-encrypted archive. FILE_READ_ERROR is remapped to
            ' FLASHIMAGE_READ_ERROR, and other codes pass through.
            eRet = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.AES256, sData, strPath, "Images.xml")
            If eRet = enCommunicationErrors.FILE_READ_ERROR Then
                eRet = enCommunicationErrors.FLASHIMAGE_READ_ERROR
            End If

            Return eRet
        End Function
#End Region
#Region " IU "
        ''' <summary>
        ''' loads hexdata
        ''' </summary>
        ''' <param name="strPath">Path value holds path of JOS file</param>
        ''' <param name="strHexFileContent">reference value to handle the raw xml file content</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Public Function loadHexDataFile(ByVal strPath As String, ByRef strHexFileContent As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            strHexFileContent = String.Empty

            ' Image.txt is read from a plain archive, with the same error remapping as the
            ' encrypted container loader.
            eRet = clsFileTypes.loadZipFileToString(strHexFileContent, strPath, "Image.txt")
            If eRet = enCommunicationErrors.FILE_READ_ERROR Then
                eRet = enCommunicationErrors.FLASHIMAGE_READ_ERROR
            End If

            Return eRet
        End Function

        ''' <summary>
        ''' loads the "iuCharacteristic.txt" file
        ''' </summary>
        ''' <param name="strPath">Path value holds path of file</param>
        ''' <param name="strIUCharacteristic">reference value to handle the raw xml file content</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history></history>
        Public Function loadIUCharacteristicFile(ByVal strPath As String, ByRef strIUCharacteristic As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            strIUCharacteristic = String.Empty

            ' Both read-error codes become IUCHARACTERISTICFILE_READ_ERROR. Other non-OK codes
            ' pass through.
            eRet = clsFileTypes.loadZipFileToString(strIUCharacteristic, strPath, "iuCharacteristic.txt")
            If eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse eRet = enCommunicationErrors.FILE_READ_ERROR Then
                eRet = enCommunicationErrors.IUCHARACTERISTICFILE_READ_ERROR
            End If
            Return eRet
        End Function

        Public Function saveIUCharacteristicTable(ByVal strFilename As String, ByVal sIUCharacteristic As String) As enCommunicationErrors
            ' Writes the text as the iuCharacteristic.txt entry that loadIUCharacteristicFile
            ' reads.
            Return clsFileTypes.saveStringToZipFile(sIUCharacteristic, strFilename, "iuCharacteristic.txt")
        End Function
#End Region
#Region " hwcalibdata "
        ''' <summary>
        ''' loads the "hwCalibData.txt" file
        ''' </summary>
        ''' <param name="strPath">Path value holds path of file</param>
        ''' <param name="strHWCalibData">reference value to handle the raw xml file content</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history></history>
        Public Function loadHWCalibDataFile(ByVal strPath As String, ByRef strHWCalibData As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            strHWCalibData = String.Empty

            ' Both read-error codes become HWCALIBDATAFILE_READ_ERROR. Other non-OK codes pass
            ' through.
            eRet = clsFileTypes.loadZipFileToString(strHWCalibData, strPath, "hwCalibData.txt")
            If eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse eRet = enCommunicationErrors.FILE_READ_ERROR Then
                eRet = enCommunicationErrors.HWCALIBDATAFILE_READ_ERROR
            End If
            Return eRet
        End Function

        Public Function saveHWCalibDataTable(ByVal strFilename As String, ByVal sHWCalibData As String) As enCommunicationErrors
            ' Writes the text as the hwCalibData.txt entry that loadHWCalibDataFile reads.
            Return clsFileTypes.saveStringToZipFile(sHWCalibData, strFilename, "hwCalibData.txt")
        End Function
#End Region
#Region " ldaf "
        Public Function loadLDAAdaptiveParameterFile(ByVal strPath As String, ByRef oAdaptiveParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlAdaptiveParameter As New Xml.XmlDocument
            xmlAdaptiveParameter.XmlResolver = Nothing
            Dim strAdaptiveParameter As String = String.Empty

            ' A failed zip read gives the caller a fresh empty definition together with the error
            ' code.
            eRet = clsFileTypes.loadZipFileToString(strAdaptiveParameter, strPath, "adaptiveParameterData.xml")
            If eRet = 0 Then
                ' LoadXml is not wrapped here, so malformed XML throws to the caller.
                xmlAdaptiveParameter.LoadXml(strAdaptiveParameter)
                '-------------------------------------------------------------------------------------------------------
                Dim lstAdaptiveParameter As List(Of clsLOGICdriveAFParameterDefinition) = Me.XmlHelper.getObjectsFromXml(Of clsLOGICdriveAFParameterDefinition)(xmlAdaptiveParameter, "", False)

                ' The first definition element is the header. A file without one is incompatible,
                ' and the caller's object is then left unchanged.
                If Not lstAdaptiveParameter Is Nothing AndAlso lstAdaptiveParameter.Count > 0 Then
                    oAdaptiveParameter = lstAdaptiveParameter(0)
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstLDAFParameter As List(Of clsLOGICdriveAFParameter) = Me.XmlHelper.getObjectsFromXml(Of clsLOGICdriveAFParameter, clsLOGICdriveAFParameterDefinition)(xmlAdaptiveParameter, oAdaptiveParameter, False, False, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                    ' The parameters are selected by their foreign-key relation to the header just
                    ' read. The EEPROM image comes from the parameterImage element of the
                    ' definition table.
                    oAdaptiveParameter.ParameterList = lstLDAFParameter
                    oAdaptiveParameter.ParameterImage = clsXmlHelper.getEpromImage(xmlAdaptiveParameter, "parameterImage", clsXmlHelper.getTableNameFromObjType(GetType(clsLOGICdriveAFParameterDefinition)))
                Else
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
            Else
                oAdaptiveParameter = New clsLOGICdriveAFParameterDefinition
            End If

            Return eRet
        End Function

        Public Function saveLDAAdaptiveParameterFile(ByVal strPath As String, ByVal oAdaptiveParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' Nothing yields DATA_NOT_AVAILABLE. Serialisation or write exceptions become
            ' GENERAL_ERROR.
            If Not oAdaptiveParameter Is Nothing Then
                Try
                    'Redundancy
                    eRet = clsFileTypes.saveStringToZipFile(oAdaptiveParameter.toXML(), strPath, "adaptiveParameterData.xml")
                Catch ex As Exception
                    eRet = enCommunicationErrors.GENERAL_ERROR
                End Try
            Else
                eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
            End If

            Return eRet
        End Function

#End Region
#Region " ldf "
        Public Function loadLDFFactoryParameterFile(ByVal strPath As String, ByRef oFactoryParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlFactoryParameter As New Xml.XmlDocument
            xmlFactoryParameter.XmlResolver = Nothing
            Dim strFactoryParameter As String = String.Empty

            ' The factory file uses the same schema and loading steps as the adaptive file, read
            ' from the factoryParameterData.xml entry.
            eRet = clsFileTypes.loadZipFileToString(strFactoryParameter, strPath, "factoryParameterData.xml")
            If eRet = 0 Then
                ' As in the adaptive loader, malformed XML throws to the caller.
                xmlFactoryParameter.LoadXml(strFactoryParameter)
                '-------------------------------------------------------------------------------------------------------
                Dim lstFactoryParameter As List(Of clsLOGICdriveAFParameterDefinition) = Me.XmlHelper.getObjectsFromXml(Of clsLOGICdriveAFParameterDefinition)(xmlFactoryParameter, "", False)

                If Not lstFactoryParameter Is Nothing AndAlso lstFactoryParameter.Count > 0 Then
                    oFactoryParameter = lstFactoryParameter(0)
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstLDAFParameter As List(Of clsLOGICdriveAFParameter) = Me.XmlHelper.getObjectsFromXml(Of clsLOGICdriveAFParameter, clsLOGICdriveAFParameterDefinition)(xmlFactoryParameter, oFactoryParameter, False, False, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                    oFactoryParameter.ParameterList = lstLDAFParameter
                    oFactoryParameter.ParameterImage = clsXmlHelper.getEpromImage(xmlFactoryParameter, "parameterImage", clsXmlHelper.getTableNameFromObjType(GetType(clsLOGICdriveAFParameterDefinition)))
                Else
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
            Else
                ' A failed zip read gives the caller a fresh empty definition.
                oFactoryParameter = New clsLOGICdriveAFParameterDefinition
            End If

            Return eRet
        End Function

        Public Function saveLDFFactoryParameterFile(ByVal strPath As String, ByVal oFactoryParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' The factory definition is written to the entry name its loader reads. Nothing yields
            ' DATA_NOT_AVAILABLE.
            If Not oFactoryParameter Is Nothing Then
                Try
                    'Redundancy
                    eRet = clsFileTypes.saveStringToZipFile(oFactoryParameter.toXML(), strPath, "factoryParameterData.xml")
                Catch ex As Exception
                    eRet = enCommunicationErrors.GENERAL_ERROR
                End Try
            Else
                eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
            End If

            Return eRet
        End Function

        Public Function loadLDFFactoryParameterFile(ByVal strPath As String, ByRef oFactoryParameter As clsLOGICdrive2FactoryParameterSetDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlFactoryParameter As New Xml.XmlDocument
            xmlFactoryParameter.XmlResolver = Nothing
            Dim strFactoryParameter As String = String.Empty

            ' This overload reads the second factory format from its own entry,
            ' factory2ParameterData.xml.
            eRet = clsFileTypes.loadZipFileToString(strFactoryParameter, strPath, "factory2ParameterData.xml")
            If eRet = 0 Then
                xmlFactoryParameter.LoadXml(strFactoryParameter)
                '-------------------------------------------------------------------------------------------------------
                Dim lstFactoryParameter As List(Of clsLOGICdrive2FactoryParameterSetDefinition) = Me.XmlHelper.getObjectsFromXml(Of clsLOGICdrive2FactoryParameterSetDefinition)(xmlFactoryParameter, "", False)

                If Not lstFactoryParameter Is Nothing AndAlso lstFactoryParameter.Count > 0 Then
                    oFactoryParameter = lstFactoryParameter(0)
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstLDAFParameter As List(Of clsLOGICdrive2FactoryParameter) = Me.XmlHelper.getObjectsFromXml(Of clsLOGICdrive2FactoryParameter, clsLOGICdrive2FactoryParameterSetDefinition)(xmlFactoryParameter, oFactoryParameter, False, False, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                    ' This format also requires at least one parameter and a non-empty EEPROM
                    ' image. Either gap gives DATA_NOT_AVAILABLE, with oFactoryParameter already
                    ' set to the header.
                    If lstLDAFParameter Is Nothing OrElse lstLDAFParameter.Count < 1 Then
                        eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
                    Else
                        oFactoryParameter.ParameterList = lstLDAFParameter
                        oFactoryParameter.EpromImage = clsXmlHelper.getEpromImage(xmlFactoryParameter, "parameterImage", clsXmlHelper.getTableNameFromObjType(GetType(clsLOGICdrive2FactoryParameterSetDefinition)))
                        If oFactoryParameter.EpromImage Is Nothing OrElse oFactoryParameter.EpromImage.Length <= 0 Then
                            eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
                        End If
                    End If
                Else
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
            Else
                ' A failed zip read gives the caller a fresh empty definition of the second
                ' format.
                oFactoryParameter = New clsLOGICdrive2FactoryParameterSetDefinition
            End If

            Return eRet
        End Function

        Public Function saveLDFFactoryParameterFile(ByVal strPath As String, ByVal oFactoryParameter As clsLOGICdrive2FactoryParameterSetDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' Writes to factory2ParameterData.xml, which matches this overload's loader. Nothing
            ' yields DATA_NOT_AVAILABLE.
            If Not oFactoryParameter Is Nothing Then
                Try
                    'Redundancy
                    eRet = clsFileTypes.saveStringToZipFile(oFactoryParameter.toXML(), strPath, "factory2ParameterData.xml")
                Catch ex As Exception
                    eRet = enCommunicationErrors.GENERAL_ERROR
                End Try
            Else
                eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
            End If

            Return eRet
        End Function
#End Region
#Region " lpc "
        Public Function loadLPCParameterFile(ByVal strPath As String, ByRef aBufferPowerSupplyParameter As String, ByRef sVersion As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            Dim strParamFileData As String = ""
            ' The buffer string is cleared first. sVersion is written only when a Version line
            ' exists, so otherwise it keeps the caller's value.
            aBufferPowerSupplyParameter = String.Empty


            ' Read errors are mapped as in the lpt loader. Unlike the lpt file, this content is
            ' always parsed as key=value lines.
            eRet = clsFileTypes.loadZipFileToString(strParamFileData, strPath, "powerconverterlogicdrive.txt")
            If eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse eRet = enCommunicationErrors.FILE_READ_ERROR Then
                eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
                Return eRet
            ElseIf eRet <> enCommunicationErrors.OK Then
                Return eRet
            End If

            Dim arrParameterLines() As String = strParamFileData.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            Try
                For Each strParameterLine As String In arrParameterLines
                    ' Only the text between the first and second '=' is kept. A Version or Data
                    ' line without '=' throws and becomes IMAGEFILE_READ_ERROR. When a key
                    ' repeats, the last line wins.
                    Dim aEqualsSplit() As String = strParameterLine.Split(New Char() {"="c})
                    Select Case aEqualsSplit(0)
                        Case "Version"
                            sVersion = aEqualsSplit(1)
                        Case "DeviceType"
                        Case "Data"
                            aBufferPowerSupplyParameter = aEqualsSplit(1)
                    End Select
                Next
            Catch ex As Exception
                eRet = enCommunicationErrors.IMAGEFILE_READ_ERROR
            End Try

            Return eRet
        End Function
        ''' <summary>
        ''' Saves converter parameters to lpc file
        ''' </summary>
        ''' <param name="strFilename"></param>
        ''' <param name="sPowerConverterLogicdriveParameter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function saveLPCParameterFile(ByVal strFilename As String, sPowerConverterLogicdriveParameter As String) As enCommunicationErrors
            ' The caller's string is written unchanged as the entry. Producing the key=value lines
            ' that the loader expects is the caller's job.
            Return clsFileTypes.saveStringToZipFile(sPowerConverterLogicdriveParameter, strFilename, "powerconverterlogicdrive.txt")
        End Function
#End Region
#Region " llp "
        Public Function loadLLPLOGIClinkParameterFile(ByVal strPath As String, ByRef oLogicLinkParameter As LogicLinkLLParameterDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlLogicLinkParameter As New Xml.XmlDocument
            xmlLogicLinkParameter.XmlResolver = Nothing
            Dim strLogicLinkParameter As String = String.Empty

            ' A failed zip read gives the caller a fresh empty definition.
            eRet = clsFileTypes.loadZipFileToString(strLogicLinkParameter, strPath, "logiclinkparameter.xml")
            If eRet = 0 Then
                ' LoadXml is not wrapped, so malformed XML throws to the caller.
                xmlLogicLinkParameter.LoadXml(strLogicLinkParameter)
                '-------------------------------------------------------------------------------------------------------
                Dim lstLogicLinkParameter As List(Of LogicLinkLLParameterDefinition) = Me.XmlHelper.getObjectsFromXml(Of LogicLinkLLParameterDefinition)(xmlLogicLinkParameter, "", False)

                ' The first definition element is the header. A file without one is incompatible,
                ' and the caller's object is left unchanged.
                If Not lstLogicLinkParameter Is Nothing AndAlso lstLogicLinkParameter.Count > 0 Then
                    oLogicLinkParameter = lstLogicLinkParameter(0)
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstLogicLinkLLParameter As List(Of LogicLinkParameter) = Me.XmlHelper.getObjectsFromXml(Of LogicLinkParameter)(xmlLogicLinkParameter, "", False)
                    ' Parameters and groups are read from the whole document rather than through a
                    ' relation to the header, and assigned to it.
                    Dim lstLogicLinkEnum As List(Of LogicLinkEnum) = Me.XmlHelper.getObjectsFromXml(Of LogicLinkEnum)(xmlLogicLinkParameter, "", False)
                    Dim lstLogicLinkGroups As List(Of LogicLinkGroups) = Me.XmlHelper.getObjectsFromXml(Of LogicLinkGroups)(xmlLogicLinkParameter, "", False)
                    oLogicLinkParameter.Parameters = lstLogicLinkLLParameter
                    oLogicLinkParameter.Groups = lstLogicLinkGroups
                Else
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
            Else
                oLogicLinkParameter = New LogicLinkLLParameterDefinition
            End If

            Return eRet
        End Function
        Public Function loadLLPLOGIClinkProductionParameter(ByVal strPath As String, _
                                                            ByRef oLogicLinkDefinition As LogicLinkLLParameterDefinition, _
                                                            ByRef lstLogicLinkProductionParameter As List(Of LogicLinkProductionParameter)) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            Dim xmlLogicLinkProductionParameter As New Xml.XmlDocument
            xmlLogicLinkProductionParameter.XmlResolver = Nothing
            Dim strLogicLinkProductionParameter As String = String.Empty
            Dim oDefaultLogicLinkDefinition As New LogicLinkLLParameterDefinition()

            ' This reads the same logiclinkparameter.xml entry as the definition loader, but
            ' returns production parameters.
            eRet = clsFileTypes.loadZipFileToString(strLogicLinkProductionParameter, strPath, "logiclinkparameter.xml")
            If eRet = 0 Then
                xmlLogicLinkProductionParameter.LoadXml(strLogicLinkProductionParameter)
                '-------------------------------------------------------------------------------------------------------
                Dim lstLogicLinkParameter As List(Of LogicLinkLLParameterDefinition) = Me.XmlHelper.getObjectsFromXml(Of LogicLinkLLParameterDefinition)(xmlLogicLinkProductionParameter, "", False)

                ' The header must also carry a non-zero Parameter_Layer, otherwise the file is
                ' rejected as incompatible.
                If Not lstLogicLinkParameter Is Nothing AndAlso lstLogicLinkParameter.Count > 0 _
                    AndAlso lstLogicLinkParameter(0).Parameter_Layer <> 0 Then
                    oLogicLinkDefinition = lstLogicLinkParameter(0)
                    '-------------------------------------------------------------------------------------------------------
                    Dim lstLogicLinkLLParameter As List(Of LogicLinkProductionParameter) = Me.XmlHelper.getObjectsFromXml(Of LogicLinkProductionParameter)(xmlLogicLinkProductionParameter, "", False)
                    lstLogicLinkProductionParameter = lstLogicLinkLLParameter
                Else
                    eRet = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
            Else
                ' A failed zip read yields an empty list, and oLogicLinkDefinition is left
                ' unchanged.
                lstLogicLinkProductionParameter = New List(Of LogicLinkProductionParameter)
            End If

            Return eRet
        End Function

        Public Function saveLLPLOGIClinkParameterFile(ByVal strPath As String, ByVal oLogicLinkParameter As LogicLinkLLParameterDefinition) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            ' Nothing yields DATA_NOT_AVAILABLE. Exceptions during serialisation or writing become
            ' GENERAL_ERROR.
            If Not oLogicLinkParameter Is Nothing Then
                Try
                    'Redundancy
                    eRet = clsFileTypes.saveStringToZipFile(oLogicLinkParameter.toXML(), strPath, "logiclinkparameter.xml")
                Catch ex As Exception
                    eRet = enCommunicationErrors.GENERAL_ERROR
                End Try
            Else
                eRet = enCommunicationErrors.DATA_NOT_AVAILABLE
            End If

            Return eRet
        End Function
#End Region
#End Region

#Region " config dynamic xml handling "
        ''' <summary>
        ''' clear config file content when starting import of schedule file
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub clearConfigXML()
            ' A new builder is created rather than the existing one being truncated. References
            ' obtained earlier through ConfigXml keep the old content.
            strConfigXml = New StringBuilder("<parameterConfig>")
        End Sub
        ''' <summary>
        ''' clear help file content when starting import of configfile
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub clearHelpXML()
            ' A new help builder is created. References obtained earlier through HelpXml keep the
            ' old content.
            strHelpXml = New StringBuilder("<parameterHelp>")
        End Sub

        ''' <summary>
        ''' reads config xml saving standard way
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getConfigXmlDocument_SaveStart() As XmlDocument
            ' Goes through the cached loader, so the container name matters only on the first load
            ' in this handler. Later calls return the cached document whatever name they pass.
            Return getConfigXmlDocument("default_parameterConfig.lcf")
        End Function
        ''' <summary>
        ''' reads config xml saving standard way
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getConfigXmlDocument_Standard() As XmlDocument
            ' This is the same caching rule as the safe-start variant. The standard container is
            ' read only if no config document is cached yet.
            Return getConfigXmlDocument("parameterConfig.lcf")
        End Function
        ''' <summary>
        ''' reads config xml of user selected method
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ConfigXmlDocument() As XmlDocument
            Get
                ' The container is chosen from the shared XMLStartMethod. Userdefined uses
                ' ParameterConfigUserContainer, and any unlisted value falls back to the standard
                ' container.
                Dim strXMLFolder As String = "parameterConfig.lcf"
                Select Case XMLStartMethod
                    Case enXMLStartMethod.Safemode
                        strXMLFolder = "default_parameterConfig.lcf"
                    Case enXMLStartMethod.Standard
                        strXMLFolder = "parameterConfig.lcf"
                    Case enXMLStartMethod.Userdefined
                        strXMLFolder = ParameterConfigUserContainer
                    Case Else
                        strXMLFolder = "parameterConfig.lcf"
                End Select
                Return getConfigXmlDocument(strXMLFolder)
            End Get
        End Property
        ''' <summary>
        ''' reads config xml (from existing file)
        ''' </summary>
        ''' <param name="strFileName_ParameterConfigFile_Container">declared container with config.lcf or config.zip (update xmlconfig) or default_config.lcf (dont update)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function getConfigXmlDocument(strFileName_ParameterConfigFile_Container As String) As XmlDocument
            ' The document is loaded once per handler and then cached. The first caller's
            ' container name decides the content.
            If oConfigXmlDocument Is Nothing Then
                oConfigXmlDocument = New XmlDocument
                oConfigXmlDocument.XmlResolver = Nothing

                Dim sData As String = ""
                Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

                ' A ".zip" suffix is added unless the name already ends with "zip". For example,
                ' "parameterConfig.lcf" is checked as "parameterConfig.lcf.zip". A valid zipped
                ' config there takes precedence over the plain .lcf.
                If clsFileTypes.isValidZippedConfigFile(clsSysInfo.getStartupPath(True) & strFileName_ParameterConfigFile_Container & IIf(strFileName_ParameterConfigFile_Container.EndsWith("zip"), "", ".zip")) Then
                    'object has to be created?!
                    Dim oConfig As New clsConfig()
                    eRet = loadZippedConfigFile(oConfig, clsSysInfo.getStartupPath(True) & strFileName_ParameterConfigFile_Container & IIf(strFileName_ParameterConfigFile_Container.EndsWith("zip"), "", ".zip"))
                    If eRet = enCommunicationErrors.OK Then
                        ' The config binary from the container is itself a zip.
                        ' parameterConfig.xml is unpacked from it in memory.
                        eRet = clsFileTypes.loadBinaryZipToString(sData, oConfig.ConfigData.ParameterConfig, "parameterConfig.xml")
                    End If
                Else
                    ' Without a zipped container, parameterConfig.xml is read directly from the
                    ' .lcf file under the startup path.
                    eRet = clsFileTypes.loadZipFileToString(sData, clsSysInfo.getStartupPath(True) & strFileName_ParameterConfigFile_Container, "parameterConfig.xml")
                End If

                ' .xml has been processed
                If eRet <> 0 Then
                    ' Read failures are only logged here. The parse below then decides whether the
                    ' call fails.
                    clsHandledExceptionReport.logLog(Of clsLog)("Could not read config file (lcf/xml) : " & eRet.ToString())
                End If
                Try
                    ' A failed parse clears the cache and rethrows. The next call then tries to
                    ' load again instead of returning an empty document.
                    oConfigXmlDocument.LoadXml(sData)
                Catch
                    oConfigXmlDocument = Nothing
                    Throw
                End Try
            End If

            Return oConfigXmlDocument
        End Function
        ''' <summary>
        ''' reads help xml saving standard way
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getHelpXmlDocument_SaveStart() As XmlDocument
            ' Goes through the cached help loader, so the container name matters only on the first
            ' load.
            Return getHelpXmlDocument("default_parameterHelp.lcf")
        End Function
        ''' <summary>
        ''' reads help xml saving standard way
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getHelpXmlDocument_Standard() As XmlDocument
            ' This is the same caching rule for the standard help container.
            Return getHelpXmlDocument("parameterHelp.lcf")
        End Function
        ''' <summary>
        ''' reads help xml of user selected method
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HelpXmlDocument() As XmlDocument
            Get
                ' The help container is chosen from XMLStartMethod, in parallel with
                ' ConfigXmlDocument. Userdefined uses ParameterHelpUserContainer.
                Dim strXMLFolder As String = "parameterHelp.lcf"
                Select Case XMLStartMethod
                    Case enXMLStartMethod.Safemode
                        strXMLFolder = "default_parameterHelp.lcf"
                    Case enXMLStartMethod.Standard
                        strXMLFolder = "parameterHelp.lcf"
                    Case enXMLStartMethod.Userdefined
                        strXMLFolder = ParameterHelpUserContainer
                    Case Else
                        strXMLFolder = "parameterHelp.lcf"
                End Select
                Return getHelpXmlDocument(strXMLFolder)
            End Get
        End Property
        ''' <summary>
        ''' reads help xml (from existing file)
        ''' </summary>
        ''' <param name="strFileName_ParameterHelpFile_Container">declared container with help.lcf or help.zip (update xmlhelp) or default_help.lcf (dont update)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function getHelpXmlDocument(strFileName_ParameterHelpFile_Container As String) As XmlDocument
            ' The help document is cached the same way as the config document. The first caller's
            ' container name decides the content.
            If oHelpXmlDocument Is Nothing Then
                oHelpXmlDocument = New XmlDocument()
                oHelpXmlDocument.XmlResolver = Nothing
                Dim sData As String = ""
                Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

                ' The lookup for a zipped container follows the config case. A name not ending in
                ' "zip" is checked with ".zip" appended.
                If clsFileTypes.isValidZippedConfigFile(clsSysInfo.getStartupPath(True) & strFileName_ParameterHelpFile_Container & IIf(strFileName_ParameterHelpFile_Container.EndsWith("zip"), "", ".zip")) Then
                    Dim oConfig As New clsConfig()
                    eRet = loadZippedConfigFile(oConfig, clsSysInfo.getStartupPath(True) & strFileName_ParameterHelpFile_Container & IIf(strFileName_ParameterHelpFile_Container.EndsWith("zip"), "", ".zip"))
                    If eRet = enCommunicationErrors.OK Then
                        ' The help binary of the container is unpacked in memory to get
                        ' parameterHelp.xml.
                        eRet = clsFileTypes.loadBinaryZipToString(sData, oConfig.ConfigData.ParameterHelp, "parameterHelp.xml")
                    End If
                Else
                    eRet = clsFileTypes.loadZipFileToString(sData, clsSysInfo.getStartupPath(True) & strFileName_ParameterHelpFile_Container, "parameterHelp.xml")
                End If

                ' .xml has been processed
                If eRet <> 0 Then
                    clsHandledExceptionReport.logLog(Of clsLog)("Could not read help file (lpf/xml) : " & eRet.ToString())
                End If
                Try
                    ' A failed parse resets the cache and rethrows, so a later call retries.
                    oHelpXmlDocument.LoadXml(sData)
                Catch
                    oHelpXmlDocument = Nothing
                    Throw
                End Try
            End If

            Return oHelpXmlDocument
        End Function
        ''' <summary>
        ''' writes lpf file with "parameterHelp.lcf" into app directory
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function writeXmlHelpFile() As enCommunicationErrors
            ' Writes into the startup folder.
            Return writeXmlHelpFile(clsSysInfo.getStartupPath(True))
        End Function
        ''' <summary>
        ''' writes lpf file with "parameterHelp.lcf" into sDirectory
        ''' </summary>
        ''' <param name="sDirectory"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function writeXmlHelpFile(ByVal sDirectory As String) As enCommunicationErrors
            ' The closing root tag is appended to the live builder on every call. Writing twice
            ' without clearHelpXML in between produces a second closing tag.
            HelpXml.Append("</parameterHelp>")
            ' A backslash is added when the directory lacks one. For example, "C:\app" becomes
            ' "C:\app\parameterHelp.lcf", with the single entry parameterHelp.xml.
            Return clsFileTypes.saveStringToZipFile(HelpXml.ToString, sDirectory & IIf(Not sDirectory.EndsWith("\"), "\", "") & "parameterHelp.lcf", "parameterHelp.xml")
        End Function
        ''' <summary>
        ''' writes lcf file with "parameterConfig.lcf" into app directory
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function writeXmlConfigFile() As enCommunicationErrors
            ' Writes into the startup folder.
            Return writeXmlConfigFile(clsSysInfo.getStartupPath(True))
        End Function
        ''' <summary>
        ''' writes lcf file with "parameterConfig.lcf" into sDirectory
        ''' </summary>
        ''' <param name="sDirectory"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function writeXmlConfigFile(ByVal sDirectory As String) As enCommunicationErrors
            ' As with help, each call appends another closing tag, so clearConfigXML must run
            ' before new content is collected for the next write.
            ConfigXml.Append("</parameterConfig>")
            Return clsFileTypes.saveStringToZipFile(ConfigXml.ToString, sDirectory & IIf(Not sDirectory.EndsWith("\"), "\", "") & "parameterConfig.lcf", "parameterConfig.xml")
        End Function

        ''' <summary>
        ''' gets versions of actual installed config file, check min/max version at time.
        ''' </summary>
        ''' <param name="strConfigVersion"></param>
        ''' <param name="strConfigBuildNr"></param>
        ''' <param name="bMinMaxVersionRequired"></param>
        ''' <param name="strMinRequiredVersion"></param>
        ''' <param name="strMaxVersionExcluded"></param>
        ''' <param name="strBuildDate"></param>
        ''' <param name="strBuildTime"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function checkCompatibilityOfActualInstalledConfigFile(ByRef strConfigVersion As String, ByRef strConfigBuildNr As String, _
                                                                      ByRef bMinMaxVersionRequired As Boolean, _
                                                                      ByRef strMinRequiredVersion As String, _
                                                                      ByRef strMaxVersionExcluded As String, _
                                                                      ByRef strBuildDate As String, ByRef strBuildTime As String) As enCommunicationErrors
            ' Checks the parameterConfig.lcf installed in the startup folder.
            Return checkCompatibilityOfConfigFile(clsSysInfo.getStartupPath(True) & "parameterConfig.lcf", strConfigVersion, strConfigBuildNr, _
                                                  bMinMaxVersionRequired, strMinRequiredVersion, strMaxVersionExcluded, _
                                                  strBuildDate, strBuildTime)
        End Function
        ''' <summary>
        ''' gets versions of config file, check min/max version at time.
        ''' </summary>
        ''' <param name="strLCFFileName"></param>
        ''' <param name="strConfigVersion"></param>
        ''' <param name="strConfigBuildNr"></param>
        ''' <param name="bMinMaxVersionRequired"></param>
        ''' <param name="strMinRequiredVersion"></param>
        ''' <param name="strMaxVersionExcluded"></param>
        ''' <param name="strBuildDate"></param>
        ''' <param name="strBuildTime"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function checkCompatibilityOfConfigFile(ByVal strLCFFileName As String, ByRef strConfigVersion As String, ByRef strConfigBuildNr As String, _
                                                       ByRef bMinMaxVersionRequired As Boolean, _
                                                       ByRef strMinRequiredVersion As String, _
                                                       ByRef strMaxVersionExcluded As String, _
                                                       ByRef strBuildDate As String, ByRef strBuildTime As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK

            'file might not be proper  
            eRet = getInfoOfConfigFile(strLCFFileName, strConfigVersion, strConfigBuildNr, _
                                       bMinMaxVersionRequired, strMinRequiredVersion, strMaxVersionExcluded, _
                                       strBuildDate, strBuildTime)
            ' All output values are filled by getInfoOfConfigFile first. The version window is
            ' checked only when the file sets MinimumVersionRequired.
            If eRet = 0 Then
                'check min max version
                If bMinMaxVersionRequired Then
                    Dim intState As Integer = 0
                    'min check -> Software must be newer as Config file
                    If clsConvert.compareVersions(clsSysInfo.getShortAppVersionString(), strMinRequiredVersion, intState, True) = False Then
                        ' A failed minimum check reports SW_UPDATE_REQUIRED_ERROR, and the maximum
                        ' check is skipped.
                        eRet = enCommunicationErrors.SW_UPDATE_REQUIRED_ERROR
                    Else
                        'max check -> Software must be prior as next version of Config file
                        intState = 0
                        ' The maximum check compares the excluded upper version against the
                        ' running version, with the same error code on failure.
                        If clsConvert.compareVersions(strMaxVersionExcluded, clsSysInfo.getShortAppVersionString(), intState, False) = False Then
                            eRet = enCommunicationErrors.SW_UPDATE_REQUIRED_ERROR
                        End If
                    End If
                End If
            End If

            Return eRet
        End Function
        ''' <summary>
        ''' gets versions of actual installed config file
        ''' </summary>
        ''' <param name="strConfigVersion"></param>
        ''' <param name="strConfigBuildNr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getVersionOfActualInstalledConfig(ByRef strConfigVersion As String, ByRef strConfigBuildNr As String) As Boolean
            Dim bMinMaxVersionNeeded As Boolean = False
            Dim strMinRequiredVersion As String = ""
            Dim strMaxVersionExcluded As String = ""
            Dim strBuildDate As String = ""
            Dim strBuildTime As String = ""

            ' Only success is returned. The min/max and build date values are read into locals and
            ' discarded.
            Return (getInfoOfConfigFile(clsSysInfo.getStartupPath(True) & "parameterConfig.lcf", strConfigVersion, strConfigBuildNr, _
                                       bMinMaxVersionNeeded, strMinRequiredVersion, strMaxVersionExcluded, _
                                       strBuildDate, strBuildTime) = enCommunicationErrors.OK)
        End Function
        ''' <summary>
        ''' gets version informations of actual installed config file
        ''' </summary>
        ''' <param name="strConfigVersion"></param>
        ''' <param name="strConfigBuildNr"></param>
        ''' <param name="bMinMaxVersionRequired"></param>
        ''' <param name="strMinRequiredVersion"></param>
        ''' <param name="strMaxVersionExcluded"></param>
        ''' <param name="strBuildDate"></param>
        ''' <param name="strBuildTime"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getInfoOfActualInstalledConfigFile(ByRef strConfigVersion As String, ByRef strConfigBuildNr As String, _
                                                           ByRef bMinMaxVersionRequired As Boolean, _
                                                           ByRef strMinRequiredVersion As String, _
                                                           ByRef strMaxVersionExcluded As String, _
                                                           ByRef strBuildDate As String, ByRef strBuildTime As String) As enCommunicationErrors
            ' Reads the info of the installed parameterConfig.lcf without any version check.
            Return getInfoOfConfigFile(clsSysInfo.getStartupPath(True) & "parameterConfig.lcf", strConfigVersion, strConfigBuildNr, _
                                       bMinMaxVersionRequired, strMinRequiredVersion, strMaxVersionExcluded, _
                                       strBuildDate, strBuildTime)
        End Function
        ''' <summary>
        ''' gets version informations of config file
        ''' </summary>
        ''' <param name="strLCFFileName"></param>
        ''' <param name="strConfigVersion"></param>
        ''' <param name="strConfigBuildNr"></param>
        ''' <param name="bMinMaxVersionRequired"></param>
        ''' <param name="strMinRequiredVersion"></param>
        ''' <param name="strMaxVersionExcluded"></param>
        ''' <param name="strBuildDate"></param>
        ''' <param name="strBuildTime"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getInfoOfConfigFile(ByVal strLCFFileName As String, ByRef strConfigVersion As String, ByRef strConfigBuildNr As String, _
                                            ByRef bMinMaxVersionRequired As Boolean, _
                                            ByRef strMinRequiredVersion As String, _
                                            ByRef strMaxVersionExcluded As String, _
                                            ByRef strBuildDate As String, ByRef strBuildTime As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            Dim sData As String = ""

            ' parameterConfig.xml is read directly from the given file, not through the ".zip"
            ' container lookup used by the cached loaders.
            eRet = clsFileTypes.loadZipFileToString(sData, strLCFFileName, "parameterConfig.xml")
            If eRet = 0 Then
                Dim xmlDoc As New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                Try
                    ' Malformed XML returns FILE_READ_ERROR, and the ByRef outputs keep the
                    ' caller's values.
                    xmlDoc.LoadXml(sData)
                Catch ex As Exception
                    Return enCommunicationErrors.FILE_READ_ERROR
                End Try

                eRet = getInfoOfConfigData(xmlDoc, strConfigVersion, strConfigBuildNr, bMinMaxVersionRequired, _
                                           strMinRequiredVersion, strMaxVersionExcluded, _
                                           strBuildDate, strBuildTime)
            End If

            Return eRet
        End Function
        ''' <summary>
        ''' get info data by config xml data
        ''' </summary>
        ''' <param name="oXmlDocument"></param>
        ''' <param name="strConfigVersion"></param>
        ''' <param name="strConfigBuildNr"></param>
        ''' <param name="bMinMaxVersionRequired"></param>
        ''' <param name="strMinRequiredVersion"></param>
        ''' <param name="strMaxVersionExcluded"></param>
        ''' <param name="strBuildDate"></param>
        ''' <param name="strBuildTime"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function getInfoOfConfigData(ByVal oXmlDocument As XmlDocument, ByRef strConfigVersion As String, ByRef strConfigBuildNr As String, _
                                                   ByRef bMinMaxVersionRequired As Boolean, _
                                                   ByRef strMinRequiredVersion As String, _
                                                   ByRef strMaxVersionExcluded As String, _
                                                   ByRef strBuildDate As String, ByRef strBuildTime As String) As enCommunicationErrors
            Dim eRet As enCommunicationErrors = enCommunicationErrors.OK
            ' Only the first ConfigMetaData element is used. A document without one returns
            ' FILE_READ_ERROR.
            Dim nodelist As XmlNodeList = oXmlDocument.GetElementsByTagName("ConfigMetaData".ToString())

            If nodelist.Count >= 1 Then
                Dim xNode As XmlNode = nodelist.Item(0)
                Try
                    ' These attributes are required. A missing one makes GetNamedItem return
                    ' Nothing, and .Value then throws, giving FILE_READ_ERROR while values already
                    ' assigned stay set.
                    strConfigVersion = xNode.Attributes.GetNamedItem("ConfigVersion").Value
                    strConfigBuildNr = xNode.Attributes.GetNamedItem("BuildNr").Value
                    strBuildDate = xNode.Attributes.GetNamedItem("BuildDate").Value
                    strBuildTime = xNode.Attributes.GetNamedItem("BuildTime").Value
                    Dim strMinMaxVersionRequired As String = xNode.Attributes.GetNamedItem("MinimumVersionRequired").Value
                    ' An empty MinimumVersionRequired means no check. Other values go through
                    ' CBool, so an unconvertible text throws and becomes FILE_READ_ERROR.
                    If strMinMaxVersionRequired <> "" Then
                        bMinMaxVersionRequired = CBool(strMinMaxVersionRequired)
                    Else
                        bMinMaxVersionRequired = False
                    End If
                    strMinRequiredVersion = xNode.Attributes.GetNamedItem("RequiredVersion").Value
                    ' MaxVersionExcluded is optional. Without it, the limit defaults to the next
                    ' minor version of the running application; for example, an application at
                    ' 3.4.2 gets "3.5.2".
                    If Not xNode.Attributes("MaxVersionExcluded") Is Nothing Then
                        strMaxVersionExcluded = xNode.Attributes("MaxVersionExcluded").Value
                    Else
                        strMaxVersionExcluded = String.Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor + 1, My.Application.Info.Version.Build)
                    End If
                Catch ex As Exception
                    eRet = enCommunicationErrors.FILE_READ_ERROR
                End Try
            Else
                eRet = enCommunicationErrors.FILE_READ_ERROR
            End If

            Return eRet
        End Function

#End Region

#Region " nested types "
        ''' <summary>
        ''' holds the informations of a loaded lpf parameter file
        ''' </summary>
        ''' <remarks></remarks>
        Public Class clsParameterFile
            ''' <summary>
            ''' Holds one lpf file's identity, revisions and interlock data, filled by
            ''' loadAndParseLPFParameterFile. The initializers give a usable empty object, and
            ''' several of them match the loader's fallbacks.
            ''' </summary>
            Private oFilePath As SFilePath = Nothing
            Private bSingleSet As Boolean = False
            ''' <summary>
            ''' PC and MultiPS are also the values the loader uses when a file leaves the platform
            ''' or structure undefined.
            ''' </summary>
            Private oFirmwarePlatform As enFirmwareFamily = EnumDevice.PC
            Private oParameterStructureType As enParameterStructureType = enParameterStructureType.MultiPS
            Private strFWInterlockActiveConfigVersion As String = String.Empty
            Private strFWInterlockBaseConfigVersion As String = String.Empty
            Private strFWInterlockEndpointConfigVersion As String = String.Empty
            Private strFWInterlockExtendedParameterEndpointConfigVersion As String = String.Empty
            Private strFWInterlockSourceReadableConfigVersion As String = String.Empty
            Private strFWInterlockSwitchEndPointConfigVersion As String = String.Empty
            Private strFWInterlockLateParsingConfigVersion As String = String.Empty
            Private strFWInterlockNonParsableExtendedParameterBlockConfigVersion As String = String.Empty
            Private dictFWInterlockLateParsingExtendedParameterBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)
            Private dictFWInterlockCurrentNonParsableExtendedParameterBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)
            ''' <summary>
            ''' -1 marks an id that was not read from a file. FWInterlock files keep FirmwareID at
            ''' -1 when no block matches their active version.
            ''' </summary>
            Private iControlboxID As Integer = -1
            Private iFirmwareID As Integer = -1
            Private strDisplayedControlboxIDOfImageFile As String = ""
            Private oControlboxTypeEn As EnumDevice = EnumDevice.PC
            Private strFWRevOfImageFile As String
            Private strConfigFWRevOfImageFile As String
            ''' <summary>
            ''' BrandingID starts at -1 and stays there until a file supplies a branding value.
            ''' </summary>
            Private iBrandingID As Integer = -1
            Private oBrandingOfImageFile As enBranding = enBranding.LD
            Private intBuildNrOfImageFile As Integer = 0
            ''' <summary>
            ''' The image stays Nothing until a file provides one. loadEEPROMImageLPFFile reports
            ''' that case as IMAGEFILE_READ_ERROR.
            ''' </summary>
            Private bEpromImage As Byte()
            ''' <summary>
            ''' The interlock dictionaries start empty rather than Nothing, so enumerating them on a
            ''' non-interlock file yields no entries.
            ''' </summary>
            Private dictFWInterlockFileStoredNonParsableExtendedParameterBlockList As New SortedDictionary(Of Version, clsExtendedParameterBlock)
            Private dictFWInterlockParameterBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)

            Public Property FilePath As SFilePath
                Get
                    Return oFilePath
                End Get
                Set(value As SFilePath)
                    oFilePath = value
                End Set
            End Property

            Public Property FirmwarePlatform As enFirmwareFamily
                Get
                    Return oFirmwarePlatform
                End Get
                Set(value As enFirmwareFamily)
                    oFirmwarePlatform = value
                End Set
            End Property

            Public Property ParameterStructureType As enParameterStructureType
                Get
                    Return oParameterStructureType
                End Get
                Set(value As enParameterStructureType)
                    oParameterStructureType = value
                End Set
            End Property

            Public Property FWInterlockBaseConfigVersion As String
                Get
                    Return strFWInterlockBaseConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockBaseConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockBaseConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    ' The initial String.Empty value parses as the fallback "0.0.0". Other strings
                    ' are parsed to three version parts.
                    If FWInterlockBaseConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockBaseConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public Property FWInterlockActiveConfigVersion As String
                Get
                    Return strFWInterlockActiveConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockActiveConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockActiveConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    If FWInterlockActiveConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockActiveConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public Property FWInterlockEndpointConfigVersion As String
                Get
                    Return strFWInterlockEndpointConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockEndpointConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockEndpointConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    If FWInterlockEndpointConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockEndpointConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public Property FWInterlockExtendedParameterEndpointConfigVersion As String
                Get
                    Return strFWInterlockExtendedParameterEndpointConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockExtendedParameterEndpointConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockExtendedParameterEndpointConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    If FWInterlockExtendedParameterEndpointConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockExtendedParameterEndpointConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public Property SingleSet As Boolean
                Get
                    Return bSingleSet
                End Get
                Set(value As Boolean)
                    bSingleSet = value
                End Set
            End Property

            Public Property BrandingID As Integer
                Get
                    Return iBrandingID
                End Get
                Set(value As Integer)
                    iBrandingID = value
                End Set
            End Property

            Public Property ControlboxID As Integer
                Get
                    Return iControlboxID
                End Get
                Set(value As Integer)
                    iControlboxID = value
                End Set
            End Property

            Public Property FirmwareID As Integer
                Get
                    Return iFirmwareID
                End Get
                Set(value As Integer)
                    iFirmwareID = value
                End Set
            End Property

            Public Property ControlboxTypeEn As EnumDevice
                Get
                    Return oControlboxTypeEn
                End Get
                Set(value As EnumDevice)
                    oControlboxTypeEn = value
                End Set
            End Property

            Public ReadOnly Property RevisionVersion As Version
                Get
                    ' This parses Revision to three parts, so it follows the ConfigRevision-first
                    ' rule of that property.
                    Dim verRevision As Version = clsConvert.getParsedVersion(Revision, 3)
                    Return verRevision
                End Get
            End Property

            Public ReadOnly Property ConfigRevisionVersion As Version
                Get
                    ' This parses ConfigRevision alone, with no fallback to ShortFWRevision.
                    Return clsConvert.getParsedVersion(ConfigRevision, 3)
                End Get
            End Property

            Public ReadOnly Property Revision As String
                Get
                    ' ConfigRevision wins when it is set and parses. If it is empty or fails to
                    ' parse, ShortFWRevision is used. For example, an empty ConfigRevision with
                    ' ShortFWRevision "2.1.7" gives "2.1.7".
                    If ConfigRevision IsNot Nothing AndAlso ConfigRevision <> "" Then
                        Try
                            Return clsConvert.getParsedVersion(ConfigRevision, 3).ToString(3)
                        Catch ex As Exception
                            Return clsConvert.getParsedVersion(ShortFWRevision, 3).ToString(3)
                        End Try
                    Else
                        Return clsConvert.getParsedVersion(ShortFWRevision, 3).ToString(3)
                    End If
                End Get
            End Property

            Public ReadOnly Property CBRevisionNrToCompareWithFirmwareRev As String
                Get
                    Return Revision
                End Get
            End Property

            Public Property ConfigRevision As String
                Get
                    Return strConfigFWRevOfImageFile
                End Get
                Set(value As String)
                    strConfigFWRevOfImageFile = value
                End Set
            End Property

            Public Property ShortFWRevision As String
                Get
                    Return strFWRevOfImageFile
                End Get
                Set(value As String)
                    strFWRevOfImageFile = value
                End Set
            End Property

            Public ReadOnly Property Branding As enBranding
                Get
                    ' The stored integer is cast as is. The default -1 therefore yields an
                    ' enBranding value of -1, which the branding check does not treat as 0.
                    Return CType(BrandingID, enBranding)
                End Get
            End Property

            Public ReadOnly Property HasDisplayedControlboxName As Boolean
                Get
                    ' A name made only of whitespace counts as absent.
                    Return strDisplayedControlboxIDOfImageFile.Trim() <> ""
                End Get
            End Property

            Public Property DisplayedControlboxName As String
                Get
                    Return strDisplayedControlboxIDOfImageFile
                End Get
                Set(value As String)
                    ' Nothing is stored as an empty string, which keeps HasDisplayedControlboxName
                    ' from dereferencing Nothing.
                    If value Is Nothing Then
                        strDisplayedControlboxIDOfImageFile = ""
                        Return
                    End If
                    strDisplayedControlboxIDOfImageFile = value
                End Set
            End Property

            Public Property BuildNr As Integer
                Get
                    Return intBuildNrOfImageFile
                End Get
                Set(value As Integer)
                    intBuildNrOfImageFile = value
                End Set
            End Property

            Public Property EEPROMImage As Byte()
                Get
                    Return bEpromImage
                End Get
                Set(value As Byte())
                    bEpromImage = value
                End Set
            End Property

            Public Property FWInterlockParameterBlocks As SortedDictionary(Of Version, clsExtendedParameterBlock)
                Get
                    Return dictFWInterlockParameterBlocks
                End Get
                Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                    dictFWInterlockParameterBlocks = value
                End Set
            End Property

            ''' <summary>
            ''' This dictionary is Friend because only the loader fills and reads it. It is the list
            ''' from which late-parsing and non-parsable blocks are sorted out when the active
            ''' firmware is available.
            ''' </summary>
            Friend Property FWInterlockFileStoredNonParsableExtendedParameterBlockList As SortedDictionary(Of Version, clsExtendedParameterBlock)
                Get
                    Return dictFWInterlockFileStoredNonParsableExtendedParameterBlockList
                End Get
                Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                    dictFWInterlockFileStoredNonParsableExtendedParameterBlockList = value
                End Set
            End Property

            Public Property FWInterlockSourceReadableConfigVersion As String
                Get
                    Return strFWInterlockSourceReadableConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockSourceReadableConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockSourceReadableConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    If FWInterlockSourceReadableConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockSourceReadableConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public Property FWInterlockSwitchEndPointConfigVersion As String
                Get
                    Return strFWInterlockSwitchEndPointConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockSwitchEndPointConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockSwitchEndPointConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    If FWInterlockSwitchEndPointConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockSwitchEndPointConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public Property FWInterlockLateParsingConfigVersion As String
                Get
                    Return strFWInterlockLateParsingConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockLateParsingConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockLateParsingConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    If FWInterlockLateParsingConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockLateParsingConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public ReadOnly Property FWInterlockIsLateParsingNecessary As Boolean
                Get
                    ' This is True only for FWInterlock files whose late-parsing version was set.
                    ' The loader sets it only when some block has firmware available in the
                    ' session.
                    Return ParameterStructureType = enParameterStructureType.FWInterlock AndAlso FWInterlockLateParsingConfigVersion <> String.Empty
                End Get
            End Property

            Public Property FWInterlockLateParsingExtendedParameterBlocks As SortedDictionary(Of Version, clsExtendedParameterBlock)
                Get
                    Return dictFWInterlockLateParsingExtendedParameterBlocks
                End Get
                Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                    dictFWInterlockLateParsingExtendedParameterBlocks = value
                End Set
            End Property

            Public Property FWInterlockNonParsableExtendedParameterBlockConfigVersion As String
                Get
                    Return strFWInterlockNonParsableExtendedParameterBlockConfigVersion
                End Get
                Set(value As String)
                    strFWInterlockNonParsableExtendedParameterBlockConfigVersion = value
                End Set
            End Property

            Public ReadOnly Property FWInterlockNonParsableExtendedParameterBlockConfigVersionAsVersion As Version
                Get
                    Dim strDefault As String = "0.0.0"
                    If FWInterlockNonParsableExtendedParameterBlockConfigVersion IsNot String.Empty Then
                        Return clsConvert.getParsedVersion(FWInterlockNonParsableExtendedParameterBlockConfigVersion, 3)
                    Else
                        Return clsConvert.getParsedVersion(strDefault, 3)
                    End If
                End Get
            End Property

            Public ReadOnly Property FWInterlockAreNonParsableExtendedParameterBlocksAvailable As Boolean
                Get
                    ' This is True only for FWInterlock files where at least one extended
                    ' parameter block had no firmware in the session.
                    Return ParameterStructureType = enParameterStructureType.FWInterlock AndAlso FWInterlockNonParsableExtendedParameterBlockConfigVersion <> String.Empty
                End Get
            End Property

            Public Property FWInterlockCurrentNonParsableExtendedParameterBlocks As SortedDictionary(Of Version, clsExtendedParameterBlock)
                Get
                    Return dictFWInterlockCurrentNonParsableExtendedParameterBlocks
                End Get
                Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                    dictFWInterlockCurrentNonParsableExtendedParameterBlocks = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' defines how strict a parameter file is checked before loading
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum enFileCheck As Integer
            ''' <summary>
            ''' BASIC only requires parameterData.xml in the archive, while STRICT runs the full lpf
            ''' validation. Any other integer is treated like STRICT.
            ''' </summary>
            BASIC = 0
            STRICT = 1
        End Enum
#End Region
    End Class
End Namespace
