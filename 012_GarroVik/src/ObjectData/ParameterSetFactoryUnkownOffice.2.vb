Imports System.Windows.Forms
Imports Garrovik.Communication
Imports Garrovik.UserControls.EnhancedTextbox

Namespace ObjectData

    ''' <summary>
    ''' Builds one fixed parameter layout by adding entries to liParameterSet, a list this class
    ''' fills but does not declare. Header entries come first, then 42 numbered parameters, then the
    ''' overall CRC. IDs run without gaps from 7000 to 7055 across header, parameters and CRC, while
    ''' the group children use IDs from 7060 to 7086. For every parameter added in new100, the ID
    ''' equals the position plus 7012: Max Stroke at position 2 is 7014, and the combo group at 23
    ''' is 7035. Single entries give default, minimum and maximum in that order, such as 660, 10,
    ''' 2000 for Max Stroke.
    ''' </summary>
    Public Class ParameterSetFactoryUnkownOffice
        Inherits MotherParameterSet

        ''' <summary>
        ''' Matches CalcMilliAmperToAmper. The Boolean picks the direction of the conversion.
        ''' </summary>
        Public Delegate Function sCalcValue(iValue As Double, bConvertBack As Boolean) As Double
        ''' <summary>
        ''' Matches SetProductVariant. iID is resolved through ParameterReference on the passed
        ''' object, as SetProductVariant does with the Product Type ID.
        ''' </summary>
        Public Delegate Sub sDependentFunction(iID As Integer, oParameterObject As clsOneMCDParameterSet)

        ''' <summary>
        ''' Each child is one flag of bit register 7028, and the number after False (0 to 20) is its
        ''' bit position. Positions run without gaps, but the IDs skip 7071 and 7076, so a bit
        ''' position cannot be worked out from an ID. Keep positions unique within the list. Bits 18
        ''' to 20 are NeverToShow.
        ''' </summary>
        Public ReadOnly C_BITREGISTER_CHILDS As New List(Of sParameterSet)(New sParameterSet() {
                               New sParameterSet("Dummy0", "Dummy1", "",
                                                 enInputDataType.Int32, 0, 0, 1,
                                                 EnumUserRights.ReadAndWrite,
                                                 EnumDataSize.Bit8,
                                                 EnumParameterType.Parameter,
                                                 EnumVerify.Yes,
                                                 EnumWriteProtection.No,
                                                 7060, New Version("1.0.0"), -1, Nothing, False, 0, Nothing, Nothing),
                              New sParameterSet("Dummy1", "Dummy1", "",
                                                enInputDataType.Int32, 0, 0, 1,
                                                EnumUserRights.ReadAndWrite,
                                                 EnumDataSize.Bit8,
                                                 EnumParameterType.Parameter,
                                                 EnumVerify.Yes,
                                                 EnumWriteProtection.No,
                                                  7061, New Version("1.0.0"), -1, Nothing, False, 1, Nothing, Nothing),
              New sParameterSet("Dummy2", "Dummy2", "",
                                enInputDataType.Int32, 0, 0, 1,
                                EnumUserRights.ReadAndWrite,
                                EnumDataSize.Bit8,
                                EnumParameterType.Parameter,
                                EnumVerify.Yes,
                                EnumWriteProtection.No,
                                7062, New Version("1.0.0"), -1, Nothing, False, 2, Nothing, Nothing),
          New sParameterSet("Dummy3", "Dummy3", "",
                                enInputDataType.Int32, 0, 0, 1,
                                EnumUserRights.ReadAndWrite,
                                EnumDataSize.Bit8,
                                EnumParameterType.Parameter,
                                EnumVerify.Yes,
                                EnumWriteProtection.No,
                            7063, New Version("1.0.0"), -1, Nothing, False, 3, Nothing, Nothing),
          New sParameterSet("Dummy4", "Dummy4", "",
                                enInputDataType.Int32, 0, 0, 1,
                                EnumUserRights.ReadAndWrite,
                                EnumDataSize.Bit8,
                                EnumParameterType.Parameter,
                                EnumVerify.Yes,
                                EnumWriteProtection.No,
                           7064, New Version("1.0.0"), -1, Nothing, False, 4, Nothing, Nothing),
           New sParameterSet("Dummy5", "Dummy5", "",
                                enInputDataType.Int32, 0, 0, 1,
                                EnumUserRights.ReadAndWrite,
                                EnumDataSize.Bit8,
                                EnumParameterType.Parameter,
                                EnumVerify.Yes,
                                EnumWriteProtection.No,
                           7065, New Version("1.0.0"), -1, Nothing, False, 5, Nothing, Nothing),
         New sParameterSet("Dummy6", "Dummy6", "",
                               enInputDataType.Int32, 0, 0, 1,
                               EnumUserRights.ReadAndWrite,
                               EnumDataSize.Bit8,
                               EnumParameterType.Parameter,
                               EnumVerify.Yes,
                               EnumWriteProtection.No,
                         7066, New Version("1.0.0"), -1, Nothing, False, 6, Nothing, Nothing),
           New sParameterSet("Deactivate UART Receiver", "UART Receiver Abschalten", "",
                              enInputDataType.Int32, 0, 0, 1,
                              EnumUserRights.ReadAndWrite,
                              EnumDataSize.Bit8,
                              EnumParameterType.Parameter,
                              EnumVerify.Yes,
                              EnumWriteProtection.No,
                             7067, New Version("1.0.0"), -1, Nothing, False, 7, Nothing, Nothing),
         New sParameterSet("Deactivate Parameter Key", "Parametrierschutz Abschalten", "",
                              enInputDataType.Int32, 0, 0, 1,
                              EnumUserRights.ReadAndWrite,
                              EnumDataSize.Bit8,
                              EnumParameterType.Parameter,
                              EnumVerify.Yes,
                              EnumWriteProtection.No,
                            7068, New Version("1.0.0"), -1, Nothing, False, 8, Nothing, Nothing),
          New sParameterSet("Dummy9", "Dummy9", "",
                             enInputDataType.Int32, 0, 0, 1,
                             EnumUserRights.ReadAndWrite,
                             EnumDataSize.Bit8,
                             EnumParameterType.Parameter,
                             EnumVerify.Yes,
                             EnumWriteProtection.No,
                           7069, New Version("1.0.0"), -1, Nothing, False, 9, Nothing, Nothing),
          New sParameterSet("Deactivate Watchdog", "Watchdog Abschalten", "",
                              enInputDataType.Int32, 0, 0, 1,
                              EnumUserRights.ReadAndWrite,
                              EnumDataSize.Bit8,
                              EnumParameterType.Parameter,
                              EnumVerify.Yes,
                              EnumWriteProtection.No,
                             7070, New Version("1.0.0"), -1, Nothing, False, 10, Nothing, Nothing),
                             New sParameterSet("Dummy11", "Dummy11", "",
                             enInputDataType.Int32, 0, 0, 1,
                             EnumUserRights.ReadAndWrite,
                             EnumDataSize.Bit8,
                             EnumParameterType.Parameter,
                             EnumVerify.Yes,
                             EnumWriteProtection.No,
                           7072, New Version("1.0.0"), -1, Nothing, False, 11, Nothing, Nothing),
              New sParameterSet("Leg-Sensor Available", "Leg-Sensor Verfügbar", "",
                              enInputDataType.Int32, 0, 0, 1,
                              EnumUserRights.ReadAndWrite,
                              EnumDataSize.Bit8,
                              EnumParameterType.Parameter,
                              EnumVerify.Yes,
                              EnumWriteProtection.No,
                            7073, New Version("1.0.0"), 900, Nothing, False, 12, Nothing, Nothing),
            New sParameterSet("Debug-Led ", "Debug-Led", "",
                              enInputDataType.Int32, 0, 0, 1,
                              EnumUserRights.ReadAndWrite,
                              EnumDataSize.Bit8,
                              EnumParameterType.Parameter,
                              EnumVerify.Yes,
                              EnumWriteProtection.No,
                            7074, New Version("1.0.0"), -1, Nothing, False, 13, Nothing, Nothing),
              New sParameterSet("Invert Feedback Direction", "Invertiere Drehrichtungserkennung", "",
                             enInputDataType.Int32, 0, 0, 1,
                             EnumUserRights.ReadAndWrite,
                             EnumDataSize.Bit8,
                             EnumParameterType.Parameter,
                             EnumVerify.Yes,
                             EnumWriteProtection.No,
                           7075, New Version("1.0.0"), -1, Nothing, False, 14, Nothing, Nothing),
            New sParameterSet("Dummy15", "Dummy15", "",
                            enInputDataType.Int32, 0, 0, 1,
                            EnumUserRights.ReadAndWrite,
                            EnumDataSize.Bit8,
                            EnumParameterType.Parameter,
                            EnumVerify.Yes,
                            EnumWriteProtection.No,
                           7077, New Version("1.0.0"), -1, Nothing, False, 15, Nothing, Nothing),
           New sParameterSet("Dummy16", "Dummy16", "",
                            enInputDataType.Int32, 0, 0, 1,
                            EnumUserRights.ReadAndWrite,
                            EnumDataSize.Bit8,
                            EnumParameterType.Parameter,
                            EnumVerify.Yes,
                            EnumWriteProtection.No,
                          7078, New Version("1.0.0"), -1, Nothing, False, 16, Nothing, Nothing),
             New sParameterSet("Dummy17", "Dummy17", "",
                            enInputDataType.Int32, 0, 0, 1,
                            EnumUserRights.ReadAndWrite,
                            EnumDataSize.Bit8,
                            EnumParameterType.Parameter,
                            EnumVerify.Yes,
                            EnumWriteProtection.No,
                          7079, New Version("1.0.0"), 900, Nothing, False, 17, Nothing, Nothing),
          New sParameterSet("Dummy18", "Dummy18", "",
                            enInputDataType.Int32, 0, 0, 1,
                            EnumUserRights.NeverToShow,
                            EnumDataSize.Bit8,
                            EnumParameterType.Parameter,
                            EnumVerify.Yes,
                            EnumWriteProtection.No,
                          7080, New Version("1.0.0"), -1, Nothing, False, 18, Nothing, Nothing),
           New sParameterSet("Dummy19", "Dummy19", "",
                            enInputDataType.Int32, 0, 0, 1,
                            EnumUserRights.NeverToShow,
                            EnumDataSize.Bit8,
                            EnumParameterType.Parameter,
                            EnumVerify.Yes,
                            EnumWriteProtection.No,
                          7081, New Version("1.0.0"), -1, Nothing, False, 19, Nothing, Nothing),
           New sParameterSet("Dummy20", "Dummy20", "",
                            enInputDataType.Int32, 0, 0, 1,
                            EnumUserRights.NeverToShow,
                            EnumDataSize.Bit8,
                            EnumParameterType.Parameter,
                            EnumVerify.Yes,
                            EnumWriteProtection.No,
                          7082, New Version("1.0.0"), -1, Nothing, False, 20, Nothing, Nothing)
                  }
              )

        ''' <summary>
        ''' Product Type hooks SetProductVariant as its dependent function, so choosing a type
        ''' clears and refills the Product Variant box. The numbers after True (0, 4, 16, 24) are
        ''' bit positions inside combo group 7035, in the same way the bit register children use 0
        ''' to 20. Product Type's range 0–4095 is exactly 12 bits (2^12 − 1), which matches
        ''' SpezialBit12. The maximum of 15 keeps Product Variant in bits 0–3, below Product Type at
        ''' 4. The maximum of 255 keeps Firmware Type in bits 16–23, below Product Line at 24.
        ''' Raising either limit lets neighbouring fields overlap.
        ''' </summary>
        Private ReadOnly C_COMBOGROUP_CHILDS As New List(Of sParameterSet)(New sParameterSet() {
                               New sParameterSet("Product Variant", "Produkt Variante", "",
                                                 enInputDataType.UInt32, 0, 0, 15,
                                                 EnumUserRights.ReadAndWrite,
                                                 EnumDataSize.Bit8,
                                                 EnumParameterType.Parameter,
                                                 EnumVerify.Yes,
                                                 EnumWriteProtection.No,
                                                 7083, New Version("1.0.0"), -1, generateenInternalProductVariant(), True, 0, Nothing, Nothing),
                               New sParameterSet("Product Type", "Produkt Typ", "",
                                                 enInputDataType.UInt32, 7, 0, 4095,
                                                 EnumUserRights.ReadAndWrite,
                                                 EnumDataSize.SpezialBit12,
                                                 EnumParameterType.Parameter,
                                                 EnumVerify.Yes,
                                                 EnumWriteProtection.No,
                                                 7084, New Version("1.0.0"), -1, generateenInternalProductType(), True, 4, Nothing, AddressOf SetProductVariant),
                               New sParameterSet("Firmware Type", "Firmware Typ", "",
                                                 enInputDataType.UInt32, 1, 0, 255,
                                                 EnumUserRights.ReadAndWrite,
                                                 EnumDataSize.Bit16,
                                                 EnumParameterType.Parameter,
                                                 EnumVerify.Yes,
                                                 EnumWriteProtection.No,
                                                 7085, New Version("1.0.0"), -1, generateEnumFWPlatformType(), True, 16, Nothing, Nothing),
                               New sParameterSet("Product Line", "Produkt Linie", "",
                                                 enInputDataType.UInt32, 1, 0, 15,
                                                 EnumUserRights.ReadAndWrite,
                                                 EnumDataSize.Bit8,
                                                 EnumParameterType.Parameter,
                                                 EnumVerify.Yes,
                                                 EnumWriteProtection.No,
                                                 7086, New Version("1.0.0"), -1, generateEnumProductLineList(), True, 24, Nothing, Nothing)
                  }
              )

        ''' <summary>
        ''' Scales by 1000 in Double, so nothing is rounded: with bConvertBack False, 17500 becomes
        ''' 17.5; with True, 17.5 goes back to 17500.
        ''' </summary>
        Private Function CalcMilliAmperToAmper(iValue As Double, bConvertBack As Boolean) As Double
            ' No range check and no clamping happen here, so any Double passes through. A stored
            ' 200000 comes out as 200 even though it lies above every limit given with this
            ' function in new100. Zero maps to zero in both directions, and the sign is kept.
            If bConvertBack Then
                ' Convert back multiplies, so 8 becomes 8000 and 0.5 becomes 500. That is the
                ' scale in which the defaults and limits in new100 are written.
                Return iValue * 1000
            Else
                ' The forward direction divides, so 1250 becomes 1.25 and 1 becomes 0.001. One
                ' unit of the stored value is therefore the smallest step that can show up in
                ' amperes.
                Return iValue / 1000
            End If
        End Function

        ''' <summary>
        ''' Rebuilds the Product Variant list for the Product Type now selected, then sizes the
        ''' drop-down to its widest entry.
        ''' </summary>
        Private Sub SetProductVariant(iID As Integer, oParameterObject As clsOneMCDParameterSet)
            ' Holds the widest text width in pixels found so far. It restarts at 0 on each call,
            ' so the drop-down can also shrink when the newly chosen type has shorter variant
            ' names than the previous one.
            Dim iOldMaxLength As Integer = 0
            ' 7083 is the ID of the Product Variant entry in C_COMBOGROUP_CHILDS. Change both
            ' together, or the refill targets another parameter.
            Dim iParameterSet = 7083

            ' The variant box and the Product Type box are both looked up through
            ' ParameterReference on the same oParameterObject, so both must belong to that one
            ' object. The returned LOGICdriveParameter is changed in place through its ComboBox,
            ' and nothing is handed back to the caller.
            Dim oProdBox As LOGICdriveParameter = oParameterObject.ParameterReference(iParameterSet)
            ' The variant list is fetched by the position of the selected Product Type item, not
            ' by that item's value. Reordering the Product Type items therefore changes which
            ' variant list comes back.
            Dim liProdVar As List(Of clsProductVariant.SProductVariant) = clsProductVariant.GetProductVariantRegister(oParameterObject.ParameterReference(iID).ComboBox.SelectedIndex)

            ' Clearing first drops the variants of the previously chosen type; without it, each
            ' type change would append to the old list.
            oProdBox.ComboBox.Items.Clear()
            ' Items are added in the order the variant register returns them, and that order
            ' decides which variant ends up selected below. Each element carries the variant's
            ' text and its enInternalProductVariant value. An empty register list skips the loop
            ' entirely and leaves the box cleared.
            For Each oVar In liProdVar
                ' The third element argument is True only for the Unknown variant.
                oProdBox.ComboBox.Items.Add(New LOGICdriveParameter.sComboBoxElement(oVar.ToString(), oVar.ProductVariant, oVar.ProductVariant = enInternalProductVariant.Unknown))
                ' Width is measured in the box's own font, so the widest text fits in the opened
                ' list.
                If iOldMaxLength < TextRenderer.MeasureText(oVar.ToString, oProdBox.ComboBox.Font).Width Then
                    ' Only a strictly wider text replaces the stored width. For texts measuring
                    ' 80, 120 and 120 pixels, the width becomes 120 at the first 120, and the
                    ' equal second one changes nothing.
                    iOldMaxLength = TextRenderer.MeasureText(oVar.ToString, oProdBox.ComboBox.Font).Width
                End If
            Next
            ' The guard covers an empty variant list, where iOldMaxLength stays 0.
            ' ComboBox.DropDownWidth refuses values below 1, so assigning 0 would throw. In that
            ' case the previous drop-down width stays as it was.
            If iOldMaxLength > 0 Then oProdBox.ComboBox.DropDownWidth = iOldMaxLength

            ' Selecting the first entry keeps the box from showing nothing after Clear. With an
            ' empty list, no selection is set.
            If oProdBox.ComboBox.Items.Count > 0 Then
                ' After Clear the box has SelectedIndex −1, so setting 0 is a real change and
                ' raises the box's SelectedIndexChanged event. Any handler on the variant box
                ' therefore runs inside this method, before it returns.
                oProdBox.ComboBox.SelectedIndex = 0
            End If

        End Sub

        ''' <summary>
        ''' The build order is fixed: header fields first, then the 1.0.0 parameters, then the
        ''' overall CRC, so the CRC entry always follows every other field. Field initializers,
        ''' including both child lists, run after MyBase.New and before this body, so new100 finds
        ''' them ready.
        ''' </summary>
        Public Sub New(enFWPlatFormTpe As Communication.Communication.EnumFWPlatformType)
            ' The platform type is only passed on to the base constructor; this class keeps no
            ' field of its own for it. In VB, MyBase.New has to be the first statement of the
            ' constructor.
            MyBase.New(enFWPlatFormTpe)

            ' Header entries go in before any parameter entry of this class, so list order matches
            ' the layout order described on newHeader. Swapping this call with the next one would
            ' put the header behind the parameters in liParameterSet.
            newHeader()
            ' Adds the 1.0.0 version and its 42 parameter entries at positions 1 to 42. It needs
            ' newHeader first only for list order; it reads nothing the header added.
            new100()

            ' The overall CRC is added last and carries 9999, above every parameter number (1 to
            ' 42). It is NeverToShow and not verified.
            liParameterSet.Add(New sParameterSet("CRC-Parameter", "CRC-Parameter", "", enInputDataType.UInt32, 0, 0, 65535, EnumUserRights.NeverToShow, EnumDataSize.Bit16, EnumParameterType.CRC_Overall, EnumVerify.No, EnumWriteProtection.No, 7055, C_HEADER_VERSION, 9999, Nothing, False, -1, Nothing, Nothing))
        End Sub

        ''' <summary>
        ''' Header fields are added in layout order, and their sizes add up to 24 bytes
        ''' (2+4+2+2+1+1+1+1+4+2+1+1+2). The trailing numbers −1 to −13 follow this add order; the
        ''' IDs do not (7006, 7007, 7005, 7004, 7000 …). The header ends with its own CRC field.
        ''' </summary>
        Private Sub newHeader()
            ' MagicNumber starts at 0, and its range 0–65535 is exactly the 16 bits of Bit16.
            ' Every header field is EnumVerify.No, and all of them except MFT-CRC have Read
            ' rights.
            liParameterSet.Add(New sParameterSet("MagicNumber", "MagicNumber", "", enInputDataType.UInt32, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7006, C_HEADER_VERSION, -1, Nothing, False, -1, Nothing, Nothing))
            ' This field takes a Bit32 slot at byte offsets 2 to 5. Its maximum of 2147483647 is
            ' Int32.MaxValue, so any value with the top bit set lies outside the allowed range.
            liParameterSet.Add(New sParameterSet("Pointer to Overall CRC", "Pointer to Overall CRC", "", enInputDataType.UInt32, 0, 0, 2147483647, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7007, C_HEADER_VERSION, -2, Nothing, False, -1, Nothing, Nothing))
            ' Password occupies offsets 6 and 7, with a range of 0–65535 for its 16 bits and a
            ' default of 0.
            liParameterSet.Add(New sParameterSet("Password", "Password", "", enInputDataType.UInt32, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7005, C_HEADER_VERSION, -3, Nothing, False, -1, Nothing, Nothing))
            ' Customer ID starts at 255 and is the only write-protected header field.
            liParameterSet.Add(New sParameterSet("Customer ID", "Customer ID", "", enInputDataType.UInt32, 255, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.Yes, 7004, C_HEADER_VERSION, -4, Nothing, False, -1, Nothing, Nothing))

            ' The four version bytes sit at offsets 10 to 13, each ranging 0–255 as one Bit8. Only
            ' Config Major Version defaults to 1, so a new header reads version 1.0.0 with build
            ' 0.
            liParameterSet.Add(New sParameterSet("Config Major Version", "Config Major Version", "", enInputDataType.UInt32, 1, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7000, C_HEADER_VERSION, -5, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Config Minor Version", "Config Minor Version", "", enInputDataType.UInt32, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7001, C_HEADER_VERSION, -6, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Config Build Version", "Config Build Version", "", enInputDataType.UInt32, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7002, C_HEADER_VERSION, -7, Nothing, False, -1, Nothing, Nothing))
            ' Config Build is a separate field from Config Build Version, with its own ID 7003 and
            ' position −8, but the same size, range and default.
            liParameterSet.Add(New sParameterSet("Config Build", "Config Build", "", enInputDataType.UInt32, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7003, C_HEADER_VERSION, -8, Nothing, False, -1, Nothing, Nothing))

            ' Pointer to Parameters takes a Bit32 slot at offsets 14 to 17, yet its range stops at
            ' 65535, so only values that fit in the lower 16 bits are in range. Pointer to Overall
            ' CRC, by contrast, reaches 2147483647 in the same size.
            liParameterSet.Add(New sParameterSet("Pointer to Parameters", "Pointer to Parameters", "", enInputDataType.UInt32, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7008, C_HEADER_VERSION, -9, Nothing, False, -1, Nothing, Nothing))
            ' Parameters Length at offsets 18 and 19 starts at 0, like both pointers. Nothing in
            ' this class sets it from the parameter entries.
            liParameterSet.Add(New sParameterSet("Parameters Length", "Parameters Length", "", enInputDataType.UInt32, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7009, C_HEADER_VERSION, -10, Nothing, False, -1, Nothing, Nothing))
            ' The unused byte at offset 20 still gets its own entry and ID, so the fields after it
            ' keep offsets 21 to 23. Removing it would shift Count Extended Parameter Blocks and
            ' MFT-CRC down by one byte and bring the header total from 24 to 23 bytes.
            liParameterSet.Add(New sParameterSet("unused byte", "unused byte", "", enInputDataType.UInt32, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7010, C_HEADER_VERSION, -11, Nothing, False, -1, Nothing, Nothing))

            ' One byte at offset 21, with range 0–255 and default 0.
            liParameterSet.Add(New sParameterSet("Count Extended Parameter Blocks", "Count Extended Parameter Blocks", "", enInputDataType.UInt32, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7011, C_HEADER_VERSION, -12, Nothing, False, -1, Nothing, Nothing))

            ' MFT-CRC is the header checksum (CRC_Header), kept apart from the overall CRC added
            ' in the constructor. It is NeverToShow.
            liParameterSet.Add(New sParameterSet("MFT-CRC", "MFT-CRC", "", enInputDataType.UInt32, 0, 0, 65535, EnumUserRights.NeverToShow, EnumDataSize.Bit16, EnumParameterType.CRC_Header, EnumVerify.No, EnumWriteProtection.No, 7012, C_HEADER_VERSION, -13, Nothing, False, -1, Nothing, Nothing))
        End Sub

        ''' <summary>
        ''' Every parameter here takes liVersion.Last, which is 1.0.0 because it was added just
        ''' before. Parameters for a later version need that version appended to liVersion before
        ''' they are added. Positions 1 to 42 run without gaps and every slot is Bit32, so the sizes
        ''' add up to 42 × 4 = 168 bytes. The bit register (16) and the combo group (23) take one
        ''' slot each.
        ''' </summary>
        Private Sub new100()

            ' The version text matches the New Version("1.0.0") on every bit register child and
            ' combo group child. Each group and its children therefore carry the same version.
            liVersion.Add(New Version("1.0.0"))

            ' Serial number, pole pairs, position offset, bus driver stage, temperature offset and
            ' the two production data fields are all write-protected and not verified.
            liParameterSet.Add(New sParameterSet("Mot Ser Num", "Mot Ser Num", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7013, liVersion.Last, 1, Nothing, False, -1, Nothing, Nothing))

            ' Max Stroke and Spindel Pitch both have a minimum of 10, so 0 is out of range for
            ' either. Their defaults, 660 and 400, lie inside 10–2000 and 10–5000.
            liParameterSet.Add(New sParameterSet("Max Stroke of Mot", "Max Hub von Mot", "mm", enInputDataType.Int32, 660, 10, 2000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7014, liVersion.Last, 2, Nothing, False, -1, Nothing, Nothing))
            ' Spindel Pitch is given in um/rev and stays an integer. Unlike the current entries,
            ' it passes Nothing instead of a conversion function.
            liParameterSet.Add(New sParameterSet("Spindel Pitch", "Spindelsteigung", "um/rev", enInputDataType.Int32, 400, 10, 5000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7015, liVersion.Last, 3, Nothing, False, -1, Nothing, Nothing))
            ' The default and limits are given before division: 17500 becomes 17.5, and the range
            ' 100–100000 becomes 0.1–100.
            liParameterSet.Add(New sParameterSet("Current Measuring Range / Scaling", "Strommessbereich/-skalierung", "A", enInputDataType.Float, 17500, 100, 100000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7016, liVersion.Last, 4, Nothing, False, -1, AddressOf CalcMilliAmperToAmper, Nothing))
            ' Max Cur Offset defaults to 200, the middle of 0–400. It has no unit and passes
            ' Nothing instead of CalcMilliAmperToAmper, so its value is not scaled.
            liParameterSet.Add(New sParameterSet("Max Cur Offset", "Max Strom Offset", "", enInputDataType.Int32, 200, 0, 400, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7017, liVersion.Last, 5, Nothing, False, -1, Nothing, Nothing))

            ' Pole pairs accept −20 to 20, so negative counts are in range; the default is 2.
            liParameterSet.Add(New sParameterSet("Mot Pole Pairs", "Mot Polpaare", "", enInputDataType.Int32, 2, -20, 20, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7018, liVersion.Last, 6, Nothing, False, -1, Nothing, Nothing))
            ' Degrees run from 0 to 359, so 360 is out of range and a full turn has to be given as
            ' 0.
            liParameterSet.Add(New sParameterSet("Offset Position Transmitter / Winding", "Offset Lagergeber/Wicklung", "°", enInputDataType.Int32, 0, 0, 359, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7019, liVersion.Last, 7, Nothing, False, -1, Nothing, Nothing))
            ' The range 0 to 1 matches a two-entry choice shown from
            ' C_LIST_DISPLAYED_ENCODER_TYPE, with a default of 1.
            liParameterSet.Add(New sParameterSet("Bearing Encoder Type", "Lagergebertyp", "", enInputDataType.Int32, 1, 0, 1, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7020, liVersion.Last, 8, C_LIST_DISPLAYED_ENCODER_TYPE, True, -1, Nothing, Nothing))
            ' The default is 1229, and the limits are the full Int32 range, so any Int32 value is
            ' in range.
            liParameterSet.Add(New sParameterSet("AMS Geberoffset", "AMS Geberoffset", "", enInputDataType.Int32, 1229, Int32.MinValue, Int32.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7021, liVersion.Last, 9, Nothing, False, -1, Nothing, Nothing))

            ' Amplifier Deadtime and Min PWM Impuls share the unit ns and the upper limit of 3000.
            ' Deadtime cannot go below 50, while Min PWM Impuls may be 0.
            liParameterSet.Add(New sParameterSet("Amplifier Deadtime", "Endstufentotzeit", "ns", enInputDataType.Int32, 500, 50, 3000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7022, liVersion.Last, 10, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Min PWM Impuls", "Min PWM Impuls", "ns", enInputDataType.Int32, 300, 0, 3000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7023, liVersion.Last, 11, Nothing, False, -1, Nothing, Nothing))
            ' PWM Setting takes whole numbers from 0 to 10 and defaults to the lowest, 0.
            liParameterSet.Add(New sParameterSet("PWM Setting", "PWM Einstellung", "", enInputDataType.Int32, 0, 0, 10, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7024, liVersion.Last, 12, Nothing, False, -1, Nothing, Nothing))
            ' Strain Gauge Gain defaults to 50 within 0–500. It is verified and not
            ' write-protected, unlike the two entries that follow.
            liParameterSet.Add(New sParameterSet("Strain Gauge Gain", "DMS-Verstärkung", "", enInputDataType.Int32, 50, 0, 500, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7025, liVersion.Last, 13, Nothing, False, -1, Nothing, Nothing))
            ' The default is 1000 within 0–5000, and the unit is given as µS.
            liParameterSet.Add(New sParameterSet("Handset Bus Driver Stage", "Handschalter-Bustreiber", "µS", enInputDataType.Int32, 1000, 0, 5000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7026, liVersion.Last, 14, Nothing, False, -1, Nothing, Nothing))
            ' Temp Offset's range of 40–100 excludes 0, so the zero that most entries here start
            ' at would be out of range for this one. The default is 64.
            liParameterSet.Add(New sParameterSet("Temp Offset", "Temp Offset", "°C", enInputDataType.Int32, 64, 40, 100, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7027, liVersion.Last, 15, Nothing, False, -1, Nothing, Nothing))
            ' Bit register 7028 sits at position 16 and holds all 21 flags of C_BITREGISTER_CHILDS
            ' in one 32-bit slot. That leaves room for 11 more bits, at positions 21 to 31.
            liParameterSet.Add(New sParameterSet(7028, C_BITREGISTER_CHILDS, &H1002, 7028, 16, EnumDataSize.Bit32, liVersion.Last, enumGroupType.CheckBox, EnumVerify.No, EnumWriteProtection.No))
            ' The same scaling applies to the three motor currents: defaults 8000, 2000 and 10000
            ' become 8, 2 and 10, and the limit 50000 becomes 50.
            liParameterSet.Add(New sParameterSet("Max Mot Cur", "Max Mot Strom", "A", enInputDataType.Float, 8000, 0, 50000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7029, liVersion.Last, 17, Nothing, False, -1, AddressOf CalcMilliAmperToAmper, Nothing))
            ' Const Mot Cur's limit of 10000 is a fifth of the 50000 on Max and Peak Mot Cur, so
            ' after division it tops out at 10.
            liParameterSet.Add(New sParameterSet("Const Mot Cur", "Konst Mot Strom", "A", enInputDataType.Float, 2000, 0, 10000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7030, liVersion.Last, 18, Nothing, False, -1, AddressOf CalcMilliAmperToAmper, Nothing))
            ' Peak Mot Cur's default of 10000 equals the upper limit of Const Mot Cur, so both
            ' come out as 10 after division.
            liParameterSet.Add(New sParameterSet("Peak Mot Cur", "Spitzen Mot Strom", "A", enInputDataType.Float, 10000, 0, 50000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7031, liVersion.Last, 19, Nothing, False, -1, AddressOf CalcMilliAmperToAmper, Nothing))
            ' Max Speed stays an integer in U/min with no conversion, defaulting to 8000 within
            ' 0–15000.
            liParameterSet.Add(New sParameterSet("Max Speed", "Max Geschw", "U/min", enInputDataType.Int32, 8000, 0, 15000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7032, liVersion.Last, 20, Nothing, False, -1, Nothing, Nothing))
            ' Bootstrap time and the torque constant on the next line both default to 0, have no
            ' unit and take the full Int32 range.
            liParameterSet.Add(New sParameterSet("Amplifiers Bootstrap Time", "Endstufenbootstrapzeit", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7033, liVersion.Last, 21, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Torque Const", "Drehmomentkonst", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7034, liVersion.Last, 22, Nothing, False, -1, Nothing, Nothing))

            ' Combo group 7035 at position 23 packs Product Variant, Product Type, Firmware Type
            ' and Product Line into one 32-bit slot.
            liParameterSet.Add(New sParameterSet(7035, C_COMBOGROUP_CHILDS, 0, 7035, 23, EnumDataSize.Bit32, liVersion.Last, enumGroupType.ComboBox, EnumVerify.No, EnumWriteProtection.No))

            ' Although the input type is UInt32, the maximum is Int32.MaxValue. Values from
            ' 2147483648 upward are out of range even though UInt32 could hold them.
            liParameterSet.Add(New sParameterSet("Custom type information", "Individuelle Typinformationen", "", enInputDataType.UInt32, 0, 0, Int32.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7036, liVersion.Last, 24, Nothing, False, -1, Nothing, Nothing))
            ' Production data 1 and 2 take the full Int32 range with default 0. Their input type
            ' is Int32, so negative values are allowed.
            liParameterSet.Add(New sParameterSet("Production data 1", "Produktionsdaten 1", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7037, liVersion.Last, 25, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Production data 2", "Produktionsdaten 2", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7038, liVersion.Last, 26, Nothing, False, -1, Nothing, Nothing))
            ' Dummy 5 to Dummy K fill positions 27 to 42. They are NeverToShow and not verified.
            liParameterSet.Add(New sParameterSet("Dummy 5", "Leerparameter 5", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7039, liVersion.Last, 27, Nothing, False, -1, Nothing, Nothing))
            ' The dummy names count 5 to 9 and then A to K, 16 entries in all, one for each of the
            ' 16 positions 27 to 42.
            liParameterSet.Add(New sParameterSet("Dummy 6", "Leerparameter 6", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7040, liVersion.Last, 28, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy 7", "Leerparameter 7", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7041, liVersion.Last, 29, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy 8", "Leerparameter 8", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7042, liVersion.Last, 30, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy 9", "Leerparameter 9", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7043, liVersion.Last, 31, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy A", "Leerparameter A", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7044, liVersion.Last, 32, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy B", "Leerparameter B", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7045, liVersion.Last, 33, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy C", "Leerparameter C", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7046, liVersion.Last, 34, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy D", "Leerparameter D", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7047, liVersion.Last, 35, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy E", "Leerparameter E", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7048, liVersion.Last, 36, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy F", "Leerparameter F", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7049, liVersion.Last, 37, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy G", "Leerparameter G", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7050, liVersion.Last, 38, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy H", "Leerparameter H", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7051, liVersion.Last, 39, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy I", "Leerparameter I", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7052, liVersion.Last, 40, Nothing, False, -1, Nothing, Nothing))
            liParameterSet.Add(New sParameterSet("Dummy J", "Leerparameter J", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7053, liVersion.Last, 41, Nothing, False, -1, Nothing, Nothing))
            ' Dummy K at position 42 is the last parameter slot. A parameter after it would take
            ' position 43, and the position-plus-7012 pattern would then give it ID 7055, which
            ' the overall CRC entry added in the constructor already uses.
            liParameterSet.Add(New sParameterSet("Dummy K", "Leerparameter K", "", enInputDataType.Int32, 0, Int32.MinValue, Int32.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7054, liVersion.Last, 42, Nothing, False, -1, Nothing, Nothing))
        End Sub

    End Class

End Namespace
