Namespace GarroVik.Communication.PDPObjects

    ''' <summary>
    ''' Down adds no payload. Bytes 1 and 2 stay zero, and every other byte comes from
    ''' BasicMovemCommands.
    ''' </summary>
    Public Class Down
        Inherits BasicMovemCommands

        Public Sub New()
            MyBase.New()
            'Standard New() Constructor, nothing else to do
        End Sub

        Public Sub New(ByVal aData() As Byte)
            MyBase.New(aData)
            'calling the constructor of movem commands to set the other values
        End Sub

        Public Sub New(ByVal bSpeed As Byte, ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
            MyBase.New(bSpeed, enState, enInputState, enMotGpMask)
            'calling the constructor of movem commands to set the other values
        End Sub

        ''' <summary>
        ''' Returns RawPackage with values set
        ''' </summary>
        ''' <role>
        ''' Property, read only, Override
        ''' </role>
        Public Overrides ReadOnly Property RawPackage() As Byte()
            Get
                RawPackage = MyBase.RawPackage
            End Get
        End Property

        ''' <summary>
        ''' This id becomes byte 0 of the frame, read through Command by the base RawPackage.
        ''' </summary>
        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.Down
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
    End Class
End Namespace
