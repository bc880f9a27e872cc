' Holds one parameter definition, mapped to the PCParameterDefinition table through
' field-descriptor attributes, and decides whether the parameter may be shown or edited. The
' decision uses two things: the security role, and the device type of the session's controlbox.
' Comma-separated ID lists assigned to the Sec* and CBType* properties are split into string
' arrays as they are set, and every visibility or editability check looks up a role ID or device
' number in those arrays. The role, controlbox, diagnostics flag and XML buffer all come from
' SessionData, which is dereferenced without a check and so must be assigned before any check or
' toXML runs.
Option Strict On
Option Explicit On

Imports System.Text
Imports System.ComponentModel
Imports Garrovik.ObjectData
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Communication

Namespace ObjectData
   ''' <summary>
   ''' Parametergruppe
   ''' </summary>
   ''' <remarks></remarks>
   <System.Serializable()> _
   <clsClassDescriptorAttribut(enTableNames.PCParameterDefinition)> _
   Public Class clsPCParamCommon
      Implements ISerializationInterface

#Region "overrides"
      ''' <summary>
      ''' Carries the foreign-key descriptor that relates column FK_P_TypeID to the ID column of the
      ''' PCParameterType table.
      ''' </summary>
      <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_P_TypeID", enTableNames.PCParameterType, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
      Private Shared oFK_ParamType As Object
#End Region

      ''' <summary>
      ''' Shared by every instance and read only in the Unit setter, so units assigned before this
      ''' is switched on keep their plain digits.
      ''' </summary>
      Public Shared bReplaceUnitExponent As Boolean = False

      Public Sub New()
      End Sub

      ''' <summary>
      ''' Das aktuelle SessionData für den Zugriff auf die Read-Write-Flags.
      ''' </summary>
      Public Property SessionData As ISessionData = Nothing

      Private intID As Integer
      <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.PCParameterDefinition, True)> _
      Public Property ID() As Integer
         Get
            Return intID
         End Get
         Set(ByVal value As Integer)
            intID = value
         End Set
      End Property

      Private strUnit As String = ""
      <clsFieldDescriptor("P_Unit", GetType(String), "", False, enTableNames.PCParameterDefinition, False)> _
      Public Property Unit() As String
         Get
            Return strUnit
         End Get
         Set(ByVal value As String)
            ' When the flag is off the value is stored untouched. When it is on, every digit 2 and
            ' 3 is replaced, so "mm2" becomes "mm²" and "m3/h" becomes "m³/h", and the getter then
            ' returns the converted text.
            If Not bReplaceUnitExponent Then
               strUnit = value
               Return
            End If

            strUnit = value

            ' für korrekte anzeige die hoch 2 und hoch 3 richtig umsetzen
            If strUnit.Contains("2") Then
               strUnit = strUnit.Replace("2", ChrW(178))
            End If
            If strUnit.Contains("3") Then
               strUnit = strUnit.Replace("3", ChrW(179))
            End If
         End Set
      End Property

      ''' <summary>
      ''' Comma-separated security role IDs allowed to see the parameter; the setter calls Split on
      ''' the value, so assigning Nothing throws.
      ''' </summary>
      Private strSecVisible As String
      <clsFieldDescriptor("Sec_Visible", GetType(String), "", False, enTableNames.PCParameterDefinition, False)> _
      Public Property SecVisible() As String
         Get
            Return strSecVisible
         End Get
         Set(ByVal value As String)
            strSecVisible = value

            ' Entries are matched later as exact strings against role IDs, so "3,7" admits roles 3
            ' and 7, while a space after a comma would keep that entry from matching.
            strarSecVisible = strSecVisible.Split(","c)
         End Set
      End Property

      Private strSecEditable As String
      <clsFieldDescriptor("Sec_Editable", GetType(String), "", False, enTableNames.PCParameterDefinition, False)> _
      Public Property SecEditable() As String
         Get
            Return strSecEditable
         End Get
         Set(ByVal value As String)
            strSecEditable = value

            ' Keeps the editable role array in step with the raw string, for the lookup in
            ' isParameterFWIndependentEditable4SecurityRole.
            strarSecEditable = strSecEditable.Split(","c)
         End Set
      End Property

      Private strCBTypeVisible As String
      <clsFieldDescriptor("CBType_Visible", GetType(String), "", False, enTableNames.PCParameterDefinition, False)> _
      Public Property CBType_Visible() As String
         Get
            Return strCBTypeVisible
         End Get
         Set(ByVal value As String)
            strCBTypeVisible = value
            ' Entries are device type numbers (the integer value of EnumDevice) as text, for
            ' example "2,5".
            strarCBTypeVisible = strCBTypeVisible.Split(","c)
         End Set
      End Property

      Private strCBTypeEditable As String
      <clsFieldDescriptor("CBType_Editable", GetType(String), "", False, enTableNames.PCParameterDefinition, False)> _
      Public Property CBType_Editable() As String
         Get
            Return strCBTypeEditable
         End Get
         Set(ByVal value As String)
            strCBTypeEditable = value
            strarCBTypeEditable = strCBTypeEditable.Split(","c)
         End Set
      End Property

      Private strCBType_SecRolesExclude As String
      <clsFieldDescriptor("CBType_SecRolesExclude", GetType(String), "", False, enTableNames.PCParameterDefinition, False)> _
      Public Property CBType_SecRolesExclude() As String
         Get
            Return strCBType_SecRolesExclude
         End Get
         Set(ByVal value As String)
            strCBType_SecRolesExclude = value
            ' Roles listed here skip the device type restriction entirely; see
            ' isVisible4ControlboxType and isEditable4ControlboxType.
            strarCBType_SecRolesExclude = strCBType_SecRolesExclude.Split(","c)
         End Set
      End Property

      ''' <summary>
      ''' Backing field for both ParameterType (integer view, used for the database column) and
      ''' ParameterTypeEnum (enum view).
      ''' </summary>
      Private oParamType As enDatatypes
      <clsFieldDescriptor("FK_P_Type", GetType(Integer), -1, False, enTableNames.PCParameterDefinition, False)> _
      Public Property ParameterType() As Integer
         Get
            Return CInt(oParamType)
         End Get
         Set(ByVal value As Integer)
            ' CType does not check the value, so an integer with no matching enum member is stored
            ' as is and later falls to Case Else in ParameterType_Type.
            oParamType = CType(value, enDatatypes)
         End Set
      End Property


      Private bIgnoreHiddenCompare As Boolean = False
      <clsFieldDescriptor("IgnoreHiddenCompare", GetType(Boolean), False, False, enTableNames.PCParameterDefinition, False)> _
      Public Property IgnoreHiddenCompare() As Boolean
         Get
            Return bIgnoreHiddenCompare
         End Get
         Set(ByVal value As Boolean)
            bIgnoreHiddenCompare = value
         End Set
      End Property

      Public Property ParameterTypeEnum() As enDatatypes
         Get
            Return oParamType
         End Get
         Set(ByVal value As enDatatypes)
            oParamType = value
         End Set
      End Property

      Public ReadOnly Property ParameterType_Type As Type
         Get
            ' NOT_SPECIFIED is treated like DECIMAL; every other enum value maps to Object.
            Select Case ParameterTypeEnum
               Case enDatatypes.BOOLEAN
                  Return GetType(Boolean)
               Case enDatatypes.BYTE
                  Return GetType(Byte)
               Case enDatatypes.DECIMAL
                  Return GetType(Decimal)
               Case enDatatypes.NOT_SPECIFIED
                  Return GetType(Decimal)
               Case Else
                  Return GetType(Object)
            End Select
         End Get
      End Property


      Public Property ParameterName() As String
         Get
            ' In VB an unset (Nothing) name compares equal to "", so both an empty and an unset
            ' name fall back to the helper's Shorttext, and to "" when there is no helper.
            If strParametername <> "" Then
               Return strParametername
            ElseIf strParametername = "" And oHelper IsNot Nothing Then
               Return oHelper.Shorttext
            Else
               Return ""
            End If
         End Get
         Set(ByVal value As String)
            strParametername = value
         End Set
      End Property
      Private strParametername As String

      Private oHelper As clsHelper
      Public Property Helper() As clsHelper
         Get
            Return oHelper
         End Get
         Set(ByVal value As clsHelper)
            oHelper = value
         End Set
      End Property
      ''' <summary>
      ''' Starts as an empty list, so toXML writes no helper entries until items are added.
      ''' </summary>
      Private lstHelperList As New List(Of clsHelper)
      Public Property HelperList() As List(Of clsHelper)
         Get
            Return lstHelperList
         End Get
         Set(ByVal value As List(Of clsHelper))
            lstHelperList = value
         End Set
      End Property

      Private oGUIElementType As enGUIElementType = enGUIElementType.NOT_SPECIFIED
      Public Property GUIElementType() As enGUIElementType
         Get
            Return oGUIElementType
         End Get
         Set(ByVal value As enGUIElementType)
            oGUIElementType = value
         End Set
      End Property

      Private bIsLocalParameter As Boolean = False
      <clsFieldDescriptor("P_LocalParam", GetType(Boolean), False, False, enTableNames.PCParameterDefinition, False)> _
      Public Property IsLocalParameter() As Boolean
         Get
            Return bIsLocalParameter
         End Get
         Set(ByVal value As Boolean)
            bIsLocalParameter = value
         End Set
      End Property

      ''' <summary>
      ''' Liefert, ob auf das Objekt zugegriffen werden darf. Er muss dazu nun alles prüfen. Also die Rolle VOM CUSTOMER holen und testen ob er Zugriff hat? DAS WIRD DER SIMPELSTE FALL SEIN
      ''' </summary>
      ''' <param name="oCustomer"></param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Public Function isParameterFWIndependentVisible4Customer(ByVal oCustomer As clsCustomer) As Boolean
         ' When SessionData resolves no role for the customer, ret stays False and the result is
         ' False.
         Dim ret As Boolean = False

         Dim oSecRole As clsSecurityrole = Me.SessionData.getSecurityRoleFromCustomer(oCustomer)
         If oSecRole IsNot Nothing Then
            ret = Me.isParameterFWIndependentVisible4SecurityRole(oSecRole)
         End If

         ' Plain And evaluates both sides, so the controlbox check still runs when the role is
         ' missing; it then receives Nothing and returns True, which leaves the result False.
         Return ret And Me.isVisible4ControlboxType4Role(oSecRole)
      End Function
      Public Function isParameterFWIndependentVisible4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
         Dim ret As Boolean = False
         If oSecurityRole IsNot Nothing Then
            ' For example, with SecVisible "1,4" a role whose ID is 4 gives "4", found at index 1,
            ' so the role list admits it.
            ret = System.Array.IndexOf(strarSecVisible, oSecurityRole.ID.ToString) > -1
         End If

         Return ret And Me.isVisible4ControlboxType4Role(oSecurityRole)
      End Function

      ''' <summary>
      ''' Arrays declared with upper bound -1 start empty, so before the setters run no role or
      ''' device number is ever found.
      ''' </summary>
      Private Dim strarSecEditable(-1) As String
      Private Dim strarSecVisible(-1) As String
      Private Dim strarCBTypeEditable(-1) As String
      Private Dim strarCBTypeVisible(-1) As String

      Private Dim strarCBType_SecRolesExclude(-1) As String

      Private ReadOnly Property IsFWIndependentVisible As Boolean
         Get
            ' With no role in the session the parameter counts as visible; only a role that is
            ' present can restrict it.
            If SessionData.SecurityRole IsNot Nothing Then
               Return isParameterFWIndependentVisible4SecurityRole(SessionData.SecurityRole)
            End If

            Return True
         End Get
      End Property

      Public Function isParameterFWIndependentEditable4Customer(ByVal oCustomer As clsCustomer) As Boolean
         ' In diagnostics mode every editability check returns False before the role is looked at.
         If SessionData.IsDiagnosticsModeActive = True Then Return False ' könnte man noch entfernen wenn bei diag mode die sec-rolle der diag-mode rolle gesetzt wird

         Dim ret As Boolean = False

         Dim oSecRole As clsSecurityrole = Me.SessionData.getSecurityRoleFromCustomer(oCustomer)
         If oSecRole IsNot Nothing Then
            ret = Me.isParameterFWIndependentEditable4SecurityRole(oSecRole)
         End If

         ' Same pattern as the visibility check: a missing role gives False, otherwise both the
         ' role list and the device type check must pass.
         Return ret And Me.isEditable4ControlboxType4Role(oSecRole)
      End Function

      Public Function isParameterFWIndependentEditable4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
         If SessionData.IsDiagnosticsModeActive = True Then Return False ' könnte man noch entfernen wenn bei diag mode die sec-rolle der diag-mode rolle gesetzt wird

         Dim ret As Boolean = False
         If oSecurityRole IsNot Nothing Then
            ret = System.Array.IndexOf(strarSecEditable, oSecurityRole.ID.ToString) > -1
         End If

         Return ret And Me.isEditable4ControlboxType4Role(oSecurityRole)
      End Function

      Private ReadOnly Property IsFWIndependentEditable As Boolean
         Get
            If SessionData.IsDiagnosticsModeActive = True Then Return False ' könnte man noch entfernen wenn bei diag mode die sec-rolle der diag-mode rolle gesetzt wird

            If SessionData.SecurityRole IsNot Nothing Then
               Return isParameterFWIndependentEditable4SecurityRole(SessionData.SecurityRole)
            End If

            Return True
         End Get
      End Property

      ''' <summary>
      ''' Checks the device type restriction for the role currently held in SessionData.
      ''' </summary>
      Public Function isVisible4ControlboxType() As Boolean
         Return Me.isVisible4ControlboxType4Role(SessionData.SecurityRole)
      End Function

      Private Function isVisible4ControlboxType(ByVal oControlbox As clsControlbox, ByVal oSecurityRole As clsSecurityrole) As Boolean
         Return isVisible4ControlboxType(oControlbox.DeviceTypeEn, oSecurityRole)
      End Function

      ''' <summary>
      ''' Without a controlbox in the session the device restriction cannot apply, so the result is
      ''' True.
      ''' </summary>
      Private Function isVisible4ControlboxType4Role(ByVal oSecurityRole As clsSecurityrole) As Boolean
         Dim oCB As clsControlbox = SessionData.getControlbox()
         If oCB IsNot Nothing Then
            Return Me.isVisible4ControlboxType(oCB, oSecurityRole)
         Else
            Return True
         End If
      End Function

      Private Function isVisible4ControlboxType(ByVal oControlboxType As Communication.Communication.EnumDevice, ByVal oSecurityRole As clsSecurityrole) As Boolean
         ' An empty or unset CBType_Visible list, or no role, means no device restriction and
         ' yields True. An unset list counts as empty because Nothing <> "" is False in VB.
         If strCBTypeVisible <> "" AndAlso oSecurityRole IsNot Nothing Then
            If oSecurityRole Is Nothing OrElse System.Array.IndexOf(strarCBType_SecRolesExclude, oSecurityRole.ID.ToString) <= -1 Then
               ' Example: CBType_Visible "2,5", device value 5, role ID 3 not listed in
               ' CBType_SecRolesExclude, gives "5" found, so True; device value 4 would give
               ' False.
               Return System.Array.IndexOf(strarCBTypeVisible, CInt(oControlboxType).ToString) > -1
            Else
               Return True
            End If
         Else
            Return True
         End If
      End Function

      Public Function isEditable4ControlboxType() As Boolean
         If SessionData.IsDiagnosticsModeActive = True Then Return False ' könnte man noch entfernen wenn bei diag mode die sec-rolle der diag-mode rolle gesetzt wird

         Return Me.isEditable4ControlboxType4Role(SessionData.SecurityRole)
      End Function

      Private Function isEditable4ControlboxType(ByVal oControlbox As clsControlbox, ByVal oSecurityRole As clsSecurityrole) As Boolean
         Return isEditable4ControlboxType(oControlbox.DeviceTypeEn, oSecurityRole)
      End Function

      Private Function isEditable4ControlboxType4Role(ByVal oSecurityRole As clsSecurityrole) As Boolean
         Dim oCB As clsControlbox = SessionData.getControlbox()
         If oCB IsNot Nothing Then
            Return Me.isEditable4ControlboxType(oCB, oSecurityRole)
         Else
            Return True
         End If
      End Function

      Private Function isEditable4ControlboxType(ByVal oControlboxType As Communication.Communication.EnumDevice, ByVal oSecurityRole As clsSecurityrole) As Boolean
         ' Repeats the diagnostics block here, so even a direct call with a given device type is
         ' refused in that mode.
         If SessionData.IsDiagnosticsModeActive = True Then Return False ' könnte man noch entfernen wenn bei diag mode die sec-rolle der diag-mode rolle gesetzt wird

         If strCBTypeEditable <> "" AndAlso oSecurityRole IsNot Nothing Then
            If oSecurityRole Is Nothing OrElse System.Array.IndexOf(strarCBType_SecRolesExclude, oSecurityRole.ID.ToString) <= -1 Then
               ' Same lookup as for visibility, but against the CBType_Editable list.
               Return System.Array.IndexOf(strarCBTypeEditable, CInt(oControlboxType).ToString) > -1
            Else
               Return True
            End If
         Else
            Return True
         End If
      End Function

      Public Overrides Function ToString() As String
         ' Lists and controls that display this object show the parameter name or, failing that,
         ' the helper's short text.
         Return Me.ParameterName
      End Function

      Public Function toXML() As String Implements ISerializationInterface.toXML
         Dim strparaXML As New StringBuilder

         ' Assigns a fresh helper when none is set, so toXML changes the object and the serialized
         ' XML always includes a helper.
         If Helper Is Nothing Then Helper = New clsHelper
         strparaXML.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False))

         Dim strHelperXml As New StringBuilder
         ' Helper XML is collected separately so it can be placed before this object's closing tag
         ' in HelpXml.
         For Each oHlp As clsHelper In HelperList
            strHelperXml.Append(oHlp.toXML)
         Next

         Dim strClosingTag = SQLDBXMLStore.clsXmlHelper.getClosingTagFromObject(Me.GetType)
         ' Needs SessionData and its XMLZipFileHandler to be set. Each call appends the opening
         ' XML, then the helpers, then the closing tag, so calling toXML twice writes this
         ' parameter into HelpXml twice.
         With Me.SessionData.XMLZipFileHandler
            .HelpXml.Append(strparaXML.ToString)
            .HelpXml.Append(strHelperXml.ToString)
            .HelpXml.Append(strClosingTag)
         End With

         ' The returned string holds only this object's own XML and closing tag; the helper list
         ' is written only to HelpXml.
         strparaXML.Append(strClosingTag)
         Return strparaXML.ToString()
      End Function
   End Class

End Namespace
