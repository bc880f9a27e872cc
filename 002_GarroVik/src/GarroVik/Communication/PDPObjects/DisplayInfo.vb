Option Strict On

Namespace GarroVik.Communication.PDPObjects
    ''' <summary>
    ''' Six-byte packet. Byte 0 is the command, byte 1 is the sub-command code, and bytes 2 to 5
    ''' hold the sub-command's fields.
    ''' </summary>
    Public Class DisplayInfo
        Inherits HSControlCommand

        ''' <summary>
        ''' Sets only the command byte. SubCommand stays Nothing here, and no member of this class
        ''' assigns it later.
        ''' </summary>
        Public Sub New()
            _Command = IPDPVirtualHandset.enumPDPCommands.DisplayInformation

        End Sub
        ''' <summary>
        ''' Byte 1 selects the sub-command by its wire code. Codes other than the six listed leave
        ''' SubCommand as Nothing. Each sub-command reads up to byte 4, so the array needs at least
        ''' five bytes.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)
            ' Byte 0 of the received array is never read or checked. The command is always
            ' DisplayInformation, whatever the array holds there.
            _Command = IPDPVirtualHandset.enumPDPCommands.DisplayInformation

            ' The whole array is passed on unchanged, and each sub-command reads its own fields at
            ' fixed packet offsets 2 to 4. A matching code therefore never needs to slice or shift
            ' the data.
            Select Case aData(1)
                Case 254
                    oSubCommand = New DisInf_CriticalError(aData)
                Case 253
                    oSubCommand = New DisInf_Error(aData)
                Case 252
                    oSubCommand = New DisInf_Warning(aData)
                Case 16
                    oSubCommand = New DisInf_Information(aData)
                Case 48
                    oSubCommand = New DisInf_State(aData)
                Case 32
                    oSubCommand = New DisInf_Menu(aData)
            End Select
        End Sub
        ''' <summary>
        ''' The given sub-command is stored as is, so RawPackage requires it to be non-Nothing.
        ''' </summary>
        Public Sub New(ByVal oSubCommand As DisplayInfoCommands)
            ' Used when building a packet to send. The sub-command object decides which code goes
            ' into byte 1.
            _Command = IPDPVirtualHandset.enumPDPCommands.DisplayInformation
            Me.oSubCommand = oSubCommand
        End Sub
#Region "Properties from IPDPPCommands"
        ''' <summary>
        ''' Assigned the same value by every constructor and never changed afterward, so Command is
        ''' constant for every instance.
        ''' </summary>
        Private _Command As IPDPVirtualHandset.enumPDPCommands
        Public Overrides ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands
            Get
                Return _Command
            End Get
        End Property
        ''' <summary>
        ''' Unlike DisplayHeight, this builds its own six-byte array instead of starting from
        ''' MyBase.RawPackage, so nothing from the base packet is included.
        ''' </summary>
        Public Overrides ReadOnly Property RawPackage() As Byte()
            Get
                ' VB array bounds are inclusive, so aData(5) has indices 0 to 5, which is the
                ' six-byte packet.
                Dim aData(5) As Byte
                ' CByte throws OverflowException if the enum value lies outside 0 to 255.
                aData(0) = CByte(Me.Command)
                ' Copies the five sub-command bytes into packet indices 1 to 5. Every nested class
                ' returns exactly five bytes. A shorter source array would make Array.Copy throw
                ' ArgumentException.
                Array.Copy(oSubCommand.RawSubPackages, 0, aData, 1, 5)
                Return aData
            End Get
        End Property
#End Region
#Region "Properties from IDisplayInfo"
        ''' <summary>
        ''' After parsing, this holds one of the six nested types, chosen by byte 1. It is Nothing
        ''' after the parameterless constructor.
        ''' </summary>
        Public ReadOnly Property SubCommand() As DisplayInfoCommands
            Get
                Return oSubCommand
            End Get
        End Property

#End Region
#Region "Properties from IPDPVirtualHandset"
        ''' <summary>
        ''' The only per-instance payload. RawPackage and SubCommand both read it, and only the
        ''' constructors write it.
        ''' </summary>
        Private oSubCommand As DisplayInfoCommands
#End Region
#Region "Subclass CriticalError"
        ''' <summary>
        ''' Critical error, error and warning share one layout. The version is in packet byte 2, the
        ''' 16-bit code is in bytes 3 and 4 high byte first, and byte 5 is unused.
        ''' </summary>
        Public Class DisInf_CriticalError
            Inherits DisplayInfoCommands

            ''' <summary>
            ''' Version and error code keep their default of 0, so RawSubPackages yields the
            ''' sub-command code followed by four zero bytes.
            ''' </summary>
            Public Sub New()
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.CriticalError
            End Sub
            ''' <summary>
            ''' Throws IndexOutOfRangeException if aData has fewer than five elements. Byte 5 is
            ''' never read.
            ''' </summary>
            Public Sub New(ByVal aData() As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.CriticalError
                bVersion = aData(2)
                ' Widening to Integer before the shift keeps the sum within 0 to 65535, so CUShort
                ' cannot overflow. 0x12 0x34 gives 4660, and 0xFF 0xFF gives 65535.
                uErrorCode = CUShort((CInt(aData(3)) << 8) + aData(4))
            End Sub
            ''' <summary>
            ''' Used when building a packet to send. Any UInt16 is accepted, because RawSubPackages
            ''' splits the full 16 bits into two bytes.
            ''' </summary>
            Public Sub New(ByVal bVersion As Byte, ByVal uErrorCode As UInt16)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.CriticalError
                Me.bVersion = bVersion
                Me.uErrorCode = uErrorCode
            End Sub
#Region "Properties from IDisplayInfoCriticalError"
            ''' <summary>
            ''' Fixed by each constructor to CriticalError. RawSubPackages writes this value into
            ''' packet byte 1.
            ''' </summary>
            Private _SubCommand As IPDPVirtualHandset.enumDisplayInformation
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumDisplayInformation
                Get
                    Return _SubCommand
                End Get
            End Property

            ''' <summary>
            ''' For code 4660, (4660 And &amp;HFF00) &gt;&gt; 8 gives 18 (0x12) and 4660 And
            ''' &amp;HFF gives 52 (0x34). These are the same two bytes the parsing constructor
            ''' combines, so parsing and sending round-trip.
            ''' </summary>
            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Written back in the order it was read; the trailing zero fills packet byte
                    ' 5.
                    Return New Byte() {CByte(SubCommand), bVersion, CByte((uErrorCode And &HFF00) >> 8), CByte(uErrorCode And &HFF), 0}
                End Get
            End Property
            ''' <summary>
            ''' Holds the received packet byte 2 unchanged, or the value passed to the
            ''' three-argument constructor.
            ''' </summary>
            Public ReadOnly Property Version() As Byte
                Get
                    Return bVersion
                End Get
            End Property
            ''' <summary>
            ''' Holds the 16-bit value rebuilt from packet bytes 3 and 4, with byte 3 as the high
            ''' byte.
            ''' </summary>
            Public ReadOnly Property ErrorCode() As UShort
                Get
                    Return uErrorCode
                End Get
            End Property
#End Region
#Region "Properties from IPDPVirtualHandset"
            ''' <summary>
            ''' Both fields default to 0 when the parameterless constructor is used.
            ''' </summary>
            Private bVersion As Byte
            Private uErrorCode As UShort
#End Region
        End Class
        ''' <summary>
        ''' Same layout and byte order as DisInf_CriticalError; only the sub-command code differs.
        ''' </summary>
        Public Class DisInf_Error
            Inherits DisplayInfoCommands

            ''' <summary>
            ''' Version and error code default to 0.
            ''' </summary>
            Public Sub New()
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Error_
            End Sub
            Public Sub New(ByVal aData() As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Error_
                bVersion = aData(2)
                ' Same high-byte-first combination as DisInf_CriticalError. For example, bytes
                ' 0x01 0x00 give 256.
                uErrorCode = CUShort((CInt(aData(3)) << 8) + aData(4))
            End Sub
            ''' <summary>
            ''' Any UInt16 round-trips through RawSubPackages unchanged.
            ''' </summary>
            Public Sub New(ByVal bVersion As Byte, ByVal uErrorCode As UInt16)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Error_
                Me.bVersion = bVersion
                Me.uErrorCode = uErrorCode
            End Sub
#Region "Properties from IDisplayInfoError"
            ''' <summary>
            ''' Always Error_, set identically by all three constructors.
            ''' </summary>
            Private _SubCommand As IPDPVirtualHandset.enumDisplayInformation
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumDisplayInformation
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Splits the code back into high byte then low byte. 256 gives 0x01 0x00, and
                    ' byte 5 is 0.
                    Return New Byte() {CByte(SubCommand), bVersion, CByte((uErrorCode And &HFF00) >> 8), CByte(uErrorCode And &HFF), 0}
                End Get
            End Property
            Public ReadOnly Property Version() As Byte
                Get
                    Return bVersion
                End Get
            End Property
            Public ReadOnly Property ErrorCode() As UShort
                Get
                    Return uErrorCode
                End Get
            End Property
#End Region
#Region "Properties from IPDPVirtualHandset"
            Private bVersion As Byte
            Private uErrorCode As UShort
#End Region
        End Class
        ''' <summary>
        ''' Same layout and byte order as DisInf_CriticalError; only the sub-command code differs.
        ''' </summary>
        Public Class DisInf_Warning
            Inherits DisplayInfoCommands

            ''' <summary>
            ''' Version and error code default to 0.
            ''' </summary>
            Public Sub New()
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Warning
            End Sub
            Public Sub New(ByVal aData() As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Warning
                bVersion = aData(2)
                ' Same formula as the other error layouts. Widening to Integer keeps 0xFF 0xFF at
                ' 65535 without overflow.
                uErrorCode = CUShort((CInt(aData(3)) << 8) + aData(4))
            End Sub
            ''' <summary>
            ''' Any UInt16 round-trips through RawSubPackages unchanged.
            ''' </summary>
            Public Sub New(ByVal bVersion As Byte, ByVal uErrorCode As UInt16)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Warning
                Me.bVersion = bVersion
                Me.uErrorCode = uErrorCode
            End Sub
#Region "Properties from IDisplayInfoWarning"
            ''' <summary>
            ''' Always Warning, set identically by all three constructors.
            ''' </summary>
            Private _SubCommand As IPDPVirtualHandset.enumDisplayInformation
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumDisplayInformation
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Identical byte layout to DisInf_Error. Only the value of SubCommand differs
                    ' in packet byte 1.
                    Return New Byte() {CByte(SubCommand), bVersion, CByte((uErrorCode And &HFF00) >> 8), CByte(uErrorCode And &HFF), 0}
                End Get
            End Property
            Public ReadOnly Property Version() As Byte
                Get
                    Return bVersion
                End Get
            End Property
            Public ReadOnly Property ErrorCode() As UShort
                Get
                    Return uErrorCode
                End Get
            End Property
#End Region
#Region "Properties from IPDPVirtualHandset"
            Private bVersion As Byte
            Private uErrorCode As UShort
#End Region
        End Class
        ''' <summary>
        ''' Information carries three independent single bytes in packet bytes 2 to 4: version,
        ''' information code and argument.
        ''' </summary>
        Public Class DisInf_Information
            Inherits DisplayInfoCommands

            ''' <summary>
            ''' All three fields default to 0.
            ''' </summary>
            Public Sub New()
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Information
            End Sub
            ''' <summary>
            ''' Each byte is copied as is, with no combining or masking. Byte 5 is not read.
            ''' </summary>
            Public Sub New(ByVal aData() As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Information
                bVersion = aData(2)
                bInformationCode = aData(3)
                bArgument = aData(4)
            End Sub
            ''' <summary>
            ''' Takes the three bytes in the same order that RawSubPackages writes them.
            ''' </summary>
            Public Sub New(ByVal bVersion As Byte, ByVal bInformationCode As Byte, ByVal bArgument As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Information
                Me.bVersion = bVersion
                Me.bInformationCode = bInformationCode
                Me.bArgument = bArgument
            End Sub
#Region "Properties from IDisplayInfoInformation"
            ''' <summary>
            ''' Always Information, set identically by all three constructors.
            ''' </summary>
            Private _SubCommand As IPDPVirtualHandset.enumDisplayInformation
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumDisplayInformation
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Writes version, information code and argument back to packet bytes 2, 3 and
                    ' 4 in the order they were read. The trailing 0 fills byte 5.
                    Return New Byte() {CByte(SubCommand), bVersion, bInformationCode, bArgument, 0}
                End Get
            End Property
            Public ReadOnly Property Version() As Byte
                Get
                    Return bVersion
                End Get
            End Property
            ''' <summary>
            ''' Unlike the error layouts, this is a single byte, limited to 0 to 255.
            ''' </summary>
            Public ReadOnly Property InformationCode() As Byte
                Get
                    Return bInformationCode
                End Get
            End Property
            ''' <summary>
            ''' Taken from packet byte 4, the last byte any layout reads.
            ''' </summary>
            Public ReadOnly Property Argument() As Byte
                Get
                    Return bArgument
                End Get
            End Property

#End Region
#Region "Properties from IPDPVirtualHandset"
            Private bVersion As Byte
            Private bInformationCode As Byte
            Private bArgument As Byte
#End Region
        End Class
        ''' <summary>
        ''' State carries two single-byte fields in packet bytes 2 and 3. When sent, packet bytes 4
        ''' and 5 are both 0.
        ''' </summary>
        Public Class DisInf_State
            Inherits DisplayInfoCommands

            ''' <summary>
            ''' Version and information code default to 0.
            ''' </summary>
            Public Sub New()
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.State
            End Sub
            ''' <summary>
            ''' State reads only the version and the information code. Byte 4 of the received packet
            ''' is ignored and is written back as 0.
            ''' </summary>
            Public Sub New(ByVal aData() As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.State
                bVersion = aData(2)
                bInformationCode = aData(3)
            End Sub
            ''' <summary>
            ''' There is no argument parameter, so a State packet built for sending always has 0 in
            ''' packet byte 4.
            ''' </summary>
            Public Sub New(ByVal bVersion As Byte, ByVal bInformationCode As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.State
                Me.bVersion = bVersion
                Me.bInformationCode = bInformationCode
            End Sub
#Region "Properties from IDisplayInfoState"
            ''' <summary>
            ''' Always State, set identically by all three constructors.
            ''' </summary>
            Private _SubCommand As IPDPVirtualHandset.enumDisplayInformation
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumDisplayInformation
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' The two trailing zeros fill packet bytes 4 and 5. Any value received in byte
                    ' 4 is lost on a parse-then-send round trip.
                    Return New Byte() {CByte(SubCommand), bVersion, bInformationCode, 0, 0}
                End Get
            End Property
            Public ReadOnly Property Version() As Byte
                Get
                    Return bVersion
                End Get
            End Property
            ''' <summary>
            ''' Single byte from packet byte 3, with the same position and width as Information's
            ''' code.
            ''' </summary>
            Public ReadOnly Property InformationCode() As Byte
                Get
                    Return bInformationCode
                End Get
            End Property
#End Region
#Region "Properties from IPDPVirtualHandset"
            Private bVersion As Byte
            Private bInformationCode As Byte

#End Region
        End Class
        ''' <summary>
        ''' Menu has no version byte; the three menu layers take packet bytes 2 to 4.
        ''' </summary>
        Public Class DisInf_Menu
            Inherits DisplayInfoCommands

            ''' <summary>
            ''' All three menu layers default to 0.
            ''' </summary>
            Public Sub New()
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Menu
            End Sub
            ''' <summary>
            ''' Packet byte 2, which every other layout treats as the version, here holds layer 0.
            ''' </summary>
            Public Sub New(ByVal aData() As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Menu
                bMenuLayer0 = aData(2)
                bMenuLayer1 = aData(3)
                bMenuLayer2 = aData(4)
            End Sub
            ''' <summary>
            ''' Parameters are in layer order, and RawSubPackages writes them in that same order.
            ''' </summary>
            Public Sub New(ByVal bMenuLayer0 As Byte, ByVal bMenuLayer1 As Byte, ByVal bMenuLayer2 As Byte)
                _SubCommand = IPDPVirtualHandset.enumDisplayInformation.Menu
                Me.bMenuLayer0 = bMenuLayer0
                Me.bMenuLayer1 = bMenuLayer1
                Me.bMenuLayer2 = bMenuLayer2
            End Sub
#Region "Properties from IDisplayInfoMenu"
            ''' <summary>
            ''' Always Menu, set identically by all three constructors.
            ''' </summary>
            Private _SubCommand As IPDPVirtualHandset.enumDisplayInformation
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumDisplayInformation
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' The layers are sent in order 0, 1, 2, matching the bytes they were read
                    ' from, and packet byte 5 is always 0.
                    Return New Byte() {CByte(SubCommand), bMenuLayer0, bMenuLayer1, bMenuLayer2, 0}
                End Get
            End Property
            ''' <summary>
            ''' Packet byte 2.
            ''' </summary>
            Public ReadOnly Property MenuLayer0() As Byte
                Get
                    Return bMenuLayer0
                End Get
            End Property
            ''' <summary>
            ''' Packet byte 3.
            ''' </summary>
            Public ReadOnly Property MenuLayer1() As Byte
                Get
                    Return bMenuLayer1
                End Get
            End Property
            ''' <summary>
            ''' Packet byte 4.
            ''' </summary>
            Public ReadOnly Property MenuLayer2() As Byte
                Get
                    Return bMenuLayer2
                End Get
            End Property
#End Region
#Region "Properties from IPDPVirtualHandset"
            ''' <summary>
            ''' These three layer fields are the only state besides _SubCommand. None of them is
            ''' reassigned after construction.
            ''' </summary>
            Private bMenuLayer0 As Byte
            Private bMenuLayer1 As Byte
            Private bMenuLayer2 As Byte
#End Region
        End Class


#End Region
    End Class
End Namespace
