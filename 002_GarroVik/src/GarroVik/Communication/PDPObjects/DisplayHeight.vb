' Parses and builds a DisplayHeight package on top of HSControlCommand. Bytes 1 and 2 hold a
' big-endian 16-bit height, byte 3 a percentage height, and byte 4 packs the display format in its
' low four bits and the position-represents value in bit 4. RawPackage takes the base class's
' array and overwrites indexes 0 to 4, so whatever the base places after those is kept. The unit
' and decimal-point properties are derived from the display format alone.
Option Strict On

Namespace GarroVik.Communication.PDPObjects
    Public Class DisplayHeight
        Inherits HSControlCommand

        Public Sub New()
            _Command = IPDPVirtualHandset.enumPDPCommands.DisplayHeight
        End Sub

        Public Sub New(ByVal aData() As Byte)
            MyBase.New(aData)
            _Command = IPDPVirtualHandset.enumPDPCommands.DisplayHeight
            ' Bytes 1 and 2 of 0 and 100 give a height of 100; a high byte of &H80 or more yields
            ' a negative Short.
            sHeight = (CShort(aData(1)) << 8) + aData(2)
            bPercentHeight = aData(3)

            ' Byte 4 of &H13 splits into format 3 from the low nibble and position value 1 from
            ' bit 4; bits 5 to 7 are ignored.
            enDisplayFormate = CType(aData(4) And &HF, IPDPVirtualHandset.enumDisplayFormat)
            enPositionRepresents = CType((aData(4) And &H10) >> 4, IPDPVirtualHandset.enumPositionRepresents)
        End Sub
        Public Sub New(ByVal sHeight As Short, ByVal bPercentHeight As Byte, ByVal enDisplayFormate As GarroVik.Communication.IPDPVirtualHandset.enumDisplayFormat, ByVal enPositionRepresents As IPDPVirtualHandset.enumPositionRepresents, ByVal enTransmissionType As GarroVik.Communication.IPDPVirtualHandset.enumTransmissionType, ByVal bActive As Boolean)
            ' The transmission type and active flag are handed to the base constructor; this class
            ' does not store them.
            MyBase.New(enTransmissionType, bActive)
            _Command = IPDPVirtualHandset.enumPDPCommands.DisplayHeight
            Me.sHeight = sHeight
            Me.bPercentHeight = bPercentHeight
            Me.enDisplayFormate = enDisplayFormate
            Me.enPositionRepresents = enPositionRepresents
        End Sub
#Region "Properties from IPDPPCommands"
        Private _Command As IPDPVirtualHandset.enumPDPCommands
        Public Overrides ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands
            Get
                Return _Command
            End Get
        End Property

        Public Overrides ReadOnly Property RawPackage() As Byte()
            Get
                ' Starting from the base package keeps its contents beyond index 4; the array must
                ' have at least five elements.
                Dim aData() As Byte = MyBase.RawPackage

                aData(0) = CByte(Command) 'Set Command
                aData(1) = CByte((sHeight And &HFF00) >> 8)
                aData(2) = CByte(sHeight And &HFF)
                aData(3) = bPercentHeight
                ' Inverse of the parsing: format 3 and position value 1 give (3 And &HF) Or (&H10
                ' And &H10) = &H13. Only the low bit of the position value and the low four bits
                ' of the format survive the masks.
                aData(4) = CByte((CByte(enDisplayFormate) And &HF) Or ((CByte(enPositionRepresents) << 4) And &H10))

                Return aData
            End Get
        End Property
#End Region
#Region "Properties from IDisplayHeight"
        Private sHeight As Short
        Public ReadOnly Property Height() As Short
            Get
                Return sHeight
            End Get
        End Property
        Private bPercentHeight As Byte
        Public ReadOnly Property PercentHeight() As Byte
            Get
                Return bPercentHeight
            End Get
        End Property
        Private enDisplayFormate As IPDPVirtualHandset.enumDisplayFormat
        Public ReadOnly Property DisplayFormate() As Communication.IPDPVirtualHandset.enumDisplayFormat
            Get
                Return enDisplayFormate
            End Get
        End Property
        ''' <summary>
        ''' True for format value 0 or Centimeters1Deci; a format matching neither this nor
        ''' Unit_Inch leaves both false.
        ''' </summary>
        Public ReadOnly Property Unit_Centimeter() As Boolean
            Get
                Return (CByte(enDisplayFormate) = 0 OrElse enDisplayFormate = IPDPVirtualHandset.enumDisplayFormat.Centimeters1Deci)
            End Get
        End Property
        Public ReadOnly Property Unit_Inch() As Boolean
            Get
                Return (enDisplayFormate = IPDPVirtualHandset.enumDisplayFormat.Inches OrElse enDisplayFormate = IPDPVirtualHandset.enumDisplayFormat.Inches1Deci)
            End Get
        End Property
        ''' <summary>
        ''' Independent of the unit: true for either one-decimal format.
        ''' </summary>
        Public ReadOnly Property ShowDecimalPoint() As Boolean
            Get
                Return (enDisplayFormate = IPDPVirtualHandset.enumDisplayFormat.Centimeters1Deci OrElse enDisplayFormate = IPDPVirtualHandset.enumDisplayFormat.Inches1Deci)
            End Get
        End Property

        Private enPositionRepresents As IPDPVirtualHandset.enumPositionRepresents
        Public ReadOnly Property PositionRepresents() As Communication.IPDPVirtualHandset.enumPositionRepresents
            Get
                Return enPositionRepresents
            End Get
        End Property

#End Region

    End Class
End Namespace
