Namespace My.Resources

    ''' <summary>
    ''' The library's resources (written by hand in the generated style): the arrows of
    ''' EnhancedGroupbox, the valid/invalid marks of the file dialog controls and the logo of
    ''' MessageDialog and FileSelectionDialog, embedded as the PNG files in Resources\.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private Function getBitmap(ByVal sName As String) As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("GarroVik.UserControls." & sName & ".png"))
        End Function

        Friend ReadOnly Property ArrowDown() As System.Drawing.Bitmap
            Get
                Return getBitmap("ArrowDown")
            End Get
        End Property

        Friend ReadOnly Property ArrowUp() As System.Drawing.Bitmap
            Get
                Return getBitmap("ArrowUp")
            End Get
        End Property

        Friend ReadOnly Property plain_green() As System.Drawing.Bitmap
            Get
                Return getBitmap("plain_green")
            End Get
        End Property

        Friend ReadOnly Property plain_red() As System.Drawing.Bitmap
            Get
                Return getBitmap("plain_red")
            End Get
        End Property

        Friend ReadOnly Property logo55() As System.Drawing.Bitmap
            Get
                Return getBitmap("logo55")
            End Get
        End Property

    End Module

End Namespace
