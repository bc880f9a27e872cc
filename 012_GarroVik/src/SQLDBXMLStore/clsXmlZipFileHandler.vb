Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports GarroVik.ObjectData
Imports GarroVik.Comparer
Imports GarroVik.SRG
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports GarroVik.Logging
Imports GarroVik.Converter
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities
Imports GarroVik.Tools.Logging

Imports GarroVik.DriveTest

Imports GarroVik.GUICommunication

Namespace SQLDBXMLStore
''' <summary>
''' Reads and writes the zip-packaged files the application exchanges: parameter images, touch and
''' power-converter parameters, drive-test, diagnosis, differential, factory, adaptive and link
''' parameter files, zipped config and help containers, and license files. Most loaders pull one
''' named entry out of an archive through clsFileTypes, parse it with XmlDocument and map nodes to
''' objects through the session-bound clsXmlHelper. They return an enCommunicationErrors code and
''' hand results back ByRef. Image parsing keeps its clsParameterFile and XML on the instance until
''' the next load. Config and help documents are loaded once and cached, while ConfigXml and HelpXml
''' collect text that the write methods close and zip.
''' </summary>
Public Class clsXmlZipFileHandler

    ''' <summary>
    ''' Cached config document. getConfigXmlDocument fills it on first use and nothing in this class
    ''' resets it, so the first container name that loads successfully is used for the lifetime of
    ''' the instance, whichever name later callers ask for.
    ''' </summary>
    Private oConfigXmlDocument As XmlDocument = Nothing
    ''' <summary>
    ''' Backing field for DataXmlDocument: the parsed parameterData.xml of the last image file that
    ''' loaded successfully. A failed load does not overwrite it, so after an error it can still
    ''' hold the document of an earlier file while ParameterFile has already been reset.
    ''' </summary>
    Private oDataXmlDocument As XmlDocument = Nothing
    ''' <summary>
    ''' Cached help document, filled on first use by getHelpXmlDocument with the same
    ''' first-load-wins behaviour as the config cache.
    ''' </summary>
    Private oHelpXmlDocument As XmlDocument = Nothing

    ''' <summary>
    ''' Both builders start with only the opening root tag; the write methods append the matching
    ''' closing tag, so all content must be appended between a clear call and a write call for the
    ''' zipped XML to be well formed.
    ''' </summary>
    Private strConfigXml As New Text.StringBuilder("<parameterConfig>")
    Private strHelpXml As New Text.StringBuilder("<parameterHelp>")

    ''' <summary>
    ''' Sentinel configuration name; IsDefaultXMLConfig returns True for it at once, without looking
    ''' for any file under the startup path.
    ''' </summary>
    Public Const C_DEFAULT_XML_CONFIG_NAME As String = "DEFAULT"
    Private lstExportedPCGroupHelper As List(Of Integer)

    ''' <summary>
    ''' Object mapper bound to the session data. Every XML loader here uses it through
    ''' getObjectsFromXml, initObject and getChildObjectsFromNode, so it must be created before any
    ''' load, which the constructor does.
    ''' </summary>
    Private XmlHelper As GarroVik.SQLDBXMLStore.clsXmlHelper = Nothing
    ''' <summary>
    ''' Order matters: SessionData is assigned first because clsXmlHelper is built from it.
    ''' ParameterFile starts as an empty clsParameterFile, so readers see its defaults (ids -1,
    ''' MultiPS, BasicSFamily) before any file is parsed, and both builders are reset to their
    ''' opening tags.
    ''' </summary>
    Public Sub New(oSessionData As ObjectData.ISessionData)
        SessionData = oSessionData
        ParameterFile = New clsParameterFile()
        XmlHelper = New clsXmlHelper(SessionData)
        clearConfigXML()
        clearHelpXML()
    End Sub

    Private Property SessionData As GarroVik.ObjectData.ISessionData = Nothing

    ''' <summary>
    ''' The numeric values are written into parameter.txt as integers by saveLPTParameterFile and
    ''' converted back from those integers by loadLPTParameterFile, so existing numbers must stay
    ''' stable for stored files to keep loading.
    ''' </summary>
    Public Enum EnDeviceFamily
        TOUCH = 0
        TOUCH_UI = 1
    End Enum

    ''' <summary>
    ''' Value type describing one touch parameter file: device family, structure version text and
    ''' the raw parameter string. Because it is a structure, the parameterless default leaves both
    ''' strings Nothing; the Boolean constructor with True sets them to empty strings instead.
    ''' </summary>
    Structure STouchParameter
        ''' <summary>
        ''' Emitted as the Version line by saveLPTParameterFile; loadLPTParameterFile recognises
        ''' that key but does not store its value anywhere.
        ''' </summary>
        Const C_FILE_VERSION As Integer = 3
        Const C_HSTOUCH_PARAMETER_SIZE As Integer = 256
        Const C_DMUI_C__TOUCH_UI_PARAMETER_SIZE As Integer = 512

        Public Property DeviceFamily As EnDeviceFamily
        ''' <summary>
        ''' With bInit False no assignment happens, so the value stays at the structure defaults:
        ''' DeviceFamily TOUCH (0) and both strings Nothing.
        ''' </summary>
        Public Sub New(bInit As Boolean)
            If bInit Then
                Me.DeviceFamily = EnDeviceFamily.TOUCH
                Me.ParameterStructureVersion = ""
                Me.Parameter = ""
            End If
        End Sub

        Public Sub New(oHSTouchParameterDeviceFamily As EnDeviceFamily, sParameterStructureVersion As String, sHSTouchParameter As String)
            Me.DeviceFamily = oHSTouchParameterDeviceFamily
            Me.ParameterStructureVersion = sParameterStructureVersion
            Me.Parameter = sHSTouchParameter
        End Sub
        Public Property ParameterStructureVersion As String
        ''' <summary>
        ''' Converts the stored text with System.Version. An empty string, or Nothing which VB
        ''' compares equal to an empty string, gives 0.0.0 directly; text Version cannot parse also
        ''' gives 0.0.0 instead of throwing. Example: "1.5.0" yields 1.5.0, while "3" or "1.x" both
        ''' yield 0.0.0 because Version needs at least major.minor numeric parts.
        ''' </summary>
        Public ReadOnly Property ParameterStructureVersionAsVersion As Version
            Get

                If Me.ParameterStructureVersion <> "" Then
                    Try

                        Return New Version(Me.ParameterStructureVersion)
                    Catch ex As Exception
                        Return New Version(0, 0, 0)
                    End Try

                Else
                    Return New Version(0, 0, 0)
                End If
            End Get
        End Property

        Public Property Parameter As String
        ''' <summary>
        ''' True when Parameter holds any text. Nothing counts as empty because VB string comparison
        ''' treats Nothing like "", so a default-constructed structure is invalid;
        ''' saveLPTParameterFile applies the same test before writing.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Me.Parameter <> ""
            End Get
        End Property


    End Structure

    ''' <summary>
    ''' Metadata read from one parameter image file: controlbox and firmware identity, revisions,
    ''' branding, display name, build number, the EEPROM image and, for FWInterlock structures, the
    ''' config versions and extended parameter blocks used to decide which local firmware can read
    ''' the file. Only loadAndParseLPFParameterFile fills it; the -1 id defaults mean the value was
    ''' not set.
    ''' </summary>
    Public Class clsParameterFile
        Private oFilePath As GarroVik.Tools.Utilities.SFilePath = Nothing
        Private bSingleSet As Boolean = False
        ''' <summary>
        ''' These two defaults match the fallbacks the parser applies when a file reports platform
        ''' -1 or structure type NotDefined, so an empty instance and a file without these entries
        ''' look the same.
        ''' </summary>
        Private oFirmwarePlatform As GarroVik.Communication.enFirmwareFamily = GarroVik.Communication.enFirmwareFamily.BasicSFamily
        Private oParameterStructureType As GarroVik.ObjectData.enParameterStructureType = GarroVik.ObjectData.enParameterStructureType.MultiPS
        ''' <summary>
        ''' FWInterlock config version strings. String.Empty means the value was not read from a
        ''' file; each has an ...AsVersion companion that parses it to three components and maps the
        ''' empty value to 0.0.0.
        ''' </summary>
        Private strFWInterlockActiveConfigVersion As String = String.Empty
        Private strFWInterlockBaseConfigVersion As String = String.Empty
        Private strFWInterlockEndpointConfigVersion As String = String.Empty
        Private strFWInterlockExtendedParameterEndpointConfigVersion As String = String.Empty
        Private strFWInterlockSourceReadableConfigVersion As String = String.Empty
        Private strFWInterlockSwitchEndPointConfigVersion As String = String.Empty
        Private strFWInterlockLateParsingConfigVersion As String = String.Empty
        Private strFWInterlockNonParsableExtendedParameterBlockConfigVersion As String = String.Empty
        ''' <summary>
        ''' Block maps are keyed by the parsed config revision. SortedDictionary enumerates them in
        ''' ascending version order, which the parser relies on when several blocks qualify, and Add
        ''' throws when two blocks share one version.
        ''' </summary>
        Private dictFWInterlockLateParsingExtendedParameterBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)
        Private dictFWInterlockCurrentNonParsableExtendedParameterBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)
        ''' <summary>
        ''' -1 marks an unknown controlbox or firmware id; readImageFileInfos copies these values
        ''' out as they are, so callers can see -1 when the file supplied no match.
        ''' </summary>
        Private iControlboxID As Integer = -1
        Private iFirmwareID As Integer = -1
        Private strDisplayedControlboxIDOfImageFile As String = ""
        Private oControlboxTypeEn As Global.GarroVik.Communication.Base.DataTypes.EDevice = Global.GarroVik.Communication.Base.DataTypes.EDevice.None
        Private strFWRevOfImageFile As String
        Private strConfigFWRevOfImageFile As String
        Private iBrandingID As Integer = -1
        Private oBrandingOfImageFile As GarroVik.ObjectData.enBranding = GarroVik.ObjectData.enBranding.LD
        Private intBuildNrOfImageFile As Integer = 0
        ''' <summary>
        ''' Nothing until parsing assigns it; loadEEPROMImageLPFFile turns a parse that left it
        ''' Nothing into IMAGEFILE_READ_ERROR.
        ''' </summary>
        Private bEpromImage() As Byte
        Private dictFWInterlockFileStoredNonParsableExtendedParameterBlockList As New SortedDictionary(Of Version, clsExtendedParameterBlock)
        Private dictFWInterlockParameterBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)

        Public Property FilePath As GarroVik.Tools.Utilities.SFilePath
            Get
                Return Me.oFilePath
            End Get
            Set(value As GarroVik.Tools.Utilities.SFilePath)
                Me.oFilePath = value
            End Set
        End Property

        Public Property FirmwarePlatform As GarroVik.Communication.enFirmwareFamily
            Get
                Return Me.oFirmwarePlatform
            End Get
            Set(value As GarroVik.Communication.enFirmwareFamily)
                Me.oFirmwarePlatform = value
            End Set
        End Property

        Public Property ParameterStructureType As GarroVik.ObjectData.enParameterStructureType
            Get
                Return Me.oParameterStructureType
            End Get
            Set(value As GarroVik.ObjectData.enParameterStructureType)
                Me.oParameterStructureType = value
            End Set
        End Property

        Public Property FWInterlockBaseConfigVersion As String
            Get
                Return Me.strFWInterlockBaseConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockBaseConfigVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Parses through clsConvert.getParsedVersion with three components. The initial
        ''' String.Empty value is replaced by "0.0.0" before parsing, so callers always receive a
        ''' Version object even for files that never set the base version.
        ''' </summary>
        Public ReadOnly Property FWInterlockBaseConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockBaseConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockBaseConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        Public Property FWInterlockActiveConfigVersion As String
            Get
                Return Me.strFWInterlockActiveConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockActiveConfigVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Same conversion rule as the base version: three components, unset value treated as
        ''' "0.0.0".
        ''' </summary>
        Public ReadOnly Property FWInterlockActiveConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockActiveConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockActiveConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        Public Property FWInterlockEndpointConfigVersion As String
            Get
                Return Me.strFWInterlockEndpointConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockEndpointConfigVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Same conversion rule as the base version: three components, unset value treated as
        ''' "0.0.0".
        ''' </summary>
        Public ReadOnly Property FWInterlockEndpointConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockEndpointConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockEndpointConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        Public Property FWInterlockExtendedParameterEndpointConfigVersion As String
            Get
                Return Me.strFWInterlockExtendedParameterEndpointConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockExtendedParameterEndpointConfigVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Same conversion rule as the base version: three components, unset value treated as
        ''' "0.0.0".
        ''' </summary>
        Public ReadOnly Property FWInterlockExtendedParameterEndpointConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockExtendedParameterEndpointConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockExtendedParameterEndpointConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        Public Property SingleSet As Boolean
            Get
                Return Me.bSingleSet
            End Get
            Set(value As Boolean)
                Me.bSingleSet = value
            End Set
        End Property

        Public Property BrandingID As Integer
            Get
                Return Me.iBrandingID
            End Get
            Set(value As Integer)
                Me.iBrandingID = value
            End Set
        End Property

        ''' <summary>
        ''' Context entries keyed by enParameterContextType; the parser replaces the whole
        ''' dictionary with the one clsXMLHelperLPFParameterFile builds, so this empty default only
        ''' stays for unparsed instances.
        ''' </summary>
        Public Property ParameterContext As Dictionary(Of GarroVik.ObjectData.enParameterContextType, GarroVik.ObjectData.SEncodedPValue) = New Dictionary(Of GarroVik.ObjectData.enParameterContextType, GarroVik.ObjectData.SEncodedPValue)

        Public Property ControlboxID As Integer
            Get
                Return Me.iControlboxID
            End Get
            Set(value As Integer)
                Me.iControlboxID = value
            End Set
        End Property

        Public Property FirmwareID As Integer
            Get
                Return Me.iFirmwareID
            End Get
            Set(value As Integer)
                Me.iFirmwareID = value
            End Set
        End Property

        Public Property ControlboxTypeEn As Global.GarroVik.Communication.Base.DataTypes.EDevice
            Get
                Return Me.oControlboxTypeEn
            End Get
            Set(value As Global.GarroVik.Communication.Base.DataTypes.EDevice)
                Me.oControlboxTypeEn = value
            End Set
        End Property

        ''' <summary>
        ''' Parsed from Revision, so it already reflects the choice of ConfigRevision over
        ''' ShortFWRevision.
        ''' </summary>
        Public ReadOnly Property RevisionVersion As Version
            Get
                Return clsConvert.getParsedVersion(Me.Revision, 3)
            End Get
        End Property

        ''' <summary>
        ''' Parses ConfigRevision directly without the ShortFWRevision fallback that Revision
        ''' applies.
        ''' </summary>
        Public ReadOnly Property ConfigRevisionVersion As Version
            Get
                Return clsConvert.getParsedVersion(Me.ConfigRevision, 3)
            End Get
        End Property

        ''' <summary>
        ''' Normalised three-component revision. ConfigRevision wins when it is non-empty and
        ''' parses; when it is empty, Nothing, or getParsedVersion throws on it, ShortFWRevision is
        ''' used instead. No Try surrounds the fallback parse, so if ShortFWRevision also fails,
        ''' that exception reaches the caller.
        ''' </summary>
        Public ReadOnly Property Revision As String
            Get
                If Me.ConfigRevision IsNot Nothing AndAlso Me.ConfigRevision <> "" Then
                    Try
                        Return clsConvert.getParsedVersion(Me.ConfigRevision, 3).ToString(3)
                    Catch ex As Exception
                        Return clsConvert.getParsedVersion(Me.ShortFWRevision, 3).ToString(3)
                    End Try
                Else
                    Return clsConvert.getParsedVersion(Me.ShortFWRevision, 3).ToString(3)
                End If
            End Get
        End Property

        Public ReadOnly Property CBRevisionNrToCompareWithFirmwareRev As String
            Get
                Return Me.Revision
            End Get
        End Property

        Public Property ConfigRevision As String
            Get
                Return Me.strConfigFWRevOfImageFile
            End Get
            Set(value As String)
                Me.strConfigFWRevOfImageFile = value
            End Set
        End Property

        Public Property ShortFWRevision As String
            Get
                Return Me.strFWRevOfImageFile
            End Get
            Set(value As String)
                Me.strFWRevOfImageFile = value
            End Set
        End Property

        Public ReadOnly Property Branding As GarroVik.ObjectData.enBranding
            Get
                ' Casts the stored integer straight to enBranding without validation, so the unset
                ' -1 or an id with no matching member reaches the branding check as a raw enum
                ' number.
                Return CType(Me.BrandingID, GarroVik.ObjectData.enBranding)
            End Get
        End Property

        Public ReadOnly Property HasDisplayedControlboxName As Boolean
            Get
                ' Trim keeps whitespace-only names from counting; the field starts as "" and the
                ' setter never stores Nothing, so Trim always has a string to work on.
                Return Me.strDisplayedControlboxIDOfImageFile.Trim() <> ""
            End Get
        End Property

        Public Property DisplayedControlboxName As String
            Get
                Return Me.strDisplayedControlboxIDOfImageFile
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string so HasDisplayedControlboxName can call Trim
                ' without a null reference.
                If value Is Nothing Then
                    Me.strDisplayedControlboxIDOfImageFile = ""
                    Return
                End If
                Me.strDisplayedControlboxIDOfImageFile = value
                ' \p{C} removes Unicode control, format, private-use and unassigned characters,
                ' for example padding NULs, so "CB1" followed by two Chr(0) is stored as "CB1".
                ' Tabs and line breaks are control characters too and are removed as well.
                Me.strDisplayedControlboxIDOfImageFile = System.Text.RegularExpressions.Regex.Replace(Me.strDisplayedControlboxIDOfImageFile, "\p{C}+", String.Empty)
            End Set
        End Property

        Public Property BuildNr As Integer
            Get
                Return Me.intBuildNrOfImageFile
            End Get
            Set(value As Integer)
                Me.intBuildNrOfImageFile = value
            End Set
        End Property

        Public Property EEPROMImage As Byte()
            Get
                Return Me.bEpromImage
            End Get
            Set(value As Byte())
                Me.bEpromImage = value
            End Set
        End Property

        ''' <summary>
        ''' Every extended parameter block found in the file, keyed by config revision, whether or
        ''' not local firmware can read it.
        ''' </summary>
        Public Property FWInterlockParameterBlocks As SortedDictionary(Of Version, clsExtendedParameterBlock)
            Get
                Return Me.dictFWInterlockParameterBlocks
            End Get
            Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                Me.dictFWInterlockParameterBlocks = value
            End Set
        End Property

        ''' <summary>
        ''' Blocks the parser could not match to the local firmware: those above the endpoint of the
        ''' firmware whose base matched the file, or every block when no firmware matched. Friend
        ''' because only the parser in this assembly fills it.
        ''' </summary>
        Friend Property FWInterlockFileStoredNonParsableExtendedParameterBlockList As SortedDictionary(Of Version, clsExtendedParameterBlock)
            Get
                Return Me.dictFWInterlockFileStoredNonParsableExtendedParameterBlockList
            End Get
            Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                Me.dictFWInterlockFileStoredNonParsableExtendedParameterBlockList = value
            End Set
        End Property

        Public Property FWInterlockSourceReadableConfigVersion As String
            Get
                Return Me.strFWInterlockSourceReadableConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockSourceReadableConfigVersion = value
            End Set
        End Property

        Public ReadOnly Property FWInterlockSourceReadableConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockSourceReadableConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockSourceReadableConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        Public Property FWInterlockSwitchEndPointConfigVersion As String
            Get
                Return Me.strFWInterlockSwitchEndPointConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockSwitchEndPointConfigVersion = value
            End Set
        End Property

        Public ReadOnly Property FWInterlockSwitchEndPointConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockSwitchEndPointConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockSwitchEndPointConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        Public Property FWInterlockLateParsingConfigVersion As String
            Get
                Return Me.strFWInterlockLateParsingConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockLateParsingConfigVersion = value
            End Set
        End Property

        Public ReadOnly Property FWInterlockLateParsingConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockLateParsingConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockLateParsingConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        ''' <summary>
        ''' True only for FWInterlock files where the parser recorded a late-parsing version, which
        ''' it does only after finding at least one block whose firmware the session reports as
        ''' available.
        ''' </summary>
        Public ReadOnly Property FWInterlockIsLateParsingNecessary As Boolean
            Get
                Return Me.ParameterStructureType = GarroVik.ObjectData.enParameterStructureType.FWInterlock AndAlso Me.FWInterlockLateParsingConfigVersion <> String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Blocks whose config revision the session can read even though the file's own version
        ''' choice needed help; assigned by the parser only when at least one such block exists.
        ''' </summary>
        Public Property FWInterlockLateParsingExtendedParameterBlocks As SortedDictionary(Of Version, clsExtendedParameterBlock)
            Get
                Return Me.dictFWInterlockLateParsingExtendedParameterBlocks
            End Get
            Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                Me.dictFWInterlockLateParsingExtendedParameterBlocks = value
            End Set
        End Property

        Public Property FWInterlockNonParsableExtendedParameterBlockConfigVersion As String
            Get
                Return Me.strFWInterlockNonParsableExtendedParameterBlockConfigVersion
            End Get
            Set(value As String)
                Me.strFWInterlockNonParsableExtendedParameterBlockConfigVersion = value
            End Set
        End Property

        Public ReadOnly Property FWInterlockNonParsableExtendedParameterBlockConfigVersionAsVersion As Version
            Get
                Dim sDefault As String = "0.0.0"
                If Me.FWInterlockNonParsableExtendedParameterBlockConfigVersion IsNot String.Empty Then
                    Return clsConvert.getParsedVersion(Me.FWInterlockNonParsableExtendedParameterBlockConfigVersion, 3)
                Else
                    Return clsConvert.getParsedVersion(sDefault, 3)
                End If
            End Get
        End Property

        ''' <summary>
        ''' True only for FWInterlock files where the parser found at least one block whose firmware
        ''' the session does not provide; that block's revision is then stored in the version
        ''' string.
        ''' </summary>
        Public ReadOnly Property FWInterlockAreNonParsableExtendedParameterBlocksAvailable As Boolean
            Get
                Return Me.ParameterStructureType = GarroVik.ObjectData.enParameterStructureType.FWInterlock AndAlso Me.FWInterlockNonParsableExtendedParameterBlockConfigVersion <> String.Empty
            End Get
        End Property

        Public Property FWInterlockCurrentNonParsableExtendedParameterBlocks As SortedDictionary(Of Version, clsExtendedParameterBlock)
            Get
                Return Me.dictFWInterlockCurrentNonParsableExtendedParameterBlocks
            End Get
            Set(value As SortedDictionary(Of Version, clsExtendedParameterBlock))
                Me.dictFWInterlockCurrentNonParsableExtendedParameterBlocks = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Replaced as a whole by each parse: success installs the newly parsed object and failure
    ''' installs a fresh empty one, so data from an earlier file never mixes with a new one.
    ''' </summary>
    Public Property ParameterFile As clsParameterFile
    Public Property ExportedPCGroupHelper As List(Of Integer)
        Get
            Return Me.lstExportedPCGroupHelper
        End Get
        Set(value As List(Of Integer))
            Me.lstExportedPCGroupHelper = value
        End Set
    End Property

    Public Property DataXmlDocument As XmlDocument
        Get
            Return Me.oDataXmlDocument
        End Get
        Set(value As XmlDocument)
            Me.oDataXmlDocument = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live builder, not a copy: callers append config text straight into it.
    ''' clearConfigXML swaps in a new builder, so a reference taken before clearing is no longer the
    ''' one written by writeXmlConfigFile.
    ''' </summary>
    Public ReadOnly Property ConfigXml As Text.StringBuilder
        Get
            Return Me.strConfigXml
        End Get
    End Property
    Public ReadOnly Property HelpXml As Text.StringBuilder
        Get
            Return Me.strHelpXml
        End Get
    End Property

    Public Sub clearParameterFilePath()
        Me.ParameterFile.FilePath = Nothing
    End Sub

    ''' <summary>
    ''' Delegates the whole serialisation to oFW.getParameterDataPscString; an omitted oPs is passed
    ''' on as Nothing and the firmware object decides what that means.
    ''' </summary>
    Public Function getXmlFromParameterSetCollection(oFW As clsFirmware, oPsc As clsParameterSetCollection,
                                                     Optional oPs As GarroVik.ObjectData.clsParameterSet = Nothing) As String
        Dim sData As String = String.Empty

        Return oFW.getParameterDataPscString(oPsc, oPs)
    End Function



    ''' <summary>
    ''' Container names used when XMLStartMethod is Userdefined. They are Shared, so a change
    ''' affects every handler, but only handlers whose config or help document is not cached yet.
    ''' </summary>
    Public Shared Property ParameterConfigUserContainer As String = "default_parameterConfig.lcf"
    Public Shared Property ParameterHelpUserContainer As String = "default_parameterConfig.lcf"

    ''' <summary>
    ''' Chooses which container ConfigXmlDocument and HelpXmlDocument load from; it is read only
    ''' when a document is not yet cached.
    ''' </summary>
    Public Shared Property XMLStartMethod As GarroVik.GUICommunication.enXMLStartMethod = GUICommunication.enXMLStartMethod.Standard

    Public ReadOnly Property IsDefaultXMLConfig(strUsedXMLConfig As String) As Boolean
        Get
            If strUsedXMLConfig = C_DEFAULT_XML_CONFIG_NAME Then Return True
            ' The archive is reopened and fully loaded on every property read; nothing is cached
            ' between checks.
            If clsFileTypes.isValidZippedConfigFile(clsSysInfo.getStartupPath(True) & strUsedXMLConfig) Then
                Dim oConfig As New clsConfig
                Dim iError As Integer
                iError = loadZippedConfigFile(oConfig, clsSysInfo.getStartupPath(True) & strUsedXMLConfig)
                If iError = enCommunicationErrors.OK Then
                    ' Parsed with four components so the comparison with the config's
                    ' CTMinRevision and CTMaxRevision uses the Version relational operators over
                    ' all parts.
                    Dim CurrentProductVersion As Version = clsConvert.getParsedVersion(My.Application.Info.Version.ToString, 4)
                    If oConfig.HasCTMinRevison AndAlso CurrentProductVersion < oConfig.CTMinRevision Then Return True
                    If oConfig.HasCTMaxRevison AndAlso CurrentProductVersion > oConfig.CTMaxRevision Then Return True
                    If Not oConfig.Active Then Return True
                    Return False
                Else
                    Return True
                End If
            End If
            Return True

        End Get
    End Property
    ''' <summary>
    ''' Applies the check above to the shared UsedXMLConfig name.
    ''' </summary>
    Public ReadOnly Property IsDefaultXMLConfig As Boolean
        Get
            Return Me.IsDefaultXMLConfig(UsedXMLConfig)

        End Get
    End Property

    ''' <summary>
    ''' Shared across instances; starts as the sentinel, so IsDefaultXMLConfig is True until some
    ''' caller names a real container.
    ''' </summary>
    Public Shared Property UsedXMLConfig As String = C_DEFAULT_XML_CONFIG_NAME


    '**********************************************************************************************************************************************************************
    '*                                 EEPROM File-Interface
    '**********************************************************************************************************************************************************************

    Public Enum enFileCheck
        ''' <summary>
        ''' BASIC only requires a parameterData.xml entry inside the archive; STRICT requires
        ''' clsFileTypes.isValidLPF to accept the whole file. The parser treats any other value like
        ''' STRICT.
        ''' </summary>
        BASIC
        STRICT
    End Enum

    ''' <summary>
    ''' Convenience overloads with the STRICT check; the first passes a throwaway array, so the
    ''' caller only gets the error code and the parsed ParameterFile.
    ''' </summary>
    Public Function loadEEPROMImageLPFFile(ByVal strPath As String, bCheckBranding As Boolean, bCheckDeviceType As Boolean) As GarroVik.enCommunicationErrors
        Return Me.loadEEPROMImageLPFFile(strPath, enFileCheck.STRICT, bCheckBranding, bCheckDeviceType, New Byte() {})
    End Function
    Public Function loadEEPROMImageLPFFile(ByVal strPath As String, bCheckBranding As Boolean, bCheckDeviceType As Boolean, ByRef btImage() As Byte) As GarroVik.enCommunicationErrors
        Return Me.loadEEPROMImageLPFFile(strPath, enFileCheck.STRICT, bCheckBranding, bCheckDeviceType, btImage)
    End Function

    ''' <summary>
    ''' Parses the file into ParameterFile first and only then applies the optional branding and
    ''' controlbox-type checks. A file rejected by those checks therefore still leaves its data in
    ''' ParameterFile and DataXmlDocument. btImage is assigned only when every step succeeds; on any
    ''' failure it keeps the caller's array.
    ''' </summary>
    Public Function loadEEPROMImageLPFFile(ByVal strPath As String, oFileCheck As enFileCheck, bCheckBranding As Boolean, bCheckDeviceType As Boolean, ByRef btImage() As Byte) As GarroVik.enCommunicationErrors
        Dim oError As GarroVik.enCommunicationErrors = Me.loadAndParseLPFParameterFile(strPath, oFileCheck)
        If oError = enCommunicationErrors.OK Then
            If bCheckBranding Then
                Dim oBranding = Me.ParameterFile.Branding
                If Not isImageFileLoadPermittedForUserBranding(oBranding) Then
                    Return enCommunicationErrors.IMAGEFILE_INCOMPATIBLE_ERROR
                End If
            End If
            If bCheckDeviceType Then
                If Not Me.isImageFileLoadPermittedForControlboxType(Me.ParameterFile.ControlboxTypeEn) Then
                    Return enCommunicationErrors.IMAGEFILE_INCOMPATIBLE_ERROR
                End If
            End If
            ' Parsing can succeed even though the file holds no image; that case is reported here
            ' as IMAGEFILE_READ_ERROR instead of OK.
            If Me.ParameterFile.EEPROMImage Is Nothing Then
                oError = enCommunicationErrors.IMAGEFILE_READ_ERROR
            Else
                btImage = Me.ParameterFile.EEPROMImage
            End If
        End If
        Return oError
    End Function

    ''' <summary>
    ''' STRICT overload, used by readImageFileInfos.
    ''' </summary>
    Private Function loadAndParseLPFParameterFile(ByVal strPath As String) As GarroVik.enCommunicationErrors
        Return Me.loadAndParseLPFParameterFile(strPath, enFileCheck.STRICT)
    End Function

    ''' <summary>
    ''' Commits the ByRef results to the instance only on success. On failure ParameterFile becomes
    ''' a fresh empty object, while DataXmlDocument keeps whatever document was stored before.
    ''' </summary>
    Private Function loadAndParseLPFParameterFile(ByVal strPath As String, oFileCheck As enFileCheck) As GarroVik.enCommunicationErrors
        Dim oParameterFile As clsParameterFile = Nothing
        Dim DataXmlDocument As XmlDocument = Nothing
        Dim iError As enCommunicationErrors = loadAndParseLPFParameterFile(strPath, oFileCheck, oParameterFile, DataXmlDocument)
        If iError = enCommunicationErrors.OK Then
            Me.ParameterFile = oParameterFile
            Me.DataXmlDocument = DataXmlDocument
            Return iError
        Else
            Me.ParameterFile = New clsParameterFile ' so that nothing can be read except the file name
        End If

        Return iError


    End Function

    ''' <summary>
    ''' Validates the archive, reads parameterData.xml, strips control characters and builds a new
    ''' clsParameterFile from the XML. For FWInterlock structures it also sorts the file's extended
    ''' parameter blocks into those the session's firmware can read and those it cannot, and picks
    ''' the config versions used for reading and switching. oDataXmlDocument is set as soon as
    ''' LoadXml succeeds, even if later steps fail; any exception becomes IMAGEFILE_READ_ERROR.
    ''' </summary>
    Private Function loadAndParseLPFParameterFile(ByVal strPath As String, oFileCheck As enFileCheck, ByRef oParameterFile As clsParameterFile, ByRef oDataXmlDocument As XmlDocument) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim strParameterWithChrNil As String = String.Empty

        ' Perform a standard test for the parameter file
        Select Case oFileCheck
            ' Each failed pre-check returns before the archive is read, leaving both ByRef outputs
            ' as the caller passed them.
            Case enFileCheck.BASIC
                If Not clsFileTypes.isFileInZipFile(strPath, "parameterData.xml") Then Return enCommunicationErrors.IMAGEFILE_READ_ERROR
            Case enFileCheck.STRICT
                If Not clsFileTypes.isValidLPF(strPath) Then Return enCommunicationErrors.IMAGEFILE_READ_ERROR
            Case Else
                If Not clsFileTypes.isValidLPF(strPath) Then Return enCommunicationErrors.IMAGEFILE_READ_ERROR
        End Select


        Try
            ' FILE_READ_ERROR from this read is remapped to IMAGEFILE_READ_ERROR further down; any
            ' other non-OK code is returned unchanged.
            iError = clsFileTypes.loadZipFileToString(strParameterWithChrNil, strPath, "parameterData.xml")
            If iError = enCommunicationErrors.OK Then
                ' Removes control and format characters such as NUL padding, which LoadXml would
                ' reject. Tabs and line breaks are removed too, which does not matter between
                ' elements but also shortens any text values that contained them.
                strParameterWithChrNil = System.Text.RegularExpressions.Regex.Replace(strParameterWithChrNil, "\p{C}+", String.Empty)
                Dim oParameterXmlDocument As New XmlDocument
                oParameterXmlDocument.LoadXml(strParameterWithChrNil)
                oDataXmlDocument = oParameterXmlDocument

                If strParameterWithChrNil.Length > 1 Then
                    oParameterFile = New clsParameterFile
                    oParameterFile.FilePath = New GarroVik.Tools.Utilities.SFilePath(strPath)
                    oParameterFile.SingleSet = clsXMLHelperLPFParameterFile.isSingleExportedSet(oParameterXmlDocument)

                    ' The helper returns -1 when the file has no platform entry; such a file is
                    ' treated as BasicSFamily, the same as the class default.
                    Dim oFirmwarePlatform As Integer = clsXMLHelperLPFParameterFile.getFirmwarePlatform(oParameterXmlDocument)
                    If oFirmwarePlatform = -1 Then oFirmwarePlatform = GarroVik.Communication.enFirmwareFamily.BasicSFamily
                    oParameterFile.FirmwarePlatform = CType(oFirmwarePlatform, GarroVik.Communication.enFirmwareFamily)

                    Dim oParameterStructureType As Integer = clsXMLHelperLPFParameterFile.getParameterStructureType(oParameterXmlDocument)
                    ' NotDefined is mapped to MultiPS, matching the field default, so such files
                    ' follow the non-FWInterlock path below.
                    If oParameterStructureType = ObjectData.enParameterStructureType.NotDefined Then oParameterStructureType = ObjectData.enParameterStructureType.MultiPS
                    oParameterFile.ParameterStructureType = oParameterStructureType

                    oParameterFile.BrandingID = clsXMLHelperLPFParameterFile.getBrandingForImage(oParameterXmlDocument)
                    oParameterFile.ParameterContext = clsXMLHelperLPFParameterFile.getParameterContext(oParameterXmlDocument)
                    ' Only FWInterlock files carry active, endpoint, base and extended-block data;
                    ' every other structure type reads firmware and controlbox ids directly in the
                    ' Else branch.
                    If oParameterFile.ParameterStructureType = ObjectData.enParameterStructureType.FWInterlock Then

                        oParameterFile.ControlboxID = clsXMLHelperLPFParameterFile.getControlboxID(oParameterXmlDocument)
                        oParameterFile.FWInterlockActiveConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockActive(oParameterXmlDocument)
                        oParameterFile.FWInterlockEndpointConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockEndpoint(oParameterXmlDocument)
                        oParameterFile.FWInterlockExtendedParameterEndpointConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockExtendedParameterBlockEndpoint(oParameterXmlDocument)
                        oParameterFile.FWInterlockBaseConfigVersion = clsXMLHelperLPFParameterFile.getFWInterlockBase(oParameterXmlDocument)

                        ' Check the extended parameter blocks stored in the file
                        Dim lstExtParamBlocksFromLpfValues As List(Of clsExtendedParameterBlock) = Me.XmlHelper.getObjectsFromXml(Of clsExtendedParameterBlock)(oParameterXmlDocument, "", False)
                        ' May be Nothing when the session knows no controlbox with this id; then
                        ' no firmware can match, every block counts as non-parsable, and no block
                        ' can qualify for late parsing.
                        Dim cb As GarroVik.ObjectData.clsControlbox = SessionData.getControlbox(oParameterFile.ControlboxID, False)
                        Dim oExistingFirmware As clsFirmware = Nothing
                        If lstExtParamBlocksFromLpfValues IsNot Nothing Then
                            ' make an intermediate decision for FirmwareBase based on FW due to Databaseversion incompatibility
                            If cb IsNot Nothing AndAlso cb.FirmwareList IsNot Nothing Then
                                ' Picks the first local firmware whose FWInterlockBase config
                                ' revision equals the revision of any block in the file; both
                                ' loops stop at the first hit, so firmware list order decides
                                ' between candidates. Example: blocks 1.2.0 and 1.3.0 with local
                                ' bases 1.1.0 and 1.3.0 select the firmware based on 1.3.0.
                                For Each oFW As clsFirmware In cb.FirmwareList
                                    For Each oExtParamBlock As clsExtendedParameterBlock In lstExtParamBlocksFromLpfValues
                                        If oFW.FWInterlockBase.ConfigRevisionVersion.CompareTo(oExtParamBlock.ConfigRevisionVersion) = 0 Then
                                            oExistingFirmware = oFW
                                            Exit For
                                        End If
                                    Next
                                    If oExistingFirmware IsNot Nothing Then Exit For
                                Next
                            End If
                            ' FirmwareID comes from the first block whose ConfigRevision string
                            ' equals the active config version text. This is a string comparison,
                            ' so "1.2" and "1.2.0" do not match; without a match FirmwareID stays
                            ' -1.
                            For Each oExtParamBlockFile As clsExtendedParameterBlock In lstExtParamBlocksFromLpfValues
                                If oExtParamBlockFile.ConfigRevision.CompareTo(oParameterFile.FWInterlockActiveConfigVersion) = 0 Then
                                    oParameterFile.FirmwareID = oExtParamBlockFile.FK_FirmwareID
                                    Exit For
                                End If

                            Next
                            Dim dictFWInterlockExtendedParamBlocksFile As New SortedDictionary(Of Version, clsExtendedParameterBlock)
                            Dim dictFWInterlockExtendedNonparseableParamBlocksFile As New SortedDictionary(Of Version, clsExtendedParameterBlock)
                            ' Every block goes into the full map. A block also enters the
                            ' non-parsable map when no firmware matched or its revision is above
                            ' that firmware's FWInterlockEndpoint. Example: endpoint 1.4.0 with
                            ' blocks 1.3.0 and 1.5.0 marks only 1.5.0. Two blocks with the same
                            ' revision make Add throw, which ends the load as
                            ' IMAGEFILE_READ_ERROR.
                            For Each oExtParamBlockFile As clsExtendedParameterBlock In lstExtParamBlocksFromLpfValues
                                If oExistingFirmware Is Nothing OrElse oExtParamBlockFile.ConfigRevisionVersion.CompareTo(oExistingFirmware.FWInterlockEndpoint.ConfigRevisionVersion) > 0 Then
                                    dictFWInterlockExtendedNonparseableParamBlocksFile.Add(oExtParamBlockFile.ConfigRevisionVersion, oExtParamBlockFile)
                                End If
                                dictFWInterlockExtendedParamBlocksFile.Add(oExtParamBlockFile.ConfigRevisionVersion, oExtParamBlockFile)
                            Next
                            oParameterFile.FWInterlockParameterBlocks = dictFWInterlockExtendedParamBlocksFile
                            oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList = dictFWInterlockExtendedNonparseableParamBlocksFile

                        End If
                        ' Both chosen versions start at the file's base config version and are
                        ' only raised below when the session holds a matching firmware.
                        Dim sChosenConfigVersion As String = oParameterFile.FWInterlockBaseConfigVersion
                        Dim sChosenEndpointConfigVersion As String = oParameterFile.FWInterlockBaseConfigVersion
                        Dim bFWInterlockLateParsingAvailable As Boolean = False
                        Dim sFWInterlockSelectedConfigVersion As String = String.Empty
                        Dim bFWInterlockNonParsableExtendedParameterBlockAvailable As Boolean = False
                        Dim sFWInterlockNonParsableExtendedParameterBlockConfigVersion As String = String.Empty
                        Dim dictFWInterlockLateParsingParamBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)
                        Dim dictFWInterlockNonParsableExtParamBlocks As New SortedDictionary(Of Version, clsExtendedParameterBlock)
                        ' First case: the file's active config version exists locally. It becomes
                        ' the version for reading and switching, and the endpoint version replaces
                        ' it for switching when that firmware exists too. Only the stored
                        ' non-parsable blocks are then re-examined: available ones become
                        ' late-parsing blocks under the active version, the rest stay
                        ' non-parsable.
                        If cb IsNot Nothing AndAlso SessionData.isFirmwareAvailable(cb, oParameterFile.FWInterlockActiveConfigVersion, True) Then
                            sChosenConfigVersion = oParameterFile.FWInterlockActiveConfigVersion
                            sChosenEndpointConfigVersion = oParameterFile.FWInterlockActiveConfigVersion
                            If SessionData.isFirmwareAvailable(cb, oParameterFile.FWInterlockEndpointConfigVersion, True) Then
                                sChosenEndpointConfigVersion = oParameterFile.FWInterlockEndpointConfigVersion
                            End If

                            If oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList IsNot Nothing OrElse oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList.Count = 0 Then
                                ' Ascending version order means that with several unreadable
                                ' blocks the highest one's revision is the value left in the
                                ' non-parsable version string.
                                For Each oExtParamBlock As clsExtendedParameterBlock In oParameterFile.FWInterlockFileStoredNonParsableExtendedParameterBlockList.Values
                                    If SessionData.isFirmwareAvailable(cb, oExtParamBlock.ConfigRevision, True) Then
                                        bFWInterlockLateParsingAvailable = True
                                        sFWInterlockSelectedConfigVersion = oParameterFile.FWInterlockActiveConfigVersion
                                        dictFWInterlockLateParsingParamBlocks.Add(oExtParamBlock.ConfigRevisionVersion, oExtParamBlock)
                                    Else
                                        bFWInterlockNonParsableExtendedParameterBlockAvailable = True
                                        sFWInterlockNonParsableExtendedParameterBlockConfigVersion = oExtParamBlock.ConfigRevision
                                        dictFWInterlockNonParsableExtParamBlocks.Add(oExtParamBlock.ConfigRevisionVersion, oExtParamBlock)
                                    End If
                                Next
                            End If

                        Else
                            ' Second case: the active version is unavailable or no controlbox was
                            ' found. All file blocks are checked in ascending order; each
                            ' available one becomes a late-parsing block and overwrites the read
                            ' and switch versions, so the highest available block wins. Example:
                            ' 1.2.0 and 1.3.0 available, 1.5.0 not, gives read and switch version
                            ' 1.3.0 and non-parsable version 1.5.0.
                            If oParameterFile.FWInterlockParameterBlocks IsNot Nothing OrElse oParameterFile.FWInterlockParameterBlocks.Count = 0 Then
                                For Each oExtParamBlock As clsExtendedParameterBlock In oParameterFile.FWInterlockParameterBlocks.Values
                                    If cb IsNot Nothing AndAlso SessionData.isFirmwareAvailable(cb, oExtParamBlock.ConfigRevision, True) Then
                                        bFWInterlockLateParsingAvailable = True
                                        sFWInterlockSelectedConfigVersion = oExtParamBlock.ConfigRevision
                                        dictFWInterlockLateParsingParamBlocks.Add(oExtParamBlock.ConfigRevisionVersion, oExtParamBlock)
                                        sChosenConfigVersion = oExtParamBlock.ConfigRevision
                                        sChosenEndpointConfigVersion = oExtParamBlock.ConfigRevision
                                    Else
                                        bFWInterlockNonParsableExtendedParameterBlockAvailable = True
                                        sFWInterlockNonParsableExtendedParameterBlockConfigVersion = oExtParamBlock.ConfigRevision
                                        dictFWInterlockNonParsableExtParamBlocks.Add(oExtParamBlock.ConfigRevisionVersion, oExtParamBlock)
                                    End If
                                Next
                            End If
                        End If

                        ' Set for every FWInterlock file, even when nothing better than the base
                        ' version was found.
                        oParameterFile.FWInterlockSwitchEndPointConfigVersion = sChosenEndpointConfigVersion
                        oParameterFile.FWInterlockSourceReadableConfigVersion = sChosenConfigVersion

                        ' Late-parsing and non-parsable data are written only when at least one
                        ' block qualified, so FWInterlockIsLateParsingNecessary and
                        ' FWInterlockAreNonParsableExtendedParameterBlocksAvailable stay False
                        ' otherwise.
                        If bFWInterlockLateParsingAvailable Then
                            oParameterFile.FWInterlockLateParsingConfigVersion = sFWInterlockSelectedConfigVersion
                            oParameterFile.FWInterlockLateParsingExtendedParameterBlocks = dictFWInterlockLateParsingParamBlocks
                        End If
                        If bFWInterlockNonParsableExtendedParameterBlockAvailable Then
                            oParameterFile.FWInterlockNonParsableExtendedParameterBlockConfigVersion = sFWInterlockNonParsableExtendedParameterBlockConfigVersion
                            oParameterFile.FWInterlockCurrentNonParsableExtendedParameterBlocks = dictFWInterlockNonParsableExtParamBlocks
                        End If

                    Else
                        ' Non-FWInterlock structures store firmware and controlbox ids directly in
                        ' the file, with no version negotiation against the session.
                        oParameterFile.FirmwareID = clsXMLHelperLPFParameterFile.getFirmwareIdFromLpfFile(oParameterXmlDocument)
                        oParameterFile.ControlboxID = clsXMLHelperLPFParameterFile.getControlboxIdFromLpfFile(oParameterXmlDocument)
                    End If
                    oParameterFile.ControlboxTypeEn = clsXMLHelperLPFParameterFile.getControlBoxTypeForImage(oParameterXmlDocument)
                    Dim sDispControlboxID As String = clsXMLHelperLPFParameterFile.getCustomStationIDForImage(oParameterXmlDocument)
                    ' Nothing and empty both end as an empty name; any other text passes through
                    ' the setter, which strips control characters.
                    If sDispControlboxID Is Nothing OrElse sDispControlboxID = "" Then
                        oParameterFile.DisplayedControlboxName = ""
                    Else
                        oParameterFile.DisplayedControlboxName = sDispControlboxID
                    End If
                    oParameterFile.BuildNr = clsXMLHelperLPFParameterFile.getBuildNrForImage(oParameterXmlDocument)

                    ' ConfigRevision is always stored normalised to three components. When the
                    ' file has none, it is derived from ShortFWRevision, so Revision later returns
                    ' the same value in both cases.
                    oParameterFile.ShortFWRevision = clsXMLHelperLPFParameterFile.getFWRevisionForImage(oParameterXmlDocument)
                    Dim strConfigRevision As String = clsXMLHelperLPFParameterFile.getConfigRevisonForImage(oParameterXmlDocument)
                    If strConfigRevision Is Nothing OrElse strConfigRevision = "" Then
                        oParameterFile.ConfigRevision = clsConvert.getParsedVersion(oParameterFile.ShortFWRevision, 3).ToString(3) ' Use revision part of FWRevision
                    Else
                        oParameterFile.ConfigRevision = clsConvert.getParsedVersion(strConfigRevision, 3).ToString(3)
                    End If

                    ' May be Nothing when the file has no image; the public loader checks this
                    ' after the parse.
                    oParameterFile.EEPROMImage = clsXMLHelperLPFParameterFile.getEpromImageFromLpfFile(oParameterXmlDocument)

                    ' Debug-mode trace of the identity fields just parsed, sent to
                    ' clsFastDebugLogger under the "CT-CMD" tag; FilePath is already set at this
                    ' point.
                    clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile loaded: " & oParameterFile.FilePath.ToString, "", "CT-CMD", CType(3, enLogType), CType(0, enLogStatus))

                    clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile CBID: " & oParameterFile.ControlboxID, "", "CT-CMD", CType(3, enLogType), CType(0, enLogStatus))
                    clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile FWID: " & oParameterFile.FirmwareID, "", "CT-CMD", CType(3, enLogType), CType(0, enLogStatus))
                    clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile CB/FWRev: " & oParameterFile.ControlboxTypeEn.ToString & " / " & oParameterFile.ShortFWRevision, "", "CT-CMD", CType(3, enLogType), CType(0, enLogStatus))
                    clsFastDebugLogger.doFastLoggingDebugMode("ParameterFile ConfigRev: " & oParameterFile.ConfigRevision, "", "CT-CMD", CType(3, enLogType), CType(0, enLogStatus))

                Else
                    iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
                End If
            ElseIf iError = enCommunicationErrors.FILE_READ_ERROR Then
                iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
            End If

        Catch ex As Exception
            iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
        End Try

        Return iError

    End Function

    ''' <summary>
    ''' Parses the file with the STRICT check, which replaces ParameterFile, and copies identity
    ''' fields into the optional ByRef arguments. On failure the arguments keep the caller's values
    ''' and ParameterFile is left empty. strFWRevisionOfFile receives Revision, so the config
    ''' revision is reported when the file has one.
    ''' </summary>
    Public Function readImageFileInfos(ByVal strPath As String,
                                   Optional ByRef oParameterStructureType As GarroVik.ObjectData.enParameterStructureType = GarroVik.ObjectData.enParameterStructureType.Unknown,
                                   Optional ByRef oCBTypeOfFile As Global.GarroVik.Communication.Base.DataTypes.EDevice = Global.GarroVik.Communication.Base.DataTypes.EDevice.None,
                                   Optional ByRef strFWRevisionOfFile As String = "",
                                   Optional ByRef intControlboxID As Integer = -1,
                                   Optional ByRef intFWID As Integer = -1) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Try

            iError = loadAndParseLPFParameterFile(strPath)

        Catch ex As Exception
            iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
        End Try
        If iError = enCommunicationErrors.OK Then
            oParameterStructureType = Me.ParameterFile.ParameterStructureType
            strFWRevisionOfFile = Me.ParameterFile.Revision
            oCBTypeOfFile = Me.ParameterFile.ControlboxTypeEn
            intControlboxID = Me.ParameterFile.ControlboxID
            intFWID = Me.ParameterFile.FirmwareID
        End If

        Return iError

    End Function

    ''' <summary>
    ''' Reads the metadata of the first parameter set collection of the first firmware in a
    ''' parameter file, using a clsXMLConfigToolStore query layer. Unlike the image parser, it
    ''' passes the text to LoadXml without removing control characters. If no firmware or collection
    ''' is found, dictPSCMetadata keeps the caller's value while the result stays OK; exceptions
    ''' become FILE_READ_ERROR.
    ''' </summary>
    Public Function getPSCMetadataFromLPFFile(strPath As String, ByRef dictPSCMetadata As Dictionary(Of enMetadataType, String)) As GarroVik.enCommunicationErrors

        Dim oPscMetadata As New Dictionary(Of enMetadataType, String)
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim strParameterWithChrNil As String = String.Empty

        Try
            iError = GarroVik.ObjectData.clsFileTypes.loadZipFileToString(strParameterWithChrNil, strPath, "parameterData.xml")
            If iError = enCommunicationErrors.OK Then
                Dim oXmlHelper As clsDBXMLStore = New GarroVik.SQLDBXMLStore.clsXMLConfigToolStore(SessionData)
                Dim oParameterXmlDocument As XmlDocument = New XmlDocument
                oParameterXmlDocument.LoadXml(strParameterWithChrNil)

                Dim oCandidateList As List(Of clsFirmware) = oXmlHelper.select(Of GarroVik.ObjectData.clsFirmware)(oParameterXmlDocument)
                If oCandidateList IsNot Nothing AndAlso oCandidateList.Count > 0 Then
                    ' Only the first firmware candidate and its first collection are queried; any
                    ' further ones are ignored.
                    Dim PscCandidateList = oXmlHelper.select(Of clsParameterSetCollection, clsFirmware)(True, False, oParameterXmlDocument, oCandidateList(0), clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                    If PscCandidateList.Count > 0 Then
                        oXmlHelper.select(Of GarroVik.ObjectData.clsMetadataElement, clsParameterSetCollection)(True, True, oParameterXmlDocument, PscCandidateList(0), clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation).ForEach(
                            Sub(o)
                                ' When a metadata type appears more than once, the first value
                                ' wins and later ones are dropped.
                                If Not oPscMetadata.ContainsKey(o.MetadataTypeEn) Then
                                    oPscMetadata.Add(o.MetadataTypeEn, o.Value)
                                End If
                            End Sub
                                                                                                                                )
                        dictPSCMetadata = oPscMetadata
                    End If

                End If
            End If
        Catch ex As Exception
            iError = enCommunicationErrors.FILE_READ_ERROR
        End Try


        Return iError
    End Function
    ''' <summary>
    ''' IsLDMember sessions may load any type. Otherwise the device type must be known to the
    ''' session; with a security role loaded it must also be visible, without a role any known
    ''' controlbox is allowed. Example: known but hidden type with a role loaded gives False; the
    ''' same type with no role loaded gives True.
    ''' </summary>
    Public Function isImageFileLoadPermittedForControlboxType(oDeviceType As Global.GarroVik.Communication.Base.DataTypes.EDevice) As Boolean
        If SessionData.IsLDMember Then Return True
        Dim oControlbox As GarroVik.ObjectData.clsControlbox = SessionData.getControlbox(oDeviceType, False)
        If oControlbox IsNot Nothing AndAlso SessionData.IsSecurityRoleLoaded AndAlso oControlbox.IsVisible Then
            Return True
        ElseIf oControlbox Is Nothing OrElse (SessionData.IsSecurityRoleLoaded AndAlso Not oControlbox.IsVisible) Then
            Return False
        ElseIf oControlbox IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unknown is rejected first, even for IsLDMember sessions; members then accept anything.
    ''' Others accept the enBranding.LD value or the branding of their own customer. Example: a
    ''' non-member whose customer branding differs from a file's non-LD branding gets False.
    ''' </summary>
    Public Function isImageFileLoadPermittedForUserBranding(oCBBranding As GarroVik.ObjectData.enBranding) As Boolean
        If oCBBranding = enBranding.Unknown Then Return False
        If SessionData.IsLDMember Then Return True
        If oCBBranding = GarroVik.ObjectData.enBranding.LD Then Return True
        If oCBBranding = SessionData.Customer.Branding.BrandingEn Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Reads parameter.txt from the archive. A single non-empty line is the whole parameter string,
    ''' with family TOUCH and an empty structure version. Several lines are parsed as
    ''' case-insensitive key=value pairs, and a missing StructureVersion gets a per-family default.
    ''' oTouchParameter is reset before reading, so callers receive an empty TOUCH value on any
    ''' error.
    ''' </summary>
    Public Function loadLPTParameterFile(ByVal strPath As String, ByRef oTouchParameter As STouchParameter) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim sParameterWithChrNil As String = ""
        Dim oDeviceFamily As EnDeviceFamily = EnDeviceFamily.TOUCH ' Fallback --> Touch

        Dim sParameterStructureVersion As String = String.Empty
        Dim sData As String = ""

        oTouchParameter = New STouchParameter(EnDeviceFamily.TOUCH, "", "")
        iError = clsFileTypes.loadZipFileToString(sParameterWithChrNil, strPath, "parameter.txt")
        ' Both read errors are reported as IMAGEFILE_READ_ERROR; any other non-OK code is returned
        ' unchanged with oTouchParameter still empty.
        If iError = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse iError = enCommunicationErrors.FILE_READ_ERROR Then
            iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
        ElseIf iError = enCommunicationErrors.OK Then
            ' Splits on Environment.NewLine only, so text using a different line-ending style
            ' stays one piece and is taken as the single-line form.
            Dim sLPTParameters() As String = sParameterWithChrNil.Split(New String() {System.Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            If sLPTParameters.Length = 1 Then
                oTouchParameter.Parameter = sLPTParameters(0)
            Else
                Try
                    For Each sParameterDataSet As String In sLPTParameters
                        ' Splits at every '=', so "Data=ab=c" stores only "ab". A recognised key
                        ' with no '=' throws on index 1 and the whole file becomes
                        ' IMAGEFILE_READ_ERROR; unknown keys are skipped.
                        Dim sDataSet() As String = sParameterDataSet.Split("="c)
                        Select Case sDataSet(0).ToLower
                            Case "Version".ToLower
                                ' no handover for the version
                            Case "DeviceFamily".ToLower
                                ' CType from String converts the numeric text, so "1" becomes
                                ' TOUCH_UI; member names such as "TOUCH_UI" throw and fail the
                                ' load, and numbers with no matching member are accepted as raw
                                ' values.
                                oDeviceFamily = CType(sDataSet(1), EnDeviceFamily)
                            Case "Data".ToLower
                                sData = sDataSet(1)
                            Case "StructureVersion".ToLower
                                sParameterStructureVersion = sDataSet(1)
                        End Select
                    Next

                    ' Example: DeviceFamily=1 with no StructureVersion line gets "1.5.0"; family 0
                    ' or any other family gets "0.0.0".
                    If sParameterStructureVersion = "" Then
                        Select Case oDeviceFamily
                            Case EnDeviceFamily.TOUCH
                                sParameterStructureVersion = "0.0.0"
                            Case EnDeviceFamily.TOUCH_UI
                                sParameterStructureVersion = "1.5.0"
                            Case Else
                                sParameterStructureVersion = "0.0.0"
                        End Select
                    End If
                    oTouchParameter = New STouchParameter(oDeviceFamily, sParameterStructureVersion, sData)

                Catch ex As Exception
                    iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
                End Try

            End If
        End If

        Return iError
    End Function

    ''' <summary>
    ''' Writes the four key=value lines that loadLPTParameterFile reads, with DeviceFamily as its
    ''' integer and the constant file version. An empty or Nothing Parameter writes nothing and
    ''' returns DATA_NOT_AVAILABLE.
    ''' </summary>
    Public Function saveLPTParameterFile(ByVal strFilename As String, oTouchParameter As STouchParameter) As GarroVik.enCommunicationErrors
        Dim oStringBuilder As New Text.StringBuilder
        Dim iError As GarroVik.enCommunicationErrors


        If oTouchParameter.Parameter <> String.Empty Then
            oStringBuilder.AppendLine("DeviceFamily=" & CInt(oTouchParameter.DeviceFamily).ToString)
            oStringBuilder.AppendLine("Version=" & STouchParameter.C_FILE_VERSION.ToString)
            oStringBuilder.AppendLine("Data=" & oTouchParameter.Parameter)
            oStringBuilder.AppendLine("StructureVersion=" & oTouchParameter.ParameterStructureVersion.ToString)
            iError = GarroVik.ObjectData.clsFileTypes.saveStringToZipFile(oStringBuilder.ToString, strFilename, "parameter.txt")
        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If


        Return iError

    End Function

    '**********************************************************************************************************************************************************************
    '*                                 LD TestSequenceData Interface
    '**********************************************************************************************************************************************************************
    Public Function loadLDTDriveTestTestSequenceFile(ByRef oTestSequenceData As GarroVik.DriveTest.clsDriveTestTestSequence,
                                                     ByVal strPath As String) As GarroVik.enCommunicationErrors
        ' Reads parameterDriveTestTestSequence.xml, takes the first 'ldtestsequence' object, then
        ' rebuilds its CommonParameter and FWDependendParameter lists from the document according
        ' to FileFormatVersionEnum. Version 1 nodes are read as clsDriveTestMeasurementBaseV1 and
        ' wrapped into V2 objects; version 2 nodes are read as V2 together with their range
        ' children. oTestSequenceData is replaced by an empty object before reading.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        ' Load the TestSequence file
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty

        oTestSequenceData = New GarroVik.DriveTest.clsDriveTestTestSequence ' so that nothing can be read except the file name


        iError = clsFileTypes.loadZipFileToString(strData, strPath, "parameterDriveTestTestSequence.xml")
        If iError = enCommunicationErrors.OK Then


            Try
                oXmlDocument.LoadXml(strData)
                Dim HelperStore As clsXMLStore = New clsXMLStore(SessionData, oXmlDocument)
                Dim lstData As List(Of GarroVik.DriveTest.clsDriveTestTestSequence) = Me.XmlHelper.getObjectsFromXml(Of GarroVik.DriveTest.clsDriveTestTestSequence)(oXmlDocument, "ldtestsequence", False)
                ' A document without a sequence header is FILE_INCOMPATIBLE_ERROR;
                ' oTestSequenceData then stays the empty object.
                If lstData Is Nothing OrElse lstData.Count < 1 Then
                    iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
                If iError = enCommunicationErrors.OK Then
                    oTestSequenceData = lstData.Item(0)

                    Dim lstnCommonParameterList As New List(Of GarroVik.DriveTest.clsDriveTestMeasurementBaseV2)
                    Dim lstnFWDependendParameterList As New List(Of GarroVik.DriveTest.clsDriveTestMeasurementBaseV2)

                    Select Case oTestSequenceData.FileFormatVersionEnum
                        Case GarroVik.DriveTest.clsDriveTestTestSequence.enFileFormatVersion.Version_1
                            Dim sTableName As String = clsXmlHelper.getTableNameFromObjType(GetType(GarroVik.DriveTest.clsDriveTestMeasurementBaseV2)) ' Because the Base TN will be changed to clsDriveTestMeasurementBase


                            Dim oNl = clsXmlHelper.getNodeList(oXmlDocument, sTableName, "CommonParameter", Nothing)
                            ' V1 nodes are found under the V2 table name, mapped to the V1 class
                            ' and converted by the V2 constructor; no range children are read for
                            ' them.
                            For Each oNode As XmlNode In oNl
                                lstnCommonParameterList.Add(New GarroVik.DriveTest.clsDriveTestMeasurementBaseV2(Me.XmlHelper.initObject(Of GarroVik.DriveTest.clsDriveTestMeasurementBaseV1)(oNode, sTableName, False)))
                            Next
                            Dim oNlFW = clsXmlHelper.getNodeList(oXmlDocument, sTableName, "FWDependendParameter", Nothing)
                            For Each oNode As XmlNode In oNlFW
                                lstnFWDependendParameterList.Add(New GarroVik.DriveTest.clsDriveTestMeasurementBaseV2(Me.XmlHelper.initObject(Of GarroVik.DriveTest.clsDriveTestMeasurementBaseV1)(oNode, sTableName, False)))
                            Next
                        Case GarroVik.DriveTest.clsDriveTestTestSequence.enFileFormatVersion.Version_2

                            Dim oNl = clsXmlHelper.getNodeList(oXmlDocument, clsXmlHelper.getTableNameFromObjType(GetType(GarroVik.DriveTest.clsDriveTestMeasurementBaseV2)), "CommonParameter", Nothing)
                            For Each oNode As XmlNode In oNl
                                Dim oDriveTestMeasurements As GarroVik.DriveTest.clsDriveTestMeasurementBaseV2 = Me.XmlHelper.initObject(Of GarroVik.DriveTest.clsDriveTestMeasurementBaseV2)(oNode, False)
                                ' A trailing '*' on the stored name is removed, and TrimEnd strips
                                ' every trailing star, so "Speed**" becomes "Speed".
                                If oDriveTestMeasurements.DriveTestParameterName.EndsWith("*") Then
                                    oDriveTestMeasurements.DriveTestParameterName = oDriveTestMeasurements.DriveTestParameterName.TrimEnd("*"c)
                                End If

                                ' Range children of the same node become the measurement's range
                                ' collection.
                                Dim lstChilden As List(Of GarroVik.DriveTest.clsDriveTestRange) = XmlHelper.getChildObjectsFromNode(Of GarroVik.DriveTest.clsDriveTestRange)(oNode, False)
                                oDriveTestMeasurements.RangeCollection = New GarroVik.DriveTest.clsDriveTestRangeCollection(lstChilden)
                                lstnCommonParameterList.Add(oDriveTestMeasurements)
                            Next
                            Dim oNlFW = clsXmlHelper.getNodeList(oXmlDocument, clsXmlHelper.getTableNameFromObjType(GetType(GarroVik.DriveTest.clsDriveTestMeasurementBaseV2)), "FWDependendParameter", Nothing)
                            For Each oNode As XmlNode In oNlFW
                                Dim oDriveTestMeasurements As GarroVik.DriveTest.clsDriveTestMeasurementBaseV2 = Me.XmlHelper.initObject(Of GarroVik.DriveTest.clsDriveTestMeasurementBaseV2)(oNode, False)
                                If oDriveTestMeasurements.DriveTestParameterName.EndsWith("*") Then
                                    oDriveTestMeasurements.DriveTestParameterName = oDriveTestMeasurements.DriveTestParameterName.TrimEnd("*"c)
                                End If

                                Dim lstChilden As List(Of GarroVik.DriveTest.clsDriveTestRange) = XmlHelper.getChildObjectsFromNode(Of GarroVik.DriveTest.clsDriveTestRange)(oNode, False)
                                oDriveTestMeasurements.RangeCollection = New GarroVik.DriveTest.clsDriveTestRangeCollection(lstChilden)
                                lstnFWDependendParameterList.Add(oDriveTestMeasurements)
                            Next
                        ' Unknown format versions return at once: oTestSequenceData is already the
                        ' parsed header object but its two parameter lists are not assigned.
                        Case Else
                            Return enCommunicationErrors.DRIVETEST_DATA_NOT_AVAILABLE
                    End Select
                    oTestSequenceData.CommonParameter = lstnCommonParameterList
                    oTestSequenceData.FWDependendParameter = lstnFWDependendParameterList
                End If
            Catch ex As Exception
                iError = enCommunicationErrors.IMAGEFILE_INCOMPATIBLE_ERROR
            End Try
        End If

        Return iError
    End Function

    ''' <summary>
    ''' Serialises with the sequence's own toXML into the entry name the loader reads; Nothing is
    ''' reported as DRIVETEST_FILE_NOT_FOUND.
    ''' </summary>
    Public Function saveLDTDriveTestTestSequenceFile(ByVal strPath As String,
                                                     oTestSequence As GarroVik.DriveTest.clsDriveTestTestSequence) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        If oTestSequence IsNot Nothing Then
            iError = clsFileTypes.saveStringToZipFile(oTestSequence.toXML, strPath, "parameterDriveTestTestSequence.xml")
        Else
            iError = enCommunicationErrors.DRIVETEST_FILE_NOT_FOUND
        End If

        Return iError

    End Function

    ''' <summary>
    ''' Unlike the other loaders this reads a plain XML text file, not a zip. It needs one 'ldpsmod'
    ''' header and at least one modification parameter. FilePath and the parameter list are set only
    ''' when both exist; otherwise the result is FILE_INCOMPATIBLE_ERROR or DATA_NOT_AVAILABLE.
    ''' </summary>
    Public Function loadParamSetModificationFile(ByRef oParamSetModificationFile As GarroVik.ObjectData.clsParameterSetModificationFile,
                                                 ByVal strPath As String) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        ' Load the parameterset modification file

        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty
        oParamSetModificationFile = New GarroVik.ObjectData.clsParameterSetModificationFile

        Try
            strData = My.Computer.FileSystem.ReadAllText(strPath)
        Catch ex As Exception
            iError = enCommunicationErrors.FILE_READ_ERROR
        End Try
        If iError = enCommunicationErrors.OK Then
            Try
                oXmlDocument.LoadXml(strData)
                Dim HelperStore As clsXMLStore = New clsXMLStore(SessionData, oXmlDocument)
                Dim lstParamSetModification As List(Of GarroVik.ObjectData.clsParameterSetModificationFile) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsParameterSetModificationFile)(oXmlDocument, "ldpsmod")
                If lstParamSetModification Is Nothing OrElse lstParamSetModification.Count < 1 Then
                    iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
                If iError = enCommunicationErrors.OK Then
                    oParamSetModificationFile = lstParamSetModification.Item(0)
                    ' The store selects the modification parameters related to the header type
                    ' from the same document.
                    Dim lstParameterSetModificationParameter As List(Of GarroVik.ObjectData.clsParameterSetModificationParameter) = HelperStore.select(Of GarroVik.ObjectData.clsParameterSetModificationParameter, GarroVik.ObjectData.clsParameterSetModificationFile)(False, oXmlDocument)
                    If lstParameterSetModificationParameter Is Nothing OrElse lstParameterSetModificationParameter.Count < 1 Then
                        iError = enCommunicationErrors.DATA_NOT_AVAILABLE
                    Else
                        oParamSetModificationFile.FilePath = New GarroVik.Tools.Utilities.SFilePath(strPath)
                        oParamSetModificationFile.ParameterModificationParameterList = lstParameterSetModificationParameter
                    End If
                End If
            Catch ex As Exception
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End Try
        End If

        Return iError
    End Function


    '**********************************************************************************************************************************************************************
    '*                                 Zipped Config Interface
    '**********************************************************************************************************************************************************************

    Public Function loadZippedConfigFile(ByRef oConfig As GarroVik.ObjectData.clsConfig,
                                         ByVal strPath As String) As GarroVik.enCommunicationErrors
        ' Reads info.xml for the clsConfig header, then extracts the raw parameterConfig.lcf and
        ' parameterHelp.lcf bytes into a fresh clsConfigData with ID -1. Both entries are
        ' required; if either is missing the result is FILE_INCOMPATIBLE_ERROR, while oConfig
        ' keeps the header and any payload already extracted.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty
        oConfig = New GarroVik.ObjectData.clsConfig
        iError = clsFileTypes.loadZipFileToString(strData, strPath, "info.xml")
        If iError = enCommunicationErrors.OK Then
            Try
                oXmlDocument.LoadXml(strData)
            Catch ex As Exception
                ' Malformed info.xml returns at once; oConfig is the new empty clsConfig created
                ' above.
                Return enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End Try

            Dim HelperStore As clsXMLStore = New clsXMLStore(SessionData, oXmlDocument)
            Dim lstData As List(Of GarroVik.ObjectData.clsConfig) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsConfig)(oXmlDocument, "", False)
            If lstData Is Nothing OrElse lstData.Count < 1 Then
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            Else
                oConfig = lstData.Item(0)
                oConfig.ConfigData = New clsConfigData
                oConfig.ConfigData.ID = -1

                Dim bData() As Byte = New Byte() {}

                If clsFileTypes.extractThisFile(strPath, "parameterConfig.lcf", bData) Then
                    oConfig.ConfigData.ParameterConfig = bData
                Else
                    iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End If
                If iError = enCommunicationErrors.OK Then
                    If clsFileTypes.extractThisFile(strPath, "parameterHelp.lcf", bData) Then
                        oConfig.ConfigData.ParameterHelp = bData
                    Else
                        iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                    End If
                End If
            End If

        End If

        Return iError
    End Function


    ''' <summary>
    ''' Writes info.xml and both .lcf payloads into one zip under the startup path, named by
    ''' oConfig.FileName, which is the layout loadZippedConfigFile reads back.
    ''' </summary>
    Public Function saveZippedConfigFile(oConfig As GarroVik.ObjectData.clsConfig) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        Dim strXmlString As String = oConfig.toXML()

        Dim lst As List(Of clsFileTypes.SZipFileData) = New List(Of clsFileTypes.SZipFileData) From {
                            New clsFileTypes.SZipFileData("info.xml", clsConvert.convertStringToByteArray(strXmlString)),
                            New clsFileTypes.SZipFileData("parameterConfig.lcf", oConfig.ConfigData.ParameterConfig),
                            New clsFileTypes.SZipFileData("parameterHelp.lcf", oConfig.ConfigData.ParameterHelp)}

        If clsFileTypes.createZip(lst, GarroVik.Tools.Utilities.clsSysInfo.getStartupPath(True) & oConfig.FileName, clsZip.EnumCompressionLevel.best) Then
            iError = enCommunicationErrors.OK
        Else
            iError = enCommunicationErrors.FILE_SAVE_ERROR
        End If
        Return iError


    End Function

    '**********************************************************************************************************************************************************************
    '*                                 LDD Diagnosis Interface
    '**********************************************************************************************************************************************************************
    Public Function loadLDDDiagnosisFile(ByVal strPath As String, ByRef oDiagnosisData As GarroVik.ObjectData.clsDiagnosisDataFile) As GarroVik.enCommunicationErrors
        ' Reads parameterDiagnosis.xml, takes the first 'lddiag' object and attaches its
        ' controlbox info, fault and extended config revision lists. Controlbox info and faults
        ' must map without exceptions, else the result is FILE_INCOMPATIBLE_ERROR; the extended
        ' revisions are optional and a failure there leaves that list unassigned. oDiagnosisData
        ' starts as a new empty object.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty

        oDiagnosisData = New GarroVik.ObjectData.clsDiagnosisDataFile(SessionData)

        iError = clsFileTypes.loadZipFileToString(strData, strPath, "parameterDiagnosis.xml")
        If iError = enCommunicationErrors.OK Then

            Try
                oXmlDocument.LoadXml(strData)
            Catch ex As Exception
                Return enCommunicationErrors.GENERAL_ERROR
            End Try

            Dim HelperStore As clsXMLStore = New clsXMLStore(SessionData, oXmlDocument)

            Dim lstDiagnosisData As List(Of GarroVik.ObjectData.clsDiagnosisDataFile) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsDiagnosisDataFile)(oXmlDocument, "lddiag")
            If lstDiagnosisData Is Nothing OrElse lstDiagnosisData.Count < 1 Then
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End If

            If iError = enCommunicationErrors.OK Then

                Try
                    oDiagnosisData = lstDiagnosisData.Item(0) ' should be the first one -> it should be only one
                    Dim lstCBInfoData As List(Of GarroVik.ObjectData.clsDiagnosisCBInfoData) = HelperStore.select(Of ObjectData.clsDiagnosisCBInfoData, GarroVik.ObjectData.clsDiagnosisDataFile)(False, False, oXmlDocument, oDiagnosisData)
                    Dim lstFaultsData As List(Of GarroVik.ObjectData.clsDiagnosisFaultsData) = HelperStore.select(Of ObjectData.clsDiagnosisFaultsData, GarroVik.ObjectData.clsDiagnosisDataFile)(False, False, oXmlDocument, oDiagnosisData)
                    oDiagnosisData.DiagnosisCBInfoDataList = lstCBInfoData
                    oDiagnosisData.DiagnosisFaultsDataList = lstFaultsData
                Catch ex As Exception
                    Return enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End Try
                Try
                    Dim lstExtInfodata As List(Of GarroVik.ObjectData.clsDiagnosisExtendedParameterConfigRev) = HelperStore.select(Of ObjectData.clsDiagnosisExtendedParameterConfigRev, GarroVik.ObjectData.clsDiagnosisDataFile)(False, False, oXmlDocument, oDiagnosisData)
                    oDiagnosisData.ExtendedParameterConfigRevList = lstExtInfodata
                Catch ex As Exception

                End Try
                oDiagnosisData.FilePath = New GarroVik.Tools.Utilities.SFilePath(strPath)


            End If
        End If

        Return iError

    End Function

    ''' <summary>
    ''' Builds each diagnosis as its own .ldd archive in memory and stores them all as entries of
    ''' one outer zip. Entry names are the target's base name plus [index] and, when present,
    ''' _serial. Example: target "diag.zip" with item 0 (serial "A1") and item 1 (no serial) gives
    ''' "diag[0]_A1.ldd" and "diag[1].ldd".
    ''' </summary>
    Public Function saveLDDDiagnosisFile(ByVal strPath As String, lstDiagnosisData As List(Of GarroVik.ObjectData.clsDiagnosisDataFile)) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        If lstDiagnosisData IsNot Nothing Then
            Dim lst As List(Of clsFileTypes.SZipFileData) = New List(Of clsFileTypes.SZipFileData)
            Dim i As Integer = 0
            For Each oDiagnosisData As clsDiagnosisDataFile In lstDiagnosisData
                Dim xmlString As String = oDiagnosisData.toXML()
                Dim outBytes() As Byte = New Byte() {}
                Dim sSuffix As String = String.Format("[{0}]", i)
                If oDiagnosisData.SerialNumber <> "" Then
                    sSuffix &= "_" & oDiagnosisData.SerialNumber

                End If
                Dim sFileName As String = System.IO.Path.GetFileNameWithoutExtension(strPath) & sSuffix & ".ldd"
                clsFileTypes.saveStringToZipFileMemory(xmlString, sFileName, "parameterDiagnosis.xml", outBytes)
                lst.Add(New clsFileTypes.SZipFileData(sFileName, outBytes))
                i = i + 1
            Next

            If Not clsFileTypes.createZip(lst, strPath, clsZip.EnumCompressionLevel.best) Then
                iError = enCommunicationErrors.FILE_SAVE_ERROR
            End If
        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If

        Return iError
    End Function

    ''' <summary>
    ''' Writes a single diagnosis directly as parameterDiagnosis.xml, without the nested .ldd layout
    ''' of the list overload; Nothing gives DATA_NOT_AVAILABLE.
    ''' </summary>
    Public Function saveLDDDiagnosisFile(ByVal strPath As String, ByVal oDiagnosisData As GarroVik.ObjectData.clsDiagnosisDataFile) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        If oDiagnosisData IsNot Nothing Then
            iError = clsFileTypes.saveStringToZipFile(oDiagnosisData.toXML, strPath, "parameterDiagnosis.xml")
        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If

        Return iError

    End Function
    ''' <summary>
    ''' Rebuilds a differential file: header attributes, header elements, comparer elements with
    ''' source/target parameter values and stored grid row data, and conversion formulas. It then
    ''' resolves the controlbox and both firmwares from the session, loading dependencies through
    ''' oController, and assembles the result. oDifferentialParameterFile is only assigned at the
    ''' end, so each early return leaves the caller's object untouched.
    ''' </summary>
    Public Function loadDORTERIODifferentialParameterFile(ByVal strPath As String,
                                                     oController As ObjectData.IPSCreator,
                                                     ByRef oDifferentialParameterFile As clsFWRevisionComparer.clsDifferentialParameterFile) As GarroVik.enCommunicationErrors

        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty
        Dim lstComparerElement As New List(Of clsFWRevisionComparerAbstract.clsComparerElement)

        iError = clsFileTypes.loadZipFileToString(strData, strPath, "parameterDifferential.xml")
        If iError = enCommunicationErrors.OK Then

            Try
                oXmlDocument.LoadXml(strData)
            Catch ex As Exception
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End Try


            If iError = enCommunicationErrors.OK Then
                ' Header keys read from the 'lddiff' element of table DifferentialParameterFile.
                ' If a key is absent from the returned dictionary, the direct lookups further down
                ' throw inside the Try and the result is FILE_INCOMPATIBLE_ERROR.
                Dim lstHeader As New List(Of String)
                lstHeader.Add("FILEVERSION")
                lstHeader.Add("FK_ControlboxID")
                lstHeader.Add("ControlboxType")
                lstHeader.Add("Branding")
                lstHeader.Add("Override_Branding")
                lstHeader.Add("FK_FirmwareID_Source")
                lstHeader.Add("Revision_Source")
                lstHeader.Add("ConfigRevision_Source")
                lstHeader.Add("FK_FirmwareID_Target")
                lstHeader.Add("Revision_Target")
                lstHeader.Add("ConfigRevision_Target")
                Dim hdt_DifferentialParameterHeader As Dictionary(Of String, String) = clsXmlHelper.getAttributes(oXmlDocument, lstHeader, "DifferentialParameterFile", "lddiff")

                Dim lstHeaderElements As New List(Of clsFWRevisionComparerAbstract.clsHeader)

                Dim ndl_HeaderCollection As XmlNodeList = clsXmlHelper.getNodeList(oXmlDocument, clsXmlHelper.getTableNameFromObjType(GetType(clsFWRevisionComparerAbstract.clsHeader)), "HeaderCollection", Nothing)
                For Each ndChild As XmlNode In ndl_HeaderCollection
                    lstHeaderElements.Add(Me.XmlHelper.initObject(Of clsFWRevisionComparerAbstract.clsHeader)(ndChild, True))
                Next

                Dim lstComparerCollection As New List(Of clsFWRevisionComparerAbstract.clsComparerElement)

                Dim ndl_ComparerCollection As XmlNodeList = clsXmlHelper.getNodeList(oXmlDocument, clsXmlHelper.getTableNameFromObjType(GetType(clsFWRevisionComparerAbstract.clsComparerElement)), "ComparerCollection", Nothing)
                ' iCounter is the index of the current comparer element and the section counters
                ' index children within it; getAttributeComplex re-reads attributes by these
                ' positions across the whole document, so node order in the file must match this
                ' enumeration order.
                Dim iCounter As Integer = 0
                ' Counts row-data elements across all comparer elements, because getAttribute
                ' addresses them by position in the whole document. Example: if element 0 has
                ' three rows at positions 0 to 2, element 1's first row is read at position 3.
                Dim iGlobalEDGVDataRowDataElementCounter As Integer = 0
                For Each ndchild As XmlNode In ndl_ComparerCollection
                    Dim testchild As clsFWRevisionComparerAbstract.clsComparerElement = Me.XmlHelper.initObject(Of clsFWRevisionComparerAbstract.clsComparerElement)(ndchild, True)
                    testchild.UseStoredDataRowDataSection = True ' Use stored data section to avoid regeneration of EDGVDataRowData
                    ' When the session lacks this common parameter, PCParamCommon stays as
                    ' deserialised and, if Nothing, the value types of the details below are not
                    ' overridden.
                    Dim oPCParamCommon As clsPCParamCommon = SessionData.getPCParameterCommonHT(testchild.PCCommonID)
                    If oPCParamCommon IsNot Nothing Then
                        testchild.PCParamCommon = oPCParamCommon
                    End If
                    Dim dct_FWParamGenericPCSRCList As New Dictionary(Of Integer, clsFirmwareParameterGeneric)
                    Dim dct_FWParamGenericPCTGTList As New Dictionary(Of Integer, clsFirmwareParameterGeneric)
                    Dim dct_EDGVDataRowDataSection As New Dictionary(Of Integer, String)

                    Dim Arr_EDGVDataRowData() As String = {}
                    Dim iFWArraySize As Integer = 0
                    Dim iFWArraySize_X As Integer = 0
                    Dim iFWArraySize_Y As Integer = 0

                    Dim iPCArraySize As Integer = 0
                    Dim iPCArraySize_X As Integer = 0
                    Dim iPCArraySize_Y As Integer = 0

                    ' Only Source, Target and EDGVDataRowDataSection children are processed; other
                    ' child names are skipped.
                    For Each ndchild_comparerData As XmlNode In ndchild.ChildNodes
                        If ndchild_comparerData.Name = "Source" Then
                            Dim iFWParameterSRCCounter As Integer = 0 'This counter should already fit to the index to the function
                            For Each ndchild_comparerDataEl As XmlNode In ndchild_comparerData.ChildNodes
                                ' The Counter attribute becomes the dictionary key. This loop is
                                ' outside any Try, so duplicate counters in one section throw out
                                ' of this method instead of returning an error code.
                                Dim iFWParamGenericSRCPCParamCounter As Integer = clsXmlHelper.getAttributeComplex(oXmlDocument, "Counter", "ComparerElementData", "Source", iCounter, iFWParameterSRCCounter)

                                iFWArraySize = clsXmlHelper.getAttributeComplex(oXmlDocument, "ArraySize", "ComparerElementData", "Source", iCounter, iFWParameterSRCCounter)
                                iFWArraySize_X = clsXmlHelper.getAttributeComplex(oXmlDocument, "ArraySize_X", "ComparerElementData", "Source", iCounter, iFWParameterSRCCounter)
                                iFWArraySize_Y = clsXmlHelper.getAttributeComplex(oXmlDocument, "ArraySize_Y", "ComparerElementData", "Source", iCounter, iFWParameterSRCCounter)

                                ' Array sizes come from the same element's attributes; every
                                ' detail beneath it is then added into one generic parameter.
                                Dim oFWParamGenericPC_SRC As New clsFirmwareParameterGeneric(iFWArraySize, iFWArraySize_X, iFWArraySize_Y)

                                For Each ndchild_psd As XmlNode In ndchild_comparerDataEl.ChildNodes
                                    Dim oPSD As clsParameterSetDetail = Me.XmlHelper.initObject(Of GarroVik.ObjectData.clsParameterSetDetail)(ndchild_psd, False)
                                    If testchild.PCParamCommon IsNot Nothing Then
                                        oPSD.PCValueType = testchild.PCParamCommon.ParameterType_Type
                                    End If
                                    oFWParamGenericPC_SRC.addParameterSetDetail3D(oPSD)
                                    ' While the generic parameter's PC id is still 0 or less, the
                                    ' current detail's parameter ids are copied into it; normally
                                    ' this happens for the first detail only.
                                    If oFWParamGenericPC_SRC.PCParameterCommonID <= 0 Then
                                        oFWParamGenericPC_SRC.PCParameterCommonID = oPSD.FK_Parameter_defID
                                        oFWParamGenericPC_SRC.FWParameterCommonID = oPSD.FK_F_ParameterID
                                    End If
                                Next
                                dct_FWParamGenericPCSRCList.Add(iFWParamGenericSRCPCParamCounter, oFWParamGenericPC_SRC)
                                iFWParameterSRCCounter = iFWParameterSRCCounter + 1
                            Next

                        ElseIf ndchild_comparerData.Name = "Target" Then
                            Dim iFWParameterTGTCounter As Integer = 0
                            For Each ndchild_comparerDataEl As XmlNode In ndchild_comparerData.ChildNodes
                                Dim iFWParamGenericTGTPCParamCounter As Integer = clsXmlHelper.getAttributeComplex(oXmlDocument, "Counter", "ComparerElementData", "Target", iCounter, iFWParameterTGTCounter)

                                iPCArraySize = clsXmlHelper.getAttributeComplex(oXmlDocument, "ArraySize", "ComparerElementData", "Target", iCounter, iFWParameterTGTCounter)
                                iPCArraySize_X = clsXmlHelper.getAttributeComplex(oXmlDocument, "ArraySize_X", "ComparerElementData", "Target", iCounter, iFWParameterTGTCounter)
                                iPCArraySize_Y = clsXmlHelper.getAttributeComplex(oXmlDocument, "ArraySize_Y", "ComparerElementData", "Target", iCounter, iFWParameterTGTCounter)

                                ' Target values are built the same way as source values, with
                                ' their own array sizes and counter key.
                                Dim oFWParamGenericPC_TGT As New clsFirmwareParameterGeneric(iPCArraySize, iPCArraySize_X, iPCArraySize_Y)

                                For Each ndchild_psd As XmlNode In ndchild_comparerDataEl.ChildNodes
                                    Dim oPSD As clsParameterSetDetail = Me.XmlHelper.initObject(Of GarroVik.ObjectData.clsParameterSetDetail)(ndchild_psd, False)
                                    If testchild.PCParamCommon IsNot Nothing Then
                                        oPSD.PCValueType = testchild.PCParamCommon.ParameterType_Type
                                    End If

                                    oFWParamGenericPC_TGT.addParameterSetDetail3D(oPSD)
                                    If oFWParamGenericPC_TGT.PCParameterCommonID <= 0 Then
                                        oFWParamGenericPC_TGT.PCParameterCommonID = oPSD.FK_Parameter_defID
                                        oFWParamGenericPC_TGT.FWParameterCommonID = oPSD.FK_F_ParameterID
                                    End If

                                Next

                                dct_FWParamGenericPCTGTList.Add(iFWParamGenericTGTPCParamCounter, oFWParamGenericPC_TGT)
                                iFWParameterTGTCounter = iFWParameterTGTCounter + 1
                            Next
                        ElseIf ndchild_comparerData.Name = "EDGVDataRowDataSection" Then

                            Dim iEDGVDataRowDataElementCounter As Integer = 0

                            For Each ndchild_comparerDataEl As XmlNode In ndchild_comparerData.ChildNodes
                                ' Counter and Value are both read at the global position, not the
                                ' per-element one, to address the right node in the whole
                                ' document.
                                Dim iEDGVDataRowDataCounter As Integer = clsXmlHelper.getAttribute(oXmlDocument, "Counter", "EDGVDataRowDataElement", "EDGVDataRowDataSection", iGlobalEDGVDataRowDataElementCounter)
                                Dim sEDGVDataRowData As String = clsXmlHelper.getAttribute(oXmlDocument, "Value", "EDGVDataRowDataElement", "EDGVDataRowDataSection", iGlobalEDGVDataRowDataElementCounter)
                                dct_EDGVDataRowDataSection.Add(iEDGVDataRowDataCounter, sEDGVDataRowData)
                                iEDGVDataRowDataElementCounter = iEDGVDataRowDataElementCounter + 1
                                iGlobalEDGVDataRowDataElementCounter = iGlobalEDGVDataRowDataElementCounter + 1
                            Next
                            ' Sized from the rows collected for this element; with none, ReDim to
                            ' -1 produces an empty array. The counters serve only as keys and are
                            ' not used to sort the copied values.
                            ReDim Arr_EDGVDataRowData(dct_EDGVDataRowDataSection.Count - 1)
                            dct_EDGVDataRowDataSection.Values.CopyTo(Arr_EDGVDataRowData, 0)

                        End If
                    Next

                    ' Advanced once per comparer element so the next element's Source and Target
                    ' children are addressed correctly.
                    iCounter = iCounter + 1
                    testchild.EDGVDataRowDataSection = Arr_EDGVDataRowData
                    Dim lst_FWParamGenPC_SRC_Helper As New List(Of clsFirmwareParameterGeneric)
                    lst_FWParamGenPC_SRC_Helper.AddRange(dct_FWParamGenericPCSRCList.Values)
                    testchild.FWParamGenericPC_Src_List = lst_FWParamGenPC_SRC_Helper
                    Dim lst_FWParamGenPC_TGT_Helper As New List(Of clsFirmwareParameterGeneric)
                    lst_FWParamGenPC_TGT_Helper.AddRange(dct_FWParamGenericPCTGTList.Values)
                    testchild.FWParamGenericPC_Tgt_List = lst_FWParamGenPC_TGT_Helper


                    lstComparerCollection.Add(testchild)
                Next


                ' Conversion formulas are optional: any exception while reading them is swallowed
                ' and the formulas completed so far are kept.
                Dim lstConversionFormula As New List(Of GarroVik.Converter.clsConversionFormula)
                Dim iConversionFormulaCounter As Integer = 0
                Try
                    Dim ndl_ConversionFormula As XmlNodeList = clsXmlHelper.getNodeList(oXmlDocument, clsXmlHelper.getTableNameFromObjType(GetType(GarroVik.Converter.clsConversionFormula)), "Conversion", Nothing)

                    For Each ndchild As XmlNode In ndl_ConversionFormula
                        Dim oCF As GarroVik.Converter.clsConversionFormula = Me.XmlHelper.initObject(Of GarroVik.Converter.clsConversionFormula)(ndchild, True)
                        Dim oPCParamCommon_CF As clsPCParamCommon = SessionData.getPCParameterCommonHT(oCF.TargetParameterPCCommonID)
                        If oPCParamCommon_CF IsNot Nothing Then
                            oCF.TargetParameter = oPCParamCommon_CF
                        End If
                        Dim lstConversionFormulaSourceParameter As New List(Of clsPCParamCommon)
                        Dim iConversionFormulaSourceCounter As Integer = 0
                        For Each ndchild_fa As XmlNode In ndchild.ChildNodes
                            If ndchild_fa.Name = "SourceParameter" Then
                                For Each ndchild_cn As XmlNode In ndchild_fa.ChildNodes

                                    ' Source ids are addressed by formula index and source index.
                                    ' Ids unknown to the session are skipped, so the list can be
                                    ' shorter than in the file; the source counter keeps counting
                                    ' across several SourceParameter nodes of one formula.
                                    Dim iPcParamID As Integer = clsXmlHelper.getAttributeComplex(oXmlDocument, "ID", "Parameter", "SourceParameter", iConversionFormulaCounter, iConversionFormulaSourceCounter)
                                    Dim oPCParamCommon As clsPCParamCommon = SessionData.getPCParameterCommonHT(iPcParamID)
                                    If oPCParamCommon IsNot Nothing Then
                                        lstConversionFormulaSourceParameter.Add(oPCParamCommon)
                                    End If
                                    iConversionFormulaSourceCounter = iConversionFormulaSourceCounter + 1
                                Next
                            End If
                        Next
                        oCF.SourceParameter = lstConversionFormulaSourceParameter

                        lstConversionFormula.Add(oCF)
                        iConversionFormulaCounter = iConversionFormulaCounter + 1
                    Next
                Catch fe As Exception

                End Try

                ' A missing or unparsable FILEVERSION leaves 0.0.0.
                Dim oFileVersion As New Version("0.0.0")
                Try
                    If hdt_DifferentialParameterHeader.ContainsKey("FILEVERSION") AndAlso hdt_DifferentialParameterHeader("FILEVERSION") IsNot Nothing Then
                        oFileVersion = New Version(hdt_DifferentialParameterHeader("FILEVERSION"))
                    End If
                Catch ex As Exception
                    oFileVersion = New Version("0.0.0")
                End Try

                Try
                    Dim oCB As GarroVik.ObjectData.clsControlbox = Nothing
                    ' ControlboxType is tried before FK_ControlboxID. The header text is converted
                    ' implicitly to EDevice or Integer, so non-numeric text throws and the result
                    ' is FILE_INCOMPATIBLE_ERROR.
                    If hdt_DifferentialParameterHeader.ContainsKey("ControlboxType") AndAlso hdt_DifferentialParameterHeader("ControlboxType") IsNot Nothing Then
                        Dim iDeviceType As Global.GarroVik.Communication.Base.DataTypes.EDevice = hdt_DifferentialParameterHeader("ControlboxType")
                        oCB = SessionData.getControlbox(iDeviceType, False)
                    ElseIf hdt_DifferentialParameterHeader.ContainsKey("FK_ControlboxID") AndAlso hdt_DifferentialParameterHeader("FK_ControlboxID") IsNot Nothing Then
                        Dim iCBID As Integer = hdt_DifferentialParameterHeader("FK_ControlboxID")
                        oCB = SessionData.getControlbox(iCBID, False)
                    End If
                    ' When the session knows no such controlbox, a new clsControlbox carrying only
                    ' the header's id and device type is built, so the file can still be opened.
                    ' This needs both header keys; a missing FK_ControlboxID throws here.
                    If oCB Is Nothing Then
                        If hdt_DifferentialParameterHeader.ContainsKey("ControlboxType") AndAlso hdt_DifferentialParameterHeader("ControlboxType") IsNot Nothing Then
                            Dim iDeviceType As Global.GarroVik.Communication.Base.DataTypes.EDevice = hdt_DifferentialParameterHeader("ControlboxType")
                            Dim iCBID As Integer = hdt_DifferentialParameterHeader("FK_ControlboxID")
                            oCB = New clsControlbox
                            oCB.ID = iCBID
                            oCB.DeviceTypeEn = iDeviceType
                        End If
                    End If

                    ' Reached only when the header holds neither a resolvable type nor a
                    ' ControlboxType entry.
                    If oCB Is Nothing Then
                        iError = enCommunicationErrors.CONTROLBOX_TYPE_NOT_SUPPORTED
                        Return iError
                    End If
                    If oCB IsNot Nothing Then
                        ' Dependencies are loaded on demand through oController; any failure
                        ' reports the controlbox as unsupported.
                        If Not oCB.DependenciesLoaded Then
                            Try
                                oController.readCBDependencies(oCB)
                            Catch ex As Exception
                                iError = enCommunicationErrors.CONTROLBOX_TYPE_NOT_SUPPORTED
                                Return iError
                            End Try
                        End If
                    End If


                    Dim oFWSrc As clsFirmware = Nothing
                    ' Firmware is selected by config revision only, and it must be available for
                    ' this controlbox in the session; otherwise FIRMWARE_REV_NOT_SUPPORTED is
                    ' returned.
                    Dim iFWSrc As Integer = hdt_DifferentialParameterHeader("FK_FirmwareID_Source")
                    Dim strFWRevSrc As String = hdt_DifferentialParameterHeader("Revision_Source")
                    Dim strFWConfigRevSrc As String = hdt_DifferentialParameterHeader("ConfigRevision_Source")

                    If SessionData.isFirmwareAvailable(oCB, strFWConfigRevSrc, True) Then
                        oFWSrc = SessionData.getFirmware(oCB, strFWConfigRevSrc, True)
                    Else
                        iError = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        Return iError
                    End If
                    If oFWSrc Is Nothing Then
                        iError = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        Return iError
                    End If
                    Try
                        If Not oFWSrc.DependenciesLoaded Then
                            oController.readFWDependencies(oFWSrc)
                        End If
                    Catch ex As Exception
                        iError = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        Return iError
                    End Try

                    ' Target firmware is resolved with the same rules as the source firmware.
                    Dim oFWTgt As clsFirmware = Nothing
                    Dim iFWTgt As Integer = hdt_DifferentialParameterHeader("FK_FirmwareID_Target")
                    Dim strFWRevTgt As String = hdt_DifferentialParameterHeader("Revision_Target")
                    Dim strFWConfigRevTgt As String = hdt_DifferentialParameterHeader("ConfigRevision_Target")

                    If SessionData.isFirmwareAvailable(oCB, strFWConfigRevTgt, True) Then
                        oFWTgt = SessionData.getFirmware(oCB, strFWConfigRevTgt, True)
                    Else
                        iError = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        Return iError
                    End If
                    If oFWTgt Is Nothing Then
                        iError = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        Return iError
                    End If
                    Try
                        If Not oFWTgt.DependenciesLoaded Then
                            oController.readFWDependencies(oFWTgt)
                        End If
                    Catch ex As Exception
                        iError = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                        Return iError
                    End Try
                    ' Branding and override are reset together to 255 and False when either header
                    ' value is missing or cannot be converted.
                    Dim iBranding As Integer = 255 : Dim iOverrideBranding As Boolean = False
                    Try
                        iBranding = CInt(hdt_DifferentialParameterHeader("Branding"))
                        iOverrideBranding = CBool(hdt_DifferentialParameterHeader("Override_Branding"))
                    Catch ex As Exception
                        iBranding = 255
                        iOverrideBranding = False
                    End Try


                    ' Assembled only after the controlbox and both firmwares resolved, so callers
                    ' receive either a complete object or none at all.
                    oDifferentialParameterFile = New clsFWRevisionComparer.clsDifferentialParameterFile(SessionData)
                    oDifferentialParameterFile.FileVersion = oFileVersion
                    oDifferentialParameterFile.Controlbox = oCB
                    oDifferentialParameterFile.SourceFW = oFWSrc
                    oDifferentialParameterFile.TargetFW = oFWTgt
                    oDifferentialParameterFile.OverrideBranding = iBranding
                    oDifferentialParameterFile.DoOverrideBranding = iOverrideBranding

                    oDifferentialParameterFile.HeaderElements = lstHeaderElements.ToArray
                    oDifferentialParameterFile.ComparerElementCollection = lstComparerCollection
                    oDifferentialParameterFile.ConversionFormula = lstConversionFormula

                    oDifferentialParameterFile.LoadedDiffFile = True
                Catch ex As Exception
                    iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
                End Try


            End If
        End If

        Return iError

    End Function

    ''' <summary>
    ''' Serialises the comparer with its own toXML into the entry the loader reads; Nothing gives
    ''' DATA_NOT_AVAILABLE.
    ''' </summary>
    Public Function saveDORTERIODifferentialParameterFile(ByVal strPath As String,
                                                     oFWRevComparer As clsFWRevisionComparer) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        If oFWRevComparer IsNot Nothing Then
            iError = clsFileTypes.saveStringToZipFile(oFWRevComparer.toXML, strPath, "parameterDifferential.xml")
        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If

        Return iError

    End Function
    '**********************************************************************************************************************************************************************
    '*                                 Parameter License Interface
    '**********************************************************************************************************************************************************************

    Public Function loadLicense(ByVal oSoftwareActivation As GarroVik.SRG.clsSoftwareActivation,
                                ByRef oAppMode As GarroVik.SRG.enLDProducts,
                                Optional bInternal As Boolean = False,
                                Optional bTrust As Boolean = False,
                                Optional bUseTPKCheck As Boolean = False,
                                Optional ByVal strTPKH As String = "",
                                Optional ByVal strTPK As String = "",
                                Optional ByVal bUseCTLightMode As Boolean = False) As Boolean

        ' Internal mode fills a fixed activation without reading any file; light mode forces
        ' CT_LIGHT into oAppMode, otherwise the caller's oAppMode is used as the product. External
        ' mode reads license.ldc when it exists, else license.ldl, from the startup path.
        If bInternal Then
            If bUseCTLightMode Then
                ' Use of the light mode
                oAppMode = enLDProducts.CT_LIGHT
                Return loadInternalLicense(oSoftwareActivation, enLDProducts.CT_LIGHT)
            Else
                Return loadInternalLicense(oSoftwareActivation, oAppMode)
            End If
        Else

            Return Me.loadLicenseFile(oSoftwareActivation, oAppMode, bTrust, bUseTPKCheck, strTPKH, strTPK)

        End If

    End Function

    ''' <summary>
    ''' Marks the activation as an AUTOFLASHER product for the given customer without reading any
    ''' file.
    ''' </summary>
    Private Function loadAutoFlasherLicense(ByVal oCustomer As GarroVik.ObjectData.clsCustomer,
                                            ByVal oSoftwareActivation As GarroVik.SRG.clsSoftwareActivation) As Boolean
        Dim oAppMode As enLDProducts = enLDProducts.AUTOFLASHER

        With oSoftwareActivation
            .IsActivated = True
            .ProductIDEn = oAppMode
            .CustomerKey = oCustomer.CustomerKey
            .ProductKey = "NONE"
            .ActivationKey = ""
        End With

        Return True

    End Function

    ''' <summary>
    ''' Fills a fixed internal activation: activated, the given product, constant customer and
    ''' product key texts, empty activation key.
    ''' </summary>
    Private Function loadInternalLicense(ByVal oSoftwareActivation As GarroVik.SRG.clsSoftwareActivation,
                                         Optional ByVal oAppProdMode As enLDProducts = enLDProducts.UNDEFINED) As Boolean

        With oSoftwareActivation
            .IsActivated = True
            .ProductIDEn = oAppProdMode
            .CustomerKey = "FFFF"
            .ProductKey = "ONLY FOR INTERNAL USE"
            .ActivationKey = ""
        End With

        Return True

    End Function

    ''' <summary>
    ''' Format is chosen by extension: a path ending in "ldl" in any case is read as a plain zip,
    ''' any other as an AES-256 zip. TPK checks are disabled for this entry point.
    ''' </summary>
    Public Function loadLicenseFile(ByVal sLicenseFilePath As String, ByVal oSoftwareActivation As GarroVik.SRG.clsSoftwareActivation, ByRef oAppMode As GarroVik.SRG.enLDProducts, Optional bTrust As Boolean = False) As Boolean
        Dim bIsNewFileFormat As Boolean = True
        If sLicenseFilePath.ToLower().EndsWith("ldl".ToLower) Then
            bIsNewFileFormat = False
        End If
        Return Me.loadLicenseFile(oSoftwareActivation, sLicenseFilePath, oAppMode, bIsNewFileFormat, bTrust, False, "", "")

    End Function
    Private Function loadLicenseFile(ByVal oSoftwareActivation As GarroVik.SRG.clsSoftwareActivation,
                                     ByRef oAppMode As GarroVik.SRG.enLDProducts,
                                     Optional bTrust As Boolean = False,
                                     Optional bUseTPKCheck As Boolean = False,
                                     Optional ByVal strTPKH As String = "",
                                     Optional ByVal strTPK As String = "") As Boolean
        ' The encrypted license.ldc takes precedence whenever it exists; license.ldl is tried only
        ' when it does not, and not as a fallback after the .ldc fails.
        If Me.checkNewLicenseFileAvailable Then
            Return Me.loadLicenseFile(oSoftwareActivation, Tools.Utilities.clsSysInfo.getStartupPath(True) & "license.ldc", oAppMode, True, bTrust, bUseTPKCheck, strTPKH, strTPK)
        Else
            Return Me.loadLicenseFile(oSoftwareActivation, Tools.Utilities.clsSysInfo.getStartupPath(True) & "license.ldl", oAppMode, False, bTrust, bUseTPKCheck, strTPKH, strTPK)
        End If

    End Function

    ''' <summary>
    ''' Reads license.ldl in the plain format; renewLicense uses it before converting to the new
    ''' format.
    ''' </summary>
    Private Function loadOldLicenseFile(ByVal oSoftwareActivation As GarroVik.SRG.clsSoftwareActivation, ByRef oAppMode As GarroVik.SRG.enLDProducts, Optional bTrust As Boolean = False) As Boolean
        Return Me.loadLicenseFile(oSoftwareActivation, Tools.Utilities.clsSysInfo.getStartupPath(True) & "license.ldl", oAppMode, False, bTrust, False, "", "")
    End Function

    ''' <summary>
    ''' Reads license.xml and validates it against this machine. Acceptance is tried in order: trust
    ''' flag, hardware id of the file's version, every id variant for an unknown version,
    ''' fingerprint for V3 to V7, then two TPK checks. On acceptance keys and product id are copied
    ''' and IsActivated set. The Boolean result reports that the file was read and structured as
    ''' expected; IsActivated carries the decision.
    ''' </summary>
    Private Function loadLicenseFile(ByVal oSoftwareActivation As GarroVik.SRG.clsSoftwareActivation,
                                    ByVal sLicenseFilePath As String,
                                    ByRef oAppMode As GarroVik.SRG.enLDProducts,
                                    Optional bNewFF As Boolean = True,
                                    Optional bTrust As Boolean = False,
                                    Optional bUseTPKCheck As Boolean = False,
                                    Optional ByVal strTPKH As String = "",
                                    Optional ByVal strTPK As String = "") As Boolean

        Dim strLicenseXml As String = ""

        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.GENERAL_ERROR

        If bNewFF Then
            iError = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.AES256, strLicenseXml, sLicenseFilePath, "license.xml")
        Else
            iError = clsFileTypes.loadZipFileToString(strLicenseXml, sLicenseFilePath, "license.xml")
        End If

        ' A missing or unreadable archive returns False without changing oSoftwareActivation.
        If iError <> enCommunicationErrors.OK Then Return False

        ' Load the license XML file
        Dim oXmlDocument As New XmlDocument
        ' Not inside a Try, so malformed XML throws to the caller.
        oXmlDocument.LoadXml(strLicenseXml)

        ' Evaluate the content of the XML file
        Dim oChildNode As XmlNode = oXmlDocument.SelectSingleNode("ApplicationLicenseFile")
        If Not oChildNode Is Nothing Then
            ' Search for the hardware ID
            Dim oNode As XmlNode = oChildNode.SelectSingleNode("HardwareID")
            If Not oNode Is Nothing Then
                Dim strFileHardwareID As String = oNode.InnerText()
                Dim strHardwareID As String = "XXXX"
                oSoftwareActivation.Trust = bTrust
                Dim lastactive As DateTime = DateTime.Now()
                ' Determine the license file version
                oNode = oChildNode.SelectSingleNode("LicenseVersion")
                ' The LicenseVersion text is assigned to an enum property; text that does not
                ' convert, or a missing node, both mean V0_OldFormat.
                If Not oNode Is Nothing Then
                    Try
                        oSoftwareActivation.FileLicenseVersion = oNode.InnerText()
                    Catch ex As Exception
                        oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.V0_OldFormat
                    End Try
                Else
                    oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.V0_OldFormat
                End If
                ' Local hardware ID matching the license file version
                Select Case oSoftwareActivation.FileLicenseVersion
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V7
                        strHardwareID = oSoftwareActivation.LocalHardwareID_V7.ToString()
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V6
                        strHardwareID = oSoftwareActivation.LocalHardwareID_V6.ToString()
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V5
                        strHardwareID = oSoftwareActivation.LocalHardwareID_V5.ToString()
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V4
                        strHardwareID = oSoftwareActivation.LocalHardwareID_V4.ToString()
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V3
                        strHardwareID = oSoftwareActivation.LocalHardwareID_V3.ToString()
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V2
                        strHardwareID = oSoftwareActivation.LocalHardwareID_V2.ToString()
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V1
                        strHardwareID = oSoftwareActivation.LocalHardwareID_V1.ToString()
                    Case clsSoftwareActivation.enLicenseFileVersionEnum.V0_OldFormat
                        strHardwareID = oSoftwareActivation.LocalHardwareID_OldFormat.ToString()
                    Case Else
                        strHardwareID = "XXXX"
                End Select

                Dim bLicensensed As Boolean = False

                ' bTrust accepts at once, which also skips the fingerprint and TPK steps since
                ' bLicensensed is already True.
                If bTrust Then
                    bLicensensed = True
                ElseIf strFileHardwareID.ToUpper = strHardwareID.ToUpper Then
                    bLicensensed = True
                Else
                    ' Unknown file version: compare with all known hardware ID variants
                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V7.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If

                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V6.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If
                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V5.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If
                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V4.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If
                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V3.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If
                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V2.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If
                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V1.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If
                    If strHardwareID.ToUpper = "XXXX" Then
                        If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_OldFormat.ToString().ToUpper() Then
                            bLicensensed = True
                            GoTo LICENSED
                        End If
                    End If

                    If strFileHardwareID.ToUpper() = oSoftwareActivation.LocalHardwareID_V3.ToString().ToUpper() Then
                        bLicensensed = True
                    Else
                        bLicensensed = False
                    End If
                End If
LICENSED:
                ' Fingerprint check
                If (Not bLicensensed) Then
                    ' Fingerprint fallback only for V3 to V7 files: first the file's own version,
                    ' then each version from V7 down to V3, stopping at the first match. An
                    ' exception from checkFinger keeps the result from before the failing call.
                    If (oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.V3) Or
                        (oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.V4) Or
                        (oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.V5) Or
                        (oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.V6) Or
                        (oSoftwareActivation.FileLicenseVersion = clsSoftwareActivation.enLicenseFileVersionEnum.V7) Then

                        Try
                            oNode = oChildNode.SelectSingleNode("Finger")
                            If Not oNode Is Nothing Then
                                Dim strFinger As String = oNode.InnerText()
                                bLicensensed = oSoftwareActivation.checkFinger(oSoftwareActivation.FileLicenseVersion, strFinger)
                                If (Not bLicensensed) Then
                                    bLicensensed = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.V7, strFinger)
                                End If

                                If (Not bLicensensed) Then
                                    bLicensensed = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.V6, strFinger)
                                End If

                                If (Not bLicensensed) Then
                                    bLicensensed = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.V5, strFinger)
                                End If

                                If (Not bLicensensed) Then
                                    bLicensensed = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.V4, strFinger)
                                End If

                                If (Not bLicensensed) Then
                                    bLicensensed = oSoftwareActivation.checkFinger(clsSoftwareActivation.enLicenseFileVersionEnum.V3, strFinger)
                                End If
                            End If

                        Catch ex As Exception

                        End Try

                    End If
                End If

                ' TPK hash check: accepts when strTPKH equals clsCryptor.getMD5Hash of the file's
                ' customer key followed by its product id in upper-case hex. Example: customer key
                ' "AB12" and product id 10 hash "AB12A". Missing nodes use "NONE" and "N/A", and a
                ' non-numeric product id becomes "ERR".
                If (Not bLicensensed) And (bUseTPKCheck) Then
                    Try

                        If (strTPKH <> "") Then
                            Dim strCCK As String = "NONE"
                            Dim strProductID As String = "N/A"

                            oNode = oChildNode.SelectSingleNode("CustomerKey")
                            If (Not oNode Is Nothing) Then
                                strCCK = oNode.InnerText()
                            End If

                            oNode = oChildNode.SelectSingleNode("ProductID")
                            If (Not oNode Is Nothing) Then
                                strProductID = oNode.InnerText()
                                Try
                                    strProductID = CType(strProductID, Integer).ToString("X")
                                Catch ex As Exception
                                    strProductID = "ERR"
                                End Try

                            End If

                            bLicensensed = strTPKH.Equals(clsCryptor.getMD5Hash(strCCK & strProductID))

                        End If
                    Catch ex As Exception
                        bLicensensed = False
                    End Try
                End If
                ' Check with the first 8 characters of the TPK against the license file
                If (Not bLicensensed) And (bUseTPKCheck) Then
                    Try
                        If (strTPK <> "") AndAlso (strTPK.Length >= 8) Then
                            Dim strFFParamCC As String = strTPK.Substring(0, 4)
                            Dim strFFParamPID As String = strTPK.Substring(4, 4)
                            Dim strCCK As String = "NONE"
                            Dim strProductID As String = "N/A"


                            oNode = oChildNode.SelectSingleNode("CustomerKey")
                            If (Not oNode Is Nothing) Then
                                strCCK = oNode.InnerText()
                            End If

                            oNode = oChildNode.SelectSingleNode("ProductID")
                            If (Not oNode Is Nothing) Then
                                strProductID = oNode.InnerText()
                                Try
                                    strProductID = CType(strProductID, Integer).ToString("X")
                                Catch ex As Exception
                                    strProductID = "ERR"
                                End Try

                            End If

                            bLicensensed = strFFParamCC.Equals(strCCK) AndAlso strFFParamPID.Equals(strProductID)
                        End If
                    Catch ex As Exception
                        bLicensensed = False
                    End Try
                End If

                ' On acceptance, key nodes present in the file overwrite the activation's values;
                ' nodes missing from the file leave existing values unchanged.
                If bLicensensed Then
                    oNode = oChildNode.SelectSingleNode("CustomerKey")
                    If Not oNode Is Nothing Then
                        Dim strCustomerKey As String = oNode.InnerText()
                        oSoftwareActivation.CustomerKey = strCustomerKey
                    End If
                    oNode = oChildNode.SelectSingleNode("ProductKey")
                    If Not oNode Is Nothing Then
                        Dim strProductKey As String = oNode.InnerText()
                        oSoftwareActivation.ProductKey = strProductKey
                    End If
                    oNode = oChildNode.SelectSingleNode("ActivationKey")
                    If Not oNode Is Nothing Then
                        Dim strActivationKey As String = oNode.InnerText()
                        oSoftwareActivation.ActivationKey = strActivationKey
                    End If
                    oNode = oChildNode.SelectSingleNode("RequestKey")
                    If Not oNode Is Nothing Then
                        Dim strRequestKey As String = oNode.InnerText()
                    End If
                    oNode = oChildNode.SelectSingleNode("ProductID")
                    If Not oNode Is Nothing Then
                        Dim strProductID As String = oNode.InnerText()
                        Try
                            ' Converted via Integer; non-numeric text falls back to CT_LIGHT
                            ' before it is stored as ProductIDEn.
                            oAppMode = CType(strProductID, Integer)
                        Catch ex As Exception
                            oAppMode = enLDProducts.CT_LIGHT
                        End Try
                        oSoftwareActivation.ProductIDEn = oAppMode
                    End If
                    ' Check the product key
                    Dim strPID As String = ""
                    Dim strCK As String = ""
                    ' checkProductKey decodes the product key into customer key and product id;
                    ' when that check fails, the license is withdrawn only if both decoded values
                    ' differ from the file's values.
                    If Not oSoftwareActivation.checkProductKey(oSoftwareActivation.ProductKey, strCK, strPID) Then
                        If Not strCK.Equals(oSoftwareActivation.CustomerKey) And Not strPID.Equals(oSoftwareActivation.ProductID.ToString("X")) Then
                            bLicensensed = False
                        End If
                    End If

                    If bLicensensed Then
                        oSoftwareActivation.IsActivated = True
                    End If
                End If
                ' Read whether or not the license was accepted; a date string that does not
                ' convert is ignored.
                oNode = oChildNode.SelectSingleNode("ActivationDate")
                If Not oNode Is Nothing Then
                    Try
                        Dim oActivationDate As DateTime = oNode.InnerText()
                        oSoftwareActivation.ActivationDate = oActivationDate
                    Catch ex As Exception

                    End Try
                End If
            Else
                ' A file without a HardwareID node, or without the ApplicationLicenseFile root
                ' below, counts as not activated and returns False.
                oSoftwareActivation.IsActivated = False
                Return False
            End If
        Else
            oSoftwareActivation.IsActivated = False
            Return False
        End If

        Return (iError = enCommunicationErrors.OK)
    End Function

    ''' <summary>
    ''' Moves license.ldl aside in the startup folder by appending "_", a yyyyMMdd-HHmmss timestamp
    ''' and the given extension to its full name. Returns True when no such file exists and False
    ''' only when the move throws.
    ''' </summary>
    Public Shared Function renameLicenseFile(Optional ByVal sFileExtension As String = "ldl") As Boolean
        ' rename license file
        Dim strLicenseFilePath As String = Tools.Utilities.clsSysInfo.getStartupPath(True) & "license.ldl"
        Dim oLicenseFile As System.IO.FileInfo = New System.IO.FileInfo(strLicenseFilePath)

        Dim bResult As Boolean = True
        If oLicenseFile.Exists Then
            Try
                Dim sNewFilePath As String = Tools.Utilities.clsSysInfo.getStartupPath(True) & oLicenseFile.Name & "_" & Now.ToString("yyyyMMdd-HHmmss") & "." & sFileExtension
                oLicenseFile.MoveTo(sNewFilePath)
            Catch ex As Exception
                ' Error while renaming the file
                bResult = False
            End Try
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Existence test alone; the file is not opened or validated here.
    ''' </summary>
    Public Function checkNewLicenseFileAvailable() As Boolean
        Return My.Computer.FileSystem.FileExists(Tools.Utilities.clsSysInfo.getStartupPath(True) & "license.ldc")

    End Function

    ''' <summary>
    ''' Converts an activated old-format license.ldl into the encrypted license.ldc, only when the
    ''' .ldl exists and no .ldc does. The activation is copied through the
    ''' clsSoftwareActivation(True, ...) constructor before saving, and the .ldl is left in place.
    ''' Returns False when nothing needed converting or any step fails.
    ''' </summary>
    Public Function renewLicense() As Boolean
        Dim bResult As Boolean = False
        Try

            ' Check the new license file

            Dim strLicenseFilePath_Old As String = Tools.Utilities.clsSysInfo.getStartupPath(True) & "license.ldl"
            Dim strLicenseFilePath_New As String = Tools.Utilities.clsSysInfo.getStartupPath(True) & "license.ldc"
            Dim oLicenseFile_Old As System.IO.FileInfo = New System.IO.FileInfo(strLicenseFilePath_Old)
            Dim oLicenseFile_New As System.IO.FileInfo = New System.IO.FileInfo(strLicenseFilePath_New)
            If oLicenseFile_Old.Exists And Not oLicenseFile_New.Exists Then
                Dim sAppMode As enLDProducts = enLDProducts.CT_LIGHT
                Dim oSoftwareActivation As New SRG.clsSoftwareActivation
                bResult = loadOldLicenseFile(oSoftwareActivation, sAppMode, False)
                If bResult AndAlso oSoftwareActivation.IsActivated Then
                    Dim oTmpSoftwareActivation As SRG.clsSoftwareActivation = New SRG.clsSoftwareActivation(True, oSoftwareActivation)
                    bResult = saveLicense(oTmpSoftwareActivation, True)
                Else
                    bResult = False
                End If
            End If
        Catch ex As Exception
            bResult = False
        End Try
        Return bResult
    End Function


    ''' <summary>
    ''' Serialises via getLicenseSaveInfo and writes license.xml into license.ldc (AES-256) or
    ''' license.ldl (plain) under the startup path. An existing file is deleted first, or renamed
    ''' with a timestamp if deletion fails, with errors of both attempts ignored; only the result of
    ''' the zip write decides the return value.
    ''' </summary>
    Public Function saveLicense(ByVal oSoftwareActivation As SRG.clsSoftwareActivation, Optional bNewFF As Boolean = True) As Boolean
        Dim strExtension As String = "ldc"
        Dim sLicenseFileName As String = "license.ldc"
        Dim strNewLicense As String = oSoftwareActivation.getLicenseSaveInfo
        If Not bNewFF Then
            strExtension = "ldl"
            sLicenseFileName = "license.ldl"
        End If


        Dim sLicenseFilePath As String = Tools.Utilities.clsSysInfo.getStartupPath(True) & sLicenseFileName
        ' Remove an existing license file
        Dim oLicenseFile As System.IO.FileInfo = New System.IO.FileInfo(sLicenseFilePath)
        If oLicenseFile.Exists Then
            Try
                oLicenseFile.Delete()
            Catch ex As Exception
                ' If deleting fails, try to rename the file
                Try
                    IO.File.Move(sLicenseFilePath, sLicenseFilePath & "_" & Now.ToString("yyyyMMdd-HHmmss") & "." & strExtension)
                Catch ex2 As Exception
                    ' Error while renaming the file
                End Try
            End Try
        End If
        Dim iError = enCommunicationErrors.OK
        If bNewFF Then
            iError = clsFileTypes.saveStringToZipFile(clsFileTypes.EnumEncr.AES256, strNewLicense, sLicenseFilePath, "license.xml")
        Else
            iError = clsFileTypes.saveStringToZipFile(strNewLicense, sLicenseFilePath, "license.xml")
        End If
        If iError <> enCommunicationErrors.OK Then Return False

        Return True
    End Function

    '**********************************************************************************************************************************************************************
    '*                                 JOS Interface
    '**********************************************************************************************************************************************************************
    Public Function loadJosContainerFile(ByVal strPath As String, ByRef sData As String) As GarroVik.enCommunicationErrors

        ' Reads Images.xml from an AES-256 container; sData is cleared first. Only FILE_READ_ERROR
        ' is remapped to FLASHIMAGE_READ_ERROR, other codes pass through unchanged.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        sData = String.Empty
        iError = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.AES256, sData, strPath, "Images.xml")
        If iError = enCommunicationErrors.FILE_READ_ERROR Then
            iError = enCommunicationErrors.FLASHIMAGE_READ_ERROR
        End If

        Return iError
    End Function

    Public Function loadHexDataFile(ByVal strPath As String, ByRef strHexFileContent As String) As GarroVik.enCommunicationErrors

        ' Reads Image.txt from a plain zip with the same error remapping as the container loader.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        strHexFileContent = String.Empty

        iError = clsFileTypes.loadZipFileToString(strHexFileContent, strPath, "Image.txt")
        If iError = enCommunicationErrors.FILE_READ_ERROR Then
            iError = enCommunicationErrors.FLASHIMAGE_READ_ERROR
        End If

        Return iError
    End Function
    Public Function loadIUCharacteristicFile(ByVal strPath As String, ByRef strIUCharacteristic As String) As GarroVik.enCommunicationErrors

        ' Both read error kinds are reported as IUCHARACTERISTICFILE_READ_ERROR; the output string
        ' is cleared first.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        strIUCharacteristic = String.Empty

        iError = clsFileTypes.loadZipFileToString(strIUCharacteristic, strPath, "iuCharacteristic.txt")
        If iError = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse iError = enCommunicationErrors.FILE_READ_ERROR Then
            iError = enCommunicationErrors.IUCHARACTERISTICFILE_READ_ERROR
        End If

        Return iError
    End Function


    ''' <summary>
    ''' Stores the text unchanged as iuCharacteristic.txt, the entry loadIUCharacteristicFile reads.
    ''' </summary>
    Public Function saveIUCharacteristicTable(ByVal strFilename As String, ByVal sIUCharacteristic As String) As GarroVik.enCommunicationErrors

        Return clsFileTypes.saveStringToZipFile(sIUCharacteristic, strFilename, "iuCharacteristic.txt")

    End Function
    Public Function loadHWCalibDataFile(ByVal strPath As String, ByRef strHWCalibData As String) As GarroVik.enCommunicationErrors

        ' Both read error kinds are reported as HWCALIBDATAFILE_READ_ERROR; the output string is
        ' cleared first.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        strHWCalibData = String.Empty
        iError = clsFileTypes.loadZipFileToString(strHWCalibData, strPath, "hwCalibData.txt")
        If iError = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse iError = enCommunicationErrors.FILE_READ_ERROR Then
            iError = enCommunicationErrors.HWCALIBDATAFILE_READ_ERROR
        End If

        Return iError
    End Function
    ''' <summary>
    ''' Stores the text unchanged as hwCalibData.txt, the entry loadHWCalibDataFile reads.
    ''' </summary>
    Public Function saveHWCalibDataTable(ByVal strFilename As String, ByVal sHWCalibData As String) As GarroVik.enCommunicationErrors

        Return clsFileTypes.saveStringToZipFile(sHWCalibData, strFilename, "hwCalibData.txt")

    End Function

    '**********************************************************************************************************************************************************************
    '*                                 LDA Interface
    '**********************************************************************************************************************************************************************
    Public Function loadLDAAdaptiveParameterFile(ByVal strPath As String, ByRef oAdaptiveParameter As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As GarroVik.enCommunicationErrors
        ' Reads adaptiveParameterData.xml, taking the first definition, its child parameters by
        ' the default foreign-key relation, and the parameterImage bytes. LoadXml is not guarded,
        ' so malformed XML throws to the caller. A failed archive read replaces oAdaptiveParameter
        ' with an empty definition, while an incompatible file leaves the caller's object.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty

        iError = clsFileTypes.loadZipFileToString(strData, strPath, "adaptiveParameterData.xml")
        If iError = enCommunicationErrors.OK Then
            oXmlDocument.LoadXml(strData)

            Dim lstLDAdaptiveParamDefinition As List(Of GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition)(oXmlDocument, "", False)
            If lstLDAdaptiveParamDefinition IsNot Nothing AndAlso lstLDAdaptiveParamDefinition.Count > 0 Then
                oAdaptiveParameter = lstLDAdaptiveParamDefinition.Item(0) ' should be the first one -> it should be only one
                Dim lstLDAdaptiveParamHeader As List(Of GarroVik.ObjectData.clsLOGICdriveAFParameter) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsLOGICdriveAFParameter, GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition)(oXmlDocument, oAdaptiveParameter, False, False, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                oAdaptiveParameter.ParameterList = lstLDAdaptiveParamHeader
                oAdaptiveParameter.ParameterImage = clsXmlHelper.getEpromImage(oXmlDocument, "parameterImage", clsXmlHelper.getTableNameFromObjType(GetType(GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition)))
            Else
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End If

        Else
            oAdaptiveParameter = New GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition
        End If
        Return iError
    End Function

    ''' <summary>
    ''' Exceptions from toXML or the zip write become GENERAL_ERROR; Nothing gives
    ''' DATA_NOT_AVAILABLE.
    ''' </summary>
    Public Function saveLDAAdaptiveParameterFile(ByVal strPath As String, ByVal oAdaptiveParameter As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        If oAdaptiveParameter IsNot Nothing Then
            Try
                iError = clsFileTypes.saveStringToZipFile(oAdaptiveParameter.toXML(), strPath, "adaptiveParameterData.xml")
            Catch ex As Exception
                iError = enCommunicationErrors.GENERAL_ERROR
            End Try

        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If
        Return iError
    End Function


    '**********************************************************************************************************************************************************************
    '*                                 LFP Interface
    '**********************************************************************************************************************************************************************

    Public Function loadLFPFactoryParameterFile(ByVal strPath As String, ByRef oFactoryParameterDef As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As GarroVik.enCommunicationErrors
        ' Same pattern as the adaptive loader but reading factoryParameterData.xml; FilePath is
        ' set to strPath on success.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty

        iError = clsFileTypes.loadZipFileToString(strData, strPath, "factoryParameterData.xml")
        If iError = enCommunicationErrors.OK Then
            oXmlDocument.LoadXml(strData)

            Dim lstLFPDefinition As List(Of GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition)(oXmlDocument, "", False)
            If lstLFPDefinition IsNot Nothing AndAlso lstLFPDefinition.Count > 0 Then
                oFactoryParameterDef = lstLFPDefinition.Item(0) ' should be the first one -> it should be only one
                Dim lstFactoryParamHeader As List(Of GarroVik.ObjectData.clsLOGICdriveAFParameter) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsLOGICdriveAFParameter, GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition)(oXmlDocument, oFactoryParameterDef, False, False, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                oFactoryParameterDef.FilePath = strPath
                oFactoryParameterDef.ParameterList = lstFactoryParamHeader
                oFactoryParameterDef.ParameterImage = clsXmlHelper.getEpromImage(oXmlDocument, "parameterImage", clsXmlHelper.getTableNameFromObjType(GetType(GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition)))
            Else
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End If

        Else
            oFactoryParameterDef = New GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition
        End If

        Return iError
    End Function

    ''' <summary>
    ''' FilePath is updated only after the zip write returned OK, so a failed save keeps the old
    ''' path.
    ''' </summary>
    Public Function saveLFPFactoryParameterFile(ByVal strPath As String, ByVal oFactoryParameterDef As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        If oFactoryParameterDef IsNot Nothing Then
            Try
                iError = clsFileTypes.saveStringToZipFile(oFactoryParameterDef.toXML(), strPath, "factoryParameterData.xml")
                If iError = enCommunicationErrors.OK Then
                    oFactoryParameterDef.FilePath = strPath
                End If
            Catch ex As Exception
                iError = enCommunicationErrors.GENERAL_ERROR
            End Try

        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If
        Return iError
    End Function
    '**********************************************************************************************************************************************************************
    '*                                 LFP Factory Interface
    '**********************************************************************************************************************************************************************

    Public Function loadEEPROMFactoryImageLFPFile(ByVal strPath As String) As GarroVik.enCommunicationErrors
        ' Convenience overloads with the STRICT check; the first discards the image by passing a
        ' throwaway array.
        Return Me.loadEEPROMFactoryImageLFPFile(strPath, enFileCheck.STRICT, New Byte() {})
    End Function

    Public Function loadEEPROMFactoryImageLFPFile(ByVal strPath As String, ByRef btImage() As Byte) As GarroVik.enCommunicationErrors
        Return Me.loadEEPROMFactoryImageLFPFile(strPath, enFileCheck.STRICT, btImage)
    End Function

    ''' <summary>
    ''' Tries the newer factory2ParameterData.xml layout first and, on any error, the older
    ''' factoryParameterData.xml layout. btFactoryImage is assigned only when the winning layout
    ''' produced a non-empty image; otherwise it keeps the caller's array.
    ''' </summary>
    Public Function loadEEPROMFactoryImageLFPFile(ByVal strPath As String, oFileCheck As enFileCheck, ByRef btFactoryImage() As Byte) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim bFactoryImage() As Byte = New Byte() {}
        Dim iFactoryImageRev As Version = New Version(0, 0, 0)
        Dim oParameterDef As GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition = Nothing

        ' Overload resolution on oParameterDef's declared type selects the factory2 reader.
        iError = loadLFPFactoryParameterFile(strPath, oParameterDef)
        If iError = enCommunicationErrors.OK Then
            bFactoryImage = oParameterDef.EpromImage
            iFactoryImageRev = oParameterDef.ConfigRevisionVersion
        Else
            Dim oParameterDefBeforeLogicDriveFirmware2 As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition = Nothing
            iError = loadLFPFactoryParameterFile(strPath, oParameterDefBeforeLogicDriveFirmware2)
            If iError = enCommunicationErrors.OK Then
                bFactoryImage = oParameterDefBeforeLogicDriveFirmware2.ParameterImage
                iFactoryImageRev = oParameterDefBeforeLogicDriveFirmware2.ParameterVersion
            End If
        End If
        If iError = enCommunicationErrors.OK Then
            If bFactoryImage Is Nothing OrElse bFactoryImage.Length <= 0 Then
                iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
            Else
                btFactoryImage = bFactoryImage
            End If
        End If

        Return iError

    End Function


    ''' <summary>
    ''' Reads factory2ParameterData.xml. Requires at least one parameter and a non-empty image, else
    ''' DATA_NOT_AVAILABLE with oFactoryParameterDef already set to the loaded object. A failed
    ''' archive read gives an empty definition; LoadXml is not guarded.
    ''' </summary>
    Public Function loadLFPFactoryParameterFile(ByVal strPath As String, ByRef oFactoryParameterDef As GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty

        iError = clsFileTypes.loadZipFileToString(strData, strPath, "factory2ParameterData.xml")
        If iError = enCommunicationErrors.OK Then
            oXmlDocument.LoadXml(strData)

            Dim lstLFP2Definition As List(Of GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition)(oXmlDocument, "", False)
            If lstLFP2Definition IsNot Nothing AndAlso lstLFP2Definition.Count > 0 Then
                oFactoryParameterDef = lstLFP2Definition.Item(0)
                Dim lstFactoryParamHeader As List(Of GarroVik.ObjectData.clsLOGICdrive2FactoryParameter) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.clsLOGICdrive2FactoryParameter, GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition)(oXmlDocument, oFactoryParameterDef, False, False, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation)
                If lstFactoryParamHeader Is Nothing OrElse lstFactoryParamHeader.Count < 1 Then
                    iError = enCommunicationErrors.DATA_NOT_AVAILABLE
                Else
                    oFactoryParameterDef.FilePath = strPath
                    oFactoryParameterDef.ParameterList = lstFactoryParamHeader
                    oFactoryParameterDef.EpromImage = clsXmlHelper.getEpromImage(oXmlDocument, "parameterImage", clsXmlHelper.getTableNameFromObjType(GetType(GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition)))
                    If oFactoryParameterDef.EpromImage Is Nothing OrElse oFactoryParameterDef.EpromImage.Length <= 0 Then
                        iError = enCommunicationErrors.DATA_NOT_AVAILABLE
                    End If
                End If
            Else
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End If

        Else
            oFactoryParameterDef = New GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition
        End If

        Return iError
    End Function

    ''' <summary>
    ''' FilePath is updated only after the zip write returned OK.
    ''' </summary>
    Public Function saveLFPFactoryParameterFile(ByVal strPath As String, ByVal oFactoryParameterDef As GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        If oFactoryParameterDef IsNot Nothing Then
            Try
                iError = clsFileTypes.saveStringToZipFile(oFactoryParameterDef.toXML(), strPath, "factory2ParameterData.xml")
                If iError = enCommunicationErrors.OK Then
                    oFactoryParameterDef.FilePath = strPath
                End If
            Catch ex As Exception
                iError = enCommunicationErrors.GENERAL_ERROR
            End Try

        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If
        Return iError
    End Function

    '**********************************************************************************************************************************************************************
    '*                                 LPC Interface
    '**********************************************************************************************************************************************************************

    Public Function loadLPCParameterFile(ByVal strPath As String, ByRef sBufferPowerSupplyParameter As String, ByRef sVersion As String) As GarroVik.enCommunicationErrors

        ' Starting state
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        ' Reads powerconverterlogicdrive.txt as key=value lines; keys are case-sensitive here,
        ' unlike loadLPTParameterFile, and DeviceType is recognised but discarded. sVersion is set
        ' only when a Version line exists, so callers need to initialise it. Values are cut at a
        ' second '='.
        Dim strParameterWithChrNil As String = ""
        sBufferPowerSupplyParameter = String.Empty

        iError = clsFileTypes.loadZipFileToString(strParameterWithChrNil, strPath, "powerconverterlogicdrive.txt")
        If iError = enCommunicationErrors.IMAGEFILE_READ_ERROR OrElse iError = enCommunicationErrors.FILE_READ_ERROR Then
            iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
        ElseIf iError = enCommunicationErrors.OK Then


            Dim oDevicePowerConverterParameters() As String = strParameterWithChrNil.Split(New String() {System.Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            Try
                For Each parameterDataSet As String In oDevicePowerConverterParameters
                    Dim Data() As String = parameterDataSet.Split("="c)
                    Select Case Data(0)
                        Case "Version"
                            sVersion = Data(1)
                        Case "DeviceType"
                        Case "Data"
                            sBufferPowerSupplyParameter = Data(1)
                    End Select
                Next
            Catch ex As Exception
                iError = enCommunicationErrors.IMAGEFILE_READ_ERROR
            End Try

        End If

        Return iError

    End Function


    ''' <summary>
    ''' Stores the given text unchanged; the caller supplies the key=value lines that
    ''' loadLPCParameterFile parses.
    ''' </summary>
    Public Function saveLPCParameterFile(ByVal strFilename As String, ByVal sPowerConverterLogicdriveParameter As String) As GarroVik.enCommunicationErrors

        Return clsFileTypes.saveStringToZipFile(sPowerConverterLogicdriveParameter, strFilename, "powerconverterlogicdrive.txt")

    End Function
    '**********************************************************************************************************************************************************************
    '*                                LLP Interface
    '**********************************************************************************************************************************************************************

    Public Function loadLLPLOGIClinkParameterFile(ByVal strPath As String, ByRef oLogicLinkParameter As GarroVik.ObjectData.LOGIClinkLLParameterDefinition) As GarroVik.enCommunicationErrors
        ' Reads logiclinkparameter.xml, taking the first definition and attaching the parameters
        ' and groups mapped from the document. A failed archive read yields an empty definition;
        ' an incompatible file leaves the caller's object. LoadXml is not guarded.
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty

        iError = clsFileTypes.loadZipFileToString(strData, strPath, "logiclinkparameter.xml")
        If iError = enCommunicationErrors.OK Then
            oXmlDocument.LoadXml(strData)

            Dim lstLogicLinkDefinition As List(Of GarroVik.ObjectData.LOGIClinkLLParameterDefinition) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.LOGIClinkLLParameterDefinition)(oXmlDocument, "", False)
            If lstLogicLinkDefinition IsNot Nothing AndAlso lstLogicLinkDefinition.Count > 0 Then
                oLogicLinkParameter = lstLogicLinkDefinition.Item(0)
                Dim lstLogicLinkParameter As List(Of GarroVik.ObjectData.LOGIClinkParameter) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.LOGIClinkParameter)(oXmlDocument, "", False)
                XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.LOGIClinkEnum)(oXmlDocument, "", False)
                Dim lstLogicLinkGroups As List(Of GarroVik.ObjectData.LogicLinkGroups) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.LogicLinkGroups)(oXmlDocument, "", False)
                oLogicLinkParameter.Parameters = lstLogicLinkParameter
                oLogicLinkParameter.Groups = lstLogicLinkGroups
            Else
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End If

        Else
            oLogicLinkParameter = New GarroVik.ObjectData.LOGIClinkLLParameterDefinition
        End If

        Return iError
    End Function

    ''' <summary>
    ''' Reads the same entry but accepts only a definition whose Parameter_Layer is non-zero;
    ''' definition and production parameters are set only then. On archive read failure the list
    ''' becomes empty and the definition is untouched.
    ''' </summary>
    Public Function loadLLPLOGIClinkProductionParameter(ByVal strPath As String, ByRef oLogicLinkDefinition As GarroVik.ObjectData.LOGIClinkLLParameterDefinition, ByRef lstLogicLinkProductionParameter As List(Of GarroVik.ObjectData.LogicLinkProductionParameter)) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        Dim oXmlDocument As New XmlDocument
        Dim strData As String = String.Empty
        Dim oTmpDefinition As New GarroVik.ObjectData.LOGIClinkLLParameterDefinition

        iError = clsFileTypes.loadZipFileToString(strData, strPath, "logiclinkparameter.xml")
        If iError = enCommunicationErrors.OK Then
            oXmlDocument.LoadXml(strData)

            Dim lstLogicLinkDefinition As List(Of GarroVik.ObjectData.LOGIClinkLLParameterDefinition) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.LOGIClinkLLParameterDefinition)(oXmlDocument, "", False)
            If lstLogicLinkDefinition IsNot Nothing AndAlso lstLogicLinkDefinition.Count > 0 AndAlso lstLogicLinkDefinition.Item(0).Parameter_Layer <> 0 Then
                oLogicLinkDefinition = lstLogicLinkDefinition.Item(0)
                Dim lstProductionParameter As List(Of GarroVik.ObjectData.LogicLinkProductionParameter) = XmlHelper.getObjectsFromXml(Of GarroVik.ObjectData.LogicLinkProductionParameter)(oXmlDocument, "", False)
                lstLogicLinkProductionParameter = lstProductionParameter
            Else
                iError = enCommunicationErrors.FILE_INCOMPATIBLE_ERROR
            End If

        Else
            lstLogicLinkProductionParameter = New List(Of GarroVik.ObjectData.LogicLinkProductionParameter)
        End If

        Return iError
    End Function

    ''' <summary>
    ''' Exceptions from toXML or the zip write become GENERAL_ERROR; Nothing gives
    ''' DATA_NOT_AVAILABLE.
    ''' </summary>
    Public Function saveLLPLOGIClinkParameterFile(ByVal strPath As String, ByVal oLogicLinkParameter As GarroVik.ObjectData.LOGIClinkLLParameterDefinition) As GarroVik.enCommunicationErrors
        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        If oLogicLinkParameter IsNot Nothing Then
            Try
                iError = clsFileTypes.saveStringToZipFile(oLogicLinkParameter.toXML(), strPath, "logiclinkparameter.xml")
            Catch ex As Exception
                iError = enCommunicationErrors.GENERAL_ERROR
            End Try

        Else
            iError = enCommunicationErrors.DATA_NOT_AVAILABLE
        End If
        Return iError
    End Function

    ''' <summary>
    ''' Reads attributes of the first ConfigMetaData element anywhere in the document. All but
    ''' MaxVersionExcluded are required; a missing one throws inside the Try and yields
    ''' FILE_READ_ERROR, with earlier ByRef values already written. Without MaxVersionExcluded the
    ''' limit is the running application's next minor version.
    ''' </summary>
    Public Shared Function getInfoOfConfigData(ByVal oXmlDocument As XmlDocument,
                           ByRef strConfigVersion As String,
                           ByRef strConfigBuildNr As String, ByRef bMinMaxVersionRequired As Boolean, ByRef strMinRequiredVersion As String, ByRef strMaxVersionExcluded As String, ByRef strBuildDate As String, ByRef strBuildTime As String) As GarroVik.enCommunicationErrors


        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK

        Dim node As XmlNodeList = oXmlDocument.GetElementsByTagName("ConfigMetaData")
        If node.Count >= 1 Then
            Dim aChildNodes As System.Xml.XmlNode = node.Item(0)
            Try
                strConfigVersion = aChildNodes.Attributes.GetNamedItem("ConfigVersion").Value
                strConfigBuildNr = aChildNodes.Attributes.GetNamedItem("BuildNr").Value
                strBuildDate = aChildNodes.Attributes.GetNamedItem("BuildDate").Value
                strBuildTime = aChildNodes.Attributes.GetNamedItem("BuildTime").Value
                Dim strMinVersionNeeded As String = aChildNodes.Attributes.GetNamedItem("MinimumVersionRequired").Value

                If strMinVersionNeeded <> "" Then
                    bMinMaxVersionRequired = CBool(strMinVersionNeeded)
                Else
                    bMinMaxVersionRequired = False
                End If
                strMinRequiredVersion = aChildNodes.Attributes.GetNamedItem("RequiredVersion").Value
                If aChildNodes.Attributes("MaxVersionExcluded") IsNot Nothing Then
                    strMaxVersionExcluded = aChildNodes.Attributes("MaxVersionExcluded").Value
                Else
                    ' Example: application version 3.4.7 gives the excluded maximum "3.5.7".
                    strMaxVersionExcluded = String.Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor + 1, My.Application.Info.Version.Build)
                End If

            Catch ex As Exception
                iError = enCommunicationErrors.FILE_READ_ERROR
            End Try
        Else
            iError = enCommunicationErrors.FILE_READ_ERROR
        End If


        Return iError
    End Function

#Region " Config File Interface "

    ''' <summary>
    ''' Replaces the builder instead of clearing it, so a builder reference obtained earlier through
    ''' ConfigXml is no longer the one written out.
    ''' </summary>
    Public Sub clearConfigXML()
        strConfigXml = New Text.StringBuilder("<parameterConfig>")
    End Sub


    Public Sub clearHelpXML()
        strHelpXml = New Text.StringBuilder("<parameterHelp>")
    End Sub

#Region "Single Temporarely"
    ''' <summary>
    ''' These name a fixed container, but the cache in getConfigXmlDocument returns whatever
    ''' document loaded first, so once any config document was read the name passed here has no
    ''' effect.
    ''' </summary>
    Public Function getConfigXmlDocument_SaveStart() As XmlDocument
        Return getConfigXmlDocument("default_parameterConfig.lcf")
    End Function

    Public Function getConfigXmlDocument_Standard() As XmlDocument
        Return getConfigXmlDocument("parameterConfig.lcf")
    End Function

#End Region

#Region "Single"
    ''' <summary>
    ''' Maps XMLStartMethod to a container name; the name only matters when no config document is
    ''' cached yet.
    ''' </summary>
    Public ReadOnly Property ConfigXmlDocument() As XmlDocument
        Get

            Dim strFileName_ParameterConfigFile_Container As String = "parameterConfig.lcf"
            Select Case XMLStartMethod

                Case enXMLStartMethod.Safemode
                    strFileName_ParameterConfigFile_Container = "default_parameterConfig.lcf"

                Case enXMLStartMethod.Standard
                    strFileName_ParameterConfigFile_Container = "parameterConfig.lcf"

                Case enXMLStartMethod.Userdefined
                    strFileName_ParameterConfigFile_Container = ParameterConfigUserContainer

                Case Else
                    strFileName_ParameterConfigFile_Container = "parameterConfig.lcf"
            End Select

            Return getConfigXmlDocument(strFileName_ParameterConfigFile_Container)

        End Get
    End Property

    ''' <summary>
    ''' Checks whether "&lt;name&gt;.zip" (or the name itself if it ends in "zip") under the startup
    ''' path is a valid zipped config. If so, parameterConfig.xml comes from its embedded
    ''' parameterConfig.lcf bytes; otherwise the .lcf is opened as a zip. A read error is only
    ''' logged; LoadXml on empty text then throws, the cache stays empty and the next call tries
    ''' again.
    ''' </summary>
    Private Function getConfigXmlDocument(ByVal strFileName_ParameterConfigFile_Container As String) As XmlDocument

        If Me.oConfigXmlDocument Is Nothing Then

            Dim oNewConfigXmlDocument As New XmlDocument

            ' Read from zip with configuration
            Dim strConfigFile As String = ""
            Dim iError As enCommunicationErrors = enCommunicationErrors.OK
            ' Example: "parameterConfig.lcf" is looked up as "parameterConfig.lcf.zip".
            If ObjectData.clsFileTypes.isValidZippedConfigFile(Tools.Utilities.clsSysInfo.getStartupPath(True) & strFileName_ParameterConfigFile_Container & IIf(strFileName_ParameterConfigFile_Container.EndsWith("zip"), "", ".zip")) Then
                Dim oConfig As New GarroVik.ObjectData.clsConfig
                iError = loadZippedConfigFile(oConfig, Tools.Utilities.clsSysInfo.getStartupPath(True) & strFileName_ParameterConfigFile_Container & IIf(strFileName_ParameterConfigFile_Container.EndsWith("zip"), "", ".zip"))
                If iError = enCommunicationErrors.OK Then
                    iError = GarroVik.ObjectData.clsFileTypes.loadBinaryZipToString(strConfigFile, oConfig.ConfigData.ParameterConfig, "parameterConfig.xml")
                End If
            Else
                iError = ObjectData.clsFileTypes.loadZipFileToString(strConfigFile, Tools.Utilities.clsSysInfo.getStartupPath(True) & strFileName_ParameterConfigFile_Container, "parameterConfig.xml")
            End If

            If iError <> enCommunicationErrors.OK Then
                clsHandledExceptionReport.logLog(Of GarroVik.Logging.clsLog)("Could not read config file (lcf/xml) : " & iError.ToString)
            End If

            oNewConfigXmlDocument.LoadXml(strConfigFile)
            Me.oConfigXmlDocument = oNewConfigXmlDocument

        End If

        Return Me.oConfigXmlDocument

    End Function
#End Region

#End Region

#Region " Help File Interface "

#Region "Single Temporarely"
    ''' <summary>
    ''' Same fixed-name caveat as the config variants: once a help document is cached, the container
    ''' name passed here is ignored.
    ''' </summary>
    Public Function getHelpXmlDocument_SaveStart() As XmlDocument
        Return getHelpXmlDocument("default_parameterHelp.lcf")
    End Function

    Public Function getHelpXmlDocument_Standard() As XmlDocument
        Return getHelpXmlDocument("parameterHelp.lcf")

    End Function

#End Region

#Region "Single"


    ''' <summary>
    ''' Maps XMLStartMethod to a help container name; used only when no help document is cached yet.
    ''' </summary>
    Public ReadOnly Property HelpXmlDocument() As XmlDocument
        Get

            Dim strFileName_ParameterHelpFile_Container As String = "parameterHelp.lcf"
            Select Case XMLStartMethod

                Case enXMLStartMethod.Safemode
                    strFileName_ParameterHelpFile_Container = "default_parameterHelp.lcf"

                Case enXMLStartMethod.Standard
                    strFileName_ParameterHelpFile_Container = "parameterHelp.lcf"

                Case enXMLStartMethod.Userdefined
                    strFileName_ParameterHelpFile_Container = ParameterHelpUserContainer

                Case Else
                    strFileName_ParameterHelpFile_Container = "parameterHelp.lcf"

            End Select

            Return getHelpXmlDocument(strFileName_ParameterHelpFile_Container)

        End Get
    End Property

    ''' <summary>
    ''' Same lookup as getConfigXmlDocument, reading parameterHelp.xml from the embedded
    ''' ParameterHelp bytes or from the .lcf itself, with the same logging and retry behaviour on
    ''' failure.
    ''' </summary>
    Private Function getHelpXmlDocument(ByVal strFileName_ParameterHelpFile_Container As String) As XmlDocument

        If Me.oHelpXmlDocument Is Nothing Then

            Dim oNewHelpXmlDocument As New XmlDocument

            ' Read from zip with configuration
            Dim strHelpFile As String = ""
            Dim iError As enCommunicationErrors = enCommunicationErrors.OK
            If ObjectData.clsFileTypes.isValidZippedConfigFile(Tools.Utilities.clsSysInfo.getStartupPath(True) & strFileName_ParameterHelpFile_Container & IIf(strFileName_ParameterHelpFile_Container.EndsWith("zip"), "", ".zip")) Then

                Dim oConfig As New GarroVik.ObjectData.clsConfig
                iError = loadZippedConfigFile(oConfig, Tools.Utilities.clsSysInfo.getStartupPath(True) & strFileName_ParameterHelpFile_Container & IIf(strFileName_ParameterHelpFile_Container.EndsWith("zip"), "", ".zip"))
                If iError = enCommunicationErrors.OK Then
                    iError = GarroVik.ObjectData.clsFileTypes.loadBinaryZipToString(strHelpFile, oConfig.ConfigData.ParameterHelp, "parameterHelp.xml")
                End If
            Else
                iError = ObjectData.clsFileTypes.loadZipFileToString(strHelpFile, Tools.Utilities.clsSysInfo.getStartupPath(True) & strFileName_ParameterHelpFile_Container, "parameterHelp.xml")
            End If

            If iError <> enCommunicationErrors.OK Then
                clsHandledExceptionReport.logLog(Of GarroVik.Logging.clsLog)("Could not read help file (lpf/xml) : " & iError.ToString)
            End If

            oNewHelpXmlDocument.LoadXml(strHelpFile)
            Me.oHelpXmlDocument = oNewHelpXmlDocument

        End If

        Return Me.oHelpXmlDocument

    End Function

#End Region

#End Region

    ''' <summary>
    ''' Writes into the startup path.
    ''' </summary>
    Public Function writeXmlHelpFile() As GarroVik.enCommunicationErrors
        Return writeXmlHelpFile(Tools.Utilities.clsSysInfo.getStartupPath(True))
    End Function


    ''' <summary>
    ''' Appends the closing tag to the builder itself, so the builder must be reset with
    ''' clearHelpXML before collecting new content. The target is parameterHelp.lcf in sDirectory,
    ''' with a backslash added when missing.
    ''' </summary>
    Public Function writeXmlHelpFile(ByVal sDirectory As String) As GarroVik.enCommunicationErrors

        ' Terminate the help file
        Me.HelpXml.Append("</parameterHelp>")

        '  Write  the help file (to external location)
        Return clsFileTypes.saveStringToZipFile(Me.HelpXml.ToString, sDirectory & IIf(Not sDirectory.EndsWith("\"), "\", "") & "parameterHelp.lcf", "parameterHelp.xml")

    End Function


    ''' <summary>
    ''' Writes into the startup path.
    ''' </summary>
    Public Function writeXmlConfigFile() As GarroVik.enCommunicationErrors
        Return writeXmlConfigFile(Tools.Utilities.clsSysInfo.getStartupPath(True))
    End Function


    ''' <summary>
    ''' Appends the closing tag to the builder itself, so clearConfigXML must run before new content
    ''' is collected. The target is parameterConfig.lcf in sDirectory, with a backslash added when
    ''' missing.
    ''' </summary>
    Public Function writeXmlConfigFile(ByVal sDirectory As String) As GarroVik.enCommunicationErrors

        ' Terminate the config file
        Me.ConfigXml.Append("</parameterConfig>")

        '  Write  the config file (to external location)
        Return clsFileTypes.saveStringToZipFile(Me.ConfigXml.ToString, sDirectory & IIf(Not sDirectory.EndsWith("\"), "\", "") & "parameterConfig.lcf", "parameterConfig.xml")

    End Function

    ''' <summary>
    ''' Checks the parameterConfig.lcf installed in the startup path.
    ''' </summary>
    Public Function checkCompatibilityOfActualInstalledConfigFile(ByRef strConfigVersion As String,
                                                                  ByRef strConfigBuildNr As String, ByRef bMinMaxVersionRequired As Boolean, ByRef strMinRequiredVersion As String, ByRef strMaxVersionExcluded As String, ByRef strBuildDate As String, ByRef strBuildTime As String) As GarroVik.enCommunicationErrors
        Return checkCompatibilityOfConfigFile(Tools.Utilities.clsSysInfo.getStartupPath(True) & "parameterConfig.lcf",
                                              strConfigVersion, strConfigBuildNr, bMinMaxVersionRequired, strMinRequiredVersion, strMaxVersionExcluded, strBuildDate, strBuildTime)
    End Function

    ''' <summary>
    ''' Reads the metadata; when MinimumVersionRequired is true, the running version is checked with
    ''' compareVersions against the minimum (flag True) and against the excluded maximum (flag
    ''' False). Either failure gives SW_UPDATE_REQUIRED_ERROR, and read errors pass through
    ''' unchanged.
    ''' </summary>
    Public Function checkCompatibilityOfConfigFile(ByVal strLCFFileName As String, ByRef strConfigVersion As String,
                                                   ByRef strConfigBuildNr As String, ByRef bMinMaxVersionRequired As Boolean, ByRef strMinRequiredVersion As String, ByRef strMaxVersionExcluded As String, ByRef strBuildDate As String, ByRef strBuildTime As String) As GarroVik.enCommunicationErrors

        Dim iError As GarroVik.enCommunicationErrors = enCommunicationErrors.OK
        iError = getInfoOfConfigFile(strLCFFileName, strConfigVersion, strConfigBuildNr, bMinMaxVersionRequired, strMinRequiredVersion, strMaxVersionExcluded, strBuildDate, strBuildTime)
        If iError = enCommunicationErrors.OK Then
            ' Check the version window the config was built for
            If bMinMaxVersionRequired Then

                Dim strActualVersion As String = Tools.Utilities.clsSysInfo.getShortAppVersionString()
                Dim iCompResult As Integer

                If Not Tools.Utilities.clsConvert.compareVersions(strActualVersion, strMinRequiredVersion, iCompResult, True) Then
                    ' Minimum version not reached
                    iError = enCommunicationErrors.SW_UPDATE_REQUIRED_ERROR
                Else
                    If Not Tools.Utilities.clsConvert.compareVersions(strMaxVersionExcluded, Tools.Utilities.clsSysInfo.getShortAppVersionString(), iCompResult, False) Then
                        ' Maximum version exceeded
                        iError = enCommunicationErrors.SW_UPDATE_REQUIRED_ERROR
                    End If

                End If
            End If
        End If

        Return iError
    End Function

    ''' <summary>
    ''' Boolean wrapper that discards the extra metadata and reports only whether reading succeeded.
    ''' </summary>
    Public Function getVersionOfActualInstalledConfig(ByRef strConfigVersion As String, ByRef strConfigBuildNr As String) As Boolean
        Dim bMinRequired As Boolean = False
        Dim strMinRequiredVersion As String = "", strMaxVersionExcluded As String = ""
        Dim strBuildDate As String = "", strBuildTime As String = ""
        Return getInfoOfConfigFile(Tools.Utilities.clsSysInfo.getStartupPath(True) & "parameterConfig.lcf", strConfigVersion, strConfigBuildNr, bMinRequired, strMinRequiredVersion, strMaxVersionExcluded, strBuildDate, strBuildTime) = enCommunicationErrors.OK
    End Function
    Public Function getInfoOfActualInstalledConfigFile(ByRef strConfigVersion As String,
                                                      ByRef strConfigBuildNr As String, ByRef bMinMaxVersionRequired As Boolean, ByRef strMinRequiredVersion As String, ByRef strMaxVersionExcluded As String, ByRef strBuildDate As String, ByRef strBuildTime As String) As GarroVik.enCommunicationErrors
        Return getInfoOfConfigFile(Tools.Utilities.clsSysInfo.getStartupPath(True) & "parameterConfig.lcf", strConfigVersion, strConfigBuildNr, bMinMaxVersionRequired, strMinRequiredVersion, strMaxVersionExcluded, strBuildDate, strBuildTime)
    End Function

    ''' <summary>
    ''' Opens parameterConfig.xml inside the given .lcf. Malformed XML gives FILE_READ_ERROR;
    ''' archive errors are returned unchanged without touching the ByRef outputs.
    ''' </summary>
    Public Function getInfoOfConfigFile(ByVal strLCFFileName As String, ByRef strConfigVersion As String,
                                        ByRef strConfigBuildNr As String, ByRef bMinMaxVersionRequired As Boolean, ByRef strMinRequiredVersion As String, ByRef strMaxVersionExcluded As String, ByRef strBuildDate As String, ByRef strBuildTime As String) As GarroVik.enCommunicationErrors

        ' Read from zip with configuration
        Dim strConfigFile As String = ""
        Dim iError As enCommunicationErrors = enCommunicationErrors.OK

        iError = ObjectData.clsFileTypes.loadZipFileToString(strConfigFile, strLCFFileName, "parameterConfig.xml")
        If iError = enCommunicationErrors.OK Then
            Dim oConfigXmlDocument As XmlDocument = New XmlDocument
            Try
                oConfigXmlDocument.LoadXml(strConfigFile)
            Catch ex As Exception
                Return enCommunicationErrors.FILE_READ_ERROR
            End Try

            iError = getInfoOfConfigData(oConfigXmlDocument, strConfigVersion, strConfigBuildNr, bMinMaxVersionRequired, strMinRequiredVersion, strMaxVersionExcluded, strBuildDate, strBuildTime)
        End If



        Return iError
    End Function


End Class
End Namespace
