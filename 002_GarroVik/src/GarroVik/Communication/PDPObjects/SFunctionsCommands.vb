' Base for S-function subcommands; SFunctions copies five RawSubPackages bytes after its command
' byte.
Namespace GarroVik.Communication.PDPObjects
    Public MustInherit Class SFunctionsCommands
        Public MustOverride ReadOnly Property SubCommand() As IPDPVirtualHandset.enumS_Functions

        Friend MustOverride ReadOnly Property RawSubPackages() As Byte()

    End Class
End Namespace
