' Declares an empty class whose only constructor takes no arguments and does nothing.
Namespace GarroVik.Communication
    Public Class MultiControlBoxXCP

        Public Sub New()
        End Sub

    End Class
End Namespace
