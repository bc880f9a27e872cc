Namespace GarroVik.Communication
''' <summary>
''' Very Generic Unknown Bits for Blink
''' </summary>
''' <remarks></remarks>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit, Pack:=1, Size:=4)>
Public Structure SHandsetDrv_DSP_Blink 'Sync: sizeof must be equal! Size=4
    ''' <summary>
    ''' Data and the three views all start at offset 0, so they are one 32-bit word read four ways.
    ''' The same bit means different things per view: bit 0 is ContainerStop in HSU, MassGreen in
    ''' HSCLAZ and SafeZone in HSCW.
    ''' </summary>
    <Runtime.InteropServices.FieldOffset(0)> Public Data As UInt32

    ''' <summary>
    ''' Each view is itself a single four-byte word, so the overlay fits the declared Size of 4.
    ''' </summary>
    <Runtime.InteropServices.FieldOffset(0)> Public ReadOnly HSU As SHandsetDrv_DSP_Blink_HSU
    <Runtime.InteropServices.FieldOffset(0)> Public ReadOnly HSCLAZ As SHandsetDrv_DSP_Blink_HSCLAZ
    <Runtime.InteropServices.FieldOffset(0)> Public ReadOnly HSCW As SHandsetDrv_DSP_Blink_HSCW

    ''' <summary>
    ''' Bit 31 is read the same way here and in every view. &amp;H80000000 is a negative Integer
    ''' literal, but And with the UInt32 still isolates bit 31, because Data has no bits above 31.
    ''' </summary>
    Public ReadOnly Property CMD As Boolean
        Get
            Return (Data And &H80000000) <> 0
        End Get
    End Property
End Structure

''' <summary>
'''  Bits to signalize Handset/CW
''' </summary>
''' <remarks>No UpdateView Mechanism to adapt, Individual User Names (ChangeReadAccess())</remarks>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit, Pack:=1, Size:=4)>
Public Structure SHandsetDrv_DSP_Blink_HSU 'Sync: sizeof must be equal! Size=4
    ''' <summary>
    ''' HSU reads only bits 0 to 8 and bit 31, in its own order. For example, Reset is bit 1 here
    ''' but bit 16 in HSCW.
    ''' </summary>
    <Runtime.InteropServices.FieldOffset(0)> Private Data As UInt32
    ''' <summary>
    ''' BM: ContainerStop
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ContainerStop As Boolean
        Get
            Return (Data And 1) <> 0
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
            Return (Data And 2) <> 0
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
            Return (Data And 4) <> 0
        End Get
    End Property
    ''' <summary>
    ''' BM: Security
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AutoMove As Boolean
        Get
            Return (Data And 8) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Info LED
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Info As Boolean
        Get
            Return (Data And 16) <> 0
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
            Return (Data And 32) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Bits 6 and 7 are read as Unused but still lie between PinCode and DecimalPoint, so
    ''' DecimalPoint stays at bit 8 (256). ToString skips them.
    ''' </summary>
    Public ReadOnly Property Unused1 As Boolean
        Get
            Return (Data And 64) <> 0
        End Get
    End Property
    Public ReadOnly Property Unused2 As Boolean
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
    Public ReadOnly Property CMD As Boolean
        Get
            Return (Data And &H80000000) <> 0
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return String.Format("ContStp:{0},Rst:{1},FlexMem:{2},AutMov:{3},Info:{4},Pin:{5},DecPt:{6},CMD:{7}", ContainerStop, Reset, FlexMemory, AutoMove, Info, PinCode, DecimalPoint, CMD)
    End Function
End Structure
''' <summary>
'''  Bits to signalize Handset/CW
''' </summary>
''' <remarks>No UpdateView Mechanism to adapt, Individual User Names (ChangeReadAccess())</remarks>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit, Pack:=1, Size:=4)>
Public Structure SHandsetDrv_DSP_Blink_HSCLAZ 'Sync: sizeof must be equal! Size=4
    ''' <summary>
    ''' Pairs a green and a red bit per function: Mass in bits 0 and 1, HeatBack in bits 2 and 3,
    ''' HeatSeat in bits 4 and 5. Bits 6 to 30 are not read.
    ''' </summary>
    <Runtime.InteropServices.FieldOffset(0)> Private Data As UInt32

    Public ReadOnly Property MassGreen As Boolean
        Get
            Return (Data And 1) <> 0
        End Get
    End Property
    Public ReadOnly Property MassRed As Boolean
        Get
            Return (Data And 2) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatBackGreen As Boolean
        Get
            Return (Data And 4) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatBackRed As Boolean
        Get
            Return (Data And 8) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatSeatGreen As Boolean
        Get
            Return (Data And 16) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatSeatRed As Boolean
        Get
            Return (Data And 32) <> 0
        End Get
    End Property
    Public ReadOnly Property CMD As Boolean
        Get
            Return (Data And &H80000000) <> 0
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return String.Format("MasGrn:{0},MasRed:{1},HtBackGrn:{2},HtBackRed:{3},HtSeatGrn:{4},HtSeatRed:{5},CMD:{6}", MassGreen, MassRed, HeatBackGreen, HeatBackRed, HeatSeatGreen, HeatSeatRed, CMD)
    End Function
End Structure
''' <summary>
'''  Bits to signalize Handset/CW
''' </summary>
''' <remarks>No UpdateView Mechanism to adapt, Individual User Names (ChangeReadAccess())</remarks>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Explicit, Pack:=1, Size:=4)>
Public Structure SHandsetDrv_DSP_Blink_HSCW 'Sync: sizeof must be equal! Size=4
    ''' <summary>
    ''' Uses the same bit positions as SHandsetDrv_DSP_Msgs_HSCW for bits 0 to 25, plus CMD at bit
    ''' 31. The two structures stay in step only if both are changed together.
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
    Public ReadOnly Property Preset As Boolean
        Get
            Return (Data And 2) <> 0
        End Get
    End Property
    ''' <summary>
    ''' PresetN sits at bit N+1 here as well, e.g. Preset2 is bit 3 (8).
    ''' </summary>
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
    ''' Same Unused gap as the display HSCW: bits 13 to 15, then Reset at bit 16 (65536).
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
            Return (Data And 33554432) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Repeats SHandsetDrv_DSP_Blink.CMD, so it reads the same whether taken from the outer word or
    ''' from this view.
    ''' </summary>
    Public ReadOnly Property CMD As Boolean
        Get
            Return (Data And &H80000000) <> 0
        End Get
    End Property
    ''' <summary>
    ''' Same text as the display HSCW, with CMD appended as {22}.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("SafeZ:{0},PSet:{1},PSet1:{2},PSet2:{3},PSet3:{4},PSet4:{5},PSet5:{6},PSet6:{7}" & vbNewLine & _
                             "DecPt:{8},Inch:{9},CM:{10},Max:{11},Min:{12},Rst:{13},Arrow:{14},Service:{15}" & vbNewLine & _
                             "ContStp:{16},FlexMem:{17},ErgoTr:{18},Info:{19},Lock:{20},Pin:{21},CMD:{22}", SafeZone, Preset, Me.Preset1, Me.Preset2, Me.Preset3, Me.Preset4, Me.Preset5, Me.Preset6, _
                             DecimalPoint, Inch, Centimeter, Max, Min, Reset, Arrow, Service, ContainerStop, FlexMemory, Ergotrainer, Info, Lock, PinCode, CMD)
    End Function
End Structure
End Namespace
