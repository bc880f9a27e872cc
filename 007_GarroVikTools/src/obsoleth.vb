''' <summary>
''' Marker attributes: marking code with either raises its Obsolete warning at build time.
''' </summary>
<Obsolete("Warning: Refactor is needed here")> _
Public Class MustRefactorAttribute
    Inherits Attribute
End Class

<Obsolete("Warning: Try removing some arguments")> _
Public Class TooManyArgsAttribute
    Inherits Attribute
End Class
