' Holds one parameter definition that is stored in the PCParameterDefinition table through the
' SQLDBXMLStore attributes on its properties, and decides whether the current user may see or edit
' it. Each comma-separated permission string is split into an array when it is set, and the checks
' below search those arrays. A check combines the security role's membership in the Sec lists with
' a device-type filter from the CBType lists, using the role and controlbox held by SessionData.
' Diagnostics mode forces every editability check to False. SessionData must be assigned before
' any check or toXML runs, because they all read from it.
Imports GarroVik.Communication

Namespace ObjectData
<Serializable()>
<SQLDBXMLStore.clsClassDescriptor(SQLDBXMLStore.enTableNames.PCParameterDefinition)>
Public Class clsPCParamCommon
    Implements SQLDBXMLStore.ISerializationInterface

    ''' <summary>
    ''' The attribute declares a foreign key named FK_P_TypeID pointing to the ID column of the
    ''' PCParameterType table.
    ''' </summary>
    <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY,
                                        "FK_P_TypeID",
                                        SQLDBXMLStore.enTableNames.PCParameterType,
                                        SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation,
                                        False,
                                        "ID")>
    Private Shared oFK_ParamType

    Private intID As Integer
    Private strUnit As String = ""
    Private oParamType As enDatatypes
    Private strParametername As String
    Private bIsLocalParameter As Boolean = False
    Private strSecVisible As String
    Private strSecEditable As String
    ''' <summary>
    ''' The split arrays start empty so that lookups work before the matching string property has
    ''' been set; until then, nothing matches.
    ''' </summary>
    Private strarSecEditable() As String = {}
    Private strarSecVisible() As String = {}
    Private strCBTypeVisible As String
    Private strCBTypeEditable As String
    Private strarCBTypeEditable() As String = {}
    Private strarCBTypeVisible() As String = {}
    Private strCBType_SecRolesExclude As String
    Private strarCBType_SecRolesExclude() As String = {}
    Private bIgnoreHiddenCompare As Boolean = False
    Private oGUIElementType As enGUIElementType = enGUIElementType.NOT_SPECIFIED

    Private oHelper As clsHelper
    ''' <summary>
    ''' Holds one Helper per language, kept in key order; toXML writes them in that order.
    ''' </summary>
    Private lstHelperList As New SortedList(Of SRG.clsCultureSettings.enLanguage, clsHelper)

    Private _SessionData As ISessionData = Nothing
    Public Property SessionData As ISessionData
        Get
            Return _SessionData
        End Get
        Set(value As ISessionData)
            _SessionData = value
        End Set
    End Property

    ''' <summary>
    ''' This flag is shared by every instance and is read only when Unit is assigned, so units set
    ''' before the flag changes keep their old form.
    ''' </summary>
    Public Shared bReplaceUnitExponent As Boolean = False
    Public Sub New()

    End Sub
    Public Sub New(ByVal iID As Integer, ByVal sName As String)
        Me.ID = iID
        strParametername = sName
    End Sub


    ''' <summary>
    ''' Each clsFieldDescriptor attribute ties the property to a column of PCParameterDefinition,
    ''' giving the column name and .NET type.
    ''' </summary>
    <SQLDBXMLStore.clsFieldDescriptor("ID", GetType(Integer), -1, True, SQLDBXMLStore.enTableNames.PCParameterDefinition, True)>
    Public Property ID As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            intID = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("P_Unit", GetType(String), "", False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property Unit() As String
        Get
            Return strUnit
        End Get
        Set(value As String)
            ' With the flag on, "m^3" becomes "m³" and "m^2/s" becomes "m²/s"; the value must not
            ' be Nothing here, because Contains is called on it.
            If bReplaceUnitExponent Then
                strUnit = value
                If strUnit.Contains("^2") Then
                    ' ChrW 178 and 179 are the superscript two and three in Unicode.
                    strUnit = strUnit.Replace("^2", ChrW(178))
                End If
                If strUnit.Contains("^3") Then
                    strUnit = strUnit.Replace("^3", ChrW(179))
                End If
            Else
                strUnit = value
            End If
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("Sec_Visible", GetType(String), "", False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property SecVisible() As String
        Get
            Return strSecVisible
        End Get
        Set(value As String)
            strSecVisible = value
            ' Splitting on commas gives exact tokens: "1,3" becomes {"1","3"}, while "1, 3" yields
            ' " 3", which never equals a role ID. Splitting "" gives {""}, so no role matches; a
            ' Nothing value cannot be split here.
            strarSecVisible = strSecVisible.Split(",")
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("Sec_Editable", GetType(String), "", False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property SecEditable() As String
        Get
            Return strSecEditable
        End Get
        Set(value As String)
            strSecEditable = value
            strarSecEditable = strSecEditable.Split(",")
        End Set
    End Property


    <SQLDBXMLStore.clsFieldDescriptor("CBType_Visible", GetType(String), "", False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property CBType_Visible() As String
        Get
            Return strCBTypeVisible
        End Get
        Set(value As String)
            strCBTypeVisible = value
            ' The entries are compared with the integer value of the device type enum, not its
            ' name.
            strarCBTypeVisible = strCBTypeVisible.Split(",")
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("CBType_Editable", GetType(String), "", False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property CBType_Editable() As String
        Get
            Return strCBTypeEditable
        End Get
        Set(value As String)
            strCBTypeEditable = value
            strarCBTypeEditable = strCBTypeEditable.Split(",")
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("CBType_SecRolesExclude", GetType(String), "", False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property CBType_SecRolesExclude() As String
        Get
            Return strCBType_SecRolesExclude
        End Get
        Set(value As String)
            strCBType_SecRolesExclude = value
            ' Roles listed here are exempt from both CBType filters and pass those filters
            ' whatever the device type.
            strarCBType_SecRolesExclude = strCBType_SecRolesExclude.Split(",")
        End Set
    End Property


    <SQLDBXMLStore.clsFieldDescriptor("FK_P_Type", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property ParameterType() As Integer
        Get
            ' ParameterType and ParameterTypeEnum share oParamType, so the integer loaded from
            ' FK_P_Type is read back as an enDatatypes value.
            Return oParamType
        End Get
        Set(value As Integer)
            oParamType = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("IgnoreHiddenCompare", GetType(Boolean), False, False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property IgnoreHiddenCompare() As Boolean
        Get
            Return bIgnoreHiddenCompare
        End Get
        Set(value As Boolean)
            bIgnoreHiddenCompare = value
        End Set
    End Property

    Public Shadows Property ParameterTypeEnum() As enDatatypes
        Get
            Return oParamType
        End Get
        Set(value As enDatatypes)
            oParamType = value
        End Set
    End Property

    Public ReadOnly Property ParameterType_Type() As System.Type
        Get
            ' NOT_SPECIFIED is treated as Decimal; any other enum value falls through to Object.
            Select Case ParameterTypeEnum
                Case enDatatypes.BOOLEAN
                    Return GetType(Boolean)
                Case enDatatypes.BYTE
                    Return GetType(Byte)
                Case enDatatypes.DECIMAL
                    Return GetType(Decimal)
                Case enDatatypes.NOT_SPECIFIED
                    Return GetType(Decimal)
            End Select
            Return GetType(Object)
        End Get
    End Property

    Public ReadOnly Property ParameterName() As String
        Get
            ' A Helper's short text takes priority over the name passed to the constructor. toXML
            ' leaves Helper as it found it.
            If oHelper IsNot Nothing Then
                Return oHelper.Shorttext
            ElseIf strParametername <> "" Then
                Return strParametername
            End If
            Return ""
        End Get
    End Property

    Public Property Helper() As clsHelper
        Get
            Return oHelper
        End Get
        Set(value As clsHelper)
            oHelper = value
        End Set
    End Property

    Public Property HelperList As SortedList(Of SRG.clsCultureSettings.enLanguage, clsHelper)
        Get
            Return lstHelperList
        End Get
        Set(value As SortedList(Of SRG.clsCultureSettings.enLanguage, clsHelper))
            lstHelperList = value
        End Set
    End Property

    Public Property GUIElementType As enGUIElementType
        Get
            Return oGUIElementType
        End Get
        Set(value As enGUIElementType)
            oGUIElementType = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("P_LocalParam", GetType(Boolean), False, False, SQLDBXMLStore.enTableNames.PCParameterDefinition)>
    Public Property IsLocalParameter As Boolean
        Get
            Return bIsLocalParameter
        End Get
        Set(value As Boolean)
            bIsLocalParameter = value
        End Set
    End Property

    Public Function isParameterFWIndependentVisible4Customer(ByVal oCustomer As clsCustomer) As Boolean
        Dim bReturn As Boolean = False
        ' When the customer yields no role, bReturn stays False and the method returns False
        ' whatever the device-type check says.
        Dim oSecurityRole As clsSecurityrole = SessionData.getSecurityRoleFromCustomer(oCustomer)
        If oSecurityRole IsNot Nothing Then
            bReturn = Me.isParameterFWIndependentVisible4SecurityRole(oSecurityRole)
        End If
        ' The role comes from the customer, and the device-type check uses this same role.
        ' "And" evaluates both sides.
        Return bReturn And isVisible4ControlboxTypeForRole(oSecurityRole)
    End Function

    Public Function isParameterFWIndependentVisible4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
        Dim bReturn As Boolean = False
        If oSecurityRole IsNot Nothing Then
            ' The role is visible only if the text form of its ID is an exact element of the
            ' SecVisible list; for example, with "2,7" a role with ID 7 passes.
            bReturn = Array.IndexOf(strarSecVisible, oSecurityRole.ID.ToString) > -1
        End If
        Return bReturn And isVisible4ControlboxTypeForRole(oSecurityRole)
    End Function

    Private ReadOnly Property IsFWIndependentVisible As Boolean
        Get
            ' With no role in the session, this property reports the parameter as visible without
            ' consulting any list.
            If SessionData.SecurityRole IsNot Nothing Then
                Return isParameterFWIndependentVisible4SecurityRole(SessionData.SecurityRole)
            End If
            Return True
        End Get
    End Property

    Public Function isParameterFWIndependentEditable4Customer(ByVal oCustomer As clsCustomer) As Boolean
        ' Diagnostics mode blocks editing before any role lookup happens.
        If SessionData.IsDiagnosticsModeActive Then Return False

        Dim bReturn As Boolean = False
        Dim oSecurityRole As clsSecurityrole = SessionData.getSecurityRoleFromCustomer(oCustomer)
        If oSecurityRole IsNot Nothing Then
            bReturn = Me.isParameterFWIndependentEditable4SecurityRole(oSecurityRole)
        End If
        Return bReturn And isEditable4ControlboxTypeForRole(oSecurityRole)
    End Function

    Public Function isParameterFWIndependentEditable4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
        If SessionData.IsDiagnosticsModeActive Then Return False

        Dim bReturn As Boolean = False
        If oSecurityRole IsNot Nothing Then
            bReturn = Array.IndexOf(strarSecEditable, oSecurityRole.ID.ToString) > -1
        End If
        Return bReturn And isEditable4ControlboxTypeForRole(oSecurityRole)
    End Function

    Private ReadOnly Property IsFWIndependentEditable As Boolean
        Get
            If SessionData.IsDiagnosticsModeActive Then Return False

            If SessionData.SecurityRole IsNot Nothing Then
                Return isParameterFWIndependentEditable4SecurityRole(SessionData.SecurityRole)
            End If
            Return True
        End Get
    End Property

    Public Function isVisible4ControlboxType() As Boolean
        ' This overload uses the session's role; the ForRole variant lets callers pass another
        ' role.
        Return isVisible4ControlboxTypeForRole(SessionData.SecurityRole)
    End Function

    Private Function isVisible4ControlboxType(ByVal oControlbox As clsControlbox, ByVal oSecurityRole As clsSecurityrole) As Boolean
        Return isVisible4ControlboxType(oControlbox.DeviceTypeEn, oSecurityRole)
    End Function

    Public Function isVisible4ControlboxTypeForRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
        ' Without a controlbox in the session there is no device type to filter by, so visibility
        ' is granted.
        Dim oControlbox As clsControlbox = SessionData.getControlbox
        If oControlbox IsNot Nothing Then
            Return isVisible4ControlboxType(oControlbox, oSecurityRole)
        End If
        Return True
    End Function

    Private Function isVisible4ControlboxType(ByVal oControlboxType As Global.GarroVik.Communication.Base.DataTypes.EDevice,
                                              ByVal oSecurityRole As clsSecurityrole) As Boolean
        ' The filter applies only when CBType_Visible is non-empty; Nothing counts as empty in
        ' this comparison. With no role, or with a role in the exclude list, the result is True.
        ' Otherwise, for example, with "2,5" a device type of value 5 returns True and value 4
        ' returns False.
        If strCBTypeVisible <> "" Then
            If oSecurityRole IsNot Nothing Then
                If oSecurityRole Is Nothing OrElse Array.IndexOf(strarCBType_SecRolesExclude, oSecurityRole.ID.ToString()) <= -1 Then
                    Return Array.IndexOf(strarCBTypeVisible, CType(oControlboxType, Integer).ToString()) > -1
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    Public Function isEditable4ControlboxType() As Boolean
        ' Diagnostics mode is checked both here and in the type-specific overload, so every path
        ' to an editability answer is blocked.
        If SessionData.IsDiagnosticsModeActive Then Return False

        Return isEditable4ControlboxTypeForRole(SessionData.SecurityRole)
    End Function

    Private Function isEditable4ControlboxType(ByVal oControlbox As clsControlbox, ByVal oSecurityRole As clsSecurityrole) As Boolean
        Return isEditable4ControlboxType(oControlbox.DeviceTypeEn, oSecurityRole)
    End Function

    Public Function isEditable4ControlboxTypeForRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
        Dim oControlbox As clsControlbox = SessionData.getControlbox
        If oControlbox IsNot Nothing Then
            Return isEditable4ControlboxType(oControlbox, oSecurityRole)
        End If
        Return True
    End Function

    Private Function isEditable4ControlboxType(ByVal oControlboxType As Global.GarroVik.Communication.Base.DataTypes.EDevice,
                                               ByVal oSecurityRole As clsSecurityrole) As Boolean
        If SessionData.IsDiagnosticsModeActive Then Return False

        ' This mirrors the visibility filter but reads the CBType_Editable list, so a type can be
        ' visible without being editable.
        If strCBTypeEditable <> "" Then
            If oSecurityRole IsNot Nothing Then
                If oSecurityRole Is Nothing OrElse Array.IndexOf(strarCBType_SecRolesExclude, oSecurityRole.ID.ToString()) <= -1 Then
                    Return Array.IndexOf(strarCBTypeEditable, CType(oControlboxType, Integer).ToString()) > -1
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function


    Public Overrides Function ToString() As String
        ' The display text follows ParameterName, so it changes whenever a Helper is assigned or
        ' removed.
        Return ParameterName
    End Function

    ''' <summary>
    ''' Gibt ein XML von dem Parameter zurück, wobei alle Helper Übersetzugnen in das XML 
    ''' des aktuell in SessionData ausgewählten Kundens geschrieben werden
    ''' </summary>
    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
        Dim oBuilder As New Text.StringBuilder

        ' Assigns an empty Helper only while the parameter itself is serialized.
        Dim bNoHelper As Boolean = Helper Is Nothing
        ' The empty Helper is created only when none exists, so a real Helper is serialized as it
        ' is and never replaced.
        If bNoHelper Then
            Helper = New clsHelper
        End If
        ' The Finally block restores a missing Helper even when serialization throws, so the
        ' instance is never left holding the temporary object.
        Try
            oBuilder.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsPCParamCommon)(Me))
        Finally
            If bNoHelper Then
                Helper = Nothing
            End If
        End Try

        Dim oHelperBuilder As New Text.StringBuilder
        ' Each language's Helper XML goes only into HelpXml; the string this method returns holds
        ' the parameter's XML and closing tag, but none of the helper entries.
        For Each kvp As KeyValuePair(Of SRG.clsCultureSettings.enLanguage, clsHelper) In Me.HelperList
            oHelperBuilder.Append(kvp.Value.toXML())
        Next
        Dim sClosing As String = SQLDBXMLStore.clsXmlHelper.getClosingTagFromObject(Me.GetType())
        ' HelpXml is appended to rather than reset, so each call adds another copy of the
        ' parameter and its helpers. SessionData and its XMLZipFileHandler must already exist.
        With SessionData.XMLZipFileHandler
            .HelpXml.Append(oBuilder.ToString)
            .HelpXml.Append(oHelperBuilder.ToString)
            ' The closing tag goes after the helper XML, so in HelpXml the helper entries sit
            ' before the parameter's closing tag.
            .HelpXml.Append(sClosing)
        End With
        oBuilder.Append(sClosing)
        Return oBuilder.ToString()
    End Function
End Class
End Namespace
