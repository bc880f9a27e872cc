Namespace GarroVik.Communication.PDPObjects

    ''' <summary>
    ''' Movement frame carrying a target height in bytes 1 and 2, high byte first.
    ''' </summary>
    Public Class MoveToHeight
        Inherits BasicMovemCommands

        'defining members
        Dim iHeight As Int16

        Public Sub New()
            MyBase.New()
            'Standard New() Constructor, nothing else to do
        End Sub

        Public Sub New(ByVal aData() As Byte)
            ' Byte 1 is the high byte, so bytes &H04 and &HD2 give 1234.
            MyBase.New(aData)
            'calling the constructor of movem commands to set the other values
            Me.iHeight = (CShort(aData(1)) << 8) + aData(2)
        End Sub

        Public Sub New(ByVal iHeight As Int16, ByVal bSpeed As Byte, ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState, ByVal enMotGpMask As IVirtualHandset.enumMotorGroup)
            MyBase.New(bSpeed, enState, enInputState, enMotGpMask)
            'calling the constructor of movem commands to set the other values
            Me.iHeight = iHeight
        End Sub

        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.MoveToHeight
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
                Dim _RawPackage() As Byte = MyBase.RawPackage
                ' Splits the height back into high byte 1 and low byte 2, e.g. 1234 gives &H04 and
                ' &HD2. The base frame leaves both bytes zero.
                _RawPackage(1) = (Me.iHeight And &HFF00) >> 8
                _RawPackage(2) = Me.iHeight And &HFF

                RawPackage = _RawPackage
            End Get
        End Property

        ''' <summary>
        ''' Returns the Height in 0.1 mm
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
