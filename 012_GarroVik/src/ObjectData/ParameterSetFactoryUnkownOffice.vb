' Builds the table of parameter definitions for one firmware platform, including a two-level
' layout where some entries are groups holding child entries. The constructor first fills two
' child lists: single-bit options and combo-box fields. It then calls newHeader and new100, which
' append header and parameter entries to the inherited liParameterSet, and finally appends the
' overall CRC entry. The two delegate types carry behaviour into entries: sCalcValue converts a
' stored value to its displayed unit and back, and sDependentFunction lets a change in one combo
' refresh another, as SetProductVariant does for the product variant list.
Imports GarroVik.Communication
Imports GarroVik.UserControls.EnhancedTextbox

Namespace ObjectData
    Public Class ParameterSetFactoryUnkownOffice
        Inherits MotherParameterSet

        ''' <summary>
        ''' Signature for unit converters attached to an entry: bConvertBack False turns the stored
        ''' value into the displayed one, True turns a displayed value back into the stored one.
        ''' CalcMilliAmperToAmper is the only function of this shape here.
        ''' </summary>
        Public Delegate Function sCalcValue(ByVal iValue As Double, ByVal bConvertBack As Boolean) As Double
        ''' <summary>
        ''' Signature for a callback tied to one combo entry; it receives the ID of that entry and
        ''' the owning parameter object, so it can look up and rewrite sibling controls.
        ''' SetProductVariant matches it.
        ''' </summary>
        Public Delegate Sub sDependentFunction(ByVal iID As Integer, ByVal oParameterObject As clsOneMCDParameterSet)

        ''' <summary>
        ''' Stored current values are milliamperes and are displayed as amperes: forward divides by
        ''' 1000 (17500 becomes 17.5), back multiplies by 1000 (8.0 becomes 8000). Double arithmetic
        ''' means nothing is truncated here. It is attached to the four enmStromInt entries in
        ''' new100.
        ''' </summary>
        Private Function CalcMilliAmperToAmper(ByVal iValue As Double, ByVal bConvertBack As Boolean) As Double
            If bConvertBack Then
                Return iValue * 1000
            Else
                Return iValue / 1000
            End If
        End Function

        ''' <summary>
        ''' set the productVariants
        ''' </summary>
        Private Sub SetProductVariant(ByVal iID As Integer, ByVal oParameterObject As clsOneMCDParameterSet)
            ' Holds the widest item text measured so far, in pixels; it stays 0 when there are no
            ' variants.
            Dim iWidth As Integer = 0
            ' Must equal the ID of the Product Variant child in C_COMBOGROUP_CHILDS, because that
            ' entry's combo is the one being refilled.
            Dim C_CHILD_PRODUCTVARIANT As Integer = 7083
            Dim VariantParameter As LOGICdriveParameter = oParameterObject.ParameterReference(C_CHILD_PRODUCTVARIANT)

            ' The selected index of the triggering combo (the Product Type entry that carries this
            ' callback) is cast directly to enInternalProductType. That index therefore has to
            ' equal the enum value, so the item order in that combo must follow the enum
            ' numbering.
            Dim liVariants As List(Of clsProductVariant.SProductVariant) = clsProductVariant.GetProductVariantRegister(CType(oParameterObject.ParameterReference(iID).ComboBox.SelectedIndex, enInternalProductType))

            ' Old items are removed first; otherwise the variants of the previously chosen product
            ' type would stay in the list next to the new ones.
            VariantParameter.ComboBox.Items.Clear()
            For Each oProdVariant As clsProductVariant.SProductVariant In liVariants
                ' Each item gets the variant's text, the variant value, and a flag that is True
                ' only for enInternalProductVariant.NONE.
                VariantParameter.ComboBox.Items.Add(New LOGICdriveParameter.sComboBoxElement(oProdVariant.ToString, oProdVariant.ProductVariant, oProdVariant.ProductVariant = enInternalProductVariant.NONE))
                ' Keeps the largest measured width, so after the loop iWidth fits the longest
                ' variant text.
                If iWidth < TextRenderer.MeasureText(oProdVariant.ToString, VariantParameter.ComboBox.Font).Width Then
                    iWidth = TextRenderer.MeasureText(oProdVariant.ToString, VariantParameter.ComboBox.Font).Width
                End If
            Next
            ' The drop-down is set to the widest text only when something was measured; an empty
            ' variant list leaves the previous width in place.
            If iWidth > 0 Then VariantParameter.ComboBox.DropDownWidth = iWidth
            ' Selects the first variant so the combo never shows a stale choice after refilling.
            ' With an empty list the selection is left untouched.
            If VariantParameter.ComboBox.Items.Count > 0 Then VariantParameter.ComboBox.SelectedIndex = 0
        End Sub

        ''' <summary>
        ''' Child entries of the check-box group added in new100 with ID 7028. The list has 21
        ''' one-bit entries with range 0 to 1, and their trailing argument runs 0 to 20 in list
        ''' order. As a ReadOnly field it can only be assigned in the constructor.
        ''' </summary>
        Public ReadOnly C_BITREGISTER_CHILDS As List(Of MotherParameterSet.sParameterSet)
        ''' <summary>
        ''' Child entries of the combo-box group added in new100 with ID 7035. Like the bit list, it
        ''' is filled in the constructor before new100 reads it.
        ''' </summary>
        Private ReadOnly C_COMBOGROUP_CHILDS As List(Of MotherParameterSet.sParameterSet)

        ''' <summary>
        ''' Order matters: both child lists must exist before new100 runs, because new100 passes
        ''' them into the group entries. Header entries must be added before parameter entries, and
        ''' the CRC entry comes last.
        ''' </summary>
        Public Sub New(ByVal enFWPlatFormTpe As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType)
            ' The base constructor runs before anything else. liParameterSet and liVersion, used
            ' below, are not declared in this class.
            MyBase.New(enFWPlatFormTpe)

            ' Built before new100 is called. Until this assignment the field is Nothing, so if the
            ' order were swapped the 7028 group would receive Nothing instead of its children.
            C_BITREGISTER_CHILDS = New List(Of MotherParameterSet.sParameterSet) From {
            New MotherParameterSet.sParameterSet("Dummy0", "Dummy1", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7060, New Version("1.0.0"), , , , 0),
            New MotherParameterSet.sParameterSet("Dummy1", "Dummy1", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7061, New Version("1.0.0"), , , , 1),
            New MotherParameterSet.sParameterSet("Dummy2", "Dummy2", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7062, New Version("1.0.0"), , , , 2),
            New MotherParameterSet.sParameterSet("Dummy3", "Dummy3", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7063, New Version("1.0.0"), , , , 3),
            New MotherParameterSet.sParameterSet("Dummy4", "Dummy4", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7064, New Version("1.0.0"), , , , 4),
            New MotherParameterSet.sParameterSet("Dummy5", "Dummy5", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7065, New Version("1.0.0"), , , , 5),
            New MotherParameterSet.sParameterSet("Dummy6", "Dummy6", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7066, New Version("1.0.0"), , , , 6),
            New MotherParameterSet.sParameterSet("Deactivate UART Receiver", "UART Receiver Abschalten", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7067, New Version("1.0.0"), , , , 7),
            New MotherParameterSet.sParameterSet("Deactivate Parameter Key", "Parametrierschutz Abschalten", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7068, New Version("1.0.0"), , , , 8),
            New MotherParameterSet.sParameterSet("Dummy9", "Dummy9", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7069, New Version("1.0.0"), , , , 9),
            New MotherParameterSet.sParameterSet("Deactivate Watchdog", "Watchdog Abschalten", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7070, New Version("1.0.0"), , , , 10),
            New MotherParameterSet.sParameterSet("Dummy11", "Dummy11", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7072, New Version("1.0.0"), , , , 11),
            New MotherParameterSet.sParameterSet("Leg-Sensor Available", "Leg-Sensor Verfügbar", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7073, New Version("1.0.0"), 900, , , 12),
            New MotherParameterSet.sParameterSet("Debug-Led ", "Debug-Led", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7074, New Version("1.0.0"), , , , 13),
            New MotherParameterSet.sParameterSet("Invert Feedback Direction", "Invertiere Drehrichtungserkennung", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7075, New Version("1.0.0"), , , , 14),
            New MotherParameterSet.sParameterSet("Dummy15", "Dummy15", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7077, New Version("1.0.0"), , , , 15),
            New MotherParameterSet.sParameterSet("Dummy16", "Dummy16", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7078, New Version("1.0.0"), , , , 16),
            New MotherParameterSet.sParameterSet("Dummy17", "Dummy17", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7079, New Version("1.0.0"), 900, , , 17),
            New MotherParameterSet.sParameterSet("Dummy18", "Dummy18", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.NeverToShow, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7080, New Version("1.0.0"), , , , 18),
            New MotherParameterSet.sParameterSet("Dummy19", "Dummy19", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.NeverToShow, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7081, New Version("1.0.0"), , , , 19),
            New MotherParameterSet.sParameterSet("Dummy20", "Dummy20", "", enInputDataType.INTEGER, 0, 0, 1, EnumUserRights.NeverToShow, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7082, New Version("1.0.0"), , , , 20)
            }

            ' Product Type, 7084, is the only child given a dependent function, so changing it
            ' reruns SetProductVariant to refill the Product Variant combo, 7083. Its range limit
            ' of 4095 is 2^12 − 1, the largest value that fits the 12 bits of its SpezialBit12
            ' size.
            C_COMBOGROUP_CHILDS = New List(Of MotherParameterSet.sParameterSet) From {
            New MotherParameterSet.sParameterSet("Product Variant", "Produkt Variante", "", enInputDataType.enmArray, 0, 0, 15, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7083, New Version("1.0.0"), , generateenInternalProductVariant(), True, 0),
            New MotherParameterSet.sParameterSet("Product Type", "Produkt Typ", "", enInputDataType.enmArray, 7, 0, 4095, EnumUserRights.ReadAndWrite, EnumDataSize.SpezialBit12, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7084, New Version("1.0.0"), , generateenInternalProductType(), True, 4, , New sDependentFunction(AddressOf SetProductVariant)),
            New MotherParameterSet.sParameterSet("Firmware Type", "Firmware Typ", "", enInputDataType.enmArray, 1, 0, 255, EnumUserRights.ReadAndWrite, EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7085, New Version("1.0.0"), , generateEnumFWPlatformType(), True, 16),
            New MotherParameterSet.sParameterSet("Product Line", "Produkt Linie", "", enInputDataType.enmArray, 1, 0, 15, EnumUserRights.ReadAndWrite, EnumDataSize.Bit8, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7086, New Version("1.0.0"), , generateEnumProductLineList(), True, 24)}
            ' Puts the 13 header entries at the front of liParameterSet, ahead of every parameter
            ' entry.
            Call newHeader()

            ' Registers version 1.0.0 with its 42 parameter entries. The CRC_Overall entry
            ' appended next is therefore the last item in liParameterSet, with trailing argument
            ' 9999.
            Call new100()

            '###########################
            ' CRC_Overall
            '###########################
            liParameterSet.Add(New MotherParameterSet.sParameterSet("CRC-Parameter", "CRC-Parameter", "", enInputDataType.enmArray, 0, 0, 65535, EnumUserRights.NeverToShow, EnumDataSize.Bit16, EnumParameterType.CRC_Overall, EnumVerify.No, EnumWriteProtection.No, 7055, MotherParameterSet.C_HEADER_VERSION, 9999))
        End Sub

        ''' <summary>
        ''' Appends the header entries in this exact order, which does not follow their IDs (7006,
        ''' 7007, 7005, 7004, 7000 and so on). Every entry uses C_HEADER_VERSION rather than
        ''' liVersion.Last. All are Header type with Read rights, except the last, MFT-CRC.
        ''' </summary>
        Private Sub newHeader()
            ' MagicNumber is the only header entry without a trailing argument; the following
            ' entries count down from -2 to -13, while parameter entries in new100 use positive
            ' numbers.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("MagicNumber", "MagicNumber", "", enInputDataType.enmArray, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7006, MotherParameterSet.C_HEADER_VERSION))
            ' A 32-bit entry allowed up to Integer.MaxValue, unlike the 16-bit pointer-style
            ' fields limited to 65535.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Pointer to Overall CRC", "Pointer to Overall CRC", "", enInputDataType.enmArray, 0, 0, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7007, MotherParameterSet.C_HEADER_VERSION, -2))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Password", "Password", "", enInputDataType.enmArray, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7005, MotherParameterSet.C_HEADER_VERSION, -3))
            ' Customer ID defaults to 255 and is the only header entry marked
            ' EnumWriteProtection.Yes.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Customer ID", "Customer ID", "", enInputDataType.enmArray, 255, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.Yes, 7004, MotherParameterSet.C_HEADER_VERSION, -4))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Config Major Version", "Config Major Version", "", enInputDataType.enmArray, 1, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7000, MotherParameterSet.C_HEADER_VERSION, -5))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Config Minor Version", "Config Minor Version", "", enInputDataType.enmArray, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7001, MotherParameterSet.C_HEADER_VERSION, -6))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Config Build Version", "Config Build Version", "", enInputDataType.enmArray, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7002, MotherParameterSet.C_HEADER_VERSION, -7))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Config Build", "Config Build", "", enInputDataType.enmArray, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7003, MotherParameterSet.C_HEADER_VERSION, -8))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Pointer to Parameters", "Pointer to Parameters", "", enInputDataType.enmArray, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7008, MotherParameterSet.C_HEADER_VERSION, -9))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Parameters Length", "Parameters Length", "", enInputDataType.enmArray, 0, 0, 65535, EnumUserRights.Read, EnumDataSize.Bit16, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7009, MotherParameterSet.C_HEADER_VERSION, -10))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("unused byte", "unused byte", "", enInputDataType.enmArray, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7010, MotherParameterSet.C_HEADER_VERSION, -11))
            ' One byte, so the value range is 0 to 255.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Count Extended Parameter Blocks", "Count Extended Parameter Blocks", "", enInputDataType.enmArray, 0, 0, 255, EnumUserRights.Read, EnumDataSize.Bit8, EnumParameterType.Header, EnumVerify.No, EnumWriteProtection.No, 7011, MotherParameterSet.C_HEADER_VERSION, -12))
            ' The only header entry typed CRC_Header, and hidden from every user by NeverToShow.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("MFT-CRC", "MFT-CRC", "", enInputDataType.enmArray, 0, 0, 65535, EnumUserRights.NeverToShow, EnumDataSize.Bit16, EnumParameterType.CRC_Header, EnumVerify.No, EnumWriteProtection.No, 7012, MotherParameterSet.C_HEADER_VERSION, -13))
        End Sub

        ''' <summary>
        ''' Adds version 1.0.0 first because every following entry reads liVersion.Last. Without
        ''' this Add, Last would return whatever version was added before, or throw if the list were
        ''' empty. The trailing argument numbers the entries 1 to 42 in the order they are appended.
        ''' </summary>
        Private Sub new100()
            liVersion.Add(New Version("1.0.0"))
            ' The serial number accepts the full Integer range, is write protected, and is
            ' excluded from verification (EnumVerify.No).
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Mot Ser Num", "Mot Ser Num", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7013, liVersion.Last, 1))
            ' Default 660 mm must stay within 10 to 2000.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Max Stroke of Mot", "Max Hub von Mot", "mm", enInputDataType.INTEGER, 660, 10, 2000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7014, liVersion.Last, 2))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Spindel Pitch", "Spindelsteigung", "um/rev", enInputDataType.INTEGER, 400, 10, 5000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7015, liVersion.Last, 3))
            ' Stored in milliamperes: default 17500 is shown as 17.5 A, and the limits 100 to
            ' 100000 correspond to 0.1 A to 100 A through CalcMilliAmperToAmper.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Current Measuring Range / Scaling", "Strommessbereich/-skalierung", "A", enInputDataType.enmStromInt, 17500, 100, 100000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7016, liVersion.Last, 4, , False, , New sCalcValue(AddressOf CalcMilliAmperToAmper)))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Max Cur Offset", "Max Strom Offset", "", enInputDataType.INTEGER, 200, 0, 400, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7017, liVersion.Last, 5))
            ' Pole pairs may be negative, range -20 to 20; the entry is write protected and not
            ' verified.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Mot Pole Pairs", "Mot Polpaare", "", enInputDataType.INTEGER, 2, -20, 20, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7018, liVersion.Last, 6))
            ' Offset limited to whole degrees 0 to 359.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Offset Position Transmitter / Winding", "Offset Lagergeber/Wicklung", "°", enInputDataType.INTEGER, 0, 0, 359, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7019, liVersion.Last, 7))
            ' Only 0 and 1 are allowed, default 1. The entry also receives
            ' C_LIST_DISPLAYED_ENCODER_TYPE and True, which the two enum-style fields in new100 do
            ' not get.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Bearing Encoder Type", "Lagergebertyp", "", enInputDataType.INTEGER, 1, 0, 1, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7020, liVersion.Last, 8, C_LIST_DISPLAYED_ENCODER_TYPE, True))
            ' Default 1229 inside the full signed Integer range.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("AMS Geberoffset", "AMS Geberoffset", "", enInputDataType.INTEGER, 1229, Integer.MinValue, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7021, liVersion.Last, 9))
            ' Default 500 ns, range 50 to 3000 ns.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Amplifier Deadtime", "Endstufentotzeit", "ns", enInputDataType.INTEGER, 500, 50, 3000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7022, liVersion.Last, 10))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Min PWM Impuls", "Min PWM Impuls", "ns", enInputDataType.INTEGER, 300, 0, 3000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7023, liVersion.Last, 11))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("PWM Setting", "PWM Einstellung", "", enInputDataType.INTEGER, 0, 0, 10, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7024, liVersion.Last, 12))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Strain Gauge Gain", "DMS-Verstärkung", "", enInputDataType.INTEGER, 50, 0, 500, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7025, liVersion.Last, 13))
            ' Write protected and not verified, unlike the other timing entries above.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Handset Bus Driver Stage", "Handschalter-Bustreiber", "µS", enInputDataType.INTEGER, 1000, 0, 5000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7026, liVersion.Last, 14))
            ' Default 64 within 40 to 100.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Temp Offset", "Temp Offset", "°C", enInputDataType.INTEGER, 64, 40, 100, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7027, liVersion.Last, 15))
            ' Check-box group with ID 7028 at position 16, made of the 21 one-bit children in
            ' C_BITREGISTER_CHILDS.
            liParameterSet.Add(New MotherParameterSet.sParameterSet(7028, C_BITREGISTER_CHILDS, 4098, 7028, 16, EnumDataSize.Bit32, liVersion.Last, MotherParameterSet.enumGroupType.CheckBox, EnumVerify.No))
            ' Default 8000 mA is shown as 8 A; the maximum 50000 is 50 A.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Max Mot Cur", "Max Mot Strom", "A", enInputDataType.enmStromInt, 8000, 0, 50000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7029, liVersion.Last, 17, , False, , New sCalcValue(AddressOf CalcMilliAmperToAmper)))
            ' Default 2000 mA is shown as 2 A; the maximum 10000 is 10 A.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Const Mot Cur", "Konst Mot Strom", "A", enInputDataType.enmStromInt, 2000, 0, 10000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7030, liVersion.Last, 18, , False, , New sCalcValue(AddressOf CalcMilliAmperToAmper)))
            ' Default 10000 mA is shown as 10 A; the maximum matches Max Mot Cur at 50000, or 50
            ' A.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Peak Mot Cur", "Spitzen Mot Strom", "A", enInputDataType.enmStromInt, 10000, 0, 50000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7031, liVersion.Last, 19, , False, , New sCalcValue(AddressOf CalcMilliAmperToAmper)))
            ' Default 8000, range 0 to 15000.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Max Speed", "Max Geschw", "U/min", enInputDataType.INTEGER, 8000, 0, 15000, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7032, liVersion.Last, 20))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Amplifiers Bootstrap Time", "Endstufenbootstrapzeit", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7033, liVersion.Last, 21))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Torque Const", "Drehmomentkonst", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7034, liVersion.Last, 22))
            ' Combo-box group with ID 7035 at position 23, made of the four children in
            ' C_COMBOGROUP_CHILDS, including the Product Type to Product Variant link.
            liParameterSet.Add(New MotherParameterSet.sParameterSet(7035, C_COMBOGROUP_CHILDS, 0, 7035, 23, EnumDataSize.Bit32, liVersion.Last, MotherParameterSet.enumGroupType.ComboBox, EnumVerify.No))
            ' Typed enmArray with range 0 to Integer.MaxValue, so negative values are outside its
            ' range.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Custom type information", "Individuelle Typinformationen", "", enInputDataType.enmArray, 0, 0, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.Yes, EnumWriteProtection.No, 7036, liVersion.Last, 24))
            ' Both production data entries are write protected and excluded from verification.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Production data 1", "Produktionsdaten 1", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7037, liVersion.Last, 25))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Production data 2", "Produktionsdaten 2", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.Read, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.Yes, 7038, liVersion.Last, 26))
            ' Dummy 5 through Dummy K take positions 27 to 42. They are NeverToShow, accept the
            ' full Integer range and are neither verified nor write protected.
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy 5", "Leerparameter 5", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7039, liVersion.Last, 27))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy 6", "Leerparameter 6", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7040, liVersion.Last, 28))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy 7", "Leerparameter 7", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7041, liVersion.Last, 29))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy 8", "Leerparameter 8", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7042, liVersion.Last, 30))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy 9", "Leerparameter 9", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7043, liVersion.Last, 31))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy A", "Leerparameter A", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7044, liVersion.Last, 32))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy B", "Leerparameter B", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7045, liVersion.Last, 33))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy C", "Leerparameter C", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7046, liVersion.Last, 34))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy D", "Leerparameter D", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7047, liVersion.Last, 35))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy E", "Leerparameter E", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7048, liVersion.Last, 36))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy F", "Leerparameter F", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7049, liVersion.Last, 37))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy G", "Leerparameter G", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7050, liVersion.Last, 38))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy H", "Leerparameter H", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7051, liVersion.Last, 39))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy I", "Leerparameter I", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7052, liVersion.Last, 40))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy J", "Leerparameter J", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7053, liVersion.Last, 41))
            liParameterSet.Add(New MotherParameterSet.sParameterSet("Dummy K", "Leerparameter K", "", enInputDataType.INTEGER, 0, Integer.MinValue, Integer.MaxValue, EnumUserRights.NeverToShow, EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No, EnumWriteProtection.No, 7054, liVersion.Last, 42))
        End Sub
    End Class
End Namespace
