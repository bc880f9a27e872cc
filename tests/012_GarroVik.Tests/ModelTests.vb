Imports System.Threading
Imports GarroVik
Imports GarroVik.ObjectData
Imports GarroVik.DriveTest
Imports GarroVik.GUICommunication

''' <summary>Formulas, drive-test ranges and the session hub, each through the class the program uses.</summary>
Public Class ModelTests

    ''' <summary>
    ''' The direction is passed on every call here; the next test leaves it out and sets
    ''' MappingTypeEnum on the calculator instead.
    ''' </summary>
    <Fact>
    Public Sub CalculatorScalesAndMultipliesThroughTheFormulaEngine()
        Dim oCalc As New clsPCFWCalculatorFormulaEngine
        oCalc.Scaling = 2
        oCalc.Multiplier = 10
        ' PC from FW: value * 2^2, then / 10; FW from PC the other way round.
        Assert.Equal("12", oCalc.calculateScaling("3", enCalcDirection.PC_FROM_FW_PARAMETERS))
        ' The result is formatted with the current culture's decimal separator, so a comma is
        ' turned into a point before comparing; 12 / 10 then reads "1.2" under any culture.
        Assert.Equal("1.2", oCalc.calculateMultiplier("12", enCalcDirection.PC_FROM_FW_PARAMETERS).Replace(",", "."))
        Assert.Equal("120", oCalc.calculateMultiplier("12", enCalcDirection.FW_FROM_PC_PARAMETERS))
        ' A zero multiplier is not an exception: dividing by it gives the spreadsheet error text
        ' as the result string.
        oCalc.Multiplier = 0
        Assert.Equal("#DIV/0!", oCalc.calculateMultiplier("12", enCalcDirection.PC_FROM_FW_PARAMETERS))
    End Sub

    <Fact>
    Public Sub CalculatorWithAFixedMappingTypeScalesThatWay()
        ' With MappingTypeEnum set, calculateScaling takes its direction from the property: FW
        ' from PC divides by 2^2, so 12 / 4 = 3; after the switch, PC from FW multiplies, so 12 *
        ' 4 = 48.
        Dim oCalc As New clsPCFWCalculatorFormulaEngine With {.Scaling = 2, .MappingTypeEnum = enCalcDirection.FW_FROM_PC_PARAMETERS}
        Assert.Equal("3", oCalc.calculateScaling("12"))
        oCalc.MappingTypeEnum = enCalcDirection.PC_FROM_FW_PARAMETERS
        Assert.Equal("48", oCalc.calculateScaling("12"))
    End Sub

    <Fact>
    Public Sub BuildListGivesTheClosestBuildAtOrBelowTheRequest()
        ' Builds 1, 5 and 10 are registered; a request of 7 lies between 5 and 10 and yields 5,
        ' and a request of 12 lies past the last build and yields 10.
        Dim oList As New clsBuildListHelper
        For Each intBuild In {1, 5, 10}
            oList.addBuildToSL(New clsPCFWCalculatorFormulaEngine With {.BuildNr = intBuild})
        Next
        Assert.Equal(5, oList.getBuild(7).BuildNr)
        Assert.Equal(10, oList.getBuild(12).BuildNr)
        ' Below every build the first one is taken.
        Assert.Equal(1, oList.getBuild(0).BuildNr)
    End Sub

    <Fact>
    Public Sub FormulaEngineFollowsSpreadsheetRules()
        Dim oEngine = clsFormulaEngine.getInstance()
        ' Arguments are separated by semicolons, and MOD takes the sign of the divisor as a
        ' spreadsheet does: -5 mod 3 gives 1, not -2.
        Assert.Equal("1", oEngine.calcFormulaEngine("MOD(-5;3)"))
        ' Unary minus binds tighter than the power here, so -2^2 is (-2)^2 = 4 and not -4.
        Assert.Equal("4", oEngine.calcFormulaEngine("-2^2"))
        ' Function names are matched without regard to case (If, Mod); 7 mod 2 = 1 satisfies >= 1,
        ' so the first branch is taken.
        Assert.Equal("odd", oEngine.calcFormulaEngine("If(Mod(7;2)>=1;""odd"";""even"")"))
        ' 90000 seconds: Int(90000/86400) = 1 day, the remainder 3600 s gives Int(3600/3600) = 1
        ' hour, Text pads it to "01", and & joins the pieces into "1d 01:00".
        Assert.Equal("1d 01:00", oEngine.calcFormulaEngine("Int(90000/86400) & ""d "" & Text(Int(Mod(90000;86400)/3600);""00"") & "":00"""))
        ' Text comparison ignores case, so "a"="A" is true, and the boolean result comes back as
        ' the string "True".
        Assert.Equal("True", oEngine.calcFormulaEngine("AND(1<2;""a""=""A"")"))
        ' The branch not taken may hold an error.
        Assert.Equal("1", oEngine.calcFormulaEngine("IF(TRUE;1;1/0)"))
        ' The division by zero is returned as error text, not raised.
        Assert.Equal("#DIV/0!", oEngine.calcFormulaEngine("IF(FALSE;1;1/0)"))
        ' An unknown function name gives #NAME? instead of failing.
        Assert.Equal("#NAME?", oEngine.calcFormulaEngine("FOO(1)"))
        ' A formula that cannot be parsed, such as one ending in an operator, yields Nothing
        ' rather than an error string.
        Assert.Null(oEngine.calcFormulaEngine("1+"))
    End Sub

    <Fact>
    Public Sub MeasurementIsCheckedAgainstTheInterpolatedOptimalRange()
        Dim oMeasurement As New clsDriveTestMeasurement(New clsDriveTestParameter With {.ID = 5, .ParameterName = "Current", .ShortName = "I", .Unit = "A"})
        Dim UP = clsDriveTestMeasurement.enAutoMoveCurrentDirection.UP
        ' Two optimal ranges for UP: limits 3..5 at position 2000 and 1..3 at position 0; they are
        ' added out of position order, and the lookup still interpolates between them.
        oMeasurement.RangeCollection.Add(New clsDriveTestRange(1, 5, clsDriveTestRange.enRangeType.OPTIMALRANGE, UP, 2000, 3, 5))
        oMeasurement.RangeCollection.Add(New clsDriveTestRange(1, 5, clsDriveTestRange.enRangeType.OPTIMALRANGE, UP, 0, 1, 3))
        Dim oDir As clsDriveTestRangeCollection.enOutOfToleranceDir
        Dim oRange As clsDriveTestRange = Nothing
        ' Position 1000 is halfway from 0 to 2000, so the limits become 1 + (3 - 1) / 2 = 2 and 3
        ' + (5 - 3) / 2 = 4; 3.5 lies inside, and the interpolated range comes back through
        ' oRange.
        Assert.False(oMeasurement.isOptRangeLimitExceeded(UP, 1000, 3.5, oRange, oDir))
        Assert.Equal(2.0, oRange.MinRange)
        Assert.Equal(4.0, oRange.MaxRange)
        ' This overload leaves out the range; 4.5 is above the interpolated maximum of 4.
        Assert.True(oMeasurement.isOptRangeLimitExceeded(UP, 1000, 4.5, oDir))
        Assert.Equal(clsDriveTestRangeCollection.enOutOfToleranceDir.ABOVE, oDir)
        ' Position 3000 lies beyond the last range; 2 is under that range's minimum of 3, so BELOW
        ' is expected.
        Assert.True(oMeasurement.isOptRangeLimitExceeded(UP, 3000, 2, oDir))
        Assert.Equal(clsDriveTestRangeCollection.enOutOfToleranceDir.BELOW, oDir)
        ' Without ranges for the direction nothing is exceeded.
        Assert.False(oMeasurement.isOptRangeLimitExceeded(clsDriveTestMeasurement.enAutoMoveCurrentDirection.DOWN, 1000, 99, oDir))
        ' The direction output is reset to NONE rather than keeping BELOW from the previous call.
        Assert.Equal(clsDriveTestRangeCollection.enOutOfToleranceDir.NONE, oDir)
        ' Statistics keep the first value per time stamp, in every direction and in total.
        Assert.True(oMeasurement.addStatistics(UP, 10, 1.5))
        ' A second value at time stamp 10 is refused, and addStatistics returns False for it.
        Assert.False(oMeasurement.addStatistics(UP, 10, 9))
        Assert.Equal(1.5, oMeasurement.StatisticalMeasurementSDictAll(10))
        ' The UP dictionary also holds a single entry, so the refused value was not stored per
        ' direction either.
        Assert.Equal(1, oMeasurement.StatisticalMeasurementSDictUp.Count)
    End Sub

    <Fact>
    Public Sub SessionSwitchesControlboxCustomerAndSecurityRoleAndTellsTheGui()
        Dim oSession As New clsSessionData()
        Dim oCB As New clsControlbox With {.ID = 4}
        oSession.ControlboxList = New List(Of clsControlbox) From {New clsControlbox With {.ID = 3}, oCB}
        oSession.Customers = New List(Of clsCustomer) From {New clsCustomer With {.ID = 2, .CustomerKey = "K-2"}}
        ' The role's stored password is the MD5 hash of "secret", so only the matching pass phrase
        ' selects role 9.
        oSession.SecurityRoles = New List(Of clsSecurityrole) From {New clsSecurityrole With {.ID = 9, .UserPwd = GarroVik.Tools2.Utilities.clsCryptor.getMD5Hash("secret")}}
        Dim oUpdates As New List(Of clsDisplayUpdateInfo)
        Dim oSignal As New ManualResetEvent(False)
        ' The update delegate can run on another thread, so the list is locked and the event
        ' signals when an update has arrived.
        oSession.addGUIDisplayUpdateInfoDelegate(Sub(oInfo)
                                                     SyncLock oUpdates
                                                         oUpdates.Add(oInfo)
                                                     End SyncLock
                                                     oSignal.Set()
                                                 End Sub)

        Assert.True(oSession.setControlbox(4))
        Assert.Same(oCB, oSession.getControlbox())
        ' The test waits up to five seconds for the GUI update that the control box switch sends.
        Assert.True(oSignal.WaitOne(5000))
        ' No control box has ID 5, so the switch is refused.
        Assert.False(oSession.setControlbox(5))
        Assert.True(oSession.setCustomerFromCustomerKey("K-2"))
        Assert.Equal(2, oSession.Customer.ID)
        Assert.False(oSession.setSecurityRoleFromPassPhrase("wrong"))
        Assert.True(oSession.setSecurityRoleFromPassPhrase("secret"))
        Assert.Equal(9, oSession.SecurityRole.ID)
    End Sub

    <Fact>
    Public Sub SessionWithoutControlboxReportsRevisionZero()
        ' A fresh session has no control box; the revision property then gives "0.0.0" instead of
        ' failing.
        Assert.Equal("0.0.0", New clsSessionData().RevisionOfActiveFWRevision)
    End Sub

    <Fact>
    Public Sub ClonedParameterSetKeepsItsOwnMetadata()
        Dim oPS As New clsParameterSet
        oPS.Metadata.MetadataList = New List(Of clsMetadataElement) From {New clsMetadataElement With {.MetadataTypeEn = enMetadataType.USER}}
        Dim oClone = CType(oPS.Clone(), clsParameterSet)
        ' Only the clone's metadata is cleared; if Clone shared the metadata list, the original
        ' would lose its USER element too.
        oClone.Metadata.clearAllMetadata()
        Assert.Equal(1, oPS.Metadata.MetadataList.Count)
        Assert.NotNull(oPS.Metadata.getMetadataElementHT(enMetadataType.USER))
    End Sub

    <Fact>
    Public Sub GroupWithoutMappedParameterIsHidden()
        Dim oGroup As New clsPCParameterGroup
        oGroup.addPCParameterCommon(New clsPCParamCommon(5, "Speed"))
        ' The group holds parameter 5, but the new firmware maps no parameter to it, so the group
        ' reports nothing visible.
        Assert.False(oGroup.isAnyParameterVisible(New clsFirmware, Nothing))
    End Sub

    <Fact>
    Public Sub ParameterKeepsItsNameAfterItIsWrittenToXml()
        Dim oParam As New clsPCParamCommon(5, "Speed") With {.SessionData = New clsSessionData()}
        ' Writing to XML must not change the name that ToString gives back afterwards.
        oParam.toXML()
        Assert.Equal("Speed", oParam.ToString())
    End Sub

    <Fact>
    Public Sub CustomerRoleDecidesTheDeviceTypeExclusion()
        Dim oSession As New clsSessionData()
        oSession.ControlboxList = New List(Of clsControlbox) From {New clsControlbox With {.ID = 4}}
        oSession.SecurityRoles = New List(Of clsSecurityrole) From {New clsSecurityrole With {.ID = 3}, New clsSecurityrole With {.ID = 7}}
        ' The session's own role is 3, but visibility is judged by the role of the customer passed
        ' in.
        oSession.SecurityRole = oSession.SecurityRoles(0)
        ' Role 7 sees the parameter on every device type, role 3 only on type 99.
        Dim oParam As New clsPCParamCommon(5, "Speed") With {.SessionData = oSession, .SecVisible = "3,7", .CBType_Visible = "99", .CBType_SecRolesExclude = "7"}
        ' Role 7 is listed in CBType_SecRolesExclude, so the type-99 restriction does not apply to
        ' it; role 3 is bound by that restriction, and session control box 4 is created without a
        ' type being set.
        Assert.True(oParam.isParameterFWIndependentVisible4Customer(New clsCustomer With {.FK_SecurityRoleID = 7}))
        Assert.False(oParam.isParameterFWIndependentVisible4Customer(New clsCustomer With {.FK_SecurityRoleID = 3}))
    End Sub

    <Fact>
    Public Sub UnitExponentsBecomeSuperscripts()
        ' Both the thread culture and the Shared flag are restored in Finally, so a failed assert
        ' does not leak either state into other tests.
        Dim oCulture = Thread.CurrentThread.CurrentCulture
        clsPCParamCommon.bReplaceUnitExponent = True
        Try
            ' Also under a culture whose ANSI code page is not Western (Cyrillic, 1251).
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
            ' ^2 and ^3 become the Unicode superscripts two and three; ChrW builds the expected
            ' characters independently of any code page.
            Assert.Equal("m" & ChrW(178) & "/s" & ChrW(179), New clsPCParamCommon With {.Unit = "m^2/s^3"}.Unit)
        Finally
            clsPCParamCommon.bReplaceUnitExponent = False
            Thread.CurrentThread.CurrentCulture = oCulture
        End Try
    End Sub

    <Fact>
    Public Sub RuleResolvesItsFirmwareArgumentPerArrayIndexAndEvaluates()
        Dim oFW As New clsFirmware
        oFW.addFWParameterCommonHT(New clsFWParamCommon With {.ID = 12, .Description = "Speed"})
        ' The generic firmware parameter has a first dimension of 2 and belongs to firmware
        ' parameter 12; its elements hold 6 at index 1 and 4 at index 2.
        Dim oGeneric As New clsFirmwareParameterGeneric(2, 1, 1) With {.FWParameterCommonID = 12}
        oGeneric.addParameterSetDetail3D(New clsParameterSetDetail With {.ArrayIndex = 1, .FirmwareValue = 6})
        oGeneric.addParameterSetDetail3D(New clsParameterSetDetail With {.ArrayIndex = 2, .FirmwareValue = 4})
        Dim oPS As New clsParameterSet
        oPS.add_FW_FWParameterGenericHT(oGeneric)
        Dim oRule As New clsRulesResolverFormulaEngine With {.SessionData = New clsSessionData(), .Firmware = oFW, .MappingTypeEnum = enRulesDirection.FW_FW,
                                                             .Formula = "IF(?*2>10;""fast"";""slow"")"}
        oRule.ArgumentList = New List(Of clsPCFWMappingArguments) From {New clsPCFWMappingArguments With {.ArgumentID = 12}}
        ' The ? in the formula is argument 12, read at the requested array index: 6 * 2 = 12 > 10
        ' gives "fast", while 4 * 2 = 8 at index 2 gives "slow".
        Assert.Equal("fast", oRule.solveString(1, 1, 1, oPS))
        Assert.Equal("slow", oRule.solveString(2, 1, 1, oPS))
        ' An index past the array reads the last element.
        Assert.Equal("slow", oRule.solveString(5, 1, 1, oPS))
    End Sub

    ''' <summary>
    ''' calculate always returns "7", so the test knows the recalculated value without real
    ''' formulas.
    ''' </summary>
    Private Class FixedPCCalculator
        Inherits clsPCFWCalculatorFormulaEngine
        Public Overrides Function calculate(oFW As clsFirmware, oParamSet As clsParameterSet, Optional intIndex As Integer = 1, Optional intArrayIndex_X As Integer = 1, Optional intArrayIndex_Y As Integer = 1, Optional oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
            Return "7"
        End Function
    End Class

    <Fact>
    Public Sub FirmwareChangeRecalculatingAPCRowReportsSuccess()
        Dim oFW As New clsFirmware
        Dim oGeneric As New clsPCParameterGeneric With {.ID = 3}
        oGeneric.setPCParamCommon(New clsPCParamCommon(5, "Speed"))
        oFW.addPCParameterGenericHT(oGeneric)
        ' The mapping's FK_PCParameter_extID 3 matches the PC generic's ID 3, whose common
        ' parameter 5 matches the row's FK_Parameter_defID.
        oFW.addPCParamFirmwareMappingHT(New FixedPCCalculator With {.FK_PCParameter_extID = 3})
        Dim oRow As New clsParameterSetDetail With {.FK_Parameter_defID = 5, .MappingTypeEnum = enPCFWRelationtype.PC_PARAM_IN_DATENZEILE, .PCValueType = GetType(Decimal)}
        ' The row is a PC value of decimal type, so the returned "7" lands in PCValueDec as 7D,
        ' and recalculate reports success.
        Assert.True(oRow.recalculate(oFW, enNotifyDirection.FW_VALUE_CHANGED, New clsParameterSetDetail))
        Assert.Equal(7D, oRow.PCValueDec)
    End Sub

End Class
