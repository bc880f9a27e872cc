Namespace GarroVik.Communication.PDPObjects


    ''' <summary>
    ''' Handset control frame. Bytes 1 to 4 are always zero, and byte 5 holds the transmission type
    ''' in bit 0 and the active flag in bit 1.
    ''' </summary>
    Public MustInherit Class HSControlCommand
        Implements PDPCommand

        'defining variables 
        Private enTransmissionType As IPDPVirtualHandset.enumTransmissionType
        Private bActive As Boolean

        Public Sub New()
            MyBase.New
            'Standard constructor, nothing else to do
        End Sub

        Public Sub New(ByVal aData() As Byte)
            MyBase.New()
            Me.enTransmissionType = aData(5) And 1
            ' Any nonzero result converts to True, so only bit 1 decides the flag. For example,
            ' byte 5 = &H03 gives type 1, active.
            Me.bActive = (aData(5) And &H2)
        End Sub

        Public Sub New(ByVal enTransmissionType As IPDPVirtualHandset.enumTransmissionType, ByVal bActive As Boolean)
            MyBase.New()
            Me.enTransmissionType = enTransmissionType
            Me.bActive = bActive
        End Sub

        Public Overridable ReadOnly Property RawPackage() As Byte() Implements GarroVik.Communication.PDPObjects.PDPCommand.RawPackage
            Get
                ' Only bit 0 of the transmission type is kept, so type 1 with active set gives
                ' &H03.
                RawPackage = {Me.Command, &H0, &H0, &H0, &H0, (Me.TransmissionType And 1) Or If(Me.bActive, &H2, 0)}
            End Get
        End Property

        ''' <summary>
        ''' Returns the transmission type, which could either be 9.6kbit/s or 4.25kbit/s
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property TransmissionType() As IPDPVirtualHandset.enumTransmissionType
            Get
                TransmissionType = Me.enTransmissionType
            End Get
        End Property

        ''' <summary>
        ''' Returns weather the virtual handset is active or in standby
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property Active() As Boolean
            Get
                Active = Me.bActive
            End Get
        End Property

        ''' <summary>
        ''' Returns the command as enumerator
        ''' </summary>
        ''' <role>
        ''' Property, read only, MustOverride
        ''' </role>
        Public MustOverride ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands Implements GarroVik.Communication.PDPObjects.PDPCommand.Command

    End Class

End Namespace
