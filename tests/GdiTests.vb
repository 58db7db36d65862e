''' <summary>
''' Checks the GdiMethods bitmap and colour helpers and GdiControl, an element that paints into its
''' own bitmap, raises pointer events and invalidates its rectangle on a form. The helper steps run
''' in sequence on one bitmap, so each assertion sees the previous step's result.
''' </summary>
Public Class GdiTests
    <Fact>
    Public Sub BitmapHelpersDrawClearRecolourTintAndSetAlpha()
        Dim B As Bitmap = GdiMethods.RoundedRectangle(Color.Red, New Size(40, 20), 10, Color.Blue)
        ' Corner (0, 0) stays transparent, the edge pixel at (20, 0) takes the first colour, and
        ' the inside at (20, 10) takes the second.
        Assert.Equal(0, B.GetPixel(0, 0).A)
        Assert.Equal(Color.Red.ToArgb, B.GetPixel(20, 0).ToArgb)
        Assert.Equal(Color.Blue.ToArgb, B.GetPixel(20, 10).ToArgb)

        ' Both corners are inclusive, so the 5 × 3 block from (18, 9) to (22, 11) is cleared while
        ' (23, 11) keeps its fill, and the same bitmap is returned.
        Assert.Same(B, GdiMethods.ClearRegion(B, 18, 9, 22, 11))
        Assert.Equal(0, B.GetPixel(18, 9).A)
        Assert.Equal(0, B.GetPixel(22, 11).A)
        Assert.Equal(Color.Blue.ToArgb, B.GetPixel(23, 11).ToArgb)

        ' Both the edge and the fill pixels become lime, while the cleared pixel stays
        ' transparent.
        GdiMethods.ErstattFarge(B, Color.Lime)
        Assert.Equal(Color.Lime.ToArgb, B.GetPixel(20, 0).ToArgb)
        Assert.Equal(Color.Lime.ToArgb, B.GetPixel(10, 10).ToArgb)
        Assert.Equal(0, B.GetPixel(20, 10).A)

        ' Blending toward blue leaves (10, 10) partly transparent, with alpha near 191, and leaves
        ' transparent pixels alone.
        GdiMethods.BlandFarge(B, Color.Blue)
        Dim Tinted As Color = B.GetPixel(10, 10)
        Assert.InRange(Tinted.A, 189, 193)
        Assert.InRange(Tinted.G, 80, 90)
        Assert.InRange(Tinted.B, 165, 175)
        Assert.Equal(0, B.GetPixel(20, 10).A)

        Assert.Equal(Color.FromArgb(40, 1, 2, 3), GdiMethods.FiksO(Color.FromArgb(1, 2, 3), 40))
    End Sub

    <Fact>
    Public Sub LysneFargeClampsAtBothEndsAndKeepsAlpha()
        Dim C As Color = Color.FromArgb(77, 200, 100, 50)
        ' Each channel moves by the amount and is clamped: 200 + 80 = 280 gives 255, 100 + 80 =
        ' 180 and 50 + 80 = 130, while with -80, 50 - 80 = -30 gives 0. Alpha 77 is kept.
        Assert.Equal(Color.FromArgb(77, 255, 180, 130), GdiMethods.LysneFarge(C, 80))
        Assert.Equal(Color.FromArgb(77, 120, 20, 0), GdiMethods.LysneFarge(C, -80))
        Assert.Equal(C, GdiMethods.LysneFarge(C, 0))
    End Sub

    <Fact>
    Public Sub GdiControlPaintsItselfAndRaisesMouseEventsInOrder()
        Dim Ctl As New GdiControl(10, 20, 30, 15)
        Dim Log As New List(Of String)
        AddHandler Ctl.Paint, Sub(G, W, H)
                                  G.Clear(Color.Red)
                                  Log.Add("Paint " & W & "x" & H)
                              End Sub
        AddHandler Ctl.MouseEnter, Sub() Log.Add("Enter")
        AddHandler Ctl.MouseMove, Sub() Log.Add("Move")
        AddHandler Ctl.MouseLeave, Sub() Log.Add("Leave")
        AddHandler Ctl.Click, Sub() Log.Add("Click")
        AddHandler Ctl.MouseDown, Sub() Log.Add("Down")

        Dim B As Bitmap = Ctl.DrawImage
        Assert.Equal(New Size(30, 15), B.Size)
        Assert.Equal(Color.Red.ToArgb, B.GetPixel(29, 14).ToArgb)

        ' The first move raises only Enter and the second raises Move, and SetOutside raises
        ' Leave.
        Ctl.Raise(GdiControl.Events.MouseMove)
        Ctl.Raise(GdiControl.Events.MouseMove)
        Ctl.Raise(GdiControl.Events.Click)
        Ctl.Raise(GdiControl.Events.MouseDown)
        Ctl.SetOutside()
        Assert.Equal({"Paint 30x15", "Enter", "Move", "Click", "Down", "Leave"}, Log)

        Using F As New Form
            ShowSettled(F)
            Dim Marked As Rectangle
            AddHandler F.Invalidated, Sub(s, e) Marked = e.InvalidRect
            ' Invalidate marks exactly the element's 30 × 15 rectangle at (10, 20) on the form.
            Ctl.Invalidate(F)
            Assert.Equal(New Rectangle(10, 20, 30, 15), Marked)
        End Using
    End Sub

    <Fact>
    Public Sub GdiControlEntersAgainOnlyAfterOneLeave()
        Dim Ctl As New GdiControl()
        Dim Log As New List(Of String)
        AddHandler Ctl.MouseEnter, Sub() Log.Add("Enter")
        AddHandler Ctl.MouseMove, Sub() Log.Add("Move")
        AddHandler Ctl.MouseLeave, Sub() Log.Add("Leave")
        ' SetOutside before any entry, and a repeated SetOutside, raise nothing, so Leave comes
        ' once per entry and the next move enters again.
        Ctl.SetOutside()
        Ctl.Raise(GdiControl.Events.MouseMove)
        Ctl.Raise(GdiControl.Events.MouseMove)
        Ctl.Raise(GdiControl.Events.MouseMove)
        Ctl.SetOutside()
        Ctl.SetOutside()
        Ctl.Raise(GdiControl.Events.MouseMove)
        Assert.Equal({"Enter", "Move", "Move", "Leave", "Enter"}, Log)
    End Sub
End Class
