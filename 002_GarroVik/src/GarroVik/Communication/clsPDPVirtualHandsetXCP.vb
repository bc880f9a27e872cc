' Abstract PDP handset that keeps the LIN port wrapper passed to its constructor; concrete
' subclasses supply the transport.
Namespace GarroVik.Communication

    Public MustInherit Class clsPDPVirtualHandsetXCP
        Inherits PDPVirtualHandset

        Private oPort As ISharedPortWrapperLIN
        Public Sub New(ByVal oPort As ISharedPortWrapperLIN)
            Me.oPort = oPort
        End Sub

    End Class

End Namespace
