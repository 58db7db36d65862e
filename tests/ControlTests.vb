''' <summary>
''' Exercises BcSwitch, BcRadioBox, BcTrackBar and BcSeparator on a shown host Form. Input goes
''' through Fire, which invokes the protected On… handlers directly; drags also move the real
''' pointer so that the drag timer can follow it. Checks cover state changes, how often change
''' events are raised, auto-sizing, painting and the native memory kept by repeated paints.
''' </summary>
Public Class ControlTests
    ''' <summary>Presses at one point, lets the control's drag timer follow the pointer to another, and releases.</summary>
    Private Shared Sub Drag(ByVal C As Control, ByVal FromX As Integer, ByVal ToX As Integer)
        ' The pointer rests at the start and a move is raised before the press, and each 100 ms
        ' pump lets the drag timer run at one end. Row 15 is the middle of the 30-high controls
        ' used here.
        Cursor.Position = C.PointToScreen(New Point(FromX, 15))
        Fire(C, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, FromX, 15, 0))
        Fire(C, "OnMouseDown", Mouse(FromX, 15))
        Pump(100)
        Cursor.Position = C.PointToScreen(New Point(ToX, 15))
        Pump(100)
        Fire(C, "OnMouseUp", Mouse(ToX, 15))
    End Sub

    <Fact>
    Public Sub SwitchTogglesOnAClickBesideTheSliderAndFollowsADrag()
        Using F As New Form, S As New BcSwitch With {.Size = New Size(101, 30)}
            F.Controls.Add(S)
            ShowSettled(F)
            Dim Changes As Integer = 0
            AddHandler S.CheckedChanged, Sub() Changes += 1
            Dim Off As Bitmap = Render(S)
            ' Blanking OffText must change the off image, which shows the off label is drawn in
            ' that state; the same check for OnText follows once the switch is on.
            S.OffText = ""
            Assert.True(Differs(Off, Render(S)))
            S.OffText = "Off"
            ' On a 101-wide switch, a click at x = 80 turns it on and raises CheckedChanged once,
            ' and a later click at x = 70 leaves it on.
            Fire(S, "OnMouseClick", Mouse(80, 15))
            Assert.True(S.Checked)
            Assert.Equal(1, Changes)
            Dim OnState As Bitmap = Render(S)
            Assert.True(Differs(Off, OnState))
            Fire(S, "OnMouseClick", Mouse(70, 15))
            Assert.True(S.Checked)

            ' Drags work in both directions: from 70 to 30 turns the switch off, and from 20 to 60
            ' turns it back on.
            Drag(S, 70, 30)
            Assert.False(S.Checked)
            Render(S)
            Drag(S, 20, 60)
            Assert.True(S.Checked)

            Dim Labelled As Bitmap = Render(S)
            S.OnText = ""
            Assert.True(Differs(Labelled, Render(S)))
            S.Size = New Size(500, 200)
            ' At 500 × 200, thirty paints may leave at most 20 MB of native memory allocated.
            Assert.InRange(GrowthMB(30, Sub() Render(S).Dispose()), -100, 20)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchSliderSetsCheckedFromAQuarterOfTheWidth()
        Using F As New Form, S As New BcSwitch With {.Size = New Size(101, 30)}
            F.Controls.Add(S)
            ShowSettled(F)
            Render(S)
            ' After a first move to x = 10, the switch is off at 33, on at 34 and off again at 33,
            ' so the boundary holds in both directions.
            S.FlyttSlider(Mouse(10, 0))
            S.FlyttSlider(Mouse(33, 0))
            Assert.False(S.Checked)
            S.FlyttSlider(Mouse(34, 0))
            Assert.True(S.Checked)
            S.FlyttSlider(Mouse(33, 0))
            Assert.False(S.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub RadioBoxChecksItselfUnchecksItsSiblingsAndFitsItsText()
        Using F As New Form
            Dim Boxes As BcRadioBox() = {New BcRadioBox With {.Text = "A", .Height = 20}, New BcRadioBox With {.Text = "B", .Height = 20}, New BcRadioBox With {.Text = "C", .Height = 20}}
            Dim Log As New List(Of String)
            For Each R As BcRadioBox In Boxes
                Dim Box As BcRadioBox = R
                AddHandler Box.CheckedChenged, Sub() Log.Add(Box.Text & " " & Box.Checked)
            Next
            F.Controls.AddRange(Boxes)
            ShowSettled(F)
            ' The log shows the order: B reports its check before A reports being unchecked, and C
            ' never changes.
            Fire(Boxes(0), "OnClick", EventArgs.Empty)
            Fire(Boxes(1), "OnClick", EventArgs.Empty)
            Assert.Equal({False, True, False}, Boxes.Select(Function(r) r.Checked))
            Assert.Equal({"A True", "B True", "A False"}, Log)

            Boxes(2).Text = "A longer text"
            Dim Picture As Bitmap = Render(Boxes(2))
            Using G As Graphics = Graphics.FromImage(Picture)
                ' The width is the measured text plus 23 and the height stays 20; for example,
                ' text measuring 70.4 px gives CInt(93.4) = 93. The measuring Graphics comes from
                ' a render, and the size is read after that paint.
                Assert.Equal(New Size(CInt(G.MeasureString("A longer text", Boxes(2).Font).Width + 20 + 3), 20), Boxes(2).Size)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RadioBoxRaisesCheckedChengedOnlyOnRealChanges()
        Using F As New Form, R As New BcRadioBox, Other As New BcRadioBox
            F.Controls.AddRange({R, Other})
            ShowSettled(F)
            Dim Changes As Integer = 0
            AddHandler R.CheckedChenged, Sub() Changes += 1
            AddHandler Other.CheckedChenged, Sub() Changes += 1
            ' Repeating True and clicking the already checked box raise nothing more, and the
            ' unchecked sibling raises nothing either, so the count stays at 1.
            R.Checked = True
            R.Checked = True
            Fire(R, "OnClick", EventArgs.Empty)
            Assert.Equal(1, Changes)
            R.Checked = False
            Assert.Equal(2, Changes)
        End Using
    End Sub

    <Fact>
    Public Sub TrackBarTakesItsValueFromAClickOrADragAndHighlightsOnHover()
        Using F As New Form, T As New BcTrackBar With {.Size = New Size(200, 30)}
            F.Controls.Add(T)
            ShowSettled(F)
            T.OffText = "A"
            T.OnText = "A"
            Dim Values As New List(Of Integer)
            AddHandler T.ValueChanged, Sub() Values.Add(T.Value)
            Render(T)
            ' A click at x = 100, half of the 200-pixel width, gives 5, and setting 5 again raises
            ' no event.
            Fire(T, "OnMouseClick", Mouse(100, 15))
            Assert.Equal({5}, Values)
            T.Value = 5
            Assert.Equal({5}, Values)

            Drag(T, 100, 130)
            Assert.InRange(T.Value, 6, 9)
            ' No value is reported twice during the drag, so ValueChanged fires only when the
            ' value actually differs.
            Assert.Equal(Values.Distinct.Count, Values.Count)

            T.Value = 0
            Fire(T, "OnMouseLeave", EventArgs.Empty)
            Dim Rest As Bitmap = Render(T)
            ' A move near the left end changes the image, and a leave restores it pixel for pixel,
            ' so the hover highlight is fully undone.
            Fire(T, "OnMouseMove", Mouse(3, 15))
            Assert.True(Differs(Rest, Render(T)))
            Fire(T, "OnMouseLeave", EventArgs.Empty)
            Assert.False(Differs(Rest, Render(T)))
        End Using
    End Sub

    <Fact>
    Public Sub TrackBarClampsToItsLimitsAndMinimumPullsValueUp()
        Using F As New Form, T As New BcTrackBar With {.Size = New Size(200, 30), .Maximum = 15, .Minimum = 5}
            F.Controls.Add(T)
            ShowSettled(F)
            ' With Minimum 5 the value starts at 5, and clicks at x = 197 and x = 2 clamp to 15
            ' and 5.
            Assert.Equal(5, T.Value)
            Render(T)
            Fire(T, "OnMouseClick", Mouse(197, 15))
            Assert.Equal(15, T.Value)
            Fire(T, "OnMouseClick", Mouse(2, 15))
            Assert.Equal(5, T.Value)

            Dim Changes As Integer = 0
            AddHandler T.ValueChanged, Sub() Changes += 1
            ' Raising Minimum to 8 pulls the value up with one ValueChanged; lowering it to 2
            ' leaves the value at 8 and raises nothing.
            T.Minimum = 8
            Assert.Equal(8, T.Value)
            T.Minimum = 2
            Assert.Equal(8, T.Value)
            Assert.Equal(1, Changes)
        End Using
    End Sub

    <Fact>
    Public Sub SeparatorPaintsABlackRowOverALightRowFadingAtBothEnds()
        Using F As New Form, S As New BcSeparator With {.Size = New Size(101, 6)}
            F.Controls.Add(S)
            ShowSettled(F)
            Dim B As Bitmap = Render(S)
            ' In the middle, row 0 is black and row 1 is (74, 79, 90). Near both ends the blue
            ' channels shift to 30–45 and 45–60, and row 3 stays transparent.
            Assert.Equal(Color.Black.ToArgb, B.GetPixel(50, 0).ToArgb)
            Assert.Equal(Color.FromArgb(74, 79, 90).ToArgb, B.GetPixel(50, 1).ToArgb)
            For Each x As Integer In {1, 98}
                Assert.InRange(B.GetPixel(x, 0).B, 30, 45)
                Assert.InRange(B.GetPixel(x, 1).B, 45, 60)
            Next
            Assert.Equal(0, B.GetPixel(50, 3).A)
        End Using
    End Sub
End Class
