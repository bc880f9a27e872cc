Namespace GarroVik.Communication.PDPObjects
    ''' <summary>
    ''' Movement frame whose byte 1 carries the memory position; byte 2 stays zero.
    ''' </summary>
    Public Class MoveToMemPos
        Inherits BasicMovemCommands

        Dim bMemPos As Byte

        Public Sub New()
            MyBase.New()
            'Standard New() Constructor, nothing else to do
        End Sub

        Public Sub New(ByVal aData() As Byte)
            ' The base constructor reads bytes 3 to 5; the memory position comes from byte 1.
            MyBase.New(aData)
            'calling the constructor of movem commands to set the other values
            Me.bMemPos = aData(1)
        End Sub

        Public Sub New(ByVal bMemPos As Byte, ByVal bSpeed As Byte, ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
            MyBase.New(bSpeed, enState, enInputState, enMotGpMask)
            'calling the constructor of movem commands to set the other values
            Me.bMemPos = bMemPos
        End Sub

        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.MoveToMemPos
        ''' <summary>
        ''' Returns the command as enumerator
        ''' </summary>
        ''' <role>
        ''' Property, read only, Override
        ''' </role>
        Public Overrides ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands
            Get
                Command = Me._Command
            End Get
        End Property

        ''' <summary>
        ''' Returns RawPackage with values set
        ''' </summary>
        ''' <role>
        ''' Property, read only, Override
        ''' </role>
        Public Overrides ReadOnly Property RawPackage() As Byte()
            Get
                ' The base builds a fresh array on each call, so writing byte 1 here leaves no
                ' other frame changed.
                Dim _RawPackage() As Byte = MyBase.RawPackage
                _RawPackage(1) = Me.bMemPos
                RawPackage = _RawPackage
            End Get
        End Property

        ''' <summary>
        ''' Returns the MemPos as Byte
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property MemPos() As Byte
            Get
                MemPos = Me.bMemPos
            End Get
        End Property
    End Class
End Namespace
