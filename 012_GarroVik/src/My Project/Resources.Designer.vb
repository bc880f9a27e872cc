Namespace My.Resources

    ''' <summary>
    ''' The images of the data layer (written by hand in the generated style). The icon files are
    ''' not part of the code, so each image is a 16 x 16 square in its own colour, drawn once.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private ReadOnly dicImages As New Dictionary(Of String, System.Drawing.Bitmap)

        Private Function getBitmap(ByVal sName As String, ByVal oColor As System.Drawing.Color) As System.Drawing.Bitmap
            SyncLock dicImages
                If Not dicImages.ContainsKey(sName) Then
                    Dim oBitmap As New System.Drawing.Bitmap(16, 16)
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oBitmap)
                        g.Clear(System.Drawing.Color.Transparent)
                        Using oBrush As New System.Drawing.SolidBrush(oColor)
                            g.FillRectangle(oBrush, 2, 2, 12, 12)
                        End Using
                    End Using
                    dicImages.Add(sName, oBitmap)
                End If
                Return dicImages(sName)
            End SyncLock
        End Function

        Friend ReadOnly Property _error() As System.Drawing.Bitmap
            Get
                Return getBitmap("_error", System.Drawing.Color.Red)
            End Get
        End Property

        Friend ReadOnly Property add() As System.Drawing.Bitmap
            Get
                Return getBitmap("add", System.Drawing.Color.Green)
            End Get
        End Property

        Friend ReadOnly Property check() As System.Drawing.Bitmap
            Get
                Return getBitmap("check", System.Drawing.Color.ForestGreen)
            End Get
        End Property

        Friend ReadOnly Property delete() As System.Drawing.Bitmap
            Get
                Return getBitmap("delete", System.Drawing.Color.DarkRed)
            End Get
        End Property

        Friend ReadOnly Property document_empty() As System.Drawing.Bitmap
            Get
                Return getBitmap("document_empty", System.Drawing.Color.White)
            End Get
        End Property

        Friend ReadOnly Property export() As System.Drawing.Bitmap
            Get
                Return getBitmap("export", System.Drawing.Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property import() As System.Drawing.Bitmap
            Get
                Return getBitmap("import", System.Drawing.Color.RoyalBlue)
            End Get
        End Property

        Friend ReadOnly Property plain_Read() As System.Drawing.Bitmap
            Get
                Return getBitmap("plain_Read", System.Drawing.Color.LightGreen)
            End Get
        End Property

        Friend ReadOnly Property plain_ReadWrite() As System.Drawing.Bitmap
            Get
                Return getBitmap("plain_ReadWrite", System.Drawing.Color.Gold)
            End Get
        End Property

        Friend ReadOnly Property plain_Write() As System.Drawing.Bitmap
            Get
                Return getBitmap("plain_Write", System.Drawing.Color.Orange)
            End Get
        End Property

        Friend ReadOnly Property warning() As System.Drawing.Bitmap
            Get
                Return getBitmap("warning", System.Drawing.Color.Yellow)
            End Get
        End Property

        Friend ReadOnly Property unknown() As System.Drawing.Bitmap
            Get
                Return getBitmap("unknown", System.Drawing.Color.Gray)
            End Get
        End Property

        Friend ReadOnly Property plain_green() As System.Drawing.Bitmap
            Get
                Return getBitmap("plain_green", System.Drawing.Color.LimeGreen)
            End Get
        End Property

        Friend ReadOnly Property plain_red() As System.Drawing.Bitmap
            Get
                Return getBitmap("plain_red", System.Drawing.Color.Crimson)
            End Get
        End Property

        Friend ReadOnly Property export1() As System.Drawing.Bitmap
            Get
                Return getBitmap("export1", System.Drawing.Color.SteelBlue)
            End Get
        End Property

        Friend ReadOnly Property import2() As System.Drawing.Bitmap
            Get
                Return getBitmap("import2", System.Drawing.Color.RoyalBlue)
            End Get
        End Property

        Friend ReadOnly Property delete2() As System.Drawing.Bitmap
            Get
                Return getBitmap("delete2", System.Drawing.Color.DarkRed)
            End Get
        End Property

    End Module

End Namespace
