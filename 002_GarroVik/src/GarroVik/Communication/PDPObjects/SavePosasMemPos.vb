Namespace GarroVik.Communication.PDPObjects
    ''' <summary>
    ''' Stand-alone frame, not a movement frame, so it has no speed byte. Byte 1 is the memory
    ''' position, bytes 2 and 3 are zero, byte 4 holds state and input state, and byte 5 is the
    ''' motor group mask.
    ''' </summary>
    Public Class SavePosAsMemPos
        Implements PDPCommand

        'members
        Private bMemPos As Byte
        Private enState As IPDPVirtualHandset.enumState
        Private enInputState As IPDPVirtualHandset.enumInputState
        Private enMotGpMask As IVirtualHandset.enumMotorGroup

        Public Sub New()
            'standard constructor, nothing to do
        End Sub

        ''' <summary>
        ''' Expects at least six bytes. Byte 4 is split as in movement frames: low nibble for state,
        ''' bit 7 for input state.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)

            Me.bMemPos = aData(1)
            Me.enState = (aData(4) And &HF)
            Me.enInputState = (aData(4) And &H80) >> 7
            Me.enMotGpMask = aData(5)
        End Sub

        Public Sub New(ByVal bMemPos As Byte, ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
            Me.bMemPos = bMemPos
            Me.enState = enState
            Me.enInputState = enInputState
            Me.enMotGpMask = enMotGpMask
        End Sub

        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.SavePositionAsMemPos
        ''' <summary>
        ''' Returns the command as enumerator
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public Overridable ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands Implements GarroVik.Communication.PDPObjects.PDPCommand.Command
            Get
                Command = Me._Command
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw package
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public Overridable ReadOnly Property RawPackage() As Byte() Implements GarroVik.Communication.PDPObjects.PDPCommand.RawPackage
            Get
                ' Byte 0 comes from the overridable Command, so SaveAbitraryPosAsMemPos reuses
                ' this layout under its own id.
                RawPackage = {Me.Command, Me.bMemPos, &H0, &H0, ((Me.enState And &HF) Or ((Me.enInputState << 7) And &H80)), Me.enMotGpMask}
            End Get
        End Property

        ''' <summary>
        ''' Returns mem pos
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property MemPos() As Byte
            Get
                MemPos = Me.bMemPos
            End Get
        End Property

        ''' <summary>
        ''' Returns state
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property State() As IPDPVirtualHandset.enumState
            Get
                State = Me.enState
            End Get
        End Property

        ''' <summary>
        ''' Returns input state which can be concurrent or not
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property InputState() As IPDPVirtualHandset.enumInputState
            Get
                InputState = Me.enInputState
            End Get
        End Property

        ''' <summary>
        ''' Returns MotGpMask which can be any combination of motors
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property MotGpMask() As IVirtualHandset.enumMotorGroup
            Get
                MotGpMask = Me.enMotGpMask
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Same frame as SavePosAsMemPos, with a height in bytes 2 and 3, high byte first.
    ''' </summary>
    Public Class SaveAbitraryPosAsMemPos
        Inherits SavePosAsMemPos

        'members
        Private iHeight As Int16

        Public Sub New()
            MyBase.New()
            'standard constructor, nothing to do
        End Sub

        ''' <summary>
        ''' The base reads bytes 1, 4 and 5. Bytes 2 and 3 hold the height, e.g. &amp;H03 and
        ''' &amp;HE8 give 1000.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)
            MyBase.New(aData)
            Me.iHeight = (CInt(aData(2)) << 8) + aData(3)
        End Sub

        Public Sub New(ByVal bMemPos As Byte, ByVal iHeight As Int16, ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
            MyBase.New(bMemPos, enState, enInputState, enMotGpMask)
            Me.iHeight = iHeight
        End Sub

        ''' <summary>
        ''' Shadows the base's _Command field. The base RawPackage still gets this id because it
        ''' reads the overridden Command property.
        ''' </summary>
        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.SaveAbitraryPositionAsMemPos
        ''' <summary>
        ''' Returns the command as enumerator
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public Overrides ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands
            Get
                Command = Me._Command
            End Get
        End Property

        ''' <summary>
        ''' Returns the package
        ''' </summary>
        ''' <role>
        ''' Property, read only, Override
        ''' </role>
        Public Overrides ReadOnly Property RawPackage() As Byte()
            Get
                ' Fills the two bytes the base leaves zero. The height sits one byte later than in
                ' MoveToHeight because byte 1 holds the memory position.
                Dim _RawPackage() As Byte = MyBase.RawPackage
                _RawPackage(2) = (Me.iHeight And &HFF00) >> 8
                _RawPackage(3) = (Me.iHeight And &HFF)
                RawPackage = _RawPackage
            End Get
        End Property

        ''' <summary>
        ''' Returns the height
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property Height() As Int16
            Get
                Height = Me.iHeight
            End Get
        End Property


    End Class
End Namespace
