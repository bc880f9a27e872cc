Imports GarroVik.Communication.EpromImage
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace GarroVik.Communication


    ''' <summary>
    ''' This class holds the 2.0.0 factory EEPROM layout for this device, a 256-byte image. It
    ''' defines each field's bits, limits, defaults and UI controls, plus the PC↔firmware
    ''' conversions for the few fields that need more than a plain scaling.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)> Public Class FactoryParameterDMDinline
        Inherits FactoryParameterLOGICdrive2_0

        ''' <summary>
        ''' This string has to describe the same version as the Version(2, 0, 0) keys used when the
        ''' structure is built and looked up.
        ''' </summary>
        Public Const C_FACTORY_STANDARD_VERSION As String = "2.0.0"

        ''' <summary>
        ''' The 2.0.0 build step records this size under its version key even when lazyLoad is set,
        ''' so the 256-byte size is known before any field definition exists. Keeping it consistent
        ''' with the widths of the rows defined below is left to whoever edits them, because nothing
        ''' here adds the widths up.
        ''' </summary>
        Private Const C_FACTORY_IMAGE_SIZE As Integer = 256

        ''' <summary>
        ''' The constructor loads lazily. Only the image size is registered here, and the field
        ''' definitions are built on the first request for version 2.0.0.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first. VB then runs the instance field initializers,
            ' including the one that fills ChargeDischargeCurrentFullRangeLookup, before the next
            ' statement. As a result, the current table is already populated when
            ' BuildParameterStructure runs below.
            MyBase.New()

            ' This calls this class's override with lazyLoad True. That installs fresh
            ' dictionaries and records only the image size for 2.0.0. Passing False instead would
            ' build every definition at construction time, and it would do so again for each
            ' instance that getFactoryParameterObject creates.
            BuildParameterStructure(lazyLoad:=True)
        End Sub

        ''' <summary>
        ''' This table maps each selectable bridge driver current to its trim coefficient (Item1)
        ''' and its full range flag (Item2). For every entry the coefficient is the mA value divided
        ''' by 10, from 20 mA → 2 up to 310 mA → 31. Each coefficient appears once, so a reverse
        ''' lookup on (coefficient, flag) finds at most one entry. Every flag here is True.
        ''' </summary>
        Private Property ChargeDischargeCurrentFullRangeLookup As New Dictionary(Of EnumChargeDischargeCurrentFullRange, Tuple(Of Integer, Boolean)) From {
            {EnumChargeDischargeCurrentFullRange.Current_20mA, New Tuple(Of Integer, Boolean)(2, True)},
            {EnumChargeDischargeCurrentFullRange.Current_30mA, New Tuple(Of Integer, Boolean)(3, True)},
            {EnumChargeDischargeCurrentFullRange.Current_40mA, New Tuple(Of Integer, Boolean)(4, True)},
            {EnumChargeDischargeCurrentFullRange.Current_50mA, New Tuple(Of Integer, Boolean)(5, True)},
            {EnumChargeDischargeCurrentFullRange.Current_60mA, New Tuple(Of Integer, Boolean)(6, True)},
            {EnumChargeDischargeCurrentFullRange.Current_70mA, New Tuple(Of Integer, Boolean)(7, True)},
            {EnumChargeDischargeCurrentFullRange.Current_80mA, New Tuple(Of Integer, Boolean)(8, True)},
            {EnumChargeDischargeCurrentFullRange.Current_90mA, New Tuple(Of Integer, Boolean)(9, True)},
            {EnumChargeDischargeCurrentFullRange.Current_100mA, New Tuple(Of Integer, Boolean)(10, True)},
            {EnumChargeDischargeCurrentFullRange.Current_110mA, New Tuple(Of Integer, Boolean)(11, True)},
            {EnumChargeDischargeCurrentFullRange.Current_120mA, New Tuple(Of Integer, Boolean)(12, True)},
            {EnumChargeDischargeCurrentFullRange.Current_130mA, New Tuple(Of Integer, Boolean)(13, True)},
            {EnumChargeDischargeCurrentFullRange.Current_140mA, New Tuple(Of Integer, Boolean)(14, True)},
            {EnumChargeDischargeCurrentFullRange.Current_150mA, New Tuple(Of Integer, Boolean)(15, True)},
            {EnumChargeDischargeCurrentFullRange.Current_160mA, New Tuple(Of Integer, Boolean)(16, True)},
            {EnumChargeDischargeCurrentFullRange.Current_170mA, New Tuple(Of Integer, Boolean)(17, True)},
            {EnumChargeDischargeCurrentFullRange.Current_180mA, New Tuple(Of Integer, Boolean)(18, True)},
            {EnumChargeDischargeCurrentFullRange.Current_190mA, New Tuple(Of Integer, Boolean)(19, True)},
            {EnumChargeDischargeCurrentFullRange.Current_200mA, New Tuple(Of Integer, Boolean)(20, True)},
            {EnumChargeDischargeCurrentFullRange.Current_210mA, New Tuple(Of Integer, Boolean)(21, True)},
            {EnumChargeDischargeCurrentFullRange.Current_220mA, New Tuple(Of Integer, Boolean)(22, True)},
            {EnumChargeDischargeCurrentFullRange.Current_230mA, New Tuple(Of Integer, Boolean)(23, True)},
            {EnumChargeDischargeCurrentFullRange.Current_240mA, New Tuple(Of Integer, Boolean)(24, True)},
            {EnumChargeDischargeCurrentFullRange.Current_250mA, New Tuple(Of Integer, Boolean)(25, True)},
            {EnumChargeDischargeCurrentFullRange.Current_260mA, New Tuple(Of Integer, Boolean)(26, True)},
            {EnumChargeDischargeCurrentFullRange.Current_270mA, New Tuple(Of Integer, Boolean)(27, True)},
            {EnumChargeDischargeCurrentFullRange.Current_280mA, New Tuple(Of Integer, Boolean)(28, True)},
            {EnumChargeDischargeCurrentFullRange.Current_290mA, New Tuple(Of Integer, Boolean)(29, True)},
            {EnumChargeDischargeCurrentFullRange.Current_300mA, New Tuple(Of Integer, Boolean)(30, True)},
            {EnumChargeDischargeCurrentFullRange.Current_310mA, New Tuple(Of Integer, Boolean)(31, True)}
        }

        ''' <summary>
        ''' The returned instance runs the same lazy constructor, so it starts without built
        ''' definitions.
        ''' </summary>
        Protected Overrides Function getFactoryParameterObject() As IFactoryParameter
            ' Each call gives an independent object with its own lookup table and its own
            ' dictionaries, which its constructor assigns. Definitions built on one instance are
            ' therefore not visible on the other.
            Return New FactoryParameterDMDinline()
        End Function

        ''' <summary>
        ''' A fresh set of dictionaries is assigned here, which drops any version built earlier on
        ''' this instance before version 2.0.0 is registered again.
        ''' </summary>
        Protected Overrides Sub BuildParameterStructure(Optional ByVal lazyLoad As Boolean = False)
            ' Only these three dictionaries are replaced. oParameterSetDefinitionsDict is not
            ' reassigned here, which is why the 2.0.0 build removes an existing entry for its
            ' version before adding the flat copy again.
            Me.oParameterSetDefinitions = New Dictionary(Of System.Version, SortedList(Of Integer, SParameterDefinition))
            ' Because a new, empty size table is assigned, the ContainsKey guard in the 2.0.0
            ' build always finds the key missing on this path, and the size is added again.
            Me.dictFactoryImageSizes = New Dictionary(Of Version, Integer)
            ' This holds, per version, the PC IDs that the derived firmware writes read. It
            ' receives a 2.0.0 entry only when the definitions are actually built, not on a lazy
            ' call.
            Me.ParameterBaseFWCalculation = New Dictionary(Of Version, List(Of Integer))
            ' lazyLoad is passed through unchanged. True records only the image size. False
            ' rebuilds the row-ordered definitions, the flat copy and the dependency list on this
            ' call.
            Me.BuildParameterStructure200(lazyLoad)
        End Sub

        ''' <summary>
        ''' Only an exact three-part 2.0.0 rebuilds. A Version(2, 0, 0, 0) compares greater because
        ''' an unset revision counts as -1, so that key and every other key are ignored.
        ''' </summary>
        Protected Overrides Sub BuildParameterStructure(ByVal key As System.Version)
            ' Version.CompareTo returns 0 only when all components match, so Version(2, 0) also
            ' misses here, because its unset Build differs from 0. A key of Nothing throws
            ' NullReferenceException, because the method is called on the key itself.
            If key.CompareTo(New Version(2, 0, 0)) = 0 Then
                ' This call omits the argument, so lazyLoad is False and the full 2.0.0 layout is
                ' built or replaced. No size is registered for any other version.
                Me.BuildParameterStructure200()
            End If
        End Sub

        ''' <summary>
        ''' This converts one PC-side value into the firmware integer. First comes the ID-specific
        ''' conversion, then division by 2^Scaling, then multiplication by Multiplier. When the
        ''' Decimal is converted to Int64 on return it is rounded to the nearest integer, with ties
        ''' going to the even value. A result outside the Int64 range throws OverflowException.
        ''' </summary>
        Private Function ScaleToFWFunction(ByVal parameter As SParameterDefinition, ByVal dValue As Decimal, ByVal dictPCValues As Dictionary(Of Integer, Decimal)) As Int64
            Dim dValueToWrite As Decimal = Nothing

            ' IDs without a case below pass through unchanged into the Scaling and Multiplier
            ' steps.
            dValueToWrite = dValue

            ' FW_PARAMETER entries are computed from other PC values in dictPCValues rather than
            ' from dValue. PARAMETER entries convert their own value. Changing a definition's
            ' classification moves its ID into the other Select block. Every key read below (7161,
            ' 7192, 7194, 7266, 7268) must be present in dictPCValues, or the indexer throws
            ' KeyNotFoundException.
            If parameter.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER Then
                ' Every FW_PARAMETER in this layout that has ScaleToFWFunction attached has a case
                ' below: 7158, 7193, 7195, 7265 and 7267. An FW_PARAMETER ID with no case would be
                ' written from its own entered value, the same as a PARAMETER.
                Select Case parameter.ParameterID
                    ' The charge range bit takes Item2 from the table entry selected by the PC
                    ' value of 7192, so whatever was entered for 7193 is replaced. If the 7192
                    ' value is not a key of the table, the dictionary throws KeyNotFoundException
                    ' before Scaling or Multiplier are reached.
                    Case 7193
                        'Full range needs a divide by 2 for the actual current value
                        dValueToWrite = Int(ChargeDischargeCurrentFullRangeLookup(CType(dictPCValues(7192), EnumChargeDischargeCurrentFullRange)).Item2)
                    ' The discharge selector 7194 must be in dictPCValues and must map to a table
                    ' key, otherwise this case throws. Writing the selector and its range bit from
                    ' the same entry keeps the pair consistent after every write.
                    Case 7195
                        ' The discharge range bit follows the current selected in 7194 in the same
                        ' way that 7193 follows 7192.
                        dValueToWrite = Int(ChargeDischargeCurrentFullRangeLookup(CType(dictPCValues(7194), EnumChargeDischargeCurrentFullRange)).Item2)
                    ' Example: a shunt of 8 mΩ stores gain 10. A shunt of exactly 5 stores 20,
                    ' because the test is strictly greater than 5. IIf evaluates both branches,
                    ' but here they are constants, so that has no side effect.
                    Case 7158
                        ' The entered gain is ignored on write. A shunt value (7161) above 5
                        ' stores 10 and anything else stores 20. With the default shunt of 5 this
                        ' gives 20, the same as the csaGain default.
                        dValueToWrite = IIf(dictPCValues(7161) > 5, 10, 20)
                    ' Only the product of gain and shunt enters the formula. A shunt of 8 selects
                    ' gain 10, which gives a product of 80 and a result of about 443.8, stored as
                    ' 444. A shunt of 10 also selects gain 10, so the product is 100 again and the
                    ' result is back at 355, the same as with the defaults.
                    Case 7265
                        ' The numerator is derived, not typed in. It uses the shunt value (7161),
                        ' the CSA gain chosen from that shunt, and the exponent in 7266. With the
                        ' defaults (shunt 5, so gain 20, and 7266 = 13) this is 5 / (1023 · 20 · 5
                        ' / 1000) = 0.048876, then × 1/1000 × 512 × 8192 × √3 ≈ 355.07, which
                        ' rounds to 355. Raising 7266 by one doubles the result. A shunt of 0
                        ' makes the Double division infinite, and converting that to Decimal
                        ' throws OverflowException.
                        dValueToWrite = Math.Round(5 / (1023.0 * CDec(IIf(dictPCValues(7161) > 5, 10, 20)) * dictPCValues(7161) / 1000) * 1 / 1000 * 512 * 2 ^ dictPCValues(7266) * Math.Sqrt(3))
                    ' With a shunt of 8 the gain is 10, so the term becomes 5 / 81.84 ≈ 0.061095.
                    ' Multiplied by 512 × 8 × 10 that gives about 2502.4, stored as 2502. The
                    ' expression mixes Double and Decimal, so it is computed in Double and
                    ' converted back to Decimal on assignment.
                    Case 7267
                        ' This is the same shunt and gain term as 7265, but without the 1/1000 and
                        ' √3 factors and with ×10, and the exponent comes from 7268. With the
                        ' defaults (shunt 5, gain 20, 7268 = 3): 0.048876 × 512 × 8 × 10 ≈
                        ' 2001.96, which rounds to 2002. Each step of 7268 doubles the result.
                        dValueToWrite = Math.Round(5 / (1023.0 * CDec(IIf(dictPCValues(7161) > 5, 10, 20)) * dictPCValues(7161) / 1000) * 512 * 2 ^ dictPCValues(7268) * 10)
                End Select
            Else
                ' Every classification other than FW_PARAMETER lands here. An ID without a case
                ' keeps its entered value and goes straight into the Scaling and Multiplier steps.
                ' That applies to the shunt, the voltage limits, the Vdh calibration, the dead
                ' time and the lock-in coefficients.
                Select Case parameter.ParameterID
                    ' A PC value that is not one of the table's keys throws KeyNotFoundException,
                    ' so this field accepts only members of EnumChargeDischargeCurrentFullRange.
                    ' Example: Current_310mA is stored as 31. The enum's own numeric value is not
                    ' what this case writes.
                    Case 7192
                        ' The PC value of 7192 is the numeric value of an
                        ' EnumChargeDischargeCurrentFullRange member, and the stored byte is that
                        ' member's coefficient. For example, Current_120mA is stored as 12.
                        dValueToWrite = ChargeDischargeCurrentFullRangeLookup(CType(dictPCValues(7192), EnumChargeDischargeCurrentFullRange)).Item1
                    ' The selector byte and the 7195 range bit are both taken from the entry
                    ' chosen here. After a write, the stored discharge coefficient and its flag
                    ' always come from the same table row.
                    Case 7194
                        ' This is the discharge trim selector. It is stored as the table
                        ' coefficient of the selected current, the same way as 7192.
                        dValueToWrite = ChargeDischargeCurrentFullRangeLookup(CType(dictPCValues(7194), EnumChargeDischargeCurrentFullRange)).Item1
                    ' Math.Round works on the Double result, with ties going to the even value.
                    ' Example: 30 % gives 306.9, stored as 307, and 10 % gives 102.3, stored as
                    ' 102. The field is signed, so a negative percentage goes through the same
                    ' formula, for example -10 % gives -102.
                    Case 7160
                        ' This maps percent to counts, and simplifies to round(v · 1023 / 100).
                        ' The default of 40 % gives 409.2, stored as 409. The Max of 100 gives
                        ' 1023.
                        dValueToWrite = Math.Round(5 * dValueToWrite / 100 / (5 / 1023))
                End Select
            End If

            'pay attention to scaling defined in SParameterDefinition
            If parameter.Scaling <> 0 Then
                ' A negative Scaling multiplies by the power of two. Shunt calibration (Scaling
                ' -12) turns 5 mΩ into 5 × 4096 = 20480. Upper Vs limit (Scaling -10) turns 29 V
                ' into 29696. A Scaling left as Nothing reads as 0 and skips this step.
                dValueToWrite = dValueToWrite / Math.Pow(2, parameter.Scaling)
            End If

            ' The Multiplier is applied after Scaling. Dead time (Multiplier 20) turns 1 µs into
            ' 20 counts, and the Max of 12.75 µs into 255, which is the top of its 8-bit field. A
            ' Multiplier of zero skips the step.
            If parameter.Multiplier <> Decimal.Zero Then
                ' Dead time has NumericPrecision 2, but one stored count is 0.05 µs. An entry of
                ' 0.07 µs becomes 1.4 and is stored as 1 after the final rounding, so only
                ' multiples of 0.05 µs survive a write exactly.
                dValueToWrite *= parameter.Multiplier
            End If

            ' The implicit conversion from Decimal to Int64 does the final rounding. For example,
            ' the Vdh offset Max of 31.9 is scaled to 32665.6 and becomes 32666 here. This method
            ' does not compare the result with the field's Bitcount. It only returns the rounded
            ' integer.
            Return dValueToWrite
        End Function

        ''' <summary>
        ''' This converts the firmware integers back to PC values. A few IDs get a dedicated
        ''' transformation here, and the intermediate result is then passed to the two-argument
        ''' overload.
        ''' </summary>
        Private Overloads Function ScaleToPCFunction(ByVal parameter As SParameterDefinition, ByVal dictAllFWValues As Dictionary(Of Integer, Int64)) As Decimal
            ' A missing ID reads as 0 instead of throwing, so the generic path works with a
            ' partial dictionary. The 7192 and 7194 cases below read their own keys directly and
            ' need them to be present.
            Dim dValueToScale As Decimal = CLng(If(dictAllFWValues.ContainsKey(parameter.ParameterID), dictAllFWValues(parameter.ParameterID), 0L))

            ' Only IDs whose PC form is more than a plain rescaling get a case. For every other ID
            ' the raw stored count goes to the two-argument overload unchanged, including 7158 and
            ' 7193, which do have dedicated write cases.
            Select Case parameter.ParameterID
                Case 7192
                    ' These are direct Item reads. If 7192 or 7193 is missing from
                    ' dictAllFWValues, a KeyNotFoundException is thrown.
                    Dim coeff As Int64 = dictAllFWValues.Item(7192)
                    ' Any nonzero stored value counts as full range, so only the zero or nonzero
                    ' state of the bit matters here.
                    Dim IchargeFullRange As Boolean = dictAllFWValues.Item(7193) <> 0
                    ' The reverse lookup needs both the coefficient and the range flag to match.
                    ' If the stored flag is 0, or the coefficient is not in the table, no entry
                    ' matches. In that case dValueToScale keeps the raw coefficient read at the
                    ' top of this method.
                    For Each item As KeyValuePair(Of EnumChargeDischargeCurrentFullRange, System.Tuple(Of Integer, Boolean)) In ChargeDischargeCurrentFullRangeLookup
                        ' Item1 is an Integer and coeff is an Int64, so the comparison widens.
                        ' Example: a stored 12 with the range bit set matches Current_120mA.
                        ' Because every table flag is True, a stored range bit of 0 matches
                        ' nothing.
                        If item.Value.Item1 = coeff AndAlso item.Value.Item2 = IchargeFullRange Then
                            ' The enum's numeric value becomes the PC value. This mirrors the
                            ' write, where the same number is cast back to the enum to find its
                            ' coefficient, so a write followed by a read returns the chosen
                            ' member.
                            dValueToScale = CType(item.Key, Int32)
                            Exit For
                        End If
                    Next
                ' The discharge pair is decoded on its own: 7194 and 7195 are read here and never
                ' combined with the charge pair 7192 and 7193.
                Case 7194
                    ' Both 7194 and 7195 must be present in dictAllFWValues, otherwise Item throws
                    ' KeyNotFoundException.
                    Dim coeff As Int64 = dictAllFWValues.Item(7194)
                    Dim IdischargeFullRange As Boolean = dictAllFWValues.Item(7195) <> 0
                    ' This is the discharge counterpart of the 7192 lookup. It pairs coefficient
                    ' 7194 with flag 7195 and has the same no-match behaviour.
                    For Each item As KeyValuePair(Of EnumChargeDischargeCurrentFullRange, System.Tuple(Of Integer, Boolean)) In ChargeDischargeCurrentFullRangeLookup
                        If item.Value.Item1 = coeff AndAlso item.Value.Item2 = IdischargeFullRange Then
                            ' On a match, the PC value is the member's numeric value, exactly as
                            ' in the charge case. Without a match, the raw coefficient stays in
                            ' dValueToScale and is shown as a number instead.
                            dValueToScale = CType(item.Key, Int32)
                            Exit For
                        End If
                    Next
                Case 7160
                    ' This is the inverse of the 7160 write, rounded to NumericPrecision. A stored
                    ' 409 gives 409 · 100 / 1023 ≈ 39.98, which shows as 40 at precision 0. So the
                    ' default survives a write/read round trip.
                    dValueToScale = Math.Round(dValueToScale * (5 / 1023) * 100 / 5, parameter.NumericPrecision)
                Case 7157
                    ' The stored count is multiplied by 360 for display. A value of 2 reads as
                    ' 720.
                    dValueToScale = dValueToScale * 360
                Case 7198
                    ' This is the same ×360 display scaling as 7157.
                    dValueToScale = dValueToScale * 360
                Case 7204
                    ' The stored value is divided by 2^7 = 128 and rounded to NumericPrecision.
                    ' For example, 640 reads as 5.
                    dValueToScale = Math.Round(dValueToScale / 2 ^ 7, parameter.NumericPrecision)
                Case 7213
                    ' This algebra simplifies to 1000 · (v − 1) + 1. A stored 1 reads as 1, 3
                    ' reads as 2001, and 0 reads as -999.
                    dValueToScale = (dValueToScale * (2 ^ 6) * 1000 - (2 ^ 6) * 1000 + 2 ^ 6) / (2 ^ 6)
            End Select

            ' The overload receives the value after the ID-specific step above, not the raw count,
            ' for the IDs handled in the Select.
            Return ScaleToPCFunction(parameter, dValueToScale)
        End Function

        Public Overrides Function GetHardwareInfo() As clsHardwareInfo
            ' This passes this device's enum value to the overload that takes an EnumDevice.
            ' Instances created through getFactoryParameterObject report the same hardware info as
            ' this one.
            Return GetHardwareInfo(EnumDevice.DMDinline)
        End Function

#Region "BuildParameterStructure200"
        ''' <summary>
        ''' The members take the implicit values 0, 1 and 2, which fit the 4-bit productVariant
        ''' field. Only STANDARD is offered in that field's combobox.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Always)>
        <ComVisible(True)>
        Public Enum enInternalProductVariant_DynamicMotionInline
            STANDARD
            ''' <summary>
            ''' REGULAR has value 1 and is not among the combobox choices for productVariant.
            ''' </summary>
            REGULAR
            ''' <summary>
            ''' HIGH_SPEED has value 2. The 4-bit field could also hold codes 3 to 15, which have no
            ''' member here.
            ''' </summary>
            HIGH_SPEED
        End Enum

        ''' <summary>
        ''' Synchronized locks on this instance, so concurrent rebuilds of the same object run one
        ''' after another. They do not interleave writes to the shared dictionaries.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Sub BuildParameterStructure200(Optional ByVal lazyLoad As Boolean = False)

            ' Every parameter ID is 7100 plus a per-field offset. For example,
            ' shuntValueCalibration is 7100 + 61 = 7161. The literal IDs in ScaleToFWFunction, in
            ' ScaleToPCFunction and in the list at the end of this method depend on that sum.
            ' Changing the offset or any field offset requires updating them as well.
            Dim iFactoryOffset As Integer = 7100
            ' This is a three-part Version, so Build is 0 and Revision is unset. The Version
            ' overload of BuildParameterStructure compares against exactly this shape, and every
            ' per-version dictionary uses this key.
            Dim version As New Version(2, 0, 0)
            ' The image size is registered before the lazyLoad check, so it is available even when
            ' the definitions have not been built. The ContainsKey guard stops Dictionary.Add from
            ' throwing on a repeated build.
            If Not Me.dictFactoryImageSizes.ContainsKey(version) Then
                Me.dictFactoryImageSizes.Add(version, C_FACTORY_IMAGE_SIZE)
            End If


            ' With lazyLoad set, only the image size is recorded. The definitions are built when
            ' the Version overload of BuildParameterStructure is later called with 2.0.0.
            If Not lazyLoad Then
                ' This list collects the PC IDs that the derived firmware writes read. It is
                ' filled after every row is defined and is stored under the version at the very
                ' end, so callers see either the previous list or the complete new one.
                Dim lstParameterBaseFWCalculation As New List(Of Integer)
                ' The list is keyed by row number. SortedList keeps ascending row order whatever
                ' the order of the Add calls, and that order is what the combobox loop and
                ' GetFlatParameterStructure receive.
                Dim paramDefinitions As New SortedList(Of Integer, SParameterDefinition)
                ' For a COMPLEX row, this holds the outer definition while its sub-fields are
                ' built. It is added to paramDefinitions only after its ParameterList and layout
                ' properties are complete.
                Dim tmpSparam As SParameterDefinition
                ' A New instance is assigned before each sub-field. Filling the next sub-field
                ' therefore cannot alter one that was already added to a column list.
                Dim tmpSubSparam As SParameterDefinition
                Dim row As Integer
                Dim column As Integer

                ' The sub-fields of this 32-bit word tile it with no gaps: 4 + 12 + 8 + 4 bits,
                ' followed by four 1-bit flags at bits 28–31. Changing any Bitcount or Bitoffset
                ' requires moving its neighbours too, so that the total stays 32.
                row = 0
                ' This is the outer definition of the 32-bit identity word. Its ID, classification
                ' and type are set here, and its layout properties are set after the eight
                ' sub-fields have been added to appFirmwareIdentity.
                tmpSparam = New SParameterDefinition
                ' ParameterID uses +=, so the sum is added to whatever a new definition holds.
                ' With offset 0 this row's ID is 7100, the base of the whole layout.
                tmpSparam.ParameterID += iFactoryOffset + 0
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "app_firmware_identity"
                ' This is classified PARAMETER and has no conversion functions. The FW_PARAMETER
                ' cases in ScaleToFWFunction therefore never touch this word or any of its
                ' sub-fields.
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                ' In this layout exactly four rows are COMPLEX: 7100, 7262, 7238 and 7225. Each of
                ' them, and only they, receive a ParameterList of BITELEMENT sub-fields.
                tmpSparam.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' Column keys 1 to 8 here match the sub-fields' PCOrder values. The later COMPLEX
                ' rows use column ranges that continue from their own row numbers instead.
                column = 1
                ' SortedList.Add throws on a duplicate key. Every column number in a complex
                ' field, and every row number in paramDefinitions, must therefore be unique. The
                ' keys also fix the order in which entries are processed.
                Dim appFirmwareIdentity As New SortedList(Of Integer, SParameterDefinition)

                tmpSubSparam = New SParameterDefinition
                ' The sub-field IDs 7101 to 7104 follow the outer 7100 directly, while the four
                ' flags in this word use 7251 to 7254.
                tmpSubSparam.ParameterID += iFactoryOffset + 1
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "productVariant"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                ' The Bitoffset values in this word run 0, 4, 16, 24, 28, 29, 30 and 31. Each one
                ' is the previous offset plus the previous Bitcount, which is what keeps the word
                ' free of gaps and overlaps.
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                ' A BITELEMENT has no nested list. Only the outer COMPLEX entry carries one, so
                ' the nesting is at most one level deep.
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Four bits hold codes 0 to 15. The enum offered here uses only 0 to 2.
                tmpSubSparam.Bitcount = 4
                tmpSubSparam.Bitoffset = 0
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                ' A Scaling and Multiplier of Nothing read as 0. Even if a conversion function
                ' were attached, neither the power-of-two step nor the multiplier step would
                ' apply.
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                ' READ_WRITE is the ACL for every field in this layout except the eight
                ' productionInfo words, which are marked READ.
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                ' Every definition in this layout sets CustomerVisibility to NO_ACCESS, so the
                ' access level is the only distinction between fields.
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' With no conversion function, none of the ID-specific cases in ScaleToFWFunction
                ' or ScaleToPCFunction can apply to this field, and it is handled without them.
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Product Variant"
                tmpSubSparam.TextGerman = "Product Variant"
                tmpSubSparam.HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later."
                tmpSubSparam.HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later."
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                ' Every row and sub-field here sets PCOrder equal to its own row or column number.
                ' The only exception is the outer identity word, which leaves PCOrder as Nothing.
                tmpSubSparam.PCOrder = 1
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                ' Only STANDARD is listed, although the field is 4 bits wide. The list is a new
                ' List(Of [Enum]), so the enum member itself is stored, not its numeric value.
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {enInternalProductVariant_DynamicMotionInline.STANDARD}
                ' EnableComboboxValueInput is True for the four identity fields only. Every other
                ' definition that sets it uses False.
                tmpSubSparam.EnableComboboxValueInput = True
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 1. Adding another entry with the same
                ' column key would throw ArgumentException.
                appFirmwareIdentity.Add(column, tmpSubSparam)

                ' This is the second column of the identity word. Columns are set explicitly
                ' before each sub-field, never incremented.
                column = 2
                tmpSubSparam = New SParameterDefinition
                ' productType gets ID 7102, one above productVariant, matching its column order.
                tmpSubSparam.ParameterID += iFactoryOffset + 2
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "productType"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Twelve bits at offset 4 give bits 4 to 15, which hold codes 0 to 4095.
                tmpSubSparam.Bitcount = 12
                tmpSubSparam.Bitoffset = 4
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Product Type"
                tmpSubSparam.TextGerman = "Product Type"
                tmpSubSparam.HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later."
                tmpSubSparam.HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later."
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.PCOrder = 2
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                ' The four enInternalProductType members listed are the offered choices for this
                ' 12-bit field.
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {enInternalProductType.UNKNOWN, enInternalProductType.DM_INLINE_GENERIC, enInternalProductType.DM_INLINE_SINGLESTAGE, enInternalProductType.DM_INLINE_DUALSTAGE}
                tmpSubSparam.EnableComboboxValueInput = True
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default of 17 is well within the 0..4095 range of the 12-bit field.
                tmpSubSparam.DefaultValue = 17
                ' This adds the definition under column 2, directly after productVariant in the
                ' sorted sub-field list.
                appFirmwareIdentity.Add(column, tmpSubSparam)

                column = 3
                tmpSubSparam = New SParameterDefinition
                ' firmwareType gets ID 7103.
                tmpSubSparam.ParameterID += iFactoryOffset + 3
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "firmwareType"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Eight bits at offset 16 give bits 16 to 23, which hold codes 0 to 255.
                tmpSubSparam.Bitcount = 8
                tmpSubSparam.Bitoffset = 16
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Firmware Type"
                tmpSubSparam.TextGerman = "Firmware Type"
                tmpSubSparam.HelpTextEnglish = "Firmware Type"
                tmpSubSparam.HelpTextGerman = "Firmware Type"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.PCOrder = 3
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                ' Six EnumFWPlatformType members are offered as choices for this 8-bit field.
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {EnumFWPlatformType.UNKNOWN, EnumFWPlatformType.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, EnumFWPlatformType.HOME_CARE, EnumFWPlatformType.HOME_MODULEKIT, EnumFWPlatformType.HANDSET}
                tmpSubSparam.EnableComboboxValueInput = True
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default of 2 fits within the 8-bit range.
                tmpSubSparam.DefaultValue = 2
                appFirmwareIdentity.Add(column, tmpSubSparam)

                column = 4
                tmpSubSparam = New SParameterDefinition
                ' productLine gets ID 7104, the last consecutive identity ID before the flag IDs
                ' jump to 7251.
                tmpSubSparam.ParameterID += iFactoryOffset + 4
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "productLine"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Four bits at offset 24 give bits 24 to 27, which hold codes 0 to 15.
                tmpSubSparam.Bitcount = 4
                tmpSubSparam.Bitoffset = 24
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Product Line"
                tmpSubSparam.TextGerman = "Product Line"
                tmpSubSparam.HelpTextEnglish = "Product Line"
                tmpSubSparam.HelpTextGerman = "Product Line"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.PCOrder = 4
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                ' This list offers four EnumProductLine members, a different enum from the
                ' six-member platform list used for firmwareType.
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {EnumProductLine.UNKNOWN, EnumProductLine.OFFICE, EnumProductLine.HOME_CARE, EnumProductLine.HANDSET}
                tmpSubSparam.EnableComboboxValueInput = True
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default of 1 fits within the 4-bit range.
                tmpSubSparam.DefaultValue = 1
                appFirmwareIdentity.Add(column, tmpSubSparam)

                ' From column 5 onward, the identity word holds 1-bit flags, one for each of the
                ' four fields above, in the same order.
                column = 5
                tmpSubSparam = New SParameterDefinition
                ' The four applicable flags have IDs 7251–7254, even though they sit at bits 28–31
                ' after the 4-bit productLine. The list order comes from the column key, not from
                ' the ID.
                tmpSubSparam.ParameterID += iFactoryOffset + 151
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "productVariantApplicable"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' This is a single bit at offset 28. The four flags sit at bits 28, 29, 30 and 31
                ' in column order, which fills the 32-bit word.
                tmpSubSparam.Bitcount = 1
                tmpSubSparam.Bitoffset = 28
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "productVariantApplicable"
                tmpSubSparam.TextGerman = "productVariantApplicable"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)"
                tmpSubSparam.HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)"
                tmpSubSparam.PCOrder = 5
                ' This is a CHECKBOX on a 1-bit unsigned field, so the only values it can store
                ' are 0 and 1.
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                ' An empty list rather than Nothing is given here. In this layout every definition
                ' receives a list object, so ComboboxElements is never Nothing after the build.
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 5, directly after productLine in the
                ' sub-field order.
                appFirmwareIdentity.Add(column, tmpSubSparam)

                column = 6
                tmpSubSparam = New SParameterDefinition
                ' productTypeApplicable gets ID 7252, one above productVariantApplicable.
                tmpSubSparam.ParameterID += iFactoryOffset + 152
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "productTypeApplicable"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' Bit 29 is the second of the four flags.
                tmpSubSparam.Bitoffset = 29
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "productTypeApplicable"
                tmpSubSparam.TextGerman = "productTypeApplicable"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks)."
                tmpSubSparam.HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks)."
                tmpSubSparam.PCOrder = 6
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 6.
                appFirmwareIdentity.Add(column, tmpSubSparam)

                column = 7
                tmpSubSparam = New SParameterDefinition
                ' firmwareTypeApplicable gets ID 7253.
                tmpSubSparam.ParameterID += iFactoryOffset + 153
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "firmwareTypeApplicable"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' Bit 30 is the third flag.
                tmpSubSparam.Bitoffset = 30
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "firmwareTypeApplicable"
                tmpSubSparam.TextGerman = "firmwareTypeApplicable"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks)."
                tmpSubSparam.HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks)."
                tmpSubSparam.PCOrder = 7
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 7.
                appFirmwareIdentity.Add(column, tmpSubSparam)

                column = 8
                tmpSubSparam = New SParameterDefinition
                ' productLineApplicable gets ID 7254, the last identity ID.
                tmpSubSparam.ParameterID += iFactoryOffset + 154
                tmpSubSparam.Responsibility = "IE"
                tmpSubSparam.Description = "productLineApplicable"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' Bit 31 is the top bit of the word. Because the field is unsigned and 1 bit wide,
                ' its value is still 0 or 1, not a sign.
                tmpSubSparam.Bitoffset = 31
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "productLineApplicable"
                tmpSubSparam.TextGerman = "productLineApplicable"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks)."
                tmpSubSparam.HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks)."
                tmpSubSparam.PCOrder = 8
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 8, the last sub-field of the identity
                ' word.
                appFirmwareIdentity.Add(column, tmpSubSparam)

                ' The sub-field list is attached only after all eight entries have been added.
                ' SortedList is a reference type, so the row and the local variable share the same
                ' list object.
                tmpSparam.ParameterList = appFirmwareIdentity
                ' The outer word is unsigned, which is consistent with its top bit being used as a
                ' flag, not a sign.
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = ""
                tmpSparam.TextGerman = ""
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                ' This is the only definition in this layout whose PCOrder is Nothing. Its
                ' sub-fields carry the orders 1 to 8 instead.
                tmpSparam.PCOrder = Nothing
                ' Every COMPLEX container here uses TEXTBOX. Their sub-fields carry the controls
                ' that actually differ, such as COMBOBOX and CHECKBOX.
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' Row 0 is the lowest key, so this word comes first whenever paramDefinitions is
                ' enumerated.
                paramDefinitions.Add(row, tmpSparam)

                ' Row 10 leaves the keys 1 to 9 unused. Row numbers are ordering keys, and gaps
                ' between them are allowed.
                row = 10
                tmpSparam = New SParameterDefinition
                ' serial gets ID 7106. No definition in this layout uses 7105.
                tmpSparam.ParameterID += iFactoryOffset + 6
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "serial"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' An unsigned 32-bit field holds 0 to 4294967295.
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                ' Min and Max are left as Nothing, so this row relies on the datatype limits that
                ' are applied to all top-level rows after the build.
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Serial"
                tmpSparam.TextGerman = "Serial"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                tmpSparam.HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                It may be left unused (zero) in case the firmware supports another means of unique identification 
                                (such as falling back on a hardware-supplied device unique ID)."
                tmpSparam.PCOrder = 10
                ' A plain TEXTBOX is used because the serial is a free number, not a choice from a
                ' list.
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the definition under row 10, directly after the identity word.
                paramDefinitions.Add(row, tmpSparam)

                ' Row 11 follows the serial. The key only fixes the order, and the field's width
                ' does not depend on it.
                row = 11
                tmpSparam = New SParameterDefinition
                ' hardwareRevision gets ID 7173, offset 73. IDs are not assigned in row order, so
                ' neither a row nor an ID can be derived from the other.
                tmpSparam.ParameterID += iFactoryOffset + 73
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "hardwareRevision"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' Eight unsigned bits hold revisions 0 to 255.
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Hardware Revision"
                tmpSparam.TextGerman = "Hardware Revision"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextGerman =
                           "The actual PCB (semi-product) revision of the MCD3. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD3 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                tmpSparam.HelpTextEnglish =
                           "The actual PCB (semi-product) revision of the MCD3. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                If the actual hardware revision is newer than the 'newest known hardware revision' indicated by #CFG_HW_REV_MCD3 or the application-header, the default behavior of the firmware 
                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities with older hardware versions, 
                                but it will not refuse to cooperate with future hardware revisions that might be compatible.)"
                tmpSparam.PCOrder = 11
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                ' The default of 2 is written as entered, because this row has no conversion
                ' function.
                tmpSparam.DefaultValue = 2
                ' This adds the definition under row 11.
                paramDefinitions.Add(row, tmpSparam)

                row = 12
                ' The eight productionInfo words have IDs that step by 4 (7107, 7111 … 7135), one
                ' ID per four bytes named in each description. Together they cover bytes 0–31.
                ' Unlike most fields in this block, they are marked READ only.
                tmpSparam = New SParameterDefinition
                ' The first productionInfo word gets ID 7107. Each following word's ID is 4
                ' higher.
                tmpSparam.ParameterID += iFactoryOffset + 7
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_0-3"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' Eight 32-bit words at 4 bytes each give the 32 production bytes 0 to 31.
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_0-3"
                tmpSparam.TextGerman = "ProductionInfo_0-3"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                ' PCOrder 12 equals the row, the same pattern as every other top-level row except
                ' the identity word.
                tmpSparam.PCOrder = 12
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the first productionInfo word under row 12.
                paramDefinitions.Add(row, tmpSparam)

                ' The productionInfo rows step by 4 (12, 16, 20 up to 40), just like their IDs.
                row = 16
                tmpSparam = New SParameterDefinition
                ' This gets ID 7111, which is 4 above the previous word.
                tmpSparam.ParameterID += iFactoryOffset + 11
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_4-7"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                ' READ, like the other productionInfo words.
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_4-7"
                tmpSparam.TextGerman = "ProductionInfo_4-7"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.PCOrder = 16
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the second productionInfo word under row 16.
                paramDefinitions.Add(row, tmpSparam)

                row = 20
                tmpSparam = New SParameterDefinition
                ' This gets ID 7115, for bytes 8 to 11.
                tmpSparam.ParameterID += iFactoryOffset + 15
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_8-11"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_8-11"
                tmpSparam.TextGerman = "ProductionInfo_8-11"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.PCOrder = 20
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the third word under row 20.
                paramDefinitions.Add(row, tmpSparam)

                row = 24
                tmpSparam = New SParameterDefinition
                ' This gets ID 7119, for bytes 12 to 15.
                tmpSparam.ParameterID += iFactoryOffset + 19
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_12-15"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_12-15"
                tmpSparam.TextGerman = "ProductionInfo_12-15"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.PCOrder = 24
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the fourth word under row 24.
                paramDefinitions.Add(row, tmpSparam)

                row = 28
                tmpSparam = New SParameterDefinition
                ' This gets ID 7123, for bytes 16 to 19.
                tmpSparam.ParameterID += iFactoryOffset + 23
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_16-19"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_16-19"
                tmpSparam.TextGerman = "ProductionInfo_16-19"
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 28
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the fifth word under row 28.
                paramDefinitions.Add(row, tmpSparam)

                row = 32
                tmpSparam = New SParameterDefinition
                ' This gets ID 7127, for bytes 20 to 23.
                tmpSparam.ParameterID += iFactoryOffset + 27
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_20-23"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_20-23"
                tmpSparam.TextGerman = "ProductionInfo_20-23"
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 32
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the sixth word under row 32.
                paramDefinitions.Add(row, tmpSparam)

                row = 36
                tmpSparam = New SParameterDefinition
                ' This gets ID 7131, for bytes 24 to 27.
                tmpSparam.ParameterID += iFactoryOffset + 31
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_24-27"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_24-27"
                tmpSparam.TextGerman = "ProductionInfo_24-27"
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 36
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the seventh word under row 36.
                paramDefinitions.Add(row, tmpSparam)

                row = 40
                tmpSparam = New SParameterDefinition
                ' This gets ID 7135, for bytes 28 to 31, the last production word.
                tmpSparam.ParameterID += iFactoryOffset + 35
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "productionInfo_28-31"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "ProductionInfo_28-31"
                tmpSparam.TextGerman = "ProductionInfo_28-31"
                tmpSparam.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number."
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 40
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the last productionInfo word under row 40.
                paramDefinitions.Add(row, tmpSparam)

                ' Row 41 is the first padding row. Its key sorts it directly after the last
                ' production word.
                row = 41
                tmpSparam = New SParameterDefinition
                ' The padding entries still get their own IDs (7283–7289), so they never collide
                ' with a real field.
                tmpSparam.ParameterID += iFactoryOffset + 183
                ' Padding rows leave Responsibility empty. Every named field in this layout has a
                ' non-empty tag.
                tmpSparam.Responsibility = ""
                tmpSparam.Description = "Unused/Padding"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' This padding entry is a single unsigned byte. All padding rows are one byte wide
                ' except the one at row 175.
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Unused/Padding"
                tmpSparam.TextGerman = "Unused/Padding"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 41
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the padding byte under row 41.
                paramDefinitions.Add(row, tmpSparam)

                row = 44
                tmpSparam = New SParameterDefinition
                ' billOfMaterialRevision gets ID 7177.
                tmpSparam.ParameterID += iFactoryOffset + 77
                tmpSparam.Responsibility = "IE"
                tmpSparam.Description = "billOfMaterialRevision"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' Sixteen unsigned bits hold 0 to 65535.
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Bill Of Material Rev"
                tmpSparam.TextGerman = "Bill Of Material Rev"
                tmpSparam.HelpTextEnglish = "Bill Of Material (BOM) Number of Product"
                tmpSparam.HelpTextGerman = "Bill Of Material (BOM) Number of Product"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 44
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the definition under row 44.
                paramDefinitions.Add(row, tmpSparam)

                row = 90
                ' csaGain is a FW_PARAMETER. Its stored value is always the 10 or 20 derived from
                ' the shunt value in ScaleToFWFunction. Min 10 and Max 20 cover exactly those two
                ' results.
                tmpSparam = New SParameterDefinition
                ' csaGain gets ID 7158, one of the IDs listed by name in ScaleToFWFunction and in
                ' the dependency list.
                tmpSparam.ParameterID += iFactoryOffset + 58
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "csaGain"
                ' Because the classification is FW_PARAMETER, the write path takes the 7158 case
                ' and stores the gain derived from the shunt, not the combobox choice.
                tmpSparam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = 10
                tmpSparam.Max = 20
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' Both conversion functions are attached. On write the gain comes from the 7158
                ' case. On read ScaleToPCFunction has no 7158 case, so the stored count goes to
                ' the two-argument overload unchanged.
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Csa Gain"
                tmpSparam.TextGerman = "Csa Gain"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Gain for current sense amplifier"
                tmpSparam.HelpTextGerman = "Gain for current sense amplifier"
                tmpSparam.PCOrder = 90
                ' The control is a COMBOBOX whose two entries cover exactly the two values the
                ' write can produce.
                tmpSparam.InputControl = EnumInputControl.COMBOBOX
                ' False here, unlike the identity fields.
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.ComboboxElements = New List(Of [Enum]) From {EnumCSAGainValues.Gain_10, EnumCSAGainValues.Gain_20}
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                ' The default of 20 is also the value the write produces with the default shunt of
                ' 5.
                tmpSparam.DefaultValue = 20
                ' This adds the definition under row 90.
                paramDefinitions.Add(row, tmpSparam)

                row = 91
                tmpSparam = New SParameterDefinition
                ' This padding row gets ID 7286.
                tmpSparam.ParameterID += iFactoryOffset + 186
                tmpSparam.Responsibility = ""
                tmpSparam.Description = "Unused/Padding"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Unused/Padding"
                tmpSparam.TextGerman = "Unused/Padding"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 91
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the padding byte under row 91.
                paramDefinitions.Add(row, tmpSparam)

                row = 92
                ' ScaleToFWFunction converts this percentage to counts, and ScaleToPCFunction
                ' converts it back. The Max of 100 % corresponds to 1023 counts.
                tmpSparam = New SParameterDefinition
                ' initialOffset gets ID 7160, which has a dedicated case in both conversion
                ' functions.
                tmpSparam.ParameterID += iFactoryOffset + 60
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "initialOffset"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                ' A SIGNED 16-bit field covers -32768 to 32767. With Max 100 the write formula
                ' produces at most 1023 counts.
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                ' Max 100 is in percent, which is the PC-side unit. The write maps it to 1023
                ' counts.
                tmpSparam.Max = 100
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' Both directions use the 7160 cases: percent to counts on write, and counts back
                ' to percent, rounded to NumericPrecision 0, on read.
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Initial Offset"
                tmpSparam.TextGerman = "Initial Offset"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Initial offset value of current sense amplifier."
                tmpSparam.HelpTextGerman = "Initial offset value of current sense amplifier."
                tmpSparam.PCOrder = 92
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = "%"
                tmpSparam.NumericPrecision = 0
                ' The default of 40 % is written as 409 counts.
                tmpSparam.DefaultValue = 40
                ' This adds the definition under row 92.
                paramDefinitions.Add(row, tmpSparam)

                row = 93
                ' The stored value is mΩ × 4096, so the default 5 is stored as 20480. The PC value
                ' is also read for the csaGain choice and for both numerator formulas, so editing
                ' it changes three derived writes. A value of 0 makes the numerator conversions
                ' throw.
                tmpSparam = New SParameterDefinition
                ' shuntValueCalibration gets ID 7161, the ID that the gain choice and both
                ' numerator formulas read from dictPCValues.
                tmpSparam.ParameterID += iFactoryOffset + 61
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "shuntValueCalibration"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' Sixteen unsigned bits hold up to 65535 counts, which at 4096 counts per mΩ is
                ' just under 16 mΩ.
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 20
                ' A Scaling of -12 multiplies by 4096 on write. One count is therefore 1/4096 mΩ,
                ' about 0.000244 mΩ.
                tmpSparam.Scaling = -12
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Shunt Value Calibration"
                tmpSparam.TextGerman = "Shunt Value Calibration"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "SCA shunt resistor value"
                tmpSparam.HelpTextGerman = "SCA shunt resistor value"
                tmpSparam.PCOrder = 93
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = "mΩ"
                ' Five decimals are finer than one count of about 0.000244 mΩ.
                tmpSparam.NumericPrecision = 5
                ' The default of 5 sits exactly on the gain threshold. Because 5 is not greater
                ' than 5, the write chooses gain 20.
                tmpSparam.DefaultValue = 5
                ' This adds the definition under row 93.
                paramDefinitions.Add(row, tmpSparam)

                row = 94
                ' This numerator is recomputed from the shunt, the gain and the denominator
                ' exponent (7266) on every write. The default 355 is what the formula gives with
                ' the default inputs.
                tmpSparam = New SParameterDefinition
                ' factorIDc_numerator gets ID 7265, which is computed by its case in
                ' ScaleToFWFunction.
                tmpSparam.ParameterID += iFactoryOffset + 165
                tmpSparam.Responsibility = "FW"
                tmpSparam.Description = "factorIDc_numerator"
                ' As an FW_PARAMETER, this takes the 7265 case, so any value typed in is replaced
                ' by the formula result on write.
                tmpSparam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' Sixteen unsigned bits cap the numerator at 65535. With the defaults the formula
                ' gives 355, and each step of 7266 doubles that.
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' On read there is no 7265 case, so the stored numerator reaches the two-argument
                ' overload unchanged.
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "FactorIDc Numerator"
                tmpSparam.TextGerman = "FactorIDc Numerator"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current."
                tmpSparam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current."
                tmpSparam.PCOrder = 94
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = 355
                ' This adds the definition under row 94.
                paramDefinitions.Add(row, tmpSparam)

                row = 95
                ' The stored value is an exponent. It is read back by the 7265 formula, so each +1
                ' doubles the computed numerator. There is no conversion function because the
                ' exponent is stored as entered.
                tmpSparam = New SParameterDefinition
                ' factorIDc_denominator gets ID 7266.
                tmpSparam.ParameterID += iFactoryOffset + 166
                tmpSparam.Responsibility = "FW"
                tmpSparam.Description = "factorIDc_denominator"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' The 8-bit field allows exponents up to 255. With the default shunt and gain,
                ' exponent 20 gives a numerator of about 45450, and exponent 21 would exceed the
                ' 16-bit numerator field.
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "FactorIDc Denominator"
                tmpSparam.TextGerman = "FactorIDc Denominator"
                tmpSparam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                tmpSparam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 95
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                ' The default of 13 is the exponent used in the worked 355 result.
                tmpSparam.DefaultValue = 13
                ' This adds the definition under row 95.
                paramDefinitions.Add(row, tmpSparam)

                row = 96
                tmpSparam = New SParameterDefinition
                ' This padding row gets ID 7287.
                tmpSparam.ParameterID += iFactoryOffset + 187
                tmpSparam.Responsibility = ""
                tmpSparam.Description = "Unused/Padding"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Unused/Padding"
                tmpSparam.TextGerman = "Unused/Padding"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 96
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the padding byte under row 96.
                paramDefinitions.Add(row, tmpSparam)

                row = 97
                ' This numerator is derived on write from the shunt, the gain and the exponent
                ' 7268. See the 7267 case in ScaleToFWFunction for the worked value.
                tmpSparam = New SParameterDefinition
                ' phasecurrentToCountsFactor_numerator gets ID 7267, which is computed by its case
                ' in ScaleToFWFunction.
                tmpSparam.ParameterID += iFactoryOffset + 167
                tmpSparam.Responsibility = "FW"
                tmpSparam.Description = "phasecurrentToCountsFactor_numerator"
                ' As an FW_PARAMETER, this takes the 7267 case, so the stored value always comes
                ' from the formula, not from the entered value.
                tmpSparam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' Sixteen unsigned bits hold up to 65535. With the defaults the formula gives
                ' 2002, and each step of 7268 doubles it.
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' On read there is no 7267 case, so the stored value goes straight to the
                ' two-argument overload.
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "PhaseCurrentToCounts Factor Numerator"
                tmpSparam.TextGerman = "PhaseCurrentToCounts Factor Numerator"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
                tmpSparam.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere."
                tmpSparam.PCOrder = 97
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = 2000
                ' This adds the definition under row 97.
                paramDefinitions.Add(row, tmpSparam)

                row = 98
                ' This exponent feeds the 7267 formula, where each +1 doubles the numerator. It is
                ' stored as entered.
                tmpSparam = New SParameterDefinition
                ' phasecurrentToCountsFactor_denominator gets ID 7268.
                tmpSparam.ParameterID += iFactoryOffset + 168
                tmpSparam.Responsibility = "FW"
                tmpSparam.Description = "phasecurrentToCountsFactor_denominator"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' With the default shunt and gain, exponent 8 gives about 64063 and still fits 16
                ' bits. Exponent 9 would double that past 65535.
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "PhaseCurrentToCounts Factor Denominator"
                tmpSparam.TextGerman = "PhaseCurrentToCounts Factor Denominator"
                tmpSparam.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                tmpSparam.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue."
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 98
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                ' The default of 3 is the exponent used in the worked 2002 result.
                tmpSparam.DefaultValue = 3
                ' This adds the definition under row 98.
                paramDefinitions.Add(row, tmpSparam)

                row = 99
                tmpSparam = New SParameterDefinition
                ' This padding row gets ID 7288.
                tmpSparam.ParameterID += iFactoryOffset + 188
                tmpSparam.Responsibility = ""
                tmpSparam.Description = "Unused/Padding"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Unused/Padding"
                tmpSparam.TextGerman = "Unused/Padding"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 99
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the padding byte under row 99.
                paramDefinitions.Add(row, tmpSparam)

                row = 106
                ' The explicit limits -128..127 are the full range of a signed 8-bit field.
                tmpSparam = New SParameterDefinition
                ' currentSampleShift gets ID 7259.
                tmpSparam.ParameterID += iFactoryOffset + 159
                tmpSparam.Responsibility = "FW"
                tmpSparam.Description = "currentSampleShift"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                ' SIGNED, so negative shifts are allowed. At the 20 MHz tick named in the help
                ' text, -128..127 spans about ±6.4 µs.
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = -128
                tmpSparam.Max = 127
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "currentSampleShift"
                tmpSparam.TextGerman = "currentSampleShift"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Offset for current sampling point, in 20 MHz clock ticks"
                tmpSparam.HelpTextGerman = "Offset for current sampling point, in 20 MHz clock ticks"
                tmpSparam.PCOrder = 106
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the definition under row 106.
                paramDefinitions.Add(row, tmpSparam)

                row = 107
                tmpSparam = New SParameterDefinition
                ' This padding row gets ID 7289, the highest padding ID.
                tmpSparam.ParameterID += iFactoryOffset + 189
                tmpSparam.Responsibility = ""
                tmpSparam.Description = "Unused/Padding"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Unused/Padding"
                tmpSparam.TextGerman = "Unused/Padding"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 107
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the padding byte under row 107.
                paramDefinitions.Add(row, tmpSparam)

                row = 120
                ' The PC value is an EnumChargeDischargeCurrentFullRange value, and the byte
                ' written is that entry's trim coefficient. The full range bit 7193 is written
                ' from the same table entry.
                tmpSparam = New SParameterDefinition
                ' The charge trim selector gets ID 7192. The combobox loop after the last row
                ' finds it by this ID.
                tmpSparam.ParameterID += iFactoryOffset + 92
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 29
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' Both conversions use the 7192 cases: the enum value becomes the coefficient on
                ' write, and the coefficient and range bit become the enum value on read.
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Bridge Driver Charge Current"
                tmpSparam.TextGerman = "Bridge Driver Charge Current"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                tmpSparam.HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE)."
                tmpSparam.PCOrder = 120
                ' A COMBOBOX whose entries are the 30 current members, added after the rows are
                ' built.
                tmpSparam.InputControl = EnumInputControl.COMBOBOX
                tmpSparam.EnableComboboxValueInput = False
                ' EnableComboboxValueEnter and DisableComboboxShowValue are set only on the two
                ' bridge driver current selectors in this layout.
                tmpSparam.EnableComboboxValueEnter = True
                tmpSparam.DisableComboboxShowValue = True
                ' The enum name is shortened for display, with the unit taken from Unit. For
                ' example, "Current_120mA" is shown as "120".
                tmpSparam.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").ToString()
                ' This list is left empty here and filled from EnumChargeDischargeCurrentFullRange
                ' in the loop after all rows are built.
                tmpSparam.ComboboxElements = New List(Of [Enum]) From {}
                tmpSparam.Unit = "mA"
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = 1
                ' The definition is stored with its empty list. The combobox loop later fills that
                ' same list object through the stored definition.
                paramDefinitions.Add(row, tmpSparam)

                row = 121
                ' This works like row 120 for discharge. The coefficient goes to 7194 and the
                ' range bit to 7195.
                tmpSparam = New SParameterDefinition
                ' The discharge trim selector gets ID 7194, the other ID the combobox loop looks
                ' for.
                tmpSparam.ParameterID += iFactoryOffset + 94
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 29
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' Both conversions use the 7194 cases, which pair this coefficient with the 7195
                ' range bit.
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Bridge Driver Discharge Current"
                tmpSparam.TextGerman = "Bridge Driver Discharge Current"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
                tmpSparam.HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE)."
                tmpSparam.PCOrder = 121
                tmpSparam.InputControl = EnumInputControl.COMBOBOX
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.EnableComboboxValueEnter = True
                tmpSparam.DisableComboboxShowValue = True
                ' The same display formatting as the charge selector: the prefix and unit are
                ' stripped from each member name.
                tmpSparam.ComboboxTextFormat = Function(value As String) value.Replace("Current_", "").Replace("mA", "").ToString()
                ' This is left empty so that the loop after the last row can fill it, just like
                ' the charge selector's list.
                tmpSparam.ComboboxElements = New List(Of [Enum]) From {}
                tmpSparam.Unit = "mA"
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = 4
                ' This adds the definition under row 121.
                paramDefinitions.Add(row, tmpSparam)

                row = 122
                ' The two range bits occupy bits 0 and 1 of this byte, and bits 2–7 are not
                ' assigned. Both bits are FW_PARAMETERs, whose written values are taken from the
                ' current table.
                tmpSparam = New SParameterDefinition
                ' The container byte for both range bits gets ID 7262 and has no conversion
                ' functions of its own.
                tmpSparam.ParameterID += iFactoryOffset + 162
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "bdrvIchargeDischargeFullRange"
                ' FW_PARAMETER on the container. The bits inside it are derived through their own
                ' IDs, 7193 and 7195.
                tmpSparam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' Column keys 123 and 124 continue from the row number, unlike the 1-to-8 keys of
                ' the identity word.
                column = 123
                Dim bdrvIchargeDischargeFullRange As New SortedList(Of Integer, SParameterDefinition)

                tmpSubSparam = New SParameterDefinition
                ' The charge range bit gets ID 7193, the key that the 7192 read case looks up
                ' directly.
                tmpSubSparam.ParameterID += iFactoryOffset + 93
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvChargeCurrent_bdrvIchargeFullRange"
                ' FW_PARAMETER, so the write takes the 7193 case and copies the table flag of the
                ' chosen charge current.
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' This is bit 0 of the byte.
                tmpSubSparam.Bitoffset = 0
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 1
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' On read there is no 7193 case, so the bit goes to the overload as stored. The
                ' 7192 case reads the same bit separately to identify the current.
                tmpSubSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSubSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSubSparam.TextEnglish = "bdrvIchargeFullRange"
                tmpSubSparam.TextGerman = "bdrvIchargeFullRange"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide"
                tmpSubSparam.HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide"
                tmpSubSparam.PCOrder = 123
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 123.
                bdrvIchargeDischargeFullRange.Add(column, tmpSubSparam)

                column = 124
                tmpSubSparam = New SParameterDefinition
                ' The discharge range bit gets ID 7195, which is read directly by the 7194 case.
                tmpSubSparam.ParameterID += iFactoryOffset + 95
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange"
                ' FW_PARAMETER, so the write takes the 7195 case and copies the flag of the chosen
                ' discharge current.
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' This is bit 1 of the byte. Bits 2 to 7 are not assigned to any sub-field.
                tmpSubSparam.Bitoffset = 1
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 1
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSubSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSubSparam.TextEnglish = "bdrvIdischargeFullRange"
                tmpSubSparam.TextGerman = "bdrvIdischargeFullRange"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide"
                tmpSubSparam.HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide"
                tmpSubSparam.PCOrder = 124
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 124.
                bdrvIchargeDischargeFullRange.Add(column, tmpSubSparam)

                ' This attaches the two range bits to the container before it is added to
                ' paramDefinitions.
                tmpSparam.ParameterList = bdrvIchargeDischargeFullRange
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' The container is one byte, although only its two lowest bits carry sub-fields.
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = ""
                tmpSparam.TextGerman = ""
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 122
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the container under row 122, between the two selectors and the dead
                ' time.
                paramDefinitions.Add(row, tmpSparam)

                row = 125
                ' On write the value is multiplied by 20 before storing. Max 12.75 µs × 20 = 255
                ' keeps it within 8 bits, and the default 1 µs is stored as 20.
                tmpSparam = New SParameterDefinition
                ' bdrvDeadTime gets ID 7196.
                tmpSparam.ParameterID += iFactoryOffset + 96
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "bdrvDeadTime"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 12.75
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = 20
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                ' This has no ID-specific case, so the write only applies the Multiplier of 20.
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Dead Time"
                tmpSparam.TextGerman = "Dead Time"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal."
                tmpSparam.HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal."
                tmpSparam.PCOrder = 125
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = "µs"
                ' Two decimals match the 0.05 µs size of one stored count.
                tmpSparam.NumericPrecision = 2
                tmpSparam.DefaultValue = 1
                ' This adds the definition under row 125.
                paramDefinitions.Add(row, tmpSparam)

                row = 126
                ' The conversion functions are attached, but there is no ID-specific case and no
                ' Scaling or Multiplier, so the value is stored as entered. Max 255 is the top of
                ' the 8-bit field.
                tmpSparam = New SParameterDefinition
                ' chargePumpStartupTimeMs gets ID 7237.
                tmpSparam.ParameterID += iFactoryOffset + 137
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "chargePumpStartupTimeMs"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 255
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Charge Pump ON Time"
                tmpSparam.TextGerman = "Charge Pump ON Time"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
                tmpSparam.HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects."
                tmpSparam.PCOrder = 126
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = "ms"
                tmpSparam.NumericPrecision = 0
                ' The default of 30 ms is stored as 30, because the conversion leaves it
                ' unchanged.
                tmpSparam.DefaultValue = 30
                ' This adds the definition under row 126.
                paramDefinitions.Add(row, tmpSparam)

                row = 130
                tmpSparam = New SParameterDefinition
                ' This padding row gets ID 7284, lower than the other padding IDs although it
                ' comes later in the rows.
                tmpSparam.ParameterID += iFactoryOffset + 184
                tmpSparam.Responsibility = ""
                tmpSparam.Description = "Unused/Padding"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Unused/Padding"
                tmpSparam.TextGerman = "Unused/Padding"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 130
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the padding byte under row 130.
                paramDefinitions.Add(row, tmpSparam)

                row = 147
                ' The nine sub-fields tile all 16 bits: 1 + 2 + 2 + 2 + 3 + 1 + 1 + 2 + 2.
                ' Changing one width or offset requires shifting the following sub-fields.
                tmpSparam = New SParameterDefinition
                ' The container for the drain-source and cross-current settings gets ID 7238. Its
                ' sub-fields use 7239 to 7247.
                tmpSparam.ParameterID += iFactoryOffset + 138
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "drain_source_mon_settings"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' Column keys 148 to 156 continue from row 147 and match the sub-fields' PCOrder.
                column = 148
                Dim drain_source_mon_settings As New SortedList(Of Integer, SParameterDefinition)

                tmpSubSparam = New SParameterDefinition
                ' bdrvDsmonOverrideEnabled gets ID 7239.
                tmpSubSparam.ParameterID += iFactoryOffset + 139
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvDsmonOverrideEnabled"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' This is bit 0 of the 16-bit word.
                tmpSubSparam.Bitcount = 1
                tmpSubSparam.Bitoffset = 0
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Bridge Drv Drain-Source Mon"
                tmpSubSparam.TextGerman = "Bridge Drv Drain-Source Mon"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring."
                tmpSubSparam.HelpTextGerman = "Enable override values for bridge driver drain-source monitoring."
                tmpSubSparam.PCOrder = 148
                ' A CHECKBOX on a 1-bit field, so it stores 0 or 1.
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 148.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 149
                tmpSubSparam = New SParameterDefinition
                ' bdrvDsmonHSFilterTime gets ID 7240.
                tmpSubSparam.ParameterID += iFactoryOffset + 140
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvDsmonHSFilterTime"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Two bits at offset 1 give bits 1 and 2, which hold codes 0 to 3.
                tmpSubSparam.Bitcount = 2
                tmpSubSparam.Bitoffset = 1
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Drain-Source Mon High Side Filter Time"
                tmpSubSparam.TextGerman = "Drain-Source Mon High Side Filter Time"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection."
                tmpSubSparam.HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection."
                tmpSubSparam.PCOrder = 149
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 149.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 150
                tmpSubSparam = New SParameterDefinition
                ' bdrvDsmonLSFilterTime gets ID 7241.
                tmpSubSparam.ParameterID += iFactoryOffset + 141
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvDsmonLSFilterTime"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Two bits at offset 3 give bits 3 and 4, which hold codes 0 to 3.
                tmpSubSparam.Bitcount = 2
                tmpSubSparam.Bitoffset = 3
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Drain-Source Mon Low Side Filter Time"
                tmpSubSparam.TextGerman = "Drain-Source Mon Low Side Filter Time"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection."
                tmpSubSparam.HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection."
                tmpSubSparam.PCOrder = 150
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 150.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 151
                tmpSubSparam = New SParameterDefinition
                ' bdrvDsmonBlankingTime gets ID 7242.
                tmpSubSparam.ParameterID += iFactoryOffset + 142
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvDsmonBlankingTime"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Two bits at offset 5 give bits 5 and 6, which hold codes 0 to 3.
                tmpSubSparam.Bitcount = 2
                tmpSubSparam.Bitoffset = 5
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Drain-Source Mon Blanking Time"
                tmpSubSparam.TextGerman = "Drain-Source Mon Blanking Time"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection."
                tmpSubSparam.HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection."
                tmpSubSparam.PCOrder = 151
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default code of 2 fits the 2-bit field.
                tmpSubSparam.DefaultValue = 2
                ' This adds the definition under column 151.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 152
                tmpSubSparam = New SParameterDefinition
                ' bdrvDsmonVThresh gets ID 7243.
                tmpSubSparam.ParameterID += iFactoryOffset + 143
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvDsmonVThresh"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Three bits at offset 7 give bits 7 to 9, which hold codes 0 to 7. This is the
                ' only 3-bit sub-field in this word.
                tmpSubSparam.Bitcount = 3
                tmpSubSparam.Bitoffset = 7
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Drain-Source Mon Voltage Threshold"
                tmpSubSparam.TextGerman = "Drain-Source Mon Voltage Threshold"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection."
                tmpSubSparam.HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection."
                tmpSubSparam.PCOrder = 152
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default code of 3 fits the 3-bit field.
                tmpSubSparam.DefaultValue = 3
                ' This adds the definition under column 152.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 153
                tmpSubSparam = New SParameterDefinition
                ' bdrvCcpOverrideEnabled gets ID 7244.
                tmpSubSparam.ParameterID += iFactoryOffset + 144
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvCcpOverrideEnabled"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' This is bit 10, the first of the two single-bit cross-current flags.
                tmpSubSparam.Bitoffset = 10
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Cross-Current Protection Override"
                tmpSubSparam.TextGerman = "Cross-Current Protection Override"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver cross-current protection override enable."
                tmpSubSparam.HelpTextGerman = "Bridge driver cross-current protection override enable."
                tmpSubSparam.PCOrder = 153
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 153.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 154
                tmpSubSparam = New SParameterDefinition
                ' bdrvCcpDisable gets ID 7245.
                tmpSubSparam.ParameterID += iFactoryOffset + 145
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvCcpDisable"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' This is bit 11, directly after the override flag.
                tmpSubSparam.Bitoffset = 11
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Disable Cross-Current Protection"
                tmpSubSparam.TextGerman = "Disable Cross-Current Protection"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver cross-current protection disable."
                tmpSubSparam.HelpTextGerman = "Bridge driver cross-current protection disable."
                tmpSubSparam.PCOrder = 154
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 154.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 155
                tmpSubSparam = New SParameterDefinition
                ' bdrvCcpTimsel gets ID 7246.
                tmpSubSparam.ParameterID += iFactoryOffset + 146
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvCcpTimsel"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Two bits at offset 12 give bits 12 and 13, which hold codes 0 to 3.
                tmpSubSparam.Bitcount = 2
                tmpSubSparam.Bitoffset = 12
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Cross-Current Prot Time"
                tmpSubSparam.TextGerman = "Cross-Current Prot Time"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver cross-current protection time selection."
                tmpSubSparam.HelpTextGerman = "Bridge driver cross-current protection time selection."
                tmpSubSparam.PCOrder = 155
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default code of 1 fits the 2-bit field.
                tmpSubSparam.DefaultValue = 1
                ' This adds the definition under column 155.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                column = 156
                tmpSubSparam = New SParameterDefinition
                ' bdrvCcpTimmul gets ID 7247, the last sub-field ID of this word.
                tmpSubSparam.ParameterID += iFactoryOffset + 147
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "bdrvCcpTimmul"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Two bits at offset 14 give bits 14 and 15, which complete the 16-bit word.
                tmpSubSparam.Bitcount = 2
                tmpSubSparam.Bitoffset = 14
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "Cross-Current Prot Time Multiplier"
                tmpSubSparam.TextGerman = "Cross-Current Prot Time Multiplier"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection."
                tmpSubSparam.HelpTextGerman = "Bridge driver cross-current protection time multiplier selection."
                tmpSubSparam.PCOrder = 156
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 156.
                drain_source_mon_settings.Add(column, tmpSubSparam)

                ' This attaches all nine sub-fields before the container is added.
                tmpSparam.ParameterList = drain_source_mon_settings
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' The 16 bits match the widths of the nine sub-fields added together.
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = ""
                tmpSparam.TextGerman = ""
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 147
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the container under row 147.
                paramDefinitions.Add(row, tmpSparam)

                row = 170
                ' The default 127 is the largest value a signed 8-bit field holds, and it is the
                ' value the help text assigns to using the default calibration. Min and Max are
                ' left to the datatype limits, which are -128..127.
                tmpSparam = New SParameterDefinition
                ' calibrationValuesVs.offset gets ID 7269.
                tmpSparam.ParameterID += iFactoryOffset + 169
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "calibrationValuesVs.offset"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                ' SIGNED 8-bit, so the range is -128 to 127 and 127 is the top of it.
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Vs Offset"
                tmpSparam.TextGerman = "Vs Offset"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Offset correction of Vs (supply voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                tmpSparam.HelpTextGerman = "Offset correction of Vs (supply voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                tmpSparam.PCOrder = 170
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = 127
                ' This adds the definition under row 170. It has no conversion functions, so the
                ' value is stored as entered.
                paramDefinitions.Add(row, tmpSparam)

                row = 171
                ' As with the Vs offset, the default 127 is both the signed 8-bit maximum and the
                ' value the help text assigns to the default calibration.
                tmpSparam = New SParameterDefinition
                ' calibrationValuesVs.gain gets ID 7270.
                tmpSparam.ParameterID += iFactoryOffset + 170
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "calibrationValuesVs.gain"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                ' SIGNED 8-bit, the same range as the Vs offset.
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Vs Gain"
                tmpSparam.TextGerman = "Vs Gain"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Gain correction of Vs (supply voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                tmpSparam.HelpTextGerman = "Gain correction of Vs (supply voltage) measurement
If set to 127, Infineon default calibration values from 100TP page are used."
                tmpSparam.PCOrder = 171
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = 127
                ' This adds the definition under row 171.
                paramDefinitions.Add(row, tmpSparam)

                row = 173
                ' The stored value is the entered value × 1024. The Min of -32 becomes -32768, the
                ' bottom of the signed 16-bit range, and the Max of 31.9 becomes 32665.6, which
                ' rounds to 32666.
                tmpSparam = New SParameterDefinition
                ' calibrationValuesVdh.offset gets ID 7271.
                tmpSparam.ParameterID += iFactoryOffset + 171
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "calibrationValuesVdh.offset"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = -32
                tmpSparam.Max = 31.9
                tmpSparam.Scaling = -10
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Vdh Offset"
                tmpSparam.TextGerman = "Vdh Offset"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Offset correction of Vdh voltage measurement."
                tmpSparam.HelpTextGerman = "Offset correction of Vdh voltage measurement."
                tmpSparam.PCOrder = 173
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                ' Example: an entry of 0.05 becomes 51.2 after ×1024 and is stored as 51.
                tmpSparam.NumericPrecision = 1
                tmpSparam.DefaultValue = Nothing
                ' This adds the definition under row 173.
                paramDefinitions.Add(row, tmpSparam)

                row = 174
                ' The stored value is the entered value × 16384. The default 1.0 becomes 16384,
                ' the Min of -2 becomes -32768, and the Max of 1.99 becomes about 32604.
                tmpSparam = New SParameterDefinition
                ' calibrationValuesVdh.gain gets ID 7272.
                tmpSparam.ParameterID += iFactoryOffset + 172
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "calibrationValuesVdh.gain"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = -2
                tmpSparam.Max = 1.99
                ' A Scaling of -14 multiplies by 16384, so one count is about 0.000061.
                tmpSparam.Scaling = -14
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Vdh Gain"
                tmpSparam.TextGerman = "Vdh Gain"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Gain correction of Vdh (monitoring voltage) measurement."
                tmpSparam.HelpTextGerman = "Gain correction of Vdh (monitoring voltage) measurement."
                tmpSparam.PCOrder = 174
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                ' Two decimals are coarser than one count of about 0.000061, so neighbouring
                ' stored values can show the same text.
                tmpSparam.NumericPrecision = 2
                tmpSparam.DefaultValue = 1
                ' This adds the definition under row 174.
                paramDefinitions.Add(row, tmpSparam)

                row = 175
                tmpSparam = New SParameterDefinition
                ' This padding entry gets ID 7285.
                tmpSparam.ParameterID += iFactoryOffset + 185
                tmpSparam.Responsibility = ""
                tmpSparam.Description = "Unused/Padding"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' This is the only 16-bit padding entry. All the other padding rows are one byte.
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Unused/Padding"
                tmpSparam.TextGerman = "Unused/Padding"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 175
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the padding under row 175.
                paramDefinitions.Add(row, tmpSparam)

                row = 180
                ' The ten sub-fields tile all 32 bits, from calibEnable at bit 0 to
                ' measurementMode at bits 30–31.
                tmpSparam = New SParameterDefinition
                ' The Vs measurement container gets ID 7225. Its sub-fields use 7273 to 7282.
                tmpSparam.ParameterID += iFactoryOffset + 125
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "mcalmeasurementcore_mon_settings"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.COMPLEX

                ' Column keys 181 to 190 continue from row 180 and match the sub-fields' PCOrder.
                column = 181
                Dim mcalmeasurementcore_mon_settings As New SortedList(Of Integer, SParameterDefinition)

                tmpSubSparam = New SParameterDefinition
                ' calibEnable gets ID 7273.
                tmpSubSparam.ParameterID += iFactoryOffset + 173
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "calibEnable"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' This is bit 0 of the 32-bit word.
                tmpSubSparam.Bitcount = 1
                tmpSubSparam.Bitoffset = 0
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "calibEnable"
                tmpSubSparam.TextGerman = "calibEnable"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel."
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel."
                tmpSubSparam.PCOrder = 181
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' Enabled by default, the same as outputFilterSelect.
                tmpSubSparam.DefaultValue = 1
                ' This adds the definition under column 181.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 182
                tmpSubSparam = New SParameterDefinition
                ' outputFilterSelect gets ID 7274.
                tmpSubSparam.ParameterID += iFactoryOffset + 174
                tmpSubSparam.Responsibility = "EL"
                tmpSubSparam.Description = "outputFilterSelect"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 1
                ' This is bit 1, directly after calibEnable.
                tmpSubSparam.Bitoffset = 1
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = Nothing
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "outputFilterSelect"
                tmpSubSparam.TextGerman = "outputFilterSelect"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel."
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel."
                tmpSubSparam.PCOrder = 182
                tmpSubSparam.InputControl = EnumInputControl.CHECKBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = 1
                ' This adds the definition under column 182.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 183
                ' This 8-bit value occupies bits 2–9 and is stored as entered. It is limited to
                ' 24..226 even though the field could hold 0..255.
                tmpSubSparam = New SParameterDefinition
                ' lowerTriggerLevel gets ID 7275.
                tmpSubSparam.ParameterID += iFactoryOffset + 175
                ' Responsibility can hold several tags separated by semicolons.
                tmpSubSparam.Responsibility = "EL;FW"
                tmpSubSparam.Description = "lowerTriggerLevel"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 8
                tmpSubSparam.Bitoffset = 2
                tmpSubSparam.Min = 24
                tmpSubSparam.Max = 226
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "lowerTriggerLevel"
                tmpSubSparam.TextGerman = "lowerTriggerLevel"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                tmpSubSparam.PCOrder = 183
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default of 71 lies inside the 24 to 226 limits.
                tmpSubSparam.DefaultValue = 71
                ' This adds the definition under column 183.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 184
                ' This sits at bits 10–17 with the same 24..226 limit as lowerTriggerLevel.
                tmpSubSparam = New SParameterDefinition
                ' upperTriggerLevel gets ID 7276.
                tmpSubSparam.ParameterID += iFactoryOffset + 176
                tmpSubSparam.Responsibility = "EL;FW"
                tmpSubSparam.Description = "upperTriggerLevel"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 8
                ' Eight bits at offset 10 give bits 10 to 17.
                tmpSubSparam.Bitoffset = 10
                tmpSubSparam.Min = 24
                tmpSubSparam.Max = 226
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "upperTriggerLevel"
                tmpSubSparam.TextGerman = "upperTriggerLevel"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided."
                tmpSubSparam.PCOrder = 184
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default of 101 is above the lower trigger default of 71. The limits alone do
                ' not require that order.
                tmpSubSparam.DefaultValue = 101
                ' This adds the definition under column 184.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 185
                tmpSubSparam = New SParameterDefinition
                ' filterCoefficients gets ID 7277.
                tmpSubSparam.ParameterID += iFactoryOffset + 177
                tmpSubSparam.Responsibility = "EL;FW"
                tmpSubSparam.Description = "filterCoefficients"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Two bits at offset 18 give bits 18 and 19, and Max 3 allows all four codes.
                tmpSubSparam.Bitcount = 2
                tmpSubSparam.Bitoffset = 18
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 3
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "filterCoefficients"
                tmpSubSparam.TextGerman = "filterCoefficients"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal."
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal."
                tmpSubSparam.PCOrder = 185
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                ' Four combobox entries, one for each 2-bit code.
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {EnumFilterCoefficientsWeights.ONE_HALF, EnumFilterCoefficientsWeights.ONE_QUARTER, EnumFilterCoefficientsWeights.ONE_EIGHTH, EnumFilterCoefficientsWeights.ONE_SIXTEENTH}
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default code of 2 fits the 2-bit field.
                tmpSubSparam.DefaultValue = 2
                ' This adds the definition under column 185.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 186
                ' With 3 bits, Max 7 is the largest code. Following the help text, 7 means 1 << 7
                ' = 128 samples.
                tmpSubSparam = New SParameterDefinition
                ' lowerTriggerTime gets ID 7278.
                tmpSubSparam.ParameterID += iFactoryOffset + 178
                tmpSubSparam.Responsibility = "EL;FW"
                tmpSubSparam.Description = "lowerTriggerTime"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 3
                ' This 3-bit field sits at offset 20, so it covers bits 20 to 22.
                tmpSubSparam.Bitoffset = 20
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 7
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "lowerTriggerTime"
                tmpSubSparam.TextGerman = "lowerTriggerTime"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)"
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)"
                tmpSubSparam.PCOrder = 186
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 186.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 187
                tmpSubSparam = New SParameterDefinition
                ' lowerHysteresis gets ID 7279.
                tmpSubSparam.ParameterID += iFactoryOffset + 179
                tmpSubSparam.Responsibility = "EL;FW"
                tmpSubSparam.Description = "lowerHysteresis"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                ' Two bits at offset 23 give bits 23 and 24, and Max 3 allows all four codes.
                tmpSubSparam.Bitcount = 2
                tmpSubSparam.Bitoffset = 23
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 3
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "lowerHysteresis"
                tmpSubSparam.TextGerman = "lowerHysteresis"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold"
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold"
                tmpSubSparam.PCOrder = 187
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                ' The four EnumHysteresis entries cover the four 2-bit codes.
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default code of 1 fits the 2-bit field, and upperHysteresis uses the same
                ' default.
                tmpSubSparam.DefaultValue = 1
                ' This adds the definition under column 187.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 188
                tmpSubSparam = New SParameterDefinition
                ' upperTriggerTime gets ID 7280.
                tmpSubSparam.ParameterID += iFactoryOffset + 180
                ' This is the only field in this layout with three Responsibility tags.
                tmpSubSparam.Responsibility = "EL;FW;TEST"
                tmpSubSparam.Description = "upperTriggerTime"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 3
                ' This 3-bit field sits at offset 25, so it covers bits 25 to 27, and Max 7 allows
                ' every code.
                tmpSubSparam.Bitoffset = 25
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 7
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "upperTriggerTime"
                tmpSubSparam.TextGerman = "upperTriggerTime"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)"
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)"
                tmpSubSparam.PCOrder = 188
                tmpSubSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum])
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 188.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 189
                tmpSubSparam = New SParameterDefinition
                ' upperHysteresis gets ID 7281.
                tmpSubSparam.ParameterID += iFactoryOffset + 181
                tmpSubSparam.Responsibility = "EL;FW"
                tmpSubSparam.Description = "upperHysteresis"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 2
                ' Two bits at offset 28 give bits 28 and 29.
                tmpSubSparam.Bitoffset = 28
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 3
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "upperHysteresis"
                tmpSubSparam.TextGerman = "upperHysteresis"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold"
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold"
                tmpSubSparam.PCOrder = 189
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {EnumHysteresis.OFF, EnumHysteresis.FOUR, EnumHysteresis.EIGHT, EnumHysteresis.SIXTEEN}
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                ' The default code of 1 is the same as lowerHysteresis.
                tmpSubSparam.DefaultValue = 1
                ' This adds the definition under column 189.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                column = 190
                ' The field has 2 bits, but Max 2 excludes the code 3. The three combobox entries
                ' match codes 0..2.
                tmpSubSparam = New SParameterDefinition
                ' measurementMode gets ID 7282, the last sub-field ID of this word.
                tmpSubSparam.ParameterID += iFactoryOffset + 182
                tmpSubSparam.Responsibility = "EL;FW"
                tmpSubSparam.Description = "measurementMode"
                tmpSubSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSubSparam.ParameterTypeEn = EnumFWParameterType.BITELEMENT
                tmpSubSparam.ParameterList = Nothing
                tmpSubSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSubSparam.Bitcount = 2
                ' Offset 30 with two bits covers bits 30 and 31, the top of the word.
                tmpSubSparam.Bitoffset = 30
                tmpSubSparam.Min = Nothing
                tmpSubSparam.Max = 2
                tmpSubSparam.Scaling = Nothing
                tmpSubSparam.Multiplier = Nothing
                tmpSubSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSubSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSubSparam.ConvertFunctionToFW = Nothing
                tmpSubSparam.ConvertFunctionToPC = Nothing
                tmpSubSparam.TextEnglish = "measurementMode"
                tmpSubSparam.TextGerman = "measurementMode"
                tmpSubSparam.GroupNameEnglish = ""
                tmpSubSparam.GroupNameGerman = ""
                tmpSubSparam.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal"
                tmpSubSparam.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal"
                tmpSubSparam.PCOrder = 190
                tmpSubSparam.InputControl = EnumInputControl.COMBOBOX
                tmpSubSparam.ComboboxElements = New List(Of [Enum]) From {EnumMeasurementMode.UPPER_LOWER_VOLT_LMT, EnumMeasurementMode.LOWER_VOLT_LIMIT, EnumMeasurementMode.UPPER_VOLT_LIMIT}
                tmpSubSparam.EnableComboboxValueInput = False
                tmpSubSparam.Unit = ""
                tmpSubSparam.NumericPrecision = 0
                tmpSubSparam.DefaultValue = Nothing
                ' This adds the definition under column 190.
                mcalmeasurementcore_mon_settings.Add(column, tmpSubSparam)

                ' This attaches the ten sub-fields before the container is added.
                tmpSparam.ParameterList = mcalmeasurementcore_mon_settings
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                ' The 32 bits match the sub-field widths added together: 1 + 1 + 8 + 8 + 2 + 3 + 2
                ' + 3 + 2 + 2.
                tmpSparam.Bitcount = 32
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = ""
                tmpSparam.TextGerman = ""
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.PCOrder = 180
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the container under row 180.
                paramDefinitions.Add(row, tmpSparam)

                row = 200
                ' The stored value is volts × 1024. The default 29 V becomes 29696.
                tmpSparam = New SParameterDefinition
                ' upperVsLimit gets ID 7220.
                tmpSparam.ParameterID += iFactoryOffset + 120
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "upperVsLimit"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 100
                tmpSparam.Scaling = -10
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Upper VS Limit"
                tmpSparam.TextGerman = "Upper VS Limit"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
                tmpSparam.HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc."
                tmpSparam.PCOrder = 200
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = "V"
                ' One decimal is 0.1 V, which is about 102 counts at ×1024.
                tmpSparam.NumericPrecision = 1
                tmpSparam.DefaultValue = 29
                ' This adds the definition under row 200.
                paramDefinitions.Add(row, tmpSparam)

                row = 201
                ' With the same ×1024 scaling, the default 11.5 V is stored as 11776.
                tmpSparam = New SParameterDefinition
                ' lowerVsLimit gets ID 7221.
                tmpSparam.ParameterID += iFactoryOffset + 121
                tmpSparam.Responsibility = "EL"
                tmpSparam.Description = "lowerVsLimit"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 100
                ' The same ×1024 scaling as the upper limit, so the two limits are stored in the
                ' same units.
                tmpSparam.Scaling = -10
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "Lower VS Limit"
                tmpSparam.TextGerman = "Lower VS Limit"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
                tmpSparam.HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc."
                tmpSparam.PCOrder = 201
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = "V"
                tmpSparam.NumericPrecision = 1
                tmpSparam.DefaultValue = 11.5
                ' This adds the definition under row 201.
                paramDefinitions.Add(row, tmpSparam)

                row = 202
                ' Max 10000 ms fits within the unsigned 16-bit field.
                tmpSparam = New SParameterDefinition
                ' bootErrorDetectionTimeout gets ID 7222.
                tmpSparam.ParameterID += iFactoryOffset + 122
                tmpSparam.Responsibility = "FW"
                tmpSparam.Description = "bootErrorDetectionTimeout"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 10000
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "Boot Error Detection Time"
                tmpSparam.TextGerman = "Boot Error Detection Time"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage."
                tmpSparam.HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage."
                tmpSparam.PCOrder = 202
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = "ms"
                tmpSparam.NumericPrecision = 0
                ' The default of 5000 ms is half of the 10000 ms maximum and is stored as entered.
                tmpSparam.DefaultValue = 5000
                ' This adds the definition under row 202.
                paramDefinitions.Add(row, tmpSparam)

                row = 205
                ' The stored value is the entered value × 32768. The Max of 0.0015 becomes 49.152,
                ' which is stored as 49. One count is about 0.00003, so only four displayed
                ' decimals carry meaning.
                tmpSparam = New SParameterDefinition
                ' lockInAmpQuadraticCoefficient gets ID 7248.
                tmpSparam.ParameterID += iFactoryOffset + 148
                tmpSparam.Responsibility = "FAE;ME"
                tmpSparam.Description = "lockInAmpQuadraticCoefficient"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                ' SIGNED, so negative coefficients down to the Min of -0.0015 are stored as
                ' negative counts, for example -49.
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = -0.0015
                tmpSparam.Max = 0.0015
                tmpSparam.Scaling = -15
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "lockInAmpQuadraticCoefficient"
                tmpSparam.TextGerman = "lockInAmpQuadraticCoefficient"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated."
                tmpSparam.HelpTextGerman = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated."
                tmpSparam.PCOrder = 205
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 4
                tmpSparam.DefaultValue = Nothing
                ' This adds the definition under row 205.
                paramDefinitions.Add(row, tmpSparam)

                row = 206
                ' The stored value is the entered value × 4096. The default 1.0 becomes 4096, and
                ' ±7 becomes ±28672.
                tmpSparam = New SParameterDefinition
                ' lockInAmpLinearCoefficient gets ID 7249.
                tmpSparam.ParameterID += iFactoryOffset + 149
                tmpSparam.Responsibility = "FAE;ME"
                tmpSparam.Description = "lockInAmpLinearCoefficient"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.SIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = -7
                tmpSparam.Max = 7
                tmpSparam.Scaling = -12
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = AddressOf ScaleToFWFunction
                tmpSparam.ConvertFunctionToPC = AddressOf ScaleToPCFunction
                tmpSparam.TextEnglish = "lockInAmpLinearCoefficient"
                tmpSparam.TextGerman = "lockInAmpLinearCoefficient"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0."
                tmpSparam.HelpTextGerman = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0."
                tmpSparam.PCOrder = 206
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                ' Four decimals are against a step of 1/4096, about 0.000244, so the fourth
                ' decimal is not an exact count.
                tmpSparam.NumericPrecision = 4
                tmpSparam.DefaultValue = 1
                ' This adds the definition under row 206.
                paramDefinitions.Add(row, tmpSparam)

                row = 207
                tmpSparam = New SParameterDefinition
                ' lockInAmpConstant gets ID 7250.
                tmpSparam.ParameterID += iFactoryOffset + 150
                tmpSparam.Responsibility = "FAE;ME"
                tmpSparam.Description = "lockInAmpConstant"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.SIGNED
                ' SIGNED 16-bit with no Scaling, so the constant is a whole number from -32768 to
                ' 32767, matching NumericPrecision 0.
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = Nothing
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "lockInAmpConstant"
                tmpSparam.TextGerman = "lockInAmpConstant"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Constant term for quadratic polynomial calculation."
                tmpSparam.HelpTextGerman = "Constant term for quadratic polynomial calculation."
                tmpSparam.PCOrder = 207
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = Nothing
                ' This adds the definition under row 207.
                paramDefinitions.Add(row, tmpSparam)

                row = 208
                ' Max 32767 limits this unsigned 16-bit field to its lower half.
                tmpSparam = New SParameterDefinition
                ' brokenSensorAbsLimit gets ID 7255.
                tmpSparam.ParameterID += iFactoryOffset + 155
                tmpSparam.Responsibility = "ME;FW"
                tmpSparam.Description = "brokenSensorAbsLimit"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                tmpSparam.Max = 32767
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "brokenSensorAbsLimit"
                tmpSparam.TextGerman = "brokenSensorAbsLimit"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected."
                tmpSparam.HelpTextGerman = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected."
                tmpSparam.PCOrder = 208
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                ' The default of 29490 lies below the 32767 Max.
                tmpSparam.DefaultValue = 29490
                ' This adds the definition under row 208.
                paramDefinitions.Add(row, tmpSparam)

                row = 209
                tmpSparam = New SParameterDefinition
                ' brokenSensorDeltaLimit gets ID 7256.
                tmpSparam.ParameterID += iFactoryOffset + 156
                tmpSparam.Responsibility = "ME;FW"
                tmpSparam.Description = "brokenSensorDeltaLimit"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                ' The same lower-half cap as the absolute limit.
                tmpSparam.Max = 32767
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "brokenSensorDeltaLimit"
                tmpSparam.TextGerman = "brokenSensorDeltaLimit"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected."
                tmpSparam.HelpTextGerman = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected."
                tmpSparam.PCOrder = 209
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                ' The default of 9830 is stored as entered, because there is no conversion
                ' function.
                tmpSparam.DefaultValue = 9830
                ' This adds the definition under row 209.
                paramDefinitions.Add(row, tmpSparam)

                row = 210
                tmpSparam = New SParameterDefinition
                ' brokenSensorHighpassFilterLimit gets ID 7257.
                tmpSparam.ParameterID += iFactoryOffset + 157
                tmpSparam.Responsibility = "ME;FW"
                tmpSparam.Description = "brokenSensorHighpassFilterLimit"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 16
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = Nothing
                ' The same 32767 cap as the other broken-sensor limits.
                tmpSparam.Max = 32767
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "brokenSensorHighpassFilterLimit"
                tmpSparam.TextGerman = "brokenSensorHighpassFilterLimit"
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected."
                tmpSparam.HelpTextGerman = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected."
                tmpSparam.PCOrder = 210
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                ' The default of 1500 is stored as entered.
                tmpSparam.DefaultValue = 1500
                ' This adds the definition under row 210.
                paramDefinitions.Add(row, tmpSparam)

                row = 211
                ' Min 1 and Max 16 confine the factor well within the 8-bit field, and the default
                ' is the lowest allowed value.
                tmpSparam = New SParameterDefinition
                ' brokenSensorHighpassFilterFactor gets ID 7258.
                tmpSparam.ParameterID += iFactoryOffset + 158
                tmpSparam.Responsibility = "ME;FW"
                tmpSparam.Description = "brokenSensorHighpassFilterFactor"
                tmpSparam.ParamClassificationEn = EnumParameterClassification.PARAMETER
                tmpSparam.ParameterTypeEn = EnumFWParameterType.PARAMETER
                tmpSparam.ParameterList = Nothing
                tmpSparam.SignedEn = EnumSigned.UNSIGNED
                tmpSparam.Bitcount = 8
                tmpSparam.Bitoffset = 0
                tmpSparam.Min = 1
                tmpSparam.Max = 16
                tmpSparam.Scaling = Nothing
                tmpSparam.Multiplier = Nothing
                tmpSparam.ACL = EnumAccessControl.READ_WRITE
                tmpSparam.CustomerVisibility = EnumAccessControl.NO_ACCESS
                tmpSparam.ConvertFunctionToFW = Nothing
                tmpSparam.ConvertFunctionToPC = Nothing
                tmpSparam.TextEnglish = "brokenSensorHighpassFilterFactor "
                tmpSparam.TextGerman = "brokenSensorHighpassFilterFactor "
                tmpSparam.GroupNameEnglish = ""
                tmpSparam.GroupNameGerman = ""
                tmpSparam.HelpTextEnglish = "Filter factor of the 1. order high-pass filter for the broken sensor detection."
                tmpSparam.HelpTextGerman = "Filter factor of the 1. order high-pass filter for the broken sensor detection."
                tmpSparam.PCOrder = 211
                tmpSparam.InputControl = EnumInputControl.TEXTBOX
                tmpSparam.ComboboxElements = New List(Of [Enum])
                tmpSparam.EnableComboboxValueInput = False
                tmpSparam.Unit = ""
                tmpSparam.NumericPrecision = 0
                tmpSparam.DefaultValue = 1
                ' This adds the last row, 211. Every row is now in paramDefinitions before the
                ' combobox loop and the limit step run.
                paramDefinitions.Add(row, tmpSparam)

                ' 7192 and 7194 are declared with empty combobox lists, so this loop is their only
                ' source of entries. Enum.GetValues returns the members in order of their
                ' underlying values. Only top-level rows are visited, which is enough because both
                ' IDs are top-level rows.
                For Each item As KeyValuePair(Of Integer, SParameterDefinition) In paramDefinitions
                    ' The match is on ParameterID, not on the row key, so moving either selector
                    ' to another row keeps it working. A selector moved into a COMPLEX
                    ' ParameterList would not be reached, because only top-level rows are visited.
                    ' Or evaluates both comparisons, which is harmless here.
                    If item.Value.ParameterID = 7192 Or item.Value.ParameterID = 7194 Then
                        'It's not possible to use complex list object as parameters combobox elements.
                        item.Value.ComboboxElements.AddRange(System.Enum.GetValues(GetType(EnumChargeDischargeCurrentFullRange)).Cast(Of [Enum]).ToList())
                    End If
                Next

                ' These are the PC IDs that the derived firmware writes depend on: the two trim
                ' selectors, the shunt value, the gain, and the two denominator exponents. The
                ' Where clause skips IDs that are already present, so 7161 is not added twice. The
                ' list ends up as 7192, 7194, 7161, 7158, 7266, 7268.
                lstParameterBaseFWCalculation.AddRange(From x In {7192} Where Not lstParameterBaseFWCalculation.Contains(x))
                ' The discharge selector 7194 follows 7192 in the list, in the same order as their
                ' rows.
                lstParameterBaseFWCalculation.AddRange(From x In {7194} Where Not lstParameterBaseFWCalculation.Contains(x))
                lstParameterBaseFWCalculation.AddRange(From x In {7161} Where Not lstParameterBaseFWCalculation.Contains(x))
                ' The inputs for factorIDc_numerator (7265) are the gain, the shunt, and the
                ' exponent 7266.
                lstParameterBaseFWCalculation.AddRange(From x In {7158, 7161, 7266} Where Not lstParameterBaseFWCalculation.Contains(x))
                ' The inputs for phasecurrentToCountsFactor_numerator (7267) are the gain, the
                ' shunt, and the exponent 7268.
                lstParameterBaseFWCalculation.AddRange(From x In {7158, 7161, 7268} Where Not lstParameterBaseFWCalculation.Contains(x))
                ' Distinct keeps the first occurrence of each ID, so the order of the list is
                ' preserved.
                lstParameterBaseFWCalculation = lstParameterBaseFWCalculation.Distinct().ToList()

                'apply the minimum and maximum values for the datatype to all parameters which have no special Min and Max value
                paramDefinitions = SetMinMaxDataTypeLimits(paramDefinitions, True)

                'Save in flat dictionary
                Dim defaultDebugLevel As Integer = iDefaultDebugLevel
                ' The debug level is forced to 1 while the flat structure is built, and the saved
                ' level is put back right after.
                iDefaultDebugLevel = 1
                ' Removing the entry before calling Add lets a rebuild replace the definitions for
                ' the version, where Dictionary.Add on its own would throw on the existing key.
                If Me.oParameterSetDefinitionsDict.ContainsKey(version) Then Me.oParameterSetDefinitionsDict.Remove(version)
                ' The flat copy is built from paramDefinitions after the datatype limits have been
                ' applied, so it carries those Min and Max values.
                Me.oParameterSetDefinitionsDict.Add(version, Me.GetFlatParameterStructure(paramDefinitions, version))
                ' The saved level is restored only after GetFlatParameterStructure returns
                ' normally. These statements are not in a Try block, so an exception there leaves
                ' the level at 1.
                iDefaultDebugLevel = defaultDebugLevel

                ' Both the row-ordered definitions and the dependency list are replaced per
                ' version in the same way as the flat dictionary.
                If Me.oParameterSetDefinitions.ContainsKey(version) Then Me.oParameterSetDefinitions.Remove(version)
                ' The object stored here is the one returned by SetMinMaxDataTypeLimits, which is
                ' also the one the flat copy was built from, so both views carry the same limits.
                Me.oParameterSetDefinitions.Add(version, paramDefinitions)
                If Me.ParameterBaseFWCalculation.ContainsKey(version) Then Me.ParameterBaseFWCalculation.Remove(version)
                ' The dependency list is stored last. With lazyLoad set it is never stored, so
                ' ParameterBaseFWCalculation has no 2.0.0 entry until a full build has run.
                Me.ParameterBaseFWCalculation.Add(version, lstParameterBaseFWCalculation)
            End If
        End Sub
#End Region

    End Class
End Namespace
