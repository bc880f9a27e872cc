' Builds a fixed catalogue of dynamic-motion fault codes keyed by enVisibleFaultsDynamicMotion.
' Each entry holds a severity type, four display texts and a list of per-variant records. The
' constructor calls the overridable init, which creates a fresh SortedDictionary and fills it one
' code at a time. VisibleHandsetFaults then hands that same dictionary to callers. Each entry's
' AssociatedFaults list holds one SVisibleFaultDynamicMotion for UI variant B and one for variant
' C. A variant record finds its display code through reflection over an attribute on the enum
' member, and falls back to the member name when no attribute is attached.
Namespace GarroVik.Communication
''' <summary>
''' Keeps the whole catalogue in one protected SortedDictionary, so derived classes can read it or
''' rebuild it by overriding init. The EditorBrowsable attribute set to Always keeps the class
''' listed in editor completion.
''' </summary>
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
Public Class clsVisibleFaultsDynamicMotion

    ''' <summary>
    ''' Value type for one catalogue entry. Reading it from the dictionary copies its fields.
    ''' AssociatedFaults is a List reference, though, so every copy points at the same list object,
    ''' and adding or removing records through one copy shows in all of them.
    ''' </summary>
    Public Structure SDiagFaultDynamicMotion
        ''' <summary>
        ''' Public field for the code of this entry. In init it is always the same enum value as the
        ''' dictionary key the entry is stored under.
        ''' </summary>
        Public DiagFault As enVisibleFaultsDynamicMotion
        ''' <summary>
        ''' Severity class. ERROR is in brackets because it is a Visual Basic keyword. As the first
        ''' member it has the value 0, so it is the Type of any entry whose constructor does not set
        ''' one; BUSY is 1.
        ''' </summary>
        Public Enum EType
            [ERROR]
            BUSY
        End Enum
        Private _Type As EType
        ''' <summary>
        ''' Per-variant records for this code. init always passes a new list holding one DMUIB item
        ''' and one DMUIC item. The field is Nothing for the default value of the structure, or when
        ''' a caller passes Nothing.
        ''' </summary>
        Public AssociatedFaults As List(Of SVisibleFaultDynamicMotion)
        ''' <summary>
        ''' Plain pass-through with no checks. Any EType value is stored as given, including a
        ''' numeric value that has no named member.
        ''' </summary>
        Public Property Type() As EType
            Get
                Return _Type
            End Get
            Set(ByVal value As EType)
                _Type = value
            End Set
        End Property
        Private sDescription As String
        ''' <summary>
        ''' The setter turns Nothing into an empty string. The getter still returns Nothing when the
        ''' setter was never called, for example after the two shorter constructors or on the
        ''' default value of the structure.
        ''' </summary>
        Public Property Description() As String
            Get
                Return sDescription
            End Get
            Set(ByVal value As String)
                If (value Is Nothing) Then
                    value = ""
                End If
                sDescription = value
            End Set
        End Property
        Private sTrigger As String
        ''' <summary>
        ''' Same Nothing-to-empty rule as Description. In init this slot holds the condition that
        ''' raises the fault, the fourth argument of the full constructor.
        ''' </summary>
        Public Property Trigger() As String
            Get
                Return sTrigger
            End Get
            Set(ByVal value As String)
                If (value Is Nothing) Then
                    value = ""
                End If
                sTrigger = value
            End Set
        End Property
        Private sFWReaction As String
        ''' <summary>
        ''' Same Nothing-to-empty rule. In init it holds the reaction text, such as "Hard Stop",
        ''' "Deceleration" or "Active movement can be finished".
        ''' </summary>
        Public Property FWReaction() As String
            Get
                Return sFWReaction
            End Get
            Set(ByVal value As String)
                If (value Is Nothing) Then
                    value = ""
                End If
                sFWReaction = value
            End Set
        End Property
        Private sRequiredAction As String
        ''' <summary>
        ''' Same Nothing-to-empty rule. Some values in init join several steps with vbNewLine
        ''' (ERR_13, ERR_14, ERR_16), so any display of this text must allow more than one line.
        ''' </summary>
        Public Property RequiredAction() As String
            Get
                Return sRequiredAction
            End Get
            Set(ByVal value As String)
                If (value Is Nothing) Then
                    value = ""
                End If
                sRequiredAction = value
            End Set
        End Property
        ''' <summary>
        ''' Sets only the code and the list. In a structure every other field keeps its default, so
        ''' Type is ERROR and all four text properties return Nothing, not an empty string.
        ''' </summary>
        Public Sub New(ByVal oDiagFault As enVisibleFaultsDynamicMotion, ByVal lstAssociatedFaults As List(Of SVisibleFaultDynamicMotion))
            DiagFault = oDiagFault
            AssociatedFaults = lstAssociatedFaults
        End Sub

        ''' <summary>
        ''' Inside this constructor, sDescription names the parameter, not the private field of the
        ''' same name. The assignment therefore goes through the Description property, which stores
        ''' Nothing as an empty string. Trigger, FWReaction and RequiredAction are left unset and
        ''' return Nothing.
        ''' </summary>
        Public Sub New(ByVal oDiagFault As enVisibleFaultsDynamicMotion, ByVal sDescription As String, ByVal lstAssociatedFaults As List(Of SVisibleFaultDynamicMotion))
            DiagFault = oDiagFault
            Description = sDescription
            AssociatedFaults = lstAssociatedFaults
        End Sub
        ''' <summary>
        ''' Full form, used by every entry in init. Each text goes through its property setter, so
        ''' Nothing arguments become empty strings. The list reference is stored as passed, so the
        ''' caller and the entry share that list.
        ''' </summary>
        Public Sub New(ByVal oDiagFault As enVisibleFaultsDynamicMotion, ByVal oType As EType, ByVal sDescription As String, ByVal sTrigger As String, ByVal sFWReaction As String, ByVal sRequiredAction As String, ByVal lstAssociatedFaults As List(Of SVisibleFaultDynamicMotion))
            DiagFault = oDiagFault
            Type = oType
            Description = sDescription
            Trigger = sTrigger
            FWReaction = sFWReaction
            RequiredAction = sRequiredAction
            AssociatedFaults = lstAssociatedFaults
        End Sub
    End Structure

    ''' <summary>
    ''' Value type for one fault code as seen on one UI variant. Each catalogue entry holds one of
    ''' these per variant. DMUITypeToken and ErrorCode are worked out again on every read from
    ''' VisibleFault and DMUIType, so changing either field changes both results.
    ''' </summary>
    Public Structure SVisibleFaultDynamicMotion
        ''' <summary>
        ''' Defaults to DMUIB, the first member with value 0, when the default value of the
        ''' structure is used.
        ''' </summary>
        Public DMUIType As EDMUIType
        ''' <summary>
        ''' Two UI variants. DMUITypeToken and ErrorCode each branch on these two members and give
        ''' an empty result for any other numeric value.
        ''' </summary>
        Public Enum EDMUIType
            DMUIB
            DMUIC
        End Enum
        ''' <summary>
        ''' Code this record belongs to. In init it always equals the code of the entry that owns
        ''' the list.
        ''' </summary>
        Public VisibleFault As enVisibleFaultsDynamicMotion
        Private sDescription As String
        ''' <summary>
        ''' Same rule as the entry's Description: a Nothing argument is stored as an empty string,
        ''' but the value is Nothing when the field was never set, as with the two-argument
        ''' constructor.
        ''' </summary>
        Public Property Description() As String
            Get
                Return sDescription
            End Get
            Set(ByVal value As String)
                If (value Is Nothing) Then
                    value = ""
                End If
                sDescription = value
            End Set
        End Property
        ''' <summary>
        ''' Maps the variant to a one-letter token: DMUIB gives "B" and DMUIC gives "C". A value
        ''' outside the enum, such as CType(2, EDMUIType), gives an empty string.
        ''' </summary>
        ReadOnly Property DMUITypeToken() As String
            Get
                Select Case DMUIType
                    Case SVisibleFaultDynamicMotion.EDMUIType.DMUIB
                        Return "B"
                    Case SVisibleFaultDynamicMotion.EDMUIType.DMUIC
                        Return "C"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Looks up DynamicMotionFaultDescriptionAttribute on the enum member named by VisibleFault
        ''' and returns that attribute's text for this record's variant. With no such attribute the
        ''' result is the member name, for example "ERR_2". With the attribute present but a variant
        ''' that is neither DMUIB nor DMUIC, the result is an empty string. The reflection runs on
        ''' every read, so keep the result in a variable when it is needed repeatedly.
        ''' </summary>
        ReadOnly Property ErrorCode() As String
            Get
                ' Fallback result. For a named enum value this is its member name. For a numeric
                ' value with no named member it is the number as decimal text; GetMember then
                ' finds nothing, and this text is returned unchanged.
                Dim sFault As String = VisibleFault.ToString()
                Dim oDescriptionAttribute As DynamicMotionFaultDescriptionAttribute
                ' GetMember with the enum value's name returns the public member of that name. The
                ' attribute search is therefore limited to the single enum field for this fault.
                Dim FaultInfo() As System.Reflection.MemberInfo = GetType(enVisibleFaultsDynamicMotion).GetMember(VisibleFault.ToString())
                Dim i, j As Integer
                For i = 0 To FaultInfo.Length - 1 Step 1
                    ' False excludes inherited attributes. The call already filters by attribute
                    ' type, so the TypeOf test below passes for each item it returns.
                    Dim attributes() As Object = FaultInfo(i).GetCustomAttributes(GetType(DynamicMotionFaultDescriptionAttribute), False)
                    For j = 0 To attributes.Length - 1 Step 1
                        Dim attrib As Object = attributes(j)
                        If (TypeOf attrib Is DynamicMotionFaultDescriptionAttribute) Then
                            oDescriptionAttribute = CType(attrib, DynamicMotionFaultDescriptionAttribute)
                            ' Example: VisibleFault ERR_3 with DMUIType DMUIC, where the ERR_3
                            ' field carries the attribute, returns that attribute's
                            ' DescriptionDMUIC, whatever text it was given on the field. With
                            ' DMUIB it returns DescriptionDMUIB instead.
                            If (DMUIType = SVisibleFaultDynamicMotion.EDMUIType.DMUIB) Then
                                sFault = oDescriptionAttribute.DescriptionDMUIB
                            Else
                                If (DMUIType = SVisibleFaultDynamicMotion.EDMUIType.DMUIC) Then
                                    sFault = oDescriptionAttribute.DescriptionDMUIC
                                Else
                                    ' Reached only for a numeric DMUIType outside both named
                                    ' members. The attribute exists but no text applies, so the
                                    ' empty string replaces the name fallback.
                                    sFault = ""
                                End If
                            End If
                            ' Exit For leaves only the j loop, so the first matching attribute on
                            ' a member wins. The i loop still runs over any remaining members, and
                            ' a later match there would overwrite sFault.
                            Exit For
                        End If
                    Next j
                Next i
                Return sFault
            End Get
        End Property
        ''' <summary>
        ''' Leaves Description unset, so it returns Nothing until it is assigned.
        ''' </summary>
        Public Sub New(ByVal oVisibleFault As enVisibleFaultsDynamicMotion, ByVal oDMUIType As EDMUIType)
            VisibleFault = oVisibleFault
            DMUIType = oDMUIType
        End Sub

        ''' <summary>
        ''' The form init uses. The text goes through the Description setter, so a Nothing argument
        ''' becomes an empty string.
        ''' </summary>
        Public Sub New(ByVal oVisibleFault As enVisibleFaultsDynamicMotion, ByVal oDMUIType As EDMUIType, ByVal sDescription As String)
            VisibleFault = oVisibleFault
            DMUIType = oDMUIType
            Description = sDescription
        End Sub
    End Structure

    ''' <summary>
    ''' The catalogue. Keys are kept in order of the enum's numeric values, so enumeration runs from
    ''' the lowest code upward whatever order init adds them in. The field is protected so derived
    ''' classes can read or replace it. init assigns a new instance every time it runs.
    ''' </summary>
    Protected dictVisibleHandsetFaults As SortedDictionary(Of enVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion)
    Public Sub New()
        ' init replaces this instance at once. It matters only if an override of init does not
        ' assign the field itself, in which case the catalogue starts empty instead of Nothing.
        dictVisibleHandsetFaults = New SortedDictionary(Of enVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion)
        ' init is Overridable and is called from the constructor. A derived override therefore
        ' runs before the derived class's field initializers and constructor body, and must not
        ' rely on anything they set.
        init()
    End Sub
    ''' <summary>
    ''' Rebuilds the catalogue from scratch by assigning a new dictionary, so calling it again
    ''' throws away any entries added or changed since. SortedDictionary.Add throws
    ''' ArgumentException when the key is already present, so an override that calls MyBase.init and
    ''' then adds one of these codes must remove it first. Afterwards the dictionary holds 25
    ''' entries, ERR_2 to ERR_5 and ERR_7 to ERR_27. Looking up any other code through the indexer
    ''' throws KeyNotFoundException, so use TryGetValue or ContainsKey for codes that may not be
    ''' present.
    ''' </summary>
    Protected Overridable Sub init()
        dictVisibleHandsetFaults = New SortedDictionary(Of enVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion)
        ' The list created here is never used; the next statement replaces it before anything is
        ' added.
        Dim lstAssociatedFaults As New List(Of SVisibleFaultDynamicMotion)

        ' Each entry needs a new list. Entries keep the list reference, so reusing one list would
        ' give every entry the same, growing set of associated records.
        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        ' Each code gets exactly two records, DMUIB first and then DMUIC, both carrying the same
        ' text as the entry's Description.
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_2, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Over Current"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_2, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Over Current"))
        ' Argument order for every entry: code, severity, description, trigger, firmware reaction,
        ' required action, list. The key and the first argument are the same enum value, which
        ' keeps DiagFault equal to the key.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_2, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_2 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Motor Over Current" _
                                                                                      , "Motor current overshoot maximal (parameterized) current." _
                                                                                      , "Hard Stop" _
                                                                                      , "Release Button, try again" _
                                                                                      , lstAssociatedFaults))
        ' Same two-variant pattern. The list object is new, so this entry does not share records
        ' with ERR_2.
        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "DC Over Voltage"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "DC Over Voltage"))
        ' Reaction is Deceleration rather than Hard Stop. RequiredAction capitalisation varies
        ' between entries ("Release button" here, "Release Button" for ERR_2), so any text
        ' comparison on it should ignore case.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_3, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_3 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "DC Over Voltage" _
                                                                                      , "DC voltage exceeds limit" _
                                                                                      , "Deceleration" _
                                                                                      , "Release button, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_4, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "LIN Communication"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_4, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "LIN Communication"))
        ' RequiredAction offers two alternatives joined by "OR" on one line, unlike the later
        ' entries that put each step on its own line.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_4, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_4 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "LIN Communication" _
                                                                                      , "Communication timeouts, Checksum/communication errors, short circuit on the communication bus" _
                                                                                      , "Hard Stop" _
                                                                                      , "Release button, try again OR Power Cycle" _
                                                                                      , lstAssociatedFaults))
        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "ISP (Collision)"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "ISP (Collision)"))
        ' First entry classed BUSY rather than ERROR. ERR_5, ERR_7, ERR_9 and ERR_10 are the only
        ' BUSY entries; all others are ERROR, so filtering on Type splits the catalogue along
        ' these lines.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_5, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_5 _
                                                                                      , SDiagFaultDynamicMotion.EType.BUSY, "ISP (Collision)" _
                                                                                      , "Strain gauge sensor or motor current evaluation signaled a collision event" _
                                                                                      , "Hard Stop + Drive Back" _
                                                                                      , "Release button, try again" _
                                                                                      , lstAssociatedFaults))

        ' Associated records use the same text as the entry's Description, so the variant list and
        ' the entry show the same name.
        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_7, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Supply Overtemperatur"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_7, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Supply Overtemperatur"))
        ' BUSY entry whose reaction lets the active movement finish, unlike the Hard Stop entries.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_7, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_7 _
                                                                                      , SDiagFaultDynamicMotion.EType.BUSY, "Power Supply Overtemperatur" _
                                                                                      , "Power supply voltage deceeds parameterized limit (self-protection feature of DMP240)" _
                                                                                      , "Active movement can be finished" _
                                                                                      , "Cool down power supply (voltage has to be above overtemperature limit), try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_8, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Impulse Detection Timeout"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_8, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Impulse Detection Timeout"))
        ' The only entry whose required action is a reference movement alone.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_8, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_8 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Impulse Detection Timeout" _
                                                                                      , "No position feedback (impulses) within a configured time." _
                                                                                      , "Hard Stop" _
                                                                                      , "Reference movement" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Driving Duty Cycle"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Driving Duty Cycle"))
        ' BUSY entry whose recovery is to wait, try again.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_9, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_9 _
                                                                                      , SDiagFaultDynamicMotion.EType.BUSY, "Driving Duty Cycle" _
                                                                                      , "Operating time (movement) exceeds parameterized limit" _
                                                                                      , "Active movement can be finished" _
                                                                                      , "Wait parameterized time, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "MCD Overtemperature"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "MCD Overtemperature"))
        ' Last BUSY entry, with Deceleration as the reaction, the same reaction as ERR_3 and
        ' ERR_15.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_10, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_10 _
                                                                                      , SDiagFaultDynamicMotion.EType.BUSY, "MCD Overtemperature" _
                                                                                      , "MCD temperature sensor or µC temperature sensor overshoots parameterized temperature limits" _
                                                                                      , "Deceleration" _
                                                                                      , "Cool down electronic, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Cannot Follow (Movement)"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Cannot Follow (Movement)"))
        ' ERROR entry with a Hard Stop reaction and a single-line required action.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_11, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_11 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Cannot Follow (Movement)" _
                                                                                      , "Desired speed/acceleration cannot be achieved." _
                                                                                      , "Hard Stop" _
                                                                                      , "Release button, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Stage Overcurrent"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Stage Overcurrent"))
        ' Same reaction and required action as ERR_11; only the code and the texts before them
        ' differ.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_12, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_12 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Power Stage Overcurrent" _
                                                                                      , "MOSFET current(s) exceed configured limits." _
                                                                                      , "Hard Stop" _
                                                                                      , "Release button, try again" _
                                                                                      , lstAssociatedFaults))


        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "DC Under Voltage"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "DC Under Voltage"))
        ' RequiredAction joins two steps with vbNewLine, so it spans two lines when shown. ERR_14
        ' and ERR_16 use three lines.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_13, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_13 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "DC Under Voltage" _
                                                                                      , "DC voltage deceeds minimal required operating voltage for the microcontroller" _
                                                                                      , "Hard Stop (Fault cannot be stored in memory)" _
                                                                                      , "Release Button, try again" & vbNewLine & "Power Cycle" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Out Of Sync"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Out Of Sync"))
        ' Three-line RequiredAction, built with vbNewLine between the steps.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_14, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_14 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Out Of Sync" _
                                                                                      , "If position difference within the system of local position of one or more drives exceeds parameterized limit" _
                                                                                      , "Hard Stop" _
                                                                                      , "Release Button, try again" & vbNewLine & "Power Cycle" & vbNewLine & "Reference movement" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Strain Gauge"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Strain Gauge"))
        ' Deceleration reaction with a single-line action, although the type is ERROR.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_15, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_15 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Strain Gauge" _
                                                                                      , "Strain gauge signal saturates: broken sensor or wires" _
                                                                                      , "Deceleration" _
                                                                                      , "Release Button, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_16, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Drive State Missmatch"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_16, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Drive State Missmatch"))
        ' Same three-line RequiredAction as ERR_14, built the same way.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_16, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_16 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Drive State Missmatch" _
                                                                                      , "Communication issue during movement with a synchronization problem of the movement sequence/actions between the drives" _
                                                                                      , "Hard Stop" _
                                                                                      , "Release Button, try again" & vbNewLine & "Power Cycle" & vbNewLine & "Reference movement" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Pairing (Wedding Sequence)"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Pairing (Wedding Sequence)"))
        ' ChrW(160) is appended to the description, so this entry's Description is one character
        ' longer than the text of its two associated records.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_17, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_17 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Pairing (Wedding Sequence)" & ChrW(160) _
                                                                                      , "Something went wrong during wedding sequence, bus communication errors, faulty actuators, tbd in detail" _
                                                                                      , "Cannot happen during movement" _
                                                                                      , "Power Cycle and/or S0" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Nodes Incompatible (Wedding Sequence)"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Nodes Incompatible (Wedding Sequence)"))
        ' Like ERR_17 and ERR_19, the reaction text says the fault cannot occur during movement.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_18, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_18 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Nodes Incompatible (Wedding Sequence)" _
                                                                                      , "Parameterization and/or firmware version of drives within a compound are not compatible" _
                                                                                      , "Cannot happen during movement" _
                                                                                      , "Compatible parameterization and/or firmware and/or S0" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Wrong Number of Drives"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Wrong Number of Drives"))
        ' Required action here is a sentence stating the condition to restore, not a list of
        ' steps.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_19, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_19 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Wrong Number of Drives" _
                                                                                      , "Desired number of drives (according parameter) does not match with number of drives within the setup" _
                                                                                      , "Cannot happen during movement" _
                                                                                      , "Number of drives in the setup has to match with desired/parameterized number of drives" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor short circuit / Open Load"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor short circuit / Open Load"))
        ' Reaction says movement cannot be started, rather than describing how a running movement
        ' stops.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_20, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_20 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Motor short circuit / Open Load" _
                                                                                      , "Short circuit and/or open load detection of the microcontroller-internal detection mechanism triggered (short circuit or open load on at least one of the 3 phases of the motor)" _
                                                                                      , "Movement cannot be initiated" _
                                                                                      , "No short circuit nor open load on the three phases of the motor" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Critical FW Condition (SafeState)"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Critical FW Condition (SafeState)"))
        ' RequiredAction lists several checks separated by commas on a single line.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_21, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_21 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Critical FW Condition (SafeState)" _
                                                                                      , "A critical condition prevents correct firmware execution (watchdog, task runtime error, faulty parameters, motor defect at power-on)" _
                                                                                      , "Hard Stop" _
                                                                                      , "Power Cycle, check parameterization, check motor/windings condition" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_22, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Supply Overload"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_22, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Supply Overload"))
        ' Hard Stop entry with a single-line required action.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_22, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_22 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Power Supply Overload" _
                                                                                      , "Power supply overload was detected (DMSystem voltage drop mechanism)" _
                                                                                      , "Hard Stop" _
                                                                                      , "Release Button, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Under Voltage"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Under Voltage"))
        ' Reaction text covers both a running and a not-yet-started movement.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_23, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_23 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Motor Under Voltage" _
                                                                                      , "Supply voltage level is too low (according parameter) for driving the motor." _
                                                                                      , "Hard Stop (or movement won't start)" _
                                                                                      , "Supply voltage has to be above limit, release button, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_24, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Speed Too High"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_24, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Speed Too High"))
        ' Same reaction and required action as ERR_22.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_24, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_24 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Motor Speed Too High" _
                                                                                      , "If motor speed exceeds internal firmware limit of actuator implemenation" _
                                                                                      , "Hard Stop" _
                                                                                      , "Release Button, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_25, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Invalid Strain Gauge Sensor Count in System"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_25, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Invalid Strain Gauge Sensor Count in System"))
        ' Reaction says the fault occurs only at power-on. The required action is a
        ' comma-separated list of checks on one line.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_25, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_25 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Invalid Strain Gauge Sensor Count in System" _
                                                                                      , "Min/max sensor parameter constraint not fulfilled" _
                                                                                      , "Cannot happen during movement, only at power-on" _
                                                                                      , "Check if enough sensors are connected, check if sensors are broken, check parameterization of min/max sensor parameters" _
                                                                                      , lstAssociatedFaults))
        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Load-depenent Duty Cycle"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Load-depenent Duty Cycle"))
        ' Trigger, reaction and action texts match ERR_9 apart from the load-dependent qualifier
        ' in the trigger, while Type is ERROR.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_26, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_26 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Load-depenent Duty Cycle" _
                                                                                      , "Operating time (movement) exceeds parameterized limit (load dependent)" _
                                                                                      , "Active movement can be finished" _
                                                                                      , "Wait parameterized time, try again" _
                                                                                      , lstAssociatedFaults))

        lstAssociatedFaults = New List(Of SVisibleFaultDynamicMotion)
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Sensor Check"))
        lstAssociatedFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Sensor Check"))
        ' Trigger, reaction and action are each a single dash, not empty strings, so a test for
        ' empty text does not treat them as unset.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_27, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_27 _
                                                                                      , SDiagFaultDynamicMotion.EType.ERROR, "Sensor Check" _
                                                                                      , "-" _
                                                                                      , "-" _
                                                                                      , "-" _
                                                                                      , lstAssociatedFaults))
    End Sub

    ''' <summary>
    ''' Returns the live dictionary, not a copy, so callers that add, remove or replace entries
    ''' change the catalogue itself. Values are structures, so setting a property on one read out by
    ''' key changes only that copy; store the changed value back under its key to keep it. Once init
    ''' runs again, this property returns the new dictionary, and a reference taken earlier no
    ''' longer reflects the catalogue.
    ''' </summary>
    Public ReadOnly Property VisibleHandsetFaults() As SortedDictionary(Of enVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion)
        Get
            Return dictVisibleHandsetFaults
        End Get
    End Property

End Class
End Namespace
