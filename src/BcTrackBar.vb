Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class BcTrackBar
    Inherits Control

#Region " Designer Support Code "

    ' (Not Much HeHe!)
    <DebuggerNonUserCode()> _
    Public Sub New(ByVal container As IContainer)
        ' Runs the parameterless constructor first, so styles, colours and components are set up
        ' before the control joins the container, which then disposes it along with itself.
        Me.New()
        If container IsNot Nothing Then container.Add(Me)
    End Sub

    ''' <summary>
    ''' Hover test for the left end button, called on every mouse move. The zone is S1.Width + 10
    ''' wide, the same width OnPaint gives that button. ss1 only changes when the pointer crosses
    ''' the zone edge, and only then is that strip repainted, so moving inside or outside the zone
    ''' causes no redraw.
    ''' </summary>
    Public Sub KjekkSS1(ByVal e As MouseEventArgs)
        Dim Zone As New Rectangle(0, 0, S1.Width + 10, Height)
        If Zone.IntersectsWith(New Rectangle(e.X, e.Y, 1, 1)) Then
            If ss1 = True Then
                Exit Sub
            End If
            ss1 = True
            Invalidate(New Rectangle(0, 0, S1.Width + 10, Height))
        Else
            If ss1 = False Then
                Exit Sub
            End If
            ss1 = False
            Invalidate(New Rectangle(0, 0, S1.Width + 10, Height))
        End If
    End Sub

    ''' <summary>
    ''' The same test for the right button, whose zone ends at Width - 1 to match where OnPaint
    ''' draws it.
    ''' </summary>
    Public Sub KjekkSS2(ByVal e As MouseEventArgs)
        Dim Zone As New Rectangle(Width - 1 - (S2.Width + 10), 0, S2.Width + 10, Height)

        If Zone.IntersectsWith(New Rectangle(e.X, e.Y, 1, 1)) Then
            If ss2 = True Then
                Exit Sub
            End If
            ss2 = True
            Invalidate(New Rectangle((Width - 1) - (S2.Width + 10), 0, S2.Width + 10, Height))
        Else
            If ss2 = False Then
                Exit Sub
            End If
            ss2 = False
            Invalidate(New Rectangle((Width - 1) - (S2.Width + 10), 0, S2.Width + 10, Height))
        End If
    End Sub

    ''' <summary>
    ''' The same test for the thumb, using SliderPos as it stands. MouseDown reads ss3 to decide
    ''' whether a drag may begin.
    ''' </summary>
    Public Sub KjekkSS3(ByVal e As MouseEventArgs)
        Dim Zone As New Rectangle(Me.SliderPos, 0, SliderW, Height)
        If Zone.IntersectsWith(New Rectangle(e.X, e.Y, 1, 1)) Then
            If ss3 = True Then
                Exit Sub
            End If
            ss3 = True
            Invalidate(New Rectangle(Me.SliderPos, 0, SliderW, Height))
        Else
            If ss3 = False Then
                Exit Sub
            End If
            ss3 = False
            Invalidate(New Rectangle(Me.SliderPos, 0, SliderW, Height))
        End If
    End Sub


#End Region

#Region " Control Code "
    ''' <summary>
    ''' Drives dragging: it starts on MouseDown over the thumb and stops on MouseUp, and each tick
    ''' moves the thumb to follow the pointer.
    ''' </summary>
    Private WithEvents Tmr As New System.Windows.Forms.Timer()
    ''' <summary>
    ''' Colour table filled by InitializePigments and looked up by name on every paint.
    ''' </summary>
    Dim C As PigmentList

    ' Used to draw the text.
    Dim S1 As New SizeF()
    ''' <summary>
    ''' S1 and S2 are only measured in OnPaint. The hit tests and OppdaterValue therefore use the
    ''' text sizes from the most recent paint, and see zero sizes before the first paint.
    ''' </summary>
    Dim S2 As New SizeF()
    ''' <summary>
    ''' Left edge of the thumb in client pixels. OnPaint clamps it into the track, while the click
    ''' and drag code may leave it out of range until the next paint.
    ''' </summary>
    Dim SliderPos As Integer ' Position on the control

    ' Design Settings
    Dim Spacing As Integer = 5 'Space among control components
    Dim SliderW As Integer = 10 'Slider Width

#Region "Nye -v"
    ''' <summary>
    ''' True while a drag is running; OnPaint then fills the thumb with the "OSel" colour.
    ''' </summary>
    Dim SliderSel As Boolean = False
    Dim Første As Boolean = True

    ' Mouse States
    Dim ss1 As Boolean
    ''' <summary>
    ''' ss1, ss2 and ss3 hold the hover states of the left button, right button and thumb, and are
    ''' kept by the KjekkSS methods.
    ''' </summary>
    Dim ss2 As Boolean
    Dim ss3 As Boolean

#End Region

    ' Properties
    Dim _Minimum As Integer = 0
    Dim _Maximum As Integer = 10
    ''' <summary>
    ''' Field initializers run in order, so these take the string form of the limits already set:
    ''' "10" and "0" unless changed later.
    ''' </summary>
    Dim _OnText As String = Maximum
    Dim _OffText As String = Minimum
    Dim _Value As Integer = 0

    ' Events
    Event ValueChanged()

    ''' <summary>
    ''' X of the pointer at the previous drag tick. Zero means no position has been recorded yet, so
    ''' the next tick only records one.
    ''' </summary>
    Dim gammelW As Integer = 0

    Public Sub New()
        ' Double buffering, painting everything in WM_PAINT and user paint keep redraws free of
        ' flicker; ResizeRedraw repaints the whole control when it is resized.
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.Selectable, True)
        ' Required before BackColor can be set to Transparent in OnHandleCreated; Windows Forms
        ' rejects that colour otherwise.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        InitializePigments()
        InitializeComponent()
    End Sub

    Private Sub InitializePigments()
        Me.C = New PigmentList(New Pigment() {New Pigment("Bg", 37, 39, 45), _
                                                New Pigment("BgMørk", 30, 32, 38), _
                                                New Pigment("Lys", 74, 79, 90), _
                                                New Pigment("OLys", 30, 255, 255, 255), _
                                                New Pigment("Skygge", 15, 16, 19), _
                                                New Pigment("OSkygge", 150, 15, 16, 19), _
                                                New Pigment("Tekst", 255, 153, 8), _
                                                New Pigment("OSel", 100, 255, 153, 8), _
                                                New Pigment("SemiOSel", 50, 255, 153, 8), _
                                                New Pigment("SemiOLys", 15, 255, 255, 255), _
                                                New Pigment("Tom", 0, 0, 0, 0)})
    End Sub

    ''' <summary>
    ''' Runs each time the window handle is created. It replaces any font or back colour given
    ''' earlier and sets the shortest tick interval, so a drag follows the pointer closely.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        Me.Tmr.Interval = 1
        Me.BackColor = Color.Transparent
        Me.Font = New Font("Verdana", 11, FontStyle.Bold)
        MyBase.OnHandleCreated(e)
    End Sub

    ''' <summary>
    ''' Draws the end buttons, their hover and value tints, the track with its middle mark, and then
    ''' the thumb, so later layers cover earlier ones. It also measures S1 and S2 and clamps
    ''' SliderPos, and the mouse code depends on both.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        Dim B2 As Integer = Me.Width - 1
        Dim H2 As Integer = Me.Height - 1

        With e.Graphics

            S1 = .MeasureString(Me.OffText, Me.Font)
            S2 = .MeasureString(Me.OnText, Me.Font)

            Dim S1X As Integer = S1.Width + 10
            Dim S2X As Integer = S2.Width + 10

            'Left button
            .FillRectangle(Me.C.Find("BgMørk").ToBrush, 1, 1, S1X - 1, H2 - 1)
            .DrawRectangle(Me.C.Find("OLys").ToPen, 0, 0, S1X, H2)
            .DrawRectangle(Me.C.Find("OLys").ToPen, 2, 2, S1X - 4, H2 - 4)
            .DrawRectangle(Pens.Black, 1, 1, S1X - 2, H2 - 2)
            .DrawString(Me.OffText, Me.Font, Me.C.Find("Skygge").ToBrush, 5, (Me.Height / 2) - (S1.Height / 2))

            'Rigth button
            .FillRectangle(Me.C.Find("BgMørk").ToBrush, B2 - S2X, 0, S2X, H2)
            .DrawRectangle(Me.C.Find("OLys").ToPen, B2 - S2X, 0, S2X, H2)
            .DrawRectangle(Me.C.Find("OLys").ToPen, (B2 - S2X) + 2, 2, S2X - 4, H2 - 4)
            .DrawRectangle(Pens.Black, (B2 - S2X) + 1, 1, S2X - 2, H2 - 2)
            .DrawString(Me.OnText, Me.Font, Me.C.Find("Skygge").ToBrush, (B2 - S2X) + 5, (Me.Height / 2) - (S1.Height / 2))

            'Det blanke laget over knappene
            If ss1 = True Then
                ' Hover layer over the left button. The label is drawn again on top so the fill
                ' does not hide it.
                .FillRectangle(Me.C.Find("SemiOSel").ToBrush, 2, 2, S1X - 3, H2 - 3)
                .DrawString(Me.OffText, Me.Font, Me.C.Find("OSkygge").ToBrush, 5, (Me.Height / 2) - (S1.Height / 2))
            End If

            If ss2 = True Then
                .FillRectangle(Me.C.Find("SemiOSel").ToBrush, B2 - S2X + 2, 2, S2X - 3, H2 - 3)
                .DrawString(Me.OnText, Me.Font, Me.C.Find("OSkygge").ToBrush, (B2 - S2X) + 5, (Me.Height / 2) - (S1.Height / 2))
            End If


            ' Formel for prosent
            Dim Prosent_OSel As Integer = (Me.Value - Me.Minimum) * 100 / (Me.Maximum - Me.Minimum)

            'Selected y
            Try
                ' Prosent_OSel is the share of the range the value covers. For example, Minimum 0,
                ' Maximum 10 and Value 3 give 30, so the left button gets 70 and the right gets
                ' 30. Any exception while building or drawing either tint is swallowed, so the
                ' rest of the control still paints.
                Dim Tint As New SolidBrush(GdiMethods.FiksO(Me.C.Find("OSel").Value, 100 - Prosent_OSel))
                .FillRectangle(Tint, 2, 2, S1X - 3, H2 - 3)
                Tint.Dispose()
                .DrawString(Me.OffText, Me.Font, Me.C.Find("OSkygge").ToBrush, 5, (Me.Height / 2) - (S1.Height / 2))
            Catch
            End Try

            'Selected n
            Try
                Dim Tint As New SolidBrush(GdiMethods.FiksO(Me.C.Find("OSel").Value, Prosent_OSel))
                .FillRectangle(Tint, B2 - S2X + 2, 2, S2X - 3, H2 - 3)
                Tint.Dispose()
                .DrawString(Me.OnText, Me.Font, Me.C.Find("OSkygge").ToBrush, (B2 - S2X) + 5, (Me.Height / 2) - (S1.Height / 2))
            Catch
            End Try

            Dim H As Integer = H2 / 2
            ' X of the short vertical mark drawn across the track near its middle.
            Dim HPos As Integer = ((B2 - (S2.Width + Spacing) + (S1.Width + Spacing)) / 2)
            Dim bar As Integer = H / 2

            'Line
            .DrawLine(Pens.Black, S1X + Spacing, H, B2 - S2X - Spacing, H)
            .DrawLine(Me.C.Find("OLys").ToPen, S1X + Spacing, H + 1, B2 - S2X - Spacing, H + 1)
            .DrawLine(Pens.Black, HPos, H - bar, HPos, H + bar)

            'Slider
            'Boundaries
            If Me.SliderPos < S1X + Spacing Then
                ' Clamp example: Width 200 with both labels 20 pixels wide gives S1X = S2X = 30
                ' and B2 = 199. SliderPos is then kept between 35 and 199 - 30 - 5 - 10 + 1 = 155,
                ' and that 120-pixel span is exactly the b2 used by OppdaterValue.
                Me.SliderPos = S1X + Spacing
            ElseIf Me.SliderPos > B2 - S2X - Spacing - Me.SliderW + 1 Then
                Me.SliderPos = B2 - S2X - Spacing - Me.SliderW + 1
            End If

            .FillRectangle(Me.C.Find("BgMørk").ToBrush, Me.SliderPos, 0, SliderW, H2)
            .DrawRectangle(Me.C.Find("OLys").ToPen, Me.SliderPos, 0, SliderW, H2)
            .DrawRectangle(Me.C.Find("OLys").ToPen, Me.SliderPos + 2, 2, SliderW - 4, H2 - 4)
            .DrawRectangle(Pens.Black, Me.SliderPos + 1, 1, SliderW - 2, H2 - 2)

            If Me.ss3 = True Then
                .FillRectangle(Me.C.Find("SemiOSel").ToBrush, Me.SliderPos + 2, 2, SliderW - 3, H2 - 3)
            End If

            ' Drawn last, so the drag fill covers the hover fill.
            If SliderSel = True Then
                .FillRectangle(Me.C.Find("OSel").ToBrush, Me.SliderPos + 2, 2, SliderW - 3, H2 - 3)
            End If

        End With

        MyBase.OnPaint(e)

    End Sub

    ''' <summary>
    ''' Raising Minimum pulls Value up with it, which can raise ValueChanged.
    ''' </summary>
    Public Property Minimum() As Integer
        Get
            Return _Minimum
        End Get
        Set(ByVal v As Integer)
            _Minimum = v
            If Me.Value < Me.Minimum Then Me.Value = Me.Minimum
            Invalidate()
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal v As Integer)
            _Maximum = v
            If Me.Value > Me.Maximum Then Me.Value = Me.Maximum
            Invalidate()
        End Set
    End Property

    Public Property OnText() As String
        Get
            Return _OnText
        End Get
        Set(ByVal v As String)
            _OnText = v
            Invalidate()
        End Set
    End Property

    Public Property OffText() As String
        Get
            Return _OffText
        End Get
        Set(ByVal v As String)
            _OffText = v
            Invalidate()
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal v As Integer)
            ' Setting the same value returns early, so ValueChanged only fires on a real change
            ' and no repaint is made.
            If v = _Value Then Exit Property
            _Value = v
            Invalidate()
            RaiseEvent ValueChanged()
        End Set
    End Property

    ''' <summary>
    ''' Centres the thumb on the click point. A click on either end button puts SliderPos outside
    ''' the track, so OppdaterValue clamps the value to Minimum or Maximum. The click that ends a
    ''' thumb drag comes before MouseUp and leaves the thumb where the drag put it.
    ''' </summary>
    Private Sub TrackBar_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles MyBase.MouseClick
        If SliderSel Then Exit Sub
        Me.SliderPos = e.X - Me.SliderW / 2
        OppdaterValue()
        Invalidate()

    End Sub

    ''' <summary>
    ''' A drag only starts when the press lands on the thumb, as ss3 recorded on the last mouse
    ''' move.
    ''' </summary>
    Private Sub TrackBar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles MyBase.MouseDown
        If ss3 = False Then
            Exit Sub
        End If
        SliderSel = True
        Tmr.Start()
    End Sub

    Private Sub TrackBar_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.MouseLeave
        ' Coordinates (-1, -1) lie outside every hit zone, so all three hover states are cleared
        ' when the pointer leaves.
        TrackBar_MouseMove(e, New MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, -1, -1, 0))
    End Sub


    Private Sub TrackBar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles MyBase.MouseMove

        KjekkSS1(e)
        KjekkSS2(e)
        KjekkSS3(e)

    End Sub

    Private Sub TrackBar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) _
       Handles MyBase.MouseUp
        ' Only ends a drag that MouseDown started. Clearing gammelW makes the next drag begin by
        ' recording a position instead of jumping.
        If Tmr.Enabled = False Then
            Exit Sub
        End If
        SliderSel = False
        Tmr.Stop()
        Invalidate(New Rectangle(S1.Width + Spacing, 0, Width - S2.Width - Spacing, Height))
        gammelW = 0
    End Sub


    ''' <summary>
    ''' Moves the thumb by the change in X since the previous tick rather than to the pointer
    ''' itself. This keeps the grab point on the thumb, and any fixed offset in the given
    ''' coordinates cancels out.
    ''' </summary>
    Public Sub FlyttSlider(ByVal e As MouseEventArgs)
        If gammelW = 0 Then

        Else
            Me.SliderPos += (e.X - gammelW)
        End If
        OppdaterValue()

        Invalidate(New Rectangle(S1.Width + Spacing, 0, Width - S2.Width - Spacing, Height))
        gammelW = e.X

    End Sub

    ''' <summary>
    ''' Maps SliderPos back onto Minimum..Maximum using the text sizes from the last paint. With the
    ''' numbers from the OnPaint clamp, SliderPos 95 gives (95 - 35) * 100 / 120 = 50 percent. With
    ''' Minimum 0 and Maximum 10 each unit is 10 percent, so the value is 50 / 10 + 0 = 5.
    ''' </summary>
    Public Sub OppdaterValue()

        Dim B As Integer = Me.Width
        Dim S1X As Integer = S1.Width + 10
        Dim S2X As Integer = S2.Width + 10

        ' Distance the thumb's left edge can travel: the width minus both buttons, both spacings
        ' and the thumb.
        Dim b2 As Integer = B - S1X - Spacing - S2X - Spacing - Me.SliderW

        'Hacking the Value
        Dim NewValue As Decimal = ((((Me.SliderPos - (S1X + Spacing)) * 100) / b2))
        Dim PercentPerStep As Decimal = 100 / (Me.Maximum - Me.Minimum)
        NewValue /= PercentPerStep
        NewValue += Me.Minimum

        'Dette var ny: Godtar ikke usynlige verdier.
        If NewValue < Me.Minimum Then
            ' Positions outside the track, such as clicks on an end button, map past the limits,
            ' so the result is clamped here.
            NewValue = Me.Minimum
        ElseIf NewValue > Me.Maximum Then
            NewValue = Me.Maximum
        End If
        ' Convert.ToInt32 on a Decimal rounds to the nearest whole number, with halves going to
        ' the even one; for example, 2.5 becomes 2.
        Me.Value = Convert.ToInt32(NewValue)
        Invalidate()
    End Sub

    Private Sub Tmr_Tick() Handles Tmr.Tick
        ' Turns the screen cursor position into coordinates relative to the form and the control.
        ' FlyttSlider only uses the change between ticks.
        Dim P As Point = MousePosition - FindForm.Location - Me.Location
        FlyttSlider(New MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, P.X, P.Y, 0))
    End Sub

#End Region

End Class
