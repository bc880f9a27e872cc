Namespace GarroVik.Communication.PDPObjects

    ''' <summary>
    ''' Frame with no payload: only byte 0 is set, and the other five bytes are always zero.
    ''' </summary>
    Public Class AnyOrInvalidKey
        Implements PDPCommand

        Public Sub New()
            'standard constructor, nothing to do
        End Sub

        ''' <summary>
        ''' The payload is ignored, so decoding any frame of this command yields the same object.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)
        End Sub

        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.AnyOrInvalidKey
        ''' <summary>
        ''' Returns an enumeration which specifies the type of command this is
        ''' </summary>
        ''' <role>
        ''' Read only, Property
        ''' </role>
        Public ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands Implements GarroVik.Communication.PDPObjects.PDPCommand.Command
            Get
                Command = Me._Command
            End Get
        End Property

        ''' <summary>
        ''' Returns RawPackage with values set
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property RawPackage() As Byte() Implements GarroVik.Communication.PDPObjects.PDPCommand.RawPackage
            Get
                RawPackage = {Me.Command, &H0, &H0, &H0, &H0, &H0}
            End Get
        End Property

    End Class
End Namespace
