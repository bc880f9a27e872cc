' Models one controlbox firmware revision as a serializable data object. It holds the
' database-mapped fields (revision strings, endian, group and channel counts, flags) and the
' parameter groups, PC and firmware parameter lookups, parameter-to-firmware mappings,
' calculators, rules and parameter set collections loaded for it, plus an XML export and two clone
' paths. When ParameterStructureTypeEn is FWInterlock, instances are chained from a base to an
' endpoint through precursor and successor dictionaries. Most lookups then take
' bLimit2CurrentFWRev, and passing False walks back through the precursors so older revisions
' supply what the current one lacks. Data that belongs to the whole chain (metadata, extended
' parameter blocks) is stored on the base, and the current local-container state is stored on the
' endpoint. Loaders fill the lookup dictionaries through the add and set methods before lookups
' run, and build number changes are pushed to registered IBuildNr observers.
Imports System.Text
Imports Garrovik.Logging
Imports Garrovik.Tools.Logging
Imports Garrovik.Tools.Utilities
Imports Garrovik.SQLDBXMLStore
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace ObjectData

    ''' <summary>
    ''' Serializable is needed by CloneDeep, which copies the whole object through BinaryFormatter.
    ''' The class descriptor attribute ties the class to the Firmware table, and each
    ''' clsFieldDescriptor attribute below names the column, type and default for one mapped
    ''' property. The class implements three interfaces: XML export through toXML, the build number
    ''' subject role through the observer methods, and ICloneable through Clone.
    ''' </summary>
    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.Firmware)> _
    Public Class clsFirmware
        Implements ISerializationInterface
        Implements IBuildNrSubject
        Implements ICloneable

        ''' <summary>
        ''' Dummy to have a FK- Relation
        ''' </summary>
        ''' <remarks>Should NEVER be on Parameter level, just here to set Scope</remarks>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ControlBoxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKControlbox As Object

        ''' <summary>
        ''' Shared placeholder whose only role is to carry a foreign key attribute that relates
        ''' firmware rows to the CBFWMapping table through its FK_FirmwareID column. Nothing in this
        ''' class reads or assigns it.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "ID", enTableNames.CBFWMapping, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "FK_FirmwareID")> _
        Private Shared oCBFWMappingID As Object

        ''' <summary>
        ''' Shared placeholder carrying the foreign key attribute that relates firmware rows to the
        ''' CBFWInterlock table through its FK_Base_FirmwareID column. Like the two fields above, it
        ''' is never read or assigned in this class.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "ID", enTableNames.CBFWInterlock, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "FK_Base_FirmwareID")> _
        Private Shared oCBFWInterlockID As Object

        ''' <summary>
        ''' The flag is exposed through DependenciesLoaded, and the constructor resets it to False.
        ''' Nothing in this class sets it to True, so the code that loads dependencies decides what
        ''' it means.
        ''' </summary>
        Private bDependenciesLoaded As Boolean = False
        ''' <summary>
        ''' The enum and integer forms of the parameter structure type are kept in step by the
        ''' ParameterStructure and ParameterStructureTypeEn setters. The enum drives every Select
        ''' Case in this class. Unknown and any other value behave like MultiPS and use only this
        ''' instance's own data.
        ''' </summary>
        Private oParameterstructureType As enParameterStructureType = enParameterStructureType.Unknown
        Private intFK_ParameterstructureType As Integer

        Private oTag As Object
        Private dtReleaseDate As Date
        Private strDescription As String
        Private intEpromImageSize As Integer
        Private bAlignment As Boolean
        ''' <summary>
        ''' Starts at -1, a value the AlignmentLimit setter can never store, so reading -1 means the
        ''' limit has not been assigned since construction.
        ''' </summary>
        Private iAlignmentLimit As Integer = -1
        Private bReleased As Boolean
        Private bPrototype As Boolean

        ''' <summary>
        ''' Complete, unformatted FW- revision
        ''' </summary>
        Private strShortFWRevision As String

        ''' <summary>
        ''' Optional explicit revision. When it is Nothing or empty, ConfigRevision returns a
        ''' three-part form of strShortFWRevision instead.
        ''' </summary>
        Private strConfigRevision As String

        ''' <summary>
        ''' These group and channel counts serve as array lengths in getArraySizeForParameter for
        ''' parameters whose array kind names them.
        ''' </summary>
        Private intMotorgroup As Integer
        Private intMotorchannel As Integer
        Private intPWMgroup As Integer
        Private intPWMchannel As Integer
        Private intMFgroup As Integer
        Private intMFchannel As Integer
        Private intActuatorVariant As Integer
        Private intID As Integer
        Private intFK_ControlboxID As Integer
        ''' <summary>
        ''' Stored maximum build number, which the build subject interface reports as LastBuildNr.
        ''' </summary>
        Private intMaxBuildNr As Integer
        Private intOrder As Integer
        ''' <summary>
        ''' Defaults to True, so a firmware counts as exported until the FWExport column says
        ''' otherwise.
        ''' </summary>
        Private bExport As Boolean = True
        ''' <summary>
        ''' Derived from chrEndian inside the EndianChr setter; no other member changes it.
        ''' </summary>
        Private intEndian As ObjectData.enEndian = enEndian.NOT_DEFINED
        Private intMagicnumber As Integer
        Private chrEndian As Char
        ''' <summary>
        ''' Starts at the column default, so an unassigned value reads as "0.0.0" and never as
        ''' Nothing.
        ''' </summary>
        Private strMinReqPCRev As String = "0.0.0"

        ''' <summary>
        ''' Reference to Controlbox that member belongs to
        ''' </summary>
        ''' <remarks></remarks>
        Private oCB As clsControlbox

        ''' <summary>
        ''' Reference to current active object in FW-interlock based desriptions
        ''' </summary>
        ''' <remarks></remarks>
        Private o As clsFirmware = Nothing

        ''' <summary>
        ''' The interlock relation dictionaries are keyed by the ID of oo, the active view object,
        ''' and not simply by this instance's ID. This lets one instance hold relations for the view
        ''' set through setFWInterlockActive or setCurrentForNewEndpointFWInterlock. Precursor and
        ''' successor hold the direct links, while base and endpoint are caches that are filled on
        ''' first access by walking those links.
        ''' </summary>
        Private dictFWInterlockBase As New Dictionary(Of Integer, clsFirmware)
        Private dictFWInterlockPrecursor As New Dictionary(Of Integer, clsFirmware)
        Private dictFWInterlockSuccessor As New Dictionary(Of Integer, clsFirmware)
        Private oFWInterlockLCL As clsFirmware = Nothing
        ''' <summary>
        ''' Meaningful on the endpoint: FWInterlockCurrentLCL reads and writes it there. Other links
        ''' keep a value only when it points at themselves.
        ''' </summary>
        Private oFWInterlockCurrentLCL As clsFirmware = Nothing
        Private dictFWInterlockEndpoint As New Dictionary(Of Integer, clsFirmware)

        ''' <summary>
        ''' Holds one clsCBFWInterlock per active view ID, read and replaced through the
        ''' CBFWInterlock property.
        ''' </summary>
        Private dictFWInterlockCBFWInterlock As New Dictionary(Of Integer, clsCBFWInterlock)

        ''' <summary>
        ''' These three dictionaries hold data for the whole chain. Entries are written only on the
        ''' base, and every other link forwards through FWInterlockBase.
        ''' </summary>
        Private dictFWInterlockMetadataSupported As New Dictionary(Of Integer, Boolean)
        Private dictFWInterlockMetadata As New Dictionary(Of Integer, clsMetadata)
        Private dictFWInterlockExtededParameterBlockList As New Dictionary(Of Integer, List(Of clsExtendedParameterBlock))


        Private oFWParameterGroup As New clsFWParametergroup

        ''' <summary>
        ''' Master list of parameter groups. The local and global subsets and the group lookup by
        ''' order are rebuilt from it only when FWParameterGroupList is assigned.
        ''' </summary>
        Private lstFWParameterGroup As New List(Of clsFWParametergroup)

        ' DD020 ----------------------------------------------------------------------------------
        ' New Relationtype introduced in PG2_ALFA
        ' The List holds instances of parameterColumnCSV (=ParameterSet) -> list of Subsets leading to parameters in parameter# ascending order
        ' Each parameter belongs to a design domain which is the same for all parameters (ParameterColumnCSV) within this list.
        ' Final keys are ParameterCommonIDs ie a PC-ID. But never any FW- ID or Structure!!
        ' DD020 ----------------------------------------------------------------------------------
        Private lstParametersetcollection As New List(Of clsParameterSetCollection)

        ''' <summary>
        ''' Parameter-to-firmware mappings in load order. dicParameterFirmwareMappingHashtable
        ''' indexes the same objects by FK_Parameter_defID.
        ''' </summary>
        Private lstParamFirmwareMapping As New List(Of clsParameterFirmwareMapping)

        ''' <summary>
        ''' Receives every PC parameter added through addPCParameterGenericHT, in add order and
        ''' including duplicates, whereas the two PC parameter dictionaries keep only the first
        ''' object per key.
        ''' </summary>
        Private lstPCParameterGeneric As New List(Of clsPCParameterGeneric)
        ''' <summary>
        ''' Calculator list, replaced as a whole by setPCFWParameterCalcList and written out first
        ''' by toXML.
        ''' </summary>
        Private lstPCFWParameterCalc As New List(Of clsPCFWCalculatorFormulaEngine)

        ''' <summary>
        ''' Rule lists as they were assigned. Their setters also index each rule into dicRulesCommon
        ''' or dicUpdateRules, so assigning a list is also what makes its rules searchable.
        ''' </summary>
        Private lstVisibilityRules As New List(Of clsRulesResolverFormulaEngine)
        Private lstUpdateRules As New List(Of clsRulesResolverFormulaEngine)
        Private lstTransmutationRules As New List(Of clsRulesResolverFormulaEngine)

        ''' <summary>
        ''' Struct list as it was assigned. dicFWStructs indexes the structs by ID for getFWStruct.
        ''' </summary>
        Private lstFWStructs As New List(Of clsFWStruct)

        ''' <summary>
        ''' Subsets of lstFWParameterGroup split on IsLocalGroup. Both are rebuilt together in the
        ''' FWParameterGroupList setter.
        ''' </summary>
        Private lstFWParameterGroupLCL As New List(Of clsFWParametergroup)
        Private lstFWParameterGroupGlobal As New List(Of clsFWParametergroup)

        ' DD020 ----------------------------------------------------------------------------------
        ' Holds a List of Parameter-Objects sorted by parameter# ascending order
        ' Hashtable holds ONLY top-level for built-in parameter, for added parameter ONLY those parameter with an a valid Customer-ID

        Private dicFWParametergroup As New Dictionary(Of Integer, clsFWParametergroup)

        ''' <summary>
        ''' PC parameters keyed by the ID of their PCParamCommon. The first object added for a
        ''' common ID keeps the entry.
        ''' </summary>
        Private dicPCParameterGenericToPCCommonIDHT As New Dictionary(Of Integer, clsPCParameterGeneric)

        ''' <summary>
        ''' PC parameters keyed by their own ID, first added wins; lstPCParameterGeneric keeps every
        ''' addition.
        ''' </summary>
        Private dicPCParameterGeneric As New Dictionary(Of Integer, clsPCParameterGeneric)
        ''' <summary>
        ''' Firmware parameter commons keyed by their ID. Duplicates are ignored by
        ''' addFWParameterCommonHT.
        ''' </summary>
        Private dicFWParameterCommon As New Dictionary(Of Integer, clsFWParamCommon)

        ''' <summary>
        ''' Calculators keyed by FK_FWParameterID. The first calculator added for a firmware
        ''' parameter keeps the entry.
        ''' </summary>
        Private dicFWParamFirmwareMapping As New Dictionary(Of Integer, clsPCFWCalculator)

        ''' <summary>
        ''' Dictionary holding all clsPCFWCalculator Objects based on PCParameterCommonID because clsPCFWCalculator and parameter set
        ''' definition ar both tied to the PCParameterCommonID. 
        ''' </summary>
        ''' <remarks></remarks>
        Private dicPCParamFirmwareMapping As New Dictionary(Of Integer, clsPCFWCalculator)

        Private dicFWStructs As New Dictionary(Of Integer, clsFWStruct)

        ''' <summary>
        ''' Rules of every type, keyed first by rule type and then by rule ID. Filled by addRuleHT
        ''' and read by getRulesHT.
        ''' </summary>
        Private dicRulesCommon As New Dictionary(Of enRulesDependency, Dictionary(Of Integer, clsRulesResolver))
        ''' <summary>
        ''' A SortedDictionary enumerates execution levels in ascending order. Rules added at levels
        ''' 2 and then 1 are therefore visited level 1 first, then level 2.
        ''' </summary>
        Private dicUpdateRules As New SortedDictionary(Of Integer, Dictionary(Of Integer, List(Of clsRulesResolver)))  'Dictionary(Of [ExecutionLevel#], Dictionary(Of [UpdateParameterID]], List(Of clsRulesResolver))
        ''' <summary>
        ''' Mappings indexed by FK_Parameter_defID. The lookups by PC parameter common ID read this
        ''' dictionary, so the common ID they pass is matched against FK_Parameter_defID.
        ''' </summary>
        Private dicParameterFirmwareMappingHashtable As New Dictionary(Of Integer, clsParameterFirmwareMapping)
        ''' <summary>
        ''' Targets of dynamic limits keyed by the ID of the parameter that supplies a min or max
        ''' limit. lstAllDynamicLimits holds each target once.
        ''' </summary>
        Private dicDynamicLimits As New Dictionary(Of Integer, List(Of clsPCParameterGeneric))
        Private lstAllDynamicLimits As New List(Of clsPCParameterGeneric)

        Public Const C_USE_CONFIG_REVISION As Boolean = True

        ''' <summary>
        ''' Must be assigned before RevisionDisplayParsed, ToString or any interlock lookup by PC
        ''' common ID runs, because those members read it without a null check.
        ''' </summary>
        Public Property SessionData As ISessionData

        ''' <summary>
        ''' Created only in the constructor. registerObserver keeps each observer in the list at
        ''' most once.
        ''' </summary>
        Private lstBuildObserver As List(Of IBuildNr)

        ''' <summary>
        ''' Stays -1 until ActualBuildNr is first set to another value. notifyObserver passes this
        ''' value to each observer.
        ''' </summary>
        Private intActualBuildNr As Integer = -1

        ''' <summary>
        ''' Cached active collection. ActiveParameterSetCollection reselects it on every read, so
        ''' this field is seldom the final word.
        ''' </summary>
        Private oActiveParameterSetCollection As clsParameterSetCollection

        ''' <summary>
        ''' Recreates several collections that their field initializers already created and resets
        ''' DependenciesLoaded. It also creates the observer list, which has no initializer and
        ''' would otherwise still be Nothing when registerObserver runs.
        ''' </summary>
        Public Sub New()
            Me.dicRulesCommon = New Dictionary(Of enRulesDependency, Dictionary(Of Integer, clsRulesResolver))
            Me.dicUpdateRules = New SortedDictionary(Of Integer, Dictionary(Of Integer, List(Of clsRulesResolver)))
            Me.dicDynamicLimits = New Dictionary(Of Integer, List(Of clsPCParameterGeneric))
            Me.lstAllDynamicLimits = New List(Of clsPCParameterGeneric)
            Me.dicFWStructs = New Dictionary(Of Integer, clsFWStruct)
            Me.DependenciesLoaded = False
            Me.lstBuildObserver = New List(Of IBuildNr)
        End Sub

        Public Sub registerObserver(o As IBuildNr) Implements IBuildNrSubject.registerObserver
            ' Removing the observer first makes registration idempotent. Registering the same
            ' observer twice leaves one entry, so it receives one update per change.
            Me.deregisterObserver(o)
            Me.lstBuildObserver.Add(o)
        End Sub

        Public Sub deregisterObserver(o As IBuildNr) Implements IBuildNrSubject.deregisterObserver
            ' IndexOf tests membership through Equals, so deregistering an observer that is not
            ' registered does nothing and raises no error.
            If Me.lstBuildObserver.IndexOf(o) >= 0 Then
                Me.lstBuildObserver.Remove(o)
            End If
        End Sub

        Public Sub notifyObserver() Implements IBuildNrSubject.notifyObserver
            ' Pushes intActualBuildNr to each observer in registration order. An observer's update
            ' must not register or deregister on this subject, because changing the list during
            ' For Each raises InvalidOperationException.
            For Each o As IBuildNr In Me.lstBuildObserver
                o.update(Me.intActualBuildNr)
            Next
        End Sub

        ''' <summary>
        ''' ID
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.Firmware, True)> _
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
            End Set
        End Property

        ''' <summary>
        ''' ControlboxID
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("FK_ControlboxID", GetType(Integer), -1, True, enTableNames.Firmware, True)> _
        Public Property FK_ControlboxID() As Integer
            Get
                Return intFK_ControlboxID
            End Get
            Set(ByVal value As Integer)
                intFK_ControlboxID = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access the firmwares ParameterStructure
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("FK_F_ParameterStructure_Type", GetType(Integer), 0, False, enTableNames.Firmware, False)> _
        Public Property ParameterStructure() As Integer
            Get
                Return intFK_ParameterstructureType
            End Get
            Set(ByVal value As Integer)
                intFK_ParameterstructureType = value
                ' The inequality checks here and in ParameterStructureTypeEn stop the two setters
                ' from calling each other endlessly. Example: setting 2 while the enum is Unknown
                ' stores 2 and sets the enum to value 2. That setter then finds ParameterStructure
                ' already equal to 2 and returns.
                If Me.ParameterStructureTypeEn <> CType(value, enParameterStructureType) Then
                    Me.ParameterStructureTypeEn = CType(value, enParameterStructureType)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Property to access the CboxFirmwares ParameterStructureType object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ParameterStructureTypeEn() As enParameterStructureType
            Get
                Return oParameterstructureType
            End Get
            Set(ByVal value As enParameterStructureType)
                oParameterstructureType = value
                ' The same guard in the other direction keeps the integer field equal to the enum
                ' when the enum is the one assigned first.
                If Me.ParameterStructure <> value Then
                    Me.ParameterStructure = CInt(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Property to access Endian of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Endian", GetType(Char), "N"c, False, enTableNames.Firmware, False)> _
        Public Property EndianChr() As Char
            Get
                Return chrEndian
            End Get
            Set(ByVal value As Char)
                chrEndian = value
                ' Only L and B select a byte order. Any other character, including the column
                ' default N, gives NOT_DEFINED.
                Select Case value
                    Case "L"
                        intEndian = enEndian.LITTLE_ENDIAN
                    Case "B"
                        intEndian = enEndian.BIG_ENDIAN
                    Case Else
                        intEndian = enEndian.NOT_DEFINED
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Property to access Endian of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property EndianEn() As enEndian
            Get
                Return intEndian
            End Get
        End Property

        ''' <summary>
        ''' Description
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("F_Description", GetType(String), "", False, enTableNames.Firmware, False)> _
        Public Property Description() As String
            Get
                Return strDescription
            End Get
            Set(ByVal value As String)
                strDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Releasedate
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("ReleaseDate", GetType(Date), Nothing, False, enTableNames.Firmware, False)> _
        Public Property Releasedate() As Date
            Get
                Return dtReleaseDate
            End Get
            Set(ByVal value As Date)
                dtReleaseDate = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access Released flag of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Released", GetType(Boolean), False, False, enTableNames.Firmware, False)> _
        Public Property Released() As Boolean
            Get
                Return bReleased
            End Get
            Set(ByVal value As Boolean)
                bReleased = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access export flag of Config
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("FWExport", GetType(Boolean), True, False, enTableNames.Firmware, False)>
        Public Property ConfigExport() As Boolean
            Get
                Return bExport
            End Get
            Set(ByVal value As Boolean)
                bExport = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access prototype flag of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Prototype", GetType(Boolean), False, False, enTableNames.Firmware, False)> _
        Public Property Prototype() As Boolean
            Get
                Return bPrototype
            End Get
            Set(ByVal value As Boolean)
                bPrototype = value
            End Set
        End Property

        ''' <summary>
        ''' Readonly property to access the Firmware-Revision wich is displayed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RevisionDisplayParsed() As String
            Get
                ' The displayed revision depends on the session. LD members see Revision, which is
                ' the ConfigRevision value; everyone else sees the raw ShortFWRevision string.
                ' SessionData must be set, or this throws NullReferenceException.
                If Me.SessionData.IsLDMember Then
                    Return Revision
                Else
                    Return ShortFWRevision
                End If
            End Get
        End Property

        ''' <summary>
        ''' Readonly property to access the Firmware-Revision wich is displayed
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Revision() As String
            Get
                ' Revision simply returns ConfigRevision, so it inherits that getter's fallback to
                ' the short revision.
                Return Me.ConfigRevision
            End Get
        End Property

        ''' <summary>
        ''' Readonly property to access the Firmware-Revision wich is displayed as System.Version
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RevisionVersion() As Version
            Get
                ' Because Revision returns ConfigRevision, this gives the same three-component
                ' parse as ConfigRevisionVersion.
                Return clsConvert.getParsedVersion(Me.Revision, 3)
            End Get
        End Property

        ''' <summary>
        ''' Property to access raw FW revision on controlbox (unparsed); NUR UEBERSCHREIBEN FUER CONTROL-BOX OBJEKT, Property to access System.Version object based on raw FW revision
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Revision", GetType(String), "0.0.0", False, enTableNames.Firmware, False)> _
        Public Property ShortFWRevision() As String
            Get
                Return Me.strShortFWRevision
            End Get
            Set(ByVal value As String)
                Me.strShortFWRevision = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access raw FW revision string; Unformatted mandantory for saving/reading backups
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("ConfigRevision", GetType(String), "0.0.0", False, enTableNames.Firmware, False)> _
        Public Property ConfigRevision() As String
            Get
                ' When no explicit config revision is stored, the short revision is parsed by
                ' clsConvert.getParsedVersion and printed with Version.ToString(3), which writes
                ' Major.Minor.Build. A non-empty strConfigRevision is returned exactly as stored.
                If Me.strConfigRevision Is Nothing OrElse Me.strConfigRevision = "" Then
                    Return clsConvert.getParsedVersion(Me.ShortFWRevision, 3).ToString(3)
                Else
                    Return Me.strConfigRevision
                End If
            End Get
            Set(ByVal value As String)
                Me.strConfigRevision = value
            End Set
        End Property

        ''' <summary>
        ''' Readonly property to access the Firmware-Revision wich is displayed as System.Version
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ConfigRevisionVersion() As Version
            Get
                ' When isFWInterlockRelatedSubFW compares by revision instead of by object, it
                ' compares chain links through this value.
                Return clsConvert.getParsedVersion(Me.ConfigRevision, 3)
            End Get
        End Property

        ''' <summary>
        ''' Property to access EpromImageSize of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("EpromImageSize", GetType(Integer), 0, False, enTableNames.Firmware, False)> _
        Public Property EpromImageSize() As Integer
            Get
                Return intEpromImageSize
            End Get
            Set(ByVal value As Integer)
                intEpromImageSize = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access alignment flag of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Alignment", GetType(Boolean), False, False, enTableNames.Firmware, False)> _
        Public Property Alignment() As Boolean
            Get
                Return bAlignment
            End Get
            Set(ByVal value As Boolean)
                bAlignment = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access the alignment limit of the firmware
        '''   Toggels the setting of firmware (False) align firmware/param values to max array size and (True) align only until alignment limit size.
        ''' Parameters which have a value array max size larger than the AlignmentLimit than Align will NOT set! 
        ''' </summary>
        ''' <value>A positive value between 1 and </value>
        ''' <returns> </returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("AlignmentLimit", GetType(Integer), -1, False, enTableNames.Firmware, False)> _
        Public Property AlignmentLimit() As Integer
            Get
                Return Me.iAlignmentLimit
            End Get
            Set(ByVal value As Integer)
                ' Values below 1, including 0 and negative column values, are replaced by 4.
                ' Example: assigning -1 stores 4 and assigning 8 stores 8. Only the field
                ' initializer can leave -1 in place.
                If value < 1 Then
                    Me.iAlignmentLimit = 4
                Else
                    Me.iAlignmentLimit = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Property to access order of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("F_Order", GetType(Integer), -1, False, enTableNames.Firmware, False)> _
        Public Property Order() As Integer
            Get
                Return intOrder
            End Get
            Set(ByVal value As Integer)
                intOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access Motorgroup of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Motorgroup", GetType(Integer), 1, False, enTableNames.Firmware, False)> _
        Public Property Motorgroup() As Integer
            Get
                Return intMotorgroup
            End Get
            Set(ByVal value As Integer)
                intMotorgroup = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access PWMgroup of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("PWMgroup", GetType(Integer), 1, False, enTableNames.Firmware, False)> _
        Public Property PWMgroup() As Integer
            Get
                Return intPWMgroup
            End Get
            Set(ByVal value As Integer)
                intPWMgroup = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access MFgroup of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("MFgroup", GetType(Integer), 1, False, enTableNames.Firmware, False)> _
        Public Property MFgroup() As Integer
            Get
                Return intMFgroup
            End Get
            Set(ByVal value As Integer)
                intMFgroup = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access Motorchannel of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Motorchannel", GetType(Integer), 3, False, enTableNames.Firmware, False)> _
        Public Property Motorchannel() As Integer
            Get
                Return intMotorchannel
            End Get
            Set(ByVal value As Integer)
                intMotorchannel = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access PWMchannel of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("PWMchannel", GetType(Integer), 1, False, enTableNames.Firmware, False)> _
        Public Property PWMchannel() As Integer
            Get
                Return intPWMchannel
            End Get
            Set(ByVal value As Integer)
                intPWMchannel = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access MFchannel of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("MFchannel", GetType(Integer), 1, False, enTableNames.Firmware, False)> _
        Public Property MFchannel() As Integer
            Get
                Return intMFchannel
            End Get
            Set(ByVal value As Integer)
                intMFchannel = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access ActuatorVariant of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("ActuatorVariant", GetType(Integer), 1, False, enTableNames.Firmware, False)> _
        Public Property ActuatorVariant() As Integer
            Get
                Return intActuatorVariant
            End Get
            Set(ByVal value As Integer)
                intActuatorVariant = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access Magicnumber of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Magicnumber", GetType(Integer), 0, False, enTableNames.Firmware, False)> _
        Public Property Magicnumber() As Integer
            Get
                Return intMagicnumber
            End Get
            Set(ByVal value As Integer)
                intMagicnumber = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access MaxBuildNr of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("MaxBuildNr", GetType(Integer), 0, False, enTableNames.Firmware, False)> _
        Public Property MaxBuildNr() As Integer
            Get
                Return intMaxBuildNr
            End Get
            Set(ByVal value As Integer)
                intMaxBuildNr = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access minReqPCRev of firmware
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("MinReqPCRev", GetType(String), "0.0.0", False, enTableNames.Firmware, False)> _
        Public Property MinReqPCRev() As String
            Get
                Return strMinReqPCRev
            End Get
            Set(ByVal value As String)
                strMinReqPCRev = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access Controlbox of firmware
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Controlbox() As clsControlbox
            Get
                Return oCB
            End Get
            Set(ByVal value As clsControlbox)
                oCB = value
            End Set
        End Property

        Public Property CBFWInterlock As clsCBFWInterlock
            Get
                ' Keyed by the active view's ID. Reading when that ID has no entry throws
                ' KeyNotFoundException, so a value must be assigned first.
                Return Me.dictFWInterlockCBFWInterlock(oo.ID)
            End Get
            Set(value As clsCBFWInterlock)
                ' Removing and then adding replaces any existing entry for the view, so assigning
                ' twice keeps only the latest value.
                If Me.dictFWInterlockCBFWInterlock.ContainsKey(oo.ID) Then
                    Me.dictFWInterlockCBFWInterlock.Remove(oo.ID)
                End If
                Me.dictFWInterlockCBFWInterlock.Add(oo.ID, value)
            End Set
        End Property

        ''' <summary>
        ''' Property to access 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FWParameterGroupLists(Optional bLimit2CurrentFWRev As Boolean = True) As List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))
            Get
                ' Pairs each group list with the firmware that owns it, so callers know which
                ' revision each group came from. Only an interlock link that is not the base,
                ' asked with bLimit2CurrentFWRev False, collects more: its own pair first, then
                ' its precursors' pairs down to the base. For a chain with base B, middle M and
                ' endpoint E, E returns E, M, B in that order. Every other case returns just this
                ' firmware's own pair.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroup)})
                    Case enParameterStructureType.FWInterlock
                        If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                            Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroup)})
                        Else
                            Dim l As New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroup)})
                            ' The recursive call passes False so each precursor also collects its
                            ' own precursors. The recursion ends at the base, whose call returns
                            ' only its own pair.
                            l.AddRange(Me.FWInterlockPrecursor.FWParameterGroupLists(False))
                            Return l
                        End If
                    Case enParameterStructureType.Unknown
                        Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroup)})
                    Case Else
                        Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroup)})
                End Select
            End Get
        End Property

        Public Property FWParameterGroupList(Optional bLimit2CurrentFWRev As Boolean = True) As List(Of clsFWParametergroup)
            Get
                ' Returns the live lstFWParameterGroup in every case except one: an interlock
                ' non-base link asked with False returns a new list of its own groups followed by
                ' its precursors' groups, newest first. Changes to that combined list do not reach
                ' any firmware's stored list.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.lstFWParameterGroup
                    Case enParameterStructureType.FWInterlock
                        If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                            Return Me.lstFWParameterGroup
                        Else
                            Dim l As New List(Of clsFWParametergroup)
                            l.AddRange(Me.lstFWParameterGroup)
                            l.AddRange(Me.FWInterlockPrecursor.FWParameterGroupList(False))
                            Return l
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.lstFWParameterGroup
                    Case Else
                        Return Me.lstFWParameterGroup
                End Select
            End Get
            Set(value As List(Of clsFWParametergroup))
                ' Assigning the list rebuilds the local and global subsets and the group lookup
                ' from scratch. Groups appended later with addFWParamGroup enter none of them
                ' until the list is assigned again.
                Me.lstFWParameterGroup = value
                Me.lstFWParameterGroupLCL = New List(Of clsFWParametergroup)
                Me.lstFWParameterGroupGlobal = New List(Of clsFWParametergroup)
                Me.dicFWParametergroup = New Dictionary(Of Integer, clsFWParametergroup)
                For Each oFPG As clsFWParametergroup In Me.lstFWParameterGroup
                    If oFPG.IsLocalGroup Then
                        Me.lstFWParameterGroupLCL.Add(oFPG)
                        ' Only local groups enter the lookup that getFWParamGroup reads, keyed by
                        ' Order. If two local groups share an Order, the first in the list wins
                        ' and the second cannot be found there; global groups are never found
                        ' there.
                        If Not Me.dicFWParametergroup.ContainsKey(oFPG.Order) Then
                            Me.dicFWParametergroup.Add(oFPG.Order, oFPG)
                        End If
                    Else
                        Me.lstFWParameterGroupGlobal.Add(oFPG)
                    End If
                Next
            End Set
        End Property

        Public ReadOnly Property FWParameterGroupListLCL() As List(Of clsFWParametergroup)
            Get
                ' For interlock firmware, local groups come from the link that FWInterlockLCL
                ' points to, and a link that is itself that holder returns its own list. A link
                ' that must delegate while FWInterlockLCL is Nothing throws
                ' NullReferenceException, so the holder has to be assigned first. Other structure
                ' types return this instance's own local list.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.lstFWParameterGroupLCL
                    Case enParameterStructureType.FWInterlock
                        If Me.IsMeFWInterlockLCL Then
                            Return Me.lstFWParameterGroupLCL
                        Else
                            Return Me.FWInterlockLCL.FWParameterGroupListLCL
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.lstFWParameterGroupLCL
                    Case Else
                        Return Me.lstFWParameterGroupLCL
                End Select
            End Get
        End Property

        Public ReadOnly Property FWParameterGroupListGlobal(Optional bLimit2CurrentFWRev As Boolean = True) As List(Of clsFWParametergroup)
            Get
                ' Same selection as FWParameterGroupList, restricted to global groups. An
                ' interlock non-base link asked with False returns a new list of its own global
                ' groups followed by those of each precursor down to the base.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.lstFWParameterGroupGlobal
                    Case enParameterStructureType.FWInterlock
                        If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                            Return Me.lstFWParameterGroupGlobal
                        Else
                            Dim l As New List(Of clsFWParametergroup)
                            l.AddRange(Me.lstFWParameterGroupGlobal)
                            l.AddRange(Me.FWInterlockPrecursor.FWParameterGroupListGlobal(False))
                            Return l
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.lstFWParameterGroupGlobal
                    Case Else
                        Return Me.lstFWParameterGroupGlobal
                End Select
            End Get
        End Property

        Public ReadOnly Property FWParameterGroupListsGlobal(Optional bLimit2CurrentFWRev As Boolean = True) As List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))
            Get
                ' Global-only counterpart of FWParameterGroupLists, pairing each global group list
                ' with its owning firmware. The chain order is the same: this firmware first, the
                ' base last.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroupGlobal)})
                    Case enParameterStructureType.FWInterlock
                        If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                            Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroupGlobal)})
                        Else
                            Dim l As New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroupGlobal)})
                            l.AddRange(Me.FWInterlockPrecursor.FWParameterGroupListsGlobal(False))
                            Return l
                        End If
                    Case enParameterStructureType.Unknown
                        Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroupGlobal)})
                    Case Else
                        Return New List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))({New KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup))(Me, Me.lstFWParameterGroupGlobal)})
                End Select
            End Get
        End Property

        ''' <summary>
        ''' ReadWrite property to add any onject to the firmware object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Tag() As Object
            Get
                Return Me.oTag
            End Get
            Set(ByVal value As Object)
                Me.oTag = value
            End Set
        End Property

        ''' <summary>
        ''' Property to access the loaded dependencies flag
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DependenciesLoaded() As Boolean
            Get
                Return Me.bDependenciesLoaded
            End Get
            Set(ByVal value As Boolean)
                Me.bDependenciesLoaded = value
            End Set
        End Property

        ''' <summary>
        ''' Method to set current and active view endpoint
        ''' </summary>
        ''' <param name="oFWEndPoint">The endpoint as of Controlbox Firmware Interlock information</param>
        ''' <remarks></remarks>
        Public Sub setFWInterlockActive(ByVal oFWEndPoint As clsFirmware)
            ' Sets the view to the chain endpoint of oFWEndPoint, which is oFWEndPoint itself when
            ' it has no successor. Every later relation lookup on this instance then keys its
            ' dictionaries by that endpoint's ID through oo.
            If oFWEndPoint.FWInterlockEndpoint Is Nothing Then
                o = oFWEndPoint
            Else
                o = oFWEndPoint.FWInterlockEndpoint
            End If
        End Sub

        ''' <summary>
        ''' Set current as the new endpoint together with whatever old endpoint was (keep constant precursor which should always be the last endpoint as every endpoint is introduced as successor of its precurso)
        ''' </summary>
        ''' <param name="oFWPrecursor">The firmware instance that SHOULD be the successor of the current endpoint would be identified whyich SHOULD be the old Endpoint. Can be NULL in case current EP is the very first FW in the chain (requires precursor already set before with the first added FW as successor)</param>
        ''' <remarks></remarks>
        Public Sub setCurrentAsNewEndpointFWInterlock(ByVal oFWPrecursor As clsFirmware)
            ' Clearing o makes oo return this instance, so the relations written here are keyed by
            ' this instance's own ID. Both link dictionaries are replaced, which drops earlier
            ' links for every view. With no successor entry left, this firmware counts as an
            ' endpoint.
            Me.o = Nothing

            Me.dictFWInterlockSuccessor = New Dictionary(Of Integer, clsFirmware)
            Me.dictFWInterlockPrecursor = New Dictionary(Of Integer, clsFirmware)

            ' When oFWPrecursor is Nothing, no precursor entry is written and IsFWInterlockBase
            ' becomes True, which makes this firmware the start of a chain.
            If oFWPrecursor IsNot Nothing Then 'Chain may start with our any base FW (implizit first stored FW)
                Me.dictFWInterlockPrecursor.Add(Me.ID, oFWPrecursor)
            End If
        End Sub

        ''' <summary>
        ''' Set the current a new successor of a newly added FW-EndPoint FW which has to be soleley be correctly set until this method is used (setCurrentAsNewEndpointFWInterlock)
        ''' </summary>
        ''' <param name="oEndPointFW"></param>
        ''' <param name="oFWPrecursor">The firmware instance that SHOULD be the successor of the current endpoint would be identified whyich SHOULD be the old Endpoint.</param>
        ''' <remarks></remarks>
        Public Sub setCurrentForNewEndpointFWInterlock(ByVal oEndPointFW As clsFirmware, ByVal oFWPrecursor As clsFirmware)
            'Save Succesor 
            Dim oFWSuccessor As clsFirmware = Me.FWInterlockSuccessor

            ' The successor has to be read before its dictionary is replaced. It is read under the
            ' view that is current at call time, and the read throws KeyNotFoundException when
            ' that view has no successor. The saved successor is then stored again under the new
            ' endpoint's ID, so the link survives the view change.
            Me.dictFWInterlockSuccessor = New Dictionary(Of Integer, clsFirmware)

            Me.dictFWInterlockSuccessor.Add(oEndPointFW.ID, oFWSuccessor)

            Me.dictFWInterlockPrecursor = New Dictionary(Of Integer, clsFirmware)

            If oFWPrecursor IsNot Nothing Then 'Chain may start with our any base FW (implizit first stored FW)
                Me.dictFWInterlockPrecursor.Add(oEndPointFW.ID, oFWPrecursor)
            End If

            ' Switching o last means later lookups on this instance use oEndPointFW's ID, which is
            ' the key the entries above were written under.
            Me.o = oEndPointFW
        End Sub

        ''' <summary>
        ''' Returns the view object held in o, or this instance when no view is set. Every interlock
        ''' dictionary on this instance is keyed by oo.ID.
        ''' </summary>
        Private ReadOnly Property oo As clsFirmware
            Get
                If o Is Nothing Then
                    Return Me
                Else
                    Return o
                End If
            End Get
        End Property

        Private Sub setFWInterlockDict(ByVal dict As Dictionary(Of Integer, clsFirmware), oFW As clsFirmware)
            ' Replaces the entry for the active view. Passing Nothing only removes the entry,
            ' which is how a link is cleared; for example, setting FWInterlockPrecursor to Nothing
            ' turns this firmware into a base.
            If dict.ContainsKey(Me.oo.ID) Then
                dict.Remove(Me.oo.ID)
            End If
            If oFW IsNot Nothing Then 'The precursor base FW may not be known or latest endpoint
                dict.Add(Me.oo.ID, oFW)
            End If
        End Sub

        ''' <summary>
        ''' Property to set current and active view endpoint
        ''' </summary>
        ''' <returns>The endpoint as of Controlbox Firmware Interlock information</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FWInterlockBase() As clsFirmware
            Get
                ' A non-base link walks its precursors one step at a time, overwriting its cache
                ' entry at each step until it reaches a link whose IsFWInterlockBase is True;
                ' later calls return the cached result. For chain B, M, E, a call on E caches M,
                ' then B, and returns B. Relinking the chain later does not change an entry that
                ' is already cached.
                If Me.dictFWInterlockBase.ContainsKey(Me.oo.ID) Then
                    Return Me.dictFWInterlockBase(Me.oo.ID)
                ElseIf Not Me.IsFWInterlockBase Then
                    Me.setFWInterlockDict(Me.dictFWInterlockBase, Me.FWInterlockPrecursor)
                    While Not Me.dictFWInterlockBase(Me.oo.ID).IsFWInterlockBase
                        Me.setFWInterlockDict(Me.dictFWInterlockBase, Me.dictFWInterlockBase(Me.oo.ID).FWInterlockPrecursor)
                    End While
                    Return Me.dictFWInterlockBase(Me.oo.ID)
                Else
                    Return Me
                End If
            End Get
        End Property

        Public Property FWInterlockSuccessor() As clsFirmware
            Get
                ' Throws KeyNotFoundException when the active view has no successor, so callers
                ' check HasFWInterlockSuccessor first.
                Return Me.dictFWInterlockSuccessor(Me.oo.ID)
            End Get
            Set(value As clsFirmware)
                Me.setFWInterlockDict(Me.dictFWInterlockSuccessor, value)
            End Set
        End Property

        ''' <summary>
        ''' Property to check whether or not this fw has an successor
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>To check if there is a newer revision when having an upgrade firmware interlock</remarks>
        Public ReadOnly Property HasFWInterlockSuccessor() As Boolean
            Get
                Return Me.dictFWInterlockSuccessor.ContainsKey(Me.oo.ID)
            End Get
        End Property

        Public ReadOnly Property IsFWInterlockEndPoint() As Boolean
            Get
                ' A firmware with no successor entry for the active view counts as the endpoint,
                ' including one that belongs to no chain.
                Return Not Me.HasFWInterlockSuccessor
            End Get
        End Property

        Public Property FWInterlockPrecursor() As clsFirmware
            Get
                ' Throws KeyNotFoundException on a base, so callers check IsFWInterlockBase first,
                ' as every recursive lookup in this class does.
                Return Me.dictFWInterlockPrecursor(Me.oo.ID)
            End Get
            Set(value As clsFirmware)
                Me.setFWInterlockDict(Me.dictFWInterlockPrecursor, value)
            End Set
        End Property

        ''' <summary>
        ''' Property to check whether or not this fw has an precursor
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>In an upgrade FW chain this returns true for the root/base FW</remarks>
        Public ReadOnly Property IsFWInterlockBase() As Boolean
            Get
                ' The absence of a precursor entry defines the base, so any firmware outside a
                ' chain is its own base.
                Return Not Me.dictFWInterlockPrecursor.ContainsKey(Me.oo.ID)
            End Get
        End Property

        ''' <summary>
        ''' Property to access local container state
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FWInterlockLCL() As clsFirmware
            Get
                Return Me.oFWInterlockLCL
            End Get
            Set(value As clsFirmware)
                Me.oFWInterlockLCL = value
            End Set
        End Property

        Private ReadOnly Property IsMeFWInterlockLCL() As Boolean
            Get
                ' Identity test that is True only when this instance is its own local container
                ' holder.
                Return Me.oFWInterlockLCL IsNot Nothing AndAlso Me.oFWInterlockLCL Is Me
            End Get
        End Property

        Public ReadOnly Property HasFWInterlockLCL() As Boolean
            Get
                Return Me.FWInterlockLCL IsNot Nothing
            End Get
        End Property

        Public Property FWInterlockCurrentLCL() As clsFirmware
            Get
                ' The endpoint holds the current local container state. The endpoint returns its
                ' own field; a non-endpoint returns its field only when that field points at
                ' itself, and otherwise asks the endpoint.
                If Me.IsFWInterlockEndPoint Then
                    Return Me.oFWInterlockCurrentLCL
                Else
                    If Me.IsMeFWInterlockCurrentLCL Then
                        Return Me.oFWInterlockCurrentLCL
                    Else
                        Return Me.FWInterlockEndpoint.FWInterlockCurrentLCL
                    End If

                End If
            End Get
            Set(value As clsFirmware)
                ' Writes always land on the endpoint, so every link in the chain shares one
                ' current state.
                If Me.FWInterlockEndpoint Is Me Then
                    Me.oFWInterlockCurrentLCL = value
                Else
                    Me.FWInterlockEndpoint.FWInterlockCurrentLCL = value
                End If
            End Set
        End Property

        Public Sub setFWInterlockCurrentLCLToLatest()
            ' Resets the current local state to the endpoint's own FWInterlockLCL holder, or
            ' clears it when the endpoint has none.
            If Me.FWInterlockEndpoint.HasFWInterlockLCL _
            Then 'Reset just "starting Level" EP (in any case if export was aborted etc)
                Me.FWInterlockCurrentLCL = Me.FWInterlockEndpoint.FWInterlockLCL
            Else
                Me.FWInterlockCurrentLCL = Nothing
            End If
        End Sub

        Public Sub setFWInterlockCurrentLCLToCurrent()
            ' Makes this firmware the current local state, but only when the endpoint has a local
            ' container holder. Otherwise the state is cleared.
            If Me.FWInterlockEndpoint.HasFWInterlockLCL _
            Then 'Reset just "starting Level" EP (in any case if export was aborted etc)
                Me.FWInterlockCurrentLCL = Me
            Else
                Me.FWInterlockCurrentLCL = Nothing
            End If
        End Sub

        Private ReadOnly Property IsMeFWInterlockCurrentLCL() As Boolean
            Get
                ' Lets a non-endpoint that is itself the current state answer without going to the
                ' endpoint.
                Return Me.oFWInterlockCurrentLCL IsNot Nothing AndAlso Me.oFWInterlockCurrentLCL Is Me
            End Get
        End Property

        Public ReadOnly Property HasFWInterlockCurrentLCL() As Boolean
            Get
                ' True only when a current state exists, that state has a local container holder,
                ' and the holder's local group list is non-empty. The local parameter lookups
                ' below return False or Nothing unless this holds.
                Return Me.FWInterlockCurrentLCL IsNot Nothing AndAlso Me.FWInterlockCurrentLCL.FWInterlockLCL IsNot Nothing AndAlso Me.FWInterlockCurrentLCL.FWParameterGroupListLCL IsNot Nothing AndAlso Me.FWInterlockCurrentLCL.FWParameterGroupListLCL.Count <> 0
            End Get
        End Property

        ''' <summary>
        ''' Property to set current and active view endpoint
        ''' </summary>
        ''' <returns>The endpoint as of Controlbox Firmware Interlock information</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FWInterlockEndpoint() As clsFirmware
            Get
                ' Mirror of FWInterlockBase along successors: it walks until a link has no
                ' successor, caches that link for the view, and returns this instance when there
                ' is no successor. For chain B, M, E, a call on B caches M, then E, and returns E.
                If Me.dictFWInterlockEndpoint.ContainsKey(Me.oo.ID) Then
                    Return Me.dictFWInterlockEndpoint(Me.oo.ID)
                ElseIf Me.HasFWInterlockSuccessor Then
                    Me.setFWInterlockDict(Me.dictFWInterlockEndpoint, Me.FWInterlockSuccessor)
                    While Me.dictFWInterlockEndpoint(Me.oo.ID).HasFWInterlockSuccessor
                        Me.setFWInterlockDict(Me.dictFWInterlockEndpoint, Me.dictFWInterlockEndpoint(Me.oo.ID).FWInterlockSuccessor)
                    End While
                    Return Me.dictFWInterlockEndpoint(Me.oo.ID)
                Else
                    Return Me
                End If
            End Get
        End Property

        ''' <summary>
        ''' Method to check if oFW is or the same version as the current FWIObject FW
        ''' </summary>
        ''' <param name="oFW"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function isFWInterlockRelatedSubFW(oFW As clsFirmware, ByVal bObjectCompareInsteadOfVersionCompare As Boolean) As Boolean
            ' Walks from the endpoint down through the precursors and stops at the first match or
            ' after testing the base, so each link, the base included, is tested at most once.
            ' With object comparison only a link of this chain matches; otherwise any link whose
            ' ConfigRevisionVersion equals oFW's matches. Example: for chain 1.0.0, 1.1.0, 1.2.0
            ' and oFW at 1.1.0, the loop tests 1.2.0, then 1.1.0, and returns True.
            Dim bIs As Boolean = False
            Dim oCurrent As clsFirmware = Me.FWInterlockEndpoint
            Dim bEOC As Boolean = False

            Do
                If bObjectCompareInsteadOfVersionCompare Then
                    bIs = CBool(oCurrent Is oFW)
                Else
                    bIs = CBool(oCurrent.ConfigRevisionVersion.CompareTo(oFW.ConfigRevisionVersion) = 0)
                End If

                If Not oCurrent.IsFWInterlockBase Then
                    oCurrent = oCurrent.FWInterlockPrecursor
                Else
                    bEOC = True
                End If
            Loop While Not (bIs Or bEOC)

            Return bIs
        End Function

        Public ReadOnly Property HasFWInterlockExtendedParameterBlock() As Boolean
            Get
                ' Firmware that is not interlock never reports blocks. Any interlock link asks the
                ' base, which reports True only when its list exists and holds at least one block.
                If Me.ParameterStructureTypeEn <> enParameterStructureType.FWInterlock Then
                    Return False
                Else
                    If Me.IsFWInterlockBase Then
                        Return Me.dictFWInterlockExtededParameterBlockList.ContainsKey(Me.oo.ID) AndAlso Me.dictFWInterlockExtededParameterBlockList(Me.oo.ID).Count > 0
                    Else
                        Return Me.FWInterlockBase.HasFWInterlockExtendedParameterBlock
                    End If
                End If
            End Get
        End Property
        ''' <summary>
        ''' Property to add any onject to the firmware object
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FWInterlockExtendedParameterBlockList() As List(Of clsExtendedParameterBlock)
            Get
                ' The base reads its own entry directly and throws KeyNotFoundException if no list
                ' was ever assigned or cleared there.
                If Me.IsFWInterlockBase Then
                    Return Me.dictFWInterlockExtededParameterBlockList(Me.oo.ID)
                Else
                    Return Me.FWInterlockBase.FWInterlockExtendedParameterBlockList
                End If
            End Get
            Set(value As List(Of clsExtendedParameterBlock))
                ' Non-base links forward the assignment, so the list is stored on the base only.
                If Me.IsFWInterlockBase Then
                    If Me.dictFWInterlockExtededParameterBlockList.ContainsKey(Me.oo.ID) Then
                        Me.dictFWInterlockExtededParameterBlockList.Remove(Me.oo.ID)
                    End If
                    Me.dictFWInterlockExtededParameterBlockList.Add(Me.oo.ID, value)
                Else
                    Me.FWInterlockBase.FWInterlockExtendedParameterBlockList = value
                End If
            End Set
        End Property

        Public Sub clearFWInterlockExtendedParameterBlockList()
            If Me.IsFWInterlockBase Then
                ' Assigning through the indexer adds the key when it is missing. Clearing is
                ' therefore also how a base gets its first empty list before
                ' addFWInterlockExtendedParameterBlock can be used.
                Me.dictFWInterlockExtededParameterBlockList(Me.oo.ID) = New List(Of clsExtendedParameterBlock)
            Else
                Me.FWInterlockBase.clearFWInterlockExtendedParameterBlockList()
            End If
        End Sub

        Public Sub addFWInterlockExtendedParameterBlock(ByVal oExtendedParameterBlock As clsExtendedParameterBlock)
            If Me.IsFWInterlockBase Then
                ' Requires a list already stored on the base, made by the setter or by
                ' clearFWInterlockExtendedParameterBlockList; otherwise the indexer throws.
                Me.dictFWInterlockExtededParameterBlockList(Me.oo.ID).Add(oExtendedParameterBlock)
            Else
                Me.FWInterlockBase.addFWInterlockExtendedParameterBlock(oExtendedParameterBlock)
            End If
        End Sub

        Public Sub removeFWInterlockExtendedParameterBlock(ByVal oExtendedParameterBlock As clsExtendedParameterBlock)
            If Me.IsFWInterlockBase Then
                ' List.Remove returns False without raising an error when the block is not in the
                ' list.
                Me.dictFWInterlockExtededParameterBlockList(Me.oo.ID).Remove(oExtendedParameterBlock)
            Else
                Me.FWInterlockBase.removeFWInterlockExtendedParameterBlock(oExtendedParameterBlock)
            End If
        End Sub

        Public Property MetadataSupportedFWInterlock() As Boolean
            Get
                ' Firmware that is not interlock always reports False. On the base the flag
                ' defaults to True the first time it is read, and every other link returns the
                ' base's flag.
                If Me.ParameterStructureTypeEn <> enParameterStructureType.FWInterlock Then
                    Return False
                Else
                    If Me.IsFWInterlockBase Then
                        If Not Me.dictFWInterlockMetadataSupported.ContainsKey(Me.oo.ID) Then
                            Me.dictFWInterlockMetadataSupported.Add(Me.oo.ID, True)
                        End If
                        Return Me.dictFWInterlockMetadataSupported(Me.oo.ID)
                    Else
                        Return Me.FWInterlockBase.MetadataSupportedFWInterlock
                    End If
                End If
            End Get
            Set(value As Boolean)
                If Me.IsFWInterlockBase Then
                    If Me.dictFWInterlockMetadataSupported.ContainsKey(Me.oo.ID) Then
                        Me.dictFWInterlockMetadataSupported.Remove(Me.oo.ID)
                    End If
                    Me.dictFWInterlockMetadataSupported.Add(Me.oo.ID, value)
                Else
                    Me.FWInterlockBase.MetadataSupportedFWInterlock = value
                End If
            End Set
        End Property

        Public Property MetadataFWInterlock() As clsMetadata
            Get
                ' The base creates an empty clsMetadata on first read, so callers always get an
                ' object, and all links of the chain share the base's instance.
                If Me.IsFWInterlockBase Then
                    If Not Me.dictFWInterlockMetadata.ContainsKey(Me.oo.ID) Then
                        Me.dictFWInterlockMetadata.Add(Me.oo.ID, New clsMetadata)
                    End If
                    Return Me.dictFWInterlockMetadata(Me.oo.ID)
                Else
                    Return Me.FWInterlockBase.MetadataFWInterlock
                End If
            End Get
            Set(value As clsMetadata)
                If Me.IsFWInterlockBase Then
                    If Me.dictFWInterlockMetadata.ContainsKey(Me.oo.ID) Then
                        Me.dictFWInterlockMetadata.Remove(Me.oo.ID)
                    End If
                    Me.dictFWInterlockMetadata.Add(Me.oo.ID, value)
                Else
                    Me.FWInterlockBase.MetadataFWInterlock = value
                End If
            End Set
        End Property

        Public ReadOnly Property IsPSCAvailable() As Boolean
            Get
                ' Reading ActiveParameterSetCollection selects the first collection, so this is
                ' True whenever at least one collection exists.
                If Me.ActiveParameterSetCollection Is Nothing Then Return False
                Return True
            End Get
        End Property

        Public ReadOnly Property IsPSAvailable() As Boolean
            Get
                ' True only when the first collection exists and holds at least one parameter set.
                If Me.ActiveParameterSetCollection Is Nothing OrElse Me.ActiveParameterSetCollection.ParameterSetList.Count = 0 Then Return False
                Return True
            End Get
        End Property

        Public ReadOnly Property IsPSCCustomerIDLocked As Boolean
            Get
                ' Treated as locked when there is no collection or when its Branding is 0; any
                ' other Branding value counts as unlocked.
                If Me.ActiveParameterSetCollection Is Nothing Then
                    Return True
                Else
                    Return Me.ActiveParameterSetCollection.Branding = 0
                End If
            End Get
        End Property

        Public ReadOnly Property LastBuildNr() As Integer Implements IBuildNrSubject.LastBuildNr
            Get
                ' The last build number reported through the subject interface is the stored
                ' MaxBuildNr column.
                Return Me.MaxBuildNr
            End Get
        End Property

        Public Property ActualBuildNr() As Integer Implements IBuildNrSubject.ActualBuildNr
            Get
                Return Me.intActualBuildNr
            End Get
            Set(ByVal value As Integer)
                ' Observers are notified only on a real change, so assigning the current value
                ' again sends nothing.
                If Me.intActualBuildNr <> value Then
                    Me.intActualBuildNr = value
                    Me.notifyObserver()
                End If
            End Set
        End Property

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ParameterSetCollectionList() As List(Of clsParameterSetCollection)
            Get
                Return lstParametersetcollection
            End Get
        End Property

        Public Sub setParametersetcollectionList(ByVal lstParametersetcollection As List(Of clsParameterSetCollection))
            ' Clearing first replaces the field with a new list, so passing the firmware's own
            ' current list still works: the loop reads the old list while adding to the new one.
            ' addParameterSetCollection tags each collection with this firmware and its IDs.
            clearParameterSetCollectionList()
            For Each o As clsParameterSetCollection In lstParametersetcollection
                addParameterSetCollection(o)
            Next
        End Sub

        ''' <summary>
        ''' Method to add oParameterSetCollection to lstParametersetcollection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Sub addParameterSetCollection(ByVal oParameterSetCollection As clsParameterSetCollection)
            ' Collections already in the list (by Equals) are skipped. Each added collection
            ' receives its Firmware back reference and foreign keys copied from this firmware's
            ' current ID and FK_ControlboxID, so those should be set before collections are added.
            If Not lstParametersetcollection.Contains(oParameterSetCollection) Then
                oParameterSetCollection.Firmware = Me
                oParameterSetCollection.FK_FirmwareID = Me.ID
                oParameterSetCollection.FK_ControlBoxID = Me.FK_ControlboxID
                lstParametersetcollection.Add(oParameterSetCollection)
            End If
        End Sub

        Public Sub replaceParameterSetcollection(ByVal oParameterSetCollection As clsParameterSetCollection)
            Call clearParameterSetCollectionList()
            Call addParameterSetCollection(oParameterSetCollection)
        End Sub

        ''' <summary>
        ''' Method to clear lstParametersetcollection
        '''    (nur to be called when a FW gets clone to service to loade FW-Parameter from PC)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Sub clearParameterSetCollectionList()
            ' Clearing also drops the active collection. The next read of
            ' ActiveParameterSetCollection reselects the first collection, if any exists.
            Me.lstParametersetcollection = New List(Of clsParameterSetCollection)
            Me.oActiveParameterSetCollection = Nothing
        End Sub

        ''' <summary>
        ''' Method to remove oParameterSetCollection from lstParametersetcollection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Sub removeParameterSetCollection(ByVal oParameterSetCollection As clsParameterSetCollection)
            Me.lstParametersetcollection.Remove(oParameterSetCollection)
            ' Removing the active collection resets the cache. The next read still reselects the
            ' first remaining collection.
            If Me.oActiveParameterSetCollection Is oParameterSetCollection Then Me.oActiveParameterSetCollection = Nothing
        End Sub

        Public Function getParameterSetOfAllPSCList() As List(Of clsParameterSet)
            ' Flattens the parameter sets of every collection, in collection order, into a new
            ' list; the sets themselves are the same objects, not copies.
            Dim oPSList As New List(Of clsParameterSet)
            For Each oPSC As clsParameterSetCollection In Me.ParameterSetCollectionList
                oPSList.AddRange(oPSC.ParameterSetList)
            Next
            Return oPSList
        End Function

        Public Sub setParameterSetCollection(ByVal intParameterSetCollection As Integer)
            ' The argument does not choose the collection. Whenever the list is non-empty, its
            ' first collection becomes active; an empty list leaves the cached value as it is.
            If Me.ParameterSetCollectionList IsNot Nothing AndAlso Me.ParameterSetCollectionList.Count > 0 Then
                Me.oActiveParameterSetCollection = Me.ParameterSetCollectionList(0)
            End If
        End Sub

        Public ReadOnly Property ActiveParameterSetCollection() As clsParameterSetCollection
            Get
                ' Reselects the first collection on every read, so callers see element 0 of
                ' ParameterSetCollectionList, or the cached value when the list is empty.
                Call setParameterSetCollection(0)
                Return Me.oActiveParameterSetCollection
            End Get
        End Property

        Public ReadOnly Property ParameterSetCollectionCount() As Integer
            Get
                If Me.ParameterSetCollectionList Is Nothing Then Return 0
                Return Me.ParameterSetCollectionList.Count
            End Get
        End Property

        Public ReadOnly Property ParameterSetCount() As Integer
            Get
                ' Counts only the sets of the active, that is the first, collection.
                ' getParameterSetOfAllPSCList covers every collection.
                If Me.ActiveParameterSetCollection Is Nothing Then Return 0
                If Me.ActiveParameterSetCollection.ParameterSetList Is Nothing Then Return 0
                Return Me.ActiveParameterSetCollection.ParameterSetList.Count
            End Get
        End Property

        ''' <summary>
        ''' Method to clear Dictionary holding clsPCParameterGeneric objects
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub clearPCParameterGenericHashTable()
            ' Resets all three PC parameter stores together so the ID lookup, the list and the
            ' common ID lookup stay consistent with each other.
            Me.dicPCParameterGeneric = New Dictionary(Of Integer, clsPCParameterGeneric)
            Me.lstPCParameterGeneric = New List(Of clsPCParameterGeneric)
            Me.dicPCParameterGenericToPCCommonIDHT = New Dictionary(Of Integer, clsPCParameterGeneric)
        End Sub

        ''' <summary>
        ''' Method to clear Dictionary holding clsFWParamCommon objects
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub clearFWParameterCommonHashTable()
            Me.dicFWParameterCommon = New Dictionary(Of Integer, clsFWParamCommon)
        End Sub

        ''' <summary>
        ''' Method to add oPCGObj to the Dictionary holding clsPCParameterGeneric objects
        ''' </summary>
        ''' <param name="oPCGObj"></param>
        ''' <remarks></remarks>
        Public Sub addPCParameterGenericHT(ByVal oPCGObj As clsPCParameterGeneric)
            ' Both dictionaries keep the first object per key while the list always appends.
            ' Adding the same object twice therefore leaves it in the list twice but once in each
            ' lookup. PCParamCommon must not be Nothing, since its ID is read without a check.
            If Not Me.dicPCParameterGeneric.ContainsKey(oPCGObj.ID) Then
                Me.dicPCParameterGeneric.Add(oPCGObj.ID, oPCGObj)
            End If
            Me.lstPCParameterGeneric.Add(oPCGObj)
            If Not Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(oPCGObj.PCParamCommon.ID) Then
                Me.dicPCParameterGenericToPCCommonIDHT.Add(oPCGObj.PCParamCommon.ID, oPCGObj)
            End If

        End Sub

        ''' <summary>
        ''' Method to add oFWCObj to the Dictionary holding clsFWParamCommon objects
        ''' </summary>
        ''' <param name="oFWCObj"></param>
        ''' <remarks></remarks>
        Public Sub addFWParameterCommonHT(ByVal oFWCObj As clsFWParamCommon)
            ' The first object per ID keeps its place; later objects with the same ID are ignored.
            If Not Me.dicFWParameterCommon.ContainsKey(oFWCObj.ID) Then
                Me.dicFWParameterCommon.Add(oFWCObj.ID, oFWCObj)
            End If
        End Sub

        ''' <summary>
        ''' Property to define a list of parameter as ArrayList
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PCParameterGenericList() As List(Of clsPCParameterGeneric)
            Get
                Return lstPCParameterGeneric
            End Get
        End Property

        ''' <summary>
        ''' Readonly Property to check if intPCGID is currently known for the given device
        ''' </summary>
        ''' <param name="intPCGID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPCParamGenericInHT(intPCGID As Integer, Optional bLimit2CurrentFWRev As Boolean = True) As Boolean
            Get
                ' For an interlock non-base link called with False, a miss in this firmware's
                ' dictionary is retried on the precursor with False again, so the search runs back
                ' to the base. For chain B, M, E, an ID that only B knows is found from E after
                ' two steps. Every other case checks this firmware alone.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.dicPCParameterGeneric.ContainsKey(intPCGID)
                    Case enParameterStructureType.FWInterlock
                        If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                            Return Me.dicPCParameterGeneric.ContainsKey(intPCGID)
                        Else
                            If Me.dicPCParameterGeneric.ContainsKey(intPCGID) Then
                                Return True
                            ElseIf Not Me.IsFWInterlockBase Then
                                Return Me.FWInterlockPrecursor.IsPCParamGenericInHT(intPCGID, bLimit2CurrentFWRev)
                            Else
                                Return False 'If not found in the predecesssors, well...
                            End If
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.dicPCParameterGeneric.ContainsKey(intPCGID)
                    Case Else
                        Return Me.dicPCParameterGeneric.ContainsKey(intPCGID)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Method to return oPCG_ID clsPCParameterGeneric object
        ''' </summary>
        ''' <param name="intPCGID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getPCParameterGenericHT(intPCGID As Integer, Optional bLimit2CurrentFWRev As Boolean = True, Optional ByRef oFW As clsFirmware = Nothing) As clsPCParameterGeneric
            ' oFW reports the firmware whose dictionary answered. Each level sets it to itself
            ' before returning or recursing, so after a lookup from E that succeeds in B it refers
            ' to B. The membership test inside uses the default True and checks only the current
            ' level. A miss on the final level is logged by getPCParameterGenericHTInternal and
            ' returns Nothing.
            oFW = Me
            Select Case Me.ParameterStructureTypeEn
                Case enParameterStructureType.MultiPS
                    Return Me.getPCParameterGenericHTInternal(intPCGID)
                Case enParameterStructureType.FWInterlock
                    If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                        Return Me.getPCParameterGenericHTInternal(intPCGID)
                    Else
                        If Me.IsPCParamGenericInHT(intPCGID) Then
                            Return Me.getPCParameterGenericHTInternal(intPCGID)
                        ElseIf Me.IsFWInterlockBase Then 'If not found in precursor probably was removed in final FW
                            Return Me.getPCParameterGenericHTInternal(intPCGID)
                        ElseIf Not Me.IsFWInterlockBase Then 'If not found in final and not in base; may be found in the intermediate states
                            Return Me.FWInterlockPrecursor.getPCParameterGenericHT(intPCGID, bLimit2CurrentFWRev, oFW)
                        Else
                            Return Nothing 'If not found in the predecesssors, well...
                        End If
                    End If
                Case enParameterStructureType.Unknown
                    Return Me.getPCParameterGenericHTInternal(intPCGID)
                Case Else
                    Return Me.getPCParameterGenericHTInternal(intPCGID)
            End Select
        End Function

        Private Function getPCParameterGenericHTInternal(intPCGID As Integer) As clsPCParameterGeneric
            If Me.dicPCParameterGeneric.ContainsKey(intPCGID) Then
                Return Me.dicPCParameterGeneric.Item(intPCGID)
            Else
                ' Each miss writes one log entry. Callers that look the same ID up several times,
                ' such as addPCParamFirmwareMappingHT, log once per call.
                Call clsHandledExceptionReport.logLog(Of clsLog)("clsFirmware/getPCParameterGenericHT -> Object not in Dictionary - PCParameterGenericID:" & intPCGID) '#ERROR_LOGGER
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Readonly Property to check if intPCCID (PC Parameter Common ID) is currently in the device
        ''' </summary>
        ''' <param name="intPCParamCommonID">The PC Parameter common ID</param>
        ''' <param name="bLimit2CurrentFWRev">If a new parameter was introduced in a previous working state later on, this is automatically a new Parameter with a new PGID leading to a different/new parameter ID=PCPID. As the first value set maybe not be changed the common ID should not change for such new parameters compared to previous FW revsions that did not contain this parameter. Hence the default for the check function for the Firmware interlock scenario is to limit the parameter to current FW rev.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPCParamGenericInHTFromPCCommonID(intPCParamCommonID As Integer, Optional bLimit2CurrentFWRev As Boolean = True, Optional bLocalParameterFromCurrentFW As Boolean = False) As Boolean
            Get
                ' For interlock firmware, the common parameter is first resolved through
                ' SessionData, and an unknown common ID gives False. Local parameters are answered
                ' from the current local container state on the endpoint, unless
                ' bLocalParameterFromCurrentFW asks for this firmware's own dictionary. Non-local
                ' parameters follow the same back-to-base search as IsPCParamGenericInHT.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCParamCommonID)
                    Case enParameterStructureType.FWInterlock
                        Dim oPCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(intPCParamCommonID)
                        If oPCParamCommon Is Nothing Then
                            Return False
                        Else
                            If oPCParamCommon.IsLocalParameter Then
                                If bLocalParameterFromCurrentFW Then
                                    Return Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCParamCommonID)
                                Else 'look up local parameter from current active state
                                    If Me.HasFWInterlockCurrentLCL Then
                                        If Me.IsFWInterlockEndPoint Then
                                            ' On the endpoint, the check reads the current state's
                                            ' dictionary directly. From any other link the call is
                                            ' redirected to the endpoint without
                                            ' bLocalParameterFromCurrentFW, so it arrives in this
                                            ' same branch.
                                            Return Me.oFWInterlockCurrentLCL.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCParamCommonID)
                                        Else
                                            Return Me.FWInterlockEndpoint.IsPCParamGenericInHTFromPCCommonID(intPCParamCommonID, bLimit2CurrentFWRev)
                                        End If
                                    Else
                                        Return False
                                    End If
                                End If
                            Else
                                If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                                    Return Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCParamCommonID)
                                Else
                                    If Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCParamCommonID) Then
                                        Return True
                                    ElseIf Not Me.IsFWInterlockBase Then
                                        Return Me.FWInterlockPrecursor.IsPCParamGenericInHTFromPCCommonID(intPCParamCommonID, bLimit2CurrentFWRev)
                                    Else
                                        Return False 'If not found in the predecesssors, well...
                                    End If
                                End If
                            End If
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCParamCommonID)
                    Case Else
                        Return Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCParamCommonID)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Method to returns the clsPCParameterGeneric object associated with the clsPCParamCommon object
        ''' </summary>
        ''' <param name="intPCCID">The PC Parameter Common ID of the parameter.</param>
        ''' <param name="bLimit2CurrentFWRev">If a new parameter was introduced in a previous working state later on, this is automatically a new Parameter with a new PGID leading to a different parameter ID=PCPID. As the first value set maybe not be changed the common ID should not change for such new parameters compared to previous FW revsions that did not contain this parameter. Hence the default for the check function for the Firmware interlock scenario is to limit the parameter to current FW rev.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getPCParameterGenericFromPCCommonHT(intPCCID As Integer, Optional bLimit2CurrentFWRev As Boolean = True, Optional bLocalParameterFromCurrentFW As Boolean = False) As clsPCParameterGeneric
            ' Mirrors IsPCParamGenericInHTFromPCCommonID but returns the object. Local parameters
            ' come from the current local state, and non-local ones come from this firmware or,
            ' with bLimit2CurrentFWRev False, from the nearest precursor that has them. Misses
            ' return Nothing without logging.
            Select Case Me.ParameterStructureTypeEn
                Case enParameterStructureType.MultiPS
                    Return Me.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
                Case enParameterStructureType.FWInterlock
                    Dim oPCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(intPCCID)
                    If oPCParamCommon Is Nothing Then
                        Return Nothing
                    Else
                        If oPCParamCommon.IsLocalParameter Then
                            If bLocalParameterFromCurrentFW Then
                                Return Me.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
                            Else 'look up local parameter from current active state
                                If Me.HasFWInterlockCurrentLCL Then
                                    If Me.IsFWInterlockEndPoint Then
                                        Return Me.oFWInterlockCurrentLCL.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
                                    Else
                                        ' The redirect uses default arguments, so on the endpoint
                                        ' the same local parameter reaches the branch above that
                                        ' reads the current state's dictionary.
                                        Return Me.FWInterlockEndpoint.getPCParameterGenericFromPCCommonHT(intPCCID)
                                    End If
                                Else
                                    Return Nothing
                                End If
                            End If
                        Else
                            If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                                Return Me.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
                            Else
                                ' The membership test uses the default limit and so checks only
                                ' this firmware. A miss moves to the precursor, with False passed
                                ' explicitly for the local parameter flag.
                                If Me.IsPCParamGenericInHTFromPCCommonID(intPCCID) Then
                                    Return Me.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
                                ElseIf Me.IsFWInterlockBase Then 'If not found in precursor probably was removed in final FW
                                    Return Me.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
                                ElseIf Not Me.IsFWInterlockBase Then 'If not found in final and not in base; may be found in the intermediate states
                                    Return Me.FWInterlockPrecursor.getPCParameterGenericFromPCCommonHT(intPCCID, bLimit2CurrentFWRev, False)
                                Else
                                    Return Nothing 'If not found in the predecesssors, well...
                                End If
                            End If
                        End If
                    End If
                Case enParameterStructureType.Unknown
                    Return Me.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
                Case Else
                    Return Me.getPCParameterGenericFromPCCommonHTInternal(intPCCID)
            End Select
        End Function

        Private Function getPCParameterGenericFromPCCommonHTInternal(intPCCID As Integer) As clsPCParameterGeneric
            If Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(intPCCID) Then
                Return Me.dicPCParameterGenericToPCCommonIDHT.Item(intPCCID)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Method to return oPCG clsPCParameterGeneric object
        ''' </summary>
        ''' <param name="oPCParameterCommon">The PC Parameter Common of the parameter.</param>
        ''' <param name="bLimit2CurrentFWRev">If a new parameter was introduced in a previous working state later on, this is automatically a new Parameter with a new PGID leading to a different parameter ID=PCPID. As the first value set maybe not be changed the common ID should not change for such new parameters compared to previous FW revsions that did not contain this parameter. Hence the default for the check function for the Firmware interlock scenario is to limit the parameter to current FW rev.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getPCParameterGenericFromPCCommonHT(oPCParameterCommon As clsPCParamCommon, Optional bLimit2CurrentFWRev As Boolean = True, Optional bLocalParameterFromCurrentFW As Boolean = False) As clsPCParameterGeneric
            ' Same resolution as the integer overload, using oPCParameterCommon.ID, so the
            ' argument must not be Nothing. Local status is decided by the copy of the common
            ' parameter fetched again from SessionData by that ID.
            Select Case Me.ParameterStructureTypeEn
                Case enParameterStructureType.MultiPS
                    Return Me.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
                Case enParameterStructureType.FWInterlock
                    Dim oPCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(oPCParameterCommon.ID)
                    If oPCParamCommon Is Nothing Then
                        Return Nothing
                    Else
                        If oPCParamCommon.IsLocalParameter Then
                            If bLocalParameterFromCurrentFW Then
                                Return Me.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
                            Else 'look up local parameter from current active state
                                If Me.HasFWInterlockCurrentLCL Then
                                    If Me.IsFWInterlockEndPoint Then
                                        Return Me.oFWInterlockCurrentLCL.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
                                    Else
                                        Return Me.FWInterlockEndpoint.getPCParameterGenericFromPCCommonHT(oPCParameterCommon)
                                    End If
                                Else
                                    Return Nothing
                                End If
                            End If
                        Else
                            If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                                Return Me.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
                            Else
                                If Me.IsPCParamGenericInHTFromPCCommonID(oPCParameterCommon.ID) Then
                                    Return Me.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
                                ElseIf Me.IsFWInterlockBase Then 'If not found in precursor probably was removed in final FW
                                    Return Me.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
                                ElseIf Not Me.IsFWInterlockBase Then 'If not found in final and not in base; may be found in the intermediate states
                                    Return Me.FWInterlockPrecursor.getPCParameterGenericFromPCCommonHT(oPCParameterCommon, bLimit2CurrentFWRev)
                                Else
                                    Return Nothing 'If not found in the predecesssors, well...
                                End If
                            End If
                        End If
                    End If
                Case enParameterStructureType.Unknown
                    Return Me.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
                Case Else
                    Return Me.getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon)
            End Select
        End Function

        Private Function getPCParameterGenericFromPCCommonHTInternal(oPCParameterCommon As clsPCParamCommon) As clsPCParameterGeneric
            If Me.dicPCParameterGenericToPCCommonIDHT.ContainsKey(oPCParameterCommon.ID) Then
                Return Me.dicPCParameterGenericToPCCommonIDHT.Item(oPCParameterCommon.ID)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Readonly Property to check if intFWCID is currently in the device
        ''' </summary>
        ''' <param name="intFWCID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsFWParamCommonInHT(intFWCID As Integer, Optional bLimit2CurrentFWRev As Boolean = True) As Boolean
            Get
                ' Same pattern as IsPCParamGenericInHT, applied to firmware parameter commons: an
                ' interlock non-base link asked with False searches its precursors back to the
                ' base, and every other case checks only this firmware.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.dicFWParameterCommon.ContainsKey(intFWCID)
                    Case enParameterStructureType.FWInterlock
                        If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                            Return Me.dicFWParameterCommon.ContainsKey(intFWCID)
                        Else
                            If Me.dicFWParameterCommon.ContainsKey(intFWCID) Then
                                Return True
                            ElseIf Not Me.IsFWInterlockBase Then
                                Return Me.FWInterlockPrecursor.IsFWParamCommonInHT(intFWCID, bLimit2CurrentFWRev)
                            Else
                                Return False 'If not found in the predecesssors, well...
                            End If
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.dicFWParameterCommon.ContainsKey(intFWCID)
                    Case Else
                        Return Me.dicFWParameterCommon.ContainsKey(intFWCID)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Method to return oFWC clsFWParamCommon object
        ''' </summary>
        ''' <param name="intFWCID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getFWParameterCommonHT(intFWCID As Integer, Optional bLimit2CurrentFWRev As Boolean = True, Optional ByRef oFW As clsFirmware = Nothing) As clsFWParamCommon
            ' Works like getPCParameterGenericHT: oFW ends as the firmware whose dictionary
            ' answered, the membership test checks only the current level, and a final miss is
            ' logged by getFWParameterCommonHTInternal and returns Nothing.
            oFW = Me
            Select Case Me.ParameterStructureTypeEn
                Case enParameterStructureType.MultiPS
                    Return Me.getFWParameterCommonHTInternal(intFWCID)
                Case enParameterStructureType.FWInterlock
                    If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                        Return Me.getFWParameterCommonHTInternal(intFWCID)
                    Else
                        If Me.IsFWParamCommonInHT(intFWCID) Then
                            Return Me.getFWParameterCommonHTInternal(intFWCID)
                        ElseIf Me.IsFWInterlockBase Then 'If not found in precursor probably was removed in final FW
                            Return Me.getFWParameterCommonHTInternal(intFWCID)
                        ElseIf Not Me.IsFWInterlockBase Then 'If not found in final and not in base; may be found in the intermediate states
                            Return Me.FWInterlockPrecursor.getFWParameterCommonHT(intFWCID, bLimit2CurrentFWRev, oFW)
                        Else
                            Return Nothing 'If not found in the predecesssors, well...
                        End If
                    End If
                Case enParameterStructureType.Unknown
                    Return Me.getFWParameterCommonHTInternal(intFWCID)
                Case Else
                    Return Me.getFWParameterCommonHTInternal(intFWCID)
            End Select
        End Function

        Private Function getFWParameterCommonHTInternal(intFWCID As Integer) As clsFWParamCommon
            If Me.dicFWParameterCommon.ContainsKey(intFWCID) Then
                Return Me.dicFWParameterCommon.Item(intFWCID)
            Else
                Call clsHandledExceptionReport.logLog(Of clsLog)("getFWParameterCommonHT -> Object not in Dictionary - FWParameterCommonID:" & intFWCID) '#ERROR_LOGGER
                Return Nothing
            End If
        End Function

        Public Function getAllFWParameterCommonList() As List(Of clsFWParamCommon)
            Dim o As New List(Of clsFWParamCommon)
            ' Copies the values into a new list, so adding to or removing from the result does not
            ' change the lookup; the order follows the dictionary's enumeration.
            For Each oFWC As clsFWParamCommon In Me.dicFWParameterCommon.Values
                o.Add(oFWC)
            Next
            Return o
        End Function

        Public Property FWStructs() As List(Of clsFWStruct)
            Get
                Return lstFWStructs
            End Get
            Set(ByVal Value As List(Of clsFWStruct))
                ' The lookup is not cleared when a new list is assigned, so IDs from an earlier
                ' list remain reachable through getFWStruct, and for a repeated ID the first
                ' struct indexed keeps its place.
                lstFWStructs = Value
                For Each o As clsFWStruct In lstFWStructs
                    If Not dicFWStructs.ContainsKey(o.ID) Then
                        dicFWStructs.Add(o.ID, o)
                    End If
                Next
            End Set
        End Property

        Public Function getFWStruct(intFWStructID As Integer) As clsFWStruct
            If Me.dicFWStructs.ContainsKey(intFWStructID) Then
                Return Me.dicFWStructs.Item(intFWStructID)
            Else
                ' IDs of 0 or below are treated as having no struct and return Nothing silently.
                ' Only a missing positive ID is logged.
                If intFWStructID > 0 Then
                    Call clsHandledExceptionReport.logLog(Of clsLog)("getFWStruct -> Object not in Dictionary - FWStructID:" & intFWStructID) '#ERROR_LOGGER
                End If
                Return Nothing
            End If
        End Function

        Public Sub setPCFWParameterCalcList(ByVal lstPCFWParameterCalcList As List(Of clsPCFWCalculatorFormulaEngine))
            Me.lstPCFWParameterCalc = lstPCFWParameterCalcList
        End Sub

        Public Function getPCFWParameterCalcList() As List(Of clsPCFWCalculatorFormulaEngine)
            Return Me.lstPCFWParameterCalc
        End Function

        ''' <summary>
        ''' Method to clear Dictionary holding clsPCFWCalculator objects based on fw parameter ID.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub clearFWParamFirmwareMappingHashTable()
            Me.dicFWParamFirmwareMapping = New Dictionary(Of Integer, clsPCFWCalculator)
        End Sub


        ''' <summary>
        ''' Method to clear Dictionary holding clsPCFWCalculator objects based on PCParameterCommonID
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub clearPCParamFirmwareMappingHashTable()
            Me.dicPCParamFirmwareMapping = New Dictionary(Of Integer, clsPCFWCalculator)
        End Sub
        ''' <summary>
        ''' Method to add oCalcObj_FWC to Dictionary holding clsPCFWCalculator objects
        ''' </summary>
        ''' <param name="oCalcObj_FWC"></param>
        ''' <remarks></remarks>
        Public Sub addFWParamFirmwareMappingHT(ByVal oCalcObj_FWC As clsPCFWCalculator)
            ' The first calculator per FK_FWParameterID keeps the entry; later ones with the same
            ' ID are ignored.
            If Not Me.dicFWParamFirmwareMapping.ContainsKey(oCalcObj_FWC.FK_FWParameterID) Then
                Me.dicFWParamFirmwareMapping.Add(oCalcObj_FWC.FK_FWParameterID, oCalcObj_FWC)
            End If
        End Sub

        ''' <summary>
        ''' Method to add oCalcObj_PCG to Dictionary holding clsPCFWCalculator objects
        ''' </summary>
        ''' <param name="oCalcObj_PCC"></param>
        ''' <remarks></remarks>
        Public Sub addPCParamFirmwareMappingHT(ByVal oCalcObj_PCC As clsPCFWCalculator)
            Dim intPCParameterCommonID As Integer = -1
            ' The calculator is keyed by the PC common ID of its external PC parameter, resolved
            ' through getPCParameterGenericHT with the default current-revision limit. When the
            ' parameter or its common entry is not found, the miss is logged and the calculator is
            ' stored under -1, where only the first such calculator is kept. PC parameters must
            ' therefore be added before calculators for the keys to come out right.
            If Me.getPCParameterGenericHT(oCalcObj_PCC.FK_PCParameter_extID) IsNot Nothing Then
                If Me.getPCParameterGenericHT(oCalcObj_PCC.FK_PCParameter_extID).PCParamCommon IsNot Nothing Then
                    intPCParameterCommonID = Me.getPCParameterGenericHT(oCalcObj_PCC.FK_PCParameter_extID).PCParamCommon.ID
                Else
                    Call clsHandledExceptionReport.logLog(Of clsLog)("addPCParamFirmwareMappingHT -> PCParamCommon of oCalcObj_PCC not in PCFWMappingHT - PCParamGenID:" & oCalcObj_PCC.FK_PCParameter_extID)
                End If
            Else
                Call clsHandledExceptionReport.logLog(Of clsLog)("addPCParamFirmwareMappingHT -> PCFWCalculator not in PCFWMappingHT - PCParamGenID:" & oCalcObj_PCC.FK_PCParameter_extID)
            End If
            If Not Me.dicPCParamFirmwareMapping.ContainsKey(intPCParameterCommonID) Then
                Me.dicPCParamFirmwareMapping.Add(intPCParameterCommonID, oCalcObj_PCC)
            End If
        End Sub

        ''' <summary>
        ''' Getter method to fetch the PCFWCalculator object from the Dictionary based on FWParamFirmware mapping table.
        ''' </summary>
        ''' <param name="intFWCID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getFWParamFirmwareMappingHT(intFWCID As Integer) As clsPCFWCalculator
            If Me.dicFWParamFirmwareMapping.ContainsKey(intFWCID) Then
                Return Me.dicFWParamFirmwareMapping.Item(intFWCID)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Getter method to fetch the PCFWCalculator object from the Dictionary based on PCParamFirmware mapping table.
        ''' </summary>
        ''' <param name="intPCCID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getPCParamFirmwareMappingHT(intPCCID As Integer) As clsPCFWCalculator
            If Me.dicPCParamFirmwareMapping.ContainsKey(intPCCID) Then
                Return Me.dicPCParamFirmwareMapping.Item(intPCCID)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Method to vreate a list of Rules used by DP
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DependencyRulesList() As List(Of clsRulesResolverFormulaEngine) = New List(Of clsRulesResolverFormulaEngine)

        Public Property VisibilityRulesList() As List(Of clsRulesResolverFormulaEngine)
            Get
                Return Me.lstVisibilityRules
            End Get
            Set(ByVal Value As List(Of clsRulesResolverFormulaEngine))
                ' Each rule goes through addRuleHT, which routes by the rule's own RulesTypeEnum.
                ' The rule's dictionary entry therefore depends on its type, not on which list it
                ' arrived in, and the first rule per type and ID wins.
                Me.lstVisibilityRules = Value
                For Each o As clsRulesResolverFormulaEngine In lstVisibilityRules
                    addRuleHT(o)
                Next
            End Set
        End Property

        ''' <summary>
        ''' Value rules are not indexed. getValueRule finds them by scanning this list.
        ''' </summary>
        Public Property ValueRuleList() As List(Of clsRulesResolverFormulaEngine) = New List(Of clsRulesResolverFormulaEngine)

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="intValueRuleID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getValueRule(intValueRuleID As Integer) As clsRulesResolver
            ' Linear scan that returns the first rule with the ID, or Nothing when none matches or
            ' the list is Nothing.
            Dim oVR As clsRulesResolverFormulaEngine = Nothing
            If ValueRuleList IsNot Nothing Then
                For Each o As clsRulesResolverFormulaEngine In ValueRuleList
                    If o.ID = intValueRuleID Then
                        oVR = o
                        Exit For
                    End If
                Next
            End If
            Return oVR
        End Function

        Public Property UpdateRulesList() As List(Of clsRulesResolverFormulaEngine)
            Get
                Return Me.lstUpdateRules
            End Get
            Set(ByVal Value As List(Of clsRulesResolverFormulaEngine))
                ' Update rules go straight into the level-ordered dictionary and are not added to
                ' dicRulesCommon, so getRulesHT finds them only if they also pass through
                ' addRuleHT. Assigning the list again appends every rule a second time unless
                ' clearRulesHashTable(UPDATE) runs first.
                Me.lstUpdateRules = Value
                For Each o As clsRulesResolverFormulaEngine In lstUpdateRules
                    addUpdateRulesHT(o)
                Next
            End Set
        End Property

        Public Property TransmutationRulesList() As List(Of clsRulesResolverFormulaEngine)
            Get
                Return Me.lstTransmutationRules
            End Get
            Set(value As List(Of clsRulesResolverFormulaEngine))
                ' Routed through addRuleHT like visibility rules, so each rule lands in
                ' dicRulesCommon under its own type and ID.
                Me.lstTransmutationRules = value
                For Each o As clsRulesResolverFormulaEngine In Me.lstTransmutationRules
                    Call addRuleHT(o)
                Next
            End Set
        End Property

        Public Sub clearRulesHashTable(ByVal oRuleType As enRulesDependency)
            ' UPDATE clears the whole level-ordered dictionary; every other type drops its own
            ' entry in dicRulesCommon. The rule lists and DependencyRulesList keep their contents,
            ' and clearing UPDATE leaves any UPDATE entry in dicRulesCommon in place.
            Select Case oRuleType
                Case enRulesDependency.UPDATE
                    Call clearUpdateRulesHashTable()
                Case Else
                    If dicRulesCommon.ContainsKey(oRuleType) Then
                        dicRulesCommon.Remove(oRuleType)
                    End If
            End Select
        End Sub

        Private Sub clearUpdateRulesHashTable()
            dicUpdateRules = New SortedDictionary(Of Integer, Dictionary(Of Integer, List(Of clsRulesResolver)))
        End Sub

        Public Sub addRuleHT(ByVal oRulesObj As clsRulesResolverFormulaEngine)
            ' Every rule lands in dicRulesCommon under its type and ID. Dependency rules are also
            ' collected once each in DependencyRulesList, and update rules go into the
            ' level-ordered dictionary, which does not check for duplicates, so an update rule
            ' added twice appears there twice.
            Select Case oRulesObj.RulesTypeEnum
                Case enRulesDependency.DEPENDENCY
                    If Not Me.DependencyRulesList.Contains(oRulesObj) Then
                        Me.DependencyRulesList.Add(oRulesObj)
                    End If
                Case enRulesDependency.UPDATE
                    addUpdateRulesHT(oRulesObj)
            End Select
            If Not Me.dicRulesCommon.ContainsKey(oRulesObj.RulesTypeEnum) Then
                Me.dicRulesCommon.Add(oRulesObj.RulesTypeEnum, New Dictionary(Of Integer, clsRulesResolver))
            End If
            If Not dicRulesCommon(oRulesObj.RulesTypeEnum).ContainsKey(oRulesObj.ID) Then
                dicRulesCommon(oRulesObj.RulesTypeEnum).Add(oRulesObj.ID, oRulesObj)
            End If
        End Sub

        Private Sub addUpdateRulesHT(ByVal oRulesObj As clsRulesResolver)
            Dim lstRR As List(Of clsRulesResolver)

            ' Rules are grouped first by ExecutionLevel and then by the ID of the parameter they
            ' update, and rules for the same parameter on the same level share one list. Example:
            ' two rules at level 1 for parameter 40 and one at level 2 for parameter 40 give level
            ' 1 mapping 40 to both rules, and level 2 mapping 40 to the third.
            If Me.dicUpdateRules.ContainsKey(oRulesObj.ExecutionLevel) Then
                If Not Me.dicUpdateRules(oRulesObj.ExecutionLevel).ContainsKey(oRulesObj.FK_UpdateParameter_extID) Then
                    lstRR = New List(Of clsRulesResolver)
                    lstRR.Add(oRulesObj)
                    dicUpdateRules(oRulesObj.ExecutionLevel).Add(oRulesObj.FK_UpdateParameter_extID, lstRR)
                Else
                    dicUpdateRules(oRulesObj.ExecutionLevel)(oRulesObj.FK_UpdateParameter_extID).Add(oRulesObj)
                End If
            Else
                Dim dict As New Dictionary(Of Integer, List(Of clsRulesResolver))
                lstRR = New List(Of clsRulesResolver)
                lstRR.Add(oRulesObj)
                dict.Add(oRulesObj.FK_UpdateParameter_extID, lstRR)
                Me.dicUpdateRules.Add(oRulesObj.ExecutionLevel, dict)
            End If
        End Sub

        Public Function getUpdateRulesHT() As SortedDictionary(Of Integer, Dictionary(Of Integer, List(Of clsRulesResolver)))
            ' Returns the live dictionary, not a copy, so changes made by callers affect this
            ' firmware.
            Return Me.dicUpdateRules
        End Function

        Public Function getRulesHT(oRulesType As enRulesDependency, intRulesID As Integer) As clsRulesResolver
            ' Returns Nothing for an unknown type or ID. Update rules are present here only if
            ' they were added through addRuleHT.
            If Me.dicRulesCommon.ContainsKey(oRulesType) AndAlso dicRulesCommon(oRulesType).ContainsKey(intRulesID) Then
                Return dicRulesCommon(oRulesType)(intRulesID)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Maps a PC parameter ID to the IDs of the transmutation rules in which that parameter
        ''' takes part as an element. The dictionary is created on first add.
        ''' </summary>
        Private dicTransmutationRuleElementPCGenericToRuleIDs As Dictionary(Of Integer, List(Of Integer))
        Public Sub addTransmutationRuleRuleToElementPCGenericsHelperHT(intRuleID As Integer, oPCG As clsPCParameterGeneric)
            If Me.dicTransmutationRuleElementPCGenericToRuleIDs Is Nothing Then
                Me.dicTransmutationRuleElementPCGenericToRuleIDs = New Dictionary(Of Integer, List(Of Integer))
            End If
            ' Each call appends the rule ID, so adding the same pairing twice leaves a duplicate
            ' ID in the list.
            If Not Me.dicTransmutationRuleElementPCGenericToRuleIDs.ContainsKey(oPCG.ID) Then
                Dim l As New List(Of Integer)
                l.Add(intRuleID)
                Me.dicTransmutationRuleElementPCGenericToRuleIDs.Add(oPCG.ID, l)
            Else
                Me.dicTransmutationRuleElementPCGenericToRuleIDs(oPCG.ID).Add(intRuleID)
            End If
        End Sub

        Public Function getTransmutationRuleRuleIDsFromElementPCGenericHelperHT(oPCG As clsPCParameterGeneric) As List(Of Integer)
            ' A missing map or key gives a fresh empty list. A found entry is the stored list
            ' itself, so changing it changes the map.
            If Me.dicTransmutationRuleElementPCGenericToRuleIDs IsNot Nothing Then
                If Me.dicTransmutationRuleElementPCGenericToRuleIDs.ContainsKey(oPCG.ID) Then
                    Return Me.dicTransmutationRuleElementPCGenericToRuleIDs(oPCG.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        ''' <summary>
        ''' Maps a base PC parameter ID to the rule IDs listed in its TransmutationRuleIDArray.
        ''' Created on first add.
        ''' </summary>
        Private dicTransmutationRuleBasePCGenericsToRuleIDs As Dictionary(Of Integer, List(Of Integer))
        Public Sub addTransmutationRuleRuleToBasePCGenericsHelperHT(oPCG As clsPCParameterGeneric)
            If Me.dicTransmutationRuleBasePCGenericsToRuleIDs Is Nothing Then
                Me.dicTransmutationRuleBasePCGenericsToRuleIDs = New Dictionary(Of Integer, List(Of Integer))
            End If
            ' A second call for the same parameter appends its array again, so IDs repeat. For
            ' example, an array of 3 and 5 added twice gives 3, 5, 3, 5.
            If Not Me.dicTransmutationRuleBasePCGenericsToRuleIDs.ContainsKey(oPCG.ID) Then
                Dim l As New List(Of Integer)
                For Each i As Integer In oPCG.TransmutationRuleIDArray
                    l.Add(i)
                Next
                Me.dicTransmutationRuleBasePCGenericsToRuleIDs.Add(oPCG.ID, l)
            Else
                For Each i As Integer In oPCG.TransmutationRuleIDArray
                    Me.dicTransmutationRuleBasePCGenericsToRuleIDs(oPCG.ID).Add(i)
                Next
            End If
        End Sub

        Public Function getTransmutationRuleRuleIDsFromBasePCGenericsHelperHT(oPCG As clsPCParameterGeneric) As List(Of Integer)
            If Me.dicTransmutationRuleBasePCGenericsToRuleIDs IsNot Nothing Then
                If Me.dicTransmutationRuleBasePCGenericsToRuleIDs.ContainsKey(oPCG.ID) Then
                    Return Me.dicTransmutationRuleBasePCGenericsToRuleIDs(oPCG.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        ''' <summary>
        ''' Reverse index from a transmutation rule ID to the IDs of the base parameters whose
        ''' TransmutationRuleIDArray lists that rule.
        ''' </summary>
        Private dicTransmutationRuleRuleIDToBasePCGenerics As Dictionary(Of Integer, List(Of Integer))
        Public Sub addTransmutationRuleBasePCGenericsToRuleHelperHT(oPCG As clsPCParameterGeneric)
            If Me.dicTransmutationRuleRuleIDToBasePCGenerics Is Nothing Then
                Me.dicTransmutationRuleRuleIDToBasePCGenerics = New Dictionary(Of Integer, List(Of Integer))
            End If
            ' Adds one entry per rule in the array. For example, parameter 12 with rules 3 and 5
            ' is added under both rule 3 and rule 5.
            For Each intRuleID As Integer In oPCG.TransmutationRuleIDArray
                If Not Me.dicTransmutationRuleRuleIDToBasePCGenerics.ContainsKey(intRuleID) Then
                    Dim l As New List(Of Integer)
                    l.Add(oPCG.ID)
                    Me.dicTransmutationRuleRuleIDToBasePCGenerics.Add(intRuleID, l)
                Else
                    Me.dicTransmutationRuleRuleIDToBasePCGenerics(intRuleID).Add(oPCG.ID)
                End If
            Next
        End Sub

        Public Function getTransmutationRuleBasePCGenericIDsFromRuleHelperHT(oRR As clsRulesResolver) As List(Of Integer)
            ' An unknown rule or an uncreated map yields a new empty list; a known rule yields the
            ' stored list itself.
            If Me.dicTransmutationRuleRuleIDToBasePCGenerics IsNot Nothing Then
                If Me.dicTransmutationRuleRuleIDToBasePCGenerics.ContainsKey(oRR.ID) Then
                    Return Me.dicTransmutationRuleRuleIDToBasePCGenerics(oRR.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        ''' <summary>
        ''' Maps a PC parameter ID to the IDs of the value rules in which that parameter takes part
        ''' as an element. Each call appends, and the dictionary is created on first add.
        ''' </summary>
        Private dicValueRuleElementPCGenericToRuleIDs As Dictionary(Of Integer, List(Of Integer))
        Public Sub addValueRuleRuleToElementPCGenericsHelperHT(intRuleID As Integer, oPCG As clsPCParameterGeneric)
            If Me.dicValueRuleElementPCGenericToRuleIDs Is Nothing Then
                Me.dicValueRuleElementPCGenericToRuleIDs = New Dictionary(Of Integer, List(Of Integer))
            End If
            If Not Me.dicValueRuleElementPCGenericToRuleIDs.ContainsKey(oPCG.ID) Then
                Dim l As New List(Of Integer)
                l.Add(intRuleID)
                Me.dicValueRuleElementPCGenericToRuleIDs.Add(oPCG.ID, l)
            Else
                Me.dicValueRuleElementPCGenericToRuleIDs(oPCG.ID).Add(intRuleID)
            End If
        End Sub

        Public Function getValueRuleRuleIDsFromElementPCGenericHelperHT(oPCG As clsPCParameterGeneric) As List(Of Integer)
            ' A missing map or key gives a fresh empty list; otherwise the stored list itself is
            ' returned.
            If Me.dicValueRuleElementPCGenericToRuleIDs IsNot Nothing Then
                If Me.dicValueRuleElementPCGenericToRuleIDs.ContainsKey(oPCG.ID) Then
                    Return Me.dicValueRuleElementPCGenericToRuleIDs(oPCG.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        ''' <summary>
        ''' Maps a base PC parameter ID to the rule IDs from its ValueRuleIDArray, following the
        ''' same layout as the transmutation base map.
        ''' </summary>
        Private dicValueRuleBasePCGenericsToRuleIDs As Dictionary(Of Integer, List(Of Integer))
        Public Sub addValueRuleRuleToBasePCGenericsHelperHT(oPCG As clsPCParameterGeneric)
            If Me.dicValueRuleBasePCGenericsToRuleIDs Is Nothing Then
                Me.dicValueRuleBasePCGenericsToRuleIDs = New Dictionary(Of Integer, List(Of Integer))
            End If
            ' A repeated call for the same parameter appends its whole array again, so the IDs
            ' appear twice.
            If Not Me.dicValueRuleBasePCGenericsToRuleIDs.ContainsKey(oPCG.ID) Then
                Dim l As New List(Of Integer)
                For Each i As Integer In oPCG.ValueRuleIDArray
                    l.Add(i)
                Next
                Me.dicValueRuleBasePCGenericsToRuleIDs.Add(oPCG.ID, l)
            Else
                For Each i As Integer In oPCG.ValueRuleIDArray
                    Me.dicValueRuleBasePCGenericsToRuleIDs(oPCG.ID).Add(i)
                Next
            End If
        End Sub

        Public Function getValueRuleRuleIDsFromBasePCGenericsHelperHT(oPCG As clsPCParameterGeneric) As List(Of Integer)
            If Me.dicValueRuleBasePCGenericsToRuleIDs IsNot Nothing Then
                If Me.dicValueRuleBasePCGenericsToRuleIDs.ContainsKey(oPCG.ID) Then
                    Return Me.dicValueRuleBasePCGenericsToRuleIDs(oPCG.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        ''' <summary>
        ''' Reverse index from a value rule ID to the IDs of the base parameters whose
        ''' ValueRuleIDArray lists that rule.
        ''' </summary>
        Private dicValueRuleRuleIDToBasePCGenerics As Dictionary(Of Integer, List(Of Integer))
        Public Sub addValueRuleBasePCGenericsToRuleHelperHT(oPCG As clsPCParameterGeneric)
            If Me.dicValueRuleRuleIDToBasePCGenerics Is Nothing Then
                Me.dicValueRuleRuleIDToBasePCGenerics = New Dictionary(Of Integer, List(Of Integer))
            End If
            ' Adds one entry per listed rule. For example, parameter 12 with value rules 7 and 9
            ' is added under both 7 and 9.
            For Each intRuleID As Integer In oPCG.ValueRuleIDArray
                If Not Me.dicValueRuleRuleIDToBasePCGenerics.ContainsKey(intRuleID) Then
                    Dim l As New List(Of Integer)
                    l.Add(oPCG.ID)
                    Me.dicValueRuleRuleIDToBasePCGenerics.Add(intRuleID, l)
                Else
                    Me.dicValueRuleRuleIDToBasePCGenerics(intRuleID).Add(oPCG.ID)
                End If
            Next
        End Sub

        Public Function getValueRuleBasePCGenericIDsFromRuleHelperHT(oRR As clsRulesResolver) As List(Of Integer)
            ' Returns the stored list for a known rule, or a new empty list otherwise.
            If Me.dicValueRuleRuleIDToBasePCGenerics IsNot Nothing Then
                If Me.dicValueRuleRuleIDToBasePCGenerics.ContainsKey(oRR.ID) Then
                    Return Me.dicValueRuleRuleIDToBasePCGenerics(oRR.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        ''' <summary>
        ''' Keyed by visualization rule ID; each entry holds the IDs of the PC parameters whose
        ''' VisualizationRuleIDArray lists that rule.
        ''' </summary>
        Private dicVisibilityRulesPCGenericsToRule As Dictionary(Of Integer, List(Of Integer))
        ''' <summary>
        ''' Keyed by PC parameter ID; each entry holds that parameter's visualization rule IDs,
        ''' recorded only for parameters flagged IsVisibilityRulesBase.
        ''' </summary>
        Private dicVisibilityRulesRuleToPCGenerics As Dictionary(Of Integer, List(Of Integer))

        Public Sub addVisibilityRuleRuleToPCGenericsHelperHT(oPCG As clsPCParameterGeneric)
            If Me.dicVisibilityRulesRuleToPCGenerics Is Nothing Then
                Me.dicVisibilityRulesRuleToPCGenerics = New Dictionary(Of Integer, List(Of Integer))
            End If
            ' Parameters that are not flagged IsVisibilityRulesBase are skipped. A repeated call
            ' for the same parameter appends its array again.
            If oPCG.IsVisibilityRulesBase Then
                If Not Me.dicVisibilityRulesRuleToPCGenerics.ContainsKey(oPCG.ID) Then
                    Dim myList As New List(Of Integer)
                    myList.AddRange(oPCG.VisualizationRuleIDArray)
                    Me.dicVisibilityRulesRuleToPCGenerics.Add(oPCG.ID, myList)
                Else
                    Me.dicVisibilityRulesRuleToPCGenerics(oPCG.ID).AddRange(oPCG.VisualizationRuleIDArray)
                End If
            End If
        End Sub

        Public Function getVisibilityRuleRuleIDsFromPCGenericsHelperHT(oPCG As clsPCParameterGeneric) As List(Of Integer)
            ' Returns the stored rule ID list for the parameter, or a new empty list when the map
            ' or the key is missing.
            If Me.dicVisibilityRulesRuleToPCGenerics IsNot Nothing Then
                If Me.dicVisibilityRulesRuleToPCGenerics.ContainsKey(oPCG.ID) Then
                    Return Me.dicVisibilityRulesRuleToPCGenerics(oPCG.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        Public Sub addVisibilityRulesPCGenericsToRuleHelperHT(oPCG As clsPCParameterGeneric)
            If Me.dicVisibilityRulesPCGenericsToRule Is Nothing Then
                Me.dicVisibilityRulesPCGenericsToRule = New Dictionary(Of Integer, List(Of Integer))
            End If
            ' Adds one entry per visualization rule in the array. For example, parameter 12 with
            ' rules 3 and 5 is added under both 3 and 5.
            For Each intRuleID As Integer In oPCG.VisualizationRuleIDArray
                If Not Me.dicVisibilityRulesPCGenericsToRule.ContainsKey(intRuleID) Then
                    Dim l As New List(Of Integer)
                    l.Add(oPCG.ID)
                    Me.dicVisibilityRulesPCGenericsToRule.Add(intRuleID, l)
                Else
                    Me.dicVisibilityRulesPCGenericsToRule(intRuleID).Add(oPCG.ID)
                End If
            Next
        End Sub

        Public Function getVisibilityRulePCGenericIDsFromRuleHelperHT(oRR As clsRulesResolver) As List(Of Integer)
            ' Returns the stored parameter ID list for the rule, or a new empty list when the map
            ' or the key is missing.
            If Me.dicVisibilityRulesPCGenericsToRule IsNot Nothing Then
                If Me.dicVisibilityRulesPCGenericsToRule.ContainsKey(oRR.ID) Then
                    Return Me.dicVisibilityRulesPCGenericsToRule(oRR.ID)
                Else
                    Return New List(Of Integer)
                End If
            Else
                Return New List(Of Integer)
            End If
        End Function

        Public Sub clearDynamicLimitsDictionary()
            ' Resets the per-source lookup and the list of all targets together so they stay
            ' consistent.
            Me.dicDynamicLimits = New Dictionary(Of Integer, List(Of clsPCParameterGeneric))
            Me.lstAllDynamicLimits = New List(Of clsPCParameterGeneric)
        End Sub

        Public Sub addDynamicLimitsElement(ByVal oTargetPCParamGen As clsPCParameterGeneric)
            ' A target with both a min and a max source is registered under each source ID, but
            ' only once under any single ID, even when min and max share a source. For example,
            ' min and max both taken from parameter 17 list the target once under 17. The target
            ' also joins lstAllDynamicLimits once.
            If (oTargetPCParamGen.IsDynamicLimitMinIDDefined()) Then
                Call addDynamicLimitsElement(oTargetPCParamGen.DynamicLimitMin_ParamExtID, oTargetPCParamGen)
            End If
            If (oTargetPCParamGen.IsDynamicLimitMaxIDDefined()) Then
                Call addDynamicLimitsElement(oTargetPCParamGen.DynamicLimitMax_ParamExtID, oTargetPCParamGen)
            End If
            If Not Me.lstAllDynamicLimits.Contains(oTargetPCParamGen) Then
                Me.lstAllDynamicLimits.Add(oTargetPCParamGen)
            End If
        End Sub

        Private Sub addDynamicLimitsElement(ByVal intMinOrMaxLimitID As Integer, ByVal oTargetPCParamGen As clsPCParameterGeneric)
            ' Creates the list for a new source ID and appends the target only when it is not
            ' already present.
            If Me.dicDynamicLimits.ContainsKey(intMinOrMaxLimitID) Then
                Dim oL As List(Of clsPCParameterGeneric) = Me.dicDynamicLimits.Item(intMinOrMaxLimitID)
                If Not oL.Contains(oTargetPCParamGen) Then
                    oL.Add(oTargetPCParamGen)
                End If
            Else
                Dim oL As New List(Of clsPCParameterGeneric)
                oL.Add(oTargetPCParamGen)
                Me.dicDynamicLimits.Add(intMinOrMaxLimitID, oL)
            End If
        End Sub

        Public Function getDynamicLimitsList(ByVal intMinOrMaxLimitID As Integer) As List(Of clsPCParameterGeneric)
            ' Returns the stored list itself when present, or a new empty list otherwise, so a
            ' missing source never gives Nothing.
            Dim lst As New List(Of clsPCParameterGeneric)
            If Me.dicDynamicLimits.ContainsKey(intMinOrMaxLimitID) Then
                lst = Me.dicDynamicLimits.Item(intMinOrMaxLimitID)
            End If
            Return lst
        End Function

        Public Function getAllDynamicLimitsList(Optional bLimit2CurrentFWRev As Boolean = True) As List(Of clsPCParameterGeneric)
            Dim myList As New List(Of clsPCParameterGeneric)
            ' An interlock non-base link asked with False returns a new list of its own targets
            ' followed by its precursors' targets down to the base. Every other case returns this
            ' firmware's live list. The same target object can appear more than once if several
            ' revisions list it.
            Select Case Me.ParameterStructureTypeEn
                Case enParameterStructureType.MultiPS
                    Return Me.getAllDynamicLimitsListInternal()
                Case enParameterStructureType.FWInterlock
                    If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                        Return Me.getAllDynamicLimitsListInternal()
                    ElseIf Me.IsFWInterlockBase Then 'If not found in precursor probably was removed in final FW
                        Return Me.getAllDynamicLimitsListInternal()
                    ElseIf Not Me.IsFWInterlockBase Then 'If not found in final and not in base; may be found in the intermediate states
                        myList.AddRange(Me.getAllDynamicLimitsListInternal())
                        myList.AddRange(Me.FWInterlockPrecursor.getAllDynamicLimitsList(bLimit2CurrentFWRev))
                        Return myList
                    Else
                        Return Nothing 'If not found in the predecesssors, well...
                    End If
                Case enParameterStructureType.Unknown
                    Return Me.getAllDynamicLimitsListInternal()
                Case Else
                    Return Me.getAllDynamicLimitsListInternal()
            End Select
        End Function

        Private Function getAllDynamicLimitsListInternal() As List(Of clsPCParameterGeneric)
            Return Me.lstAllDynamicLimits
        End Function

        Public ReadOnly Property ParameterFirmwareMappingList(Optional bLimit2CurrentFWRev As Boolean = True) As List(Of clsParameterFirmwareMapping)
            'Changed von ParameterFirmwareMapping to List(Of clsParameterFirmwareMapping) in PG2.0
            'DO NOT USE READWRITE any Reports should clone before writing to avoid accidently doing changes here fpr export
            Get
                ' In the combined case the precursors' mappings come first, starting from the
                ' base, and this firmware's own come last, the reverse of the group lists. For B,
                ' M, E, E gives B's, M's, then E's mappings. Every other case returns the live
                ' list, which the remark above asks callers not to write through.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.lstParamFirmwareMapping
                    Case enParameterStructureType.FWInterlock
                        If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                            Return Me.lstParamFirmwareMapping
                        Else
                            Dim oPFM As New List(Of clsParameterFirmwareMapping)
                            oPFM.AddRange(Me.FWInterlockPrecursor.ParameterFirmwareMappingList(False))
                            oPFM.AddRange(Me.lstParamFirmwareMapping)
                            Return oPFM
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.lstParamFirmwareMapping
                    Case Else
                        Return Me.lstParamFirmwareMapping
                End Select
            End Get
        End Property

        Public Sub setParameterFirmwareMappingList(lstParameterFirmwareMapping As List(Of clsParameterFirmwareMapping))
            ' The given list becomes the stored list without copying, and the lookup is rebuilt
            ' from it. When two mappings share an FK_Parameter_defID, the first in the list is the
            ' one the lookups find.
            Me.lstParamFirmwareMapping = lstParameterFirmwareMapping
            Me.dicParameterFirmwareMappingHashtable = New Dictionary(Of Integer, clsParameterFirmwareMapping)
            For Each oPFM As clsParameterFirmwareMapping In lstParameterFirmwareMapping
                If Not Me.dicParameterFirmwareMappingHashtable.ContainsKey(oPFM.FK_Parameter_defID) Then
                    Me.dicParameterFirmwareMappingHashtable.Add(oPFM.FK_Parameter_defID, oPFM)
                End If
            Next
        End Sub

        Public Sub addParameterFirmwareMapping(oParamFirmwareMapping As clsParameterFirmwareMapping)
            ' Always appends to the list, but the lookup keeps an earlier mapping with the same
            ' key.
            Me.lstParamFirmwareMapping.Add(oParamFirmwareMapping)
            If Not Me.dicParameterFirmwareMappingHashtable.ContainsKey(oParamFirmwareMapping.FK_Parameter_defID) Then
                Me.dicParameterFirmwareMappingHashtable.Add(oParamFirmwareMapping.FK_Parameter_defID, oParamFirmwareMapping)
            End If
        End Sub

        Public Sub removeParameterFirmwareMapping(oParamFirmwareMapping As clsParameterFirmwareMapping)
            'If deleting none the oPCGeneric.ParameterFirmwareMappingFK Should set to Nothing 
            Me.lstParamFirmwareMapping.Remove(oParamFirmwareMapping)
            ' The lookup entry is removed by key, even when it held a different mapping with the
            ' same FK_Parameter_defID.
            If Me.dicParameterFirmwareMappingHashtable.ContainsKey(oParamFirmwareMapping.FK_Parameter_defID) Then
                Me.dicParameterFirmwareMappingHashtable.Remove(oParamFirmwareMapping.FK_Parameter_defID)
            End If
        End Sub

        ''' <summary>
        ''' Readonly Property to check if intPCParamCommonID is currently is in the ParameterFirmwareMapping List of the FW
        ''' </summary>
        ''' <param name="intPCParamCommonID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(ByVal intPCParamCommonID As Integer, Optional bLimit2CurrentFWRev As Boolean = True, Optional bLocalParameterFromCurrentFW As Boolean = False) As Boolean
            Get
                ' Same decision tree as the PC parameter checks: interlock local parameters read
                ' the current local state on the endpoint, non-local ones search back to the base
                ' when bLimit2CurrentFWRev is False, and the other structure types check only this
                ' firmware.
                Select Case Me.ParameterStructureTypeEn
                    Case enParameterStructureType.MultiPS
                        Return Me.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID)
                    Case enParameterStructureType.FWInterlock
                        Dim oPCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(intPCParamCommonID)
                        If oPCParamCommon Is Nothing Then
                            Return False
                        Else
                            If oPCParamCommon.IsLocalParameter Then
                                If bLocalParameterFromCurrentFW Then
                                    Return Me.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID)
                                Else 'look up local parameter from current active state
                                    If Me.HasFWInterlockCurrentLCL Then
                                        If Me.IsFWInterlockEndPoint Then
                                            Return Me.oFWInterlockCurrentLCL.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID)
                                        Else
                                            Return Me.FWInterlockEndpoint.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(intPCParamCommonID, bLimit2CurrentFWRev, False)
                                        End If
                                    Else
                                        Return False
                                    End If
                                End If
                            Else
                                If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                                    Return Me.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID)
                                Else
                                    If Me.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID) Then
                                        Return True
                                    ElseIf Not Me.IsFWInterlockBase Then
                                        Return Me.FWInterlockPrecursor.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(intPCParamCommonID, bLimit2CurrentFWRev, False)
                                    Else
                                        Return False 'If not found in the predecesssors, well...
                                    End If
                                End If
                            End If
                        End If
                    Case enParameterStructureType.Unknown
                        Return Me.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID)
                    Case Else
                        Return Me.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Method to limit in multi ps type and (latest FW, Base FW of interlock or intermediate fws (no interlock)) return clsParameterFirmwareMapping object based on PCParameterCommonID
        ''' </summary>
        ''' <param name="intPCParamCommonID">The PC Parameter Common ID that wents to access the mapping obj</param>
        ''' <param name="bLimit2CurrentFWRev">If a new parameter was introduced in a previous working state later on, this is automatically a new Parameter with a new PGID leading to a different parameter ID=PCPID. As the first value set maybe not be changed the common ID should not change for such new parameters compared to previous FW revsions that did not contain this parameter. Hence the default for the check function for the Firmware interlock scenario is to limit the parameter to current FW rev.</param>
        ''' <param name="bLocalParameterFromCurrentFW">If a new parameter was introduced in a previous working state later on, this parameter is automatically a new Parameter with a new PGID leading to a different parameter ID (PCPID=pcparameterCommonID). As the first value set maybe not be changed the common ID should not change (so should be the same for all fws) for such new parameters compared to previous FW revsions that did not contain this parameter. Hence the default for the check function for the Firmware interlock scenario is to limit the parameter to current FW rev. Remark any localized parameter has exactly one ID for the PC so - the setting here to take it from currentFW is ok (!!)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getParameterFirmwareMappingHTOfPCCommID(ByVal intPCParamCommonID As Integer, Optional bLimit2CurrentFWRev As Boolean = True, Optional bLocalParameterFromCurrentFW As Boolean = False) As clsParameterFirmwareMapping
            ' Same resolution as IsPCParamCommInParameterFirmwareMappingHTOfPCCommID, returning
            ' the mapping object or Nothing. Recursive calls pass False for the local parameter
            ' flag, so local parameters keep being answered from the current local state.
            Select Case Me.ParameterStructureTypeEn
                Case enParameterStructureType.MultiPS
                    Return Me.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
                Case enParameterStructureType.FWInterlock
                    Dim oPCParamCommon As clsPCParamCommon = Me.SessionData.getPCParameterCommonHT(intPCParamCommonID)
                    If oPCParamCommon Is Nothing Then
                        Return Nothing
                    Else
                        If oPCParamCommon.IsLocalParameter Then
                            If bLocalParameterFromCurrentFW Then
                                Return Me.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
                            Else 'look up local parameter from current active state
                                If Me.HasFWInterlockCurrentLCL Then
                                    If Me.IsFWInterlockEndPoint Then
                                        Return Me.oFWInterlockCurrentLCL.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
                                    Else
                                        Return Me.FWInterlockEndpoint.getParameterFirmwareMappingHTOfPCCommID(intPCParamCommonID)
                                    End If
                                Else
                                    Return Nothing
                                End If
                            End If
                        Else
                            If bLimit2CurrentFWRev OrElse Me.IsFWInterlockBase Then
                                Return Me.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
                            Else
                                If Me.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(intPCParamCommonID) Then
                                    Return Me.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
                                ElseIf Me.IsFWInterlockBase Then 'If not found in precursor probably was removed in final FW
                                    Return Me.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
                                ElseIf Not Me.IsFWInterlockBase Then 'If not found in final and not in base; may be found in the intermediate states
                                    Return Me.FWInterlockPrecursor.getParameterFirmwareMappingHTOfPCCommID(intPCParamCommonID, bLimit2CurrentFWRev, False)
                                Else
                                    Return Nothing 'If not found in the predecesssors, well...
                                End If
                            End If
                        End If
                    End If
                Case enParameterStructureType.Unknown
                    Return Me.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
                Case Else
                    Return Me.getParameterFirmwareMappingHTOfPCCommIDInternal(intPCParamCommonID)
            End Select
        End Function

        Private Function getParameterFirmwareMappingHTOfPCCommIDInternal(ByVal intPCParamCommonID As Integer) As clsParameterFirmwareMapping
            If Me.dicParameterFirmwareMappingHashtable.ContainsKey(intPCParamCommonID) Then
                Return dicParameterFirmwareMappingHashtable.Item(intPCParamCommonID)
            Else
                Return Nothing
            End If
        End Function

        Public Sub addFWParamGroup(oFWParameterGroup As clsFWParametergroup) 'Replaces ArrayList with List(of..) in PG2.0
            ' Appends to the master list only. The local and global lists and the lookup used by
            ' getFWParamGroup are left unchanged until FWParameterGroupList is assigned.
            Me.lstFWParameterGroup.Add(oFWParameterGroup)
        End Sub

        Public Sub removeFWParamGroup(oFWParameterGroup As clsFWParametergroup) 'Replaces ArrayList with List(of..) in PG2.0
            Me.lstFWParameterGroup.Remove(oFWParameterGroup)
        End Sub

        Public Function getFWParamGroup(intGroupNr As Integer) As clsFWParametergroup
            Dim oFPG As clsFWParametergroup = Nothing

            ' Looks the group up by Order among local groups only, as indexed by the
            ' FWParameterGroupList setter. Global groups and unknown numbers return Nothing.
            If Me.dicFWParametergroup IsNot Nothing Then
                If Me.dicFWParametergroup.ContainsKey(intGroupNr) Then
                    oFPG = Me.dicFWParametergroup.Item(intGroupNr)
                End If

            End If

            Return oFPG
        End Function

        Public Sub deleteAllMetadata()
            ' For interlock firmware the endpoint's active collection is used, so a call on any
            ' link of a chain clears the same collection. The collection's metadata and each
            ' parameter set's metadata are cleared; with no collection nothing happens.
            Dim oFW As clsFirmware = Me
            Dim oParameterSetCollection As clsParameterSetCollection = Nothing

            'Based on the parameterstructuretype get the ParameterSetCollection.
            If (oFW.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                oParameterSetCollection = oFW.FWInterlockEndpoint.ActiveParameterSetCollection
            Else
                oParameterSetCollection = oFW.ActiveParameterSetCollection
            End If

            If (oParameterSetCollection IsNot Nothing) Then
                oParameterSetCollection.Metadata.clearAllMetadata()
                'but the ParameterSets are just clsParameterSets, not clsParameterSetCollectionCSV
                For Each oParameterSet As clsParameterSet In oParameterSetCollection.ParameterSetList
                    oParameterSet.Metadata.clearAllMetadata()
                Next
            End If
        End Sub

        Public Function getArraySizeForParameter(oParameter As IArrayParameter) As Integer
            Dim intArraySize As Integer = 0

            ' Picks the array length from the parameter's array kind. NUMERIC and unrecognised
            ' kinds use the parameter's own numeric size, the named kinds use this firmware's
            ' counts, and NONE counts as one element. For example, a MOTORCHANNEL parameter gets 3
            ' on a firmware whose Motorchannel is 3 and 4 on one whose Motorchannel is 4.
            Select Case oParameter.ArrayParameterEn
                Case enParameterarray.NUMERIC
                    intArraySize = oParameter.ArraySizeNumeric
                Case enParameterarray.MOTORGROUP
                    intArraySize = Me.Motorgroup
                Case enParameterarray.MOTORCHANNEL
                    intArraySize = Me.Motorchannel
                Case enParameterarray.PWMCHANNEL
                    intArraySize = Me.PWMchannel
                Case enParameterarray.PWMGROUP
                    intArraySize = Me.PWMgroup
                Case enParameterarray.MFCHANNEL
                    intArraySize = Me.MFchannel
                Case enParameterarray.MFGROUP
                    intArraySize = Me.MFgroup
                Case enParameterarray.ACTUATORVARIANT
                    intArraySize = Me.ActuatorVariant
                Case enParameterarray.NONE
                    intArraySize = 1 'No array -> single parameter is array of size 1 in firmware
                Case Else
                    intArraySize = oParameter.ArraySizeNumeric
            End Select
            Return intArraySize
        End Function

        ''' <summary>
        ''' Makes a Version Object with builds in revision: if build is -1 it sets build as 0.
        ''' </summary>
        ''' <returns>A string to be used to output formatted current FW revision; not to compare FW revisions.</returns>
        ''' <remarks></remarks>
        Public Shared Function getFormattedRevisionString(ByVal oFWRevision As Version) As String
            Dim strFWRevision As String = ""

            Try
                ' Version.ToString(3) throws when Build is undefined (-1), so a two-part version
                ' such as 1.4 is first rebuilt as 1.4.0. Any exception, including one from a
                ' Nothing argument, yields 0.0.0.
                If oFWRevision.Build < 0 Then 'If there is no build in the version, then ...
                    oFWRevision = New Version(oFWRevision.Major, oFWRevision.Minor, 0) 'set build as 0
                End If
                strFWRevision = (clsConvert.getParsedVersion(oFWRevision.ToString(3), 3)).ToString(3)
            Catch ex As Exception
                strFWRevision = "0.0.0"
            End Try
            Return strFWRevision

        End Function

        Public Shared Function getFormattedRevisionString(strFWRevision As String) As String

            Try
                ' Any failure while parsing or formatting yields 0.0.0 instead of an exception.
                strFWRevision = (clsConvert.getParsedVersion(strFWRevision, 3)).ToString(3)
            Catch ex As Exception
                strFWRevision = "0.0.0"
            End Try

            Return strFWRevision

        End Function


        ''' <summary>
        ''' Get FirmwareMapping used for FirmwareInitializeList
        ''' </summary>
        ''' <returns> Returns Mapping as string</returns>
        ''' <remarks></remarks>
        Private Function getFirmwareMapping() As String
            ' Wraps the XML of all mappings in one element named after the mapping table,
            ' separated by a pipe. Three mappings a, b and c give the opening tag, a|b|c, then the
            ' closing tag; an empty list gives just the two tags.
            Dim strResult As New StringBuilder()
            Dim tableName = SQLDBXMLStore.clsXmlHelper.getTableNameFromObj(Of clsParameterFirmwareMapping)()

            strResult.Append("<" & tableName & ">")

            Dim intCount As Integer = lstParamFirmwareMapping.Count

            For i As Integer = 0 To intCount - 1
                Dim curParam As clsParameterFirmwareMapping = lstParamFirmwareMapping.Item(i)
                strResult.Append(curParam.toXML())
                If (i < intCount - 1) Then strResult.Append("|")
            Next

            strResult.Append("</" & tableName & ">")

            Return strResult.ToString()
        End Function

        ''' <summary>
        ''' Create the XML for backup/dongle download
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            ' Builds the firmware element in a fixed order: the firmware's own fields, then
            ' calculators, the five rule lists (dependency, value, visibility, update,
            ' transmutation), mappings and parameter groups, then the struct text and each PC
            ' parameter's XML, and finally the closing tag. The child text is gathered in oSB
            ' first and inserted after the field XML.
            Dim oSB As New StringBuilder

#Region "RULE_LOCATION for NEW_RULE_TYPE"

            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsPCFWCalculatorFormulaEngine)(Me.getPCFWParameterCalcList))
            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsRulesResolverFormulaEngine)(Me.DependencyRulesList))
            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsRulesResolverFormulaEngine)(Me.ValueRuleList))
            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsRulesResolverFormulaEngine)(Me.VisibilityRulesList))
            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsRulesResolverFormulaEngine)(Me.UpdateRulesList))
            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsRulesResolverFormulaEngine)(Me.TransmutationRulesList))
#End Region
            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsParameterFirmwareMapping)(Me.lstParamFirmwareMapping))
            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsFWParametergroup)(Me.lstFWParameterGroup))

            Dim oSB2 As New StringBuilder
            Dim closingTag As String = SQLDBXMLStore.clsXmlHelper.getClosingTagFromObject(Me.GetType)

            oSB2.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False))
            oSB2.Append(oSB.ToString())
            oSB2.Append(Me.getXmlStructString())
            oSB2.Append(Me.getParameterExtString())
            oSB2.Append(closingTag)

            Return oSB2.ToString()

        End Function

        ''' <summary>
        ''' This method is only to be used, in cloneDeep, to save the time which would otherwise be spent on obtaining rules, calculators, etc.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getParameterDataPscString(oPsc As clsParameterSetCollection, Optional oPs As clsParameterSet = Nothing) As String
            ' Wraps either the whole collection's XML or only the XML for one parameter set inside
            ' the firmware's own element. Rules, calculators, mappings and parameters that toXML
            ' would add are left out.
            Dim oSB As New StringBuilder
            Dim closingTag As String

            oSB.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False))

            If oPs Is Nothing Then
                oSB.Append(oPsc.toXML())
            Else
                oSB.Append(oPsc.getXMLforPS(oPs))
            End If

            closingTag = SQLDBXMLStore.clsXmlHelper.getClosingTagFromObject(Me.GetType)
            oSB.Append(closingTag)
            Return oSB.ToString()

        End Function

        Private Function getParameterExtString() As String
            Dim oSB As New StringBuilder

            ' Concatenates each PC parameter's XML in list order. Because that list keeps
            ' duplicates, a parameter added twice is written twice.
            If Me.PCParameterGenericList IsNot Nothing AndAlso Me.PCParameterGenericList.Count > 0 Then
                For Each oPC As clsPCParameterGeneric In Me.PCParameterGenericList
                    oSB.Append(oPC.toXML())
                Next
            End If
            Return oSB.ToString()
        End Function

        Private Function getXmlStructString() As String
            Dim myReturnString As String = String.Empty

            ' Passes the accumulated text through each firmware parameter's getXmlStruct, group by
            ' group in list order. Each call receives what the earlier parameters produced and
            ' returns the extended text.
            If Me.lstFWParameterGroup IsNot Nothing AndAlso Me.lstFWParameterGroup.Count > 0 Then
                For Each fwPG As clsFWParametergroup In Me.lstFWParameterGroup
                    Dim fwC As clsFWParamCommon
                    For Each fwC In fwPG.FWParameterList
                        myReturnString = fwC.getXmlStruct(myReturnString)
                    Next
                Next

            End If
            Return myReturnString
        End Function

        Public Overrides Function ToString() As String
            ' Interlock firmware is drawn as a tree: the endpoint shows its revision alone, the
            ' base gets a corner glyph and intermediate links a branch glyph. Sessions that are
            ' not LD also show the endpoint's revision in parentheses; for example, a base with
            ' short revision 1.0 under endpoint 1.2 gives └ 1.0 ( 1.2 ). SessionData must be set.
            If Me.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                If Me.IsFWInterlockEndPoint Then
                    If Me.SessionData.IsLDMember Then
                        Return Me.RevisionDisplayParsed.ToString
                    Else
                        Return Me.RevisionDisplayParsed.ToString
                    End If
                ElseIf Me.IsFWInterlockBase Then
                    If Me.SessionData.IsLDMember Then
                        Return "└ " & Me.RevisionDisplayParsed.ToString
                    Else
                        Return "└ " & Me.RevisionDisplayParsed.ToString & " ( " & Me.FWInterlockEndpoint.RevisionDisplayParsed.ToString & " )"
                    End If
                Else
                    If Me.SessionData.IsLDMember Then
                        Return "├ " & Me.RevisionDisplayParsed.ToString
                    Else
                        Return "├ " & Me.RevisionDisplayParsed.ToString & " ( " & Me.FWInterlockEndpoint.RevisionDisplayParsed.ToString & " )"
                    End If
                End If
            Else
                Return Me.RevisionDisplayParsed.ToString
            End If


        End Function

        Public Function toDisplayString() As String
            ' Prefixes the displayed revision, so a displayed revision of 1.2.0 gives Rev. 1.2.0.
            Return "Rev. " & Me.RevisionDisplayParsed.ToString
        End Function


        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Interlock firmware is cloned with its whole chain, so the returned copy comes with
            ' relinked precursors and successors. Other firmware gets a single shallow copy with
            ' freshly cloned parameter set collections.
            If Me.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                Return Me.CloneInternalFWInterlock()
            Else
                Return CloneInternal(Me)
            End If
        End Function

        Private Function CloneInternal(oFirmware As clsFirmware) As Object
            ' The collections are cloned before MemberwiseClone because the shallow copy would
            ' otherwise share the original's collection list. All other reference fields, such as
            ' the rule, parameter and mapping stores, the metadata dictionaries, the observers and
            ' SessionData, remain shared with the original.
            Dim lstPSC As New List(Of clsParameterSetCollection)

            'Clone all pscs.
            For Each oPSC As clsParameterSetCollection In oFirmware.ParameterSetCollectionList
                lstPSC.Add(oPSC.Clone)
            Next

            'Clone thyself
            Dim oFWClone As clsFirmware = oFirmware.MemberwiseClone()

            'Reset the pscs in the clone.
            oFWClone.setParametersetcollectionList(lstPSC)

            'Because the MemberwiseClone() didnot create new PSCs & PSs
            For Each oPSC As clsParameterSetCollection In oFWClone.ParameterSetCollectionList
                ' setParametersetcollectionList has already set each collection's Firmware; this
                ' loop also points every parameter set at the clone.
                oPSC.Firmware = oFWClone
                For Each oPS As clsParameterSet In oPSC.ParameterSetList
                    oPS.Firmware = oFWClone
                Next
            Next

            'reset the interlock things
            oFWClone.dictFWInterlockBase = New Dictionary(Of Integer, clsFirmware)
            ' Fresh link dictionaries and cleared local state leave the clone outside any chain,
            ' so it is its own base and endpoint until CloneInternalFWInterlock relinks it. The
            ' CBFWInterlock and metadata dictionaries are not replaced and stay shared with the
            ' original.
            oFWClone.dictFWInterlockEndpoint = New Dictionary(Of Integer, clsFirmware)
            oFWClone.dictFWInterlockPrecursor = New Dictionary(Of Integer, clsFirmware)
            oFWClone.dictFWInterlockSuccessor = New Dictionary(Of Integer, clsFirmware)
            oFWClone.dictFWInterlockExtededParameterBlockList = New Dictionary(Of Integer, List(Of clsExtendedParameterBlock))
            oFWClone.oFWInterlockCurrentLCL = Nothing
            oFWClone.oFWInterlockLCL = Nothing

            Return oFWClone

        End Function

        Private Function CloneInternalFWInterlock() As Object
            ' Makes two passes over the original chain from endpoint to base. The first clones
            ' every link and indexes the clones by ID; the second copies each original link's
            ' successor, precursor and local holder onto the clones by looking those IDs up. Link
            ' IDs must be unique along the chain, because a repeated ID makes Dictionary.Add
            ' throw.
            Dim oBaseFWClone As clsFirmware = Nothing 'Base or currently processed
            Dim dictFWCObject As New Dictionary(Of Integer, clsFirmware)
            Dim bEOC As Boolean = False 'EOC End of Chain

            Dim oCurrent As clsFirmware = Me.FWInterlockEndpoint
            Dim h1 As Integer = Me.FWInterlockEndpoint.GetHashCode

            'Walk down the chain (descending) and clone any FW including Pscs & PSs before load the original FWs ps into it
            Do
                'Clone all pscs.
                oBaseFWClone = Me.CloneInternal(oCurrent)
                Dim hc As Integer = oBaseFWClone.GetHashCode
                ' After this loop oBaseFWClone holds the clone of the base, since the base is the
                ' last link cloned.
                dictFWCObject.Add(oBaseFWClone.ID, oBaseFWClone)
                If oCurrent.IsFWInterlockBase Then
                    bEOC = True
                Else
                    oCurrent = oCurrent.FWInterlockPrecursor
                End If

            Loop While bEOC = False

            '2nd Loop through and fix the relations in the CLONES
            Dim oCurrentFWClone As clsFirmware = Nothing
            bEOC = False
            oCurrent = Me.FWInterlockEndpoint

            Do
                If dictFWCObject.ContainsKey(oCurrent.ID) Then
                    oCurrentFWClone = dictFWCObject(oCurrent.ID)
                    ' Relations that point outside the chain are skipped because their ID has no
                    ' clone. The setters key each entry by the clone's active view.
                    If oCurrent.HasFWInterlockSuccessor AndAlso dictFWCObject.ContainsKey(oCurrent.FWInterlockSuccessor.ID) Then
                        oCurrentFWClone.FWInterlockSuccessor = dictFWCObject(oCurrent.FWInterlockSuccessor.ID)
                    End If
                    If Not oCurrent.IsFWInterlockBase AndAlso dictFWCObject.ContainsKey(oCurrent.FWInterlockPrecursor.ID) Then
                        oCurrentFWClone.FWInterlockPrecursor = dictFWCObject(oCurrent.FWInterlockPrecursor.ID)
                    End If
                    If oCurrent.HasFWInterlockLCL AndAlso dictFWCObject.ContainsKey(oCurrent.FWInterlockLCL.ID) Then
                        oCurrentFWClone.FWInterlockLCL = dictFWCObject(oCurrent.FWInterlockLCL.ID)
                    End If
                End If

                If oCurrent.IsFWInterlockBase Then
                    bEOC = True
                Else
                    oCurrent = oCurrent.FWInterlockPrecursor
                End If

            Loop While bEOC = False

            ' Returns the clone of the firmware Clone was called on. If its ID is absent, the
            ' endpoint reached from the base clone through the relinked successors is returned
            ' instead.
            If dictFWCObject.ContainsKey(Me.ID) Then
                Return dictFWCObject.Item(Me.ID)
            Else
                Return oBaseFWClone.FWInterlockEndpoint
            End If
        End Function

        ''' <summary>
        ''' Does deep cloning of this fw instance
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CloneDeep() As Object
            ' Serializes the whole reachable object graph with BinaryFormatter and reads it back,
            ' so the copy shares no objects with the original, including the controlbox, parameter
            ' set collections and observers. Every object reachable from this firmware must be
            ' serializable, or Serialize throws SerializationException. The 50000-byte starting
            ' capacity grows as needed.
            Dim ms As New MemoryStream(50000)
            Dim bf1 As New BinaryFormatter()
            bf1.Serialize(ms, Me)
            ms.Seek(0, SeekOrigin.Begin)
            Dim oCloned As Object = bf1.Deserialize(ms)
            ms.Close()
            Return oCloned
        End Function


    End Class
End Namespace
