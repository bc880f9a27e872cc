' Evaluates a stored rule formula against parameter values: each '?' in the formula is replaced,
' in argument order, by the value and a readable name of the matching PC or firmware parameter.
' The resulting text goes to a subclass, which judges it as a boolean or turns it into a value
' string. Callers enter through the solve and update methods. These clear the result list, choose
' which array positions to evaluate (every index combination, or only those picked by the
' per-argument RulesLimitation string), and call one of the two parseFormula overloads for each
' position. Whether a rule runs at all depends on the session's security role and the current
' control box type. Almost every member reads and writes through the field o, which starts as this
' object and can be repointed to another build of the same rule held by the build-list helper.
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Communication
Imports Garrovik.GUICommunication
Imports Garrovik.Logging
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging
Imports System.Text


Namespace ObjectData

    ''' <summary>
    ''' Subclasses supply only the two verdict functions that receive the parsed clsRulesResult.
    ''' Limitation parsing, permission checks, index selection and placeholder substitution all live
    ''' here. The clsFieldDescriptor attributes tie properties to named fields of the Rules table
    ''' for storage.
    ''' </summary>
    <Serializable()> _
    <Garrovik.SQLDBXMLStore.clsClassDescriptorAttribut(enTableNames.Rules)> _
    Public MustInherit Class clsRulesResolver
        Implements ISerializationInterface
        Implements Garrovik.CBCommunicationDataElement.IRulesObserverInterface
        Implements IBuildNr


        Protected intID As Integer
        Protected intFK_FirmwareID As Integer
        Protected oFirmware As clsFirmware
        ''' <summary>
        ''' Raw formula text; each '?' is a placeholder filled by the argument at the same position
        ''' in lstArguments, so the first argument fills the first '?', and so on.
        ''' </summary>
        Protected strFormula As String
        ''' <summary>
        ''' Working text built by parseFormula on each call and reset at its start; it holds the
        ''' formula with every placeholder replaced by a value.
        ''' </summary>
        Protected strFormulaResolved As String
        ''' <summary>
        ''' Order matters: the parse walks this list and pairs each entry with the next unused '?'
        ''' in the formula.
        ''' </summary>
        Protected lstArguments As List(Of clsPCFWMappingArguments)

        ''' <summary>
        ''' The numeric and enum forms of the direction are kept in step by the MappingType and
        ''' MappingTypeEnum setters, so change them through those properties rather than directly.
        ''' </summary>
        Protected intMappingType As Integer
        Protected oMappingType As enRulesDirection

        ''' <summary>
        ''' The numeric and enum forms of the dependency kind are kept in step by the RulesType and
        ''' RulesTypeEnum setters in the same way.
        ''' </summary>
        Protected intRulesDependency As Integer
        Protected oDependencyType As enRulesDependency

        Protected strDescription As String
        ''' <summary>
        ''' Published copy of strFormulaResolved, written at the end of a parse; the parseFormula
        ''' overloads differ in when they skip this copy.
        ''' </summary>
        Protected strFormulaResolvedValue As String

        Protected strFormulaResolvedName As String

        Protected bIsFormulaValid As Boolean

        ''' <summary>
        ''' Result of splitting ValueRuleUnitPattern on '|'; it stays Nothing until that property is
        ''' set, and the two unit getters index it without checking.
        ''' </summary>
        Protected arValueRuleUnit As String()

        ''' <summary>
        ''' Filled by updateValueRules from the value rule's result at position (1,1,1); it is set
        ''' to 0 when that result does not convert to a decimal.
        ''' </summary>
        Protected decValueRuleCalcFactor As Decimal

        Protected strValueRuleUnitPattern As String = ""
        Protected strValueRuleDescription As String = ""
        Protected intValueRuleUnitType As Integer

        ''' <summary>
        ''' Override values for PC arguments, keyed 'argumentID;index;x;y', which getPCValueResolved
        ''' consults for value rules before reading the parameter set.
        ''' </summary>
        Protected dicValueRuleValueReplaceList As New Dictionary(Of String, Object)


        ''' <summary>
        ''' RulesLimitation text holds one ';'-separated entry per argument, and each entry is a
        ''' ','-separated list, e.g. '?;1,?,!' gives the first argument {'?'} and the second
        ''' {'1','?','!'}.
        ''' </summary>
        Protected strRulesLimitationIndizes As String = ""
        Protected arRulesLimitation As String() = {}
        ''' <summary>
        ''' Split limitation lists grouped first by argument Order, then by the argument itself; it
        ''' is filled by parseRulesLimitation.
        ''' </summary>
        Protected dictRulesLimitation As New SortedDictionary(Of Integer, Dictionary(Of clsPCFWMappingArguments, String()))


        ''' <summary>
        ''' When set, a single detail's limited evaluation takes every position not marked '!', and
        ''' an unlimited evaluation goes through solveAllBoolean over the whole parameter set.
        ''' </summary>
        Protected bSolveAllRules As Boolean = False

        ''' <summary>
        ''' Comma list of device type numbers the rule may run on; it is compared against CInt of
        ''' the control box device type as text.
        ''' </summary>
        Protected strCBType_Execute As String
        Protected strarCBType_Execute As String() = {}
        ''' <summary>
        ''' Comma list of security role IDs that skip the device type check entirely.
        ''' </summary>
        Protected strCBType_SecRolesExclude As String
        Protected strarCBType_SecRolesExclude As String() = {}
        Protected intFK_UpdateParameter_extID As Integer

        Protected intExecutionLevel As Integer = 0


        ''' <summary>
        ''' Comma list of security role IDs allowed to run the rule; when it and CBType_Execute are
        ''' both empty, the rule is always executable.
        ''' </summary>
        Protected strSecExecute As String = ""
        Protected strarSecExecute As String() = {}


        ''' <summary>
        ''' oActualBuildObject is the build that o points to after a switch; oBuildNrListHelper
        ''' holds all builds and is created by addBuildToSL or setBuildsList.
        ''' </summary>
        Protected oActualBuildObject As clsRulesResolver
        Protected oBuildNrListHelper As clsBuildListHelper

        Protected intBuildNr As Integer = 0

        ''' <summary>
        ''' Redirect target for nearly every property and solve call. It starts as this object, and
        ''' setActiveBaseObject or setActiveBaseObjectLastBuildNr repoint it. Calls written as
        ''' o.method run with the build as Me, so members read without o, such as SessionData,
        ''' Firmware and AllowEmptyArgumentList, then come from that build object.
        ''' </summary>
        Protected o As clsRulesResolver = Me


        Private _SessionData As ISessionData
        ''' <summary>
        ''' Set once the limitation dictionary has been built, and nothing in this class clears it;
        ''' to take effect, RulesLimitationIndizes must therefore be set before the first successful
        ''' parse.
        ''' </summary>
        Private bRulesLimitationParsed As Boolean = False

        Private _AllowEmptyArgumentList As Boolean

        ''' <summary>
        ''' Gives the boolean verdict for a parsed result whose FormulaResolvedValue holds the
        ''' formula with all placeholders replaced.
        ''' </summary>
        Protected MustOverride Function solveBoolean(oRulesResult As clsRulesResolver.clsRulesResult) As Boolean

        ''' <summary>
        ''' Computes the value string for a parsed result; its output is what solveString and
        ''' updateValueRules return or convert.
        ''' </summary>
        Protected MustOverride Function solveValue(oRulesResult As clsRulesResolver.clsRulesResult) As String

        ''' <summary>
        ''' Field initializers have already run here, so o is this object and the result list
        ''' exists; the check only creates a list when none is present, and the resolved texts start
        ''' empty with the formula marked invalid.
        ''' </summary>
        Public Sub New()

            If o.RulesResultList Is Nothing Then
                o.RulesResultList = New List(Of clsRulesResult)
            End If

            o.strFormulaResolvedValue = ""
            o.strFormulaResolvedName = ""
            o.bIsFormulaValid = False

        End Sub

        ''' <summary>
        ''' Supplies the security role, the customer-to-role lookup, the current control box and PC
        ''' parameter names. IsExecutable reads it whenever the rule has a permission list, so it
        ''' must be set before solving such rules.
        ''' </summary>
        Property SessionData() As ISessionData
            Get
                Return _SessionData
            End Get
            Set(ByVal value As ISessionData)
                _SessionData = value
            End Set
        End Property


        ''' <summary>
        ''' Stored through o, so after a build switch this reports the active build's ID.
        ''' </summary>
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.Rules, True)> _
        Property ID() As Integer Implements IBuildNr.ID
            Get
                Return o.intID
            End Get
            Set(ByVal value As Integer)
                o.intID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.Rules, True)> _
        Property FK_FirmwareID() As Integer
            Get
                Return o.intFK_FirmwareID
            End Get
            Set(ByVal value As Integer)
                o.intFK_FirmwareID = value
            End Set
        End Property

        ''' <summary>
        ''' Not routed through o; each object holds its own firmware. Its ParameterStructureTypeEn
        ''' decides whether parameters are looked up through the interlock endpoint and whether the
        ''' caller's parameter set is replaced by the firmware's first active set.
        ''' </summary>
        Property Firmware() As clsFirmware
            Get
                Return oFirmware
            End Get
            Set(ByVal value As clsFirmware)
                oFirmware = value
            End Set
        End Property


        <clsFieldDescriptor("Formular", GetType(String), "", False, enTableNames.Rules, False)> _
        Property Formula() As String
            Get
                Return o.strFormula
            End Get
            Set(ByVal value As String)
                o.strFormula = value
            End Set
        End Property

        ''' <summary>
        ''' The ';' split happens on every set, while the per-argument ',' split waits for
        ''' parseRulesLimitation. Setting '' yields {''}, which IsRulesLimitationAvailable treats as
        ''' no limitation.
        ''' </summary>
        <clsFieldDescriptor("RulesLimitation", GetType(String), "", False, enTableNames.Rules, False)> _
        Property RulesLimitationIndizes() As String
            Get
                Return o.strRulesLimitationIndizes
            End Get
            Set(ByVal value As String)
                o.strRulesLimitationIndizes = value
                o.arRulesLimitation = value.Split(";"c)
            End Set
        End Property

        ''' <summary>
        ''' True when the split has more than one part or a single non-empty part: '' gives False,
        ''' '?' gives True, and ';' gives True because it splits into two empty parts. The initial
        ''' empty array also gives False.
        ''' </summary>
        ReadOnly Property IsRulesLimitationAvailable() As Boolean
            Get
                If o.arRulesLimitation IsNot Nothing Then
                    Return o.arRulesLimitation.Length > 1 Or (o.arRulesLimitation.Length = 1 AndAlso o.arRulesLimitation(0) <> "")
                End If
                Return False
            End Get
        End Property
        Private ReadOnly Property SeparatedRulesLimitation() As String()
            Get
                Return o.arRulesLimitation
            End Get
        End Property

        ''' <summary>
        ''' Reading this triggers parsing on first use; after a successful parse the same dictionary
        ''' comes back on every read.
        ''' </summary>
        Public ReadOnly Property RulesLimitationDictionary() As SortedDictionary(Of Integer, Dictionary(Of clsPCFWMappingArguments, String()))
            Get
                o.parseRulesLimitation()
                Return o.dictRulesLimitation
            End Get
        End Property

        ''' <summary>
        ''' Reflects the most recent parseFormula call on o, and is '' when that call returned
        ''' early.
        ''' </summary>
        Protected ReadOnly Property ParsedFormula() As String
            Get
                Return o.strFormulaResolved
            End Get
        End Property

        ''' <summary>
        ''' Builds dictRulesLimitation at most once per object. With no limitation, it installs an
        ''' empty dictionary and marks itself done. With a limitation, it needs exactly one ';' part
        ''' per argument and a rule type other than VALUE. Otherwise it leaves an empty dictionary
        ''' without marking itself done, so the next call tries again, for example after
        ''' ArgumentList is set.
        ''' </summary>
        Private Sub parseRulesLimitation()

            If Not bRulesLimitationParsed Then
                If IsRulesLimitationAvailable Then

                    o.dictRulesLimitation = New SortedDictionary(Of Integer, Dictionary(Of clsPCFWMappingArguments, String()))

                    ' Example: 'x;y' with three arguments leaves here; every later index lookup
                    ' then yields -2, because no argument is found in the dictionary.
                    If o.SeparatedRulesLimitation.Length <> o.ArgumentList.Count OrElse (o.RulesTypeEnum = enRulesDependency.VALUE) Then
                        Exit Sub
                    End If

                    Dim i As Integer = 0
                    ' The i-th ';' part goes to the i-th argument. Arguments sharing an Order land
                    ' in the same inner dictionary, and an argument already present under its
                    ' Order keeps its first list.
                    For Each oArg As clsPCFWMappingArguments In o.ArgumentList

                        If Not (o.dictRulesLimitation.ContainsKey(oArg.Order)) Then
                            Dim dictArgLIMIT As New Dictionary(Of clsPCFWMappingArguments, String())
                            dictArgLIMIT.Add(oArg, o.SeparatedRulesLimitation(i).Split(","c))
                            o.dictRulesLimitation.Add(oArg.Order, dictArgLIMIT)
                        ElseIf Not o.dictRulesLimitation(oArg.Order).ContainsKey(oArg) Then
                            o.dictRulesLimitation(oArg.Order).Add(oArg, o.SeparatedRulesLimitation(i).Split(","c))
                        End If

                        i += 1
                    Next

                Else
                    o.dictRulesLimitation = New SortedDictionary(Of Integer, Dictionary(Of clsPCFWMappingArguments, String()))
                End If

                bRulesLimitationParsed = True
            End If
        End Sub

        ''' <summary>
        ''' Split on '|' into a pair: 'a|b' gives ValueRuleUnitToReplace 'a' and
        ''' ValueRuleReplaceUnit 'b'; with no '|' both getters return ''.
        ''' </summary>
        <clsFieldDescriptor("ValueRuleUnit", GetType(String), "", False, enTableNames.Rules, False)> _
        Property ValueRuleUnitPattern() As String
            Get
                Return o.strValueRuleUnitPattern
            End Get
            Set(ByVal value As String)
                o.strValueRuleUnitPattern = value
                o.arValueRuleUnit = value.Split("|"c)
            End Set
        End Property

        ''' <summary>
        ''' Requires ValueRuleUnitPattern to have been set, since arValueRuleUnit is created only by
        ''' its setter.
        ''' </summary>
        ReadOnly Property ValueRuleUnitToReplace() As String
            Get
                If o.arValueRuleUnit.Length >= 2 Then
                    Return o.arValueRuleUnit(0)
                End If
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Same precondition as ValueRuleUnitToReplace; a pattern like 'a|b|c' still returns only
        ''' the second part.
        ''' </summary>
        ReadOnly Property ValueRuleReplaceUnit() As String
            Get
                If o.arValueRuleUnit.Length >= 2 Then
                    Return o.arValueRuleUnit(1)
                End If
                Return ""
            End Get
        End Property


        <clsFieldDescriptor("ValueRuleDescription", GetType(String), "", False, enTableNames.Rules, False)> _
        Property ValueRulesDescription() As String
            Get
                Return o.strValueRuleDescription
            End Get
            Set(ByVal value As String)
                o.strValueRuleDescription = value
            End Set
        End Property

        <clsFieldDescriptor("ValueRuleUnitType", GetType(Integer), 0, False, enTableNames.Rules, False)> _
        Property ValueRuleUnitType() As Integer
            Get
                Return o.intValueRuleUnitType
            End Get
            Set(ByVal value As Integer)
                o.intValueRuleUnitType = value
            End Set
        End Property

        ''' <summary>
        ''' Plain cast, so a stored number with no matching member still converts;
        ''' getPCValueResolved only compares it with 0.
        ''' </summary>
        ReadOnly Property ValueRuleUnitTypeEn() As enValueRulesUnitType
            Get
                Return CType(o.intValueRuleUnitType, enValueRulesUnitType)
            End Get
        End Property


        ''' <summary>
        ''' Written at the end of a parse; the limitation overload of parseFormula leaves it
        ''' unchanged when it returns early.
        ''' </summary>
        ReadOnly Property FormulaResolvedValue() As String
            Get
                Return o.strFormulaResolvedValue
            End Get
        End Property

        ''' <summary>
        ''' Name text from the last parse, with each placeholder replaced by '&lt;name&gt;(i;x;y) '.
        ''' </summary>
        ReadOnly Property FormulaResolvedName() As String
            Get
                Return o.strFormulaResolvedName
            End Get
        End Property

        Property IsFormulaValid() As Boolean
            Get
                Return o.bIsFormulaValid
            End Get
            Set(ByVal value As Boolean)
                o.bIsFormulaValid = value
            End Set
        End Property

        <clsFieldDescriptor("R_Description", GetType(String), "", False, enTableNames.Rules, False)> _
        Property Description() As String
            Get
                Return o.strDescription
            End Get
            Set(ByVal value As String)
                o.strDescription = value
            End Set
        End Property

        ''' <summary>
        ''' 1 and 2 map to PC_PC and FW_FW. Any other number moves the enum to NOT_SPECIFIED, and
        ''' that setter writes -1 back here, so storing 7 ends as -1, unless the enum's current
        ''' numeric value is 0, in which case the number is kept. Each setter compares before
        ''' assigning, so the two never call each other endlessly.
        ''' </summary>
        <clsFieldDescriptor("FK_P_Rules_TypeID", GetType(Integer), -1, False, enTableNames.Rules, True)> _
        Property MappingType() As Integer
            Get
                Return o.intMappingType
            End Get
            Set(ByVal value As Integer)
                o.intMappingType = value
                Select Case value
                    Case 1
                        If o.MappingTypeEnum <> enRulesDirection.PC_PC Then
                            o.MappingTypeEnum = enRulesDirection.PC_PC
                        End If
                    Case 2
                        If o.MappingTypeEnum <> enRulesDirection.FW_FW Then
                            o.MappingTypeEnum = enRulesDirection.FW_FW
                        End If
                    Case Else
                        If CInt(o.MappingTypeEnum) <> 0 Then
                            o.MappingTypeEnum = enRulesDirection.NOT_SPECIFIED
                        End If
                End Select

            End Set
        End Property

        ''' <summary>
        ''' PC_PC writes 1, FW_FW writes 2 and any other member writes -1, through MappingType,
        ''' whose setter then sees the enum already matches and stops.
        ''' </summary>
        Property MappingTypeEnum() As enRulesDirection
            Get
                Return o.oMappingType
            End Get
            Set(ByVal value As enRulesDirection)
                o.oMappingType = value

                Select Case value

                    'all other dependencies are past but not supported yet
                    Case enRulesDirection.PC_PC
                        If o.MappingType <> 1 Then
                            o.MappingType = 1
                        End If

                    Case enRulesDirection.FW_FW
                        If o.MappingType <> 2 Then
                            o.MappingType = 2
                        End If

                    Case Else
                        If o.MappingType <> -1 Then
                            o.MappingType = -1
                        End If

                End Select
            End Set
        End Property

        ''' <summary>
        ''' Same scheme for dependency kinds: 1 DEPENDENCY, 2 VALUE, 3 VISIBILITY, 4 UPDATE, 5
        ''' TRANSMUTATION. Other numbers end as -1 by way of NOT_SPECIFIED, unless the enum's
        ''' numeric value is already 0.
        ''' </summary>
        <clsFieldDescriptor("DependencyID", GetType(Integer), -1, False, enTableNames.Rules, True)> _
        Property RulesType() As Integer
            Get
                Return o.intRulesDependency
            End Get
            Set(ByVal value As Integer)
                o.intRulesDependency = value
                Select Case value
                    Case 1
                        If o.RulesTypeEnum <> enRulesDependency.DEPENDENCY Then
                            o.RulesTypeEnum = enRulesDependency.DEPENDENCY
                        End If
                    Case 2
                        If o.RulesTypeEnum <> enRulesDependency.VALUE Then
                            o.RulesTypeEnum = enRulesDependency.VALUE
                        End If
                    Case 3
                        If o.RulesTypeEnum <> enRulesDependency.VISIBILITY Then
                            o.RulesTypeEnum = enRulesDependency.VISIBILITY
                        End If
                    Case 4
                        If o.RulesTypeEnum <> enRulesDependency.UPDATE Then
                            o.RulesTypeEnum = enRulesDependency.UPDATE
                        End If
                    Case 5
                        If o.RulesTypeEnum <> enRulesDependency.TRANSMUTATION Then
                            o.RulesTypeEnum = enRulesDependency.TRANSMUTATION
                        End If
                    Case Else
                        If CInt(o.RulesTypeEnum) <> 0 Then
                            o.RulesTypeEnum = enRulesDependency.NOT_SPECIFIED
                        End If
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Writes the matching number back through RulesType. VALUE also makes parseRulesLimitation
        ''' leave the dictionary empty and lets getPCValueResolved use the value replacement list.
        ''' </summary>
        Property RulesTypeEnum() As enRulesDependency
            Get
                Return o.oDependencyType
            End Get
            Set(ByVal value As enRulesDependency)
                o.oDependencyType = value
                Select Case value
                    Case enRulesDependency.DEPENDENCY
                        If o.RulesType <> 1 Then
                            o.RulesType = 1
                        End If
                    Case enRulesDependency.VALUE
                        If o.RulesType <> 2 Then
                            o.RulesType = 2
                        End If
                    Case enRulesDependency.VISIBILITY
                        If o.RulesType <> 3 Then
                            o.RulesType = 3
                        End If
                    Case enRulesDependency.UPDATE
                        If o.RulesType <> 4 Then
                            o.RulesType = 4
                        End If
                    Case enRulesDependency.TRANSMUTATION
                        If o.RulesType <> 5 Then
                            o.RulesType = 5
                        End If
                    Case Else
                        If o.RulesType <> -1 Then
                            o.RulesType = -1
                        End If
                End Select
            End Set
        End Property

        ''' <summary>
        ''' The default in the descriptor is -1, and this class does not read the value while
        ''' solving.
        ''' </summary>
        <clsFieldDescriptor("UpdateParameter_extID", GetType(Integer), -1, False, enTableNames.Rules, True)> _
        Property FK_UpdateParameter_extID() As Integer
            Get
                Return o.intFK_UpdateParameter_extID
            End Get
            Set(ByVal value As Integer)
                o.intFK_UpdateParameter_extID = value
            End Set
        End Property

        ''' <summary>
        ''' Split on ',' on every set. Role IDs are compared as exact strings, so '3' matches role 3
        ''' but ' 3' with a space does not.
        ''' </summary>
        <clsFieldDescriptor("Sec_Execute", GetType(String), "", False, enTableNames.Rules, False)> _
        Property Sec_Execute() As String
            Get
                Return o.strSecExecute
            End Get
            Set(ByVal value As String)
                o.strSecExecute = value
                o.strarSecExecute = o.strSecExecute.Split(","c)
            End Set
        End Property

        <clsFieldDescriptor("ExecutionLevel", GetType(Integer), 0, False, enTableNames.Rules, False)> _
        Property ExecutionLevel() As Integer
            Get
                Return o.intExecutionLevel
            End Get
            Set(ByVal value As Integer)
                o.intExecutionLevel = value
            End Set
        End Property

        <clsFieldDescriptor("SolveAllRules", GetType(Boolean), False, False, enTableNames.Rules, False)> _
        Property SolveAllRules() As Boolean
            Get
                Return o.bSolveAllRules
            End Get
            Set(ByVal value As Boolean)
                o.bSolveAllRules = value
            End Set
        End Property


        ''' <summary>
        ''' Split on ',' on every set, e.g. '3,5' allows device types 3 and 5 for roles that are not
        ''' excluded.
        ''' </summary>
        <clsFieldDescriptor("CBType_Execute", GetType(String), "", False, enTableNames.Rules, False)> _
        Property CBType_Execute() As String
            Get
                Return o.strCBType_Execute
            End Get
            Set(ByVal value As String)
                o.strCBType_Execute = value
                o.strarCBType_Execute = o.strCBType_Execute.Split(","c)
            End Set
        End Property

        ''' <summary>
        ''' Split on ',' on every set; listed role IDs get True from the device check whatever the
        ''' device type.
        ''' </summary>
        <clsFieldDescriptor("CBType_SecRolesExclude", GetType(String), "", False, enTableNames.Rules, False)> _
        Property CBType_SecRolesExclude() As String
            Get
                Return o.strCBType_SecRolesExclude
            End Get
            Set(ByVal value As String)
                o.strCBType_SecRolesExclude = value
                o.strarCBType_SecRolesExclude = o.strCBType_SecRolesExclude.Split(","c)
            End Set
        End Property

        ''' <summary>
        ''' Setting the list triggers limitation parsing, so RulesLimitationIndizes and RulesType
        ''' should be set first. A parse that fails its count check runs again on the next
        ''' RulesLimitationDictionary read.
        ''' </summary>
        Property ArgumentList() As List(Of clsPCFWMappingArguments)
            Get
                Return o.lstArguments
            End Get
            Set(ByVal value As List(Of clsPCFWMappingArguments))
                o.lstArguments = value
                o.parseRulesLimitation()
            End Set
        End Property

        ''' <summary>
        ''' Only the index-based parseFormula honors this: with no arguments it still returns a
        ''' result whose resolved text is the formula unchanged.
        ''' </summary>
        Property AllowEmptyArgumentList() As Boolean
            Get
                Return _AllowEmptyArgumentList
            End Get
            Set(ByVal value As Boolean)
                _AllowEmptyArgumentList = value
            End Set
        End Property


        ''' <summary>
        ''' VB string '=' treats Nothing as '', so a Sec_Execute or CBType_Execute that was never
        ''' set also counts as empty.
        ''' </summary>
        Private ReadOnly Property IsAlwaysExecutable() As Boolean
            Get
                Return (Me.Sec_Execute = "" And Me.CBType_Execute = "")
            End Get
        End Property

        ''' <summary>
        ''' An unrestricted rule is always executable. Otherwise a security role is required, and
        ''' both the role list and the device type check must pass. The role check looks only at
        ''' Sec_Execute, so a rule that sets only CBType_Execute finds no role there and is not
        ''' executable.
        ''' </summary>
        ReadOnly Property IsExecutable() As Boolean
            Get
                If IsAlwaysExecutable Then
                    Return True
                End If

                If Me.SessionData.SecurityRole IsNot Nothing Then
                    Return isRuleExecutable4CurrentSecurityRole() _
                        And isRuleExecutable4ControlboxType()
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' With no current control box there is nothing to check against, so the answer is True.
        ''' </summary>
        Private Function isRuleExecutable4ControlboxType() As Boolean

            Dim oCBCurrent As clsControlbox = Me.SessionData.getControlbox
            If oCBCurrent IsNot Nothing Then
                Return isRuleExecutable4ControlboxType(oCBCurrent, Me.SessionData.SecurityRole)
            End If

            Return True
        End Function

        ' Für Typen-Export
        Private Function isRuleExecutable4ControlboxType(oControlbox As clsControlbox, oSecurityRole As clsSecurityrole) As Boolean

            ' Reduces the control box to its device type so that the device-type overload does the
            ' comparison.
            Return isRuleExecutable4ControlboxType(oControlbox.DeviceTypeEn, oSecurityRole)

        End Function

        ''' <summary>
        ''' Applies only when CBType_Execute is non-empty and a role is given. A role listed in
        ''' CBType_SecRolesExclude bypasses the check and gets True; any other role needs the device
        ''' number in CBType_Execute. Example: execute '3,5' and exclude '7' give role 7 on device 4
        ''' True, role 2 on device 4 False, role 2 on device 5 True.
        ''' </summary>
        Private Function isRuleExecutable4ControlboxType(oControlboxType As Global.GarroVik.Communication.Base.DataTypes.EDevice, oSecurityRole As clsSecurityrole) As Boolean

            If o.strCBType_Execute <> "" AndAlso oSecurityRole IsNot Nothing Then
                '''Kein ControlboxTyp definiert -> Kein Kunde ausgeschlossen ... Alle Kunden Arbeiten"
                If (oSecurityRole Is Nothing) OrElse (Array.IndexOf(o.strarCBType_SecRolesExclude, oSecurityRole.ID.ToString) <= -1) Then
                    'Says every Customer can work with that CBType
                    Return Array.IndexOf(o.strarCBType_Execute, CInt(oControlboxType).ToString) > -1
                End If
            End If

            Return True
        End Function

        Private Function isRuleExecutable4CurrentCustomer() As Boolean

            Return Me.isRuleExecutable4Customer(Me.SessionData.Customer)

        End Function

        ''' <summary>
        ''' Maps the customer to a security role through SessionData and applies only the role list;
        ''' no role found means not executable, unless the rule is unrestricted. Device types are
        ''' not checked on this path.
        ''' </summary>
        Private Function isRuleExecutable4Customer(ByVal oCustomer As clsCustomer) As Boolean

            If IsAlwaysExecutable Then
                Return True
            End If

            Dim executable As Boolean = False

            Dim oSecurityRole As clsSecurityrole = Me.SessionData.getSecurityRoleFromCustomer(oCustomer)


            If oSecurityRole IsNot Nothing Then
                executable = Me.isRuleExecutable4SecurityRole(oSecurityRole)
            End If

            Return executable

        End Function

        Private Function isRuleExecutable4CurrentSecurityRole() As Boolean

            Return Me.isRuleExecutable4SecurityRole(Me.SessionData.SecurityRole)

        End Function

        ''' <summary>
        ''' Exact string match of the role ID against the split Sec_Execute entries; a Nothing role
        ''' gives False for a restricted rule.
        ''' </summary>
        Private Function isRuleExecutable4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
            If IsAlwaysExecutable Then
                Return True
            End If

            Dim executable As Boolean = False

            If oSecurityRole IsNot Nothing Then
                executable = Array.IndexOf(o.strarSecExecute, oSecurityRole.ID.ToString) > -1
            End If

            Return executable
        End Function


        ''' <summary>
        ''' Appends to the active build's list without re-running limitation parsing, so a
        ''' dictionary already built stays as it is; the list must already exist.
        ''' </summary>
        Public Overridable Sub addArgument(ByVal oArg As clsPCFWMappingArguments)
            o.lstArguments.Add(oArg)
        End Sub

        ''' <summary>
        ''' Pairs each argument with the next '?' still in the formula. For each argument that gets
        ''' one, it reads the requested size from the parameter definition, through the interlock
        ''' endpoint when the firmware is an interlock type. The result is the largest size seen,
        ''' never below 1. Arguments past the last '?' and directions other than PC_PC or FW_FW add
        ''' nothing. Example: PC arguments with ArraySize_X 4 and 10 give 10 for ARRAY_X.
        ''' </summary>
        Public Function getAllArgumentsArraySize(ByVal oParamSet As clsParameterSet, ByVal intDimension As enArrayDimension) As Integer
            Dim intResVal As Integer
            Dim intMAX As Integer = 1
            Dim intBuffer As Integer = 0
            Dim strFormulaRest As String = o.strFormula
            Dim oPCParamGen As clsPCParameterGeneric
            Dim oFWParamComm As clsFWParamCommon

            If o.lstArguments IsNot Nothing AndAlso o.lstArguments.Count > 0 Then
                For Each oArg As clsPCFWMappingArguments In o.lstArguments
                    Dim intArgID As Integer = oArg.ArgumentID

                    intResVal = -1
                    intResVal = strFormulaRest.IndexOf("?")

                    If intResVal > -1 Then
                        ' The rest of the formula is cut to start at the found '?', and that '?'
                        ' is dropped after the lookup, so the next argument finds the following
                        ' placeholder.
                        strFormulaRest = strFormulaRest.Substring(intResVal, strFormulaRest.Length - intResVal)

                        Select Case o.MappingTypeEnum
                            Case enRulesDirection.PC_PC
                                Dim oFirmwarePC As clsFirmware = Me.Firmware
                                If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                                    oPCParamGen = Me.Firmware.FWInterlockEndpoint.getPCParameterGenericHT(oArg.ArgumentID, False, oFirmwarePC)
                                Else
                                    oPCParamGen = Me.Firmware.getPCParameterGenericHT(oArg.ArgumentID, True)
                                End If

                                Select Case intDimension

                                    Case enArrayDimension.ARRAY
                                        intBuffer = oPCParamGen.ArraySize
                                    Case enArrayDimension.ARRAY_X
                                        intBuffer = oPCParamGen.ArraySize_X
                                    Case enArrayDimension.ARRAY_Y
                                        intBuffer = oPCParamGen.ArraySize_Y
                                    Case Else
                                        intBuffer = oPCParamGen.ArraySize
                                End Select

                                If intBuffer > intMAX Then
                                    intMAX = intBuffer
                                End If

                            Case enRulesDirection.FW_FW
                                Dim oFirmwareFW As clsFirmware = Me.Firmware
                                If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                                    oFWParamComm = Me.Firmware.FWInterlockEndpoint.getFWParameterCommonHT(oArg.ArgumentID, False, oFirmwareFW)
                                    ' Assigns only the local copy of the parameter set; the sizes
                                    ' come from the FW common definition in any case.
                                    oParamSet = oFirmwareFW.ActiveParameterSetCollection.ParameterSetList(0)
                                Else
                                    oFWParamComm = Me.Firmware.getFWParameterCommonHT(oArg.ArgumentID, True)
                                End If
                                Select Case intDimension
                                    Case enArrayDimension.ARRAY
                                        intBuffer = oFWParamComm.ArraySize
                                    Case enArrayDimension.ARRAY_X
                                        intBuffer = oFWParamComm.ArraySize_X
                                    Case enArrayDimension.ARRAY_Y
                                        intBuffer = oFWParamComm.ArraySize_Y
                                    Case Else
                                        intBuffer = oFWParamComm.ArraySize
                                End Select

                                If intBuffer > intMAX Then
                                    intMAX = intBuffer
                                End If
                        End Select

                        strFormulaRest = strFormulaRest.Substring(1, strFormulaRest.Length - 1)
                    End If
                Next
            End If

            Return intMAX

        End Function

        ''' <summary>
        ''' Fills the per-dimension maxima for the caller's nested loops and returns the largest.
        ''' Example: sizes 8, 2 and 1 give iMax 8, iMax_X 2, iMax_Y 1 and a return of 8. A zero is
        ''' lifted to 1 so that each loop runs at least once.
        ''' </summary>
        Private Function getAbsoulteMaxArgumentArraySize(ByRef iMax As Integer, ByRef iMax_X As Integer, ByRef iMax_Y As Integer, oPS As clsParameterSet) As Integer

            iMax = o.getAllArgumentsArraySize(oPS, enArrayDimension.ARRAY)
            iMax_X = o.getAllArgumentsArraySize(oPS, enArrayDimension.ARRAY_X)
            iMax_Y = o.getAllArgumentsArraySize(oPS, enArrayDimension.ARRAY_Y)


            If iMax_X = 0 Then
                iMax_X = 1
            End If

            If iMax_Y = 0 Then
                iMax_Y = 1
            End If

            Return Math.Max(iMax, Math.Max(iMax_X, iMax_Y))
        End Function

        ''' <summary>
        ''' Convenience overload for callers that do not need the list of failing rules.
        ''' </summary>
        Public Function solveAllBoolean(ByVal oPS As clsParameterSet) As Boolean

            Return solveAllBoolean(oPS, New List(Of clsRulesResolver))

        End Function

        ''' <summary>
        ''' Replaces the caller's lstIncorrectRules with a new list, clears the results, then ANDs
        ''' the verdicts of every evaluated position. The rule adds itself (the active build) to the
        ''' list when any verdict is False. Every position is evaluated, even after a False one.
        ''' </summary>
        Public Function solveAllBoolean(ByVal oPS As clsParameterSet, ByRef lstIncorrectRules As List(Of clsRulesResolver)) As Boolean


            Dim bRes As Boolean = True
            Dim bResFormula As Boolean
            Dim iAbMaxSize As Integer = 0
            Dim iAbMaxSize_X As Integer = 0
            Dim iAbMaxSize_Y As Integer = 0


            lstIncorrectRules = New List(Of clsRulesResolver)
            o.clearOldRulesResults()

            ' One pass per limitation index, from 1 to the largest argument size. An index where
            ' any argument's entry is '!', missing or not a number is skipped and counts as True.
            If IsRulesLimitationAvailable Then
                ' An exception from the loop is caught and logged. The rule is then added to
                ' lstIncorrectRules, and bRes is False.
                Try

                    ' The upper bound is computed once when the loop starts, which also fills the
                    ' three per-dimension maxima.
                    For i As Integer = 1 To Me.getAbsoulteMaxArgumentArraySize(iAbMaxSize, iAbMaxSize_X, iAbMaxSize_Y, oPS)

                        bResFormula = True
                        If o.checkIsRulesLimitationDefined(i) Then
                            bResFormula = o.solveFormulaBoolean(i, oPS)
                        End If

                        bRes = bRes And bResFormula
                    Next
                    If Not bRes Then
                        lstIncorrectRules.Add(o)
                    End If

                Catch ex As Exception
                    ' Any exception from parsing or solving marks the whole rule as failing, not
                    ' just the index being processed.
                    clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / solveAllBoolean -> RulesLimitation not valid for Rules: " & o.ID & vbNewLine & ex.ToString)
                    bRes = False
                    lstIncorrectRules.Add(o)
                End Try

            Else


                ' Without a limitation every combination is solved: sizes 3, 2 and 1 give 3×2×1 =
                ' 6 parseFormula calls, each with its own (index, x, y).
                Me.getAbsoulteMaxArgumentArraySize(iAbMaxSize, iAbMaxSize_X, iAbMaxSize_Y, oPS)


                For ArrayIndex As Integer = 1 To iAbMaxSize
                    For ArrayIndex_X As Integer = 1 To iAbMaxSize_X
                        For ArrayIndex_Y As Integer = 1 To iAbMaxSize_Y

                            bResFormula = o.solveFormulaBoolean(ArrayIndex, ArrayIndex_X, ArrayIndex_Y, oPS)

                            bRes = bRes And bResFormula
                        Next
                    Next
                Next
                If Not bRes Then
                    lstIncorrectRules.Add(o)
                End If
            End If


            Return bRes
        End Function


        ''' <summary>
        ''' Public entry for a single parameter set detail; it discards the previous results before
        ''' evaluating.
        ''' </summary>
        Public Function solveBoolean(oPSD As clsParameterSetDetail) As Boolean

            o.clearOldRulesResults()
            Return o.solveFormulaBoolean(oPSD)

        End Function

        ''' <summary>
        ''' Public value entry for a single detail; it returns '' when nothing could be parsed or no
        ''' limitation entry matched.
        ''' </summary>
        Public Function solveString(oPSD As clsParameterSetDetail) As String

            o.clearOldRulesResults()
            Return o.solveFormulaValue(oPSD)

        End Function

        ''' <summary>
        ''' Evaluates the value at a caller-chosen position without any limitation handling.
        ''' </summary>
        Public Function solveString(intArrayIndex As Integer, intArrayIndex_X As Integer, intArrayIndex_Y As Integer, oParamSet As clsParameterSet) As String

            o.clearOldRulesResults()
            Return o.solveFormulaValue(intArrayIndex, intArrayIndex_X, intArrayIndex_Y, oParamSet)

        End Function

        ''' <summary>
        ''' Decides how a change to one parameter set detail is evaluated. An X or Y index of 0 is
        ''' read as 1. If the rule has a limitation and the detail reports limitation arguments for
        ''' it, only the limitation indices whose entry names the detail's largest index are solved.
        ''' Otherwise SolveAllRules solves the whole set, or else only the detail's own position.
        ''' </summary>
        Protected Function solveFormulaBoolean(oPSD As clsParameterSetDetail) As Boolean

            Dim intArrayIndex As Integer = oPSD.ArrayIndex
            Dim intArrayIndex_X As Integer = oPSD.ArrayIndex_X
            Dim intArrayIndex_Y As Integer = oPSD.ArrayIndex_Y

            If intArrayIndex_X = 0 Then
                intArrayIndex_X = 1
            End If

            If intArrayIndex_Y = 0 Then
                intArrayIndex_Y = 1
            End If

            ' SolveAllRules soll nur bei Befehlsgeber Regeln Angewandt werden. Array Iteration soll hier vorbehalten bleiben.Bei der Ausführung von Regeln als Endpunkte
            If o.IsRulesLimitationAvailable And oPSD.HasRulesLimitationArgs(o) Then  ' Bei solveFormulaBoolean darf die Methode nur ausgeführt werden, wenn es auch Limitationargumente gibt, ansonsten nicht ausführen
                Dim iAbMaxSize As Integer
                Dim iAbMaxSize_X As Integer
                Dim iAbMaxSize_Y As Integer

                iAbMaxSize = Me.getAbsoulteMaxArgumentArraySize(iAbMaxSize, iAbMaxSize_X, iAbMaxSize_Y, oPSD.ParameterSet)

                ' The detail's position is reduced to its largest index, e.g. (1, 4, 1) becomes 4,
                ' and each limitation entry is compared against that.
                Dim iMax As Integer = Math.Max(intArrayIndex, Math.Max(intArrayIndex_X, intArrayIndex_Y))
                Dim intPcParameterID As Integer
                Dim intFw_fwmapping_ID As Integer

                ' Only PC_PC and FW_FW rules are limited; any other direction passes with True.
                Select Case o.MappingTypeEnum

                    Case enRulesDirection.PC_PC
                        intPcParameterID = oPSD.PCParameterGeneric.ID

                    Case enRulesDirection.FW_FW
                        intFw_fwmapping_ID = oPSD.FK_F_ParameterID

                    Case Else
                        Return True
                End Select

                'Select relevant Rules.RulesLimitation System.Arguments for current PSD
                Dim oArg As clsPCFWMappingArguments = Nothing
                ' Takes the first of the detail's limitation arguments that has an entry in
                ' dictRulesLimitation; if none has one, the method returns True further down.
                For Each oArgBuffer As clsPCFWMappingArguments In oPSD.getRuleLimitationArgs(o)
                    'check if current PSD is \ can be mapped to defined rules. NOT the other way!!!
                    If o.dictRulesLimitation.ContainsKey(oArgBuffer.Order) AndAlso _
                       o.dictRulesLimitation(oArgBuffer.Order).ContainsKey(oArgBuffer) Then

                        oArg = oArgBuffer
                        Exit For
                    End If
                Next


                If (oPSD.HasRulesLimitationArgs(o) And oArg IsNot Nothing) AndAlso _
                    o.dictRulesLimitation.ContainsKey(oArg.Order) AndAlso _
                    o.dictRulesLimitation(oArg.Order).ContainsKey(oArg) Then

                    Dim arActual As String() = o.dictRulesLimitation(oArg.Order)(oArg)
                    Dim strElement0 As String = arActual(0)
                    Dim strActualElement As String = "?"
                    Dim lPossibleArrayIndizes As New List(Of Integer)
                    Dim iBuffer As Integer

                    ' Walks limitation positions from 1 to the largest argument size. Position n
                    ' reads element n of the argument's list, or element 0 when the list is
                    ' shorter. Example: list {'?','3'} with size 4 means position 1 reads '3' and
                    ' positions 2 to 4 read '?'.
                    For iMe As Integer = 1 To iAbMaxSize

                        If iMe <= arActual.Length - 1 Then ' No Piping for RulesLimitation is necessary - means filling Array Alements with Element[0].
                            strActualElement = arActual(iMe)
                        Else
                            strActualElement = strElement0
                        End If

                        iBuffer = 0

                        'EVEN AN EXCLAMATION MARK IS SET, cause an other argument with different Rules has a value defined here --> Can be ignored!!
                        If Not strActualElement.Contains("!") Then  ' if exclamtion mark, do nothing, set Array_Index to 0

                            ' '?' names the position itself and a number names a fixed index; any
                            ' other text makes the whole check return True.
                            If strActualElement.Contains("?") Then
                                iBuffer = iMe
                            Else
                                Try
                                    iBuffer = CInt(strActualElement)
                                Catch ex As Exception
                                    Return True
                                End Try

                            End If

                            ' With SolveAllRules, every position not marked '!' is solved,
                            ' whatever index its entry names.
                            If SolveAllRules Then 'True -> alten code ausführen, does not take care of Rules.RulesLimitation , but solves all for each array index.

                                'if solve for all arrayindices
                                lPossibleArrayIndizes.Add(iMe)

                            Else
                                ' Example: list {'?','3'} with detail index 3 matches at position
                                ' 1 ('3') and at position 3 ('?' gives 3), so two limitation
                                ' indices are solved and their verdicts ANDed.
                                If iBuffer = iMax And iMe > 0 Then

                                    ' Wenn das Argument von interesse ist, soll das betreffende Regelobjekt ausgerechnet werden (kann auch mehr als eins sein)
                                    lPossibleArrayIndizes.Add(iMe)
                                End If
                            End If
                        Else
                            '        One Possibility for Disable a Rules is setting a Row of his Args to Zero.
                        End If
                    Next


                    Dim bResult As Boolean = True

                    If o.IsRulesLimitationAvailable Then

                        For Each iArrayIndex As Integer In lPossibleArrayIndizes
                            bResult = bResult And o.solveFormulaBoolean(iArrayIndex, oPSD.ParameterSet)
                        Next

                    End If

                    Return bResult

                End If

                Return True
            End If

            ' Not limited, or the detail has no limitation arguments: SolveAllRules hands the
            ' whole parameter set to solveAllBoolean, which clears the results again.
            If SolveAllRules Then
                Return o.solveAllBoolean(oPSD.ParameterSet)
            End If

            Return o.solveFormulaBoolean(intArrayIndex, intArrayIndex_X, intArrayIndex_Y, oPSD.ParameterSet)


        End Function

        ''' <summary>
        ''' Value counterpart of the detail evaluation: the same index selection without the
        ''' SolveAllRules branch. The value strings of all matching limitation indices are joined in
        ''' position order. A limited rule yields '' when no argument matches, the direction is
        ''' neither PC_PC nor FW_FW, or an entry is not a number.
        ''' </summary>
        Protected Function solveFormulaValue(oPSD As clsParameterSetDetail) As String

            Dim intArrayIndex As Integer
            Dim intArrayIndex_X As Integer
            Dim intArrayIndex_Y As Integer

            intArrayIndex = oPSD.ArrayIndex
            intArrayIndex_X = oPSD.ArrayIndex_X
            intArrayIndex_Y = oPSD.ArrayIndex_Y


            If intArrayIndex_X = 0 Then
                intArrayIndex_X = 1
            End If

            If intArrayIndex_Y = 0 Then
                intArrayIndex_Y = 1
            End If

            If o.IsRulesLimitationAvailable Then
                Dim iAbMaxSize As Integer
                Dim iAbMaxSize_X As Integer
                Dim iAbMaxSize_Y As Integer

                iAbMaxSize = Me.getAbsoulteMaxArgumentArraySize(iAbMaxSize, iAbMaxSize_X, iAbMaxSize_Y, oPSD.ParameterSet)

                Dim iMax As Integer = Math.Max(intArrayIndex, Math.Max(intArrayIndex_X, intArrayIndex_Y))
                Dim intPcParameterID As Integer
                Dim intFw_fwmapping_ID As Integer

                Select Case o.MappingTypeEnum

                    Case enRulesDirection.PC_PC
                        intPcParameterID = oPSD.PCParameterGeneric.ID

                    Case enRulesDirection.FW_FW
                        intFw_fwmapping_ID = oPSD.FK_F_ParameterID

                    Case Else
                        Return "" ' Fehlerfall, es macht keinen Sinn, wenn die Werteregel weder PC_FW noch PC_PC sein sollte
                End Select

                'Select relevant Rules.RulesLimitation System.Arguments for current PSD
                Dim oArg As clsPCFWMappingArguments = Nothing
                For Each oArgBuffer As clsPCFWMappingArguments In oPSD.getRuleLimitationArgs(o)
                    'check if current PSD is \ can be mapped to defined rules. NOT the other way!!!
                    If o.dictRulesLimitation.ContainsKey(oArgBuffer.Order) AndAlso _
                       o.dictRulesLimitation(oArgBuffer.Order).ContainsKey(oArgBuffer) Then

                        oArg = oArgBuffer
                        Exit For
                    End If
                Next


                If (oPSD.HasRulesLimitationArgs(o) And oArg IsNot Nothing) AndAlso _
                    o.dictRulesLimitation.ContainsKey(oArg.Order) AndAlso _
                    o.dictRulesLimitation(oArg.Order).ContainsKey(oArg) Then


                    Dim arActual As String() = o.dictRulesLimitation(oArg.Order)(oArg)
                    Dim strElement0 As String = arActual(0)
                    Dim strActualElement As String = "?"
                    Dim lPossibleArrayIndizes As New List(Of Integer)
                    Dim iBuffer As Integer


                    ' Same position walk as in the boolean version: element n of the list, or
                    ' element 0 past its end, with '!' entries skipped.
                    For iMe As Integer = 1 To iAbMaxSize

                        If iMe <= arActual.Length - 1 Then ' No Piping for RulesLimitation is necessary - means filling Array Alements with Element[0].
                            strActualElement = arActual(iMe)
                        Else
                            strActualElement = strElement0
                        End If

                        iBuffer = 0

                        'EVEN AN EXCLAMATION MARK IS SET, cause an other argument with different Rules has a value defined here --> Can be ignored!!
                        If Not strActualElement.Contains("!") Then  ' if exclamtion mark, do nothing, set Array_Index to 0

                            If strActualElement.Contains("?") Then
                                iBuffer = iMe
                            Else
                                Try
                                    iBuffer = CInt(strActualElement)
                                Catch ex As Exception
                                    Return ""
                                End Try
                            End If

                            If iBuffer = iMax And iMe > 0 Then

                                ' Wenn das Argument von interesse ist, soll das betreffende Regelobjekt ausgerechnet werden (kann auch mehr als eins sein)
                                lPossibleArrayIndizes.Add(iMe)
                            End If
                        Else
                            '        One Possibility for Disable a Rules is setting a Row of his Args to Zero.
                        End If
                    Next

                    Dim osbResult As StringBuilder = New StringBuilder

                    For Each iArrayIndex As Integer In lPossibleArrayIndizes
                        ' The results are joined with no separator, so two matching positions
                        ' returning '2' and '5' give '25'.
                        osbResult.Append(o.solveFormulaValue(oArg, iArrayIndex, oPSD.ParameterSet))
                    Next
                    Return osbResult.ToString()

                End If

                Return ""
            End If

            ' Unlimited rules are solved once at the detail's own position; SolveAllRules plays no
            ' part in value evaluation.
            Return o.solveFormulaValue(intArrayIndex, intArrayIndex_X, intArrayIndex_Y, oPSD.ParameterSet)

        End Function

        ''' <summary>
        ''' A Nothing from parseFormula (rule not executable, no arguments, or an argument marked
        ''' '!' at this index) counts as a pass, so such rules never block.
        ''' </summary>
        Protected Overridable Function solveFormulaBoolean(iRulesLimitationIndex As Integer, oParamSet As clsParameterSet) As Boolean

            Dim oRulesResolver As clsRulesResolver.clsRulesResult
            oRulesResolver = parseFormula(iRulesLimitationIndex, oParamSet, o.strFormula)

            If oRulesResolver Is Nothing Then
                Return True
            End If

            Return solveBoolean(oRulesResolver)
        End Function

        ''' <summary>
        ''' Limitation-index value variant; it returns '' when parseFormula produced no result.
        ''' </summary>
        Protected Overridable Function solveFormulaValue(oArg As clsPCFWMappingArguments, iRulesLimitationIndex As Integer, oParamSet As clsParameterSet) As String

            Dim oRulesResolver As clsRulesResolver.clsRulesResult
            oRulesResolver = parseFormula(iRulesLimitationIndex, oParamSet, o.strFormula)

            If oRulesResolver Is Nothing Then
                Return ""
            End If

            Return solveValue(oRulesResolver)
        End Function

        ''' <summary>
        ''' Position-based boolean variant; as with the limitation variant, a missing parse result
        ''' counts as True.
        ''' </summary>
        Protected Overridable Function solveFormulaBoolean(intArrayIndex As Integer, intArrayIndex_X As Integer, intArrayIndex_Y As Integer, oParamSet As clsParameterSet) As Boolean

            Dim oRulesResolver As clsRulesResolver.clsRulesResult
            oRulesResolver = parseFormula(intArrayIndex, intArrayIndex_X, intArrayIndex_Y, oParamSet, o.strFormula)

            If oRulesResolver Is Nothing Then
                Return True
            End If

            Return solveBoolean(oRulesResolver)

        End Function

        ''' <summary>
        ''' Position-based value variant used by solveString and updateValueRules; a missing parse
        ''' result gives ''.
        ''' </summary>
        Protected Overridable Function solveFormulaValue(intArrayIndex As Integer, intArrayIndex_X As Integer, intArrayIndex_Y As Integer, oParamSet As clsParameterSet) As String

            Dim oRulesResolver As clsRulesResolver.clsRulesResult
            oRulesResolver = parseFormula(intArrayIndex, intArrayIndex_X, intArrayIndex_Y, oParamSet, o.strFormula)

            If oRulesResolver Is Nothing Then
                Return ""
            End If

            Return solveValue(oRulesResolver)

        End Function

        ''' <summary>
        ''' Created on first read if missing. Keys must use the exact 'argumentID;index;x;y' form
        ''' that getPCValueResolved builds, e.g. '12;2;1;1'.
        ''' </summary>
        Property ValueRuleValueReplaceList() As Dictionary(Of String, Object)
            Get
                If o.dicValueRuleValueReplaceList Is Nothing Then
                    o.dicValueRuleValueReplaceList = New Dictionary(Of String, Object)
                End If
                Return o.dicValueRuleValueReplaceList
            End Get
            Set(ByVal value As Dictionary(Of String, Object))
                o.dicValueRuleValueReplaceList = value
            End Set
        End Property

        ReadOnly Property IsValueRuleCalcFactorValid() As Boolean
            Get


                Return True
            End Get
        End Property

        ''' <summary>
        ''' Read and written through o, so each build keeps its own factor; updateValueRules
        ''' overwrites it on every run.
        ''' </summary>
        Property ValueRuleCalcFactor() As Decimal
            Get
                Return o.decValueRuleCalcFactor
            End Get
            Set(ByVal value As Decimal)
                o.decValueRuleCalcFactor = value
            End Set
        End Property

        ' für Liste neu
        Public Sub clearOldRulesResults()
            ' Replaces the list instead of emptying it, so a reference obtained earlier from
            ' RulesResultList keeps its old entries.
            o.RulesResultList = New List(Of clsRulesResult)
        End Sub
        'Rulestack
        Private lstRulesResults As New List(Of clsRulesResult)
        ''' <summary>
        ''' Goes through o, so each build has its own result list.
        ''' </summary>
        Property RulesResultList() As List(Of clsRulesResult)
            Get
                Return o.lstRulesResults
            End Get
            Set(ByVal value As List(Of clsRulesResult))
                o.lstRulesResults = value
            End Set
        End Property

        ''' <summary>
        ''' Observer callback: each notified detail change re-evaluates the rule for that detail
        ''' with fresh results.
        ''' </summary>
        Public Function update(oDirection As Garrovik.GUICommunication.enNotifyDirection, oPSD As clsParameterSetDetail) As Boolean Implements Garrovik.CBCommunicationDataElement.IRulesObserverInterface.update

            o.clearOldRulesResults()
            Return o.solveFormulaBoolean(oPSD)

        End Function

        ''' <summary>
        ''' Same evaluation path as the observer callback, for callers that handle transmutation
        ''' rules directly.
        ''' </summary>
        Public Function updateTransmutationRules(oPSD As clsParameterSetDetail) As Boolean

            o.clearOldRulesResults()
            Return o.solveFormulaBoolean(oPSD)

        End Function

        ''' <summary>
        ''' Solves the value at position (1,1,1) and stores it as the calculation factor. CDec
        ''' follows the current culture, so '2.5' converts only where '.' is the decimal separator.
        ''' Text that does not convert, including '', sets the factor to 0.
        ''' </summary>
        Public Sub updateValueRules(oPS As clsParameterSet)

            Dim intArrayIndex As Integer = 1
            Dim intArrayIndex_X As Integer = 1
            Dim intArrayIndex_Y As Integer = 1

            o.clearOldRulesResults()

            Dim strValue As String = o.solveFormulaValue(intArrayIndex, intArrayIndex_X, intArrayIndex_Y, oPS)

            Try
                Dim test As Decimal = CDec(strValue)
                o.decValueRuleCalcFactor = CDec(strValue)

            Catch ex As Exception
                o.decValueRuleCalcFactor = 0
            End Try

        End Sub

        ''' <summary>
        ''' For interlock firmware, the given set is replaced by the first active parameter set of
        ''' the firmware variable handed to the endpoint lookup, since that is where these values
        ''' are held. The value is the detail's FirmwareValue passed through CStr.
        ''' </summary>
        Private Function getFWValueResolved(ByVal oParamSet As clsParameterSet, intArrayIndex As Integer,
                                           intArrayIndex_X As Integer, intArrayIndex_Y As Integer, intFWCommID As Integer) As String

            'Ignore Incomming ParamSet replace with firmware.ActiveParamSet if belongs to interlock ... because values resides in FWParamDetailList
            If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                Dim oFW As clsFirmware = Me.Firmware
                Me.Firmware.FWInterlockEndpoint.getFWParameterCommonHT(intFWCommID, False, oFW)
                oParamSet = oFW.ActiveParameterSetCollection.ParameterSetList(0)
            End If

            Dim oFWParamGen As clsFirmwareParameterGeneric = oParamSet.get_FW_FWParameterGenericHT(intFWCommID)
            oFWParamGen.getSafeReadIndices(intArrayIndex, intArrayIndex_X, intArrayIndex_Y)

            Return CStr(oFWParamGen.getParametersetDetail(intArrayIndex, intArrayIndex_X, intArrayIndex_Y).FirmwareValue)

        End Function

        ''' <summary>
        ''' Produces '&lt;description&gt;(i;x;y) ' with a trailing space, e.g. 'Desc(2;1;1) '.
        ''' Unlike getFWValueResolved, the ID comes before the indices here, so argument order needs
        ''' care when calling both.
        ''' </summary>
        Private Function getFWNameResolved(ByVal oParamSet As clsParameterSet, intFWCommID As Integer, intArrayIndex As Integer, intArrayIndex_X As Integer, intArrayIndex_Y As Integer) As String


            'Ignore Incomming ParamSet replace with firmware.ActiveParamSet if belongs to interlock ... because values resides in FWParamDetailList
            If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                Dim oFW As clsFirmware = Me.Firmware
                Me.Firmware.FWInterlockEndpoint.getFWParameterCommonHT(intFWCommID, False, oFW)
                oParamSet = oFW.ActiveParameterSetCollection.ParameterSetList(0)
            End If

            Dim oFirmwareParameter As clsFirmwareParameterGeneric = oParamSet.get_FW_FWParameterGenericHT(intFWCommID)
            oFirmwareParameter.getSafeReadIndices(intArrayIndex, intArrayIndex_X, intArrayIndex_Y)

            Return Me.Firmware.getFWParameterCommonHT(intFWCommID, True).Description & "(" & CStr(intArrayIndex) & ";" & CStr(intArrayIndex_X) & ";" & CStr(intArrayIndex_Y) & ")" & " "

        End Function

        ''' <summary>
        ''' The name comes from the session's PC common parameter, so SessionData must be set. The
        ''' format matches the FW name, e.g. 'Name(1;3;1) ' with a trailing space.
        ''' </summary>
        Private Function getPCNameResolved(ByVal intPCextID As Integer, ByVal intArrayIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer) As String


            Dim oParamGeneric As clsPCParameterGeneric
            If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                oParamGeneric = Me.Firmware.FWInterlockEndpoint.getPCParameterGenericHT(intPCextID, False)
            Else
                oParamGeneric = Me.Firmware.getPCParameterGenericHT(intPCextID, True)
            End If

            oParamGeneric.getSafeReadIndices(intArrayIndex, intArrayIndex_X, intArrayIndex_Y)
            Return Me.SessionData.getPCParameterCommonHT(oParamGeneric.PCParamCommon.ID).ParameterName & "(" & CStr(intArrayIndex) & ";" & CStr(intArrayIndex_X) & ";" & CStr(intArrayIndex_Y) & ")" & " "

        End Function

        ''' <summary>
        ''' Returns the value text that goes into the formula and, through strReadableValue, the
        ''' text shown in the argument list. A non-empty replacement applies only to VALUE rules
        ''' with a non-zero unit type and a key for exactly this argument and position. Otherwise
        ''' the detail's PC value is formatted with the parameter's decimal places. The detail is
        ''' looked up in every case, so a missing detail fails even when a replacement exists.
        ''' </summary>
        Private Function getPCValueResolved(ByVal oParamSet As clsParameterSet, intArrayIndex As Integer, intArrayIndex_X As Integer, intArrayIndex_Y As Integer, intPCextID As Integer, ByRef strReadableValue As String) As String


            Dim strPCValueResolved As String = ""

            Dim oParamGeneric As clsPCParameterGeneric

            ' The key uses the indices as passed in, before getSafeReadIndices is applied, e.g.
            ' argument 12 at (2,1,1) gives '12;2;1;1'.
            Dim strPCIndex As String = intPCextID.ToString & ";" & intArrayIndex.ToString & ";" & intArrayIndex_X.ToString & ";" & intArrayIndex_Y.ToString

            If Me.RulesTypeEnum = enRulesDependency.VALUE And Me.ValueRuleValueReplaceList.ContainsKey(strPCIndex) And CInt(Me.ValueRuleUnitTypeEn) <> 0 Then
                Dim strBuffer As String = Me.ValueRuleValueReplaceList(strPCIndex).ToString

                If strBuffer <> "" Then
                    strPCValueResolved = strBuffer
                End If

            End If


            'Ignore Incomming ParamSet replace with firmware.ActiveParamSet if belongs to interlock ... because values resides in FWParamDetailList
            If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                Dim oFW As clsFirmware = Me.Firmware
                oParamGeneric = Me.Firmware.FWInterlockEndpoint.getPCParameterGenericHT(intPCextID, False, oFW)
                oParamSet = oFW.ActiveParameterSetCollection.ParameterSetList(0)
            Else
                oParamGeneric = Me.Firmware.getPCParameterGenericHT(intPCextID, True)
            End If
            Dim oParamDetail As clsFirmwareParameterGeneric = oParamSet.get_PC_FWParameterGenericHT(oParamGeneric.PCParamCommon.ID)
            oParamGeneric.getSafeReadIndices(intArrayIndex, intArrayIndex_X, intArrayIndex_Y)

            Dim oPSD As clsParameterSetDetail = oParamDetail.getParametersetDetail(intArrayIndex, intArrayIndex_X, intArrayIndex_Y)

            If strPCValueResolved = "" Then
                strPCValueResolved = oPSD.getPCValueAsString(oParamGeneric.DecimalPlaces, False)
            End If


            ' For list-of-values parameters the readable text comes from the list element matching
            ' the detail, while the formula still gets the raw value text.
            If oParamGeneric.HasListOfValues Then
                strReadableValue = oParamGeneric.getReadableValueStringOfListOfValuesElement(oPSD)
            Else
                strReadableValue = strPCValueResolved
            End If

            Return strPCValueResolved

        End Function

        ''' <summary>
        ''' Limitation variant of the placeholder walk. For each argument, the position comes from
        ''' its own limitation entry at iRulesLimitationIndex and is applied to the dimension with
        ''' the largest size. The other dimensions keep the values taken from the parameter's sizes
        ''' after getSafeReadIndices. It returns Nothing when the rule is not executable, has no
        ''' arguments, or has any argument whose entry is '!'. An exception is logged, and the
        ''' partly filled result is returned.
        ''' </summary>
        Public Overridable Function parseFormula(iRulesLimitationIndex As Integer, oParamSet As clsParameterSet, strSourceFormula As String) As clsRulesResolver.clsRulesResult

            Dim oRulesResult As clsRulesResolver.clsRulesResult = Nothing

            Dim intArgID As Integer                         'System.ArgumentID
            Dim i As Integer                                'Position des ersten Fragezeichens
            Dim strFormulaRest As String = strSourceFormula 'Rest der Formula
            Dim strNameResolved As String = ""
            Dim strValueResolved As String = ""
            Dim strReadableValueResolved As String = ""


            ' Both working strings are reset before the permission check, but
            ' strFormulaResolvedValue is not, so an early return leaves FormulaResolvedValue
            ' showing the previous parse.
            o.strFormulaResolved = ""
            o.strFormulaResolvedName = ""

            'Regeln Bewerten??
            If Not IsExecutable Then
                'Keine Formula Valid!!!
                Return oRulesResult
            End If

            Try
                If (Not o.lstArguments Is Nothing) AndAlso (o.lstArguments.Count > 0) Then

                    oRulesResult = New clsRulesResult
                    ' Records the limitation index, so IsRulesLimitation reports True for this
                    ' result.
                    oRulesResult.RulesLimitationIndex = iRulesLimitationIndex


                    ' Example: formula '? > ?' with PC arguments A then B at values 5 and 7 gives
                    ' the value text '5 > 7' and the name text 'A(1;1;1)  >  B(1;1;1) ', plus one
                    ' argument string per placeholder.
                    For Each oArg As clsPCFWMappingArguments In o.lstArguments
                        Dim iArrayIndex As Integer
                        Dim iArrayIndex_X As Integer
                        Dim iArrayIndex_Y As Integer

                        intArgID = oArg.ArgumentID
                        i = -1

                        i = strFormulaRest.IndexOf("?")

                        If i > -1 Then


                            ' Literal text before the placeholder is copied into both strings, and
                            ' the name string gets a separating space once it has content.
                            o.strFormulaResolved &= strFormulaRest.Substring(0, i)
                            o.strFormulaResolvedName &= strFormulaRest.Substring(0, i)

                            If o.strFormulaResolvedName <> "" Then
                                o.strFormulaResolvedName &= " "
                            End If

                            strFormulaRest = strFormulaRest.Substring(i, strFormulaRest.Length - i)

                            Select Case o.MappingTypeEnum

                                Case enRulesDirection.PC_PC
                                    'Ignore Incomming ParamSet replace with firmware.ActiveParamSet if belongs to interlock ... because values resides in FWParamDetailList
                                    Dim oPCParamGen As clsPCParameterGeneric
                                    Dim oFirmwarePC As clsFirmware = Me.Firmware
                                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                                        oPCParamGen = Me.Firmware.FWInterlockEndpoint.getPCParameterGenericHT(intArgID, False, oFirmwarePC)
                                    Else
                                        oPCParamGen = Me.Firmware.getPCParameterGenericHT(intArgID, True)
                                    End If
                                    ' Starts from the parameter's sizes; the limitation index then
                                    ' overwrites the largest one.
                                    iArrayIndex = oPCParamGen.ArraySize
                                    iArrayIndex_X = oPCParamGen.ArraySize_X
                                    iArrayIndex_Y = oPCParamGen.ArraySize_Y

                                    oPCParamGen.getSafeReadIndices(iArrayIndex, iArrayIndex_X, iArrayIndex_Y)


                                Case enRulesDirection.FW_FW


                                    Dim oFWParamComm As clsFWParamCommon
                                    Dim oFirmwareFW As clsFirmware = Me.Firmware

                                    'Ignore Incomming ParamSet replace with firmware.ActiveParamSet if belongs to interlock ... because values resides in FWParamDetailList
                                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                                        oFWParamComm = Me.Firmware.FWInterlockEndpoint.getFWParameterCommonHT(intArgID, False, oFirmwareFW)
                                        oParamSet = oFirmwareFW.ActiveParameterSetCollection.ParameterSetList(0)
                                    Else
                                        oFWParamComm = Me.Firmware.getFWParameterCommonHT(intArgID, True)
                                    End If

                                    ' The generic FW parameter is read from the possibly replaced
                                    ' set, and its getSafeReadIndices is applied to the sizes.
                                    Dim oFirmwareParameter As clsFirmwareParameterGeneric = oParamSet.get_FW_FWParameterGenericHT(intArgID)

                                    iArrayIndex = oFWParamComm.ArraySize
                                    iArrayIndex_X = oFWParamComm.ArraySize_X
                                    iArrayIndex_Y = oFWParamComm.ArraySize_Y

                                    oFirmwareParameter.getSafeReadIndices(iArrayIndex, iArrayIndex_X, iArrayIndex_Y)


                                Case Else
                                    iArrayIndex = 1
                                    iArrayIndex_X = 1
                                    iArrayIndex_Y = 1
                                    ' Weder PC noch FW kann im Dialog als einziger Datenstrom verwendet worden sein, 
                                    ' Deshalb wieso siehe Regel 
                                    clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> Stati not set for Rule: " & o.ID)

                            End Select

                            ' -1 (an entry containing '!') aborts the whole parse with Nothing. -2
                            ' (no entry, or not a number) is only logged, and parsing continues
                            ' with that value.
                            Dim arrIndex_Limitation As Integer = o.getArgumentArrayIndexFromRulesLimitationIndex(oArg, iRulesLimitationIndex)

                            If arrIndex_Limitation <= -2 Then
                                clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> Wrong RulesLimitation Iterating-Index for Rule: " & arrIndex_Limitation & " / " & o.ID)
                            End If

                            ' The limitation index goes into the first dimension, in the order
                            ' plain, X, Y, whose size equals the largest. Example: sizes (1, 6, 1)
                            ' mean X receives the index while plain and Y stay as read.
                            Dim iMaxArrayRange As Integer = Math.Max(iArrayIndex, Math.Max(iArrayIndex_X, iArrayIndex_Y))


                            If arrIndex_Limitation = -1 Then
                                Return Nothing
                            ElseIf iMaxArrayRange <= iArrayIndex Then
                                iArrayIndex = arrIndex_Limitation
                            ElseIf iMaxArrayRange <= iArrayIndex_X Then
                                iArrayIndex_X = arrIndex_Limitation
                            ElseIf iMaxArrayRange <= iArrayIndex_Y Then
                                iArrayIndex_Y = arrIndex_Limitation
                            Else
                                clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> Wrong RulesLimitation Iterating-Index for Rule: " & arrIndex_Limitation & " / " & o.ID)
                            End If


                            ' Resolves the name and the values at the chosen position; for FW
                            ' arguments the readable value is the raw firmware value.
                            Select Case o.MappingTypeEnum

                                Case enRulesDirection.PC_PC
                                    'MappingTyp: ValuesToValues

                                    strNameResolved = getPCNameResolved(oArg.ArgumentID, iArrayIndex, iArrayIndex_X, iArrayIndex_Y)
                                    strValueResolved = getPCValueResolved(oParamSet, iArrayIndex, iArrayIndex_X, iArrayIndex_Y, intArgID, strReadableValueResolved)

                                    o.strFormulaResolved &= strValueResolved
                                    o.strFormulaResolvedName &= strNameResolved


                                Case enRulesDirection.FW_FW
                                    'MappingTyp: LimitationToValue
                                    strNameResolved = getFWNameResolved(oParamSet, oArg.ArgumentID, iArrayIndex, iArrayIndex_X, iArrayIndex_Y)
                                    strValueResolved = getFWValueResolved(oParamSet, iArrayIndex, iArrayIndex_X, iArrayIndex_Y, intArgID)

                                    o.strFormulaResolved &= strValueResolved
                                    o.strFormulaResolvedName &= strNameResolved
                                    strReadableValueResolved = strValueResolved

                                Case Else
                                    strNameResolved = ""
                                    strValueResolved = ""
                                    strReadableValueResolved = ""
                                    'keine eindeutige Dependencyzuordnung möglich, da nur eine Benennung als Analogwert / Digitalwert / Werteregel stattgfunden hat.
                                    clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> Stati not set for Rule: " & o.ID)
                            End Select


                            'substring bei jedem argument bis ?
                            strFormulaRest = strFormulaRest.Substring(1, strFormulaRest.Length - 1)

                            ' The result's argument list skips duplicates, so two placeholders
                            ' that resolve to the same 'name= value' string appear once.
                            oRulesResult.addArgumentString(strNameResolved & "= " & strReadableValueResolved)

                        Else
                            o.strFormulaResolved &= strFormulaRest
                            o.strFormulaResolvedName &= strFormulaRest
                        End If

                    Next

                    ' Text after the last placeholder is appended to both strings before they are
                    ' copied into the result.
                    o.strFormulaResolved &= strFormulaRest
                    o.strFormulaResolvedName &= strFormulaRest

                    oRulesResult.FormulaResolvedName = o.strFormulaResolvedName
                    oRulesResult.FormulaResolvedValue = o.strFormulaResolved

                Else
                    clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> Arguments not defined for Rule: " & strSourceFormula & " / " & o.ID)
                End If

                o.strFormulaResolvedValue = o.strFormulaResolved

            Catch ex As Exception
                clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> RulesLimitation not valid for Rules: " & o.ID & vbNewLine & ex.ToString)
            End Try

            Return oRulesResult

        End Function


        ''' <summary>
        ''' True only when there are arguments and each one maps to an index of 0 or more at this
        ''' limitation index; the first failure ends the loop. Example: lists {'?'} and {'!','2'}
        ''' give True at index 1 (indices 1 and 2), but False at index 2, where the second list
        ''' falls back to element 0, '!'.
        ''' </summary>
        Private Function checkIsRulesLimitationDefined(iCurrentRulesLimitationIndex As Integer) As Boolean

            Dim bRet As Boolean = True

            If (Not o.lstArguments Is Nothing) AndAlso (o.lstArguments.Count > 0) Then

                For Each oArg In o.lstArguments

                    Dim arrIndex_Limitation As Integer = o.getArgumentArrayIndexFromRulesLimitationIndex(oArg, iCurrentRulesLimitationIndex)

                    bRet = bRet And (arrIndex_Limitation >= 0)

                    If Not bRet Then
                        Exit For
                    End If
                Next

            Else
                bRet = False
            End If

            Return bRet

        End Function

        ''' <summary>
        ''' Maps a limitation index n to the array index for one argument, using element n of its
        ''' list, or element 0 when n is past the end. An element containing '!' gives -1, one
        ''' containing '?' gives n, a number gives that number, and anything else gives -2. An
        ''' argument without a dictionary entry also gives -2 and is logged. Example with
        ''' {'5','?','!'}: n=1 gives 1, n=2 gives -1, n=4 gives 5.
        ''' </summary>
        Private Function getArgumentArrayIndexFromRulesLimitationIndex(oArg As clsPCFWMappingArguments, iCurrentRulesLimitationIndex As Integer) As Integer

            Dim iArrayIndex As Integer = -2

            If o.dictRulesLimitation.ContainsKey(oArg.Order) AndAlso _
               o.dictRulesLimitation(oArg.Order).ContainsKey(oArg) Then

                Dim arActual As String() = o.dictRulesLimitation(oArg.Order)(oArg)
                Dim strElement0 As String = arActual(0)
                Dim strActualElement As String = "?"

                iArrayIndex = 0


                ' '!' is tested before '?', so an element holding both gives -1.
                If iCurrentRulesLimitationIndex <= arActual.Length - 1 Then ' No Piping for RulesLimitation is necessary - means filling Array Alements with Element[0].
                    strActualElement = arActual(iCurrentRulesLimitationIndex)
                Else
                    strActualElement = strElement0
                End If


                'EVEN AN EXCLAMATION MARK IS SET, cause an other argument with different Rules has a value defined here --> Can be ignored!!
                If strActualElement.Contains("!") Then  ' if exclamtion mark, do nothing, set Array_Index to 0


                    Return -1
                Else

                    If strActualElement.Contains("?") Then
                        iArrayIndex = iCurrentRulesLimitationIndex
                    Else
                        Try
                            iArrayIndex = CInt(strActualElement)
                        Catch ex As Exception
                            Return -2
                        End Try

                    End If

                End If
            Else
                clsHandledExceptionReport.logLog(Of clsLog)("parseFormula -> ArgID not available: " & o.ID & " / " & oArg.ID)
            End If

            Return iArrayIndex
        End Function

        ''' <summary>
        ''' Index variant: every argument is read at the same (index, x, y) from the caller. Unlike
        ''' the limitation variant, it accepts an empty argument list when AllowEmptyArgumentList is
        ''' set, returning the formula unchanged; e.g. '1 = 1' yields FormulaResolvedValue '1 = 1'.
        ''' It also always copies the working text into strFormulaResolvedValue.
        ''' </summary>
        Public Overridable Function parseFormula(intArrayIndex As Integer, intArrayIndex_X As Integer,
                                                 intArrayIndex_Y As Integer, oParamSet As clsParameterSet, strSourceFormula As String) As clsRulesResolver.clsRulesResult


            Dim intArgID As Integer                         'System.ArgumentID
            Dim i As Integer                                'Position des ersten Fragezeichens
            Dim strFormulaRest As String = strSourceFormula 'Rest der Formula
            Dim strNameResolved As String = ""
            Dim strValueResolved As String = ""
            Dim strReadableValueResolved As String = ""

            o.strFormulaResolved = ""
            o.strFormulaResolvedName = ""

            Dim oRulesResult As clsRulesResolver.clsRulesResult = Nothing


            If IsExecutable Then

                Try
                    If ((Not o.lstArguments Is Nothing) AndAlso (o.lstArguments.Count > 0)) _
                       OrElse o.AllowEmptyArgumentList Then

                        oRulesResult = New clsRulesResult
                        ' The result records the position it was built for; RulesLimitationIndex
                        ' stays -1, so IsRulesLimitation is False.
                        oRulesResult.Index = intArrayIndex
                        oRulesResult.Index_X = intArrayIndex_X
                        oRulesResult.Index_Y = intArrayIndex_Y

                        If (Not o.lstArguments Is Nothing) AndAlso (o.lstArguments.Count > 0) Then

                            For Each oArg As clsPCFWMappingArguments In o.lstArguments
                                intArgID = oArg.ArgumentID
                                i = -1
                                i = strFormulaRest.IndexOf("?")

                                If i > -1 Then

                                    o.strFormulaResolved &= strFormulaRest.Substring(0, i)
                                    o.strFormulaResolvedName &= strFormulaRest.Substring(0, i)

                                    If o.strFormulaResolvedName <> "" Then
                                        o.strFormulaResolvedName &= " "
                                    End If

                                    strFormulaRest = strFormulaRest.Substring(i, strFormulaRest.Length - i)

                                    Select Case o.MappingTypeEnum

                                        Case enRulesDirection.PC_PC
                                            ' All arguments share the caller's indices, so
                                            ' arguments of different array sizes are read at the
                                            ' same position, each passed through its own
                                            ' parameter's getSafeReadIndices inside the name and
                                            ' value helpers.
                                            strNameResolved = getPCNameResolved(oArg.ArgumentID, intArrayIndex, intArrayIndex_X, intArrayIndex_Y)
                                            strValueResolved = getPCValueResolved(oParamSet, intArrayIndex, intArrayIndex_X, intArrayIndex_Y, intArgID, strReadableValueResolved)

                                            o.strFormulaResolved &= strValueResolved
                                            o.strFormulaResolvedName &= strNameResolved

                                        Case enRulesDirection.FW_FW
                                            strNameResolved = getFWNameResolved(oParamSet, oArg.ArgumentID, intArrayIndex, intArrayIndex_X, intArrayIndex_Y)
                                            strValueResolved = getFWValueResolved(oParamSet, intArrayIndex, intArrayIndex_X, intArrayIndex_Y, intArgID)

                                            o.strFormulaResolved &= strValueResolved
                                            o.strFormulaResolvedName &= strNameResolved
                                            strReadableValueResolved = strValueResolved

                                        Case Else
                                            strNameResolved = ""
                                            strValueResolved = ""
                                            strReadableValueResolved = ""
                                            'keine eindeutige Dependencyzuordnung möglich, da nur eine Benennung als Analogwert / Digitalwert / Werteregel stattgfunden hat.
                                            clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> Stati not set. RulesID: " & Me.ID)

                                    End Select


                                    'substring bei jedem argument bis ?
                                    strFormulaRest = strFormulaRest.Substring(1, strFormulaRest.Length - 1)

                                    oRulesResult.addArgumentString(strNameResolved & "= " & strReadableValueResolved)

                                Else
                                    o.strFormulaResolved &= strFormulaRest
                                    o.strFormulaResolvedName &= strFormulaRest
                                End If

                            Next
                        End If


                        o.strFormulaResolved &= strFormulaRest
                        o.strFormulaResolvedName &= strFormulaRest

                        oRulesResult.FormulaResolvedName = o.strFormulaResolvedName
                        oRulesResult.FormulaResolvedValue = o.strFormulaResolved

                    Else
                        ' With no arguments and no permission for an empty list, the result stays
                        ' Nothing and the solve methods treat the rule as passing.
                        clsHandledExceptionReport.logLog(Of clsLog)("Arguments not defined: " & strSourceFormula)
                    End If

                Catch ex As Exception
                    clsHandledExceptionReport.logLog(Of clsLog)("RulesResolver / parseFormula -> RulesDefinition not valid for Rules: " & o.ID & vbNewLine & ex.ToString)
                End Try

            End If

            ' Runs after a non-executable skip or a caught exception too, so FormulaResolvedValue
            ' becomes '' or shows the partly built text.
            o.strFormulaResolvedValue = o.strFormulaResolved

            Return oRulesResult

        End Function


#Region "IBuildNr"

        ''' <summary>
        ''' Read and written through o, so it reports the active build's number.
        ''' </summary>
        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, True, enTableNames.Rules, False)> _
        Property BuildNr() As Integer Implements IBuildNr.BuildNr

            Get
                Return o.intBuildNr
            End Get
            Set(ByVal value As Integer)
                o.intBuildNr = value
            End Set

        End Property

        ''' <summary>
        ''' Creates the helper on first use; the builds it holds are what setActiveBaseObject,
        ''' setActiveBaseObjectLastBuildNr and toXML work from.
        ''' </summary>
        Public Sub addBuildToSL(ByVal oObject As IBuildNr) Implements IBuildNr.addBuildToSL

            If Me.oBuildNrListHelper Is Nothing Then Me.oBuildNrListHelper = New clsBuildListHelper
            Me.oBuildNrListHelper.addBuildToSL(oObject)

        End Sub

        Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
            ' Without a helper there is nothing to clear, so the call does nothing.
            If Me.oBuildNrListHelper IsNot Nothing Then
                Me.oBuildNrListHelper.clearBuildsSL()
            End If
        End Sub

        Public Sub removeBuildFromSL(ByVal oObject As IBuildNr) Implements IBuildNr.removeBuildFromSL
            If Me.oBuildNrListHelper IsNot Nothing Then
                Me.oBuildNrListHelper.removeBuildFromSL(oObject)
            End If
        End Sub

        ''' <summary>
        ''' Always starts a new helper, so builds added earlier through addBuildToSL are discarded.
        ''' </summary>
        Public Sub setBuildsList(ByVal oSL As SortedList(Of Integer, IBuildNr)) Implements IBuildNr.setBuildsList
            Me.oBuildNrListHelper = New clsBuildListHelper
            Me.oBuildNrListHelper.setBuildsList(oSL)
        End Sub


        ''' <summary>
        ''' Repoints o to the requested build, so properties and solve calls act on that build from
        ''' then on. A helper, created by addBuildToSL or setBuildsList, must exist first.
        ''' </summary>
        Private Sub setActiveBaseObject(ByVal intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
            Me.oActualBuildObject = Me.oBuildNrListHelper.getBuild(intBuildNr)
            Me.o = Me.oActualBuildObject
        End Sub

        ''' <summary>
        ''' Same switch as setActiveBaseObject, to the helper's last build.
        ''' </summary>
        Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
            Me.oActualBuildObject = Me.oBuildNrListHelper.getLastBuild
            Me.o = Me.oActualBuildObject
        End Sub

        ''' <summary>
        ''' IBuildNr notification: it switches the active build and is separate from the observer
        ''' update that evaluates a detail.
        ''' </summary>
        Public Sub update(ByVal intBuildNr As Integer) Implements IBuildNr.update
            Me.setActiveBaseObject(intBuildNr)
        End Sub

        ''' <summary>
        ''' Serializes every build in the helper, not only the active one, each together with its
        ''' argument list, and joins the XML strings in the helper's order. The helper must exist.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML

            Dim strResult As String = ""

            For Each oRules As clsRulesResolver In Me.oBuildNrListHelper.getBuildsList.Values

                Dim oArgumentList As ArrayList = New ArrayList
                If oRules.lstArguments IsNot Nothing Then
                    oArgumentList.AddRange(oRules.lstArguments.ToArray)
                End If
                strResult &= Garrovik.SQLDBXMLStore.clsxmlhelper.getXmlStringFromObjectType(oRules.GetType, oRules, oArgumentList)

            Next

            Return strResult.ToString

        End Function

#End Region

        ''' <summary>
        ''' Reads this object's own descriptions, not the active build's through o; the value-rule
        ''' description is used when non-empty, otherwise the general description.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return CStr(IIf(strValueRuleDescription <> "", strValueRuleDescription, strDescription))
        End Function

#Region "Class clsRulesResult"

        ''' <summary>
        ''' Per-evaluation record handed to the verdict functions: the position or limitation index
        ''' it was built for, the resolved formula text and name, and one 'name= value' string per
        ''' argument. Result and ResultValueRule start as True and '' and are not set by the
        ''' resolver's own methods.
        ''' </summary>
        <Serializable()>
        Public Class clsRulesResult
            Inherits Object


            ''' <summary>
            ''' -1 marks a result built from array indices; the limitation parse stores its index
            ''' here instead.
            ''' </summary>
            Private intRulesLimitationIndex As Integer = -1
            Private intIndex As Integer = 0
            Private intIndex_X As Integer = 0
            Private intIndex_Y As Integer = 0
            Private strFormulaResolvedValue As String = ""
            Private strFormulaResolvedName As String = ""
            Private lstArguments As New List(Of String)
            Private bResult As Boolean = True
            Private strResultValueRule As String = ""

            Property RulesLimitationIndex() As Integer
                Get
                    Return Me.intRulesLimitationIndex
                End Get
                Set(ByVal value As Integer)
                    Me.intRulesLimitationIndex = value
                End Set
            End Property

            ''' <summary>
            ''' True for results from the limitation parse, whose indices start at 1 in the solve
            ''' loops.
            ''' </summary>
            ReadOnly Property IsRulesLimitation As Boolean
                Get
                    Return (Me.intRulesLimitationIndex >= 0)
                End Get
            End Property

            Property Index() As Integer
                Get
                    Return Me.intIndex
                End Get
                Set(ByVal value As Integer)
                    Me.intIndex = value
                End Set
            End Property

            Property Index_X() As Integer
                Get
                    Return Me.intIndex_X
                End Get
                Set(ByVal value As Integer)
                    Me.intIndex_X = value
                End Set
            End Property

            Property Index_Y() As Integer
                Get
                    Return Me.intIndex_Y
                End Get
                Set(ByVal value As Integer)
                    Me.intIndex_Y = value
                End Set
            End Property
            Property FormulaResolvedName() As String

                Get
                    Return Me.strFormulaResolvedName
                End Get
                Set(ByVal value As String)
                    Me.strFormulaResolvedName = value
                End Set
            End Property

            Property FormulaResolvedValue() As String

                Get
                    Return Me.strFormulaResolvedValue
                End Get
                Set(ByVal value As String)
                    Me.strFormulaResolvedValue = value
                End Set
            End Property


            Property Result() As Boolean
                Get
                    Return Me.bResult
                End Get
                Set(ByVal value As Boolean)
                    Me.bResult = value
                End Set
            End Property

            Property ResultValueRule() As String
                Get
                    Return Me.strResultValueRule
                End Get
                Set(ByVal value As String)
                    Me.strResultValueRule = value
                End Set
            End Property


            Property ArgumentStringList() As List(Of String)

                Get
                    Return Me.lstArguments
                End Get
                Set(ByVal value As List(Of String))
                    Me.lstArguments = value
                End Set
            End Property


            ''' <summary>
            ''' Recreates the list if it was set to Nothing. With bNoDuplicates, the default, an
            ''' equal string is kept once: adding 'A= 5' twice leaves one entry.
            ''' </summary>
            Public Sub addArgumentString(ByVal strArgument As String, Optional bNoDuplicates As Boolean = True)

                If Me.lstArguments Is Nothing Then
                    Me.lstArguments = New List(Of String)
                End If

                If bNoDuplicates Then
                    If Not Me.lstArguments.Contains(strArgument) Then
                        Me.lstArguments.Add(strArgument)
                    End If
                Else
                    Me.lstArguments.Add(strArgument)
                End If


            End Sub
        End Class


#End Region

    End Class

End Namespace
