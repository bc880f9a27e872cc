' Models one firmware-specific PC parameter record bound to the PCParameterExtended table. It
' holds value limits, array layout, three-dimensional default values, a list of allowed values,
' rule ID lists, and per-security-role overrides for visibility, editability and dynamic limits.
' Most accessors read and write through the private field o, which starts as Me;
' setActiveBaseObject or setActiveBaseObjectLastBuildNr can redirect it to another build, so one
' instance presents whichever build is active. Visibility, editability and dynamic-limit answers
' combine the override lists parsed here with the session's security role, falling back to the
' shared clsPCParamCommon definition. Array sizes and ArrayEn must be set before Firmware, and
' default values added after it, because assigning Firmware allocates a fresh, empty default-value
' array.
Imports System.Text
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Controls.UserDialogs
Imports Garrovik.Tools.Logging
Imports System.Windows.Forms
Imports Garrovik.Tools
Imports System.IO
Imports Garrovik.General


Namespace ObjectData


    ''' <summary>
    ''' Serializable, plus a class descriptor naming PCParameterExtended; the three interfaces cover
    ''' XML output, switching between build numbers, and describing the parameter's array layout.
    ''' </summary>
    <Serializable()>
    <clsClassDescriptorAttribut(enTableNames.PCParameterExtended)> _
    Public Class clsPCParameterGeneric
        Implements ISerializationInterface
        Implements IBuildNr
        Implements IArrayParameter

        ''' <summary>
        ''' Shared field that carries the foreign-key descriptor relating FK_FirmwareID to the ID of
        ''' the Firmware table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_FirmwareID As Object
        ''' <summary>
        ''' Shared field that carries the foreign-key descriptor relating FK_Parameter_defID to the
        ''' ID of the PCParameterDefinition table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Parameter_defID", enTableNames.PCParameterDefinition, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_Parameter_defID As Object

        Private intID As Integer
        Private intFK_Parameter_defID As Integer
        Private intFK_FirmwareID As Integer
        ''' <summary>
        ''' Firmware assigned through the Firmware property; its channel and group counts decide
        ''' ArraySize for every array kind except NUMERIC and NONE.
        ''' </summary>
        Private oFirmware As clsFirmware = Nothing

        Private bLocalParameterReadonly As Boolean = False


        Private strFK_P_TransmutationRulesIDs As String
        ''' <summary>
        ''' Parsed integer form of strFK_P_TransmutationRulesIDs, rebuilt on each assignment of
        ''' TransmutationRulesIDs.
        ''' </summary>
        Private starTransmutationRuleIDs() As Integer
        Private sTransmutation3DRuleLimitation As String
        ''' <summary>
        ''' One row per limitation entry, each with three strings. The initial shape, an empty row
        ''' followed by a three-slot row of Nothing, is also what the setter restores for an empty
        ''' definition.
        ''' </summary>
        Private starTransmutation3DRuleLimitations()() As String = {New String() {}, New String(2) {}}
        Private strFK_P_VisualizationRulesIDs As String
        Private starVisualizationRuleIDs() As Integer
        Private sVisualization3DRuleLimitation As String
        Private starVisualization3DRuleLimitations()() As String = {New String() {}, New String(2) {}}
        Private strFK_P_ValueRulesIDs As String
        Private starValueRuleIDs() As Integer
        Private bOptionalPFParameter As Boolean = False
        Private oVisibilityRulesVisualization As enRulesVisualization
        Private decMinValue As Decimal
        Private decMaxValue As Decimal
        Private intBinaryDigits As Integer
        Private iDecimalPlaces As Integer = 2
        ''' <summary>
        ''' Holds 0 until a value is assigned; PCValueLSBIncrement reports it only for Decimal
        ''' parameters.
        ''' </summary>
        Private decPCValueLSBIncrement As Decimal = New Decimal
        Private decNearestPCValueOfLSB As Decimal = New Decimal
        Private bIsNearestPCValueOfFWLSBExccedingLimits As Boolean = False
        ''' <summary>
        ''' chrArray and oArray are two views of the same array kind, kept in step by the ArrayChar
        ''' and ArrayEn setters.
        ''' </summary>
        Private chrArray As Char = Nothing
        Private oArray As enParameterarray
        ''' <summary>
        ''' The sizes start at 1, so a fresh object behaves as a single-element, one-dimensional
        ''' parameter.
        ''' </summary>
        Private intArraySize As Integer = 1
        Private intArraySize_X As Integer = 1
        Private intArraySize_Y As Integer = 1
        Private intArraySizeNumeric As Integer = 1
        Private oPCDefaultValueType As Type
        ''' <summary>
        ''' Default values indexed as (array index, X, Y) with 0-based slots. The array stays
        ''' Nothing until ArraySize is first assigned through Firmware, and addDefaultValue3D,
        ''' addDefaultValue3DList and getPCDefaultValue3D all call GetLength on it.
        ''' </summary>
        Private arDefaultValue3D(,,) As clsPCDefaultValue
        Private strSecVisible_Override As String
        Private strSecEditable_Override As String
        ''' <summary>
        ''' Split forms of the override strings; entries are compared against the security role ID
        ''' as text.
        ''' </summary>
        Private strarSecEditable_Override() As String = {}
        Private strarSecVisible_Override() As String = {}
        Private strSecDynamicLimit As String
        Private strarSecDynamicLimit() As String = {}
        Private objDefaultValue As clsPCDefaultValue
        Private _oPCParamCommon As clsPCParamCommon
        Private intLOVPairID As Integer
        Private lstListOfValues As List(Of clsPCListOfValueElement)
        Private bUseTrackbar As Boolean = False
        Private bTrackbarInvertSlider As Boolean = False
        Private intDynamicLimitMin_ParameterExtID As Integer
        Private intDynamicLimitMax_ParameterExtID As Integer
        Private intReferenceParameterID_ParameterExtID As Integer
        Private bIsCCLTLimit As Boolean = False
        Private strTrackbarTitleList As String = ""
        Private strarTrackbarArray() As String = {}
        Private bLPReadonly As Boolean = False
        Private intParameterTableID As Integer

        ''' <summary>
        ''' Build currently presented through o after a build switch.
        ''' </summary>
        Private oActualBuildObject As clsPCParameterGeneric
        ''' <summary>
        ''' Created on the first addBuildToSL or replaced by setBuildsList; the switching methods
        ''' and toXML dereference it.
        ''' </summary>
        Private oBuildNrListHelper As clsBuildListHelper
        Private intBuildNr As Integer = 0


        ''' <summary>
        ''' Indirection target for the accessors that go through o. It starts as Me, so a standalone
        ''' object reads its own fields; after a build switch the same calls read and write the
        ''' selected build's fields. Members that use Me or bare fields directly (DecimalPlaces,
        ''' UseTrackbar, the dynamic-limit IDs and others) keep reporting this instance's values.
        ''' </summary>
        Private o As clsPCParameterGeneric = Me


        Private _SessionData As ISessionData
        ''' <summary>
        ''' Source of the security role, customer-to-role lookup, LD membership, diagnostics mode
        ''' and the lazy load of PCParamCommon. It must be set before any of those members is used,
        ''' since none of them checks it for Nothing.
        ''' </summary>
        Public Property SessionData As ISessionData
            Get
                Return _SessionData
            End Get
            Set(value As ISessionData)
                _SessionData = value
            End Set
        End Property

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.PCParameterExtended, True)> _
        Public Property ID() As Integer Implements IBuildNr.ID
            Get
                Return o.intID
            End Get
            Set(ByVal value As Integer)
                o.intID = value
            End Set
        End Property

        <clsFieldDescriptor("MinValue", GetType(Decimal), Nothing, False, enTableNames.PCParameterExtended, False)> _
        Public Property MinValue() As Decimal
            Get
                Return o.decMinValue
            End Get
            Set(ByVal value As Decimal)
                o.decMinValue = value
            End Set
        End Property

        <clsFieldDescriptor("MaxValue", GetType(Decimal), Nothing, False, enTableNames.PCParameterExtended, False)> _
        Public Property MaxValue() As Decimal
            Get
                Return o.decMaxValue
            End Get
            Set(ByVal value As Decimal)
                o.decMaxValue = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the raw common field rather than PCParamCommon, so the common definition must
        ''' already be loaded (by PCParamCommon or setPCParamCommon) or this throws a
        ''' NullReferenceException.
        ''' </summary>
        Public ReadOnly Property PCValueType() As Type
            Get
                Return o._oPCParamCommon.ParameterType_Type
            End Get
        End Property

        ''' <summary>
        ''' Uses this instance's field, not o, so it does not follow a build switch; the field
        ''' starts at 2.
        ''' </summary>
        <clsFieldDescriptor("DecimalPlaces", GetType(Integer), 0, False, enTableNames.PCParameterExtended, False)> _
        Public Property DecimalPlaces() As Integer
            Get
                Return iDecimalPlaces
            End Get
            Set(ByVal value As Integer)
                iDecimalPlaces = value
            End Set
        End Property

        <clsFieldDescriptor("BinaryDigits", GetType(Integer), -1, False, enTableNames.PCParameterExtended, False)> _
        Public Property BinaryDigits() As Integer
            Get
                Return o.intBinaryDigits
            End Get
            Set(ByVal value As Integer)
                o.intBinaryDigits = value
            End Set
        End Property

        <clsFieldDescriptor("FK_Parameter_defID", GetType(Integer), -1, False, enTableNames.PCParameterExtended, True)> _
        Public Property FK_Parameter_defID() As Integer
            Get
                Return o.intFK_Parameter_defID
            End Get
            Set(ByVal value As Integer)
                o.intFK_Parameter_defID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.PCParameterExtended, True)> _
        Public Property FK_FirmwareID() As Integer
            Get
                Return o.intFK_FirmwareID
            End Get
            Set(ByVal value As Integer)
                o.intFK_FirmwareID = value
            End Set
        End Property

        Public Property Firmware() As clsFirmware
            Get
                Return o.oFirmware
            End Get
            Set(ByVal value As clsFirmware)
                o.oFirmware = value
                ' Assigning firmware immediately recomputes ArraySize from ArrayEn and the
                ' firmware counts. That reallocates the default-value array and discards any
                ' defaults already added. Passing Nothing throws unless ArrayEn resolves to
                ' NUMERIC, NONE or the Else branch.
                ArraySize = getArraySizeForParameter(Firmware)
            End Set
        End Property

        <clsFieldDescriptor("LOVPairID", GetType(Integer), -1, False, enTableNames.PCParameterExtended, True)> _
        Public Property LOVPairID() As Integer
            Get
                Return o.intLOVPairID
            End Get
            Set(ByVal value As Integer)
                o.intLOVPairID = value
            End Set
        End Property

        ''' <summary>
        ''' Setting the letter also sets ArrayEn, which writes the letter back only when it differs,
        ''' so the two setters stop after at most one extra round. Example: "X" has no case and
        ''' becomes NUMERIC; ArrayEn rewrites the letter to "O"; the second pass finds "O" already
        ''' stored and stops.
        ''' </summary>
        Public Property ArrayChar() As Char Implements IArrayParameter.ArrayParameter
            Get
                Return o.chrArray
            End Get
            Set(ByVal value As Char)

                o.chrArray = value


                Select Case value
                    Case "C"
                        Me.ArrayEn = enParameterarray.MOTORCHANNEL
                    Case "G"
                        Me.ArrayEn = enParameterarray.MOTORGROUP
                    Case "D"
                        Me.ArrayEn = enParameterarray.MFCHANNEL
                    Case "H"
                        Me.ArrayEn = enParameterarray.MFGROUP
                    Case "E"
                        Me.ArrayEn = enParameterarray.PWMCHANNEL
                    Case "I"
                        Me.ArrayEn = enParameterarray.PWMGROUP
                    Case "V"
                        Me.ArrayEn = enParameterarray.ACTUATORVARIANT
                    Case "O"
                        Me.ArrayEn = enParameterarray.NUMERIC
                    Case "N"
                        Me.ArrayEn = enParameterarray.NONE
                    Case Else
                        ' Any unlisted letter, including the initial Nothing character, is treated
                        ' as NUMERIC, and the stored letter ends up as "O".
                        Me.ArrayEn = enParameterarray.NUMERIC
                End Select

            End Set
        End Property

        Public Property ArrayEn() As enParameterarray Implements IArrayParameter.ArrayParameterEn
            Get
                Return o.oArray
            End Get
            Set(ByVal value As enParameterarray)
                o.oArray = value

                ' Each listed enum value maps to exactly one letter. The inequality checks stop
                ' the recursion with the ArrayChar setter once both fields agree.
                Select Case value
                    Case enParameterarray.MOTORCHANNEL
                        If ArrayChar <> "C" Then
                            ArrayChar = "C"
                        End If
                    Case enParameterarray.MOTORGROUP
                        If ArrayChar <> "G" Then
                            ArrayChar = "G"
                        End If
                    Case enParameterarray.MFCHANNEL
                        If ArrayChar <> "D" Then
                            ArrayChar = "D"
                        End If
                    Case enParameterarray.MFGROUP
                        If ArrayChar <> "H" Then
                            ArrayChar = "H"
                        End If
                    Case enParameterarray.PWMCHANNEL
                        If ArrayChar <> "E" Then
                            ArrayChar = "E"
                        End If
                    Case enParameterarray.PWMGROUP
                        If ArrayChar <> "I" Then
                            ArrayChar = "I"
                        End If
                    Case enParameterarray.ACTUATORVARIANT
                        If ArrayChar <> "V" Then
                            ArrayChar = "V"
                        End If
                    Case enParameterarray.NUMERIC
                        If ArrayChar <> "O" Then
                            ArrayChar = "O"
                        End If
                    Case enParameterarray.NONE
                        If ArrayChar <> "N" Then
                            ArrayChar = "N"
                        End If
                    ' An unlisted enum value first gets stored as given. If the letter is not
                    ' already "O", setting "O" makes ArrayChar overwrite oArray with NUMERIC; if
                    ' it is already "O", the unlisted value is kept.
                    Case Else
                        If ArrayChar <> "O" Then
                            ArrayChar = "O"
                        End If
                End Select

            End Set
        End Property

        ''' <summary>
        ''' The setter is private and reached only from the Firmware setter.
        ''' </summary>
        Public Property ArraySize() As Integer
            Get
                Return o.intArraySize
            End Get
            Private Set(ByVal value As Integer)
                o.intArraySize = value

                ' Allocates ArraySize × ArraySize_X × ArraySize_Y fresh slots without copying old
                ' contents. For example, sizes 4, 2 and 1 give slots (0..3, 0..1, 0). A size of 0
                ' gives an upper bound of -1, which is an empty dimension.
                o.arDefaultValue3D = New clsPCDefaultValue(o.intArraySize - 1, o.intArraySize_X - 1, o.intArraySize_Y - 1) {}

            End Set
        End Property

        ' A PC parameter carries no sign and no bit count of its own; the firmware parameter does.
        Private Property IArrayParameter_SignedChr As Char = " "c Implements IArrayParameter.SignedChr
        Private Property IArrayParameter_SignedEn As enSigned = enSigned.NOT_SPECIFIED Implements IArrayParameter.SignedEn
        Private Property IArrayParameter_Bitcount As Integer = 0 Implements IArrayParameter.Bitcount

        ''' <summary>
        ''' Delegates to the firmware for the active build. It leaves the stored ArraySize and the
        ''' default-value array untouched.
        ''' </summary>
        Public ReadOnly Property ArraySize(ByVal oFW As clsFirmware) As Integer
            Get
                Return oFW.getArraySizeForParameter(o)
            End Get
        End Property

        ''' <summary>
        ''' Values of zero or below are stored as 1, so -3 becomes 1. This value feeds
        ''' getArraySizeForParameter for NUMERIC and unlisted array kinds, so it takes effect at the
        ''' next Firmware assignment.
        ''' </summary>
        Public Property ArraySizeNumeric() As Integer Implements IArrayParameter.ArraySizeNumeric
            Get
                Return o.intArraySizeNumeric
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then
                    o.intArraySizeNumeric = value
                Else
                    o.intArraySizeNumeric = 1
                End If
            End Set
        End Property

        ''' <summary>
        ''' The same clamp to at least 1. This is the second dimension of the default-value array,
        ''' but changing it does not resize the array until ArraySize is reassigned through
        ''' Firmware.
        ''' </summary>
        Public Property ArraySize_X() As Integer Implements IArrayParameter.ArraySize_X
            Get
                Return o.intArraySize_X
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then
                    o.intArraySize_X = value
                Else
                    o.intArraySize_X = 1
                End If
            End Set
        End Property

        ''' <summary>
        ''' The same clamp to at least 1. This is the third dimension of the default-value array
        ''' and, like ArraySize_X, is applied only at the next Firmware assignment.
        ''' </summary>
        Public Property ArraySize_Y() As Integer Implements IArrayParameter.ArraySize_Y
            Get
                Return o.intArraySize_Y
            End Get
            Set(ByVal value As Integer)
                If value > 0 Then
                    o.intArraySize_Y = value
                Else
                    o.intArraySize_Y = 1
                End If
            End Set
        End Property

        ''' <summary>
        ''' True when either extra dimension exceeds 1. ArraySize itself is not considered, so a
        ''' 10-element plain array is not multidimensional.
        ''' </summary>
        Public ReadOnly Property IsMultiDimensional As Boolean Implements IArrayParameter.IsMultiDimensional
            Get
                Return ((o.intArraySize_X > 1) Or (o.intArraySize_Y > 1))
            End Get
        End Property

        <clsFieldDescriptor("Sec_Visible_Override", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property SecVisibleOverride() As String
            Get
                Return o.strSecVisible_Override
            End Get
            Set(ByVal value As String)
                o.strSecVisible_Override = value
                ' Splits on commas without trimming, so "3, 7" yields " 7", which does not match
                ' role ID 7. Assigning Nothing throws, because Split is called on the stored
                ' value.
                o.strarSecVisible_Override = o.strSecVisible_Override.Split(",")
            End Set
        End Property

        Private ReadOnly Property IsVisibleOverriden As Boolean
            Get
                ' In VB, Nothing compares equal to "", so both an unset and an empty string mean
                ' no override.
                Return SecVisibleOverride <> ""
            End Get
        End Property

        <clsFieldDescriptor("Sec_Editable_Override", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property SecEditableOverride() As String
            Get
                Return o.strSecEditable_Override
            End Get
            Set(ByVal value As String)
                o.strSecEditable_Override = value
                ' Same splitting as the visibility list: the entries must match the role ID text
                ' exactly, and Nothing throws.
                o.strarSecEditable_Override = o.strSecEditable_Override.Split(",")
            End Set
        End Property

        Private ReadOnly Property IsEditableOverriden As Boolean
            Get
                Return SecEditableOverride <> ""
            End Get
        End Property

        ''' <summary>
        ''' Uses this instance's field, not o, so the value does not change with the active build.
        ''' </summary>
        <clsFieldDescriptor("P_LPReadonly", GetType(Boolean), False, False, enTableNames.PCParameterExtended)> _
        Public Property IsLocalParameterReadonly() As Boolean
            Get
                Return bLocalParameterReadonly
            End Get
            Set(ByVal value As Boolean)
                Me.bLocalParameterReadonly = value
            End Set
        End Property

        ''' <summary>
        ''' Its descriptor names the PCParameterDefinition table. The backing field lives on this
        ''' instance and starts at -1.
        ''' </summary>
        <clsFieldDescriptor("FK_P_LocalParamID", GetType(Integer), -1, False, enTableNames.PCParameterDefinition, True)> _
        Public Property FKLocalParameterID() As Integer
            Get
                Return Me.intFKLocalParameterID
            End Get
            Set(ByVal value As Integer)
                Me.intFKLocalParameterID = value
            End Set
        End Property

        Private intFKLocalParameterID As Integer = -1
        Private oPCGeneric4LocalParameter As clsPCParameterGeneric
        ''' <summary>
        ''' Stores the reference on this instance, not on o; HasPCGenericReferenceForLocalParameter
        ''' reports whether one was set.
        ''' </summary>
        Public Sub setPCGenericReferenceForLocalParameter(ByVal oPCGenericLCL As clsPCParameterGeneric)
            Me.oPCGeneric4LocalParameter = oPCGenericLCL
        End Sub

        Public Function getPCGenericReferenceForLocalParameter() As clsPCParameterGeneric
            Return Me.oPCGeneric4LocalParameter
        End Function
        Public ReadOnly Property HasPCGenericReferenceForLocalParameter() As Boolean
            Get
                Return Me.oPCGeneric4LocalParameter IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Its descriptor names the PCParameterGroup table; the field lives on this instance and
        ''' does not follow a build switch.
        ''' </summary>
        <clsFieldDescriptor("ParameterTableID", GetType(Integer), -1, False, enTableNames.PCParameterGroup, True)>
        Public Property ParameterTableID As Integer
            Get
                Return Me.intParameterTableID
            End Get
            Set(value As Integer)
                Me.intParameterTableID = value
            End Set
        End Property

        ''' <summary>
        ''' True when the raw ID string is non-empty; Nothing counts as empty.
        ''' </summary>
        Public ReadOnly Property IsTransmutationRulesBase As Boolean
            Get
                Return (o.strFK_P_TransmutationRulesIDs <> "")
            End Get
        End Property

        <clsFieldDescriptor("FK_P_Transmutation3DRulesID", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property TransmutationRulesIDs() As String
            Get
                Return o.strFK_P_TransmutationRulesIDs
            End Get
            Set(ByVal value As String)

                o.strFK_P_TransmutationRulesIDs = value
                If value <> "" Then
                    ' Each ";"-separated part goes through Integer.Parse, so "4;12" gives {4, 12}.
                    ' A blank or non-numeric part, such as one left by a trailing ";", throws
                    ' FormatException after the string field has been assigned, leaving the
                    ' previous array in place.
                    o.starTransmutationRuleIDs = Array.ConvertAll(value.Split(";"c), New Converter(Of String, Integer)(AddressOf Integer.Parse))
                Else
                    ' Both "" and Nothing take this branch, giving an empty array instead of
                    ' Nothing.
                    o.starTransmutationRuleIDs = New Integer() {}
                End If
            End Set
        End Property

        Public ReadOnly Property TransmutationRuleIDArray() As Integer()
            Get
                Return o.starTransmutationRuleIDs
            End Get
        End Property

        <clsFieldDescriptor("Transmutation3DRulesLimitation", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property Transmutation3DRuleLimitation() As String
            Get
                Return o.sTransmutation3DRuleLimitation
            End Get
            Set(ByVal value As String)
                o.sTransmutation3DRuleLimitation = value
                If value <> "" Then
                    ' Entries are ";"-separated and each holds up to three "|"-separated fields.
                    ' Example: "1|2|3|4;5" gives rows {"1","2","3"} and {"5","?","?"}.
                    Dim arLimitation() As String = value.Split(";")
                    o.starTransmutation3DRuleLimitations = New String(arLimitation.Length - 1)() {}

                    For i As Integer = 0 To arLimitation.Length - 1
                        Dim arSingleLimit() As String = arLimitation(i).Split("|")
                        ' More than three fields: the extra fields are dropped.
                        If arSingleLimit.Length > 3 Then
                            o.starTransmutation3DRuleLimitations(i) = New String() {arSingleLimit(0), arSingleLimit(1), arSingleLimit(2)}
                        ElseIf arSingleLimit.Length = 3 Then
                            o.starTransmutation3DRuleLimitations(i) = arSingleLimit
                        ElseIf arSingleLimit.Length = 2 Then
                            ' Missing fields are padded with "?" so every row has three elements.
                            o.starTransmutation3DRuleLimitations(i) = New String() {arSingleLimit(0), arSingleLimit(1), "?"}
                        ElseIf arSingleLimit.Length = 1 Then
                            o.starTransmutation3DRuleLimitations(i) = New String() {arSingleLimit(0), "?", "?"}
                        Else
                            o.starTransmutation3DRuleLimitations = {New String() {}, New String(2) {}}
                            'Keine Definition
                        End If
                    Next
                Else
                    ' An empty or Nothing definition restores the initial two-row shape.
                    o.starTransmutation3DRuleLimitations = {New String() {}, New String(2) {}}
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the internal jagged array itself, so changes made by callers affect this object.
        ''' </summary>
        Public ReadOnly Property Transmutation3DRuleLimitations As String()()
            Get
                Return o.starTransmutation3DRuleLimitations
            End Get
        End Property

        Public ReadOnly Property IsTransmutationRuleLimitationAvailable As Boolean
            Get
                ' True only when the raw string is non-empty, matching the condition under which
                ' the setter parses entries.
                Return o.sTransmutation3DRuleLimitation <> ""
            End Get
        End Property

        Public ReadOnly Property IsVisibilityRulesBase As Boolean
            Get
                Return (o.strFK_P_VisualizationRulesIDs <> "")
            End Get
        End Property

        ''' <summary>
        ''' Same parsing and failure behaviour as TransmutationRulesIDs: ";"-separated integers,
        ''' with an empty array for "" or Nothing.
        ''' </summary>
        <clsFieldDescriptor("FK_P_Visualization3DRulesID", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property VisualizationRulesIDs() As String
            Get
                Return o.strFK_P_VisualizationRulesIDs
            End Get
            Set(ByVal value As String)
                o.strFK_P_VisualizationRulesIDs = value
                If value <> "" Then
                    o.starVisualizationRuleIDs = Array.ConvertAll(value.Split(";"c), New Converter(Of String, Integer)(AddressOf Integer.Parse))
                Else
                    o.starVisualizationRuleIDs = New Integer() {}
                End If
            End Set
        End Property

        Public ReadOnly Property VisualizationRuleIDArray() As Integer()
            Get
                Return o.starVisualizationRuleIDs
            End Get
        End Property

        <clsFieldDescriptor("Visualization3DRulesLimitation", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property Visualization3DRuleLimitation() As String
            Get
                Return o.sVisualization3DRuleLimitation
            End Get
            Set(ByVal value As String)
                ' Same parsing as Transmutation3DRuleLimitation: ";"-separated entries with up to
                ' three "|"-separated fields each, padded with "?" or truncated to three.
                o.sVisualization3DRuleLimitation = value
                If value <> "" Then
                    Dim arLimitation() As String = value.Split(";")
                    o.starVisualization3DRuleLimitations = New String(arLimitation.Length - 1)() {}

                    For i As Integer = 0 To arLimitation.Length - 1
                        Dim arSingleLimit() As String = arLimitation(i).Split("|")
                        If arSingleLimit.Length > 3 Then
                            o.starVisualization3DRuleLimitations(i) = New String() {arSingleLimit(0), arSingleLimit(1), arSingleLimit(2)}
                        ElseIf arSingleLimit.Length = 3 Then
                            o.starVisualization3DRuleLimitations(i) = arSingleLimit
                        ElseIf arSingleLimit.Length = 2 Then
                            o.starVisualization3DRuleLimitations(i) = New String() {arSingleLimit(0), arSingleLimit(1), "?"}
                        ElseIf arSingleLimit.Length = 1 Then
                            o.starVisualization3DRuleLimitations(i) = New String() {arSingleLimit(0), "?", "?"}
                        Else
                            o.starVisualization3DRuleLimitations = {New String() {}, New String(2) {}}
                            'Keine Definition
                        End If
                    Next
                Else
                    o.starVisualization3DRuleLimitations = {New String() {}, New String(2) {}}
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the internal jagged array itself rather than a copy.
        ''' </summary>
        Public ReadOnly Property Visualization3DRuleLimitations As String()()
            Get
                Return o.starVisualization3DRuleLimitations
            End Get
        End Property

        Public ReadOnly Property IsVisualizationRuleLimitationAvailable As Boolean
            Get
                Return o.sVisualization3DRuleLimitation <> ""
            End Get
        End Property

        ''' <summary>
        ''' Integer view used by the field descriptor. It shares o.oVisibilityRulesVisualization
        ''' with VisibilityRulesVisualizationEnum, so each property sees the other's writes.
        ''' </summary>
        <clsFieldDescriptor("P_RulesVisualization", GetType(Integer), 0, False, enTableNames.PCParameterExtended)> _
        Public Property VisibilityRulesVisualization() As Integer
            Get
                Return o.oVisibilityRulesVisualization
            End Get
            Set(ByVal value As Integer)
                o.oVisibilityRulesVisualization = value
            End Set
        End Property

        Public Property VisibilityRulesVisualizationEnum() As enRulesVisualization
            Get
                Return o.oVisibilityRulesVisualization
            End Get
            Set(ByVal value As enRulesVisualization)
                o.oVisibilityRulesVisualization = value
            End Set
        End Property

        ''' <summary>
        ''' Parsed like the other rule ID lists; the parsed IDs are exposed only for Decimal
        ''' parameters.
        ''' </summary>
        <clsFieldDescriptor("FK_P_ValueRulesID", GetType(String), "", False, enTableNames.PCParameterExtended)>
        Public Property ValueRulesIDs As String
            Get
                Return o.strFK_P_ValueRulesIDs
            End Get
            Set(ByVal value As String)
                o.strFK_P_ValueRulesIDs = value
                If value <> "" Then
                    o.starValueRuleIDs = Array.ConvertAll(value.Split(";"c), New Converter(Of String, Integer)(AddressOf Integer.Parse))
                Else
                    o.starValueRuleIDs = New Integer() {}
                End If
            End Set
        End Property

        Public ReadOnly Property ValueRuleIDArray() As Integer()
            Get
                ' A non-Decimal parameter gets an empty array whatever IDs are stored, so callers
                ' need not check the type first.
                If Me.PCValueType Is GetType(Decimal) Then
                    Return o.starValueRuleIDs
                Else
                    Return New Integer() {}
                End If
            End Get
        End Property

        Public ReadOnly Property IsValueRulesBase As Boolean
            Get
                ' Non-Decimal parameters never count as value-rule based, even when the ID string
                ' is filled.
                If Me.PCValueType Is GetType(Decimal) Then
                    Return (o.strFK_P_ValueRulesIDs <> "")
                Else
                    Return False
                End If
            End Get
        End Property



        ''' <summary>
        ''' IsOptionalPFParameter, UseTrackbar and TrackbarInvertSlider read this instance's fields,
        ''' not o's, so they do not follow a build switch.
        ''' </summary>
        <clsFieldDescriptor("OptionalPFParameter", GetType(Boolean), False, False, enTableNames.PCParameterExtended)> _
        Public Property IsOptionalPFParameter() As Boolean
            Get
                Return bOptionalPFParameter
            End Get
            Set(ByVal value As Boolean)
                bOptionalPFParameter = value
            End Set
        End Property

        <clsFieldDescriptor("UseTrackbar", GetType(Boolean), False, False, enTableNames.PCParameterExtended)> _
        Public Property UseTrackbar() As Boolean
            Get
                Return bUseTrackbar
            End Get
            Set(ByVal value As Boolean)
                bUseTrackbar = value
            End Set
        End Property

        <clsFieldDescriptor("TrackbarInvertSlider", GetType(Boolean), False, False, enTableNames.PCParameterExtended)> _
        Public Property TrackbarInvertSlider() As Boolean
            Get
                Return bTrackbarInvertSlider
            End Get
            Set(ByVal value As Boolean)
                bTrackbarInvertSlider = value
            End Set
        End Property




        <clsFieldDescriptor("Sec_DynamicLimit", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property Sec_DynamicLimit() As String
            Get
                Return o.strSecDynamicLimit
            End Get
            Set(ByVal value As String)
                o.strSecDynamicLimit = value
                ' An empty list means dynamic limits apply to every role (see
                ' IsDynamicLimitAlwaysUsed). Entries are compared with the role ID text untrimmed,
                ' and assigning Nothing throws at Split.
                o.strarSecDynamicLimit = o.strSecDynamicLimit.Split(",")
            End Set
        End Property

        ''' <summary>
        ''' The getter is private and yields the stored flag only while SessionData.IsLDMember is
        ''' True; otherwise it reads False without changing the flag. The setter is public and
        ''' writes to this instance, not to o.
        ''' </summary>
        Public Property IsAlwaysVisibleAndEditable() As Boolean
            Private Get

                If (SessionData.IsLDMember) Then
                    Return bAlwaysVisibleAndEditable4LD
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                bAlwaysVisibleAndEditable4LD = value
            End Set
        End Property
        Private bAlwaysVisibleAndEditable4LD As Boolean = False

        ''' <summary>
        ''' Thin wrappers that take the customer or security role from SessionData and pass it to
        ''' the role-based checks below.
        ''' </summary>
        Private Function isParameterVisible4CurrentCustomer() As Boolean
            Return isParameterVisible4Customer(SessionData.Customer)
        End Function

        Public Function isParameterVisible4CurrentSecurityRole() As Boolean
            Return isParameterVisible4SecurityRole(SessionData.SecurityRole)
        End Function

        ''' <summary>
        ''' Resolves the customer's security role through SessionData; a customer without a role is
        ''' reported as not visible.
        ''' </summary>
        Private Function isParameterVisible4Customer(ByVal oCustomer As clsCustomer) As Boolean
            Dim bIsVisible As Boolean = False
            Dim oSecurityRole As clsSecurityrole = SessionData.getSecurityRoleFromCustomer(oCustomer)
            If (oSecurityRole IsNot Nothing) Then
                bIsVisible = isParameterVisible4SecurityRole(oSecurityRole)
            End If
            Return bIsVisible
        End Function

        ''' <summary>
        ''' A Nothing role gives False. For an LD role, the always-visible flag may grant visibility
        ''' first. Otherwise, the override list or the common definition decides.
        ''' </summary>
        Public Function isParameterVisible4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
            Dim bIsVisible As Boolean = False

            If (oSecurityRole IsNot Nothing) Then
                ' The flag read here depends on SessionData.IsLDMember, which reflects the current
                ' session rather than the role passed in.
                If oSecurityRole.IsLD Then
                    bIsVisible = Me.IsAlwaysVisibleAndEditable
                Else
                    bIsVisible = False
                End If

                If Not bIsVisible Then
                    ' With an override list, a role is visible only when its ID is listed and the
                    ' common definition also allows the control-box type for that role. Example:
                    ' with override "3,7", role 7 depends on isVisible4ControlboxTypeForRole,
                    ' while role 5 is hidden even if the firmware-independent rules would show it.
                    If (Me.IsVisibleOverriden) AndAlso (Array.IndexOf(o.strarSecVisible_Override, oSecurityRole.ID.ToString) > -1) AndAlso (PCParamCommon.isVisible4ControlboxTypeForRole(oSecurityRole)) Then
                        bIsVisible = True
                    ElseIf Not Me.IsVisibleOverriden Then
                        ' Without an override, the firmware-independent rule in PCParamCommon
                        ' decides alone.
                        bIsVisible = PCParamCommon.isParameterFWIndependentVisible4SecurityRole(oSecurityRole)
                    Else
                        bIsVisible = False
                    End If
                End If
            End If
            Return bIsVisible
        End Function

        Public ReadOnly Property IsVisible() As Boolean
            Get
                ' With no role in the session, the parameter is visible. Otherwise the role check
                ' is combined by Or with the always-visible flag, which counts whenever the
                ' session is an LD member, whatever the role.
                If SessionData.SecurityRole IsNot Nothing Then
                    Return (isParameterVisible4SecurityRole(SessionData.SecurityRole) Or IsAlwaysVisibleAndEditable())
                Else
                    Return True
                End If
            End Get
        End Property

        Public Function isParameterEditable4CurrentCustomer() As Boolean
            Return isParameterEditable4Customer(SessionData.Customer)
        End Function

        Private Function isParameterEditable4CurrentSecurityRole() As Boolean
            Return isParameterEditable4SecurityRole(SessionData.SecurityRole)
        End Function

        ''' <summary>
        ''' Diagnostics mode blocks editing before any role lookup; a customer without a role is not
        ''' editable.
        ''' </summary>
        Public Function isParameterEditable4Customer(ByVal oCustomer As clsCustomer) As Boolean
            Dim bIsEditable As Boolean = False
            If SessionData.IsDiagnosticsModeActive Then
                Return False
            End If

            Dim oSecurityRole As clsSecurityrole = SessionData.getSecurityRoleFromCustomer(oCustomer)

            If (oSecurityRole IsNot Nothing) Then
                bIsEditable = isParameterEditable4SecurityRole(oSecurityRole)
            End If
            Return bIsEditable
        End Function

        Private Function isParameterEditable4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
            Dim bIsEditable As Boolean = False

            ' This check is repeated here because the method is also reached directly through
            ' isParameterEditable4CurrentSecurityRole and IsEditable.
            If SessionData.IsDiagnosticsModeActive Then
                Return False
            End If

            If (oSecurityRole IsNot Nothing) Then
                ' Same structure as visibility, using the editable list and
                ' isEditable4ControlboxTypeForRole. Unlike visibility, the
                ' always-visible-and-editable flag plays no part here.
                If (Me.IsEditableOverriden) AndAlso (Array.IndexOf(o.strarSecEditable_Override, oSecurityRole.ID.ToString) > -1) AndAlso (PCParamCommon.isEditable4ControlboxTypeForRole(oSecurityRole)) Then
                    bIsEditable = True
                ElseIf Not Me.IsEditableOverriden Then
                    bIsEditable = PCParamCommon.isParameterFWIndependentEditable4SecurityRole(oSecurityRole)
                Else
                    bIsEditable = False
                End If
            End If

            Return bIsEditable
        End Function

        Public ReadOnly Property IsEditable() As Boolean
            Get
                ' Diagnostics mode wins over everything. With no role in the session, the
                ' parameter is editable.
                If SessionData.IsDiagnosticsModeActive Then
                    Return False
                Else
                    If SessionData.SecurityRole IsNot Nothing Then
                        Return isParameterEditable4SecurityRole(SessionData.SecurityRole)
                    Else
                        Return True
                    End If
                End If
            End Get
        End Property

        Protected ReadOnly Property IsDynamicLimitAlwaysUsed() As Boolean
            Get
                ' Nothing also counts as empty here, so an unset string means the limits apply to
                ' all roles.
                Return (Sec_DynamicLimit = "")
            End Get
        End Property

        Public Function isDynamicLimit4CurrentCustomer() As Boolean
            Return isDynamicLimit4Customer(SessionData.Customer)
        End Function

        Public Function isDynamicLimit4CurrentSecurityRole() As Boolean
            Return isDynamicLimit4SecurityRole(SessionData.SecurityRole)
        End Function

        ''' <summary>
        ''' With an empty list this is True without any role lookup; otherwise the customer's role
        ''' decides, and a customer without a role gives False.
        ''' </summary>
        Protected Function isDynamicLimit4Customer(ByVal oCustomer As clsCustomer) As Boolean
            Dim bIsDynamicLimit As Boolean

            If Me.IsDynamicLimitAlwaysUsed Then
                bIsDynamicLimit = True
            Else
                bIsDynamicLimit = False
                Dim oSecurityRole As clsSecurityrole = SessionData.getSecurityRoleFromCustomer(oCustomer)

                If (oSecurityRole IsNot Nothing) Then
                    bIsDynamicLimit = isDynamicLimit4SecurityRole(oSecurityRole)
                End If
            End If

            Return bIsDynamicLimit
        End Function

        ''' <summary>
        ''' Example: with list "2,5", role 5 gives True, role 3 gives False, and a Nothing role
        ''' gives False. With an empty list, every role gives True, including Nothing.
        ''' </summary>
        Protected Function isDynamicLimit4SecurityRole(ByVal oSecurityRole As clsSecurityrole) As Boolean
            Dim bIsDynamicLimit As Boolean

            If Me.IsDynamicLimitAlwaysUsed Then
                bIsDynamicLimit = True
            Else
                bIsDynamicLimit = False

                If (oSecurityRole IsNot Nothing) Then
                    bIsDynamicLimit = (Array.IndexOf(o.strarSecDynamicLimit, oSecurityRole.ID.ToString) > -1)
                End If
            End If

            Return bIsDynamicLimit
        End Function


        ''' <summary>
        ''' The min and max IDs live on this instance, not o; a value of 0 or below means no limit
        ''' parameter (see IsDynamicLimitMinIDDefined).
        ''' </summary>
        <clsFieldDescriptor("DynamicLimitMinID", GetType(Integer), -1, False, enTableNames.PCParameterExtended, True)> _
        Public Property DynamicLimitMin_ParamExtID() As Integer
            Get
                Return intDynamicLimitMin_ParameterExtID
            End Get
            Set(ByVal value As Integer)
                intDynamicLimitMin_ParameterExtID = value
            End Set
        End Property
        <clsFieldDescriptor("DynamicLimitMaxID", GetType(Integer), -1, False, enTableNames.PCParameterExtended, True)> _
        Public Property DynamicLimitMax_ParamExtID() As Integer
            Get
                Return intDynamicLimitMax_ParameterExtID
            End Get
            Set(ByVal value As Integer)
                intDynamicLimitMax_ParameterExtID = value
            End Set
        End Property

        <clsFieldDescriptor("ReferenceParameterID", GetType(Integer), -1, False, enTableNames.PCParameterExtended, True)>
        Public Property ReferenceParameterID_ParamExtID As Integer
            Get
                Return Me.intReferenceParameterID_ParameterExtID
            End Get
            Set(ByVal value As Integer)
                Me.intReferenceParameterID_ParameterExtID = value
            End Set
        End Property

        ''' <summary>
        ''' IDs of 0 or below, including the descriptor default of -1, mean there is no reference
        ''' parameter.
        ''' </summary>
        Public ReadOnly Property HasReferenceParameter As Boolean
            Get
                Return (Me.ReferenceParameterID_ParamExtID > 0)
            End Get
        End Property

        ''' <summary>
        ''' Needs both a positive ID and dynamic limits enabled for the session's current role. Both
        ''' limit checks therefore dereference SessionData.
        ''' </summary>
        Public ReadOnly Property IsDynamicLimitMinIDDefined As Boolean
            Get
                Return ((DynamicLimitMin_ParamExtID > 0) AndAlso (isDynamicLimit4CurrentSecurityRole))
            End Get
        End Property

        Public ReadOnly Property IsDynamicLimitMaxIDDefined As Boolean
            Get
                Return ((DynamicLimitMax_ParamExtID > 0) AndAlso (isDynamicLimit4CurrentSecurityRole))
            End Get
        End Property

        ''' <summary>
        ''' The field lives on this instance, not o.
        ''' </summary>
        <clsFieldDescriptor("CCLTLimit", GetType(Boolean), False, False, enTableNames.PCParameterExtended)> _
        Public Property IsCCLTLimit() As Boolean
            Get
                Return Me.bIsCCLTLimit
            End Get
            Set(ByVal value As Boolean)
                Me.bIsCCLTLimit = value
            End Set
        End Property

        <clsFieldDescriptor("TrackbarTitleList", GetType(String), "", False, enTableNames.PCParameterExtended)> _
        Public Property TrackbarTitleList() As String
            Get
                Return Me.strTrackbarTitleList
            End Get
            Set(ByVal value As String)
                Me.strTrackbarTitleList = value
                ' Splits on commas. Assigning "" yields one empty title and a count of 1; only the
                ' initial empty array gives 0. Assigning Nothing throws.
                Me.strarTrackbarArray = Me.strTrackbarTitleList.Split(",")
            End Set
        End Property

        Public ReadOnly Property TrackbarTitleCount() As Integer
            Get
                If (Me.strarTrackbarArray Is Nothing) Then
                    Return 0
                Else
                    Return Me.strarTrackbarArray.Length()
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored array itself; the Nothing guard gives callers an empty array instead
        ''' of Nothing.
        ''' </summary>
        Public ReadOnly Property TrackbarTitleArray() As String()
            Get
                If (Me.strarTrackbarArray Is Nothing) Then
                    Return {}
                Else
                    Return Me.strarTrackbarArray
                End If
            End Get
        End Property

        Public ReadOnly Property AbsoluteMinValue() As Decimal
            Get
                ' The first branch uses the firmware bound when the parameter defines no range
                ' (MinValue and MaxValue both 0). Example: Min 0, Max 0, firmware min -10 gives
                ' -10.
                If (MinValue = 0) And (MaxValue = 0) And (PCValueMinOfFWDataDefinition <> 0) Then
                    Return PCValueMinOfFWDataDefinition
                ElseIf (PCValueMinOfFWDataDefinition = 0) And (PCValueMaxOfFWDataDefinition = 0) Then
                    ' A firmware range of 0 to 0 is treated as undefined, so the parameter's own
                    ' MinValue stands.
                    Return MinValue
                ElseIf (PCValueMinOfFWDataDefinition > MinValue) Then
                    ' Otherwise the tighter lower bound wins. Example: MinValue 5 and firmware min
                    ' -10 give 5; MinValue -20 and firmware min -10 give -10.
                    Return PCValueMinOfFWDataDefinition
                Else
                    Return MinValue
                End If
            End Get
        End Property

        Public ReadOnly Property AbsoluteMaxValue() As Decimal
            Get
                ' Mirror of AbsoluteMinValue: the firmware max is used when the parameter range is
                ' 0 to 0; a firmware range of 0 to 0 leaves MaxValue; otherwise the smaller of the
                ' two maxima is used.
                If (MinValue = 0) And (MaxValue = 0) And (PCValueMaxOfFWDataDefinition <> 0) Then
                    Return PCValueMaxOfFWDataDefinition
                ElseIf (PCValueMinOfFWDataDefinition = 0) And (PCValueMaxOfFWDataDefinition = 0) Then
                    Return MaxValue
                ElseIf (PCValueMaxOfFWDataDefinition < MaxValue) Then
                    Return PCValueMaxOfFWDataDefinition
                Else
                    Return MaxValue
                End If
            End Get
        End Property

        Public Function getAbsoluteMinValueRoundToDecimalPlaces() As Decimal
            ' Unlike AbsoluteMinValue, this uses the firmware bound only when MinValue and
            ' MaxValue are both 0; otherwise it returns MinValue unrounded and not clamped.
            ' Math.Round on Decimal defaults to rounding half to even, so -10.125 with 2 places
            ' gives -10.12.
            If (MinValue = 0) And (MaxValue = 0) And (PCValueMinOfFWDataDefinition <> 0) Then
                Return Math.Round(PCValueMinOfFWDataDefinition, o.DecimalPlaces)
            Else
                Return MinValue
            End If
        End Function

        Public Function getAbsoluteMaxValueRoundToDecimalPlaces() As Decimal
            ' Same rule for the maximum: the firmware max is rounded to DecimalPlaces only when
            ' the parameter range is 0 to 0; otherwise MaxValue is returned as stored.
            If (MinValue = 0) And (MaxValue = 0) And (PCValueMaxOfFWDataDefinition <> 0) Then
                Return Math.Round(PCValueMaxOfFWDataDefinition, o.DecimalPlaces)
            Else
                Return MaxValue
            End If
        End Function

        'Diese Funktion kann verwendet werden, um festzustellen, ob die Arraydefinition für den Parameter korrekt ist.
        'Diese Funktion trägt dazu bei, dass die Arrayindexwerte sich im gültigen Bereich bewegen.
        Public Function getSafeReadIndices(ByRef intIndex As Integer, ByRef intArrayIndex_X As Integer, ByRef intArrayIndex_Y As Integer) As Boolean
            ' Clamps each 1-based index down to its size. Example: intIndex 5 with ArraySize 3
            ' becomes 3, and the result is True. Lower bounds are not checked, so 0 or negative
            ' indices pass through unchanged, and the result stays False when nothing was clamped.
            Dim bIndex As Boolean = False


            If (intIndex > ArraySize) Then
                intIndex = ArraySize
                bIndex = True
            End If

            If (intArrayIndex_X > ArraySize_X) Then
                intArrayIndex_X = ArraySize_X
                bIndex = True
            End If

            If (intArrayIndex_Y > ArraySize_Y) Then
                intArrayIndex_Y = ArraySize_Y
                bIndex = True
            End If

            Return bIndex
        End Function

        Public ReadOnly Property HasCalculator() As Boolean
            Get
                ' A calculator with any mapping other than ONE_TO_ONE is reported as absent.
                Return (Calculator IsNot Nothing) AndAlso (Calculator.MappingTypeEnum = enCalcDirection.ONE_TO_ONE)
            End Get
        End Property

        ''' <summary>
        ''' Declared on each instance but always reached as o.oC, so the calculator belongs to the
        ''' active build.
        ''' </summary>
        Private oC As clsPCFWCalculator
        Public Property Calculator() As clsPCFWCalculator
            Get
                Return o.oC
            End Get
            Set(ByVal value As clsPCFWCalculator)
                o.oC = value
            End Set
        End Property

        Public ReadOnly Property HasPCValueLSBIncrement() As Boolean
            Get
                ' VB's And evaluates both sides, so PCValueType is read even when the increment is
                ' 0, which requires the common definition to be loaded.
                Return (PCValueType Is GetType(Decimal)) And (o.decPCValueLSBIncrement <> 0)
            End Get
        End Property

        ''' <summary>
        ''' The setter stores any value; the getter hides it for non-Decimal parameters by returning
        ''' 0.
        ''' </summary>
        Public Property PCValueLSBIncrement() As Decimal
            Get
                'Rein rechnerischer Wert, der nicht unbedingt real (auf Grund des Rundens) vorkommen muss. In PC-Werten natürlich
                If (PCValueType Is GetType(Decimal)) Then
                    Return o.decPCValueLSBIncrement
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Decimal)
                o.decPCValueLSBIncrement = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as given; no calculation happens here.
        ''' </summary>
        Public Property NearestPCValueOfLSB() As Decimal
            Get
                Return o.decNearestPCValueOfLSB
            End Get
            Set(ByVal value As Decimal)
                o.decNearestPCValueOfLSB = value
            End Set
        End Property

        Public Property IsNearestPCValueOfFWLSBExccedingLimits() As Boolean
            Get
                Return o.bIsNearestPCValueOfFWLSBExccedingLimits
            End Get
            Set(ByVal value As Boolean)
                o.bIsNearestPCValueOfFWLSBExccedingLimits = value
            End Set
        End Property

        Private decPCValueMinOfFW As Decimal
        ''' <summary>
        ''' Firmware-side value bounds with no field descriptor. AbsoluteMinValue and
        ''' AbsoluteMaxValue treat a 0 to 0 firmware range as not defined.
        ''' </summary>
        Public Property PCValueMinOfFWDataDefinition() As Decimal
            Get
                Return o.decPCValueMinOfFW
            End Get
            Set(ByVal Value As Decimal)
                o.decPCValueMinOfFW = Value
            End Set
        End Property

        Private decPCValueMaxOfFW As Decimal
        Public Property PCValueMaxOfFWDataDefinition() As Decimal
            Get
                Return o.decPCValueMaxOfFW
            End Get
            Set(ByVal Value As Decimal)
                o.decPCValueMaxOfFW = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored through o, so after a build switch this reports the active build's number.
        ''' </summary>
        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, True, enTableNames.PCParameterExtended)> _
        Public Property BuildNr() As Integer Implements IBuildNr.BuildNr
            Get
                Return o.intBuildNr
            End Get
            Set(ByVal value As Integer)
                o.intBuildNr = value
            End Set
        End Property
        Public Sub addBuildToSL(ByVal oObject As IBuildNr) Implements IBuildNr.addBuildToSL
            ' The helper is created on first use, so builds can be added without calling
            ' setBuildsList.
            If (oBuildNrListHelper Is Nothing) Then
                oBuildNrListHelper = New clsBuildListHelper()
            End If
            oBuildNrListHelper.addBuildToSL(oObject)
        End Sub
        Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
            ' Without a helper there is nothing to clear, and the call does nothing.
            If (oBuildNrListHelper IsNot Nothing) Then
                oBuildNrListHelper.clearBuildsSL()
            End If
        End Sub
        Public Sub removeBuildFromSL(ByVal oObject As IBuildNr) Implements IBuildNr.removeBuildFromSL
            ' Without a helper the call does nothing.
            If (oBuildNrListHelper IsNot Nothing) Then
                oBuildNrListHelper.removeBuildFromSL(oObject)
            End If
        End Sub
        Public Sub setBuildsList(ByVal oSL As SortedList(Of Integer, IBuildNr)) Implements IBuildNr.setBuildsList
            ' Replaces any existing helper, so builds added earlier through addBuildToSL are no
            ' longer reachable.
            oBuildNrListHelper = New clsBuildListHelper()
            oBuildNrListHelper.setBuildsList(oSL)
        End Sub
        Private Sub setActiveBaseObject(ByVal intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
            ' Requires a helper from setBuildsList or addBuildToSL; the cast throws
            ' InvalidCastException if the stored build is another IBuildNr type.
            oActualBuildObject = CType(oBuildNrListHelper.getBuild(intBuildNr), clsPCParameterGeneric)
            ' From here on, accessors using o target that build. The selected build's own o field
            ' is not changed, and fields read from Me still come from this instance.
            o = oActualBuildObject
        End Sub
        Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
            ' Same switch as setActiveBaseObject, choosing the helper's last build.
            oActualBuildObject = CType(oBuildNrListHelper.getLastBuild(), clsPCParameterGeneric)
            o = oActualBuildObject
        End Sub
        Public Sub update(ByVal intBuildNr As Integer) Implements IBuildNr.update
            setActiveBaseObject(intBuildNr)
        End Sub

        Public ReadOnly Property HasListOfValues() As Boolean
            Get
                ' A Nothing list and an empty list both mean there is no list of values.
                If (o.lstListOfValues IsNot Nothing) AndAlso (o.lstListOfValues.Count > 0) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property ListOfValues() As List(Of clsPCListOfValueElement)
            Get
                Return o.lstListOfValues
            End Get
            Set(ByVal value As List(Of clsPCListOfValueElement))
                o.lstListOfValues = value
            End Set
        End Property

        Public Function getListOfValueElementFromLOVIndex(ByVal intIndex As Integer) As clsPCListOfValueElement
            ' Only the upper bound is checked, so callers must pass a non-negative index; indices
            ' past the end return Nothing.
            If (Me.HasListOfValues) AndAlso (intIndex <= (ListOfValues.Count - 1)) Then
                Return ListOfValues(intIndex)
            Else
                Return Nothing
            End If
        End Function

        Public Function isShortNameDefinedInListOfValue(ByVal strLOVShortName As String, ByRef iIndex As Integer) As Boolean
            Dim bIsInLOV As Boolean = False
            Dim iLOVIndex As Integer = 0
            If Me.HasListOfValues Then
                ' Linear search. iIndex receives the 0-based position of the first match and is
                ' left unchanged when nothing matches, so callers should rely on the return value.
                For Each oLOVElement As clsPCListOfValueElement In ListOfValues
                    If oLOVElement.ShortName = strLOVShortName Then
                        iIndex = iLOVIndex
                        bIsInLOV = True
                        Exit For
                    End If
                    iLOVIndex += 1
                Next
            Else
                bIsInLOV = False
            End If
            Return bIsInLOV
        End Function

        Public Function isValueDefinedInListOfValue(ByVal iIndex As Integer) As Boolean
            Dim oLOVElement As clsPCListOfValueElement = getListOfValueElementFromLOVIndex(iIndex)
            ' True just when the index addresses an existing element; the element's values are not
            ' inspected.
            Return ((oLOVElement IsNot Nothing))
        End Function

        Public Function isValueDefinedInListOfValue(ByVal strValue As String, ByVal oLOVType As Type) As Boolean
            Dim bIsInLOV As Boolean = False

            Try

                If Me.HasListOfValues Then
                    ' A match needs this parameter's PCValueType and the requested type to agree.
                    ' Nullable comparison: an element with no Decimal value makes the comparison
                    ' Nothing, which If treats as no match.
                    If (Me.PCValueType Is GetType(Decimal)) And (oLOVType Is GetType(Decimal)) Then
                        Dim decLOVValue As Nullable(Of Decimal)
                        Dim decValue As Decimal

                        For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                            decLOVValue = oLOVElement.ValueDec
                            ' The conversion runs inside the loop for each element. CType from
                            ' String to Decimal uses the current culture, so "1.5" and "1,5" parse
                            ' differently depending on it.
                            decValue = CType(strValue, Decimal)

                            If (decLOVValue = decValue) Then
                                bIsInLOV = True
                                Exit For
                            End If
                        Next
                    ElseIf (Me.PCValueType Is GetType(Byte)) And (oLOVType Is GetType(Byte)) Then
                        Dim iLOVValue As Nullable(Of UInteger)
                        Dim iValue As UInteger

                        For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                            iLOVValue = oLOVElement.ValueByte
                            ' Byte parameters are compared as UInteger. "300" converts but matches
                            ' no byte value, while "-1" fails to convert and ends in the Catch
                            ' with False.
                            iValue = CType(strValue, UInteger)

                            If (iLOVValue = iValue) Then
                                bIsInLOV = True
                                Exit For
                            End If
                        Next
                    ElseIf (Me.PCValueType Is GetType(Boolean)) And (oLOVType Is GetType(Boolean)) Then
                        Dim bLOVValue As Nullable(Of Boolean)
                        Dim bVal As Boolean

                        For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                            bLOVValue = oLOVElement.ValueBool
                            bVal = CType(strValue, Boolean)

                            If (bLOVValue = bVal) Then
                                bIsInLOV = True
                                Exit For
                            End If
                        Next
                    ElseIf (Me.PCValueType IsNot oLOVType) Then
                        ' Mismatched types give False without logging.
                        bIsInLOV = False
                    Else
                        ' The types agree but are not Decimal, Byte or Boolean; this is only
                        ' logged, and the result stays False.
                        clsHandledExceptionReport.logLog(Of Logging.clsLog)("isValueDefinedInListOfValue -> Typ nicht definiert")
                    End If

                End If
            Catch ex As Exception
                ' Any exception, including a failed string conversion, is reported as "not in the
                ' list".
                bIsInLOV = False
            End Try

            Return bIsInLOV
        End Function

        Public Function isValueDefinedInListOfValue(ByVal oPSD As clsParameterSetDetail) As Boolean
            ' Uses the detail's own type as the requested type, so a match is possible only when
            ' the detail and this parameter agree on the type.
            Return isValueDefinedInListOfValue(oPSD, oPSD.PCValueType)
        End Function

        Public Function isValueDefinedInListOfValue(ByVal oPSD As clsParameterSetDetail, ByVal oLOVType As Type) As Boolean
            Dim bIsInLOV As Boolean = False

            ' Same matching as the string overload, but values come straight from the detail and
            ' there is no Try, so exceptions from the detail propagate to the caller.
            If Me.HasListOfValues Then
                If (Me.PCValueType Is GetType(Decimal)) And (oLOVType Is GetType(Decimal)) Then
                    Dim decLOVValue As Nullable(Of Decimal)
                    Dim decValue As Decimal

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        decLOVValue = oLOVElement.ValueDec
                        decValue = oPSD.PCValueDec

                        If (decLOVValue = decValue) Then
                            bIsInLOV = True
                            Exit For
                        End If
                    Next
                ElseIf (Me.PCValueType Is GetType(Byte)) And (oLOVType Is GetType(Byte)) Then
                    Dim iLOVValue As Nullable(Of UInteger)
                    Dim iValue As UInteger

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        iLOVValue = oLOVElement.ValueByte
                        iValue = oPSD.PCValueByte

                        If (iLOVValue = iValue) Then
                            bIsInLOV = True
                            Exit For
                        End If
                    Next
                ElseIf (Me.PCValueType Is GetType(Boolean)) And (oLOVType Is GetType(Boolean)) Then
                    Dim bLOVValue As Nullable(Of Boolean)
                    Dim bVal As Boolean

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        bLOVValue = oLOVElement.ValueBool
                        bVal = oPSD.PCValueBool

                        If (bLOVValue = bVal) Then
                            bIsInLOV = True
                            Exit For
                        End If
                    Next
                ElseIf (Me.PCValueType IsNot oLOVType) Then
                    bIsInLOV = False
                Else
                    clsHandledExceptionReport.logLog(Of Logging.clsLog)("isValueDefinedInListOfValue -> Typ nicht definiert")
                End If
            End If

            Return bIsInLOV
        End Function

        ''' <summary>
        ''' Returns the 0-based position of the first element whose value equals oLOVVal's. It
        ''' returns -1 when there is no match, when the types differ, or when the type is
        ''' unsupported.
        ''' </summary>
        Public Function isValueDefinedInListOfValueReturnIndex(ByVal oLOVVal As clsPCListOfValueElement, ByVal oLOVType As Type) As Integer
            Dim intIndex As Integer = -1
            Dim intLOVIdx As Integer = 0

            If Me.HasListOfValues Then
                If (Me.PCValueType Is GetType(Decimal)) And (oLOVType Is GetType(Decimal)) Then
                    Dim decLOVValue As Nullable(Of Decimal)
                    Dim decValue As Nullable(Of Decimal)

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        decLOVValue = oLOVElement.ValueDec
                        decValue = oLOVVal.ValueDec

                        ' Both sides are nullable; if both values are Nothing, the comparison
                        ' yields Nothing, so two empty values never match.
                        If (decLOVValue = decValue) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                ElseIf (Me.PCValueType Is GetType(Byte)) And (oLOVType Is GetType(Byte)) Then
                    Dim iLOVValue As Nullable(Of UInteger)
                    Dim iValue As Nullable(Of UInteger)

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        iLOVValue = oLOVElement.ValueByte
                        iValue = oLOVVal.ValueByte

                        If (iLOVValue = iValue) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                ElseIf (Me.PCValueType Is GetType(Boolean)) And (oLOVType Is GetType(Boolean)) Then
                    Dim bLOVValue As Nullable(Of Boolean)
                    Dim bVal As Nullable(Of Boolean)

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        bLOVValue = oLOVElement.ValueBool
                        bVal = oLOVVal.ValueBool

                        If (bLOVValue = bVal) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                ElseIf (Me.PCValueType IsNot oLOVType) Then
                    intIndex = -1
                Else
                    clsHandledExceptionReport.logLog(Of Logging.clsLog)("getListOfValuesIndexOfPCDefaultValue -> Typ nicht definiert")
                End If
            End If

            Return intIndex
        End Function

        Public Function getDefaultListOfValuesFromIndex(ByVal intArrayIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer) As clsPCListOfValueElement
            If Me.HasListOfValues Then
                ' Indices are 1-based and passed on to getPCDefaultValue3D; a negative result
                ' means the default value is not in the list.
                Dim intLOVElementIndex As Integer = getListOfValuesIndexOfPCDefaultValue(intArrayIndex, intArrayIndex_X, intArrayIndex_Y)

                If (intLOVElementIndex >= 0) Then
                    Return getListOfValueElementFromLOVIndex(intLOVElementIndex)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Uses this parameter's PCValueType and compares each element with the default stored at
        ''' the 1-based indices. Returns -1 when there is no match or the type is unsupported.
        ''' </summary>
        Public Function getListOfValuesIndexOfPCDefaultValue(ByVal intArrayIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer) As Integer
            Dim intIndex As Integer = -1
            Dim intLOVIdx As Integer = 0

            If Me.HasListOfValues Then
                If (Me.PCValueType Is GetType(Decimal)) Then
                    Dim decLOVValue As Nullable(Of Decimal)
                    Dim decValue As Decimal

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        decLOVValue = oLOVElement.ValueDec
                        ' The default value is fetched again for each element. An empty slot
                        ' (Nothing) throws NullReferenceException here.
                        decValue = getPCDefaultValue3D(intArrayIndex, intArrayIndex_X, intArrayIndex_Y).DefaultValueDec

                        If (decLOVValue = decValue) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                ElseIf (Me.PCValueType Is GetType(Byte)) Then
                    Dim iLOVValue As Nullable(Of UInteger)
                    Dim iValue As UInteger

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        iLOVValue = oLOVElement.ValueByte
                        iValue = getPCDefaultValue3D(intArrayIndex, intArrayIndex_X, intArrayIndex_Y).DefaultValueByte

                        If (iLOVValue = iValue) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                ElseIf (Me.PCValueType Is GetType(Boolean)) Then
                    Dim bLOVValue As Nullable(Of Boolean)
                    Dim bVal As Boolean

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        bLOVValue = oLOVElement.ValueBool
                        bVal = getPCDefaultValue3D(intArrayIndex, intArrayIndex_X, intArrayIndex_Y).DefaultValueBool

                        If (bLOVValue = bVal) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                Else
                    clsHandledExceptionReport.logLog(Of Logging.clsLog)("getListOfValuesIndexOfPCDefaultValue -> Typ nicht definiert")
                End If

            End If

            Return intIndex
        End Function

        Public Function getReadableValueStringOfListOfValuesElement(ByVal oPSD As clsParameterSetDetail) As String
            Dim intIndex As Integer = -1
            Dim strRet As String = ""
            ' The branch is chosen by the detail's type, not this parameter's PCValueType.
            Dim oType As Type = oPSD.PCValueType
            Dim intLOVIdx As Integer = 0

            If Me.HasListOfValues Then
                If (oType Is GetType(Decimal)) Then
                    Dim decLOVValue As Nullable(Of Decimal)
                    Dim decValue As Decimal

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        decLOVValue = oLOVElement.ValueDec
                        decValue = oPSD.PCValueDec

                        If (decLOVValue = decValue) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                ElseIf (oType Is GetType(Byte)) Then
                    Dim iLOVValue As Nullable(Of UInteger)
                    Dim iValue As UInteger

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        iLOVValue = oLOVElement.ValueByte
                        iValue = oPSD.PCValueByte

                        If (iLOVValue = iValue) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                ElseIf (oType Is GetType(Boolean)) Then
                    Dim bLOVValue As Nullable(Of Boolean)
                    Dim bVal As Boolean

                    For Each oLOVElement As clsPCListOfValueElement In Me.ListOfValues
                        bLOVValue = oLOVElement.ValueBool
                        bVal = oPSD.PCValueBool

                        If (bLOVValue = bVal) Then
                            intIndex = intLOVIdx
                            Exit For
                        End If
                        intLOVIdx += 1
                    Next
                Else
                    clsHandledExceptionReport.logLog(Of Logging.clsLog)("getValueStringOfListOfValuesElement -> Typ nicht definiert")
                    ' The function returns String, so this -1 is converted to the text "-1".
                    Return -1
                End If
            End If

            ' The result is the matched element's ToString, or "" when no element matches.
            If (intIndex > -1) Then
                strRet = getListOfValueElementFromLOVIndex(intIndex).ToString
            End If

            Return strRet
        End Function

        'Defaultwerte für das neue Parameterextended-Konzept
        'Ein Defaultvalue kann auf Grund von Stream oder XML-Import kommen.
        Public Sub addDefaultValue3D(ByVal oDefaultValue As clsPCDefaultValue)
            ' Stored indices are 1-based, with 0 and -1 both meaning the first slot. They are
            ' converted to 0-based positions below.
            Dim intNewArrayX As Integer
            Dim intNewArrayY As Integer
            Dim intNewArrayZ As Integer

            'Sollte nicht notwendig sein, wenn alle Datenbankwerte korrekt geladen werden
            If Not (o.arDefaultValue3D.GetLength(0) = o.intArraySize) And Not (o.arDefaultValue3D.GetLength(1) = o.intArraySize_X) And Not (o.arDefaultValue3D.GetLength(2) = o.intArraySize_Y) Then
                ' The resize happens only when all three lengths differ from the configured sizes;
                ' if any one matches, the array is kept. Example: lengths (1,1,1) against sizes
                ' (4,2,1) keep the array, because the Y dimension matches.
                o.arDefaultValue3D = getResizedDefaultValueArray(o.arDefaultValue3D, o.intArraySize, o.intArraySize_X, o.intArraySize_Y)
            End If

            intNewArrayX = 0
            intNewArrayY = 0
            intNewArrayZ = 0
            'Arrayindizes anpassen
            If (oDefaultValue.ArrayIndex = 0) Or (oDefaultValue.ArrayIndex = -1) Then
                ' Example: ArrayIndex 3, ArrayIndex_X 0 and ArrayIndex_Y -1 map to slot (2,0,0).
                intNewArrayX = 0
            Else
                intNewArrayX = oDefaultValue.ArrayIndex - 1

            End If

            If (oDefaultValue.ArrayIndex_X = 0) Or (oDefaultValue.ArrayIndex_X = -1) Then
                intNewArrayY = 0
            Else
                intNewArrayY = oDefaultValue.ArrayIndex_X - 1

            End If

            If (oDefaultValue.ArrayIndex_Y = 0) Or (oDefaultValue.ArrayIndex_Y = -1) Then
                intNewArrayZ = 0
            Else
                intNewArrayZ = oDefaultValue.ArrayIndex_Y - 1

            End If

            ' Here checkArraySize receives 0-based positions and only logs; it never prevents the
            ' assignment.
            o.checkArraySize(intNewArrayX, intNewArrayY, intNewArrayZ)
            Try
                ' A slot outside the array, such as position 4 in a dimension of length 4 or an
                ' index below -1, throws. That exception is caught and logged with the default's
                ' FK, and the value is not stored. An existing value in a valid slot is replaced.
                o.arDefaultValue3D(intNewArrayX, intNewArrayY, intNewArrayZ) = oDefaultValue

            Catch ex As Exception
                clsHandledExceptionReport.logLog(Of Logging.clsLog)(enLogType.enuError, enLogStatus.Report_and_Log, "clsPCParameterGenerics -> addDefaultValue3D: FK_Parameter_extID: " & oDefaultValue.FK_Parameter_extID, "")
            End Try


        End Sub


        ''' <summary>
        ''' Copies the overlapping region. Example: an old 2×1×1 array resized to 3×2×1 keeps
        ''' (0,0,0) and (1,0,0) and leaves the new slots Nothing. Shrinking drops the cells beyond
        ''' the new bounds.
        ''' </summary>
        Private Shared Function getResizedDefaultValueArray(ByVal arOld(,,) As clsPCDefaultValue, ByVal iSize As Integer, ByVal iSizeX As Integer, ByVal iSizeY As Integer) As clsPCDefaultValue(,,)
            Dim arNew(,,) As clsPCDefaultValue = New clsPCDefaultValue(iSize - 1, iSizeX - 1, iSizeY - 1) {}
            For i As Integer = 0 To Math.Min(arOld.GetLength(0), iSize) - 1
                For j As Integer = 0 To Math.Min(arOld.GetLength(1), iSizeX) - 1
                    For k As Integer = 0 To Math.Min(arOld.GetLength(2), iSizeY) - 1
                        arNew(i, j, k) = arOld(i, j, k)
                    Next
                Next
            Next
            Return arNew
        End Function

        Public Sub addDefaultValue3DList(ByVal oDefaultValueList As ArrayList)
            Dim intX As Integer = 0
            Dim intY As Integer = 0
            Dim intZ As Integer = 0

            ' The first pass finds the largest 1-based index per dimension; for example,
            ' ArrayIndex 1 to 4 with X and Y at 1 gives 4, 1 and 1. Every element must be a
            ' clsPCDefaultValue, or the For Each cast throws.
            For Each element As clsPCDefaultValue In oDefaultValueList
                If element.ArrayIndex > intX Then
                    intX = element.ArrayIndex
                End If

                If element.ArrayIndex_X > intY Then
                    intY = element.ArrayIndex_X
                End If

                If element.ArrayIndex_Y > intZ Then
                    intZ = element.ArrayIndex_Y
                End If
            Next


            If Not (o.arDefaultValue3D.GetLength(0) = o.intArraySize) And Not (o.arDefaultValue3D.GetLength(1) = o.intArraySize_X) And Not (o.arDefaultValue3D.GetLength(2) = o.intArraySize_Y) Then
                ' A replacement array sized by those maxima is created only when all three lengths
                ' differ from the configured sizes, and its old contents are dropped. Maxima of 0
                ' (all indices 0 or -1) produce empty dimensions.
                o.arDefaultValue3D = New clsPCDefaultValue(intX - 1, intY - 1, intZ - 1) {}
            End If

            For Each element As clsPCDefaultValue In oDefaultValueList

                ' Each element is placed through addDefaultValue3D, so a later element with the
                ' same indices overwrites an earlier one, and out-of-range elements are logged and
                ' skipped.
                o.addDefaultValue3D(element)

            Next

        End Sub

        ''' <summary>
        ''' Returns the live array of the active build, not a copy.
        ''' </summary>
        Public ReadOnly Property PCDefaultValueList3D() As clsPCDefaultValue(,,)
            Get
                Return o.arDefaultValue3D
            End Get
        End Property

        Public Function getPCDefaultValue3D(ByVal intIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer) As clsPCDefaultValue
            o.checkArraySize(intIndex, intArrayIndex_X, intArrayIndex_Y)
            ' Indices are 1-based. An index of 0 becomes -1 and throws IndexOutOfRangeException;
            ' checkArraySize logs indices beyond the upper bound, but the access still happens.
            Return o.arDefaultValue3D(intIndex - 1, intArrayIndex_X - 1, intArrayIndex_Y - 1)
        End Function

        Private Sub checkArraySize(ByVal intIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer)
            ' Compares against the lengths of o's array. It only logs an index greater than the
            ' length and never throws or corrects anything.
            If (intIndex > o.arDefaultValue3D.GetLength(0)) Or (intArrayIndex_X > o.arDefaultValue3D.GetLength(1)) Or (intArrayIndex_Y > o.arDefaultValue3D.GetLength(2)) Then
                clsHandledExceptionReport.logLog(Of Logging.clsLog)("Index not correct for Index/Index_X/Index_Y -> checkArraySize -> PCParamGen ID: " & o.ID)
            End If
        End Sub

        Public ReadOnly Property PCParamCommon() As clsPCParamCommon
            Get
                If (o._oPCParamCommon Is Nothing) Then
                    ' Loaded lazily by the active build's FK_Parameter_defID and cached on o. If
                    ' the session returns Nothing, the lookup repeats on the next call.
                    setPCParamCommon(SessionData.getPCParameterCommonHT(o.FK_Parameter_defID))
                End If

                Return o._oPCParamCommon
            End Get
        End Property

        Public Sub setPCParamCommon(ByVal oPCParamCommon As clsPCParamCommon)
            ' Stores on o, so after a build switch it sets the active build's common definition.
            o._oPCParamCommon = oPCParamCommon
        End Sub

        ''' <summary>
        ''' Returns 1 for NONE, ArraySizeNumeric for NUMERIC and unlisted kinds, and the firmware's
        ''' matching count otherwise; for example, MOTORCHANNEL gives oFirmware.Motorchannel.
        ''' oFirmware must not be Nothing for the firmware-based kinds.
        ''' </summary>
        Private Function getArraySizeForParameter(oFirmware As clsFirmware) As Integer
            Dim iArraySize As Integer = 0

            Select Case (ArrayEn)
                Case enParameterarray.NUMERIC
                    iArraySize = ArraySizeNumeric
                Case enParameterarray.MOTORGROUP
                    iArraySize = oFirmware.Motorgroup
                Case enParameterarray.MOTORCHANNEL
                    iArraySize = oFirmware.Motorchannel
                Case enParameterarray.PWMGROUP
                    iArraySize = oFirmware.PWMgroup
                Case enParameterarray.PWMCHANNEL
                    iArraySize = oFirmware.PWMchannel
                Case enParameterarray.MFGROUP
                    iArraySize = oFirmware.MFgroup
                Case enParameterarray.MFCHANNEL
                    iArraySize = oFirmware.MFchannel
                Case enParameterarray.ACTUATORVARIANT
                    iArraySize = oFirmware.ActuatorVariant
                Case enParameterarray.NONE
                    iArraySize = 1
                Case Else
                    iArraySize = ArraySizeNumeric
            End Select

            Return iArraySize

        End Function

        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim oSB As New System.Text.StringBuilder()
            ' Requires the build helper. Builds come from its SortedList, so they are written in
            ' ascending build-number order, each with its own default-value array, and the pieces
            ' are appended without an enclosing element.
            For Each oBuild As clsPCParameterGeneric In oBuildNrListHelper.getBuildsList.Values
                Dim strDefaultValue3D As String = clsXmlHelper.getXmlStringFromObjectArray(Of clsPCDefaultValue)(oBuild.arDefaultValue3D)
                oSB.Append(clsXmlHelper.getXmlStringFromObject(oBuild, Nothing, Nothing, strDefaultValue3D, False, True))
            Next

            Return oSB.ToString
        End Function

        Public Overrides Function ToString() As String
            ' Formats as "name (ID)", for example "Speed (42)". It reads the raw common field, so
            ' the common definition must already be loaded.
            Return String.Format("{1} ({0})", o.intID, o._oPCParamCommon.ParameterName)
        End Function

    End Class
End Namespace
