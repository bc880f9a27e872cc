' Holds one saved diagnosis record of a control box: identity and revision fields, binary images,
' production, branding and parametrization info, plus lists of info entries, fault entries and
' extended config revisions. Field descriptor attributes tie each persisted property to a column
' of the DiagnosisData table, and the second class is a child row that points back to that table
' through its own foreign key. The constructors stamp the save user, save time and tool version.
' SessionData must be set before FK_ControlboxID is assigned or Controlbox is read, because both
' look up the control box through it. CBInfoList and FaultsList turn stored entries into
' IDataElement objects through caller-supplied parsers, ToString(bLD) builds a plain-text report
' in an LD or a customer layout, and toXML writes the record and its three lists inside an
' "lddiag" element.
Imports Garrovik.Communication
Imports Garrovik.Communication.enCBIDData
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.SQLDBXMLStore
Imports System.Reflection
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities

'*********************************************************************************************************************
Namespace ObjectData
  ''' <summary>
  ''' Class for Diagnosis data information.
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable()>
  <clsClassDescriptorAttribut(enTableNames.DiagnosisData)>
  Public Class clsDiagnosisDataFile
    Implements ISerializationInterface, ICloneable


#Region "Members"
    ''' <summary>
    ''' Never assigned in this class; only its attribute is used, declaring the link from
    ''' FK_ControlboxID to the ID column of the ControlBox table.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY,
    "FK_ControlBoxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oFKControlbox As Object

    ''' <summary>
    ''' Primary key identifier
    ''' </summary>
    ''' <remarks></remarks>
    Private intID As Integer = -1

    ''' <summary>
    ''' FK to Controlbox
    ''' </summary>
    ''' <remarks></remarks>
    Private intFK_ControlboxID As Integer = -1
    ''' <summary>
    ''' Cached control box, filled by the FK_ControlboxID setter or lazily by the Controlbox getter;
    ''' nothing here clears it, so a later change of ControlboxDeviceType does not refresh it.
    ''' </summary>
    Private oControlbox As clsControlbox

    ''' <summary>
    ''' List of Diagnosis Data
    ''' </summary>
    ''' <remarks></remarks>
    Private lstDiagnosisCBInfoDataList As List(Of clsDiagnosisCBInfoData)

    ''' <summary>
    ''' Fault entries. ToString prints all of them, while FaultsList skips entries that have neither
    ''' raw data nor a fault number.
    ''' </summary>
    Private lstDiagnosisFaultsDataList As List(Of clsDiagnosisFaultsData)

    ''' <summary>
    ''' The image arrays start as empty arrays rather than Nothing, so a new object carries
    ''' zero-length images until real data is assigned; the setters accept Nothing.
    ''' </summary>
    Private btarBinaryImage() As Byte = New Byte() {}
    Private btarAdaptiveImage() As Byte = New Byte() {}
    Private btarFactoryImage() As Byte = New Byte() {}
    Private btarLCLImage() As Byte = New Byte() {}
    Private btarExtendedData() As Byte = New Byte() {}

    ''' <summary>
    ''' Unlike the info and fault lists, the constructor does not create this list, so it stays
    ''' Nothing until assigned. ToString checks for Nothing before printing the extended revision
    ''' section.
    ''' </summary>
    Private lstExtendedParameterConfigRevList As List(Of clsDiagnosisExtendedParameterConfigRev)

    Private intCBDeviceType As Integer = -1
    Private strFWRevision As String = ""
    Private strConfigRevision As String = ""
    ''' <summary>
    ''' -1 marks a missing build number: the LD report prints the BuildNr line only when the value
    ''' is 0 or greater.
    ''' </summary>
    Private iBuildNr As Integer = -1
    Private strCustomControlboxName As String = ""
    Private strProductionData As String = ""
    Private strProductionRawData As String = ""

    Private strParametrizationDateTimeInfo As String = ""
    Private strParametrizationUserInfo As String = ""
    ''' <summary>
    ''' oBranding and intBranding hold the same value in two forms and are kept in step by the
    ''' Branding and BrandingEn setters; both start at -1.
    ''' </summary>
    Private oBranding As enBranding = CType(-1, enBranding)
    Private intBranding As Integer = -1
    Private strSaveUserInfo As String = ""
    Private strSaveDateTimeInfo As String = ""
    Private strComment As String = ""
    Private strConfigToolVersion As String = ""
    Private strDiagnosisVersion As String = ""

    ''' <summary>
    ''' Has no field descriptor attribute, unlike the column-backed properties, and starts as a new
    ''' default SFilePath.
    ''' </summary>
    Private oDiagnosFilePath As SFilePath = New SFilePath()

#End Region 'Members

#Region "Constructor"
    ''' <summary>
    ''' Runs the parameterless constructor first, so the lists and save stamps exist, and then
    ''' stores the session needed for control box lookups and the IsLDMember check.
    ''' </summary>
    Public Sub New(ByVal oSessionData As ISessionData)
      MyClass.New()
      Me.SessionData = oSessionData
    End Sub

    ''' <summary>
    ''' Creates empty info and fault lists and stamps the current user, time, application version
    ''' and a DiagnosisVersion of "1.0.0"; SessionData stays Nothing on this path.
    ''' </summary>
    Public Sub New()

      lstDiagnosisCBInfoDataList = New List(Of clsDiagnosisCBInfoData)
      lstDiagnosisFaultsDataList = New List(Of clsDiagnosisFaultsData)

      strSaveUserInfo = clsSysInfo.getUserIdentity()
      ' Now.ToString() is formatted with the current culture before it is handed to the converter,
      ' so the converter receives whatever text that culture produces.
      strSaveDateTimeInfo = clsConvert.convertLocalDateTimeToGermanCulture(Now.ToString(), False, True)
      strConfigToolVersion = clsSysInfo.getFullAppVersionString()
      ' Value written into newly created records; records that are read back overwrite it through
      ' the DiagnosisVersion property.
      strDiagnosisVersion = "1.0.0"

    End Sub

#End Region 'Constructor

#Region "Properties"

    ''' <summary>
    ''' Session context used by the control box lookups and by CBInfoList; it is Nothing unless set
    ''' through the session constructor or directly.
    ''' </summary>
    Public Property SessionData As ISessionData
#End Region 'Properties

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DiagnosisData, True)>
    Public Property ID As Integer
      Get
        Return intID
      End Get
      Set(ByVal value As Integer)
        intID = value
      End Set
    End Property

    <clsFieldDescriptor("DiagnosisVersion", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property DiagnosisVersion As String
      Get
        Return strDiagnosisVersion
      End Get
      Set(value As String)
        strDiagnosisVersion = value
      End Set
    End Property
    ''' <summary>
    ''' FK to the Controlbox
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("FK_ControlboxID", GetType(Integer), -1, False, enTableNames.DiagnosisData, True)>
    Public Property FK_ControlboxID As Integer
      Get
        Return intFK_ControlboxID
      End Get
      Set(ByVal value As Integer)
        ' The ID is stored before the lookup because the lookup reads it back through
        ' Me.FK_ControlboxID.
        intFK_ControlboxID = value
        ' Looks up the control box by ID. If that finds none, it falls back to a lookup by device
        ' type, which uses whatever ControlboxDeviceType holds at that moment, so assigning the
        ' device type first lets the fallback match the right type.
        oControlbox = Me.SessionData.getControlbox(Me.FK_ControlboxID, True)

        If oControlbox Is Nothing Then
          oControlbox = Me.SessionData.getControlbox(Me.ControlboxDeviceTypeEnum, False)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Lazy accessor: it returns the cached box and resolves it by device type only when nothing is
    ''' cached yet. A lookup that returns Nothing leaves the cache empty, so the next read tries
    ''' again.
    ''' </summary>
    Public ReadOnly Property Controlbox As clsControlbox
      Get
        If oControlbox Is Nothing Then
          oControlbox = Me.SessionData.getControlbox(Me.ControlboxDeviceTypeEnum, False)
        End If
        Return oControlbox
      End Get
    End Property

    ''' <summary>
    ''' List of all diagnosis data.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DiagnosisCBInfoDataList As List(Of clsDiagnosisCBInfoData)
      Get
        Return lstDiagnosisCBInfoDataList
      End Get
      Set(ByVal value As List(Of clsDiagnosisCBInfoData))
        lstDiagnosisCBInfoDataList = value
      End Set
    End Property

    ''' <summary>
    ''' Creates the complete list of all monitoring values with their current value as parsed string.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property CBInfoList(ByVal oCBIDInfoParser As clsControlboxIDDataAbstract, Optional bIgnoreSecurity As Boolean = False) As List(Of IDataElement)
      Get
        ' Callers always get a list: an empty one when there is no data.
        Dim lstDataElements As New List(Of IDataElement)
        ' Read once per call. LD members see every entry, so the per-entry visibility check below
        ' runs only for other users.
        Dim bIsLDMember As Boolean = Me.SessionData.IsLDMember

        If Me.DiagnosisCBInfoDataList Is Nothing Then
          Return lstDataElements
        ElseIf Me.DiagnosisCBInfoDataList.Count < 0 Then
          Return lstDataElements
        End If

        For Each oDigDat As clsDiagnosisCBInfoData In Me.DiagnosisCBInfoDataList

          ' For non-members visibility starts as False, so an entry stays hidden unless the parser
          ' knows it and marks it IsVisibleByCustomer. Without a parser every entry is hidden,
          ' unless bIgnoreSecurity is set.
          Dim bIsVisible As Boolean = bIsLDMember

          If Not bIsLDMember AndAlso oCBIDInfoParser IsNot Nothing Then
            ' The stored numeric CBInfoID is cast to enCBIDData to fetch the parser's definition
            ' of that entry.
            Dim oCBIDData As IIDElement = oCBIDInfoParser.getControlboxIDDataElement(CType(oDigDat.CBInfoID, Communication.enCBIDData))

            If oCBIDData IsNot Nothing Then
              bIsVisible = oCBIDData.IsVisibleByCustomer
            End If
          End If

          ' An entry is added when security is ignored, the user is an LD member, or the entry is
          ' visible. For example, a non-member with an entry the parser marks as hidden gets
          ' nothing, but the same call with bIgnoreSecurity True includes it.
          If bIgnoreSecurity Or bIsLDMember Or (Not bIsLDMember And bIsVisible) Then
            ' The entry converts itself with the parser, which can still be Nothing here when the
            ' caller is a member or security is ignored.
            lstDataElements.Add(oDigDat.transferDiagnosisCBIDInfo2CBIDInfo(oCBIDInfoParser))
          End If
        Next

        Return lstDataElements
      End Get
    End Property

    Public Property DiagnosisFaultsDataList As List(Of clsDiagnosisFaultsData)
      Get
        Return lstDiagnosisFaultsDataList
      End Get
      Set(ByVal value As List(Of clsDiagnosisFaultsData))
        lstDiagnosisFaultsDataList = value
      End Set
    End Property

    ''' <summary>
    ''' Returns a list of all faults.
    ''' </summary>
    ''' <param name="oFaultEntryParser"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FaultsList(ByVal oFaultEntryParser As clsControlboxFaultEntryAbstract) As List(Of IDataElement)
      Get
        Dim lstDataElements As New List(Of IDataElement)

        If Me.DiagnosisFaultsDataList Is Nothing Then
          Return lstDataElements
        ElseIf Me.DiagnosisFaultsDataList.Count < 0 Then
          Return lstDataElements
        End If

        For Each oDigDat As clsDiagnosisFaultsData In Me.DiagnosisFaultsDataList

          ' Skips an entry only when both the raw data is missing or empty and FaultEntryNum is
          ' -1. An entry with empty raw data but number 5 is still converted, and so is one with
          ' raw data and number -1.
          If (oDigDat.RawData Is Nothing OrElse oDigDat.RawData.Length = 0) And oDigDat.FaultEntryNum = -1 Then Continue For

          ' Reading Controlbox can trigger a lookup through SessionData, and its firmware platform
          ' selects how the entry is converted.
          lstDataElements.Add(oDigDat.transferDiagnosisFault2FaultEntry(Me.Controlbox.FirmwarePlatformEn, oFaultEntryParser))
        Next

        Return lstDataElements
      End Get
    End Property

    ''' <summary>
    ''' The descriptor default is Nothing, while the field starts as an empty array; the same
    ''' pattern holds for the other image properties and ExtendedData.
    ''' </summary>
    <clsFieldDescriptor("BinaryImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData)>
    Public Property BinaryImage As Byte()
      Get
        Return btarBinaryImage
      End Get
      Set(ByVal value As Byte())
        btarBinaryImage = value
      End Set
    End Property


    <clsFieldDescriptor("AdaptiveImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData)>
    Public Property AdaptiveImage As Byte()
      Get
        Return btarAdaptiveImage
      End Get
      Set(ByVal value As Byte())
        btarAdaptiveImage = value
      End Set
    End Property

    <clsFieldDescriptor("FactoryImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData)>
    Public Property FactoryImage As Byte()
      Get
        Return btarFactoryImage
      End Get
      Set(ByVal value As Byte())
        btarFactoryImage = value
      End Set
    End Property

    <clsFieldDescriptor("BinaryLCLImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData)>
    Public Property BinaryLCLImage As Byte()
      Get
        Return btarLCLImage
      End Get
      Set(ByVal value As Byte())
        btarLCLImage = value
      End Set
    End Property

    ''' <summary>
    ''' Stored in the FK_Controlbox_Type column as a raw integer; ControlboxDeviceTypeEnum is the
    ''' checked enum view of it.
    ''' </summary>
    <clsFieldDescriptor("FK_Controlbox_Type", GetType(Integer), 0, False, enTableNames.DiagnosisData)>
    Public Property ControlboxDeviceType As Integer
      Get
        Return intCBDeviceType
      End Get
      Set(value As Integer)
        intCBDeviceType = value
      End Set
    End Property

    Public ReadOnly Property ControlboxDeviceTypeEnum As EnumDevice
      Get
        ' Enum.IsDefined requires an exact match, so any integer without an EnumDevice member
        ' becomes UNKNOWN. That UNKNOWN value then feeds the fallback control box lookups, the
        ' device class and the report.
        If [Enum].IsDefined(GetType(EnumDevice), intCBDeviceType) Then
          Return CType(intCBDeviceType, EnumDevice)
        Else
          Return EnumDevice.UNKNOWN
        End If
      End Get
    End Property

    Public ReadOnly Property ControlboxDeviceClassTypeEnum As EnumDeviceClass
      Get
        ' The class is derived from the checked enum, so an undefined device type is mapped from
        ' UNKNOWN.
        Return Communication.ControlBox.GetDeviceTypeClassEnum(Me.ControlboxDeviceTypeEnum)
      End Get
    End Property

    ''' <summary>
    ''' Firmware Revision of the control box.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("FWRevision", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property FWRevision As String
      Get
        Return strFWRevision
      End Get
      Set(value As String)
        strFWRevision = value
      End Set
    End Property

    ''' <summary>
    ''' Returns a three-part revision. It prefers ConfigRevision and otherwise uses FWRevision
    ''' reduced to two parts and padded back to three, so "2.5.7" becomes "2.5" and then 2.5.0.
    ''' </summary>
    Public ReadOnly Property Revision As String
      Get
        Dim strRev As String
        If Me.ConfigRevision IsNot Nothing AndAlso Me.ConfigRevision <> "" Then
          Try
            ' If ConfigRevision cannot be parsed, the catch below uses the firmware-based value
            ' instead.
            strRev = clsConvert.getParsedVersion(Me.ConfigRevision, 3).ToString(3)
          Catch ex As Exception
            ' The fallback parse has no catch of its own, so an unparsable FWRevision makes the
            ' getter throw to its caller.
            strRev = clsConvert.getParsedVersion(clsConvert.getParsedVersion(Me.FWRevision, 2).ToString(2), 3).ToString(3)
          End Try
        Else

          strRev = clsConvert.getParsedVersion(clsConvert.getParsedVersion(Me.FWRevision, 2).ToString(2), 3).ToString(3)
        End If

        Return strRev
      End Get
    End Property
    ''' <summary>
    ''' Config revision for Logicdrives. Gives information:
    ''' Major.minor.maintenace  major: Changes in parameternames; minor: software changes; maintenance: parameterconfigs.xml changes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("ConfigRevision", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property ConfigRevision As String
      Get
        Return strConfigRevision
      End Get
      Set(value As String)
        strConfigRevision = value
      End Set
    End Property

    ''' <summary>
    ''' BuildNr for Logicdrives. Gives information:
    ''' firmware version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.DiagnosisData)>
    Public Property BuildNr As Integer
      Get
        Return iBuildNr
      End Get
      Set(value As Integer)
        iBuildNr = value
      End Set
    End Property

    Public Property ExtendedParameterConfigRevList As List(Of clsDiagnosisExtendedParameterConfigRev)
      Get
        Return lstExtendedParameterConfigRevList
      End Get
      Set(value As List(Of clsDiagnosisExtendedParameterConfigRev))
        lstExtendedParameterConfigRevList = value
      End Set
    End Property

    Public ReadOnly Property HasCustomControlboxName As Boolean
      Get
        ' Trim makes a name made only of spaces count as absent.
        Return Not Me.strCustomControlboxName.Trim = ""
      End Get
    End Property

    ''' <summary>
    ''' Introduced during Project-Testing.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("CustomStationID", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property CustomControlboxName As String
      Get
        ' Persisted in the CustomStationID column per its descriptor, although the property is
        ' named CustomControlboxName.
        Return strCustomControlboxName
      End Get
      Set(value As String)
        strCustomControlboxName = value
      End Set
    End Property

    ''' <summary>
    ''' Date and Time of last parametrization
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("ParametrizationDateTimeInfo", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property ParametrizationDateTimeInfo As String
      Get
        Return strParametrizationDateTimeInfo
      End Get
      Set(value As String)
        strParametrizationDateTimeInfo = value
      End Set
    End Property

    ''' <summary>
    ''' User info of the user who made the last parametrization changes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("ParametrizationUserInfo", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property ParametrizationUserInfo As String
      Get
        Return strParametrizationUserInfo
      End Get
      Set(value As String)
        strParametrizationUserInfo = value
      End Set
    End Property

    <clsFieldDescriptor("ProductionData", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property ProductionData As String
      Get
        Return strProductionData
      End Get
      Set(value As String)
        strProductionData = value
      End Set
    End Property

    <clsFieldDescriptor("ProductionRawData", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property ProductionRawData As String
      Get
        Return strProductionRawData
      End Get
      Set(value As String)
        strProductionRawData = value
      End Set
    End Property

    <clsFieldDescriptor("Branding", GetType(Integer), 0, False, enTableNames.DiagnosisData)>
    Public Property Branding As Integer
      Get
        Return intBranding
      End Get
      Set(value As Integer)
        intBranding = value
        ' The BrandingEn setter is called only when the enum differs, and it calls back only when
        ' the integer differs, so the round trip stops after one hop. For example, Branding = 3
        ' sets intBranding to 3; oBranding (-1) differs, so BrandingEn = 3 sets oBranding;
        ' Branding (3) already equals 3, so the chain stops.
        If Me.BrandingEn <> value Then Me.BrandingEn = CType(value, enBranding)
      End Set
    End Property

    Public Property BrandingEn As enBranding
      Get
        Return Me.oBranding
      End Get
      Set(value As enBranding)
        ' The enum is stored first so that the Branding setter, when called back, finds the enum
        ' already equal and does not call here again.
        Me.oBranding = value
        If Me.Branding <> value Then
          Me.Branding = value
        End If
      End Set
    End Property
    <clsFieldDescriptor("SaveUserInfo", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property SaveUserInfo As String
      Get
        Return strSaveUserInfo
      End Get
      Set(value As String)
        strSaveUserInfo = value
      End Set
    End Property

    <clsFieldDescriptor("SaveDateTimeInfo", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property SaveDateTimeInfo As String
      Get
        Return strSaveDateTimeInfo
      End Get
      Set(value As String)
        strSaveDateTimeInfo = value
      End Set
    End Property

    ''' <summary>
    ''' Not marked with a field descriptor, so it is not among the DiagnosisData columns described
    ''' by attributes.
    ''' </summary>
    Public Property FilePath As SFilePath
      Get
        Return oDiagnosFilePath
      End Get
      Set(value As SFilePath)
        oDiagnosFilePath = value
      End Set
    End Property


    <clsFieldDescriptor("Comment", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property Comment As String
      Get
        Return strComment
      End Get
      Set(value As String)
        strComment = value
      End Set
    End Property

    <clsFieldDescriptor("ConfigToolVersion", GetType(String), "", False, enTableNames.DiagnosisData)>
    Public Property ConfigToolVersion As String
      Get
        Return strConfigToolVersion
      End Get
      Set(value As String)
        strConfigToolVersion = value
      End Set
    End Property

    <clsFieldDescriptor("ExtendedData", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData)>
    Public Property ExtendedData As Byte()
      Get
        Return btarExtendedData
      End Get
      Set(value As Byte())
        btarExtendedData = value
      End Set
    End Property

    ''' <summary>
    ''' Builds the text report. bLD True gives the full LD layout; False gives the customer layout,
    ''' which hides internal fields and filters info entries through the optional parser.
    ''' </summary>
    Public Overloads Function ToString(bLD As Boolean, Optional ByVal oCBIDInfoParser As clsControlboxIDDataAbstract = Nothing) As String

      Dim strType As String = ""

      strType += "==================================================" + vbNewLine
      strType += "Diagnosis file report:" + vbNewLine
      strType += "==================================================" + vbNewLine + vbNewLine

      ' The header comes from the save stamps set at construction time, or from values read back
      ' into the object.
      strType += "Report generated by: " + vbTab + Me.SaveUserInfo + vbNewLine
      strType += "Report generated at: " + vbTab + Me.SaveDateTimeInfo + vbNewLine
      strType += "Used ConfigTool revision: " + vbTab + Me.ConfigToolVersion + vbNewLine

      ' A customer report always takes this branch and shows the custom name if one exists, or
      ' else the enum name. An LD report takes it only for a known type; for UNKNOWN it falls to
      ' the Else branch, which shows raw values such as "UNKNOWN (Type = 999/FK = 12)".
      If Not bLD OrElse Me.ControlboxDeviceTypeEnum <> EnumDevice.UNKNOWN Then

        If Not bLD AndAlso Me.HasCustomControlboxName Then
          strType += "Control box type: " + vbTab + vbTab + Me.CustomControlboxName.ToString + vbNewLine
        Else
          strType += "Control box type: " + vbTab + vbTab + Me.ControlboxDeviceTypeEnum.ToString + vbNewLine
        End If
      Else
        strType += "Control box type: " & vbTab & vbTab & Me.ControlboxDeviceTypeEnum.ToString & " (Type = " & Me.ControlboxDeviceType & "/FK = " & Me.FK_ControlboxID & ")" & vbNewLine
      End If

      ' The LD report shows the raw firmware, config revision and, when present, build number; the
      ' customer report shows only a normalized firmware line.
      If bLD Then
        strType += "Firmware: " + vbTab + vbTab + Me.FWRevision + vbNewLine
        strType += "ConfigRevision: " + vbTab + vbTab + Me.ConfigRevision + vbNewLine

        If Me.BuildNr >= 0 Then strType += "BuildNr: " & vbTab & vbTab & vbTab & Me.BuildNr & vbNewLine
      Else
        ' If FWRevision cannot be parsed, the empty catch leaves the firmware line out of the
        ' customer report.
        Try
          ' The customer report shows three firmware fields; missing fields are taken as 0, so
          ' "2.5" is shown as 2.5.0.
          Dim oRev As Version = clsConvert.getParsedVersion(FWRevision, 3)
          strType += "Firmware: " + vbTab + vbTab + oRev.ToString(3) + vbNewLine
        Catch ex As Exception

        End Try
      End If

      ' The extended revision section appears only in LD reports, and only when the list exists, a
      ' control box is resolved and its platform is LogicDriveFamily.
      If bLD And Me.ExtendedParameterConfigRevList IsNot Nothing AndAlso Me.Controlbox IsNot Nothing AndAlso Me.Controlbox.FirmwarePlatformEn = enFirmwarePlatform.LogicDriveFamily Then
        strType += vbNewLine & "==================================================" & vbNewLine
        strType += "Extended Parameter Config Revs.:" & vbNewLine
        strType += "==================================================" & vbNewLine
        ' An empty list still gets the section header, followed by a "no info available:" line.
        If Me.ExtendedParameterConfigRevList.Count > 0 Then
          For Each oDiagnosExtendedRev As clsDiagnosisExtendedParameterConfigRev In Me.ExtendedParameterConfigRevList
            strType += "ConfigRevision: " + vbTab + vbTab + oDiagnosExtendedRev.ConfigRevision + vbNewLine
            strType += "BuildNr: " & vbTab & vbTab & oDiagnosExtendedRev.BuildNr & vbNewLine
            strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
            strType += vbNewLine + vbNewLine
          Next
        Else
          strType += "no info available:" + vbNewLine
          strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
        End If
      End If

      strType += vbNewLine + "Extended control box info:" + vbNewLine
      ' Only the LD report lists the custom name here, because the customer report already used it
      ' as the control box type.
      If bLD AndAlso Me.HasCustomControlboxName Then
        strType += "Custom control box name: " + vbTab + Me.CustomControlboxName + vbNewLine
      End If
      'insert parametrization info here
      If Me.ParametrizationUserInfo.ToString <> "" And Me.ParametrizationDateTimeInfo <> "" Then
        ' Reached only when both user and time are non-empty; if either is empty the report shows
        ' a dash.
        strType = strType + "Parametrization info: " + vbTab + Me.ParametrizationUserInfo.ToString + " at " + Me.ParametrizationDateTimeInfo.ToString + vbNewLine
      Else
        strType = strType + "Parametrization info: " + vbTab + "-" + vbNewLine
      End If


      ' Production data and branding appear only in the LD report.
      If bLD Then
        strType += "Production data: " + vbTab + vbTab + Me.ProductionData + vbNewLine
        strType += "Raw production data: " + vbTab + Me.ProductionRawData + vbNewLine

        ' Shows the enum name and its number; for a value without an enBranding member the name is
        ' just the number, for example -1 prints "-1 (-1)".
        strType += "Branding: " + vbTab + vbTab + Me.BrandingEn.ToString + " (" + CType(Me.BrandingEn, Integer).ToString + ")" + vbNewLine
      End If

      strType += vbNewLine + vbNewLine

      'Faults
      If Me.DiagnosisFaultsDataList IsNot Nothing Then
        ' Printed for both layouts whenever the list exists, with no visibility filter and no
        ' skipping of empty entries, unlike FaultsList.
        strType += "==================================================" + vbNewLine
        strType += "Fault entries:" + vbNewLine
        strType += "==================================================" + vbNewLine

        If Me.DiagnosisFaultsDataList.Count > 0 Then
          For Each oDiagnosFault As clsDiagnosisFaultsData In Me.DiagnosisFaultsDataList
            strType += oDiagnosFault.Name + vbNewLine
            strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
            strType += oDiagnosFault.ParsedData + vbNewLine
            strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
            strType += vbNewLine + vbNewLine
          Next
        Else
          strType += "no info available:" + vbNewLine
          strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
        End If
      End If

      'cbinf
      If Me.DiagnosisCBInfoDataList IsNot Nothing Then
        strType += "==================================================" + vbNewLine
        strType += "Control box info:" + vbNewLine
        strType += "==================================================" + vbNewLine
        ' Tracks whether any entry was printed, so that a list whose entries are all hidden from
        ' the customer still ends with "no info available:".
        Dim bHasDiagnosInfDat As Boolean
        bHasDiagnosInfDat = False
        If Me.DiagnosisCBInfoDataList.Count > 0 Then
          For Each oDiagnosData As clsDiagnosisCBInfoData In Me.DiagnosisCBInfoDataList
            ' Same visibility rule as CBInfoList, with bLD in place of IsLDMember and no ignore
            ' flag; a customer report without a parser prints no info entries.
            Dim bIsVisible As Boolean = bLD

            If Not bLD AndAlso oCBIDInfoParser IsNot Nothing Then
              Dim oCBIDData As IIDElement = oCBIDInfoParser.getControlboxIDDataElement(CType(oDiagnosData.CBInfoID, Communication.enCBIDData))

              If oCBIDData IsNot Nothing Then
                bIsVisible = oCBIDData.IsVisibleByCustomer
              End If
            End If

            If bLD OrElse (Not bLD And bIsVisible) Then
              strType += oDiagnosData.Name + vbNewLine
              strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
              strType += oDiagnosData.ParsedData + vbNewLine
              strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
              strType += vbNewLine + vbNewLine
              bHasDiagnosInfDat = True
            End If
          Next
        Else
          bHasDiagnosInfDat = False
        End If
        If Not bHasDiagnosInfDat Then
          strType += "no info available:" + vbNewLine
          strType += "-----------------------------------------------------------------------------------------------" + vbNewLine
        End If
      End If
      Return strType
    End Function


    Public Overrides Function ToString() As String

      ' The parameterless override produces the LD layout with no parser.
      Return Me.ToString(True)
    End Function

    ''' <summary>
    ''' Writes an "lddiag" element that holds the object's own fields, then the info, fault and
    ''' extended revision lists, then the object's closing tag and the "lddiag" closing tag. The
    ''' list XML is therefore placed after the field XML and before the object's closing tag.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
      Dim stringbuilder As New System.Text.StringBuilder
      stringbuilder.Append(clsXmlHelper.getOpenXmlTag("lddiag"))

      Dim stringbuildercbinfo As New System.Text.StringBuilder
      stringbuildercbinfo.Append(Garrovik.SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Me.DiagnosisCBInfoDataList))
      stringbuildercbinfo.Append(Garrovik.SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Me.DiagnosisFaultsDataList))
      stringbuildercbinfo.Append(Garrovik.SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Me.ExtendedParameterConfigRevList))
      ' The flags passed here differ from those in the child class's toXML, and the closing tag
      ' for this object is appended separately after the list XML.
      stringbuilder.Append(Garrovik.SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsDiagnosisDataFile)(Me, Nothing, Nothing, Nothing, False, False))

      stringbuilder.Append(stringbuildercbinfo.ToString)

      stringbuilder.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsDiagnosisDataFile)))
      stringbuilder.Append(clsXmlHelper.getClosingTag("lddiag"))
      Return stringbuilder.ToString
    End Function

    ''' <summary>
    ''' MemberwiseClone is shallow: the clone shares the lists, byte arrays, SessionData, cached
    ''' control box and FilePath with the original, so changing a shared list through one object
    ''' changes the other.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
      Return Me.MemberwiseClone()
    End Function
  End Class

  ''' <summary>
  ''' One extended config revision row, linked to its diagnosis record through FK_DiagnosisDataID.
  ''' It is listed in the parent's LD report and serialized in the parent's toXML.
  ''' </summary>
  <Serializable()>
  <clsClassDescriptorAttribut(enTableNames.DiagnosisExtendedParameterConfigRev)>
  Public Class clsDiagnosisExtendedParameterConfigRev
    Implements ISerializationInterface

    ''' <summary>
    ''' As in the parent class, this field is never assigned; its attribute declares the link to the
    ''' ID column of the DiagnosisData table.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY,
    "FK_D_DiagnosisDataID", enTableNames.DiagnosisData, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oDiagnosisDataFileID As Object

#Region "Members"
    Private intID As Integer = -1
    Private intFK_D_DiagnosisDataID As Integer = -1
    Private strConfigRevision As String = ""
    ''' <summary>
    ''' Starts at 0 here, unlike the parent's -1, and the parent report prints it for every row
    ''' without a range check.
    ''' </summary>
    Private iBuildNr As Integer = 0
#End Region 'Members

#Region "Properties"
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DiagnosisExtendedParameterConfigRev, True)>
    Public Property ID As Integer
      Get
        Return intID
      End Get
      Set(ByVal value As Integer)
        intID = value
      End Set
    End Property

    ''' <summary>
    ''' Holds the ID of the owning diagnosis record and starts at -1.
    ''' </summary>
    <clsFieldDescriptor("FK_D_DiagnosisDataID", GetType(Integer), -1, True, enTableNames.DiagnosisExtendedParameterConfigRev, True)>
    Public Property FK_DiagnosisDataID As Integer
      Get
        Return intFK_D_DiagnosisDataID
      End Get
      Set(ByVal value As Integer)
        intFK_D_DiagnosisDataID = value
      End Set
    End Property

    ''' <summary>
    ''' Config revision for Logicdrives. Gives information:
    ''' Major.minor.maintenace  major: Changes in parameternames; minor: software changes; maintenance: parameterconfigs.xml changes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("ConfigRevision", GetType(String), "", False, enTableNames.DiagnosisExtendedParameterConfigRev)>
    Public Property ConfigRevision As String
      Get
        Return strConfigRevision
      End Get
      Set(value As String)
        strConfigRevision = value
      End Set
    End Property

    ''' <summary>
    ''' BuildNr for Logicdrives. Gives information:
    ''' firmware version
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.DiagnosisExtendedParameterConfigRev)>
    Public Property BuildNr As Integer
      Get
        Return iBuildNr
      End Get
      Set(value As Integer)
        iBuildNr = value
      End Set
    End Property

#End Region 'Properties

#Region "Functions"
    Public Function toXML() As String Implements ISerializationInterface.toXML
      ' Serializes only this row's fields; it passes True as the last flag, where the parent
      ' passes False and appends its own closing tag.
      Return clsXmlHelper.getXmlStringFromObject(Of clsDiagnosisExtendedParameterConfigRev)(Me, Nothing, Nothing, Nothing, False, True)
    End Function
#End Region 'Functions

  End Class
End Namespace
