Imports GarroVik.UserControls

''' <summary>
''' Controls that paint themselves: the gradient label, the owner-drawn tab control and the
''' shape-row progress bar, drawn to a bitmap.
''' </summary>
Public Class PaintedControlsTests

    ''' <summary>
    ''' Paints the control into a new bitmap of its own size; the caller owns the bitmap and must
    ''' dispose it.
    ''' </summary>
    Private Shared Function Render(ByVal c As Control) As Bitmap
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' Colours match when each channel differs by less than 40, which allows for blending; for
    ''' example (30, 20, 240) counts as blue, while (60, 0, 255) does not.
    ''' </summary>
    Private Shared Function Near(ByVal a As Color, ByVal b As Color) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) < 40 AndAlso Math.Abs(CInt(a.G) - b.G) < 40 AndAlso Math.Abs(CInt(a.B) - b.B) < 40
    End Function

    <Fact>
    Public Sub LabelFillsHorizontalGradient()
        Using f As New Form()
            ' The empty text keeps glyphs off the sampled pixels.
            Dim lbl As New EnhancedLabel() With {.Size = New Size(200, 30), .Text = "",
                ._GradientColorOne = Color.Blue, ._GradientColorTwo = Color.Yellow,
                ._GradientMode = EnhancedLabel.GradientModeEnum.Horizontal}
            f.Controls.Add(lbl)
            f.Show()
            Using bmp As Bitmap = Render(lbl)
                ' The samples sit 3 px in from each end at mid-height, so the left end should show
                ' colour one and the right end colour two.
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
            ' Tab 1 is selected after the form is shown, so the owner-drawn tabs repaint in their
            ' new state before they are rendered.
            tc.SelectedIndex = 1
            Using bmp As Bitmap = Render(tc)
                Dim r0 As Rectangle = tc.GetTabRect(0)
                Dim r1 As Rectangle = tc.GetTabRect(1)
                ' Each tab is sampled 4 px inside its lower-left corner, away from the caption
                ' text.
                Assert.True(Near(bmp.GetPixel(r1.X + 4, r1.Bottom - 4), Color.Lime), bmp.GetPixel(r1.X + 4, r1.Bottom - 4).ToString)
                Assert.True(Near(bmp.GetPixel(r0.X + 4, r0.Bottom - 4), Color.Red), bmp.GetPixel(r0.X + 4, r0.Bottom - 4).ToString)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ProgressbarMarksTheShapeAtItsPosition()
        Using f As New Form()
            Dim pb As New EnhancedProgressbar() With {.Size = New Size(200, 20), ._IndicatorColor = Color.Orange, ._BackPointColor = Color.White}
            f.Controls.Add(pb)
            f.Show()
            ' A first render, thrown away at once, paints the control before the position is set.
            Render(pb).Dispose()
            pb._Position = 2
            ' Shapes of 19 px every 22 px from x = 8 (height 20).
            Using bmp As Bitmap = Render(pb)
                ' 8 + 2 × 22 + 9 = 61 is the middle of the shape at index 2, and x = 17 is the
                ' middle of shape 0, which keeps the back colour.
                Assert.True(Near(bmp.GetPixel(8 + 2 * 22 + 9, 10), Color.Orange), bmp.GetPixel(8 + 2 * 22 + 9, 10).ToString)
                Assert.True(Near(bmp.GetPixel(8 + 9, 10), Color.White), bmp.GetPixel(8 + 9, 10).ToString)
            End Using
            ' Positions beyond the row are clamped to it.
            pb._Position = 1000
            ' The position is clamped to _NumPoints, the last value in the row.
            Assert.Equal(pb._NumPoints, pb._Position)
        End Using
    End Sub

    <Fact>
    Public Sub ProgressbarInGraphicModeWithoutImagesMarksThePosition()
        Using f As New Form()
            Dim pb As New EnhancedProgressbar() With {.Size = New Size(200, 20), ._IndicatorColor = Color.Orange, ._BackPointColor = Color.White,
                ._ProgressType = EnhancedProgressbar.ProgressTypeEnum.GRAPHIC}
            f.Controls.Add(pb)
            f.Show()
            Render(pb).Dispose()
            pb._Position = 2
            Using bmp As Bitmap = Render(pb)
                ' With no images set, graphic mode still marks the same 61 px point as the shape
                ' mode.
                Assert.True(Near(bmp.GetPixel(8 + 2 * 22 + 9, 10), Color.Orange), bmp.GetPixel(8 + 2 * 22 + 9, 10).ToString)
            End Using
        End Using
    End Sub

End Class
