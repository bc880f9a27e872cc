' Reads a 32-bit handset input word through overlapping views. The raw Data field and several
' read-only structures all start at offset 0, so writing Data makes each view decode the same bits
' in its own way. HSU and HSCLAZ test single bits with masks. ToString on the outer structure
' shows the raw word as binary.
Imports System.Runtime.InteropServices

Namespace GarroVik.Communication
''' <summary>
''' Type used to send handset input data from device to bus
''' </summary>
<StructLayout(LayoutKind.Explicit, Pack:=1, Size:=4)> _
Public Structure SHandsetDrv_DSP_Msgs
    '32 bit data
    <FieldOffset(0)> Public Data As UInt32
    ''' <summary>
    ''' Each view shares Data's four bytes without any copy or conversion, so a view changes only
    ''' when Data is written.
    ''' </summary>
    <FieldOffset(0)> Public ReadOnly HSU As SHandsetDrv_DSP_MsgsHSU
    <FieldOffset(0)> Public ReadOnly HSCLAZ As SHandsetDrv_DSP_Msgs_HSCLAZ
    <FieldOffset(0)> Public ReadOnly HSCW As SHandsetDrv_DSP_Msgs_HSCW

    Public Overrides Function ToString() As String
        Dim sRet As String = ""
        ' BitConverter returns bytes in machine order, so on a little-endian machine byte 0 holds
        ' the lowest 8 bits; for example, Data = &H102 prints as 00000010 00000001 00000000
        ' 00000000.
        Dim bytData As Byte() = System.BitConverter.GetBytes(Data)

        For n As Integer = 0 To 3
            ' Each byte is walked from bit 7 down to bit 0, so every group reads most-significant
            ' bit first; 2 ^ 7 = 128 still fits in a Byte for the mask.
            For i As Integer = 7 To 0 Step -1
                sRet &= IIf((bytData(n) And CByte(2 ^ i)) = 0, "0", "1")
            Next
            ' The space goes only between the four groups, so the result has no trailing
            ' separator.
            If n < 3 Then sRet &= " "
        Next
        Return sRet
    End Function
End Structure
<StructLayout(LayoutKind.Explicit, Pack:=1, Size:=4)> _
Public Structure SHandsetDrv_DSP_MsgsHSU
    '32 bit data
    <FieldOffset(0)> Private Data As UInteger
    ''' <summary>
    ''' The flags use bits 0 through 8 of the word. Bits 6 and 7 appear as Unused1 and Unused2, and
    ''' DecimalPoint is bit 8, the lowest bit of the second byte.
    ''' </summary>
    Public ReadOnly Property ContainerStop As Boolean
        Get
            Return (Data And 1UI) <> 0
        End Get
    End Property
    Public ReadOnly Property Reset As Boolean
        Get
            Return (Data And 2UI) <> 0
        End Get
    End Property
    Public ReadOnly Property FlexMemory As Boolean
        Get
            Return (Data And 4UI) <> 0
        End Get
    End Property
    Public ReadOnly Property AutoMove As Boolean
        Get
            Return (Data And 8UI) <> 0
        End Get
    End Property
    Public ReadOnly Property Info As Boolean
        Get
            Return (Data And 16UI) <> 0
        End Get
    End Property
    Public ReadOnly Property PinCode As Boolean
        Get
            Return (Data And 32UI) <> 0
        End Get
    End Property
    Public ReadOnly Property Unused1 As Boolean
        Get
            Return (Data And 64UI) <> 0
        End Get
    End Property
    Public ReadOnly Property Unused2 As Boolean
        Get
            Return (Data And 128UI) <> 0
        End Get
    End Property
    Public ReadOnly Property DecimalPoint As Boolean
        Get
            Return (Data And 256UI) <> 0
        End Get
    End Property
    ''' <summary>
    ''' The two unused bits are left out of the text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("ContStp:{0},Rst:{1},FlexMem:{2},AutMov:{3},Info:{4},Pin:{5},DecPt:{6}", ContainerStop, Reset, FlexMemory, AutoMove, Info, PinCode, DecimalPoint)
    End Function
End Structure
<StructLayout(LayoutKind.Explicit, Pack:=1, Size:=4)> _
Public Structure SHandsetDrv_DSP_Msgs_HSCLAZ
    '32 bit data
    <FieldOffset(0)> Private Data As UInteger
    ''' <summary>
    ''' Bits 0 to 5 form three pairs of a green bit followed by a red bit; for example, Data = 6
    ''' sets MassRed and HeatBackGreen and nothing else.
    ''' </summary>
    Public ReadOnly Property MassGreen As Boolean
        Get
            Return (Data And 1UI) <> 0
        End Get
    End Property
    Public ReadOnly Property MassRed As Boolean
        Get
            Return (Data And 2UI) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatBackGreen As Boolean
        Get
            Return (Data And 4UI) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatBackRed As Boolean
        Get
            Return (Data And 8UI) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatSeatGreen As Boolean
        Get
            Return (Data And 16UI) <> 0
        End Get
    End Property
    Public ReadOnly Property HeatSeatRed As Boolean
        Get
            Return (Data And 32UI) <> 0
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return String.Format("MassGrn:{0},MassRed:{1},HeatBackGrn:{2},HeatBackRed:{3},HeatSeatGrn:{4},HeatSeatRed:{5}", MassGreen, MassRed, HeatBackGreen, HeatBackRed, HeatSeatGreen, HeatSeatRed)
    End Function
End Structure
End Namespace
