''' <summary>
''' Checks BlackCapForm's chrome pixels, the order and placement of its caption buttons, and that
''' each button acts only while its box property is on. Unlike BlackCapForm2, here GdiControls(1)
''' minimises and (2) maximises.
''' </summary>
Public Class BlackCapFormTests
    <Fact>
    Public Sub PaintsItsChromeAndItsCaptionButtonsAct()
        ' The icon is a solid lime bitmap, so a lime pixel at (15, 15) proves that the icon is
        ' painted in the header.
        Using Ico As New Bitmap(32, 32), F As New BlackCapForm With {.Text = "Title", .ShowIcon = True}
            Using G As Graphics = Graphics.FromImage(Ico)
                G.Clear(Color.Lime)
            End Using
            F.Icon = Icon.FromHandle(Ico.GetHicon)
            ShowSettled(F)
            Dim B As Bitmap = Render(F)
            ' The frame is two pixels wide: black at x = 0, then (74, 79, 90) at x = 1.
            Assert.Equal(Color.Black.ToArgb, B.GetPixel(0, 100).ToArgb)
            Assert.Equal(Color.FromArgb(74, 79, 90).ToArgb, B.GetPixel(1, 100).ToArgb)
            Assert.Equal(F.BackColor.ToArgb, B.GetPixel(200, 200).ToArgb)
            Assert.Equal(Color.Lime.ToArgb, B.GetPixel(15, 15).ToArgb)
            Dim Header As New HashSet(Of Integer), Title As Integer = 0
            ' The scan starts at x = 40 to skip the icon. The title count is capped at 200 of the
            ' 261 pixels scanned, so a solid ForeColor bar would fail.
            For x As Integer = 40 To 300
                Header.Add(B.GetPixel(x, 3).ToArgb)
                If B.GetPixel(x, 15) = F.ForeColor Then Title += 1
            Next
            Assert.Contains(Color.FromArgb(30, 32, 38).ToArgb, Header)
            Assert.Contains(Color.FromArgb(15, 16, 19).ToArgb, Header)
            Assert.InRange(Title, 1, 200)

            ' In list order, close sits 40 pixels from the right edge, minimise 98 and maximise
            ' 69.
            Assert.Equal({F.Width - 40, F.Width - 98, F.Width - 69}, F.GdiControls.Select(Function(c) c.Location.X))
            AssertHoverLights(F, F.GdiControls(0))
            AssertClosesWithFade(F, F.GdiControls(0))
        End Using
    End Sub

    <Fact>
    Public Sub MinimiseAndActivationRestoreAndMaximiseToggles()
        Using F As New BlackCapForm
            ShowSettled(F)
            AssertMinimisesAndRestores(F, F.GdiControls(1))
        End Using
        ' Mono reads a maximised state back only from a window that was never shown (see README).
        Using F As New BlackCapForm
            F.CreateControl()
            ClickOn(F, F.GdiControls(2))
            Assert.Equal(FormWindowState.Maximized, F.WindowState)
            ClickOn(F, F.GdiControls(2))
            Assert.Equal(FormWindowState.Normal, F.WindowState)
        End Using
    End Sub

    <Fact>
    Public Sub EachButtonIsDimmedAndInertWhenItsBoxIsOff()
        Using F As New BlackCapForm
            F.CreateControl()
            Dim Lit As Bitmap() = F.GdiControls.Select(Function(c) c.DrawImage).ToArray
            F.ControlBox = False
            F.MinimizeBox = False
            F.MaximizeBox = False
            Dim Closed As Boolean = False
            AddHandler F.FormClosed, Sub() Closed = True
            For i As Integer = 0 To 2
                ' Pixel (4, 4) of every button is darker once its box is off than in the image
                ' captured while all three were on.
                Assert.True(F.GdiControls(i).DrawImage.GetPixel(4, 4).GetBrightness < Lit(i).GetPixel(4, 4).GetBrightness)
                ClickOn(F, F.GdiControls(i))
            Next
            ' None of the three clicks closed, minimised or maximised the form.
            Assert.False(Closed)
            Assert.Equal(FormWindowState.Normal, F.WindowState)
        End Using
    End Sub
End Class
