''' <summary>
''' Checks CustomForm's own machinery through Host, a subclass that records the hit-test code of
''' each &amp;HA1 (WM_NCLBUTTONDOWN) message instead of passing it on. The tests cover painting of
''' the UpdateGrapics background and of GdiControls, routing of pointer events to those elements,
''' and header drags and edge or corner resizes chosen from the press position. They also check the
''' AnimateWindow flags of each show and hide animation.
''' </summary>
Public Class CustomFormTests
    ''' <summary>Records the messages that CustomForm hands to the window system's DefWndProc.</summary>
    Private Class Host : Inherits CustomForm
        Public Sent As New List(Of Integer)
        Protected Overrides Sub DefWndProc(ByRef m As Message)
            ' Because the message never reaches the base DefWndProc, the real window neither moves
            ' nor resizes, while Sent records which area was pressed.
            If m.Msg = &HA1 Then Sent.Add(m.WParam.ToInt32) Else MyBase.DefWndProc(m)
        End Sub
    End Class

    Private Shared Sub PressAt(ByVal F As Host, ByVal x As Integer, ByVal y As Integer)
        Cursor.Position = F.PointToScreen(New Point(x, y))
        ' A move is raised before the press at the same point, and Cursor.Position is set to match
        ' it.
        Fire(F, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
        Fire(F, "OnMouseDown", Mouse(x, y))
    End Sub

    <Fact>
    Public Sub PaintsBackgroundHandlersUnderVisibleElementsAndRoutesTheMouse()
        Using F As New Host With {.BackColor = Color.White}
            ' Back spans 50–70 and Front 60–80, so they overlap at 60–70; Hidden covers both but
            ' is invisible.
            Dim Back As New GdiControl(50, 50, 20, 20), Front As New GdiControl(60, 60, 20, 20), Hidden As New GdiControl(50, 50, 40, 40) With {.Visible = False}
            Dim Log As New List(Of String)
            For Each Pair In {Tuple.Create(Back, "Back", Color.Blue), Tuple.Create(Front, "Front", Color.Lime), Tuple.Create(Hidden, "Hidden", Color.Black)}
                Dim Name As String = Pair.Item2, Fill As Color = Pair.Item3
                AddHandler Pair.Item1.Paint, Sub(G, W, H) G.Clear(Fill)
                AddHandler Pair.Item1.MouseEnter, Sub() Log.Add(Name & " Enter")
                AddHandler Pair.Item1.MouseMove, Sub() Log.Add(Name & " Move")
                AddHandler Pair.Item1.MouseLeave, Sub() Log.Add(Name & " Leave")
                AddHandler Pair.Item1.MouseDown, Sub() Log.Add(Name & " Down")
                AddHandler Pair.Item1.Click, Sub() Log.Add(Name & " Click")
            Next
            F.GdiControls.AddRange({Back, Front, Hidden})
            Dim Kept As Graphics = Nothing
            AddHandler F.UpdateGrapics, Sub(ByRef G As Graphics)
                                            G.FillRectangle(Brushes.Red, 0, 0, 100, 100)
                                            ' The Graphics is kept so the test can show below that
                                            ' it is no longer usable once painting ends.
                                            Kept = G
                                        End Sub
            ShowSettled(F)

            Dim B As Bitmap = Render(F)
            Assert.Equal(Color.Red.ToArgb, B.GetPixel(10, 10).ToArgb)
            ' Red at (10, 10) shows the UpdateGrapics background. At (65, 65) Front, added after
            ' Back, is painted over it, and Hidden paints nothing.
            Assert.Equal(Color.Blue.ToArgb, B.GetPixel(55, 55).ToArgb)
            Assert.Equal(Color.Lime.ToArgb, B.GetPixel(65, 65).ToArgb)
            Assert.Equal(Color.White.ToArgb, B.GetPixel(150, 150).ToArgb)
            Assert.ThrowsAny(Of ArgumentException)(Function() Kept.DpiX)
            F.Size = New Size(800, 800)
            Back.Size = F.Size
            ' Thirty paints of an 800 × 800 form with a full-size element may keep at most 20 MB.
            Assert.InRange(GrowthMB(30, Sub() Render(F).Dispose()), -100, 20)
            Back.Size = New Size(20, 20)

            Fire(F, "OnMouseMove", Mouse(55, 55))
            Fire(F, "OnMouseMove", Mouse(65, 65))
            Fire(F, "OnMouseDown", Mouse(65, 65))
            ClickAt(F, 65, 65)
            Fire(F, "OnMouseMove", Mouse(75, 75))
            ' An element's first move raises only Enter. Press and click reach every visible
            ' element under the point, in list order, so both Back and Front get them here. Moving
            ' to 75,75 leaves Back's 50–70 span and raises its Leave, and Hidden never appears.
            Assert.Equal({"Back Enter", "Back Move", "Front Enter", "Back Down", "Front Down", "Back Click", "Front Click", "Back Leave", "Front Move"}, Log)
        End Using
    End Sub

    <Fact>
    Public Sub HeaderPressMovesAndEdgePressResizesTheWindow()
        Using F As New Host
            ShowSettled(F)
            ' A press in the header sends code 2 (HTCAPTION, a caption drag). A press 3 pixels
            ' inside the right edge sends RIGHT and sets a SizeWE cursor.
            PressAt(F, 100, 20)
            PressAt(F, F.Width - 3, 100)
            Assert.Equal(Cursors.SizeWE, F.Cursor)
            Assert.Equal({2, CustomForm.Direction.RIGHT}, F.Sent)

            F.Sent.Clear()
            ' A non-resizable form sends nothing for an edge press, and a maximised form sends
            ' nothing for a header or edge press.
            F.Resizeable = False
            PressAt(F, F.Width - 3, 100)
            Assert.Empty(F.Sent)
        End Using
        Using F As New Host With {.WindowState = FormWindowState.Maximized}
            F.CreateControl()
            PressAt(F, 100, 20)
            PressAt(F, F.Width - 3, 100)
            Assert.Empty(F.Sent)
        End Using
    End Sub

    <Fact>
    Public Sub CornersWinOverTheEdgesTheyJoin()
        Using F As New Host
            ShowSettled(F)
            Dim W As Integer = F.Width, H As Integer = F.Height
            ' Each corner press lies within 3 pixels of two edges and takes the corner code and a
            ' diagonal cursor; a bottom press at x = 200 takes BOTTOM.
            PressAt(F, 3, 3)
            Assert.Equal(Cursors.SizeNWSE, F.Cursor)
            PressAt(F, W - 3, 3)
            Assert.Equal(Cursors.SizeNESW, F.Cursor)
            PressAt(F, 3, H - 3)
            Assert.Equal(Cursors.SizeNESW, F.Cursor)
            PressAt(F, W - 3, H - 3)
            Assert.Equal(Cursors.SizeNWSE, F.Cursor)
            PressAt(F, 200, H - 3)
            Assert.Equal(Cursors.SizeNS, F.Cursor)
            Assert.Equal(New Integer() {CustomForm.Direction.TOPLEFT, CustomForm.Direction.TOPRIGHT, CustomForm.Direction.BOTTOMLEFT, CustomForm.Direction.BOTTOMRIGHT, CustomForm.Direction.BOTTOM}, F.Sent)
        End Using
    End Sub

    <Fact>
    Public Sub AnimationsCallAnimateWindowWithTheirFlags()
        Using F As New Host
            ShowSettled(F)
            ' Each animation's flags combine ACTIVATE or HIDE with CENTER or BLEND, read back for
            ' this form's handle.
            F.CenterShow(150)
            Assert.Equal(CustomForm.AnimateWindowFlags.AW_ACTIVATE Or CustomForm.AnimateWindowFlags.AW_CENTER, LastAnimation(F.Handle))
            F.CenterHide()
            Assert.Equal(CustomForm.AnimateWindowFlags.AW_HIDE Or CustomForm.AnimateWindowFlags.AW_CENTER, LastAnimation(F.Handle))
            F.BlendShow()
            Assert.Equal(CustomForm.AnimateWindowFlags.AW_ACTIVATE Or CustomForm.AnimateWindowFlags.AW_BLEND, LastAnimation(F.Handle))
            F.BlendHide()
            Assert.Equal(CustomForm.AnimateWindowFlags.AW_HIDE Or CustomForm.AnimateWindowFlags.AW_BLEND, LastAnimation(F.Handle))
        End Using
    End Sub
End Class
