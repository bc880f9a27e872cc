Namespace GarroVik.Communication.PDPObjects

    ''' <summary>
    ''' Movement frame with the target percentage in byte 1; byte 2 stays zero.
    ''' </summary>
    Public Class MoveToPercentage
        Inherits BasicMovemCommands

        'defining members
        Dim bPercentage As Byte

        Public Sub New()
            MyBase.New()
            'Standard New() Constructor, nothing else to do
        End Sub

        ''' <summary>
        ''' The percentage is taken from byte 1 as given, with no check against 0 to 100 here.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)
            MyBase.New(aData)
            'calling the constructor of movem commands to set the other values
            Me.bPercentage = aData(1)
        End Sub

        Public Sub New(ByVal bPercentage As Byte, ByVal bSpeed As Byte, ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
            MyBase.New(bSpeed, enState, enInputState, enMotGpMask)
            'calling the constructor of movem commands to set the other values
            Me.bPercentage = bPercentage
        End Sub

        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.MoveToPercentage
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
        ''' Returns the complete package to 
        ''' </summary>
        ''' <role>
        ''' Property, read only, Override
        ''' </role>
        Public Overrides ReadOnly Property RawPackage() As Byte()
            Get
                ' The base builds a fresh array on each call, so only byte 1 needs setting. Speed,
                ' state and motor group already sit in bytes 3 to 5.
                Dim _RawPackage() As Byte = MyBase.RawPackage
                _RawPackage(1) = Me.bPercentage

                RawPackage = _RawPackage
            End Get
        End Property

        ''' <summary>
        ''' Returns the Percentage from 0% till 100%
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property Percentage() As Byte
            Get
                Percentage = Me.bPercentage
            End Get
        End Property
    End Class
End Namespace
