Namespace GarroVik.Communication
''' <summary>
'''  Bits to signalize Handset/CW
''' </summary>
''' <remarks>No UpdateView Mechanism to adapt, Individual User Names (ChangeReadAccess())</remarks>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit, Pack:=1, Size:=4)>
Public Structure SHandsetDrv_DSP_Msgs_HSCW 'Sync: sizeof must be equal! Size=4
    ''' <summary>
    ''' The whole message is this one 32-bit word, and the explicit layout with Size 4 keeps the
    ''' structure at exactly four bytes. Each property below tests one bit, whose value is 2^n for
    ''' bit n; for example, 1024 is bit 10.
    ''' </summary>
    <Runtime.InteropServices.FieldOffset(0)> Private Data As UInt32
    ''' <summary>
    ''' LED: Safe Zone Enable (on), Safe Zone Ignore (blink), Disbale (off)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SafeZone As Boolean
        Get
            Return (Data And 1) <> 0
        End Get
    End Property
    ''' <summary>
    ''' The general preset is bit 1, and PresetN sits at bit N+1. For example, Preset1 is bit 2 (4)
    ''' and Preset6 is bit 7 (128).
    ''' </summary>
    Public ReadOnly Property Preset As Boolean
        Get
            Return (Data And 2) <> 0
        End Get
    End Property
    Public ReadOnly Property Preset1 As Boolean
        Get
            Return (Data And 4) <> 0
        End Get
    End Property
    Public ReadOnly Property Preset2 As Boolean
        Get
            Return (Data And 8) <> 0
        End Get
    End Property
    Public ReadOnly Property Preset3 As Boolean
        Get
            Return (Data And 16) <> 0
        End Get
    End Property
    Public ReadOnly Property Preset4 As Boolean
        Get
            Return (Data And 32) <> 0
        End Get
    End Property
    Public ReadOnly Property Preset5 As Boolean
        Get
            Return (Data And 64) <> 0
        End Get
    End Property
    Public ReadOnly Property Preset6 As Boolean
        Get
            Return (Data And 128) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Decimal Point
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DecimalPoint As Boolean
        Get
            Return (Data And 256) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Inch
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Inch As Boolean
        Get
            Return (Data And 512) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Centimeter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Default on Liberty</remarks>
    Public ReadOnly Property Centimeter As Boolean
        Get
            Return (Data And 1024) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Maximum
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Max As Boolean
        Get
            Return (Data And 2048) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Minimum
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Min As Boolean
        Get
            Return (Data And 4096) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Bits 13 to 15 and bit 23 are read as Unused, and ToString leaves them out.
    ''' </summary>
    Public ReadOnly Property Unused1 As Boolean
        Get
            Return (Data And 8192) <> 0
        End Get
    End Property
    Public ReadOnly Property Unused2 As Boolean
        Get
            Return (Data And 16384) <> 0
        End Get
    End Property
    Public ReadOnly Property Unused3 As Boolean
        Get
            Return (Data And 32768) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Reset
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Reset As Boolean
        Get
            Return (Data And 65536) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Arrow
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Arrow As Boolean
        Get
            Return (Data And 131072) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Service Icon
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Service As Boolean
        Get
            Return (Data And 262144) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: ContainerStop
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ContainerStop As Boolean
        Get
            Return (Data And 524288) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: FlexMemory
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property FlexMemory As Boolean
        Get
            Return (Data And 1048576) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: E
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Ergotrainer As Boolean
        Get
            Return (Data And 2097152) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Info
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Info As Boolean
        Get
            Return (Data And 4194304) <> 0
        End Get
    End Property
    Public ReadOnly Property Unused4 As Boolean
        Get
            Return (Data And 8388608) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Lock
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Lock As Boolean
        Get
            Return (Data And 16777216) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: PinCode
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PinCode As Boolean
        Get
            ' Bit 25 is the highest bit read here. Bits 26 to 31 are never tested, and unlike the
            ' blink HSCW view there is no CMD at bit 31.
            Return (Data And 33554432) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Shows the 22 named flags on three lines in bit order, without the Unused ones.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("SafeZ:{0},PSet:{1},PSet1:{2},PSet2:{3},PSet3:{4},PSet4:{5},PSet5:{6},PSet6:{7}" & vbNewLine & _
                             "DecPt:{8},Inch:{9},CM:{10},Max:{11},Min:{12},Rst:{13},Arrow:{14},Service:{15}" & vbNewLine & _
                             "ContStp:{16},FlexMem:{17},ErgoTr:{18},Info:{19},Lock:{20},Pin:{21}", SafeZone, Preset, Me.Preset1, Me.Preset2, Me.Preset3, Me.Preset4, Me.Preset5, Me.Preset6, _
                             DecimalPoint, Inch, Centimeter, Max, Min, Reset, Arrow, Service, ContainerStop, FlexMemory, Ergotrainer, Info, Lock, PinCode)
    End Function
End Structure
End Namespace
