Imports GarroVik.UserControls

''' <summary>
''' Controls that paint themselves: the gradient label and the owner-drawn tab control, drawn to
''' a bitmap.
''' </summary>
Public Class PaintedControlsTests

    Private Shared Function Render(ByVal c As Control) As Bitmap
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
        Return bmp
    End Function

    Private Shared Function Near(ByVal a As Color, ByVal b As Color) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) < 40 AndAlso Math.Abs(CInt(a.G) - b.G) < 40 AndAlso Math.Abs(CInt(a.B) - b.B) < 40
    End Function

    <Fact>
    Public Sub LabelFillsHorizontalGradient()
        Using f As New Form()
            Dim lbl As New EnhancedLabel() With {.Size = New Size(200, 30), .Text = "",
                ._GradientColorOne = Color.Blue, ._GradientColorTwo = Color.Yellow,
                ._GradientMode = EnhancedLabel.GradientModeEnum.Horizontal}
            f.Controls.Add(lbl)
            f.Show()
            Using bmp As Bitmap = Render(lbl)
                Assert.True(Near(bmp.GetPixel(3, 15), Color.Blue), bmp.GetPixel(3, 15).ToString)
                Assert.True(Near(bmp.GetPixel(196, 15), Color.Yellow), bmp.GetPixel(196, 15).ToString)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TabControlPaintsSelectedTabInItsColour()
        Using f As New Form() With {.Size = New Size(400, 300)}
            Dim tc As New EnhancedTabControl() With {.Size = New Size(300, 200),
                ._SelectedTabColor = Color.Lime, ._NotSelectedTabColor = Color.Red}
            tc.TabPages.Add("Touch")
            tc.TabPages.Add("Immunity")
            f.Controls.Add(tc)
            f.Show()
            tc.SelectedIndex = 1
            Using bmp As Bitmap = Render(tc)
                Dim r0 As Rectangle = tc.GetTabRect(0)
                Dim r1 As Rectangle = tc.GetTabRect(1)
                Assert.True(Near(bmp.GetPixel(r1.X + 4, r1.Bottom - 4), Color.Lime), bmp.GetPixel(r1.X + 4, r1.Bottom - 4).ToString)
                Assert.True(Near(bmp.GetPixel(r0.X + 4, r0.Bottom - 4), Color.Red), bmp.GetPixel(r0.X + 4, r0.Bottom - 4).ToString)
            End Using
        End Using
    End Sub

End Class
