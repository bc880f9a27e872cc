' Holds one stored mapping between a PC parameter and a firmware parameter, and turns its formula,
' argument list, power-of-two scaling and multiplier into an arithmetic expression string for a
' subclass to evaluate. parseFormula replaces each "?" in the formula with a value read through
' getFWValueResolved or getPCValueResolved. parseScaling and parseMultiplier then append a "*" or
' "/" term chosen by direction. Every property and parse step goes through o, which starts as Me
' but can be switched to another build of the same mapping held in clsBuildListHelper. The build
' list must therefore exist before a build is selected or toXML runs. MappingType and
' MappingTypeEnum keep each other in step.
Imports Garrovik.ObjectData
Imports Garrovik.Logging
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging

Namespace ObjectData

    <Serializable()>
    <clsClassDescriptorAttribut(enTableNames.PCFWMapping)>
    Public MustInherit Class clsPCFWCalculator
        Implements ISerializationInterface, IBuildNr
        Protected intID As Integer
        Protected strFormula As String
        Protected strFormulaResolved As String
        ''' <summary>
        ''' Exponent n of a power of two; parseScaling writes it as (2^n), so 3 scales by 8.
        ''' </summary>
        Protected decScaling As Nullable(Of Decimal)
        ''' <summary>
        ''' Plain factor used by parseMultiplier; a null or zero value makes hasMultiplier false.
        ''' </summary>
        Protected decMultiplier As Nullable(Of Decimal)
        ''' <summary>
        ''' The arguments belong to this instance, not to the active build: ArgumentList,
        ''' addArgument and parseFormula use lstArguments directly, not through o.
        ''' </summary>
        Protected lstArguments As New List(Of clsPCFWMappingArguments)
        Protected intFK_Parameter_extID As Integer
        Protected intFK_F_ParameterID As Integer
        Protected intFK_FirmwareID As Integer
        ''' <summary>
        ''' Position of the "?" found last in parseFormula, or -1 when no mark remains.
        ''' </summary>
        Protected intArgPos As Integer
        ''' <summary>
        ''' Set from each argument in the direction-mapped branch of parseFormula, so it ends
        ''' holding the last argument's ID.
        ''' </summary>
        Protected intArgID As Integer
        ''' <summary>
        ''' Numeric code 1 to 4, or -1, mirrored by enMappingType; set both through the properties
        ''' so that they stay in step.
        ''' </summary>
        Protected intMappingType As Integer
        Protected enMappingType As enCalcDirection
        ''' <summary>
        ''' Prefix put before the exponent, giving text such as (2^3).
        ''' </summary>
        Protected Const strScaling As String = "2^"
        Protected Const strMultiplier As String = ""
        ''' <summary>
        ''' Operator chosen last by parseScaling or parseMultiplier; each call sets it on the active
        ''' object before building its string.
        ''' </summary>
        Protected strArithmeticalOperator As String = "*"

#Region "IBuildNr impl"
        ''' <summary>
        ''' Build chosen by setActiveBaseObject or setActiveBaseObjectLastBuildNr; it is assigned to
        ''' o at the same time.
        ''' </summary>
        Protected oActualBuildObject As clsPCFWCalculator
        Protected oBuildNrListHelper As clsBuildListHelper
        Protected intBuildNr As Integer = 0
#End Region '"IBuildNr"
        ''' <summary>
        ''' Target of every property read and write. It starts as this instance; after a build is
        ''' selected, all properties and parse methods act on that build's fields instead.
        ''' </summary>
        Protected o As clsPCFWCalculator = Me

        Public MustOverride Function calculate(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, Optional ByVal intIndex As Integer = 1, Optional ByVal intArrayIndex_X As Integer = 1, Optional ByVal intArrayIndex_Y As Integer = 1, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
        Public MustOverride Function calculateFormula(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, Optional ByVal intIndex As Integer = 1, Optional ByVal intArrayIndex_X As Integer = 1, Optional ByVal intArrayIndex_Y As Integer = 1, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
        Public MustOverride Function calculateScaling(strValue As String, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
        Public MustOverride Function calculateMultiplier(strValue As String, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String

        Public Sub New()
        End Sub

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.PCFWMapping, True)>
        Public Property ID() As Integer Implements IBuildNr.ID
            Get
                Return o.intID
            End Get
            Set(ByVal value As Integer)
                o.intID = value
            End Set
        End Property

        <clsFieldDescriptor("Formular", GetType(String), "", False, enTableNames.PCFWMapping, False)>
        Public Property Formula() As String
            Get
                Return o.strFormula
            End Get
            Set(ByVal value As String)
                o.strFormula = value
            End Set
        End Property

        ''' <summary>
        ''' parseFormula writes the same field, so this reads the last resolved formula of the
        ''' active object.
        ''' </summary>
        Protected Property FormulaResolved() As String
            Get
                Return o.strFormulaResolved
            End Get
            Set(value As String)
                o.strFormulaResolved = value
            End Set
        End Property

        ''' <summary>
        ''' Null and zero both count as no scaling, so calculate skips the step. parseScaling itself
        ''' only checks for a value, and a zero there gives a factor of 2^0 = 1.
        ''' </summary>
        Public Function hasScaling() As Boolean
            Return o.decScaling.HasValue AndAlso o.decScaling.Value <> 0
        End Function

        <clsFieldDescriptor("Scaling", GetType(Decimal), Nothing, False, enTableNames.PCFWMapping, False)>
        Public Property Scaling() As Nullable(Of Decimal)
            Get
                Return If(o.decScaling.HasValue, o.decScaling, Nothing)
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                o.decScaling = value
            End Set
        End Property

        Public Function hasMultiplier() As Boolean
            Return o.decMultiplier.HasValue AndAlso o.decMultiplier.Value <> 0
        End Function

        <clsFieldDescriptor("Multiplier", GetType(Decimal), Nothing, False, enTableNames.PCFWMapping, False)>
        Public Property Multiplier() As Nullable(Of Decimal)
            Get
                Return If(o.decMultiplier.HasValue, o.decMultiplier, Nothing)
            End Get
            Set(ByVal value As Nullable(Of Decimal))
                o.decMultiplier = value
            End Set
        End Property

        <clsFieldDescriptor("FK_Parameter_extID", GetType(Integer), -1, False, enTableNames.PCFWMapping, True)>
        Public Property FK_PCParameter_extID() As Integer
            Get
                Return o.intFK_Parameter_extID
            End Get
            Set(ByVal value As Integer)
                o.intFK_Parameter_extID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_F_ParameterID", GetType(Integer), -1, False, enTableNames.PCFWMapping, True)>
        Public Property FK_FWParameterID() As Integer
            Get
                Return o.intFK_F_ParameterID
            End Get
            Set(ByVal value As Integer)
                o.intFK_F_ParameterID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.PCFWMapping, True)>
        Public Property FK_FirmwareID() As Integer
            Get
                Return o.intFK_FirmwareID
            End Get
            Set(ByVal value As Integer)
                o.intFK_FirmwareID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_PC_FW_Mapping_TypeID", GetType(Integer), -1, False, enTableNames.PCFWMapping, True)>
        Public Property MappingType() As Integer
            Get
                Return o.intMappingType
            End Get
            Set(ByVal value As Integer)
                ' Setting a code updates the enum, whose setter calls back here; the inequality
                ' guards stop that exchange after one round. Example: 2 sets the enum to
                ' PC_FROM_FW_PARAMETERS, whose setter finds MappingType already 2 and stops.
                o.intMappingType = value
                Select Case value
                    Case 1
                        If o.MappingTypeEnum <> enCalcDirection.ONE_TO_ONE Then
                            o.MappingTypeEnum = enCalcDirection.ONE_TO_ONE
                        End If
                    Case 2
                        If o.MappingTypeEnum <> enCalcDirection.PC_FROM_FW_PARAMETERS Then
                            o.MappingTypeEnum = enCalcDirection.PC_FROM_FW_PARAMETERS
                        End If
                    Case 3
                        If o.MappingTypeEnum <> enCalcDirection.FW_FROM_PC_PARAMETERS Then
                            o.MappingTypeEnum = enCalcDirection.FW_FROM_PC_PARAMETERS
                        End If
                    Case 4
                        If o.MappingTypeEnum <> enCalcDirection.RESERVED Then
                            o.MappingTypeEnum = enCalcDirection.RESERVED
                        End If
                    ' An unknown code such as 7 resets the enum to NOT_SPECIFIED unless the enum
                    ' already holds its default value, which is what Nothing means here. In that
                    ' case the enum setter rewrites the code to -1, so 7 is kept only when the
                    ' enum was at its default.
                    Case Else
                        If o.MappingTypeEnum <> Nothing Then
                            o.MappingTypeEnum = enCalcDirection.NOT_SPECIFIED
                        End If
                End Select
            End Set
        End Property

        Public Property MappingTypeEnum() As enCalcDirection
            Get
                Return o.enMappingType
            End Get
            Set(ByVal value As enCalcDirection)
                ' The field is stored first, so the MappingType setter called below finds the enum
                ' already matching and does not call back.
                o.enMappingType = value
                Select Case value
                    Case enCalcDirection.ONE_TO_ONE
                        If o.MappingType <> 1 Then
                            o.MappingType = 1
                        End If
                    Case enCalcDirection.PC_FROM_FW_PARAMETERS
                        If o.MappingType <> 2 Then
                            o.MappingType = 2
                        End If
                    Case enCalcDirection.FW_FROM_PC_PARAMETERS
                        If o.MappingType <> 3 Then
                            o.MappingType = 3
                        End If
                    Case enCalcDirection.RESERVED
                        If o.MappingType <> 4 Then
                            o.MappingType = 4
                        End If
                    ' NOT_SPECIFIED and any value outside the four named ones map to code -1.
                    Case Else
                        If o.MappingType <> -1 Then
                            o.MappingType = -1
                        End If
                End Select
            End Set
        End Property


        ''' <summary>
        ''' A Nothing or empty list sends parseFormula into its no-argument branch.
        ''' </summary>
        Public Property ArgumentList() As List(Of clsPCFWMappingArguments)
            Get
                Return Me.lstArguments
            End Get
            Set(ByVal value As List(Of clsPCFWMappingArguments))
                lstArguments = value
            End Set
        End Property

        ''' <summary>
        ''' The order of adding matters, because parseFormula pairs arguments with the "?" marks
        ''' from left to right.
        ''' </summary>
        Public Overridable Sub addArgument(ByVal oArg As clsPCFWMappingArguments)
            lstArguments.Add(oArg)
        End Sub

        ''' <summary>
        ''' Builds the text value op (2^n). The stored mapping direction wins over the call
        ''' direction; only a NOT_SPECIFIED or ONE_TO_ONE mapping looks at oCalcDirectionEnum.
        ''' Example with scaling 3 and value 10: PC_FROM_FW_PARAMETERS gives 10*(2^3) and
        ''' FW_FROM_PC_PARAMETERS gives 10/(2^3). A RESERVED mapping, a neutral mapping with a
        ''' neutral call direction, or a null scaling returns the value unchanged.
        ''' </summary>
        Public Overridable Function parseScaling(ByVal strValue As String, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
            Dim strFormula As String
            If o.decScaling.HasValue Then
                Select Case o.MappingTypeEnum
                    Case enCalcDirection.NOT_SPECIFIED, enCalcDirection.ONE_TO_ONE
                        Select Case oCalcDirectionEnum
                            Case enCalcDirection.PC_FROM_FW_PARAMETERS
                                o.strArithmeticalOperator = getScaleOperator(o.decScaling.ToString, oCalcDirectionEnum)
                            Case enCalcDirection.FW_FROM_PC_PARAMETERS
                                o.strArithmeticalOperator = getScaleOperator(o.decScaling.ToString, oCalcDirectionEnum)
                            Case Else 'Keine Umrechnung
                                Return strValue
                        End Select
                    Case enCalcDirection.FW_FROM_PC_PARAMETERS
                        o.strArithmeticalOperator = getScaleOperator(o.decScaling.ToString, enCalcDirection.FW_FROM_PC_PARAMETERS)
                    Case enCalcDirection.PC_FROM_FW_PARAMETERS
                        o.strArithmeticalOperator = getScaleOperator(o.decScaling.ToString, enCalcDirection.PC_FROM_FW_PARAMETERS)
                    Case Else
                        Return strValue
                End Select
                ' Decimal.ToString follows the current culture, so a fractional exponent is
                ' written with that culture's decimal separator.
                strFormula = strValue & o.strArithmeticalOperator & "(" & strScaling & o.decScaling.ToString & ")"
            Else
                strFormula = strValue
            End If
            Return strFormula
        End Function

        ''' <summary>
        ''' Multiplies for PC_FROM_FW_PARAMETERS and divides for FW_FROM_PC_PARAMETERS; any other
        ''' direction returns the strValue argument as the result.
        ''' </summary>
        Private Function getScaleOperator(strValue As String, ByVal oCalcDirectionEnum As enCalcDirection) As String
            Select Case oCalcDirectionEnum
                Case enCalcDirection.PC_FROM_FW_PARAMETERS
                    Return "*"
                Case enCalcDirection.FW_FROM_PC_PARAMETERS
                    Return "/"
                Case Else 'Keine Umrechnung
                    Return strValue
            End Select
        End Function

        ''' <summary>
        ''' Mirrors parseScaling with the operators reversed: the multiplier divides going PC from
        ''' FW and multiplies going FW from PC. Example with multiplier 4 and value 10:
        ''' PC_FROM_FW_PARAMETERS gives 10/4 and FW_FROM_PC_PARAMETERS gives 10*4. The same rules
        ''' apply as for scaling: the mapping direction wins, and neutral or RESERVED cases return
        ''' the value as is.
        ''' </summary>
        Public Overridable Function parseMultiplier(ByVal strValue As String, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
            If o.decMultiplier.HasValue Then
                Select Case o.MappingTypeEnum
                    Case enCalcDirection.NOT_SPECIFIED, enCalcDirection.ONE_TO_ONE
                        Select Case oCalcDirectionEnum
                            Case enCalcDirection.PC_FROM_FW_PARAMETERS
                                o.strArithmeticalOperator = "/"
                            Case enCalcDirection.FW_FROM_PC_PARAMETERS
                                o.strArithmeticalOperator = "*"
                            Case Else 'Keine Umrechnung
                                Return strValue
                        End Select
                    Case enCalcDirection.FW_FROM_PC_PARAMETERS
                        o.strArithmeticalOperator = "*"
                    Case enCalcDirection.PC_FROM_FW_PARAMETERS
                        o.strArithmeticalOperator = "/"
                    Case Else
                        Return strValue
                End Select
                Return strValue & o.strArithmeticalOperator & o.decMultiplier.ToString
            End If
            Return strValue
        End Function

        ''' <summary>
        ''' Resolves the stored formula of the active object.
        ''' </summary>
        Public Overridable Function parseFormula(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, ByVal intIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
            Return parseFormula(oFW, oParamSet, o.strFormula, intIndex, intArrayIndex_X, intArrayIndex_Y, oCalcDirectionEnum)
        End Function

        ''' <summary>
        ''' Returns the formula with each "?" replaced by a parameter value as text, and also leaves
        ''' the result in strFormulaResolved of the active object. With arguments, each argument's
        ''' ID names the parameter on the other side of the mapping. Without arguments, the
        ''' mapping's own two foreign keys are used and the formula text is not read.
        ''' </summary>
        Public Overridable Function parseFormula(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, ByVal strSourceFormula As String, ByVal intIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
            'String ermitteln
            'Auf "?" prüfen und auflösen
            Dim localstrFormula As String = strSourceFormula
            ' Cleared first because every branch builds the result by appending to it.
            o.strFormulaResolved = ""
            o.intArgPos = 0
            If lstArguments IsNot Nothing AndAlso lstArguments.Count > 0 Then 'Argumente vorhanden

                'Funktioniert nur, wenn die Formel die Parameter mit ?1, ?2 etc. bezieht
                'Postion des Parameters in der Formel leider nicht am Argument hinterlegt
                If o.intArgPos > -1 Then '? noch in Formel
                    ' Only the four listed mapping kinds resolve anything; a RESERVED mapping with
                    ' arguments returns an empty string.
                    Select Case o.MappingTypeEnum
                        ' Example with formula ?+?*2 and arguments reading 5 and 3: the first pass
                        ' copies nothing before the "?" and appends 5, the second appends "+" and
                        ' then 3, and the tail completes 5+3*2. The call direction picks the read.
                        ' ONE_TO_ONE or RESERVED as call direction appends nothing but still
                        ' consumes the "?", and NOT_SPECIFIED reports an error once for each
                        ' argument.
                        Case enCalcDirection.NOT_SPECIFIED, enCalcDirection.ONE_TO_ONE
                            ' In this branch each argument value replaces the next "?". Values
                            ' beyond the last "?" are appended one after another.
                            For Each oArg As clsPCFWMappingArguments In lstArguments
                                o.intArgPos = -1
                                o.intArgPos = localstrFormula.IndexOf("?")
                                If o.intArgPos > -1 Then
                                    o.strFormulaResolved &= localstrFormula.Substring(0, o.intArgPos)
                                    ' Drops the "?" along with the text before it, so the next
                                    ' IndexOf finds the following mark.
                                    localstrFormula = localstrFormula.Substring(o.intArgPos + 1)
                                End If
                                Select Case oCalcDirectionEnum
                                    Case enCalcDirection.PC_FROM_FW_PARAMETERS 'Berechnung von Formel aus parseScaling
                                        ' In this direction each argument ID is passed as the
                                        ' firmware parameter ID, together with this mapping's PC
                                        ' parameter ID.
                                        o.strFormulaResolved &= getFWValueResolved(oFW, oParamSet, intIndex, intArrayIndex_X, intArrayIndex_Y, o.FK_PCParameter_extID, oArg.ArgumentID)
                                    Case enCalcDirection.FW_FROM_PC_PARAMETERS 'Berechnung von Formel aus parseMultiplier
                                        ' Here each argument ID is passed as the PC parameter ID,
                                        ' together with this mapping's firmware parameter ID.
                                        o.strFormulaResolved &= getPCValueResolved(oFW, oParamSet, intIndex, intArrayIndex_X, intArrayIndex_Y, oArg.ArgumentID, o.FK_FWParameterID)
                                    Case enCalcDirection.NOT_SPECIFIED
                                        clsHandledExceptionReport.logLog(New clsLog(enLogType.ERROR, enLogStatus.Error, "Calculation definition error", "Direction for calculation not specified", True), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, "")
                                End Select
                            Next
                            ' The formula text after the last replaced "?" follows all argument
                            ' values.
                            o.strFormulaResolved &= localstrFormula
                        ' Uses the same left-to-right pairing, but the mapping's own direction
                        ' chooses the read and the call direction is ignored. Once no "?" is left,
                        ' the rest of the formula is appended and cleared, so any further
                        ' arguments add nothing.
                        Case enCalcDirection.FW_FROM_PC_PARAMETERS, enCalcDirection.PC_FROM_FW_PARAMETERS
                            For Each oArg As clsPCFWMappingArguments In lstArguments
                                o.intArgID = oArg.ArgumentID
                                o.intArgPos = -1
                                o.intArgPos = localstrFormula.IndexOf("?")

                                If o.intArgPos > -1 Then '? noch in Formel
                                    o.strFormulaResolved &= localstrFormula.Substring(0, o.intArgPos)
                                    ' Keeps the "?" at the front until the value has been
                                    ' appended; it is cut off further down.
                                    localstrFormula = localstrFormula.Substring(o.intArgPos, localstrFormula.Length - o.intArgPos)
                                    Select Case MappingTypeEnum
                                        Case enCalcDirection.PC_FROM_FW_PARAMETERS 'Berechnung von Formel aus parseScaling
                                            o.strFormulaResolved &= getFWValueResolved(oFW, oParamSet, intIndex, intArrayIndex_X, intArrayIndex_Y, o.FK_PCParameter_extID, oArg.ArgumentID)
                                        Case enCalcDirection.FW_FROM_PC_PARAMETERS 'Berechnung von Formel aus parseMultiplier
                                            o.strFormulaResolved &= getPCValueResolved(oFW, oParamSet, intIndex, intArrayIndex_X, intArrayIndex_Y, oArg.ArgumentID, o.FK_FWParameterID)
                                        Case enCalcDirection.NOT_SPECIFIED
                                            clsHandledExceptionReport.logLog(New clsLog(enLogType.ERROR, enLogStatus.Error, "Calculation definition error", "Direction for calculation not specified", True), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, "")
                                    End Select
                                    ' Removes the "?" that was kept above.
                                    localstrFormula = localstrFormula.Substring(1, localstrFormula.Length - 1)
                                Else
                                    o.strFormulaResolved &= localstrFormula
                                    localstrFormula = ""
                                End If
                            Next
                            o.strFormulaResolved &= localstrFormula
                    End Select
                End If
            Else 'Einfacher Parameterbezug
                ' Without arguments, only a NOT_SPECIFIED or ONE_TO_ONE mapping produces anything.
                ' The result is the single value read through both foreign keys, not the formula,
                ' and a NOT_SPECIFIED call direction returns the formula text unchanged. A mapping
                ' set to either direction returns an empty string.
                Select Case o.MappingTypeEnum
                    Case enCalcDirection.NOT_SPECIFIED, enCalcDirection.ONE_TO_ONE
                        Select Case oCalcDirectionEnum
                            Case enCalcDirection.PC_FROM_FW_PARAMETERS 'Berechnung von Formel aus parseScaling
                                o.strFormulaResolved &= getFWValueResolved(oFW, oParamSet, intIndex, intArrayIndex_X, intArrayIndex_Y, o.FK_PCParameter_extID, o.FK_FWParameterID)
                            Case enCalcDirection.FW_FROM_PC_PARAMETERS
                                o.strFormulaResolved &= getPCValueResolved(oFW, oParamSet, intIndex, intArrayIndex_X, intArrayIndex_Y, o.FK_PCParameter_extID, o.FK_FWParameterID)
                            Case enCalcDirection.NOT_SPECIFIED
                                o.strFormulaResolved = localstrFormula
                        End Select
                End Select
            End If
            Return o.strFormulaResolved
        End Function

#Region "IBuildNr Impl"
        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, True, enTableNames.PCFWMapping, False)>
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
            ' setBuildsList first.
            If oBuildNrListHelper Is Nothing Then oBuildNrListHelper = New clsBuildListHelper
            oBuildNrListHelper.addBuildToSL(oObject)
        End Sub

        Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
            ' Clearing, or removing below, does nothing while no helper exists.
            If oBuildNrListHelper IsNot Nothing Then oBuildNrListHelper.clearBuildsSL()
        End Sub

        Public Sub removeBuildFromSL(ByVal oObject As IBuildNr) Implements IBuildNr.removeBuildFromSL
            If oBuildNrListHelper IsNot Nothing Then oBuildNrListHelper.removeBuildFromSL(oObject)
        End Sub

        Public Sub setBuildsList(ByVal oSL As SortedList(Of Integer, IBuildNr)) Implements IBuildNr.setBuildsList
            ' Always replaces any existing helper, so builds added earlier through addBuildToSL
            ' are no longer reachable from this object.
            oBuildNrListHelper = New clsBuildListHelper
            oBuildNrListHelper.setBuildsList(oSL)
        End Sub

        ''' <summary>
        ''' Needs a helper from setBuildsList or addBuildToSL. After the swap, properties and parse
        ''' methods use the selected build's fields, while the argument list and the helper stay
        ''' those of this instance.
        ''' </summary>
        Private Sub setActiveBaseObject(intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
            oActualBuildObject = oBuildNrListHelper.getBuild(intBuildNr)
            o = oActualBuildObject
        End Sub

        Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
            oActualBuildObject = oBuildNrListHelper.getLastBuild
            o = oActualBuildObject
        End Sub

        ''' <summary>
        ''' Selecting the build is all that update does.
        ''' </summary>
        Public Sub update(ByVal intBuildNr As Integer) Implements IBuildNr.update
            setActiveBaseObject(intBuildNr)
        End Sub
#End Region '"IBuildNr Impl"

        ''' <summary>
        ''' Reads, as text, the firmware value of parameter intFWCommID linked to PC parameter
        ''' intPCextID in the given parameter set, at the position given by the three indices. For
        ''' an FWInterlock firmware, the PC parameter is looked up on the interlock endpoint, and
        ''' the passed set is replaced by the first set of the active collection.
        ''' </summary>
        Public Function getFWValueResolved(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, ByVal intArrayIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer, ByVal intPCextID As Integer, ByVal intFWCommID As Integer) As String
            Dim oPCParamGeneric As clsPCParameterGeneric = oFW.getPCParameterGenericHT(intPCextID, False, Nothing)
            If oFW.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                oPCParamGeneric = oFW.FWInterlockEndpoint.getPCParameterGenericHT(intPCextID, False, oFW)
                oParamSet = oFW.ActiveParameterSetCollection.ParameterSetList(0)
            End If
            Return CStr(oParamSet.getFWParamGenericHelperFromPC(oPCParamGeneric.PCParamCommon.ID, intFWCommID, False).getParametersetDetail(intArrayIndex, intArrayIndex_X, intArrayIndex_Y).FirmwareValue)
        End Function

        ''' <summary>
        ''' Counterpart of getFWValueResolved that returns the PC-side value as text. It makes the
        ''' same lookups, including the FWInterlock replacement, and calls getSafeReadIndices on the
        ''' PC parameter before reading the detail.
        ''' </summary>
        Private Function getPCValueResolved(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, ByVal intArrayIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer, ByVal intPCextID As Integer, ByVal intFWCommID As Integer) As String
            Dim oPCParamGeneric As clsPCParameterGeneric = oFW.getPCParameterGenericHT(intPCextID, False, Nothing)
            If oFW.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                oPCParamGeneric = oFW.FWInterlockEndpoint.getPCParameterGenericHT(intPCextID, False, oFW)
                oParamSet = oFW.ActiveParameterSetCollection.ParameterSetList(0)
            End If
            Dim oFWParamG As clsFirmwareParameterGeneric = oParamSet.getPCParamGenericHelperFromFW(intFWCommID, oPCParamGeneric.PCParamCommon.ID, False)
            oPCParamGeneric.getSafeReadIndices(intArrayIndex, intArrayIndex_X, intArrayIndex_Y)
            Return oFWParamG.getParametersetDetail(intArrayIndex, intArrayIndex_X, intArrayIndex_Y).getPCValueAsString(-1, False, 1D, False, True)
        End Function

        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim strXML As String = ""
            ' Serialises every build held by the helper, each with its own argument list, and
            ' joins them with no separator. The helper must exist, and this instance is written
            ' only if it is one of those builds.
            For Each oPCFWCalc As clsPCFWCalculator In oBuildNrListHelper.getBuildsList.Values
                Dim alArguments As New ArrayList
                If oPCFWCalc.lstArguments IsNot Nothing Then
                    alArguments.AddRange(oPCFWCalc.lstArguments.ToArray)
                End If
                strXML &= clsXmlHelper.getXmlStringFromObjectType(oPCFWCalc.GetType, oPCFWCalc, alArguments, Nothing, Nothing, False, True)
            Next
            Return strXML
        End Function

    End Class

End Namespace
