' Holds one row of a firmware parameter set, which links a PC-side parameter value to a
' firmware-side integer value at a given array position. The PC value is stored as a decimal,
' boolean or unsigned integer, chosen by the PC parameter's type. Changes move between linked rows
' through observer lists: notifyObserver walks the registered details, and each one's
' update/recalculate runs a mapping formula from the firmware object in the direction of the
' change. Further registries hold rule resolvers for rule checks, transmutation rules keyed by
' execution level and rule ID (whose string results are kept on base elements and pushed to GUI
' observers), and visibility rules that set visible state on firmware generic parameters.
' MappingType and MappingTypeEnum mirror each other, and most value operations act only for the
' mapping kinds that own the side concerned.
Option Strict On
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools.Logging
Imports Garrovik.Logging
Imports Garrovik.Tools.Utilities

Namespace ObjectData
    ''' <summary>
    ''' The class-level table attribute and the field descriptor attributes on the properties below
    ''' pair members with table columns. Serializable allows runtime serialization of the whole
    ''' object graph reachable from an instance, including the observer collections.
    ''' </summary>
    <Serializable()> _
<clsClassDescriptorAttribut(enTableNames.FWParameterSetDetail)> Public Class clsParameterSetDetail

        Implements IObserverInterface
        Implements ISubjectInterface
        Implements ISerializationInterface
        Implements IChangeLogInterface
        Implements IRulesSubjectInterface
        Implements ICloneable
        Implements IRulesSubjectTransmutationRuleInterface
        Implements IRulesObserverTransmutationRuleInterface
        Implements IRulesSubjectGuiTransmutationRuleInterface

        ''' <summary>
        ''' Creates the two observer lists. The other registries are built by field initializers, so
        ''' every instance starts with empty, non-null collections. SessionData stays Nothing until
        ''' it is set here or through setParameterSet, and lookups such as PCParameterCommon and
        ''' getPCParamDescription read it.
        ''' </summary>
        Public Sub New()
            lstObserver = New List(Of clsParameterSetDetail)
            lstRulesObserver = New List(Of clsRulesResolver)

        End Sub

        Public Sub New(oSessionData As ISessionData)
            ' Chains to the parameterless constructor first, so the observer lists exist before
            ' the session is stored.
            Me.New()
            SessionData = oSessionData

        End Sub

        ''' <summary>
        ''' These shared fields exist only to carry foreign-key descriptors: column name, target
        ''' table and the target's ID column. Their values are never read or written in this class.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParametersetID", enTableNames.FWParameterSet, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFK_ParametersetID As Object

        ''' <summary>
        ''' Describes the FK_Parameter_defID column as pointing at the PC parameter definition
        ''' table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Parameter_defID", enTableNames.PCParameterDefinition, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFK_Parameter_defID As Object

        ''' <summary>
        ''' Describes the FK_F_ParameterID column as pointing at the firmware parameter table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParameterID", enTableNames.FirmwareParameter, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFK_F_ParameterID As Object

        ''' <summary>
        ''' Details that notifyObserver pushes changes to. registerObserver keeps each instance in
        ''' the list at most once.
        ''' </summary>
        Private lstObserver As List(Of clsParameterSetDetail)
        ''' <summary>
        ''' Rule resolvers that notifyRulesObserver updates, filtered by the direction of the
        ''' change.
        ''' </summary>
        Private lstRulesObserver As List(Of clsRulesResolver)

        ''' <summary>
        ''' -1 marks a row not yet stored. The ID setter turns that into a NewEntry change state,
        ''' and setPrimaryKey later replaces it with the stored key.
        ''' </summary>
        Private intID As Integer = -1
        ''' <summary>
        ''' The PC value fields are nullable so that "never set" can be told apart from a real zero
        ''' or False. The getters return 0 or False when unset, and the setters notify transmutation
        ''' observers only when a previous value existed and differs.
        ''' </summary>
        Private decPCValue As Decimal?
        Private bPCValue As Boolean?
        Private btPCValue As UInteger?
        ''' <summary>
        ''' The firmware value is nullable too; FirmwareValue returns 0 while it is Nothing.
        ''' </summary>
        Private intFWValue As Long?
        ''' <summary>
        ''' Caches the PC parameter's type after the first successful lookup in PCValueType.
        ''' setPCValueToDefault and the PCValueType setter overwrite it directly.
        ''' </summary>
        Private oPCType As System.Type
        Private intFK_Parameter_defID As Integer
        Private intFK_F_ParameterID As Integer
        Private intFK_F_ParametersetID As Integer
        Private oFirmware As clsFirmware
        ''' <summary>
        ''' The three array indices locate this row's cell inside a multidimensional parameter. They
        ''' feed default-value lookup, list-of-values index lookup, mapping formulas and visibility
        ''' updates.
        ''' </summary>
        Private intArrayIndex As Integer
        Private intArrayIndex_X As Integer
        Private intArrayIndex_Y As Integer
        Private intOrder As Integer
        ''' <summary>
        ''' The integer and enum forms of the mapping kind; the two property setters keep them in
        ''' step.
        ''' </summary>
        Private intMappingType As Integer
        Private enMappingType As enPCFWRelationtype
        ''' <summary>
        ''' Parent set. It is assigned only through setParameterSet and is read by recalculate and
        ''' by the ChangeLog setter.
        ''' </summary>
        Private oParameterSet As clsParameterSet
        Private oFWCommon As clsFWParamCommon
        Private oPCGeneric As clsPCParameterGeneric

        ''' <summary>
        ''' Change state starts as NotChanged and is changed through the ChangeLog property, ID and
        ''' setPrimaryKey.
        ''' </summary>
        Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged
        Private _SessionData As ISessionData
        ''' <summary>
        ''' Shared switch for every instance. While it is False, setPCValueFromString skips
        ''' list-of-values correction even when asked, and setCorrectedPCValueForListOfValue returns
        ''' False at once.
        ''' </summary>
        Public Shared Property UseLOVCorrection As Boolean = False

        Public Property SessionData As ISessionData
            Get
                Return _SessionData
            End Get
            Set(value As ISessionData)
                _SessionData = value
            End Set
        End Property

        ''' <summary>
        ''' Optional firmware for this row. When it is Nothing, getFWParamDescription and update
        ''' fall back to SessionData.getFirmware.
        ''' </summary>
        Public Property Firmware As clsFirmware
            Get
                Return oFirmware
            End Get
            Set(value As clsFirmware)
                oFirmware = value
            End Set
        End Property

#Region "Properties"
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.FWParameterSetDetail, True)> _
        Public Property ID As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
                ' Assigning -1 goes through the ChangeLog setter and marks the row as new. Any
                ' other ID leaves the change state untouched; setPrimaryKey writes the field
                ' without this side effect.
                If value = -1 Then ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
            End Set
        End Property

        ''' <summary>
        ''' First-dimension index of the cell. ArrayIndex_X and ArrayIndex_Y add the second and
        ''' third dimensions, and updateVisibilityRules treats 0 in those two as 1.
        ''' </summary>
        <clsFieldDescriptor("ArrayIndex", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, False)> _
        Public Property ArrayIndex As Integer
            Get
                Return intArrayIndex
            End Get
            Set(value As Integer)
                intArrayIndex = value
            End Set
        End Property

        <clsFieldDescriptor("ArrayIndex", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, False)> _
        Private Property Order As Integer
            Get
                Return intOrder
            End Get
            Set(value As Integer)
                intOrder = value
            End Set
        End Property

        <clsFieldDescriptor("ArrayIndex_X", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, False)> _
        Public Property ArrayIndex_X As Integer
            Get
                Return intArrayIndex_X
            End Get
            Set(value As Integer)
                intArrayIndex_X = value
            End Set
        End Property

        <clsFieldDescriptor("ArrayIndex_Y", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, False)> _
        Public Property ArrayIndex_Y As Integer
            Get
                Return intArrayIndex_Y
            End Get
            Set(value As Integer)
                intArrayIndex_Y = value
            End Set
        End Property

        ''' <summary>The PC value rounded to the given decimal places, as the comparer compares it.</summary>
        Default Public ReadOnly Property PCValueRounded(ByVal intDecimalPlaces As Integer) As Decimal
            Get
                ' The number of decimal places is clamped at 0, and midpoints round away from
                ' zero. For example, 2.345 with 2 places gives 2.35 rather than the banker's 2.34,
                ' and a request for -3 places rounds to whole numbers. It reads PCValueDec
                ' whatever the PC type is, so a row with no decimal value yields 0.
                Return Math.Round(PCValueDec, Math.Max(intDecimalPlaces, 0), MidpointRounding.AwayFromZero)
            End Get
        End Property

        <clsFieldDescriptor("P_Value_Dec", GetType(Decimal), Nothing, False, enTableNames.FWParameterSetDetail, False)> _
                <clsFieldDescriptorCloneElement(True)> _
        Public Property PCValueDec As Decimal
            Get
                ' An unset decimal reads as New Decimal, which is 0.
                If decPCValue.HasValue Then
                    Return decPCValue.Value
                Else
                    Return New Decimal
                End If
            End Get
            Set(ByVal value As Decimal)
                ' Notification needs an existing, different old value. Nothing→5 stays silent (for
                ' example, during the first load), 5→5 stays silent, and 5→6 notifies.
                Dim bNotify = decPCValue.HasValue AndAlso decPCValue.Value <> value
                ' The new value is stored before notifying, so transmutation observers reading
                ' this row see the updated value.
                decPCValue = value
                If bNotify Then Me.notifyTransmutationRulesObserver()
            End Set
        End Property
        ReadOnly Property PCValueRoundToDecimalPlaces(Optional ByVal intDecimalPlaces As Integer = -1) As Decimal
            Get
                ' Only decimal-typed rows give a value. For other types, Nothing converts to 0 for
                ' the Decimal return. With the default -1 the value comes back unchanged.
                ' Otherwise FormatNumber produces a culture-formatted string with the requested
                ' number of places, which CDec parses back under the same culture.
                If PCValueType Is GetType(Decimal) Then
                    If intDecimalPlaces >= 0 Then
                        Return CDec(FormatNumber(PCValueDec, intDecimalPlaces))
                    Else
                        Return PCValueDec
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        <clsFieldDescriptor("P_Value_Bool", GetType(Boolean), Nothing, False, enTableNames.FWParameterSetDetail, False)> _
                <clsFieldDescriptorCloneElement(True)> _
        Public Property PCValueBool As Boolean
            Get
                ' An unset boolean reads as False.
                If bPCValue.HasValue Then
                    Return bPCValue.Value
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                ' Same notification rule as PCValueDec: only a change from an existing different
                ' value fires transmutation observers.
                Dim bNotify = bPCValue.HasValue AndAlso bPCValue.Value <> value
                bPCValue = value
                If bNotify Then Me.notifyTransmutationRulesObserver()
            End Set
        End Property

        <clsFieldDescriptor("P_Value_Byte", GetType(UInteger), Nothing, False, enTableNames.FWParameterSetDetail, False)> _
                <clsFieldDescriptorCloneElement(True)> _
        Public Property PCValueByte As UInteger
            Get
                ' An unset value reads as 0.
                If btPCValue.HasValue Then
                    Return btPCValue.Value
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As UInteger)
                ' Same notification rule as the other PC value setters.
                Dim bNotify = btPCValue.HasValue AndAlso btPCValue.Value <> value
                btPCValue = value
                If bNotify Then Me.notifyTransmutationRulesObserver()
            End Set
        End Property

        Public ReadOnly Property PCParameterCommon As clsPCParamCommon
            Get
                ' Prefers the common data of the attached generic parameter. Otherwise it looks
                ' the data up in the session cache by FK_Parameter_defID, which needs SessionData
                ' to be set. It returns Nothing if neither source has it.
                If Not oPCGeneric Is Nothing Then
                    Return PCParameterGeneric.PCParamCommon
                ElseIf Not SessionData.getPCParameterCommonHT(FK_Parameter_defID) Is Nothing Then
                    Return SessionData.getPCParameterCommonHT(FK_Parameter_defID)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public Property PCParameterGeneric As clsPCParameterGeneric
            Get
                Return oPCGeneric
            End Get
            Set(value As clsPCParameterGeneric)
                oPCGeneric = value
            End Set
        End Property

        Public Property FWParameterCommon As clsFWParamCommon
            Get
                Return oFWCommon
            End Get
            Set(value As clsFWParamCommon)
                oFWCommon = value
            End Set
        End Property

        Public Property PCValueType As System.Type
            Get
                ' Only mappings with a PC side (one-to-one and PC-parameter-in-row) have a real
                ' type. Other mappings report Object, so every type switch in this class falls to
                ' its last branch for them.
                If Me.MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Or Me.MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Then
                    'Prüfen, ob PCParamCommon geladen wurde -> Undefinierte Pointer beim Lesen aus DB
                    Try
                        If Not oPCType Is Nothing Then
                            Return oPCType
                        Else
                            ' On the first read the type comes from the common PC parameter data.
                            ' If PCParameterCommon is Nothing or the lookup throws, the catch
                            ' below logs it and returns Object without caching, so the next read
                            ' tries again.
                            oPCType = Me.PCParameterCommon.ParameterType_Type
                            Return oPCType
                        End If
                    Catch ex As Exception
                        clsHandledExceptionReport.logLog(Of Logging.clsLog)(ex)
                        Return GetType(Object)
                    End Try
                Else
                    Return GetType(Object)
                End If
            End Get
            Set(value As System.Type)
                ' A direct assignment replaces the cache for all mapping kinds, but the getter
                ' still reports Object for mappings without a PC side.
                oPCType = value
            End Set
        End Property

        Public ReadOnly Property DefaultValue As clsPCDefaultValue
            Get
                If Me.MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Or Me.MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Then
                    ' The default is chosen by this row's three indices from the attached generic
                    ' parameter, so PCParameterGeneric must be set for PC-side mappings.
                    Return Me.PCParameterGeneric.getPCDefaultValue3D(Me.intArrayIndex, Me.intArrayIndex_X, Me.intArrayIndex_Y)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <returns>true: Value Change Detected. False: No File Or Property Missing Or Nothing=>False</returns>
        Public Function setPCValueToDefault() As Boolean
            ' The return value only tells whether the mapping kind has a PC side. A missing
            ' default is logged and the inner result is not used, so True does not by itself mean
            ' that a value was written.
            Dim bSuccess As Boolean = False
            If Me.MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Or Me.MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Then
                Dim oPCValue As clsPCDefaultValue = Me.DefaultValue
                ' The log entry names the generic parameter ID and the index triple in the form
                ' "ID (a/b/c)" so the missing default can be found.
                If oPCValue Is Nothing Then clsHandledExceptionReport.logLog(Of Logging.clsLog)("PCValue not defined for PCParamGenID (Index/Index_X/Index_Y): " & Me.PCParameterGeneric.ID & " (" & Me.intArrayIndex & "/" & Me.intArrayIndex_X & "/" & Me.intArrayIndex_Y & ")")
                Me.setPCValueToDefault(oPCValue, PCValueType)
                bSuccess = True
            Else
                bSuccess = False
            End If
            Return bSuccess
        End Function

        ''' <summary>
        ''' Set value based upon value saved in PCValue
        ''' </summary>
        Private Function setPCValueToDefault(ByVal oPCValue As clsPCDefaultValue) As Boolean
            ' Uses the row's current PCValueType as the type to write.
            Return Me.setPCValueToDefault(oPCValue, PCValueType)
        End Function

        ''' <summary>
        ''' Strict value of bool/decimak/usigned char
        ''' </summary>
        Private Function setPCValueToDefault(ByVal oPCValue As clsPCDefaultValue, ByVal oType As System.Type) As Boolean
            Dim bSuccess As Boolean = True
            ' The type is stored first, so the cache matches the field being filled. Only the
            ' default field for that type is copied, and any other type gives False with no value
            ' written.
            Me.PCValueType = oType
            If oType Is GetType(Boolean) Then
                Me.PCValueBool = oPCValue.DefaultValueBool
            ElseIf oType Is GetType(Decimal) Then
                Me.PCValueDec = oPCValue.DefaultValueDec
            ElseIf oType Is GetType(Byte) Then
                Me.PCValueByte = oPCValue.DefaultValueByte
            Else
                bSuccess = False
            End If
            Return bSuccess
        End Function

        Public Function getPCValueAsString(Optional ByVal intDecimalPlaces As Integer = -1, _
                                           Optional ByVal bByteAsBinaryString As Boolean = False, _
                                           Optional ByVal decValueRuleMultiplicator As Decimal = 1, _
                                           Optional ByVal bUseIEEE754A4RoundMethod As Boolean = False, _
                                           Optional ByVal bBoolAsNumber As Boolean = False) As String
            Dim strOUT As String
            ' Each type has its own format. Booleans come out as "TRUE"/"FALSE", or as "1"/"0"
            ' with bBoolAsNumber. Decimals are scaled and optionally rounded. Unsigned values come
            ' out in decimal or binary form. Rows of any other type log a message and return "".
            If PCValueType Is GetType(Boolean) Then
                If bBoolAsNumber Then
                    If PCValueBool Then strOUT = "1" Else strOUT = "0"
                Else
                    ' Boolean.ToString gives "True"/"False", which is upper-cased here.
                    strOUT = PCValueBool.ToString.ToUpper
                End If
            ElseIf PCValueType Is GetType(Decimal) Then
                Dim DBValue As Decimal = PCValueDec
                Try
                    ' The multiplicator scales the stored value for output; setPCValueFromString
                    ' divides by it on the way back. For example, 1.5 with multiplicator 10 gives
                    ' "15". If the product overflows Decimal, the catch falls back to the unscaled
                    ' value.
                    DBValue = PCValueDec * decValueRuleMultiplicator
                Catch ex As Exception
                    DBValue = PCValueDec
                End Try

                If bUseIEEE754A4RoundMethod Then
                    ' Math.Round without a mode rounds midpoints to even. For example, 0.125 at 2
                    ' places gives 0.12, while PCValueRounded would give 0.13. A negative place
                    ' count skips rounding.
                    If intDecimalPlaces >= 0 Then DBValue = Math.Round(DBValue, intDecimalPlaces)
                    strOUT = DBValue.ToString
                Else
                    If intDecimalPlaces >= 0 Then
                        ' This path rounds through a culture-formatted FormatNumber string and
                        ' parses it back with CDec before converting to text.
                        strOUT = CDec(FormatNumber(DBValue, intDecimalPlaces)).ToString
                    Else
                        strOUT = DBValue.ToString
                    End If
                End If

            ElseIf PCValueType Is GetType(Byte) Then
                If bByteAsBinaryString Then
                    ' Converts the decimal text of the unsigned value into a binary string through
                    ' clsConvert.
                    strOUT = clsConvert.convertInput2Output(clsConvert.enNumberType.[DECIMAL], PCValueByte.ToString, clsConvert.enNumberType.BINARY)
                Else
                    strOUT = PCValueByte.ToString
                End If
            Else
                clsHandledExceptionReport.logLog(Of Logging.clsLog)("No type defined in PSD -> getPCValueAsString")
                strOUT = ""
            End If
            Return strOUT
        End Function

        Public Function setPCValueFromString(ByVal strPCValue As String, _
                                                    Optional ByVal decValueRuleMultiplicator As Decimal = 1, _
                                                    Optional ByVal bCheckLOV As Boolean = False) As Boolean
            Dim bSuccess As Boolean = False
            ' Only mappings with a PC side accept input. For other mappings it returns False and
            ' leaves the values unchanged. Any failed conversion of the string lands in the outer
            ' catch, is logged, and gives False.
            If Me.MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Or Me.MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Then
                Try
                    If PCValueType Is GetType(Boolean) Then
                        PCValueBool = CBool(strPCValue)
                        bSuccess = True
                    ElseIf PCValueType Is GetType(Decimal) Then
                        ' Parsing once outside the inner Try means a non-numeric string throws
                        ' straight to the outer catch. The inner Try only covers the division.
                        Dim dValue As Decimal = CDec(strPCValue)
                        Try
                            ' This reverses the scaling used in getPCValueAsString. For example,
                            ' "150" with multiplicator 10 stores 15. A multiplicator of 0 throws
                            ' DivideByZeroException, and the catch keeps the unscaled value.
                            dValue = CDec(strPCValue) / decValueRuleMultiplicator
                        Catch ex As Exception
                            dValue = CDec(strPCValue)
                        End Try

                        ' Correction needs the shared switch, the caller's bCheckLOV and a list of
                        ' values on the generic parameter all at once. The raw input string is
                        ' checked against the list, not the divided value. Any exception inside
                        ' the correction is caught, and the parsed value is kept.
                        If UseLOVCorrection Then
                            If bCheckLOV Then
                                Try
                                    If PCParameterGeneric.HasListOfValues Then
                                        If Not PCParameterGeneric.isValueDefinedInListOfValue(strPCValue, PCValueType) Then
                                            ' Min and Max both 0 mark a pure list, so an unknown
                                            ' entry is replaced by the list element at the index
                                            ' of this cell's default value.
                                            If PCParameterGeneric.MinValue = 0 And PCParameterGeneric.MaxValue = 0 Then
                                                'Lov
                                                dValue = CDec(PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueDec)
                                            Else
                                                'Range
                                                'Das Korrigieren -> Max
                                                If dValue > PCParameterGeneric.MaxValue Then
                                                    ' Otherwise the range applies. For example, with Min
                                                    ' 0 and Max 100, an input of 150 becomes 100, -5
                                                    ' becomes 0, and an in-range 37 that is not in the
                                                    ' list becomes the default's list element.
                                                    dValue = PCParameterGeneric.MaxValue
                                                ElseIf dValue < PCParameterGeneric.MinValue Then
                                                    dValue = PCParameterGeneric.MinValue
                                                Else
                                                    dValue = CDec(PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueDec)
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                        ' Writing through the property fires transmutation observers if a
                        ' different value was already stored.
                        PCValueDec = dValue
                        bSuccess = True
                    ElseIf PCValueType Is GetType(Byte) Then
                        ' A negative or out-of-range string cannot convert to UInteger, and the
                        ' exception goes to the outer catch.
                        Dim intValue As UInteger = CType(strPCValue, UInteger)
                        If UseLOVCorrection Then
                            If bCheckLOV Then
                                Try
                                    If PCParameterGeneric.HasListOfValues Then
                                        If Not PCParameterGeneric.isValueDefinedInListOfValue(strPCValue, PCValueType) Then
                                            If PCParameterGeneric.MinValue = 0 And PCParameterGeneric.MaxValue = 0 Then
                                                'Lov
                                                intValue = PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueByte.Value
                                            Else
                                                'Range
                                                'Das Korrigieren -> Max
                                                If intValue > PCParameterGeneric.MaxValue Then
                                                    ' Same clamping as the decimal branch, applied to
                                                    ' the unsigned value; the bounds are converted to
                                                    ' UInteger before being stored.
                                                    intValue = CType(PCParameterGeneric.MaxValue, UInteger)
                                                ElseIf intValue < PCParameterGeneric.MinValue Then
                                                    intValue = CType(PCParameterGeneric.MinValue, UInteger)
                                                Else
                                                    intValue = PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueByte.Value
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                        ' Writing through PCValueByte applies its notification rule.
                        PCValueByte = intValue
                        bSuccess = True
                    Else
                        bSuccess = False
                    End If
                Catch ex As Exception
                    clsHandledExceptionReport.logLog(Of Logging.clsLog)(ex)
                    bSuccess = False
                End Try
            End If
            Return bSuccess
        End Function

        Public Function setCorrectedPCValueForListOfValue() As Boolean
            Dim bSuccess As Boolean = False
            ' Runs the same correction as setPCValueFromString on the value already stored. It
            ' returns True only when the stored value was not in the list and a correction was
            ' applied. The switch being off, a mapping without a PC side, a boolean or unknown
            ' type, no list, a value already in the list, or an exception all give False.
            If UseLOVCorrection Then
                If Me.MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Or Me.MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Then
                    Try
                        If PCValueType Is GetType(Boolean) Then
                            Return False
                        ElseIf PCValueType Is GetType(Decimal) Then
                            Try
                                If PCParameterGeneric.HasListOfValues Then
                                    ' This check passes the row itself rather than a string, so
                                    ' the generic parameter reads the stored value directly.
                                    If Not PCParameterGeneric.isValueDefinedInListOfValue(Me, PCValueType) Then
                                        bSuccess = True
                                        ' bSuccess is set before the write, so an exception raised
                                        ' while fetching the replacement still returns False
                                        ' through the catch, even though the flag had already been
                                        ' set.
                                        If PCParameterGeneric.MinValue = 0 And PCParameterGeneric.MaxValue = 0 Then
                                            'Lov
                                            PCValueDec = CDec(PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueDec)
                                        Else
                                            'Range
                                            'Das Korrigieren -> Max
                                            If PCValueDec > PCParameterGeneric.MaxValue Then
                                                ' Values above Max become Max and values below Min
                                                ' become Min. An in-range value that is not in the
                                                ' list becomes the default's list element, as in
                                                ' setPCValueFromString.
                                                PCValueDec = PCParameterGeneric.MaxValue
                                            ElseIf PCValueDec < PCParameterGeneric.MinValue Then
                                                PCValueDec = PCParameterGeneric.MinValue
                                            Else
                                                PCValueDec = CDec(PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueDec)
                                            End If
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                ' Exceptions during decimal correction return False without
                                ' logging; only the outer catch below logs.
                                Return False
                            End Try
                        ElseIf PCValueType Is GetType(Byte) Then
                            Try
                                If PCParameterGeneric.HasListOfValues Then
                                    If Not PCParameterGeneric.isValueDefinedInListOfValue(Me, PCValueType) Then
                                        bSuccess = True
                                        If PCParameterGeneric.MinValue = 0 And PCParameterGeneric.MaxValue = 0 Then
                                            'Lov
                                            PCValueByte = CType(PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueByte, UInteger)
                                        Else
                                            'Range
                                            'Das Korrigieren -> Max
                                            If PCValueByte > PCParameterGeneric.MaxValue Then
                                                ' Same clamping for the unsigned value, with the
                                                ' bounds converted to UInteger.
                                                PCValueByte = CType(PCParameterGeneric.MaxValue, UInteger)
                                            ElseIf PCValueByte < PCParameterGeneric.MinValue Then
                                                PCValueByte = CType(PCParameterGeneric.MinValue, UInteger)
                                            Else
                                                PCValueByte = CType(PCParameterGeneric.getListOfValueElementFromLOVIndex(PCParameterGeneric.getListOfValuesIndexOfPCDefaultValue(Me.intArrayIndex, intArrayIndex_X, intArrayIndex_Y)).ValueByte, UInteger)
                                            End If
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                Return False
                            End Try

                        Else
                            ' Types other than boolean, decimal and the unsigned type give False.
                            Return False
                        End If
                    Catch ex As Exception
                        ' Only exceptions raised outside the per-type inner Try blocks reach this
                        ' logging catch.
                        clsHandledExceptionReport.logLog(Of Logging.clsLog)(ex)
                        bSuccess = False
                    End Try
                End If
            Else
                bSuccess = False
            End If

            Return bSuccess
        End Function

        ''' <summary>
        ''' Never touch this code
        ''' </summary>
        Public Function getPCValueAsObject() As Object
            ' Returns a boxed Boolean, the unsigned value from PCValueByte, or a Decimal, chosen
            ' by PCValueType. Any other type, including the Object reported for mappings without a
            ' PC side, gives "" rather than Nothing.
            If PCValueType Is GetType(Boolean) Then
                Return PCValueBool
            ElseIf PCValueType Is GetType(Byte) Then
                Return PCValueByte
            ElseIf PCValueType Is GetType(Decimal) Then
                Return PCValueDec
            Else
                Return ""
            End If
        End Function

        Public Function setPCValueFromObject(ByVal oPCValue As Object) As Boolean
            Dim bSuccess As Boolean = False
            ' It returns False only for mappings without a PC side, or when a conversion throws;
            ' the exception is logged. The conversions follow Visual Basic rules, so, for example,
            ' the string "True" or the number 1 both give True in CBool.
            If Me.MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Or Me.MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Then
                Try
                    If PCValueType Is GetType(Boolean) Then
                        PCValueBool = CBool(oPCValue)
                    ElseIf PCValueType Is GetType(Byte) Then
                        PCValueByte = CType(oPCValue, UInteger)
                    ElseIf PCValueType Is GetType(Decimal) Then
                        PCValueDec = CDec(oPCValue)
                    Else
                        bSuccess = False
                    End If
                    bSuccess = True
                Catch ex As Exception
                    clsHandledExceptionReport.logLog(Of Logging.clsLog)(ex)
                    bSuccess = False
                End Try
            End If
            Return bSuccess
        End Function

        <clsFieldDescriptor("F_Value", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, False)> _
                <clsFieldDescriptorCloneElement(True)> _
        Public Property FirmwareValue As Long
            Get
                ' An unset firmware value reads as 0. Unlike the PC setters, assigning it notifies
                ' no one.
                If intFWValue.HasValue Then
                    Return intFWValue.Value
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Long)
                intFWValue = value
            End Set
        End Property

        <clsFieldDescriptor("FK_F_RelationtypeID", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, True)> _
        Public Property MappingType As Integer
            Get
                Return intMappingType
            End Get
            Set(value As Integer)
                intMappingType = value
                ' This setter and the MappingTypeEnum setter call each other, but each stores its
                ' own field first and calls the other only when it differs, so the recursion
                ' stops. For example, 2 sets the enum to PC-parameter-in-row, whose setter sees 2
                ' and stops. A value such as 7 gives NOT_SPECIFIED, whose setter rewrites the
                ' integer to -1, so unknown codes end up as -1.
                Select Case value
                    Case 1
                        If MappingTypeEnum <> enPCFWRelationtype.EINS_ZU_EINS Then
                            MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS
                        End If
                    Case 2
                        If MappingTypeEnum <> enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Then
                            MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
                        End If
                    Case 3
                        If MappingTypeEnum <> enPCFWRelationtype.FW_PARAM_IN_DATENZEILE Then
                            MappingTypeEnum = enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
                        End If
                    Case Else
                        If MappingTypeEnum <> enPCFWRelationtype.NOT_SPECIFIED Then
                            MappingTypeEnum = enPCFWRelationtype.NOT_SPECIFIED
                        End If
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Key of the PC parameter definition, used for the common PC data lookup, the PC name and
        ''' the PC-side mapping formula in recalculate.
        ''' </summary>
        <clsFieldDescriptor("FK_Parameter_defID", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, True)> _
        Public Property FK_Parameter_defID As Integer
            Get
                Return intFK_Parameter_defID
            End Get
            Set(ByVal value As Integer)
                intFK_Parameter_defID = value
            End Set
        End Property

        ''' <summary>
        ''' Key of the firmware parameter, used for the common firmware data lookup, the description
        ''' and the firmware-side mapping formula in recalculate.
        ''' </summary>
        <clsFieldDescriptor("FK_F_ParameterID", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, True)> _
        Public Property FK_F_ParameterID As Integer
            Get
                Return intFK_F_ParameterID
            End Get
            Set(ByVal value As Integer)
                intFK_F_ParameterID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_F_ParametersetID", GetType(Integer), -1, False, enTableNames.FWParameterSetDetail, True)> _
        Public Property FK_F_ParameterSetID As Integer
            Get
                Return intFK_F_ParametersetID
            End Get
            Set(ByVal value As Integer)
                intFK_F_ParametersetID = value
            End Set
        End Property

        Public Property MappingTypeEnum As enPCFWRelationtype
            Get
                Return enMappingType
            End Get
            Set(value As enPCFWRelationtype)
                enMappingType = value
                ' Mirrors the integer form: one-to-one gives 1, PC-in-row gives 2, FW-in-row gives
                ' 3, and anything else, including NOT_SPECIFIED, gives -1.
                Select Case value
                    Case enPCFWRelationtype.EINS_ZU_EINS
                        If MappingType <> 1 Then
                            MappingType = 1
                        End If
                    Case enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
                        If MappingType <> 2 Then
                            MappingType = 2
                        End If
                    Case enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
                        If MappingType <> 3 Then
                            MappingType = 3
                        End If
                    Case Else
                        If MappingType <> -1 Then
                            MappingType = -1
                        End If
                End Select
            End Set
        End Property

#End Region

        Public Sub setParameterSet(ByVal oPSet As clsParameterSet)
            ' The parent's session is copied too, so lookups through SessionData use the same
            ' session as the set. Passing Nothing throws when the session is read.
            Me.oParameterSet = oPSet
            Me.SessionData = oPSet.SessionData
        End Sub
        Public ReadOnly Property ParameterSet As clsParameterSet
            Get
                Return Me.oParameterSet
            End Get
        End Property

        Public Function getFWParamDescription() As String
            Select Case MappingTypeEnum
                ' Only mappings with a firmware side (one-to-one and firmware-parameter-in-row)
                ' have a description. It returns "" when the firmware has no common entry for
                ' FK_F_ParameterID.
                Case enPCFWRelationtype.EINS_ZU_EINS, enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
                    Dim oFW As clsFirmware = Me.Firmware
                    If oFW Is Nothing Then oFW = SessionData.getFirmware
                    Dim oFWParamCommon As clsFWParamCommon = oFW.getFWParameterCommonHT(Me.FK_F_ParameterID, True, Nothing)
                    If Not oFWParamCommon Is Nothing Then
                        Return oFWParamCommon.Description
                    Else
                        Return ""
                    End If
                Case Else
                    Return ""
            End Select
        End Function

        Public Function getPCParamDescription() As String
            Select Case MappingTypeEnum
                ' Reads the name straight from the session cache, so SessionData must be set and
                ' the entry must exist for PC-side mappings.
                Case enPCFWRelationtype.EINS_ZU_EINS, enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
                    Return SessionData.getPCParameterCommonHT(Me.FK_Parameter_defID).ParameterName
                Case Else
                    Return ""
            End Select
        End Function

        Public Function setFWValue(ByVal oFWValueMode As enFWValueMode, ByVal oFWCommon As clsFWParamCommon) As Boolean
            Dim bSuccess As Boolean = False
            ' Only mappings with a firmware side take a firmware value. For those it returns True
            ' for any mode, and modes other than the two handled leave the value unchanged.
            If Me.MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Or Me.MappingTypeEnum = enPCFWRelationtype.FW_PARAM_IN_DATENZEILE Then

                Select Case oFWValueMode
                    Case enFWValueMode.Hex00
                        FirmwareValue = 0
                    Case enFWValueMode.HexFF
                        ' Integer.MaxValue is offered to isValueFittingBitcount with this
                        ' parameter's common data, and FirmwareValue receives whatever
                        ' lngFittedValue holds after the call, starting from 0.
                        Dim intMaxValue As Integer = Integer.MaxValue
                        Dim lngFittedValue As Long = 0
                        Dim intBC As Long = 0
                        clsFirmwareParameterGeneric.isValueFittingBitcount(oFWCommon, intMaxValue, lngFittedValue, intBC, False)
                        Me.FirmwareValue = lngFittedValue
                End Select
                bSuccess = True
            End If
            Return bSuccess
        End Function

        Public ReadOnly Property HasRulesLimitationArgs(ByVal oRule As clsRulesResolver) As Boolean
            Get
                ' True only when the two-level dictionary has a non-empty list for this rule's
                ' type and this rule instance.
                Return Not dicRulesLimitationArg Is Nothing AndAlso dicRulesLimitationArg.ContainsKey(oRule.RulesTypeEnum) AndAlso _
                    Not dicRulesLimitationArg(oRule.RulesTypeEnum) Is Nothing AndAlso dicRulesLimitationArg(oRule.RulesTypeEnum).ContainsKey(oRule) AndAlso dicRulesLimitationArg(oRule.RulesTypeEnum)(oRule).Count > 0
            End Get
        End Property

#Region "ObserverPattern Property Limitation via RuleType"
        ''' <summary>
        ''' Limitation arguments are grouped by rule type, then by rule instance, and each group
        ''' holds a list of argument objects.
        ''' </summary>
        Private dicRulesLimitationArg As New Dictionary(Of enRulesDependency, Dictionary(Of clsRulesResolver, List(Of clsPCFWMappingArguments)))
        Public Sub addRuleLimitationArg(ByVal oRule As clsRulesResolver, ByVal oRulesLimitArg As clsPCFWMappingArguments)
            ' Builds missing levels on demand and ignores an argument already in the list, so
            ' repeated calls are harmless.
            If Not dicRulesLimitationArg.ContainsKey(oRule.RulesTypeEnum) Then dicRulesLimitationArg.Add(oRule.RulesTypeEnum, New Dictionary(Of clsRulesResolver, List(Of clsPCFWMappingArguments)))
            If Not dicRulesLimitationArg(oRule.RulesTypeEnum).ContainsKey(oRule) Then dicRulesLimitationArg(oRule.RulesTypeEnum).Add(oRule, New List(Of clsPCFWMappingArguments))
            If Not dicRulesLimitationArg(oRule.RulesTypeEnum)(oRule).Contains(oRulesLimitArg) Then dicRulesLimitationArg(oRule.RulesTypeEnum)(oRule).Add(oRulesLimitArg)
        End Sub
        Public Function getRuleLimitationArgs(ByVal oRule As clsRulesResolver) As List(Of clsPCFWMappingArguments)
            If dicRulesLimitationArg.ContainsKey(oRule.RulesTypeEnum) AndAlso dicRulesLimitationArg(oRule.RulesTypeEnum).ContainsKey(oRule) Then
                ' Returns the stored list itself, so changes a caller makes to it change this
                ' row's state. The empty list given for unknown rules is not stored.
                Return dicRulesLimitationArg(oRule.RulesTypeEnum)(oRule)
            Else
                Return New List(Of clsPCFWMappingArguments)
            End If
        End Function
#End Region

#Region "ObserverPattern IObserverInterface"

        Public Function update(ByVal oDirection As Garrovik.GUICommunication.enNotifyDirection, _
                               ByVal o As clsParameterSetDetail) As Boolean Implements IObserverInterface.update
            Try
                ' Uses this row's firmware, or the session's firmware when none is set. Any
                ' exception from recalculate, including one from the mapping formula, is turned
                ' into False.
                Dim oFW As clsFirmware = Me.Firmware
                If oFW Is Nothing Then oFW = SessionData.getFirmware
                Return Me.recalculate(oFW, oDirection, o)
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function recalculate(ByVal oFW As clsFirmware, _
                                    ByVal oDirection As Garrovik.GUICommunication.enNotifyDirection, _
                                    oPSetDetailBase As clsParameterSetDetail) As Boolean
            Dim bSuccess As Boolean
            Dim intPC_ID As Integer
            Dim intFW_ID As Integer
            Dim oParamSet As clsParameterSet
            Dim strCalculate As String

            ' Hier die Umrchnung Firmware <-> PC vornehmen.	

            bSuccess = True
            ' Both rows must belong to the same parameter set instance. If they do not, a critical
            ' entry is logged with a message box setting, and it returns False before any
            ' calculation.
            If Me.ParameterSet IsNot oPSetDetailBase.ParameterSet Then
                clsHandledExceptionReport.logLog(New clsLog(enLogType.Critical, enLogStatus.Failure, "Observer falsch gesetzt", "Parametersets stimmen nicht überein", True), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, "")
                Return False
            End If
            oParamSet = Me.ParameterSet

            'Mapping Rule anwenden

            Select Case oDirection

                Case Garrovik.GUICommunication.enNotifyDirection.PC_VALUE_CHANGED
                    Dim strFWCalculateValue As Long = 0
                    intPC_ID = oPSetDetailBase.FK_Parameter_defID
                    intFW_ID = Me.FK_F_ParameterID

                    ' After a PC change this row is the firmware side. The formula is found by
                    ' this row's firmware parameter ID and evaluated for the source row's indices
                    ' in the FW_FROM_PC_PARAMETERS direction. This call sits outside the Try, so
                    ' its exceptions reach update's catch.
                    strCalculate = oFW.getFWParamFirmwareMappingHT(intFW_ID).calculate( _
                                                                                            oFW, _
                                                                                            oParamSet, _
                                                                                            oPSetDetailBase.ArrayIndex, _
                                                                                            oPSetDetailBase.ArrayIndex_X, oPSetDetailBase.ArrayIndex_Y, enCalcDirection.FW_FROM_PC_PARAMETERS)

                    Dim oParamCommon As clsFWParamCommon
                    Try
                        oParamCommon = oFW.getFWParameterCommonHT(Me.FK_F_ParameterID, True, Nothing)
                        If oParamCommon Is Nothing Then
                            clsHandledExceptionReport.logLog(New clsLog(enLogType.Critical, enLogStatus.Failure, "Recalculation: Fehler bei der Definition FW-Parameter/Umrechnungsformel", "Objekt nicht definiert -> FWParamCommon-ID " & Me.FK_F_ParameterID, True), "Recalculation", "Fehler bei der Definition FW-Parameter/Umrechnungsformel", "", "ConfigTool has encountered a problem", Nothing, True, False, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Hand, "")
                            Return False
                        End If
                        ' The formula result is a string. Non-numeric text throws in CLng and the
                        ' catch returns False.
                        strFWCalculateValue = CLng(strCalculate)
                        ' The value is written only if it fits the parameter's bit count;
                        ' otherwise False is returned and the old firmware value stays.
                        bSuccess = clsFirmwareParameterGeneric.isValueFittingBitcount(oParamCommon, strFWCalculateValue, False)
                        If bSuccess Then
                            FirmwareValue = strFWCalculateValue
                        End If
                    Catch ex As Exception
                        Return False
                    End Try
                    Return bSuccess

                Case Garrovik.GUICommunication.enNotifyDirection.FW_VALUE_CHANGED
                    intFW_ID = oPSetDetailBase.FK_F_ParameterID
                    intPC_ID = Me.FK_Parameter_defID

                    ' After a firmware change this row is the PC side. The PC mapping formula for
                    ' this row's definition ID is evaluated for the source indices. The result is
                    ' stored through setPCValueFromString with a multiplicator of 1 and no
                    ' list-of-values check.
                    strCalculate = oFW.getPCParamFirmwareMappingHT(intPC_ID).calculate(oFW, oParamSet, oPSetDetailBase.ArrayIndex, oPSetDetailBase.ArrayIndex_X, oPSetDetailBase.ArrayIndex_Y, enCalcDirection.PC_FROM_FW_PARAMETERS)
                    bSuccess = setPCValueFromString(strCalculate)

                Case Else
                    Return False
            End Select
            Return bSuccess
        End Function

        Public Sub registerObserver(ByVal o As clsParameterSetDetail) Implements ISubjectInterface.registerObserver
            'Fehlerhandling, siehe Java Beispiel
            Me.deregisterObserver(o)
            Me.lstObserver.Add(o)
        End Sub

        Public Sub deregisterObserver(ByVal o As clsParameterSetDetail) Implements ISubjectInterface.deregisterObserver
            ' Lookup uses Equals, and this class does not override it, so matching is by
            ' reference.
            Dim intIndex As Integer = lstObserver.IndexOf(o)
            If intIndex >= 0 Then
                Me.lstObserver.Remove(o)
            End If
        End Sub

        Public Function notifyObserver(ByVal oDirection As Garrovik.GUICommunication.enNotifyDirection) As List(Of clsParameterSetDetail) Implements ISubjectInterface.notifyObserver
            Dim bSuccess As Boolean = True
            notifyObserver = New List(Of clsParameterSetDetail)
            Dim oPSetDetail As clsParameterSetDetail

            'Bei Relationtype = Eins zu Eins müssen beide Seiten refresh
            'Bei Relationtype = nur eine Seite refresh
            'Bei DBType = nur der Text in der DB refresh
            For intCount As Integer = 0 To lstObserver.Count - 1
                ' Reset for each observer, so an observer skipped because of its mapping kind
                ' counts as a success and is not reported.
                bSuccess = True
                oPSetDetail = lstObserver.Item(intCount)
                'Wenn FW-> Fw->Pc gehen
                'Wenn Pc->Fw->Pc Gehen
                Select Case oPSetDetail.MappingTypeEnum
                    'Hier dürfte die Meldung Not_Specified nicht mehr auftauchen! Wenn doch, dann ist die Relation falsch oder das Message mapping keinem Relationtype zugeordnet, wenn die Meldung wo anders als in der Klasse cbcommunication passiert
                    Case enPCFWRelationtype.NOT_SPECIFIED, enPCFWRelationtype.EINS_ZU_EINS
                        '=> Beide Seiten müssen upgedatet werden
                        bSuccess = oPSetDetail.update(oDirection, Me)
                        'Wenn die Zeile mit der gesetzt wurde, bekommt Observerbefehle->sie sollen sich aktualisieren

                    Case enPCFWRelationtype.FW_PARAM_IN_DATENZEILE, _
                         enPCFWRelationtype.PC_PARAM_IN_DATENZEILE

                        ' =>beide Seiten in der Zeile mit Eins zu eins gleich segen (Pointer)
                        ' Mapping Rule: Firmware (Input) -> PC Value (Output) nach Firmware -> Pc Value (input)->PC Value (Output)

                        If oPSetDetail.MappingTypeEnum = enPCFWRelationtype.FW_PARAM_IN_DATENZEILE And _
                            oDirection = Garrovik.GUICommunication.enNotifyDirection.PC_VALUE_CHANGED Then
                            ' =>beide Seiten in der Zeile mit Eins zu eins gleich segen (Pointer)
                            bSuccess = oPSetDetail.update(oDirection, Me)
                        ElseIf oPSetDetail.MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE And _
                            oDirection = Garrovik.GUICommunication.enNotifyDirection.FW_VALUE_CHANGED Then
                            ' =>beide Seiten in der Zeile mit Eins zu eins gleich segen (Pointer)
                            bSuccess = oPSetDetail.update(oDirection, Me)
                        End If

                End Select
                'Bei Fehlern
                If Not bSuccess Then
                    notifyObserver.Add(oPSetDetail)
                End If
            Next
            Return notifyObserver
        End Function

        Public Function getRegisteredObserver(ByVal oDirection As Garrovik.GUICommunication.enNotifyDirection) As List(Of clsParameterSetDetail)
            ' oDirection is not read. The result is every observer with one of the four mapping
            ' kinds handled below, each listed once, in registration order.
            getRegisteredObserver = New List(Of clsParameterSetDetail)
            Dim oPSetDetail As clsParameterSetDetail

            'Bei Relationtype = Eins zu Eins müssen beide Seiten refresh
            'Bei Relationtype = nur eine Seite refresh
            'Bei DBType = nur der Text in der DB refresh
            For intCount As Integer = 0 To lstObserver.Count - 1
                oPSetDetail = lstObserver.Item(intCount)
                'Wenn FW-> Fw->Pc gehen
                'Wenn Pc->Fw->Pc Gehen
                Select Case oPSetDetail.MappingTypeEnum
                    'Hier dürfte die Meldung Not_Specified nicht mehr auftauchen! Wenn doch, dann ist die Relation falsch oder das Message mapping keinem Relationtype zugeordnet, wenn die Meldung wo anders als in der Klasse cbcommunication passiert
                    Case enPCFWRelationtype.NOT_SPECIFIED, enPCFWRelationtype.EINS_ZU_EINS
                        '=> Beide Seiten müssen upgedatet werden
                        If Not getRegisteredObserver.Contains(oPSetDetail) Then
                            getRegisteredObserver.Add(oPSetDetail)
                        End If

                    Case enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
                        ' =>beide Seiten in der Zeile mit Eins zu eins gleich segen (Pointer)
                        ' Mapping Rule: Firmware (Input) -> PC Value (Output) nach Firmware -> Pc Value (input)->PC Value (Output)
                        If Not getRegisteredObserver.Contains(oPSetDetail) Then
                            getRegisteredObserver.Add(oPSetDetail)
                        End If

                    Case enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
                        If Not getRegisteredObserver.Contains(oPSetDetail) Then
                            getRegisteredObserver.Add(oPSetDetail)
                        End If

                End Select

            Next
        End Function

        Public Function notifyObserverTriggerCheckRules(ByVal oDirection As Garrovik.GUICommunication.enNotifyDirection) As List(Of clsRulesResolver) Implements ISubjectInterface.notifyObserverTriggerCheckRules
            ' Asks each observer, not this row, to run its own rules for a PC or firmware change,
            ' and collects the failed resolvers from all of them. Other directions add nothing.
            notifyObserverTriggerCheckRules = New List(Of clsRulesResolver)
            Dim oPSetDetail As clsParameterSetDetail

            For intCount As Integer = 0 To lstObserver.Count - 1
                oPSetDetail = lstObserver.Item(intCount)
                Select Case oDirection
                    Case Garrovik.GUICommunication.enNotifyDirection.PC_VALUE_CHANGED
                        notifyObserverTriggerCheckRules.AddRange(oPSetDetail.notifyRulesObserver(Garrovik.GUICommunication.enNotifyDirection.PC_VALUE_CHANGED))
                    Case Garrovik.GUICommunication.enNotifyDirection.FW_VALUE_CHANGED
                        notifyObserverTriggerCheckRules.AddRange(oPSetDetail.notifyRulesObserver(Garrovik.GUICommunication.enNotifyDirection.FW_VALUE_CHANGED))
                End Select
            Next
            Return notifyObserverTriggerCheckRules
        End Function
#End Region

#Region "Observerpattern via IRulesSubject1toNInterface (OneToN)"

        Public Sub registerObserver(ByVal oRR As clsRulesResolver, ByVal oPSDBase As clsParameterSetDetail) Implements IRulesSubjectTransmutationRuleInterface.registerObserver
            ' Observers are stored by the resolver's execution level, then by its ID. The helper
            ' list keeps the resolvers that notifyTransmutationRulesObserver iterates.
            ' Deregistering first prevents duplicate entries.
            Me.deregisterObserver(oRR, oPSDBase)
            If Not dictTransmutationObserver.ContainsKey(oRR.ExecutionLevel) Then dictTransmutationObserver.Add(oRR.ExecutionLevel, New Dictionary(Of Integer, List(Of clsParameterSetDetail)))
            If Not dictTransmutationObserver(oRR.ExecutionLevel).ContainsKey(oRR.ID) Then
                Dim lstPSD As New List(Of clsParameterSetDetail)
                dictTransmutationObserver(oRR.ExecutionLevel).Add(oRR.ID, lstPSD)
            End If
            dictTransmutationObserver(oRR.ExecutionLevel)(oRR.ID).Add(oPSDBase)
            If Not lstTransmutationObserverHelper.Contains(oRR) Then Me.lstTransmutationObserverHelper.Add(oRR)
        End Sub

        Public Sub deregisterObserver(ByVal oRR As clsRulesResolver, ByVal oPSDBase As clsParameterSetDetail) Implements IRulesSubjectTransmutationRuleInterface.deregisterObserver
            ' Removes the row and prunes empty ID and level entries, so the dictionary never keeps
            ' empty lists. It also removes the resolver from the helper list, whether or not other
            ' rows are still registered under it.
            If dictTransmutationObserver.ContainsKey(oRR.ExecutionLevel) AndAlso _
                dictTransmutationObserver(oRR.ExecutionLevel).ContainsKey(oRR.ID) AndAlso _
                dictTransmutationObserver(oRR.ExecutionLevel)(oRR.ID).Contains(oPSDBase) Then
                dictTransmutationObserver(oRR.ExecutionLevel)(oRR.ID).Remove(oPSDBase)
                If dictTransmutationObserver(oRR.ExecutionLevel)(oRR.ID).Count = 0 Then
                    dictTransmutationObserver(oRR.ExecutionLevel).Remove(oRR.ID)
                    If dictTransmutationObserver(oRR.ExecutionLevel).Count = 0 Then
                        dictTransmutationObserver.Remove(oRR.ExecutionLevel)
                    End If
                End If
            End If
            If lstTransmutationObserverHelper.Contains(oRR) Then lstTransmutationObserverHelper.Remove(oRR)
        End Sub

        ''' <summary>
        ''' Fired by the PC value setters when a stored value changes. For each resolver in the
        ''' helper list, every row registered under its level and ID is asked to re-solve that rule
        ''' against this row.
        ''' </summary>
        Public Sub notifyTransmutationRulesObserver() Implements IRulesSubjectTransmutationRuleInterface.notifyObserver
            Dim oPSDBase As clsParameterSetDetail = Me
            If Me.lstTransmutationObserverHelper IsNot Nothing Then
                For Each oRR As clsRulesResolver In Me.lstTransmutationObserverHelper
                    If dictTransmutationObserver.ContainsKey(oRR.ExecutionLevel) AndAlso dictTransmutationObserver(oRR.ExecutionLevel).ContainsKey(oRR.ID) Then
                        For Each oPSetDetObserver As clsParameterSetDetail In dictTransmutationObserver(oRR.ExecutionLevel)(oRR.ID)
                            oPSetDetObserver.updateTransmutationRules(oRR, oPSDBase)
                        Next
                    End If
                Next
            End If
        End Sub
#End Region

#Region "Observerpattern via IRulesSubjectGuiTransmutationRuleInterface (ObserverGUIOneToN)"
        ''' <summary>
        ''' GUI elements that receive this row after its transmutation results change.
        ''' </summary>
        Private lstTransmutationRulesObserverGUI As New List(Of Garrovik.CBCommunicationDataElement.IRulesObserverGuiTransmutationRuleInterface)
        Public Sub registerTransmutationRulesGUIObserver(ByVal oObserverGUIElement As IRulesObserverGuiTransmutationRuleInterface) Implements IRulesSubjectGuiTransmutationRuleInterface.registerObserver
            ' Removing first keeps each GUI element listed once.
            Me.deregisterTransmutationRulesGUIObserver(oObserverGUIElement)
            Me.lstTransmutationRulesObserverGUI.Add(oObserverGUIElement)
        End Sub
        Public Sub deregisterTransmutationRulesGUIObserver(ByVal oObserverGUIElement As IRulesObserverGuiTransmutationRuleInterface) Implements IRulesSubjectGuiTransmutationRuleInterface.deregisterObserver
            If Me.lstTransmutationRulesObserverGUI.Contains(oObserverGUIElement) Then Me.lstTransmutationRulesObserverGUI.Remove(oObserverGUIElement)
        End Sub
        ''' <summary>
        ''' Only rows marked as base elements store transmutation results; updateTransmutationRules
        ''' does nothing for other rows.
        ''' </summary>
        Private _IsTransmutationRulesBaseElement As Boolean = False
        Public Property IsTransmutationRulesBaseElement As Boolean
            Get
                Return Me._IsTransmutationRulesBaseElement
            End Get
            Set(value As Boolean)
                Me._IsTransmutationRulesBaseElement = value
            End Set
        End Property
        ''' <summary>
        ''' Hands this row to each non-null GUI observer, so they can read TransmutationResults.
        ''' </summary>
        Public Sub notifyObserver() Implements IRulesSubjectGuiTransmutationRuleInterface.notifyObserver
            For Each oTransmutationRulesObserverGUI As Garrovik.CBCommunicationDataElement.IRulesObserverGuiTransmutationRuleInterface In Me.lstTransmutationRulesObserverGUI
                If oTransmutationRulesObserverGUI IsNot Nothing Then oTransmutationRulesObserverGUI.update(Me)
            Next
        End Sub
#End Region

#Region "ObserverPattern IRulesObserver"
        ''' <summary>
        ''' Maps execution level to rule ID to the rows that observe this row for that rule. It is
        ''' filled by registerObserver(oRR, oPSDBase).
        ''' </summary>
        Private dictTransmutationObserver As New Dictionary(Of Integer, Dictionary(Of Integer, List(Of clsParameterSetDetail)))
        Private lstTransmutationObserverHelper As New List(Of clsRulesResolver)
        ''' <summary>
        ''' Results kept per execution level and rule ID. TransmutationResults below keeps the same
        ''' strings by rule ID only, so the latest solve for an ID replaces the earlier one whatever
        ''' its level.
        ''' </summary>
        Public Property TransmutationResultsExecutionLevel As New Dictionary(Of Integer, Dictionary(Of Integer, String)) Implements IRulesObserverTransmutationRuleInterface.TransmutationResultsExecutionLevel
        Public Property TransmutationResults As New Dictionary(Of Integer, String) Implements IRulesSubjectGuiTransmutationRuleInterface.TransmutationResults
        Public Sub updateTransmutationRules(oRR As clsRulesResolver, oPSDetElement As clsParameterSetDetail) Implements IRulesObserverTransmutationRuleInterface.update
            ' Acts only on base elements and executable resolvers. The old result is removed
            ' before Add, because Dictionary.Add throws on an existing key. For example, rule ID 7
            ' at level 2 refreshes entry [2][7] and entry [7], then notifies GUI observers.
            If Me.IsTransmutationRulesBaseElement AndAlso oRR.IsExecutable Then
                If Not Me.TransmutationResultsExecutionLevel.ContainsKey(oRR.ExecutionLevel) Then Me.TransmutationResultsExecutionLevel.Add(oRR.ExecutionLevel, New Dictionary(Of Integer, String))
                If Me.TransmutationResultsExecutionLevel(oRR.ExecutionLevel).ContainsKey(oRR.ID) Then Me.TransmutationResultsExecutionLevel(oRR.ExecutionLevel).Remove(oRR.ID)

                Dim strSolutionString As String = oRR.solveString(oPSDetElement)

                Me.TransmutationResultsExecutionLevel(oRR.ExecutionLevel).Add(oRR.ID, strSolutionString)

                If Me.TransmutationResults.ContainsKey(oRR.ID) Then
                    Me.TransmutationResults.Remove(oRR.ID)
                End If
                Me.TransmutationResults.Add(oRR.ID, strSolutionString)

                Me.notifyObserver()
            End If
        End Sub

#End Region


#Region "Observerpattern via IRulesSubject1toNInterface (OneToN)"
        ''' <summary>
        ''' Maps each firmware generic parameter to the resolvers that decide its visibility at this
        ''' row's indices.
        ''' </summary>
        Private dictVisibilityRulesObserver As New Dictionary(Of clsFirmwareParameterGeneric, List(Of clsRulesResolver))
        ''' <summary>
        ''' Rows whose visibility rules are re-evaluated when this row's PC value changes.
        ''' </summary>
        Private lstVisibilityObserver As New List(Of clsParameterSetDetail)

        Public Sub registerVisibilityRulesObserver(ByVal oFWGen As clsFirmwareParameterGeneric, ByVal oRR As clsRulesResolver)
            ' Removing first keeps a resolver listed once per generic parameter.
            Me.deregisterVisibilityRulesObserver(oFWGen, oRR)
            If Not Me.dictVisibilityRulesObserver.ContainsKey(oFWGen) Then Me.dictVisibilityRulesObserver.Add(oFWGen, New List(Of clsRulesResolver))
            Me.dictVisibilityRulesObserver(oFWGen).Add(oRR)
        End Sub

        Public Sub deregisterVisibilityRulesObserver(ByVal oFWGen As clsFirmwareParameterGeneric, ByVal oRR As clsRulesResolver)
            ' Drops the generic parameter's entry when its last resolver is removed.
            If Me.dictVisibilityRulesObserver.ContainsKey(oFWGen) Then
                If Me.dictVisibilityRulesObserver(oFWGen).Contains(oRR) Then Me.dictVisibilityRulesObserver(oFWGen).Remove(oRR)
                If Me.dictVisibilityRulesObserver(oFWGen).Count = 0 Then
                    Me.dictVisibilityRulesObserver.Remove(oFWGen)
                End If
            End If
        End Sub

        'Registration on ParameterSetDetail
        Public Sub registerVisibilityRulesObserver(ByVal oPSDBase As clsParameterSetDetail)
            ' Removing first keeps each row listed once.
            Me.deregisterVisibilityRulesObserver(oPSDBase)
            Me.lstVisibilityObserver.Add(oPSDBase)
        End Sub

        Public Sub deregisterVisibilityRulesObserver(ByVal oPSDBase As clsParameterSetDetail)
            If Me.lstVisibilityObserver.Contains(oPSDBase) Then Me.lstVisibilityObserver.Remove(oPSDBase)
        End Sub

        Public Sub notifyVisibilityRulesObserver()
            ' Runs from notifyRulesObserver after a PC change. Each registered row re-evaluates
            ' its own rules with this row as the input.
            If Not Me.lstVisibilityObserver Is Nothing AndAlso Me.lstVisibilityObserver.Count > 0 Then
                Dim oPSDBase As clsParameterSetDetail = Me
                For Each oPSetDetObserver As clsParameterSetDetail In Me.lstVisibilityObserver
                    oPSetDetObserver.updateVisibilityRules(oPSDBase)
                Next
            End If
        End Sub

        'Delivers FirmwareParameterGeneric with registered rules
        Public Sub updateVisibilityRules(ByVal oPSDetElement As clsParameterSetDetail)
            ' Every non-null resolver writes a state in list order. An executable resolver gives
            ' solveBoolean of the source row, and a non-executable one gives visible. The state is
            ' written at this row's indices, not the source's.
            Dim bVisible As Boolean = True

            For Each kvItem As KeyValuePair(Of clsFirmwareParameterGeneric, List(Of clsRulesResolver)) In Me.dictVisibilityRulesObserver
                Dim oFWGen As clsFirmwareParameterGeneric = kvItem.Key

                'This FirmwareParameterGeneric could be marked as invisible by 
                For Each oRR As clsRulesResolver In kvItem.Value
                    If oRR IsNot Nothing Then
                        If oRR.IsExecutable Then
                            bVisible = oRR.solveBoolean(oPSDetElement)
                        Else
                            bVisible = True
                        End If

                        Dim intIndex As Integer = Me.ArrayIndex
                        Dim intIndex_X As Integer = Me.ArrayIndex_X
                        Dim intIndex_Y As Integer = Me.ArrayIndex_Y

                        ' Zero X or Y indices are sent as 1. For example, indices 3/0/0 set
                        ' visibility at 3/1/1, while 3/2/0 becomes 3/2/1.
                        If intIndex_X = 0 Then intIndex_X = 1
                        If intIndex_Y = 0 Then intIndex_Y = 1
                        oFWGen.setVisibleState(bVisible, intIndex, intIndex_X, intIndex_Y)
                    End If
                Next

            Next

        End Sub

#End Region

#Region "ObserverPattern IRulesSubjectInterface"
        Public Sub registerRulesObserver(ByVal o As clsRulesResolver) Implements IRulesSubjectInterface.registerObserver
            'Fehlerhandling, siehe Java Beispiel
            Me.deregisterRulesObserver(o)
            Me.lstRulesObserver.Add(o)
        End Sub

        Public Sub deregisterRulesObserver(ByVal o As clsRulesResolver) Implements IRulesSubjectInterface.deregisterObserver
            Dim intIndex As Integer = lstRulesObserver.IndexOf(o)
            If intIndex >= 0 Then
                Me.lstRulesObserver.Remove(o)
            End If
        End Sub

        Public Function notifyRulesObserver(ByVal oDirection As Garrovik.GUICommunication.enNotifyDirection) As List(Of clsRulesResolver) Implements IRulesSubjectInterface.notifyObserver
            Dim bSuccess As Boolean = True
            notifyRulesObserver = New List(Of clsRulesResolver)
            Dim oRR As clsRulesResolver

            'Bei Relationtype = Eins zu Eins müssen beide Seiten refresh
            'Bei Relationtype = nur eine Seite refresh
            'Bei DBType = nur der Text in der DB refresh
            For intCount As Integer = 0 To lstRulesObserver.Count - 1
                oRR = lstRulesObserver.Item(intCount)
                'Wenn FWValueChanged Variable aus Parameterset ändert -> Change Rule ausführen. PC Value Changed wenn Parameter aus PC Parameterset geändert wurde
                'aber wimmer die gleiche Function aufrufen.
                Select Case oDirection
                    Case Garrovik.GUICommunication.enNotifyDirection.PC_VALUE_CHANGED
                        If oRR.MappingTypeEnum = enRulesDirection.PC_PC Then
                            bSuccess = oRR.update(oDirection, Me)
                        Else
                            bSuccess = True
                        End If
                    Case Garrovik.GUICommunication.enNotifyDirection.FW_VALUE_CHANGED
                        If oRR.MappingTypeEnum = enRulesDirection.FW_FW Then
                            bSuccess = oRR.update(oDirection, Me)
                        Else
                            bSuccess = True
                        End If
                End Select
                'Bei Fehlern
                If Not bSuccess Then
                    notifyRulesObserver.Add(oRR)
                End If
            Next
            ' Only a PC change goes on to visibility rules, and only after all rule resolvers have
            ' run.
            Select Case oDirection
                Case Garrovik.GUICommunication.enNotifyDirection.PC_VALUE_CHANGED
                    notifyVisibilityRulesObserver()

            End Select

        End Function

#End Region

        Public Function toXML() As String Implements ISerializationInterface.toXML
            ' Serialization is delegated to clsXmlHelper, with the fixed option flags shown.
            Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
        End Function

        Public Sub setPrimaryKey(ByVal intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
            ' Writes the key directly, bypassing the ID setter's -1 check, and then marks the row
            ' as NotChanged. This suits a row whose insert has just been stored.
            Me.intID = intNewID
            ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
        End Sub

        Public Property ChangeLog As IChangeLogInterface.enChangeLog
            Get
                Return oChangeLog
            End Get
            Set(ByVal value As IChangeLogInterface.enChangeLog)
                ' A value change is always passed up to the parent set, so setting it before
                ' setParameterSet fails.
                If value = IChangeLogInterface.enChangeLog.ChangedValue Then
                    oParameterSet.ChangeLog = IChangeLogInterface.enChangeLog.ChangedValue
                End If
                ' A new row stays NewEntry when a value change arrives, so it is still treated as
                ' an insert, although the parent is still marked changed. NotChanged and NewEntry
                ' themselves are always stored.
                If value = IChangeLogInterface.enChangeLog.ChangedValue And ChangeLog = IChangeLogInterface.enChangeLog.NewEntry Then
                    'Geht nicht von Neu auf geändert
                Else
                    oChangeLog = value
                End If
            End Set
        End Property


        Public Overrides Function ToString() As String
            Dim strType As String = "-"
            Dim strPCParamName As String = "-"
            ' Type and PC name are only read for mappings with a PC side; others show "-". The
            ' indices appear as "a/b/c".
            If MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE Or MappingTypeEnum = enPCFWRelationtype.EINS_ZU_EINS Then
                strType = PCValueType.ToString
                strPCParamName = PCParameterCommon.ParameterName
            End If
            Return String.Format("FWParamSetDetail: {0} [{1}] Typ: {2} ID PC/FW: {3} / {4} - [{5}] - MappingType: {6}", intID, strPCParamName, strType, Me.FK_Parameter_defID, Me.FK_F_ParameterID, ArrayIndex & "/" & ArrayIndex_X & "/" & ArrayIndex_Y, Me.MappingTypeEnum.ToString)
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone is a shallow copy. The observer lists, rule dictionaries, parent set
            ' and generic parameter references are shared with the original, so registering on the
            ' clone also changes the original. The nullable value fields and indices are copied.
            Return MemberwiseClone()
        End Function

    End Class

End Namespace
