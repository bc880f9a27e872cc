Namespace My.Resources

    ''' <summary>
    ''' The library's resources (written by hand in the generated style): the logo shown by
    ''' MessageDialog, embedded as Resources\logo55.png.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Friend ReadOnly Property logo55() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("GarroVik.Tools.logo55.png"))
            End Get
        End Property

    End Module

End Namespace
