' Builds the fixed table of parameter definitions for the LOGICpower winding machine device. The
' constructor passes the device enum to the base class, then new100 registers version 1.0.0 and
' appends every definition to liParameterSet. Each definition is tagged with liVersion.Last, which
' is 1.0.0 while new100 runs. Only after new100 returns is 1.0.9999 added, so no definition here
' carries that version. The Respawn Time entry receives the private Calc1To10 as a delegate, which
' scales values by ten in either direction.
Imports Garrovik.Communication.Communication
Imports Garrovik.UserControls.EnhancedTextbox

Namespace ObjectData
Public Class ParameterSetLogicPower
    Inherits MotherParameterSet


    ''' <summary>
    ''' The base call must stay first, as Visual Basic requires. The order of the two steps after it
    ''' decides which version the definitions receive.
    ''' </summary>
    Public Sub New()
        MyBase.New(EnumDevice.LOGICpowerWindingMachine)
        new100()

        ' This runs after new100 so that liVersion.Last inside the definitions still resolves to
        ' 1.0.0. Moving it above new100() would tag every entry with 1.0.9999 instead.
        liVersion.Add(New Version("1.0.9999"))
    End Sub
    ''' <summary>
    ''' Appends the entries in a fixed order. Each call passes the same number as both its
    ''' thirteenth and its fifteenth argument. These numbers run 0 to 19 and then jump to 28 and 29,
    ''' so 20 to 27 are not used here.
    ''' </summary>
    Private Sub new100()

        ' This must come before the first Add. Every entry reads liVersion.Last, and Last throws
        ' on an empty sequence.
        liVersion.Add(New Version("1.0.0"))

        ' Für 1. und 2. Zeichnung gleich bis zum inkrementieren des Index 
        liParameterSet.Add(New sParameterSet( _
            "Calibration Time TOUCH" _
            , "Kalibrationszeit TOUCH" _
            , "s" _
            , enInputDataType.UInt16 _
            , 3600 _
            , 0 _
            , 7200 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 0 _
            , liVersion.Last _
            , 0))

        ' As in the Respawn Time entry, the fifth argument is the default and the seventh the
        ' maximum; the sixth is the lower bound. Here the default of 100 lies inside 1 to 200.
        liParameterSet.Add(New sParameterSet( _
            "Max Temp Polyfuse" _
            , "Max Temp Polyfuse" _
            , "" _
            , enInputDataType.UInt16 _
            , 100 _
            , 1 _
            , 200 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 1 _
            , liVersion.Last _
            , 1))

        liParameterSet.Add(New sParameterSet( _
            "Heating Constant Polyfuse" _
            , "Erwärmung Konstante Polyfuse" _
            , "" _
            , enInputDataType.UInt16 _
            , 83 _
            , 1 _
            , 250 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 2 _
            , liVersion.Last _
            , 2))

        ' The largest bound among these 16-bit entries is 50000. It still fits the unsigned 16-bit
        ' range of 0 to 65535, and the default of 20000 sits inside 2000 to 50000.
        liParameterSet.Add(New sParameterSet( _
            "Cooling Constant Polyfuse" _
            , "Abkühl Konstante Polyfuse" _
            , "" _
            , enInputDataType.UInt16 _
            , 20000 _
            , 2000 _
            , 50000 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 3 _
            , liVersion.Last _
            , 3))

        liParameterSet.Add(New sParameterSet( _
            "Heating Constant Indoor Air" _
            , "Erwärmung Konstante Innenluft" _
            , "" _
            , enInputDataType.UInt16 _
            , 35 _
            , 1 _
            , 150 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 4 _
            , liVersion.Last _
            , 4))

        liParameterSet.Add(New sParameterSet( _
            "Max Sensor Temp Indoor Air" _
            , "Max Sensor Temp Innenluft" _
            , "°C" _
            , enInputDataType.UInt16 _
            , 80 _
            , 1 _
            , 150 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 5 _
            , liVersion.Last _
            , 5))

        ' The default of 10000 mA sits inside the range of 1 to 30000 mA. Like the other Bit16
        ' parameters, both bounds fit in an unsigned 16-bit value.
        liParameterSet.Add(New sParameterSet( _
            "Max Cur" _
            , "Max Strom" _
            , "mA" _
            , enInputDataType.UInt16 _
            , 10000 _
            , 1 _
            , 30000 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 6 _
            , liVersion.Last _
            , 6))

        ' The range of 100 to 20000 is wider on both sides than the polyfuse heating range. The
        ' default of 1200 sits inside it.
        liParameterSet.Add(New sParameterSet( _
            "Cooling Constant Indoor Air" _
            , "Abkühl Konstante Innenluft" _
            , "" _
            , enInputDataType.UInt16 _
            , 1200 _
            , 100 _
            , 20000 _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 7 _
            , liVersion.Last _
            , 7))

        ' Production-Data 1 to 5 (numbers 8 to 12) differ from the entries above in four ways:
        ' EnumDataSize.Bit32, EnumVerify.No, EnumWriteProtection.Yes, and a maximum of
        ' Integer.MaxValue, which is 2147483647. Their input type still stays UInt16.
        liParameterSet.Add(New sParameterSet( _
            "Production-Data 1" _
            , "Produktions-Daten 1" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit32 _
            , EnumParameterType.Parameter _
            , EnumVerify.No _
            , EnumWriteProtection.Yes _
            , 8 _
            , liVersion.Last _
            , 8))

        liParameterSet.Add(New sParameterSet( _
            "Production-Data 2" _
            , "Produktions-Daten 2" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit32 _
            , EnumParameterType.Parameter _
            , EnumVerify.No _
            , EnumWriteProtection.Yes _
            , 9 _
            , liVersion.Last _
            , 9))

        liParameterSet.Add(New sParameterSet( _
            "Production-Data 3" _
            , "Produktions-Daten 3" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit32 _
            , EnumParameterType.Parameter _
            , EnumVerify.No _
            , EnumWriteProtection.Yes _
            , 10 _
            , liVersion.Last _
            , 10))

        liParameterSet.Add(New sParameterSet( _
            "Production-Data 4" _
            , "Produktions-Daten 4" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit32 _
            , EnumParameterType.Parameter _
            , EnumVerify.No _
            , EnumWriteProtection.Yes _
            , 11 _
            , liVersion.Last _
            , 11))

        liParameterSet.Add(New sParameterSet( _
            "Production-Data 5" _
            , "Produktions-Daten 5" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit32 _
            , EnumParameterType.Parameter _
            , EnumVerify.No _
            , EnumWriteProtection.Yes _
            , 12 _
            , liVersion.Last _
            , 12))

        ' Entries 13 to 16 come in pairs. An ERROR_Time entry is followed by an ERROR_2B1B1B entry
        ' for the same source. All four use EnumUserRights.None instead of Invisible, and all are
        ' 32 bits wide with no upper limit below Integer.MaxValue.
        liParameterSet.Add(New sParameterSet( _
            "Watchdog Error Last Time" _
            , "Watchdog Fehler Letzte Zeit" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.None _
            , EnumDataSize.Bit32 _
            , EnumParameterType.ERROR_Time _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 13 _
            , liVersion.Last _
            , 13))
        ' Watchdog test ist in fehler #809 enthalten

        liParameterSet.Add(New sParameterSet( _
            "Watchdog Error Data" _
            , "Watchdog Fehler Daten" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.None _
            , EnumDataSize.Bit32 _
            , EnumParameterType.ERROR_2B1B1B _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 14 _
            , liVersion.Last _
            , 14))

        ' Positionsanpassung 01.08.2011
        liParameterSet.Add(New sParameterSet( _
           "Real Time Clock Error Last Time" _
           , "Echtzeituhr Fehler Letzte Zeit" _
           , "" _
           , enInputDataType.UInt16 _
           , 0 _
           , 0 _
           , Integer.MaxValue _
           , EnumUserRights.None _
           , EnumDataSize.Bit32 _
           , EnumParameterType.ERROR_Time _
           , EnumVerify.Yes _
           , EnumWriteProtection.No _
           , 15 _
           , liVersion.Last _
           , 15))

        ' This entry completes the real time clock pair. It follows the same pattern as the
        ' watchdog pair at 13 and 14.
        liParameterSet.Add(New sParameterSet( _
            "Real Time Clock Error Data" _
            , "Echtzeituhr Fehler Daten" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.None _
            , EnumDataSize.Bit32 _
            , EnumParameterType.ERROR_2B1B1B _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 16 _
            , liVersion.Last _
            , 16))

        ' This entry is the only one that passes two further arguments: C_LIST_POWERCONVERTER_TYPE
        ' and True. Its default of 1 equals its minimum, and its maximum is UInt16.MaxValue, which
        ' is 65535.
        liParameterSet.Add(New sParameterSet( _
            "Powersupply Type" _
            , "Netzeil-Typ" _
            , "" _
            , enInputDataType.UInt16 _
            , 1 _
            , 1 _
            , UInt16.MaxValue _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 17 _
            , liVersion.Last _
            , 17 _
            , C_LIST_POWERCONVERTER_TYPE _
            , True))

        ' Calc1To10 is passed as the last argument. The default and the maximum are computed with
        ' it in the same direction. The default is Calc1To10(7): 7 * 10 = 70.
        ' The maximum is Calc1To10(&HFFFF): 65535 * 10 = 655350. The Nothing, False and -1
        ' only fill the positions before the delegate.
        liParameterSet.Add(New sParameterSet( _
            "Respawn Time" _
            , "Respawn Time" _
            , "ms" _
            , enInputDataType.UInt16 _
            , CInt(Calc1To10(7)) _
            , 0 _
            , CInt(Calc1To10(&HFFFF)) _
            , EnumUserRights.Invisible _
            , EnumDataSize.Bit16 _
            , EnumParameterType.Parameter _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 18 _
            , liVersion.Last _
            , 18 _
            , Nothing _
            , False _
            , -1 _
            , AddressOf Calc1To10))

        ' Driving Time is the only entry with EnumParameterType.DRIVETIME. Like the error entries,
        ' it is 32 bits wide and uses EnumUserRights.None.
        liParameterSet.Add(New sParameterSet( _
            "Driving Time" _
            , "Fahrzeit" _
            , "" _
            , enInputDataType.UInt16 _
            , 0 _
            , 0 _
            , Integer.MaxValue _
            , EnumUserRights.None _
            , EnumDataSize.Bit32 _
            , EnumParameterType.DRIVETIME _
            , EnumVerify.Yes _
            , EnumWriteProtection.No _
            , 19 _
            , liVersion.Last _
            , 19))

        ' The two placeholder entries use numbers 28 and 29 rather than 20 and 21. Their range of
        ' 0 to 65535 covers the full unsigned 16-bit span with a default of 0.
        liParameterSet.Add(New sParameterSet("Dummy 1", "Leerparameter 1", "", enInputDataType.UInt16, 0, 0, 65535 _
                                             , EnumUserRights.Invisible, EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes _
                                             , EnumWriteProtection.No, 28, liVersion.Last, 28))

        liParameterSet.Add(New sParameterSet("Dummy 2", "Leerparameter 2", "", enInputDataType.UInt16, 0, 0, 65535 _
                                             , EnumUserRights.Invisible, EnumDataSize.Bit16, EnumParameterType.Parameter, EnumVerify.Yes _
                                             , EnumWriteProtection.No, 29, liVersion.Last, 29))

    End Sub


    ''' <summary>
    ''' Converts between two scales that differ by a factor of ten. The forward direction
    ''' multiplies, so 7 becomes 70. With bConvertBack it divides and rounds to a whole number. A
    ''' round trip of a whole input therefore returns it unchanged.
    ''' </summary>
    Private Function Calc1To10(ByVal iValue As Double, Optional ByVal bConvertBack As Boolean = False) As Double
        If bConvertBack Then
            ' Midpoints round to the even neighbour. So 75 gives 7.5, which rounds to 8, while 65
            ' gives 6.5, which rounds to 6. A value such as 73 gives 7.3 and drops to 7, losing
            ' the remainder.
            Calc1To10 = Math.Round(iValue / 10, MidpointRounding.ToEven)
        Else
            ' Nothing here rounds or bounds the result. The largest 16-bit input, 65535, yields
            ' 655350, which still fits an Integer when converted with CInt.
            Calc1To10 = iValue * 10
        End If
    End Function

End Class

End Namespace
