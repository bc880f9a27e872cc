' Abstract base that pairs a display-information subcommand with the sub-package bytes each
' concrete subclass must supply.
Namespace GarroVik.Communication.PDPObjects
    Public MustInherit Class DisplayInfoCommands

        Public MustOverride ReadOnly Property SubCommand() As IPDPVirtualHandset.enumDisplayInformation
        Friend MustOverride ReadOnly Property RawSubPackages() As Byte()

    End Class
End Namespace
