Namespace GarroVik.Communication.PDPObjects

    ''' <summary>
    ''' Base for movement frames. Byte 0 is the command, bytes 1 and 2 are left to subclasses, byte
    ''' 3 is speed, byte 4 holds state and input state, and byte 5 is the motor group mask.
    ''' </summary>
    Public MustInherit Class BasicMovemCommands
        Implements PDPCommand

        'defining members
        Private bSpeed As Byte
        Private enState As IPDPVirtualHandset.enumState
        Private enInputState As IPDPVirtualHandset.enumInputState
        Private enMotGpMask As IVirtualHandset.enumMotorGroup

        ''' <summary>
        ''' Subclasses set their command in a field initializer, which runs after this constructor,
        ''' so the base constructors must not read Command.
        ''' </summary>
        Public Sub New()
            MyBase.New
            'Standard constructor, nothing to do
        End Sub

        ''' <summary>
        ''' Expects at least six bytes and reads only bytes 3 to 5. Byte 4 holds the state in its
        ''' low nibble and the input state in bit 7; bits 4 to 6 are dropped.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)
            MyBase.New()

            'setting all members 
            Me.bSpeed = aData(3)
            Me.enState = (aData(4) And &HF)
            Me.enInputState = (aData(4) And &H80) >> 7
            Me.enMotGpMask = aData(5)
        End Sub

        Public Sub New(ByVal bSpeed As Byte, ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
            MyBase.New()

            'setting all members 
            Me.bSpeed = bSpeed
            Me.enState = enState
            Me.enInputState = enInputState
            Me.enMotGpMask = enMotGpMask
        End Sub

        Public Overridable ReadOnly Property RawPackage() As Byte() Implements GarroVik.Communication.PDPObjects.PDPCommand.RawPackage
            Get
                ' Packs byte 4 the inverse way: state 2 with input state 1 gives &H82. Byte 0
                ' comes from the overridable Command, so each subclass stamps its own id. Bytes 1
                ' and 2 stay zero unless a subclass overwrites them.
                RawPackage = {Me.Command, &H0, &H0, Me.bSpeed, ((Me.enState And &HF) Or ((Me.enInputState << 7) And &H80)), Me.enMotGpMask}
            End Get
        End Property

        ''' <summary>
        ''' Returns the speed percentage from 20% |-----| 100%
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property Speed() As Byte
            Get
                Speed = Me.bSpeed
            End Get
        End Property

        ''' <summary>
        ''' Returns the state which is either in closed loop, pre-select or normal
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
        ''' Returns the input state, which specifies whether there are concurrent inputs or not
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
        ''' Returns the MotGp which can be any combination of actuator motors
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property MotGpMask() As IVirtualHandset.enumMotorGroup
            Get
                MotGpMask = Me.enMotGpMask
            End Get
        End Property

        ''' <summary>
        ''' Returns the command as enumerator
        ''' </summary>
        ''' <role>
        ''' Property, read only, MustOverride
        ''' </role>
        Public MustOverride ReadOnly Property Command() As Communication.PDPObjects.IPDPVirtualHandset.enumPDPCommands Implements Communication.PDPObjects.PDPCommand.Command

    End Class
End Namespace
