' Builds the LOGICpower device's parameter table by passing the device type to MotherParameterSet
' and then filling the inherited liVersion and liParameterSet lists. The constructor first runs
' new100, which records version 1.0.0 and appends every parameter definition while liVersion.Last
' is still 1.0.0, so each entry is tagged with that version; 1.0.9999 is appended only afterwards
' and no entry refers to it. Each sParameterSet holds an English and a German name, a unit, an
' input type, a default, a minimum and a maximum, a user-rights level, a bit width, a parameter
' kind, verify and write-protection flags, and numbering. The Respawn Time entry also gets
' Calc1To10 as a delegate, which multiplies by ten or divides back by ten.
Imports GarroVik.ObjectData.ParameterSetFactoryUnkownOffice
Imports GarroVik.UserControls.EnhancedTextbox

Namespace ObjectData
    ''' <summary>
    ''' Adds no members of its own beyond the constructor, the list-filling routine and the
    ''' conversion helper; all state lives in the lists inherited from MotherParameterSet.
    ''' </summary>
    Public Class ParameterSetLogicPower
        Inherits MotherParameterSet

#Region "Construction, Destruction"
        Public Sub New()
            ' Visual Basic requires MyBase.New to be the first statement in a constructor, so the
            ' device type reaches the base class before either list is touched here.
            MyBase.New(Global.GarroVik.Communication.Base.DataTypes.EDevice.LOGICpower)
            ' This call must stay ahead of the 1.0.9999 Add. Each entry reads liVersion.Last at
            ' the moment it is added, so with the order reversed every parameter would be tagged
            ' 1.0.9999 instead of 1.0.0.
            Call new100()


            'Add a new version:
            liVersion.Add(New Version("1.0.9999"))

        End Sub
#End Region

        ''' <summary>
        ''' Appends the entries in a fixed order. In every entry the two integer arguments around
        ''' liVersion.Last carry the same number, running 0 to 19 in sequence and then 28 and 29 for
        ''' the two dummies. The Powersupply Type entry adds C_LIST_POWERCONVERTER_TYPE and True.
        ''' Respawn Time adds Nothing, False, -1 and the Calc1To10 delegate.
        ''' </summary>
        Private Sub new100()

            'Create a new list:
            liVersion.Add(New Version("1.0.0"))

            'Calibration time TOUCH
            liParameterSet.Add(New sParameterSet("Calibration Time TOUCH", "Kalibrationszeit TOUCH", "s", enInputDataType.DezimalZahl,
                                                 3600, 0, 7200, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 0, liVersion.Last, 0))

            '-------------------------------------------------------------------------------
            'Polyfuse
            '--------
            liParameterSet.Add(New sParameterSet("Max Temp Polyfuse", "Max Temp Polyfuse", "", enInputDataType.DezimalZahl,
                                                 100, 1, 200, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 1, liVersion.Last, 1))

            ' Default 83 lies inside the range 1 to 250. Like the other two Polyfuse entries, it
            ' is a Bit16 parameter with Verify set to Yes and no write protection.
            liParameterSet.Add(New sParameterSet("Heating Constant Polyfuse", "Erwärmung Konstante Polyfuse", "", enInputDataType.DezimalZahl,
                                                 83, 1, 250, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 2, liVersion.Last, 2))

            ' The range of 2000 to 50000 is the widest of the Bit16 constants here, and 50000 is
            ' above 32767. The default is 20000.
            liParameterSet.Add(New sParameterSet("Cooling Constant Polyfuse", "Abkühl Konstante Polyfuse", "", enInputDataType.DezimalZahl,
                                                 20000, 2000, 50000, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 3, liVersion.Last, 3))

            '-----------------------------------------------------------------------------------------
            'Inneluft Überwachung
            '------------------
            liParameterSet.Add(New sParameterSet("Heating Constant Indoor Air", "Erwärmung Konstante Innenluft", "", enInputDataType.DezimalZahl,
                                                 35, 1, 150, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 4, liVersion.Last, 4))

            ' Carries the unit °C, unlike the heating constant above it, which has no unit. Its
            ' default is 80 within the range 1 to 150.
            liParameterSet.Add(New sParameterSet("Max Sensor Temp Indoor Air", "Max Sensor Temp Innenluft", "°C", enInputDataType.DezimalZahl,
                                                 80, 1, 150, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 5, liVersion.Last, 5))

            ' Current is given in mA, with a default of 10000 and an upper limit of 30000.
            liParameterSet.Add(New sParameterSet("Max Cur", "Max Strom", "mA", enInputDataType.DezimalZahl,
                                                 10000, 1, 30000, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 6, liVersion.Last, 6))

            ' This is the only entry in the set that uses enInputDataType.Hexadecimal; every other
            ' entry uses DezimalZahl.
            liParameterSet.Add(New sParameterSet("Cooling Constant Indoor Air", "Abkühl Konstante Innenluft", "", enInputDataType.Hexadecimal,
                                                 1200, 100, 20000, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 7, liVersion.Last, 7))

            '-----------------------------------------------------------------------------------------
            'Produktions-Daten
            '-----------------------------------------
            liParameterSet.Add(New sParameterSet("Production-Data 1", "Produktions-Daten 1", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No,
                                                 EnumWriteProtection.Yes, 8, liVersion.Last, 8))

            ' Production-Data 1 to 5 all share the same shape: default 0, maximum Int32.MaxValue,
            ' Bit32, Verify No and write protection Yes. These five are the only entries in the
            ' table with either of those last two settings.
            liParameterSet.Add(New sParameterSet("Production-Data 2", "Produktions-Daten 2", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No,
                                                 EnumWriteProtection.Yes, 9, liVersion.Last, 9))

            liParameterSet.Add(New sParameterSet("Production-Data 3", "Produktions-Daten 3", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No,
                                                 EnumWriteProtection.Yes, 10, liVersion.Last, 10))

            ' The indices keep running in step with the earlier entries, 10, 11 and 12, so
            ' inserting an entry anywhere above would mean renumbering everything after it.
            liParameterSet.Add(New sParameterSet("Production-Data 4", "Produktions-Daten 4", "", enInputDataType.DezimalZahl,
                                                             0, 0, Int32.MaxValue, EnumUserRights.Invisible,
                                                             EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No,
                                                             EnumWriteProtection.Yes, 11, liVersion.Last, 11))

            liParameterSet.Add(New sParameterSet("Production-Data 5", "Produktions-Daten 5", "", enInputDataType.DezimalZahl,
                                                             0, 0, Int32.MaxValue, EnumUserRights.Invisible,
                                                             EnumDataSize.Bit32, EnumParameterType.Parameter, EnumVerify.No,
                                                             EnumWriteProtection.Yes, 12, liVersion.Last, 12))
            '----------------------------------------------------------------------------------------
            'Watchdog-Fehler
            '-------------
            liParameterSet.Add(New sParameterSet("Watchdog Error Last Time", "Watchdog Fehler Letzte Zeit", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.None,
                                                 EnumDataSize.Bit32, EnumParameterType.ERROR_Time, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 13, liVersion.Last, 13))

            ' The error entries at 13 to 16, together with Driving Time at 19, are the only ones
            ' using EnumUserRights.None. Every other entry uses Invisible.
            liParameterSet.Add(New sParameterSet("Watchdog Error Data", "Watchdog Fehler Daten", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.None,
                                                 EnumDataSize.Bit32, EnumParameterType.ERROR_2B1B1B, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 14, liVersion.Last, 14))

            '---------------------------------------------------------------------------------------------------------
            'Echtzeituhr-Fehler
            '-----------------
            liParameterSet.Add(New sParameterSet("Real Time Clock Error Last Time", "Echtzeituhr Fehler Letzte Zeit", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.None,
                                                 EnumDataSize.Bit32, EnumParameterType.ERROR_Time, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 15, liVersion.Last, 15))

            ' Mirrors the watchdog pair: an ERROR_Time entry followed by an ERROR_2B1B1B entry,
            ' here at 15 and 16, each Bit32 with a range of 0 to Int32.MaxValue.
            liParameterSet.Add(New sParameterSet("Real Time Clock Error Data", "Echtzeituhr Fehler Daten", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.None,
                                                 EnumDataSize.Bit32, EnumParameterType.ERROR_2B1B1B, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 16, liVersion.Last, 16))

            '-------------------------------------------------------------------------------------------------------
            'Netzteil-Typ
            '-----------
            liParameterSet.Add(New sParameterSet("Powersupply Type", "Netzeil-Typ", "", enInputDataType.DezimalZahl,
                                                 1, 1, UInt16.MaxValue, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 17, liVersion.Last, 17,
                                                 C_LIST_POWERCONVERTER_TYPE, True))

            '-------------------------------------------------------------------------------------------------------
            'Zwischen-Einschalt-Zeit
            '-----------------------
            liParameterSet.Add(New sParameterSet("Respawn Time", "Respawn Time", "ms", enInputDataType.DezimalZahl,
                                                                CInt(Calc1To10(7, False)), 0, CInt(Calc1To10(65535, False)), EnumUserRights.Invisible,
                                                                EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                                EnumWriteProtection.No, 18, liVersion.Last, 18,
                                                                Nothing, False, -1, AddressOf Calc1To10))

            '-------------------------------------------------------------------------------------------------------
            'Fahrzeit
            '--------------------
            liParameterSet.Add(New sParameterSet("Driving Time", "Fahrzeit", "", enInputDataType.DezimalZahl,
                                                 0, 0, Int32.MaxValue, EnumUserRights.None,
                                                 EnumDataSize.Bit32, EnumParameterType.DRIVETIME, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 19, liVersion.Last, 19))
            '-------------------------------------------------------------------------------------------------------
            'Leerparameter
            '-------------
            liParameterSet.Add(New sParameterSet("Dummy 1", "Leerparameter 1", "", enInputDataType.DezimalZahl,
                                                 0, 0, UInt16.MaxValue, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 28, liVersion.Last, 28))

            ' Numbering jumps from Driving Time at 19 to the dummies at 28 and 29, leaving 20 to
            ' 27 unused in this table. Both dummies span 0 to UInt16.MaxValue at Bit16.
            liParameterSet.Add(New sParameterSet("Dummy 2", "Leerparameter 2", "", enInputDataType.DezimalZahl,
                                                 0, 0, UInt16.MaxValue, EnumUserRights.Invisible,
                                                 EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes,
                                                 EnumWriteProtection.No, 29, liVersion.Last, 29))

        End Sub

        'This function converts a value with the "1 to 10" rule.
        Private Function Calc1To10(ByVal iValue As Double, ByVal bConvertBack As Boolean) As Double

            ' The two branches undo each other only for whole numbers. For example, 7 becomes 70
            ' and then 7 again, and 65535 becomes 655350 and then 65535. A value such as 65 on the
            ' way back gives 6.5, which rounds to 6, and 6 converts forward to 60, so 65 cannot
            ' survive a round trip.
            If bConvertBack = True Then
                ' Divides by ten and rounds half to even, so 7 gives 0.7 and then 1, 25 gives 2.5
                ' and then 2, and 35 gives 3.5 and then 4.
                Return Math.Round(iValue / 10, MidpointRounding.ToEven)
            Else
                ' Multiplies by ten with no rounding. The Respawn Time default of 70 is this
                ' branch applied to 7, and its maximum of 655350 this branch applied to the 16-bit
                ' ceiling 65535, so that maximum is larger than what a Bit16 field holds directly.
                Return iValue * 10
            End If
        End Function

    End Class
End Namespace
