' Holds one diagnosis record captured from a control box: info entries, fault entries, memory
' images, revision strings and save and production metadata, stored through field descriptor
' attributes in the DiagnosisData table. SessionData supplies the control box lookup, membership
' and level, and these decide which entries the display lists and reports show. Set SessionData
' before setting FK_ControlboxID or reading Controlbox, CBInfoList or FaultsList, since these use
' it without a Nothing check. The ToString overload can also use it while parsing fault entries.
' ToString writes a text report in an LD or a customer variant, and toXML writes the record and
' its child lists inside an lddiag element.
Imports GarroVik.Tools.Utilities
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Communication
Imports GarroVik.CBCommunicationDataElement

Namespace ObjectData
''' <summary>
''' Serializable lets the object be serialized, and the class descriptor maps its attributed
''' properties to the DiagnosisData table.
''' </summary>
<Serializable()>
<clsClassDescriptor(SQLDBXMLStore.enTableNames.DiagnosisData)>
Public Class clsDiagnosisDataFile
    Implements SQLDBXMLStore.ISerializationInterface
    Implements ICloneable

    ''' <summary>
    ''' The attribute relates the FK_ControlBoxID column to the ID column of the ControlBox table;
    ''' the field is Shared, so this relation belongs to the type, not to any single record.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY,
                          "FK_ControlBoxID",
                          enTableNames.ControlBox,
                          clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation,
                          False,
                          "ID")>
    Shared oFKControlbox As Object


    ''' <summary>
    ''' -1 matches the default declared in the ID field descriptor below.
    ''' </summary>
    Private intID As Integer = -1

    Private intFK_ControlboxID As Integer = -1
    ''' <summary>
    ''' Cached control box, first resolved by the FK_ControlboxID setter and re-resolved by the
    ''' Controlbox getter when the device type no longer matches.
    ''' </summary>
    Private oControlbox As clsControlbox

    ''' <summary>
    ''' Raw info entries; getFaultRelatedIDs, CBInfoList and ToString all read this list.
    ''' </summary>
    Private lstDiagnosisCBInfoDataList As List(Of clsDiagnosisCBInfoData)

    Private lstDiagnosisFaultsDataList As List(Of clsDiagnosisFaultsData)

    ''' <summary>
    ''' All image arrays start empty rather than Nothing, but the setters accept Nothing unchanged.
    ''' </summary>
    Private btarBinaryImage As Byte() = {}
    Private btarAdaptiveImage As Byte() = {}
    Private btarFactoryImage As Byte() = {}
    Private btarLCLImage As Byte() = {}
    Private btarExtendedData As Byte() = {}

    ''' <summary>
    ''' Left as Nothing by the constructors, so ToString skips the extended revision section until a
    ''' list is assigned.
    ''' </summary>
    Private lstExtendedParameterConfigRevList As List(Of clsDiagnosisExtendedParameterConfigRev)

    ''' <summary>
    ''' Raw device type number, interpreted through ControlboxDeviceTypeEnum.
    ''' </summary>
    Private intCBDeviceType As Integer = -1

    Private strFWRevision As String = ""
    Private strConfigRevision As String = ""
    Private strFactoryConfigRevision As String = ""
    Private strAdaptiveConfigRevision As String = ""
    ''' <summary>
    ''' Starts at -1 so the LD report leaves out the BuildNr line until a value of 0 or more is set.
    ''' </summary>
    Private iBuildNr As Integer = -1

    Private strCustomControlboxName As String = ""

    Private strSerialNumber As String = ""
    Private strProductionData As String = ""
    Private strProductionRawData As String = ""

    Private strParametrizationDateTimeInfo As String = ""
    Private strParametrizationUserInfo As String = ""

    ''' <summary>
    ''' The enum and integer forms of the branding are kept equal by the Branding and BrandingEn
    ''' setters.
    ''' </summary>
    Private oBranding As enBranding = CType(-1, enBranding)
    Private intBranding As Integer = -1

    Private strSaveUserInfo As String = ""
    Private strSaveDateTimeInfo As String = ""

    Private strComment As String = ""

    Private strConfigToolVersion As String = ""

    Private strDiagnosisVersion As String = ""

    ''' <summary>
    ''' No field descriptor, so the path is not among the stored columns.
    ''' </summary>
    Private oDiagnosFilePath As Tools.Utilities.SFilePath = Nothing

    Private sProductInfo As String = ""

    Private sDeviceName As String = ""

    ''' <summary>
    ''' The parameterless constructor runs first, so the save stamps are set before SessionData is
    ''' assigned.
    ''' </summary>
    Public Sub New(oSessionData As ISessionData)
        Me.New()
        SessionData = oSessionData
    End Sub

    ''' <summary>
    ''' Every new record is stamped with the current user, local time converted by clsConvert, tool
    ''' version and diagnosis version 1.0.0; a record filled from storage overwrites these through
    ''' the property setters.
    ''' </summary>
    Public Sub New()
        lstDiagnosisCBInfoDataList = New List(Of clsDiagnosisCBInfoData)
        lstDiagnosisFaultsDataList = New List(Of clsDiagnosisFaultsData)
        strSaveUserInfo = clsSysInfo.getUserIdentity()
        strSaveDateTimeInfo = clsConvert.convertLocalDateTimeToGermanCulture(DateAndTime.Now.ToString, False, True)
        strConfigToolVersion = Tools.Utilities.clsSysInfo.getFullAppVersionString
        strDiagnosisVersion = "1.0.0"
    End Sub

    ''' <summary>
    ''' Not persisted; the control box lookup, FaultsList, CBInfoList and fault parsing in ToString
    ''' read membership and level from it.
    ''' </summary>
    Public Property SessionData As ISessionData

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DiagnosisData, True)>
    Public Property ID As Integer
        Set(value As Integer)
            intID = value
        End Set
        Get
            Return intID
        End Get
    End Property

    <clsFieldDescriptor("ProductInfo", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property ProductInfo As String
        Set(value As String)
            sProductInfo = value
        End Set
        Get
            Return sProductInfo
        End Get
    End Property

    <clsFieldDescriptor("DeviceName", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property DeviceName As String
        Set(value As String)
            sDeviceName = value
        End Set
        Get
            Return sDeviceName
        End Get
    End Property


    <clsFieldDescriptor("DiagnosisVersion", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property DiagnosisVersion As String
        Set(value As String)
            strDiagnosisVersion = value
        End Set
        Get
            Return strDiagnosisVersion
        End Get
    End Property

    ''' <summary>
    ''' Setting this looks up the control box at once, so SessionData must already be assigned, and
    ''' ControlboxDeviceType should already hold its value for the fallback lookup to use it.
    ''' </summary>
    <clsFieldDescriptor("FK_ControlboxID", GetType(Integer), -1, False, enTableNames.DiagnosisData, True)>
    Public Property FK_ControlboxID As Integer
        Set(value As Integer)
            intFK_ControlboxID = value

            ' First lookup is by the key just stored.
            oControlbox = SessionData.getControlbox(FK_ControlboxID, True)

            ' The double negation means "if no control box was found by key"; the fallback then
            ' looks up by device type, which is Unknown while the type is still -1.
            If Not (oControlbox IsNot Nothing) Then
                oControlbox = SessionData.getControlbox(ControlboxDeviceTypeEnum, False)
            End If

        End Set
        Get
            Return intFK_ControlboxID
        End Get
    End Property

    ''' <summary>
    ''' Resolves lazily: if nothing is cached, or the cached box's DeviceTypeEn differs from the
    ''' current device type, the box is looked up again by type. Changing ControlboxDeviceType after
    ''' FK_ControlboxID therefore replaces the key-based box on the next read.
    ''' </summary>
    Public ReadOnly Property Controlbox As clsControlbox
        Get
            If oControlbox Is Nothing Then
                oControlbox = SessionData.getControlbox(ControlboxDeviceTypeEnum, False)
            Else
                If oControlbox.DeviceTypeEn <> ControlboxDeviceTypeEnum Then
                    oControlbox = SessionData.getControlbox(ControlboxDeviceTypeEnum, False)
                End If
            End If

            Return oControlbox
        End Get
    End Property


    ''' <summary>
    ''' The setter accepts Nothing, but getFaultRelatedIDs loops over this list without a Nothing
    ''' check, so FaultsList needs a list here.
    ''' </summary>
    Public Property DiagnosisCBInfoDataList As List(Of clsDiagnosisCBInfoData)
        Get
            Return lstDiagnosisCBInfoDataList
        End Get
        Set(value As List(Of clsDiagnosisCBInfoData))
            lstDiagnosisCBInfoDataList = value
        End Set
    End Property


    ''' <summary>
    ''' Scans all info entries for the logged-fault counter and the operation time. If an ID occurs
    ''' more than once, the last match wins. The counter uses the first 2 raw bytes and the time the
    ''' first 4, converted by clsConvert with the same False flag.
    ''' </summary>
    Public Sub getFaultRelatedIDs(ByRef iLoggedFaultsSinceClear As Integer, ByRef uiOperationTimeInSeconds As UInt32)

        Dim oLoggedFaultsSinceClear As clsDiagnosisCBInfoData = Nothing
        Dim oOperationTime As clsDiagnosisCBInfoData = Nothing

        For Each oCBInfoData As clsDiagnosisCBInfoData In DiagnosisCBInfoDataList
            If oCBInfoData.CBInfoID = CInt(enCBIDData.Device_LoggedFaultsSinceClear) Then
                oLoggedFaultsSinceClear = oCBInfoData
            ElseIf oCBInfoData.CBInfoID = CInt(enCBIDData.Device_OperationTimeInSeconds) Then
                oOperationTime = oCBInfoData
            End If
        Next

        ' Both outputs are reset first, so a missing entry, or raw data shorter than 2 or 4 bytes,
        ' yields 0 rather than the caller's old value.
        iLoggedFaultsSinceClear = 0
        uiOperationTimeInSeconds = 0

        If (oLoggedFaultsSinceClear IsNot Nothing) AndAlso (oLoggedFaultsSinceClear.RawData.Length >= 2) Then
            iLoggedFaultsSinceClear = clsConvert.convertByteArray2UInt16(oLoggedFaultsSinceClear.RawData, 0, 2, False)
        End If

        If (oOperationTime IsNot Nothing) AndAlso (oOperationTime.RawData.Length >= 4) Then
            uiOperationTimeInSeconds = clsConvert.convertByteArray2UInt32(oOperationTime.RawData, 0, 4, False)
        End If

    End Sub


    ''' <summary>
    ''' Default indexed property that converts each stored info entry into a display element through
    ''' the given parser. LD members get every entry. Other users get an entry only when the parser
    ''' knows its ID and marks it customer-visible, unless bIgnoreSecurity is True. A Nothing list
    ''' gives an empty result.
    ''' </summary>
    Default Public ReadOnly Property CBInfoList(oCBIDInfoParser As clsCBIDDataAbstract,
                                        Optional bIgnoreSecurity As Boolean = False) As List(Of IDataElement)
        Get
            Dim lstReturn As New List(Of IDataElement)
            Dim bIsLDMember As Boolean = SessionData.IsLDMember

            If (DiagnosisCBInfoDataList IsNot Nothing) AndAlso (DiagnosisCBInfoDataList.Count >= 0) Then
                For Each oCBInfoData As clsDiagnosisCBInfoData In DiagnosisCBInfoDataList

                    ' Starts as the membership flag, so for a non-member with no parser, or an ID
                    ' the parser does not know, the entry stays hidden.
                    Dim bIsVisible As Boolean = bIsLDMember

                    If bIsLDMember = False Then

                        If oCBIDInfoParser IsNot Nothing Then
                            Dim IIDInfo As IIDElement = oCBIDInfoParser.getControlboxIDDataElement(CType(oCBInfoData.CBInfoID, enCBIDData))

                            If (IIDInfo IsNot Nothing) Then
                                bIsVisible = IIDInfo.IsVisibleByCustomer
                            End If
                        End If

                    End If

                    ' Because bIsVisible starts as bIsLDMember, this reduces to bIgnoreSecurity Or
                    ' bIsVisible; for example, a non-member whose parser element has
                    ' IsVisibleByCustomer False gets the entry only when bIgnoreSecurity is True.
                    If (bIgnoreSecurity = True) Or (bIsLDMember = True) Or ((bIsLDMember = False) And (bIsVisible = True)) Then
                        lstReturn.Add(CType(oCBInfoData.transferDiagnosisCBIDInfo2CBIDInfo(oCBIDInfoParser), IDataElement))
                    End If

                Next
            End If

            Return lstReturn

        End Get
    End Property

    Public Property DiagnosisFaultsDataList As List(Of clsDiagnosisFaultsData)
        Get
            Return lstDiagnosisFaultsDataList
        End Get
        Set(value As List(Of clsDiagnosisFaultsData))
            lstDiagnosisFaultsDataList = value
        End Set
    End Property


    ''' <summary>
    ''' Converts stored fault entries into display elements. The fault counter, operation time and
    ''' one visibility flag are computed once and handed to every entry's transfer, together with
    ''' the control box firmware platform read through Controlbox.
    ''' </summary>
    Public ReadOnly Property FaultsList(oFaultEntryParser As clsFaultEntryAbstract) As List(Of IDataElement)
        Get
            Dim lstReturn As New List(Of IDataElement)
            Dim bIsVisible As Boolean = False
            Dim iLoggedFaultsSinceClear As Integer = 0
            Dim uiOperationTimeInSeconds As UInteger = 0


            ' Reads the info list, so DiagnosisCBInfoDataList must not be Nothing here.
            getFaultRelatedIDs(iLoggedFaultsSinceClear, uiOperationTimeInSeconds)

            ' The detail flag is True only for LD members at level 3 or above; for example, a
            ' member at level 2 gets False, the same as a customer.
            bIsVisible = SessionData.IsLDMember

            If bIsVisible = True Then
                If SessionData.getLDLevel() < 3 Then
                    bIsVisible = False
                End If
            End If

            If (DiagnosisFaultsDataList IsNot Nothing) AndAlso (DiagnosisFaultsDataList.Count >= 0) Then

                For Each oFaultEntry As clsDiagnosisFaultsData In DiagnosisFaultsDataList

                    ' An entry is skipped only when it has no raw data and its number equals
                    ' enCBIDData.Undefined; an entry that fails only one of the two tests is still
                    ' converted.
                    If ((oFaultEntry.RawData Is Nothing) OrElse (oFaultEntry.RawData.Length = 0)) And (oFaultEntry.FaultEntryNum = CInt(enCBIDData.Undefined)) Then
                        Continue For
                    End If

                    ' Controlbox is read on every pass, so the getter may re-resolve the box
                    ' during the loop if the device type changed.
                    lstReturn.Add(CType(oFaultEntry.transferDiagnosisFault2FaultEntry(Controlbox.FirmwarePlatformEn, oFaultEntryParser, iLoggedFaultsSinceClear, uiOperationTimeInSeconds, bIsVisible), IDataElement))
                Next
            End If

            Return lstReturn
        End Get
    End Property

    <clsFieldDescriptor("BinaryImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData, False)>
    Public Property BinaryImage As Byte()
        Set(value As Byte())
            btarBinaryImage = value
        End Set
        Get
            Return btarBinaryImage
        End Get
    End Property

    <clsFieldDescriptor("AdaptiveImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData, False)>
    Public Property AdaptiveImage As Byte()
        Set(value As Byte())
            btarAdaptiveImage = value
        End Set
        Get
            Return btarAdaptiveImage
        End Get
    End Property

    <clsFieldDescriptor("FactoryImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData, False)>
    Public Property FactoryImage As Byte()
        Set(value As Byte())
            btarFactoryImage = value
        End Set
        Get
            Return btarFactoryImage
        End Get
    End Property

    <clsFieldDescriptor("BinaryLCLImage", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData, False)>
    Public Property BinaryLCLImage As Byte()
        Set(value As Byte())
            btarLCLImage = value
        End Set
        Get
            Return btarLCLImage
        End Get
    End Property



    ''' <summary>
    ''' Stored in the FK_Controlbox_Type column; this value drives ControlboxDeviceTypeEnum,
    ''' ControlboxDeviceClassTypeEnum and the type-based control box lookups.
    ''' </summary>
    <clsFieldDescriptor("FK_Controlbox_Type", GetType(Integer), -1, False, enTableNames.DiagnosisData, False)>
    Public Property ControlboxDeviceType As Integer
        Set(value As Integer)
            intCBDeviceType = value
        End Set
        Get
            Return intCBDeviceType
        End Get
    End Property

    ''' <summary>
    ''' Any value not defined in Global.GarroVik.Communication.Base.DataTypes.EDevice maps to Unknown, including the initial -1.
    ''' </summary>
    Public ReadOnly Property ControlboxDeviceTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDevice
        Get
            If [Enum].IsDefined(GetType(Global.GarroVik.Communication.Base.DataTypes.EDevice), intCBDeviceType) Then
                Return CType(intCBDeviceType, Global.GarroVik.Communication.Base.DataTypes.EDevice)
            Else
                Return Global.GarroVik.Communication.Base.DataTypes.EDevice.Unknown
            End If
        End Get
    End Property


    ''' <summary>
    ''' Recomputed on every read from the device type enum, so an undefined type is classified as
    ''' whatever class the Unknown type maps to.
    ''' </summary>
    Public ReadOnly Property ControlboxDeviceClassTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDeviceClasses
        Get
            Return Global.GarroVik.Communication.Base.CB.ControlBox.GetDeviceTypeClassEnum(Me.ControlboxDeviceTypeEnum)
        End Get
    End Property

    <clsFieldDescriptor("FWRevision", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property FWRevision As String
        Set(value As String)
            strFWRevision = value
        End Set
        Get
            Return strFWRevision
        End Get
    End Property

    ''' <summary>
    ''' Prefers ConfigRevision parsed to three fields. When it is empty, Nothing or fails to parse,
    ''' the firmware revision is first cut to two fields with Version.ToString(2) and then parsed
    ''' again to three. Parsing in the fallback is not guarded, so an unparseable FWRevision raises
    ''' from this getter.
    ''' </summary>
    Public ReadOnly Property Revision As String
        Get
            If (Me.ConfigRevision IsNot Nothing) AndAlso ConfigRevision <> "" Then
                Try
                    Return clsConvert.getParsedVersion(ConfigRevision, 3).ToString(3)
                Catch ex As Exception
                    Return clsConvert.getParsedVersion(clsConvert.getParsedVersion(FWRevision, 2).ToString(2), 3).ToString(3)
                End Try
            Else
                Return clsConvert.getParsedVersion(clsConvert.getParsedVersion(FWRevision, 2).ToString(2), 3).ToString(3)
            End If
        End Get
    End Property

    <clsFieldDescriptor("ConfigRevision", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property ConfigRevision As String
        Set(value As String)
            strConfigRevision = value
        End Set
        Get
            Return strConfigRevision
        End Get
    End Property

    ''' <summary>
    ''' The descriptor default is 0, but new objects start at -1.
    ''' </summary>
    <clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.DiagnosisData, False)>
    Public Property BuildNr As Integer
        Set(value As Integer)
            iBuildNr = value
        End Set
        Get
            Return iBuildNr
        End Get
    End Property

    <clsFieldDescriptor("AdaptiveConfigRevision", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property AdaptiveConfigRevision As String
        Set(value As String)
            strAdaptiveConfigRevision = value
        End Set
        Get
            Return strAdaptiveConfigRevision
        End Get
    End Property

    <clsFieldDescriptor("FactoryConfigRevision", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property FactoryConfigRevision As String
        Set(value As String)
            strFactoryConfigRevision = value
        End Set
        Get
            Return strFactoryConfigRevision
        End Get
    End Property

    Public Property ExtendedParameterConfigRevList As List(Of clsDiagnosisExtendedParameterConfigRev)
        Get
            Return lstExtendedParameterConfigRevList
        End Get
        Set(value As List(Of clsDiagnosisExtendedParameterConfigRev))
            lstExtendedParameterConfigRevList = value
        End Set
    End Property

    ''' <summary>
    ''' Whitespace-only names count as no name; the field is never Nothing because the setter maps
    ''' Nothing to an empty string.
    ''' </summary>
    Public ReadOnly Property HasCustomControlboxName As Boolean
        Get
            Return (strCustomControlboxName.Trim <> "")
        End Get
    End Property

    ''' <summary>
    ''' Stored in the CustomStationID column. Text from a device may be padded with null characters,
    ''' so only the text before the first null is kept; for example, "Press1" followed by two nulls
    ''' and "xyz" is stored as "Press1". Nothing becomes an empty string.
    ''' </summary>
    <clsFieldDescriptor("CustomStationID", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property CustomControlboxName As String
        Set(value As String)
            If value Is Nothing Then
                strCustomControlboxName = ""
            Else
                If value.Contains(vbNullChar) Then
                    Dim tokens() As String = value.Split(Convert.ToChar(vbNullChar))
                    If (tokens IsNot Nothing) AndAlso (tokens.Count >= 1) Then
                        strCustomControlboxName = tokens(0)
                    Else
                        strCustomControlboxName = value.Replace(vbNullChar, "")
                    End If
                Else
                    strCustomControlboxName = value.Replace(vbNullChar, "")
                End If
            End If
        End Set
        Get
            Return strCustomControlboxName
        End Get
    End Property


    <clsFieldDescriptor("ParametrizationDateTimeInfo", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property ParametrizationDateTimeInfo As String
        Set(value As String)
            strParametrizationDateTimeInfo = value
        End Set
        Get
            Return strParametrizationDateTimeInfo
        End Get
    End Property

    <clsFieldDescriptor("ParametrizationUserInfo", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property ParametrizationUserInfo As String
        Set(value As String)
            strParametrizationUserInfo = value
        End Set
        Get
            Return strParametrizationUserInfo
        End Get
    End Property

    <clsFieldDescriptor("SerialNumber", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property SerialNumber As String
        Set(value As String)
            strSerialNumber = value
        End Set
        Get
            Return strSerialNumber
        End Get
    End Property

    <clsFieldDescriptor("ProductionData", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property ProductionData As String
        Set(value As String)
            strProductionData = value
        End Set
        Get
            Return strProductionData
        End Get
    End Property

    <clsFieldDescriptor("ProductionRawData", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property ProductionRawData As String
        Set(value As String)
            strProductionRawData = value
        End Set
        Get
            Return strProductionRawData
        End Get
    End Property

    ''' <summary>
    ''' The descriptor default is 0, but new objects start at -1.
    ''' </summary>
    <clsFieldDescriptor("Branding", GetType(Integer), 0, False, enTableNames.DiagnosisData, False)>
    Public Property Branding As Integer
        Set(value As Integer)
            intBranding = value

            ' The inequality checks here and in BrandingEn stop the two setters from calling each
            ' other endlessly. For example, setting Branding to 2 from -1 sets BrandingEn, which
            ' finds Branding already 2 and stops. CType does not reject values outside the enum.
            If CInt(Me.BrandingEn) <> value Then
                Me.BrandingEn = CType(value, enBranding)
            End If
        End Set
        Get
            Return intBranding
        End Get
    End Property

    Public Property BrandingEn As enBranding
        Set(value As enBranding)
            oBranding = value
            If Me.Branding <> CInt(value) Then
                Me.Branding = CInt(value)
            End If
        End Set
        Get
            Return oBranding
        End Get
    End Property

    <clsFieldDescriptor("SaveUserInfo", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property SaveUserInfo As String
        Set(value As String)
            strSaveUserInfo = value
        End Set
        Get
            Return strSaveUserInfo
        End Get
    End Property

    <clsFieldDescriptor("SaveDateTimeInfo", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property SaveDateTimeInfo As String
        Set(value As String)
            strSaveDateTimeInfo = value
        End Set
        Get
            Return strSaveDateTimeInfo
        End Get
    End Property

    Public Property FilePath As Tools.Utilities.SFilePath
        Set(value As Tools.Utilities.SFilePath)
            oDiagnosFilePath = value
        End Set
        Get
            Return oDiagnosFilePath
        End Get
    End Property

    <clsFieldDescriptor("Comment", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property Comment As String
        Set(value As String)
            strComment = value
        End Set
        Get
            Return strComment
        End Get
    End Property

    <clsFieldDescriptor("ConfigToolVersion", GetType(String), "", False, enTableNames.DiagnosisData, False)>
    Public Property ConfigToolVersion As String
        Set(value As String)
            strConfigToolVersion = value
        End Set
        Get
            Return strConfigToolVersion
        End Get
    End Property

    <clsFieldDescriptor("ExtendedData", GetType(Byte()), Nothing, False, enTableNames.DiagnosisData, False)>
    Public Property ExtendedData As Byte()
        Set(value As Byte())
            btarExtendedData = value
        End Set
        Get
            Return btarExtendedData
        End Get
    End Property

    ''' <summary>
    ''' Builds a plain text report. With bLD True it adds internal fields such as raw revisions,
    ''' production data and branding, and every control box info entry. Otherwise it shows a parsed
    ''' firmware version and only customer-visible info entries. Entries not yet parsed are parsed
    ''' here, and their ParsedData keeps that result for later calls.
    ''' </summary>
    Public Overloads Function ToString(bLD As Boolean, Optional oCBIDInfoParser As clsCBIDDataAbstract = Nothing, Optional oFaultEntryParser As clsFaultEntryAbstract = Nothing) As String
        Dim strReturn As String
        Dim bIsLDMember As Boolean = False

        strReturn = ""

        strReturn += "==================================================" & vbNewLine
        strReturn += "Diagnosis file report:" & vbNewLine
        strReturn += "==================================================" & vbNewLine
        strReturn += vbNewLine

        strReturn += "Report generated by: " & vbTab & SaveUserInfo & vbNewLine
        strReturn += "Report generated at: " & vbTab & SaveDateTimeInfo & vbNewLine
        strReturn += "Used ConfigTool revision: " & vbTab & ConfigToolVersion & vbNewLine

        ' Only LD reports for boxes of an undefined type show the raw type number and the control
        ' box key.
        If (bLD = True) And (Me.ControlboxDeviceTypeEnum = Global.GarroVik.Communication.Base.DataTypes.EDevice.Unknown) Then
            strReturn += "Control box type: " & vbTab & vbTab & Me.ControlboxDeviceTypeEnum.ToString & " (Type = " & Me.ControlboxDeviceType & "/FK = " & Me.FK_ControlboxID & ")" & vbNewLine
        Else

            ' Only customer reports replace the type with the custom name; LD reports show the
            ' enum name here and list the custom name further down.
            If (bLD = False) AndAlso (Me.HasCustomControlboxName = True) Then
                strReturn += "Control box type: " & vbTab & vbTab & Me.CustomControlboxName.ToString & vbNewLine
            Else
                strReturn += "Control box type: " & vbTab & vbTab & Me.ControlboxDeviceTypeEnum.ToString & vbNewLine
            End If
        End If

        If bLD = True Then

            strReturn += "Firmware: " & vbTab & vbTab & Me.FWRevision & vbNewLine

            If Me.ProductInfo <> "" Then
                strReturn += "ProductInfo: " & vbTab & vbTab & Me.ProductInfo & vbNewLine
            End If


            strReturn += "ConfigRevision: " & vbTab & vbTab & Me.ConfigRevision & vbNewLine
            ' The -1 start value keeps this line out until a real build number is set.
            If Me.BuildNr >= 0 Then strReturn += "BuildNr: " & vbTab & vbTab & vbTab & Me.BuildNr & vbNewLine
            If Me.FactoryConfigRevision <> "" Then strReturn += "FactoryConfigRevision: " & vbTab & Me.FactoryConfigRevision & vbNewLine
            If Me.AdaptiveConfigRevision <> "" Then strReturn += "AdaptiveConfigRevision: " & vbTab & Me.AdaptiveConfigRevision & vbNewLine
        Else

            Dim FWVersion As Version

            ' A firmware string that fails to parse is ignored, so the customer report simply has
            ' no firmware line.
            Try
                FWVersion = clsConvert.getParsedVersion(Me.FWRevision, 3)
                strReturn += "Firmware: " & vbTab & vbTab & FWVersion.ToString(3) & vbNewLine
            Catch ex As Exception

            End Try

        End If

        ' This section appears only for LD reports on the LOGICdrive firmware platform. A Nothing list
        ' skips it completely, while an empty list prints "no info available".
        If (bLD = True And (Me.ExtendedParameterConfigRevList IsNot Nothing)) Then

            ' Read through the Controlbox getter, so this may trigger a type-based lookup through
            ' SessionData.
            If (Me.Controlbox IsNot Nothing) AndAlso (Me.Controlbox.FirmwarePlatformEn = enFirmwarePlatform.LogicDriveFamily) Then
                strReturn += vbNewLine
                strReturn += "==================================================" & vbNewLine
                strReturn += "Extended Parameter Config Revs.:" & vbNewLine
                strReturn += "==================================================" & vbNewLine

                If Me.ExtendedParameterConfigRevList.Count > 0 Then
                    For Each oInfo As clsDiagnosisExtendedParameterConfigRev In Me.ExtendedParameterConfigRevList
                        strReturn += "ConfigRevision: " & vbTab & vbTab & oInfo.ConfigRevision & vbNewLine
                        strReturn += "BuildNr: " & vbTab & vbTab & oInfo.BuildNr & vbNewLine
                        strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
                        strReturn += vbNewLine
                        strReturn += vbNewLine
                    Next
                Else
                    strReturn += "no info available:" & vbNewLine
                    strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
                End If
            End If
        End If

        strReturn += vbNewLine
        strReturn += "Extended control box info:" & vbNewLine

        If (bLD = True) AndAlso (Me.HasCustomControlboxName = True) Then
            strReturn += "Custom control box name: " & vbTab & Me.CustomControlboxName & vbNewLine
        End If

        ' Both the user and the time must be present; otherwise a dash is printed.
        If ((Me.ParametrizationUserInfo.ToString <> "") And (Me.ParametrizationDateTimeInfo <> "")) Then
            strReturn += "Parametrization info: " & vbTab & Me.ParametrizationUserInfo.ToString & " at " & Me.ParametrizationDateTimeInfo.ToString & vbNewLine
        Else
            strReturn += "Parametrization info: " & vbTab & "-" & vbNewLine
        End If


        If bLD = True Then
            strReturn += "Production data: " & vbTab & vbTab & Me.ProductionData & vbNewLine
            strReturn += "Raw production data: " & vbTab & Me.ProductionRawData & vbNewLine


            ' An enum value without a name prints as its number, so the initial branding appears
            ' as "-1 (-1)".
            strReturn += "Branding: " & vbTab & vbTab & Me.BrandingEn.ToString & " (" & CInt(Me.BrandingEn) & ")" & vbNewLine
        End If

        strReturn += vbNewLine
        strReturn += vbNewLine

        ' A Nothing list leaves out the whole fault section, while an empty list prints "no info
        ' available".
        If (DiagnosisFaultsDataList IsNot Nothing) Then
            strReturn += "==================================================" & vbNewLine
            strReturn += "Fault entries:" & vbNewLine
            strReturn += "==================================================" & vbNewLine
            If DiagnosisFaultsDataList.Count > 0 Then
                For Each oFaultData As clsDiagnosisFaultsData In DiagnosisFaultsDataList

                    ' Only unparsed entries are parsed, so text cached by an earlier call, even
                    ' with another parser or level, is reused as is.
                    If oFaultData.ParsedData = "" Then
                        ' The detail level comes from the session (LD member at level 3 or above),
                        ' not from bLD, so an LD report run by a customer session still parses
                        ' without detail.
                        bIsLDMember = SessionData.IsLDMember

                        If bIsLDMember = True Then
                            If SessionData.getLDLevel() < 3 Then
                                bIsLDMember = False
                            End If
                        End If
                        oFaultData.parseRawData(Me.Controlbox.FirmwarePlatformEn, oFaultEntryParser, bIsLDMember)
                    End If

                    ' Entries that still have no parsed text after parsing are left out of the
                    ' report.
                    If oFaultData.ParsedData <> "" Then
                        strReturn += oFaultData.Name & vbNewLine
                        strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
                        strReturn += oFaultData.ParsedData & vbNewLine
                        strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
                        strReturn += vbNewLine
                        strReturn += vbNewLine
                    End If
                Next
            Else
                strReturn += "no info available:" & vbNewLine
                strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
            End If
        End If

        If (DiagnosisCBInfoDataList IsNot Nothing) Then
            strReturn += "==================================================" & vbNewLine
            strReturn += "Control box info:" & vbNewLine
            strReturn += "==================================================" & vbNewLine
            Dim bInfoFound As Boolean = False

            If DiagnosisCBInfoDataList.Count > 0 Then

                For Each oCBInfoData As clsDiagnosisCBInfoData In DiagnosisCBInfoDataList

                    ' Parsed once and cached in the entry, like the fault entries above.
                    If oCBInfoData.ParsedData = "" Then
                        oCBInfoData.parseRawData(oCBIDInfoParser)
                    End If

                    If oCBInfoData.ParsedData <> "" Then


                        ' Same visibility rule as CBInfoList, but driven by the bLD argument
                        ' instead of session membership: with bLD False and no parser, every entry
                        ' is hidden.
                        Dim bIsVisible As Boolean = bLD

                        If bLD = False Then
                            If oCBIDInfoParser IsNot Nothing Then
                                Dim IIDInfo As IIDElement = oCBIDInfoParser.getControlboxIDDataElement(CType(oCBInfoData.CBInfoID, enCBIDData))

                                If (IIDInfo IsNot Nothing) Then
                                    bIsVisible = IIDInfo.IsVisibleByCustomer
                                End If
                            End If
                        End If

                        ' Since bIsVisible starts as bLD, this reduces to bIsVisible.
                        If (bLD = True) OrElse ((bLD = False) And (bIsVisible = True)) Then
                            strReturn += oCBInfoData.Name & vbNewLine
                            strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
                            strReturn += oCBInfoData.ParsedData & vbNewLine
                            strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
                            strReturn += vbNewLine
                            strReturn += vbNewLine
                            bInfoFound = True
                        End If

                    End If


                Next
            Else
                bInfoFound = False
            End If

            ' Also printed when the list has entries but none were parsed to text or visible in a
            ' customer report.
            If (bInfoFound = False) Then
                strReturn += "no info available:" & vbNewLine
                strReturn += "-----------------------------------------------------------------------------------------------" & vbNewLine
            End If

        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' The default text is the LD report without parsers, so unparsed entries are handed a Nothing
    ''' parser.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ToString(True, Nothing, Nothing)
    End Function


    ''' <summary>
    ''' The lists are written into a separate builder, then placed after the object's own XML and
    ''' before its separately written closing tag, so they appear inside the record's element. The
    ''' whole result is wrapped in an lddiag element.
    ''' </summary>
    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML

        Dim strBuilder As New System.Text.StringBuilder
        strBuilder.Append(clsXmlHelper.getOpenXmlTag("lddiag"))

        Dim strTmpBuilder As New System.Text.StringBuilder

        strTmpBuilder.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDiagnosisCBInfoData)(Me.DiagnosisCBInfoDataList))

        strTmpBuilder.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDiagnosisFaultsData)(Me.DiagnosisFaultsDataList))

        strTmpBuilder.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDiagnosisExtendedParameterConfigRev)(Me.ExtendedParameterConfigRevList))


        strBuilder.Append(clsXmlHelper.getXmlStringFromObject(Of clsDiagnosisDataFile)(Me, Nothing, Nothing, Nothing, False, False))
        strBuilder.Append(strTmpBuilder.ToString)

        strBuilder.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsDiagnosisDataFile)))

        strBuilder.Append(clsXmlHelper.getClosingTag("lddiag"))

        Return strBuilder.ToString

    End Function

    ''' <summary>
    ''' MemberwiseClone is shallow: the clone shares the lists, byte arrays, SessionData and cached
    ''' control box with the original, so changing a list through one changes it for both.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function

End Class
End Namespace
