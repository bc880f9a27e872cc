' Abstract base for enumContainerShelfStop subcommands that holds a motor group mask, set directly
' or read from byte 5 of a package, the byte where the movement commands also keep their mask.
Namespace GarroVik.Communication.PDPObjects
    Public MustInherit Class ContainerSelfStopCommands
        'Member declarations.
        Public enMotGpMask As GarroVik.Communication.PDPObjects.IVirtualHandset.enumMotorGroup

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal aData() As Byte)
            MyBase.New()
            ' Reading index 5 needs a package of at least six bytes.
            Me.enMotGpMask = aData(5)
        End Sub

        Public Sub New(ByVal enMotGpMask As GarroVik.Communication.PDPObjects.IVirtualHandset.enumMotorGroup)
            MyBase.New()
            Me.enMotGpMask = enMotGpMask
        End Sub


        Public MustOverride ReadOnly Property SubCommand() As IPDPVirtualHandset.enumContainerShelfStop

        Friend MustOverride ReadOnly Property RawSubPackages() As Byte()

    End Class
End Namespace
