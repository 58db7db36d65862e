''' <summary>
''' Checks BlackCapForm2's painted header, its ExtraText subtitle and its three caption buttons,
''' including how their layout follows the visibility flags and FormBorderStyle. Pixels come from
''' Render bitmaps or from each button's DrawImage, and clicks go through the shared helpers. Here
''' GdiControls(0) closes, (1) maximises and (2) minimises.
''' </summary>
Public Class BlackCapForm2Tests
    Private Shared Function Slots(ByVal F As CustomForm) As Integer()
        ' Hidden buttons are dropped first, and a button at X = Width - 39 yields 39, so layouts
        ' compare regardless of the form's width.
        Return F.GdiControls.Where(Function(c) c.Visible).Select(Function(c) F.Width - c.Location.X).ToArray
    End Function

    ''' <summary>Counts the pixels in the header's rows 22 to 28 drawn in the title's orange.</summary>
    Private Shared Function TitleColouredBelowRow22(ByVal B As Bitmap, ByVal F As Form) As Integer
        Dim Count As Integer = 0
        For x As Integer = 0 To F.Width - 1
            For y As Integer = 22 To 28
                If B.GetPixel(x, y).R > 200 AndAlso B.GetPixel(x, y).B < 100 Then Count += 1
            Next
        Next
        Return Count
    End Function

    <Fact>
    Public Sub PaintsAGradientHeaderWithSubtitleAndItsButtonsAct()
        Using F As New BlackCapForm2 With {.Text = "Title"}
            ShowSettled(F)
            Dim Plain As Bitmap = Render(F)
            ' At x = 60, row 2 must be brighter than row 28, so the header darkens downward, while
            ' the body at (200, 200) stays plain BackColor.
            Assert.True(Plain.GetPixel(60, 2).GetBrightness > Plain.GetPixel(60, 28).GetBrightness)
            Assert.Equal(F.BackColor.ToArgb, Plain.GetPixel(200, 200).ToArgb)
            F.ExtraText = "Subtitle"
            ' Plain was rendered before the subtitle was set, so it has no orange in rows 22 to
            ' 28; a fresh render has some, and clearing ExtraText brings back the exact baseline
            ' image.
            Assert.Equal(0, TitleColouredBelowRow22(Plain, F))
            Assert.True(TitleColouredBelowRow22(Render(F), F) > 0)
            F.ExtraText = Nothing
            Assert.False(Differs(Plain, Render(F)))

            AssertHoverLights(F, F.GdiControls(0))
            AssertMinimisesAndRestores(F, F.GdiControls(2))
            ' With ControlBox off the close button is inert and the form stays undisposed; once it
            ' is switched back on, the same button fades the form and closes it.
            F.ControlBox = False
            ClickOn(F, F.GdiControls(0))
            Assert.False(F.IsDisposed)
            F.ControlBox = True
            AssertClosesWithFade(F, F.GdiControls(0))
        End Using
    End Sub

    <Fact>
    Public Sub MaximiseTogglesAndItsGlyphFollows()
        ' Mono reads a maximised state back only from a window that was never shown (see README).
        Using F As New BlackCapForm2
            F.CreateControl()
            Dim Max As GdiControl = F.GdiControls(1)
            Dim Restored As Bitmap = Max.DrawImage
            ClickOn(F, Max)
            Assert.Equal(FormWindowState.Maximized, F.WindowState)
            ' The glyph follows the window state, so the DrawImage taken after maximising differs
            ' from the one captured while restored.
            Assert.True(Differs(Restored, Max.DrawImage))
            ClickOn(F, F.GdiControls(1))
            Assert.Equal(FormWindowState.Normal, F.WindowState)
            F.MaximizeBox = False
            ClickOn(F, F.GdiControls(1))
            Assert.Equal(FormWindowState.Normal, F.WindowState)
        End Using
    End Sub

    <Fact>
    Public Sub HiddenButtonsCloseUpFromTheRight()
        Using F As New BlackCapForm2
            Assert.Equal({39, 68, 97}, Slots(F))
            F.MaximizeButtonVisible = False
            ' Hiding maximise moves minimise from 97 to 68, the next slot 29 pixels nearer the
            ' edge, so no gap is left.
            Assert.Equal({39, 68}, Slots(F))
            F.CloseButtonVisible = False
            F.MinimizeButtonVisible = False
            Assert.Empty(Slots(F))
        End Using
    End Sub

    <Fact>
    Public Sub EachBorderStyleSetsBorderResizingButtonsAndPadding()
        Using F As New BlackCapForm2
            F.FormBorderStyle = FormBorderStyle.FixedToolWindow
            ' ResizeWidth and Resizeable are packed into one array. FixedToolWindow keeps only the
            ' close button, at 32, and its side padding is 4 against a ResizeWidth of 3, while
            ' FixedSingle below gives 8 against 7.
            Assert.Equal({3, 0}, {F.ResizeWidth, If(F.Resizeable, 1, 0)})
            Assert.Equal({32}, Slots(F))
            Assert.Equal(New Padding(4, 32, 4, 4), F.Padding)

            F.FormBorderStyle = FormBorderStyle.FixedSingle
            Assert.Equal({7, 0}, {F.ResizeWidth, If(F.Resizeable, 1, 0)})
            ' Once a style has been assigned, the three buttons sit at 36, 65 and 94, three pixels
            ' nearer the edge than the defaults checked in the previous test.
            Assert.Equal({36, 65, 94}, Slots(F))
            Assert.Equal(New Padding(8, 32, 8, 8), F.Padding)

            F.FormBorderStyle = FormBorderStyle.Sizable
            Assert.Equal({7, 1}, {F.ResizeWidth, If(F.Resizeable, 1, 0)})
            Assert.Equal({36, 65, 94}, Slots(F))
        End Using
    End Sub
End Class
