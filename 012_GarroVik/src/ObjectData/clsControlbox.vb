Option Strict On
Option Explicit On

Imports System.Math
Imports Garrovik.SQLDBXMLStore
Imports System.Text
Imports Garrovik.Tools.Utilities
Imports System.Windows.Forms
Imports Garrovik.Communication

Namespace ObjectData
''' <summary>
''' Holds one controlbox record together with the firmware, custom branding names and PC parameter
''' groups attached to it. Properties carrying clsFieldDescriptor name a field of
''' enTableNames.ControlBox. The enum views, session data and lists carry no descriptor and are
''' filled by callers through the setters and add methods.
''' </summary>
<Serializable(), clsClassDescriptorAttribut(enTableNames.ControlBox)>
Public Class clsControlbox
    Implements ISerializationInterface
    Implements ICloneable

#Region "Private Member"
    Private intID As Integer
    Private intEpromImageSize As Integer
    Private strDescription As String
    Private strInfo As String
    Private strName As String
    ''' <summary>
    ''' Enum twin of intFK_CBDeviceType. The two stay equal only when written through DeviceType or
    ''' DeviceTypeEn; assigning either field directly lets them drift apart.
    ''' </summary>
    Private oCBDeviceType As Global.GarroVik.Communication.Base.DataTypes.EDevice
    Private intFK_CBDeviceType As Integer
    ''' <summary>
    ''' Enum twin of intFK_FirmwarePlatformType, kept in step only through the FirmwarePlatform and
    ''' FirmwarePlatformEn setters. Its value decides which branch setAllFirmwareListInterlock
    ''' takes.
    ''' </summary>
    Private oFirmwarePlatform As enFirmwarePlatform = enFirmwarePlatform.Unknown
    Private intFK_FirmwarePlatformType As Integer
    Private intOrder As Integer
    Private strSecVisible As String
    ''' <summary>
    ''' Comma-split copy of strSecVisible, rebuilt by the SecVisible setter. It is Nothing until
    ''' SecVisible has been assigned, and both IsVisible properties search it.
    ''' </summary>
    Private strarSecVisible() As String
    ''' <summary>
    ''' Defaults to True, so toXML writes the controlbox unless ConfigExport is switched off.
    ''' </summary>
    Private bExport As Boolean = True
    Private intFK_P_ViewID As Integer
    Private oFirmware As clsFirmware
    ''' <summary>
    ''' Starts as an empty list, so addFirmware and the getLatest methods work before any firmware
    ''' is loaded. clearFirmwareList and the FirmwareList setter replace the instance rather than
    ''' emptying it.
    ''' </summary>
    Private lstFirmware As New List(Of clsFirmware)
    ''' <summary>
    ''' Stays empty until setAllFirmwareListInterlock runs. On platforms other than LogicDriveFamily
    ''' it is then the same object as lstFirmware.
    ''' </summary>
    Private lstAllFirmware As New List(Of clsFirmware)
    ''' <summary>
    ''' Keyed by the ConfigRevisionVersion of each interlock chain's base. Each value holds every
    ''' chain built on that base, one after another, endpoint first.
    ''' </summary>
    Private dictFWInterlockFirmware As New Dictionary(Of System.Version, List(Of clsFirmware))
    Private lstCustomControlboxNames As New List(Of clsControlboxCustomName)
    ''' <summary>
    ''' This list and the two below stay Nothing until setPCParameterGroupList is called, so their
    ''' getters return Nothing before then.
    ''' </summary>
    Private lstPCParameterGroup As List(Of clsPCParameterGroup)
    Private lstPCParameterGroupGlobal As List(Of clsPCParameterGroup)
    Private lstPCParameterGroupLocal As List(Of clsPCParameterGroup)
    ''' <summary>
    ''' Only stored and returned by DependenciesLoaded; nothing in this class reads it.
    ''' </summary>
    Private bDependenciesLoaded As Boolean = False

    ''' <summary>
    ''' Must be set before IsVisible, BrandingForDisplay, getControlboxInfo() without arguments or
    ''' ToString is used, because each of these reads it without a Nothing check.
    ''' </summary>
    Private _SessionData As ISessionData
#End Region

#Region "Public Properties"
    Public Property SessionData As ISessionData
        Get
            Return _SessionData
        End Get
        Set(value As ISessionData)
            _SessionData = value
        End Set
    End Property

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.ControlBox, True)>
    Public Property ID As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            intID = value
        End Set
    End Property

    <clsFieldDescriptor("EpromImageSize", GetType(Integer), 0, False, enTableNames.ControlBox)>
    Public Property EpromImageSize As Integer
        Get
            Return intEpromImageSize
        End Get
        Set(value As Integer)
            intEpromImageSize = value
        End Set
    End Property

    ''' <summary>
    ''' The integer form carries the field descriptor. DeviceTypeEn is the enum view of the same
    ''' value and has no descriptor of its own.
    ''' </summary>
    <clsFieldDescriptor("FK_Controlbox_Type", GetType(Integer), 0, False, enTableNames.ControlBox)>
    Public Property DeviceType As Integer
        Get
            Return intFK_CBDeviceType
        End Get
        Set(value As Integer)
            intFK_CBDeviceType = value
            ' The two setters call each other; the equality checks end the mutual calls after one
            ' round trip.
            If Not (CType(DeviceTypeEn, Integer) = value) Then
                ' Worked trace: DeviceType = 5 stores 5 and sees DeviceTypeEn at 0, so it sets
                ' DeviceTypeEn to 5. That setter stores 5 and finds DeviceType already 5, so the
                ' recursion stops.
                DeviceTypeEn = CType(value, Global.GarroVik.Communication.Base.DataTypes.EDevice)
            End If
        End Set
    End Property

    Public Property DeviceTypeEn As Global.GarroVik.Communication.Base.DataTypes.EDevice
        Get
            Return oCBDeviceType
        End Get
        Set(value As Global.GarroVik.Communication.Base.DataTypes.EDevice)
            oCBDeviceType = value
            If Not (DeviceType = CType(value, Integer)) Then
                DeviceType = CType(value, Integer)
            End If
        End Set
    End Property

    <clsFieldDescriptor("FK_C_FirmwarePlatform_Type", GetType(Integer), 0, False, enTableNames.ControlBox)>
    Public Property FirmwarePlatform As Integer
        Get
            Return intFK_FirmwarePlatformType
        End Get
        Set(value As Integer)
            intFK_FirmwarePlatformType = value
            ' Same round-trip guard as DeviceType/DeviceTypeEn.
            If Not (CType(FirmwarePlatformEn, Integer) = value) Then
                FirmwarePlatformEn = CType(value, enFirmwarePlatform)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reading this rather than the integer is what setAllFirmwareListInterlock uses to pick the
    ''' LogicDriveFamily branch.
    ''' </summary>
    Public Property FirmwarePlatformEn As enFirmwarePlatform
        Get
            Return oFirmwarePlatform
        End Get
        Set(value As enFirmwarePlatform)
            oFirmwarePlatform = value
            If Not (FirmwarePlatform = CType(value, Integer)) Then
                FirmwarePlatform = CType(value, Integer)
            End If
        End Set
    End Property

    <clsFieldDescriptor("CB_Description", GetType(String), "", False, enTableNames.ControlBox)>
    Public Property Description As String
        Get
            Return strDescription
        End Get
        Set(value As String)
            strDescription = value
        End Set
    End Property

    <clsFieldDescriptor("CB_Info", GetType(String), "", False, enTableNames.ControlBox)>
    Public Property Info As String
        Get
            Return strInfo
        End Get
        Set(value As String)
            strInfo = value
        End Set
    End Property

    <clsFieldDescriptor("CB_Name", GetType(String), "", False, enTableNames.ControlBox)>
    Public Property Name As String
        Get
            Return strName
        End Get
        Set(value As String)
            strName = value
        End Set
    End Property

    <clsFieldDescriptor("Sec_Visible", GetType(String), "", False, enTableNames.ControlBox)>
    Public Property SecVisible As String
        Get
            Return strSecVisible
        End Get
        Set(value As String)
            strSecVisible = value
            ' Splits on commas with no trimming, so "1, 2" yields "1" and " 2", and role ID 2 then
            ' does not match. Assigning Nothing throws here.
            strarSecVisible = strSecVisible.Split(CChar(","))
        End Set
    End Property

    ''' <summary>
    ''' The descriptor default is -1, while the field itself starts at 0 until a value is assigned.
    ''' </summary>
    <clsFieldDescriptor("CB_Order", GetType(Integer), -1, False, enTableNames.ControlBox)>
    Public Property Order As Integer
        Get
            Return intOrder
        End Get
        Set(value As Integer)
            intOrder = value
        End Set
    End Property

    <clsFieldDescriptor("CBExport", GetType(Boolean), True, False, enTableNames.ControlBox)>
    Public Property ConfigExport As Boolean
        Get
            Return bExport
        End Get
        Set(value As Boolean)
            bExport = value
        End Set
    End Property

    ''' <summary>
    ''' Without a role in the session everything is visible. SecVisible must have been set first, or
    ''' IndexOf receives Nothing and throws.
    ''' </summary>
    Public ReadOnly Property IsVisible As Boolean
        Get
            ' Matching compares whole strings against the role ID. With SecVisible "1,3", role ID
            ' 3 gives True and role ID 13 gives False.
            If Not (SessionData.SecurityRole Is Nothing) Then
                Return (Array.IndexOf(strarSecVisible, SessionData.SecurityRole.ID.ToString) > -1)
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike IsVisible without an argument, a missing role here means not visible.
    ''' </summary>
    Public ReadOnly Property IsVisible(ByVal oSR As clsSecurityrole) As Boolean
        Get
            ' Uses the same exact string match as the property above. It is meant for checking a
            ' role other than the session's own.
            If Not (oSR Is Nothing) Then
                Return (Array.IndexOf(strarSecVisible, oSR.ID.ToString) > -1)
            Else
                Return False
            End If
        End Get
    End Property

    <clsFieldDescriptor("FK_P_ViewID", GetType(Integer), 1, False, enTableNames.ControlBox, True)>
    Public Property FK_P_ViewID As Integer
        Get
            Return intFK_P_ViewID
        End Get
        Set(value As Integer)
            intFK_P_ViewID = value
        End Set
    End Property

    ''' <summary>
    ''' Only a stored flag here. Callers decide when dependencies count as loaded.
    ''' </summary>
    Public Property DependenciesLoaded As Boolean
        Get
            Return bDependenciesLoaded
        End Get
        Set(value As Boolean)
            bDependenciesLoaded = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Keeps a reference to the given list and splits it once. Adding to that list later does not
    ''' update the local and global lists. All three stay Nothing until this is called.
    ''' </summary>
    Public Sub setPCParameterGroupList(lstPCParamGroup As List(Of clsPCParameterGroup))
        ' lstPCParamGroup must not be Nothing, since the loop below enumerates it after it has
        ' been stored.
        lstPCParameterGroup = lstPCParamGroup
        lstPCParameterGroupGlobal = New List(Of clsPCParameterGroup)
        lstPCParameterGroupLocal = New List(Of clsPCParameterGroup)
        For Each oPCParameterGroup As clsPCParameterGroup In lstPCParameterGroup
            ' Each group lands in exactly one of the two lists. For example, three groups with one
            ' local group give one local and two global entries, and the full list still holds all
            ' three.
            If oPCParameterGroup.IsLocalGroup Then
                lstPCParameterGroupLocal.Add(oPCParameterGroup)
            Else
                lstPCParameterGroupGlobal.Add(oPCParameterGroup)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the very list passed to setPCParameterGroupList, so changes made through it also
    ''' change what toXML serializes.
    ''' </summary>
    Public ReadOnly Property PCParameterGroupList As List(Of clsPCParameterGroup)
        Get
            Return lstPCParameterGroup
        End Get
    End Property

    Public ReadOnly Property PCParameterGroupListGlobal As List(Of clsPCParameterGroup)
        Get
            Return lstPCParameterGroupGlobal
        End Get
    End Property

    Public ReadOnly Property PCParameterGroupListLocal As List(Of clsPCParameterGroup)
        Get
            Return lstPCParameterGroupLocal
        End Get
    End Property


    ''' <summary>
    ''' The getter hands out the live list, so callers adding to it change this controlbox directly.
    ''' If Nothing is assigned, addFirmware, removeFirmware and both getLatest methods throw until a
    ''' list is set again.
    ''' </summary>
    Public Property FirmwareList As List(Of clsFirmware)
        Get
            Return lstFirmware
        End Get
        Set(value As List(Of clsFirmware))
            lstFirmware = value
        End Set
    End Property
    ''' <summary>
    ''' Empty until setAllFirmwareListInterlock runs; read it only after that call.
    ''' </summary>
    Public ReadOnly Property AllFirmwareListFWInterlock As List(Of clsFirmware)
        Get
            Return lstAllFirmware
        End Get
    End Property
    ''' <summary>
    ''' Replaced with a fresh dictionary by each LogicDriveFamily run of
    ''' setAllFirmwareListInterlock. Other platforms leave it unchanged.
    ''' </summary>
    Public ReadOnly Property FWInterlockFWDictionary As Dictionary(Of System.Version, List(Of clsFirmware))
        Get
            Return dictFWInterlockFirmware
        End Get
    End Property
    ''' <summary>
    ''' For the LogicDriveFamily platform, each FWInterlock firmware is expanded into its whole
    ''' chain, from the endpoint back through its precursors to the base. Other platforms just share
    ''' the FirmwareList instance. Both collections are rebuilt from scratch on each call.
    ''' </summary>
    Public Sub setAllFirmwareListInterlock()
        If (FirmwarePlatformEn = enFirmwarePlatform.LogicDriveFamily) Then
            ' New instances are created instead of calling Clear, so collections handed out
            ' earlier through the read-only properties keep their previous contents.
            lstAllFirmware = New List(Of clsFirmware)
            dictFWInterlockFirmware = New Dictionary(Of System.Version, List(Of clsFirmware))
            For Each oControlboxFW As clsFirmware In FirmwareList
                If oControlboxFW.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    ' The walk starts at the chain's endpoint, not at oControlboxFW itself. It
                    ' therefore always covers the whole chain up to the newest revision.
                    Dim oEndFW As clsFirmware = oControlboxFW.FWInterlockEndpoint
                    Dim lstFWInterlockSequence As New List(Of clsFirmware)
                    Dim bBaseFound As Boolean = False
                    ' Chains are grouped by their base's ConfigRevisionVersion. Two interlock
                    ' firmwares sharing a base both append to the same list.
                    If Not dictFWInterlockFirmware.ContainsKey(oControlboxFW.FWInterlockBase.ConfigRevisionVersion) Then
                        ' The key comes from FWInterlockBase, so oControlboxFW must have a base
                        ' even when it is itself the endpoint.
                        dictFWInterlockFirmware.Add(oControlboxFW.FWInterlockBase.ConfigRevisionVersion, New List(Of clsFirmware))
                    End If
                    ' The walk stops only when a firmware reports IsFWInterlockBase, so every
                    ' precursor chain must end in a base. An endpoint that is itself a base yields
                    ' a one-item sequence.
                    Do
                        lstFWInterlockSequence.Add(oEndFW)
                        If Not oEndFW.IsFWInterlockBase Then
                            oEndFW = oEndFW.FWInterlockPrecursor
                        Else
                            bBaseFound = True
                        End If
                    Loop Until bBaseFound
                    ' The sequence is stored endpoint-first. For example, a chain base 1.0.0 ->
                    ' 1.1.0 -> 1.2.0 is added as 1.2.0, 1.1.0, 1.0.0.
                    lstAllFirmware.AddRange(lstFWInterlockSequence)
                    If dictFWInterlockFirmware.ContainsKey(oControlboxFW.FWInterlockBase.ConfigRevisionVersion) Then
                        dictFWInterlockFirmware(oControlboxFW.FWInterlockBase.ConfigRevisionVersion).AddRange(lstFWInterlockSequence)
                    End If
                Else
                    ' Non-interlock firmware enters the combined list unchanged and is not added
                    ' to the dictionary.
                    lstAllFirmware.Add(oControlboxFW)
                End If
            Next
        Else
            ' This makes AllFirmwareListFWInterlock the very list object held by FirmwareList, so
            ' addFirmware and removeFirmware show through. A later FirmwareList assignment is not
            ' picked up until this method runs again.
            lstAllFirmware = lstFirmware
        End If
    End Sub

    ''' <summary>
    ''' Swaps in a new list instead of clearing the old one, so anyone still holding the old list,
    ''' including a clone, keeps its entries.
    ''' </summary>
    Public Sub clearFirmwareList()
        FirmwareList = New List(Of clsFirmware)
    End Sub

    ''' <summary>
    ''' Duplicates are not checked, so adding the same firmware twice lists it twice.
    ''' </summary>
    Public Sub addFirmware(ByVal oFirmware As clsFirmware)
        FirmwareList.Add(oFirmware)
    End Sub

    ''' <summary>
    ''' Removes only the first matching entry, matched by the list's equality check. A firmware that
    ''' is not in the list is ignored.
    ''' </summary>
    Public Sub removeFirmware(ByVal oFirmware As clsFirmware)
        FirmwareList.Remove(oFirmware)
    End Sub

    ''' <summary>
    ''' Nothing is accepted here. The three Custom properties then return "" and toXML receives a
    ''' Nothing list for the custom names.
    ''' </summary>
    Public Property CBCustomBrandingNameList As List(Of clsControlboxCustomName)
        Get
            Return lstCustomControlboxNames
        End Get
        Set(value As List(Of clsControlboxCustomName))
            lstCustomControlboxNames = value
        End Set
    End Property

    ''' <summary>
    ''' Returns "" both when no custom names are loaded and when none matches the branding. Callers
    ''' such as getControlboxInfo treat "" as "fall back to the default".
    ''' </summary>
    Public ReadOnly Property CustomDescription(ByVal oBranding As clsBranding) As String
        Get
            If Not (lstCustomControlboxNames Is Nothing) Then
                Dim strCustomDescription As String = ""
                ' oBranding must not be Nothing, because getCBCustomName reads its ID.
                Dim oControlboxCustomName As clsControlboxCustomName = getCBCustomName(oBranding)

                If Not oControlboxCustomName Is Nothing Then
                    strCustomDescription = oControlboxCustomName.Description
                End If

                Return strCustomDescription
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Follows the same pattern as CustomDescription but returns the Info text of the first
    ''' matching entry.
    ''' </summary>
    Public ReadOnly Property CustomInfo(ByVal oBranding As clsBranding) As String
        Get
            If Not (lstCustomControlboxNames Is Nothing) Then
                Dim strCustomInfo As String = ""
                Dim oControlboxCustomName As clsControlboxCustomName = getCBCustomName(oBranding)

                If Not oControlboxCustomName Is Nothing Then
                    strCustomInfo = oControlboxCustomName.Info
                End If

                Return strCustomInfo
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' ToString uses this, so a custom name wins over Name only for the session customer's
    ''' branding.
    ''' </summary>
    Public ReadOnly Property CustomName(ByVal oBranding As clsBranding) As String
        Get
            If Not (lstCustomControlboxNames Is Nothing) Then
                Dim strCustomName As String = ""
                Dim oControlboxCustomName As clsControlboxCustomName = getCBCustomName(oBranding)

                If Not oControlboxCustomName Is Nothing Then
                    strCustomName = oControlboxCustomName.Name
                End If

                Return strCustomName
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' The first entry with a matching branding ID wins. oBranding must not be Nothing.
    ''' </summary>
    Private Function getCBCustomName(ByVal oBranding As clsBranding) As clsControlboxCustomName
        Dim oCBCustomName As clsControlboxCustomName = Nothing

        For Each oNamedes As clsControlboxCustomName In lstCustomControlboxNames
            ' For example, with entries for branding IDs 2, 4 and 4, branding 4 returns the second
            ' entry and branding 7 returns Nothing.
            If oBranding.ID = oNamedes.FK_C_BrandingID Then
                oCBCustomName = oNamedes
                Exit For
            End If
        Next

        Return oCBCustomName
    End Function

    ''' <summary>
    ''' Requires SessionData to be set. Returns Nothing when no customer is active, and ToString
    ''' then uses the plain name.
    ''' </summary>
    Public ReadOnly Property BrandingForDisplay As clsBranding
        Get
            Dim oCustomer As clsCustomer = SessionData.Customer
            If Not (oCustomer Is Nothing) Then
                Return oCustomer.Branding
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns False and leaves oFirmware untouched when nothing qualifies. Revision is read as
    ''' "main.sub" with integer parts, so "2.10" beats "2.9". Because the maxima start at 0, "0.0"
    ''' still qualifies.
    ''' </summary>
    Public Function getLatestFWRevision(ByRef oFirmware As clsFirmware) As Boolean
        Dim intMaxMain As Integer = 0
        Dim intMaxSub As Integer = 0
        Dim intCurrentMain As Integer = 0
        Dim intCurrentSub As Integer = 0
        Dim arstr() As String
        Dim blnFWFound As Boolean = False

        For Each oFirm As clsFirmware In FirmwareList
            ' Revision must not be Nothing, and each part used must be numeric, since CInt throws
            ' otherwise. Parts after the second are ignored, so "3.1.7" counts as main 3, sub 1.
            arstr = oFirm.Revision.Split(CChar("."))

            If arstr.Length >= 1 Then
                intCurrentMain = CInt(arstr(0))
                ' A revision without a dot, such as "4", counts as 4.0.
                intCurrentSub = If(arstr.Length > 1, CInt(arstr(1)), 0)

                ' A higher main number wins outright and resets the sub maximum to this entry's
                ' sub, so "3.0" beats "2.9".
                If intCurrentMain > intMaxMain Then
                    intMaxMain = intCurrentMain
                    intMaxSub = intCurrentSub
                    ' oFirmware is overwritten each time a better candidate appears, so the caller
                    ' ends up with the last winner.
                    oFirmware = oFirm
                    blnFWFound = True
                ElseIf intCurrentMain = intMaxMain AndAlso intCurrentSub >= intMaxSub Then
                    intMaxMain = intCurrentMain
                    intMaxSub = intCurrentSub
                    oFirmware = oFirm
                    blnFWFound = True
                End If
            End If
        Next

        Return blnFWFound
    End Function
    ''' <summary>
    ''' Same rules as getLatestFWRevision, but unreleased firmware never becomes the candidate and
    ''' never raises the maxima. For example, unreleased 3.0 is skipped and released 2.5 is
    ''' returned.
    ''' </summary>
    Public Function getLatestReleasedFWRevision(ByRef oFirmware As clsFirmware) As Boolean
        Dim intMaxMain As Integer = 0
        Dim intMaxSub As Integer = 0
        Dim intCurrentMain As Integer = 0
        Dim intCurrentSub As Integer = 0
        Dim arstr() As String
        Dim blnFWFound As Boolean = False

        For Each oFirm As clsFirmware In FirmwareList
            arstr = oFirm.Revision.Split(CChar("."))

            If arstr.Length >= 1 Then
                intCurrentMain = CInt(arstr(0))
                intCurrentSub = If(arstr.Length > 1, CInt(arstr(1)), 0)

                If intCurrentMain > intMaxMain AndAlso oFirm.Released Then
                    intMaxMain = intCurrentMain
                    intMaxSub = intCurrentSub
                    oFirmware = oFirm
                    blnFWFound = True
                ElseIf intCurrentMain = intMaxMain AndAlso (intCurrentSub >= intMaxSub And oFirm.Released) Then
                    intMaxMain = intCurrentMain
                    intMaxSub = intCurrentSub
                    oFirmware = oFirm
                    blnFWFound = True
                End If
            End If
        Next

        Return blnFWFound
    End Function

    ''' <summary>
    ''' Requires an active customer in SessionData.
    ''' </summary>
    Public Function getControlboxInfo() As String
        Return getControlboxInfo(SessionData.Customer.Branding)
    End Function

    Public Function getControlboxInfo(ByVal oBranding As clsBranding) As String
        ' The custom description comes first and Description is the fallback. An empty custom
        ' description therefore cannot blank out Description.
        Dim strControlboxInfo As String = CustomDescription(oBranding)

        If strControlboxInfo = "" Then
            strControlboxInfo = Description
        End If

        Return strControlboxInfo
    End Function

    ''' <summary>
    ''' ToString reads BrandingForDisplay, so SessionData must be set even when only the plain name
    ''' is wanted.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Not BrandingForDisplay Is Nothing Then
            Dim strCustomName As String = Me.CustomName(BrandingForDisplay)
            If strCustomName <> "" Then
                Return strCustomName
            Else
                Return strName
            End If
        Else
            Return strName
        End If
    End Function

    ''' <summary>
    ''' A controlbox with ConfigExport off contributes nothing, so its groups and custom names are
    ''' left out too.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        If Not ConfigExport Then
            Return ""
        Else
            Dim strToXML As New StringBuilder
            ' Built up front but appended after the parameter groups, just before the closing tag.
            Dim strCustomControlboxName As String = clsXmlHelper.getXmlStringFromObjectArrayList(Of clsControlboxCustomName)(lstCustomControlboxNames)
            Dim strControlboxXML As String
            Dim strPCParameterGroup As String

            ' Writes this object's described fields. The element stays open until
            ' getClosingTagFromObject appends its closing tag below.
            strToXML.Append(clsXmlHelper.getXmlStringFromObject(Me))
            ' Keeps the controlbox part alone, so that a failing group can be dropped without
            ' leaving partial group XML behind.
            strControlboxXML = strToXML.ToString

            Try
                If Not PCParameterGroupList Is Nothing Then
                    For Each oPCParameterGroup As clsPCParameterGroup In PCParameterGroupList
                        ' Each group writes its own XML through its toXML.
                        strToXML.Append(oPCParameterGroup.toXML())
                    Next

                End If
            Catch oEx As Exception
                ' One failing group discards every group already appended, not just itself. The
                ' custom names and closing tag are still added afterwards.
                strToXML = New StringBuilder
                strToXML.Append(strControlboxXML)
            End Try

            ' The closing tag is appended last so that groups and custom names sit inside the
            ' controlbox element.
            strPCParameterGroup = clsXmlHelper.getClosingTagFromObject(Me.GetType)
            strToXML.Append(strCustomControlboxName)
            strToXML.Append(strPCParameterGroup)
            Return strToXML.ToString
        End If
    End Function

    ''' <summary>
    ''' This is a shallow copy: the clone shares the firmware, custom-name and parameter-group lists
    ''' with the original.
    ''' </summary>
    Public Function Clone() As System.Object Implements System.ICloneable.Clone
        ' SessionData and the strarSecVisible array are shared with the clone as well.
        Return MemberwiseClone()
    End Function

End Class

'***********************

<Serializable(), clsClassDescriptorAttribut(enTableNames.ControlBoxCustomName)>
Public Class clsControlboxCustomName
    Implements ISerializationInterface

#Region "Private members"
    ''' <summary>
    ''' Nothing here assigns these Shared fields. Their attributes describe FK_ControlboxID as
    ''' pointing to ControlBox ID and FK_BrandingID to Branding ID.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ControlboxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oFKControlbox As Object

    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_BrandingID", enTableNames.Branding, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oFKBranding As Object

    Private intID As Integer
    Private strDescription As String
    Private strInfo As String
    Private strName As String
    Private intFK_ControlboxID As Integer
    ''' <summary>
    ''' clsControlbox.getCBCustomName compares this value with the branding's ID to pick the entry.
    ''' </summary>
    Private intFK_C_BrandingID As Integer
#End Region

#Region "Public members"

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.ControlBoxCustomName, True)>
    Public Property ID As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            intID = value
        End Set
    End Property

    <clsFieldDescriptor("CB_Description", GetType(String), "", False, enTableNames.ControlBoxCustomName)>
    Public Property Description As String
        Get
            Return strDescription
        End Get
        Set(value As String)
            strDescription = value
        End Set
    End Property

    <clsFieldDescriptor("CB_Info", GetType(String), "", False, enTableNames.ControlBoxCustomName)>
    Public Property Info As String
        Get
            Return strInfo
        End Get
        Set(value As String)
            strInfo = value
        End Set
    End Property

    <clsFieldDescriptor("CB_Name", GetType(String), "", False, enTableNames.ControlBoxCustomName)>
    Public Property Name As String
        Get
            Return strName
        End Get
        Set(value As String)
            strName = value
        End Set
    End Property

    <clsFieldDescriptor("FK_ControlboxID", GetType(Integer), -1, True, enTableNames.ControlBoxCustomName, True)>
    Public Property FK_ControlboxID As Integer
        Get
            Return intFK_ControlboxID
        End Get
        Set(value As Integer)
            intFK_ControlboxID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_C_BrandingID", GetType(Integer), -1, True, enTableNames.ControlBoxCustomName, True)>
    Public Property FK_C_BrandingID As Integer
        Get
            Return intFK_C_BrandingID
        End Get
        Set(value As Integer)
            intFK_C_BrandingID = value
        End Set
    End Property

#End Region

    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
    End Function

End Class

'***********************

<Serializable(), clsClassDescriptorAttribut(enTableNames.Customer)>
Public Class clsCustomer
    Implements ISerializationInterface
    Implements IChangeLogInterface

    ''' <summary>
    ''' Never assigned in this class; its attribute describes FK_BrandingID as pointing to Branding
    ''' ID.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_BrandingID", enTableNames.Branding, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oFKBranding As Object

#Region "Private Members"
    Private intID As Integer
    Private strCustomerName As String
    ''' <summary>
    ''' Starts as NotChanged. Setting ID to -1 switches it to NewEntry.
    ''' </summary>
    Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged
    Private oFWParametersetcollection As clsFWParametergroup
    Private intFKBrandingID As Integer
    Private intFKSecurityRoleID As Integer
    Private oBranding As clsBranding

    Private bLDSC As Boolean = False
    Private bDTSC As Boolean = False
    Private bCCLT As Boolean = False

    Private strCustomerKey As String
    ''' <summary>
    ''' Kept as a raw integer for storage; ShowLCLEnum gives the enum view.
    ''' </summary>
    Private iShowLCL As Integer = 0

    Private _SessionData As ISessionData

    ''' <summary>
    ''' Cache for DefaultSecurityRole, filled on first successful lookup.
    ''' </summary>
    Private oSecurityRole As clsSecurityrole = Nothing
#End Region

#Region "Public Properties"
    Public Property SessionData As ISessionData
        Get
            Return _SessionData
        End Get
        Set(value As ISessionData)
            _SessionData = value
        End Set
    End Property

    <clsFieldDescriptor("ID", GetType(Integer), -1, False, enTableNames.Customer, True)>
    Public Property ID As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            ' Any ID other than -1 leaves ChangeLog as it was. Assigning 5 after -1 therefore
            ' keeps NewEntry until setPrimaryKey resets it.
            intID = value
            ' -1 marks an unsaved record, so it is flagged as a new entry.
            If value = -1 Then
                ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
            End If
        End Set
    End Property

    <clsFieldDescriptor("C_Name", GetType(String), "", False, enTableNames.Customer, False)>
    Public Property CustomerName As String
        Get
            Return strCustomerName
        End Get
        Set(value As String)
            strCustomerName = value
        End Set
    End Property

    <clsFieldDescriptor("FK_C_BrandingID", GetType(Integer), -1, False, enTableNames.Customer, True)>
    Public Property FK_BrandingID As Integer
        Get
            Return intFKBrandingID
        End Get
        Set(value As Integer)
            intFKBrandingID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_P_SecurityRoleID", GetType(Integer), -1, False, enTableNames.Customer, True)>
    Public Property FK_SecurityRoleID As Integer
        Get
            Return intFKSecurityRoleID
        End Get
        Set(value As Integer)
            intFKSecurityRoleID = value
        End Set
    End Property

    <clsFieldDescriptor("LDSC", GetType(Boolean), False, False, enTableNames.Customer, False)>
    Public Property LDSC As Boolean
        Get
            Return bLDSC
        End Get
        Set(value As Boolean)
            bLDSC = value
        End Set
    End Property

    <clsFieldDescriptor("DTSC", GetType(Boolean), False, False, enTableNames.Customer, False)>
    Public Property DTSC As Boolean
        Get
            Return bDTSC
        End Get
        Set(value As Boolean)
            bDTSC = value
        End Set
    End Property

    <clsFieldDescriptor("CCLT", GetType(Boolean), False, False, enTableNames.Customer, False)>
    Public Property CCLT As Boolean
        Get
            Return bCCLT
        End Get
        Set(value As Boolean)
            bCCLT = value
        End Set
    End Property

    <clsFieldDescriptor("CustomerKey", GetType(String), "", True, enTableNames.Customer, False)>
    Public Property CustomerKey As String
        Get
            Return strCustomerKey
        End Get
        Set(value As String)
            strCustomerKey = value
        End Set
    End Property

    <clsFieldDescriptor("ShowLCL", GetType(Integer), 0, False, enTableNames.Customer, True)>
    Public Property ShowLCL As Integer
        Get
            Return iShowLCL
        End Get
        Set(value As Integer)
            iShowLCL = value
        End Set
    End Property

    ''' <summary>
    ''' Cast without range check; any stored integer passes through.
    ''' </summary>
    Public ReadOnly Property ShowLCLEnum As enLCLDisplay
        Get
            Return CType(iShowLCL, enLCLDisplay)
        End Get
    End Property

    ''' <summary>
    ''' Looked up once through SessionData and cached. A Nothing result is not cached and is looked
    ''' up again on the next call.
    ''' </summary>
    Public ReadOnly Property DefaultSecurityRole As clsSecurityrole
        Get
            If (oSecurityRole Is Nothing) Then
                ' SessionData must be set here, since the lookup goes through it.
                oSecurityRole = SessionData.getSecurityRoleFromCustomer(Me)
            End If
            Return oSecurityRole
        End Get
    End Property

    Public Property Branding As clsBranding
        Get
            Return oBranding
        End Get
        Set(value As clsBranding)
            oBranding = value
        End Set
    End Property

    ''' <summary>
    ''' Branding must be set before this is called.
    ''' </summary>
    Public Function getBranding() As enBranding
        Return oBranding.BrandingEn
    End Function

#End Region

    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
    End Function


    ''' <summary>
    ''' Assigns the field directly rather than through ID, so the NewEntry rule there does not fire.
    ''' The record is then marked as unchanged after saving.
    ''' </summary>
    Public Sub setPrimaryKey(ByVal intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
        intID = intNewID
        ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
    End Sub

    Public Property ChangeLog As IChangeLogInterface.enChangeLog
        Get
            Return oChangeLog
        End Get
        Set(value As IChangeLogInterface.enChangeLog)
            ' A value change on a record still flagged NewEntry is ignored, so the record keeps
            ' being treated as an insert.
            If Not (value = IChangeLogInterface.enChangeLog.ChangedValue And ChangeLog = IChangeLogInterface.enChangeLog.NewEntry) Then
                ' Worked case: a customer created with ID -1 is NewEntry. ChangedValue then leaves
                ' it NewEntry, while NotChanged from setPrimaryKey clears it.
                oChangeLog = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Requires a non-Nothing DefaultSecurityRole.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return CustomerName & " (" & DefaultSecurityRole.ToString & ")"
    End Function
End Class

''' <summary>
''' Holds one extended parameter block: its firmware and parameter-set-collection keys, build
''' number, configuration revision and raw bytes. ParsedBlockLength is not described as a field.
''' </summary>
<Serializable(), clsClassDescriptorAttribut(enTableNames.ExtendedParameterBlock)>
Public Class clsExtendedParameterBlock
    Implements ICloneable
    Implements ISerializationInterface


    ''' <summary>
    ''' Never assigned in this class; its attribute describes FK_F_ParametersetcollectionID as a
    ''' relation to an ID column.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParametersetcollectionID", enTableNames.ExtendedParameterBlock, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
    Private Shared oFK_ParametersetcollectionID As Object

    Private intID As Integer
    Private intFK_FirmwareID As Integer
    Private intFK_ParameterSetCollection As Integer
    Private intBuildNr As Integer
    Private strConfigRevision As String
    Private intExtendedParameterBlockSize As Integer
    ''' <summary>
    ''' Reached through RawData. RawDataLength reports -1 while it is Nothing.
    ''' </summary>
    Private btarExtendedParameterBlockRawData() As Byte
    ''' <summary>
    ''' Stays -1 until a caller sets it.
    ''' </summary>
    Private iParsedBlockLength As Integer = -1

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.ExtendedParameterBlock, True)>
    Public Property ID As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            intID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.ExtendedParameterBlock, True)>
    Public Property FK_FirmwareID As Integer
        Get
            Return intFK_FirmwareID
        End Get
        Set(value As Integer)
            intFK_FirmwareID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_F_ParameterSetCollectionID", GetType(Integer), -1, False, enTableNames.ExtendedParameterBlock, True)>
    Public Property FK_F_ParameterSetcollectionID As Integer
        Get
            Return intFK_ParameterSetCollection
        End Get
        Set(value As Integer)
            intFK_ParameterSetCollection = value
        End Set
    End Property

    <clsFieldDescriptor("BuildNr", GetType(Integer), -1, False, enTableNames.ExtendedParameterBlock, False)>
    Public Property BuildNr As Integer
        Get
            Return intBuildNr
        End Get
        Set(value As Integer)
            intBuildNr = value
        End Set
    End Property

    <clsFieldDescriptor("ConfigRevision", GetType(String), "", False, enTableNames.ExtendedParameterBlock, False)>
    Public Property ConfigRevision As String
        Get
            Return strConfigRevision
        End Get
        Set(value As String)
            strConfigRevision = value
        End Set
    End Property

    Public Property ConfigRevisionVersion As System.Version
        Get
            Return clsConvert.getParsedVersion(Me.ConfigRevision, 3)
        End Get
        Set(value As System.Version)
            strConfigRevision = value.ToString(3)
        End Set
    End Property

    <clsFieldDescriptor("RawData", GetType(Byte()), Nothing, False, enTableNames.ExtendedParameterBlock, False)>
    Public Property RawData As Byte()
        Get
            Return btarExtendedParameterBlockRawData
        End Get
        Set(value As Byte())
            btarExtendedParameterBlockRawData = value
        End Set
    End Property

    ''' <summary>
    ''' -1 means no data at all, which differs from an empty array (0).
    ''' </summary>
    Public ReadOnly Property RawDataLength As Integer
        Get
            If (Me.RawData Is Nothing) Then
                Return -1
            Else
                Return Me.RawData.Length
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only stored and returned here. No method in this class computes or checks it against
    ''' RawDataLength.
    ''' </summary>
    Public Property ParsedBlockLength As Integer
        Get
            Return iParsedBlockLength
        End Get
        Set(value As Integer)
            iParsedBlockLength = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the descriptor fields with the same helper call as clsCustomer.toXML, including
    ''' RawData.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
    End Function

    ''' <summary>
    ''' Shallow copy: the clone shares the RawData array with the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class

End Namespace
