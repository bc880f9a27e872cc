' Builds and parses the six-byte ContainerShelfStop package. Its first byte is the command code
' and its other five bytes come from one of eight nested sub-command objects. Parsing goes through
' the byte-array constructor, which reads the sub-command selector at index 1 and hands the whole
' array to the matching nested class. Building goes the other way: RawPackage asks the held
' sub-command for its five-byte RawSubPackages. Every nested class lays out those five bytes as
' sub-command code, two height bytes, a zero byte and the motor group mask, and only the two
' height sub-commands fill the height bytes.
Option Strict On

Namespace GarroVik.Communication.PDPObjects
    Public Class ContainerShelfStop
        Implements PDPCommand

        ''' <summary>
        ''' Leaves oSubCommand unset, so a sub-command has to exist before RawPackage is read,
        ''' because RawPackage takes its last five bytes from it.
        ''' </summary>
        Public Sub New()
            _Command = IPDPVirtualHandset.enumPDPCommands.ContainerShelfStop
        End Sub
        ''' <summary>
        ''' Expects a full package with the command at index 0 and the sub-command selector at index
        ''' 1; the same array goes to the nested constructor so it can read its own fields, such as
        ''' the height at indexes 2 and 3.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)
            _Command = IPDPVirtualHandset.enumPDPCommands.ContainerShelfStop
            ' The literals 0 to 7 must equal the enum values the nested classes write back as
            ' their first sub-package byte, or a parsed package would not re-encode to the same
            ' selector; any other selector matches no case and leaves no sub-command set.
            Select Case aData(1)

                Case 0
                    oSubCommand = New SetCBdecide(aData)

                Case 1
                    oSubCommand = New ClearCBdecide(aData)

                Case 2
                    oSubCommand = New SetActualHeightContainer(aData)

                Case 3
                    oSubCommand = New SetActualHeightShelf(aData)

                Case 4
                    oSubCommand = New SetHeightXContainer(aData)

                Case 5
                    oSubCommand = New SetHeightXShelf(aData)

                Case 6
                    oSubCommand = New ClearContainer(aData)

                Case 7
                    oSubCommand = New ClearShelf(aData)
            End Select
        End Sub
        ''' <summary>
        ''' Takes an already built sub-command, for example New SetHeightXContainer(300, mask), and
        ''' stores that reference, so the wrapper and the caller share one sub-command object.
        ''' </summary>
        Public Sub New(ByVal oSubCommand As ContainerSelfStopCommands)
            _Command = IPDPVirtualHandset.enumPDPCommands.ContainerShelfStop
            Me.oSubCommand = oSubCommand
        End Sub
#Region "Properties from IPDPPCommands"
        Public Overridable ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands Implements PDPCommand.Command
            Get
                Return _Command
            End Get
        End Property


        ''' <summary>
        ''' Index 0 gets the command code and indexes 1 to 5 get the sub-command's five bytes, so a
        ''' container height of 300 yields the command code, the sub-command code, 1, 44, 0 and the
        ''' mask.
        ''' </summary>
        Public Overridable ReadOnly Property RawPackage() As Byte() Implements PDPCommand.RawPackage
            Get
                Dim aData(5) As Byte
                aData(0) = CByte(Me.Command)
                ' Copies exactly five bytes to index 1, so RawSubPackages must return at least
                ' five bytes; every nested class here returns exactly five.
                Array.Copy(oSubCommand.RawSubPackages, 0, aData, 1, 5)
                Return aData
            End Get
        End Property
#End Region
#Region "Properties from IContainerShelfStop"
        Public ReadOnly Property SubCommand() As ContainerSelfStopCommands
            Get
                Return oSubCommand
            End Get
        End Property
#End Region
#Region "Properties from IPDPVirtualHandset"
        ''' <summary>
        ''' The one sub-command this package carries, set only by the constructors and never
        ''' replaced afterwards.
        ''' </summary>
        Private oSubCommand As ContainerSelfStopCommands
        Private _Command As IPDPVirtualHandset.enumPDPCommands
#End Region
#Region "Sub-class Set_CBDecide"
        ''' <summary>
        ''' Sub-command with no payload beyond the motor group mask; like every nested class it
        ''' fixes its own code in each constructor, while the mask lives in the base class field
        ''' enMotGpMask.
        ''' </summary>
        Public Class SetCBdecide
            Inherits ContainerSelfStopCommands

            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.Set_CBDecide
            End Sub
            Public Sub New(ByVal aData() As Byte)
                ' The whole package goes to the base constructor; this class takes nothing more
                ' from it than fixing its own code.
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.Set_CBDecide
            End Sub
            Public Sub New(ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.Set_CBDecide
            End Sub
#Region "Properties from IContainerShelfStopSetCBdecide"
            ''' <summary>
            ''' Kept per class rather than read from the package, so the code an object reports
            ''' always matches its type, whatever selector byte chose it.
            ''' </summary>
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Layout shared by the payload-free sub-commands: code, three zero bytes, then
                    ' the motor group mask as a single byte.
                    Return New Byte() {CByte(SubCommand), 0, 0, 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region
        End Class
#End Region
#Region "Sub-class Clear_CBDecide"
        ''' <summary>
        ''' Same shape as SetCBdecide; only the sub-command code it writes differs.
        ''' </summary>
        Public Class ClearCBdecide
            Inherits ContainerSelfStopCommands

            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.Clear_CBDecide
            End Sub
            Public Sub New(ByVal aData() As Byte)
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.Clear_CBDecide
            End Sub
            Public Sub New(ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.Clear_CBDecide
            End Sub
#Region "Properties from IContainerShelfStopClearCBdecide"
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    Return New Byte() {CByte(SubCommand), 0, 0, 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region
        End Class
#End Region
#Region "Sub-class Set_ActHeightAsContainer"
        ''' <summary>
        ''' Payload-free like SetCBdecide; only its code and the mask are encoded.
        ''' </summary>
        Public Class SetActualHeightContainer
            Inherits ContainerSelfStopCommands

            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.SetActHeightAsContainer
            End Sub
            Public Sub New(ByVal aData() As Byte)
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetActHeightAsContainer
            End Sub
            Public Sub New(ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetActHeightAsContainer
            End Sub
#Region "Properties from IContainerShelfStopSetActualHeightContainer"
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    Return New Byte() {CByte(SubCommand), 0, 0, 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region
        End Class
#End Region
#Region "Sub-class Set_ActHeightAsShelf()"
        ''' <summary>
        ''' Payload-free shelf counterpart of SetActualHeightContainer.
        ''' </summary>
        Public Class SetActualHeightShelf
            Inherits ContainerSelfStopCommands

            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.SetActHeightAsShelf
            End Sub
            Public Sub New(ByVal aData() As Byte)
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetActHeightAsShelf
            End Sub
            Public Sub New(ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetActHeightAsShelf
            End Sub
#Region "Properties from IContainerShelfStopSetActualHeightShelf"
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    Return New Byte() {CByte(SubCommand), 0, 0, 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region
        End Class
#End Region
#Region "Sub-class Set_HeightXAsContainer"
        ''' <summary>
        ''' One of only two nested classes, with SetHeightXShelf, that carry a payload besides the
        ''' mask: a 16-bit height in sub-package bytes 1 and 2.
        ''' </summary>
        Public Class SetHeightXContainer
            Inherits ContainerSelfStopCommands

            ''' <summary>
            ''' Leaves sHeight at its Short default of 0.
            ''' </summary>
            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.SetHeightXAsContainer
            End Sub
            Public Sub New(ByVal aData() As Byte)
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetHeightXAsContainer
                ' The height is big-endian at package indexes 2 and 3: bytes 1 and 44 give 256 +
                ' 44 = 300. A high byte of &H80 or more shifts into the sign bit of the Short, so
                ' the height comes out negative.
                sHeight = (CShort(aData(2)) << 8) + aData(3)
            End Sub
            ''' <summary>
            ''' Builds the sub-command for sending; the height is stored as given and split into
            ''' bytes only when RawSubPackages is read.
            ''' </summary>
            Public Sub New(ByVal sHeight As Short, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetHeightXAsContainer
                Me.sHeight = sHeight
            End Sub
#Region "Properties from IContainerShelfStopSetHeightXContainer"
            Private sHeight As Short
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' The height is widened to Integer before masking: 300 gives high byte (&H12C
                    ' And &HFF00) >> 8 = 1 and low byte &H2C = 44. A negative height such as
                    ' -32768 gives &H80 and 0, which the parser reads back as the same value.
                    Return New Byte() {CByte(SubCommand), CByte((sHeight And &HFF00) >> 8), CByte(sHeight And &HFF), 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region
        End Class
#End Region
#Region "Sub-class Set_HeightXAsShelf"
        ''' <summary>
        ''' Shelf counterpart of SetHeightXContainer, with identical height decoding and encoding;
        ''' only the sub-command code differs.
        ''' </summary>
        Public Class SetHeightXShelf
            Inherits ContainerSelfStopCommands

            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.SetHeightXAsShelf
            End Sub
            Public Sub New(ByVal aData() As Byte)
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetHeightXAsShelf
                ' Same big-endian decode as the container variant, including the negative result
                ' for a high byte of &H80 or more.
                sHeight = (CShort(aData(2)) << 8) + aData(3)
            End Sub
            Public Sub New(ByVal sHeight As Short, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.SetHeightXAsShelf
                Me.sHeight = sHeight
            End Sub
#Region "Properties from IContainerShelfStopSetHeightXContainer"
            Private sHeight As Short
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Sub-package byte 3 stays zero here as in every other nested class.
                    Return New Byte() {CByte(SubCommand), CByte((sHeight And &HFF00) >> 8), CByte(sHeight And &HFF), 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region
        End Class
#End Region
#Region "Sub-class ClearContainer"
        ''' <summary>
        ''' Payload-free; encodes only its code and the mask.
        ''' </summary>
        Public Class ClearContainer
            Inherits ContainerSelfStopCommands

            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.ClearContainer
            End Sub
            Public Sub New(ByVal aData() As Byte)
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.ClearContainer
            End Sub
            Public Sub New(ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.ClearContainer
            End Sub
#Region "Properties from IContainerShelfStopClearContainer"
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property
            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    Return New Byte() {CByte(SubCommand), 0, 0, 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region
        End Class
#End Region
#Region "Sub-class ClearShelf"
        ''' <summary>
        ''' Payload-free and the last selector case, 7; encodes only its code and the mask.
        ''' </summary>
        Public Class ClearShelf
            Inherits ContainerSelfStopCommands

            Public Sub New()
                _SubCommand = Communication.IPDPVirtualHandset.enumContainerShelfStop.ClearShelf
            End Sub
            Public Sub New(ByVal aData() As Byte)
                MyBase.New(aData)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.ClearShelf
            End Sub
            Public Sub New(ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
                MyBase.New(enMotGpMask)
                _SubCommand = IPDPVirtualHandset.enumContainerShelfStop.ClearShelf
            End Sub
#Region "Properties from IContainerShelfStopClearShelf"
            Private _SubCommand As IPDPVirtualHandset.enumContainerShelfStop
            Public Overrides ReadOnly Property SubCommand() As Communication.IPDPVirtualHandset.enumContainerShelfStop
                Get
                    Return _SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    Return New Byte() {CByte(SubCommand), 0, 0, 0, CByte(enMotGpMask)}
                End Get
            End Property
#End Region

        End Class
#End Region

    End Class
End Namespace
