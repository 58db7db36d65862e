Public Class CustomForm
    ''' <summary>
    ''' Elements are painted in list order, so later entries appear on top of earlier ones. A click
    ''' goes to every visible element under the pointer, not just the topmost one.
    ''' </summary>
    Public GdiControls As New List(Of GdiControl)

    Property C As PigmentList
    Dim B As Bitmap
    Dim G As Graphics

    ''' <summary>
    ''' Handlers receive a Graphics on the off-screen bitmap after it is cleared and before the
    ''' elements are drawn, so anything they draw ends up beneath the elements.
    ''' </summary>
    Event UpdateGrapics(ByRef G As Graphics)
    Sub New()
        InitializeComponent()
        MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
        MyBase.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' Opaque and AllPaintingInWmPaint skip the background erase, so OnPaint must fill the
        ' whole surface itself. It does this by clearing the bitmap to BackColor.
        MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.Opaque, True)
        MyBase.Text = Me.Name
        MyBase.ShowIcon = False
        MyBase.Size = New Size(400, 400)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' A fresh full-size bitmap is built on every paint and blitted in one step at the end, so
        ' the form never shows a half-drawn frame.
        B = New Bitmap(Me.Width, Me.Height)
        G = Graphics.FromImage(B)
        G.Clear(Me.BackColor)
        Dim s As Graphics = Graphics.FromImage(B)
        RaiseEvent UpdateGrapics(s)
        s.Dispose()
        With G
            .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            For Each ctl As GdiControl In GdiControls 'b graphics'
                If Not ctl.Visible Then Continue For
                Dim Img As Bitmap = ctl.DrawImage
                .DrawImage(Img, ctl.Location)
                Img.Dispose()
            Next
        End With
        e.Graphics.DrawImage(B, 0, 0)
        G.Dispose()
        B.Dispose()

        MyBase.OnPaint(e)
    End Sub
    Private Sub Skin_Click() Handles Me.Click
        Try
            ' Subtracting the form's screen location from the screen cursor position gives an
            ' offset from the form's top-left corner. With no border, this matches client
            ' coordinates. Any exception here is silently ignored.
            Dim P As Point = MousePosition - FindForm.Location 'location of the mouse relative to the form position'
            For Each C As GdiControl In GdiControls
                If C.GetRectangle.IntersectsWith(New Rectangle(P.X, P.Y, 1, 1)) AndAlso C.Visible Then : C.Raise(GdiControl.Events.Click) : End If
            Next
        Catch : End Try
    End Sub

#Region " Borderless Control "
    ''' <summary>
    ''' The numeric values are the Win32 hit-test codes HTLEFT (10) through HTBOTTOMRIGHT (17).
    ''' OnMouseDown passes them straight to the system as the hit-test argument.
    ''' </summary>
    Public Enum Direction
        NONE
        LEFT = 10
        RIGHT = 11
        TOP = 12
        TOPLEFT = 13
        TOPRIGHT = 14
        BOTTOM = 15
        BOTTOMLEFT = 16
        BOTTOMRIGHT = 17
    End Enum
    Public Property Resizeable As Boolean = True
    ''' <summary>
    ''' ResizeWidth is the width in pixels of the band along each edge that starts a resize.
    ''' HeaderHeigth is the height of the drag strip.
    ''' </summary>
    Public Property ResizeWidth As Integer = 7
    Public Property HeaderHeigth As Integer = 35
    Dim Current As Direction

    ''' <summary>
    ''' Corners are tested before edges, so a point inside two bands counts as a corner. For
    ''' example, with Width 400 and ResizeWidth 7, the point (395, 3) has X &gt; 393 and Y &lt; 7,
    ''' which gives TOPRIGHT.
    ''' </summary>
    Public Sub SetCurrent()
        Dim Mouse = PointToClient(MousePosition)

        If Mouse.X < ResizeWidth And Mouse.Y < ResizeWidth Then
            Current = Direction.TOPLEFT
            Cursor = Cursors.SizeNWSE
        ElseIf Mouse.X < ResizeWidth And Mouse.Y > Height - ResizeWidth Then
            Current = Direction.BOTTOMLEFT
            Cursor = Cursors.SizeNESW
        ElseIf Mouse.X > Width - ResizeWidth And Mouse.Y > Height - ResizeWidth Then
            Current = Direction.BOTTOMRIGHT
            Cursor = Cursors.SizeNWSE
        ElseIf Mouse.X > Width - ResizeWidth And Mouse.Y < ResizeWidth Then
            Current = Direction.TOPRIGHT
            Cursor = Cursors.SizeNESW
        ElseIf Mouse.X < ResizeWidth Then
            Current = Direction.LEFT
            Cursor = Cursors.SizeWE
        ElseIf Mouse.X > Width - ResizeWidth Then
            Current = Direction.RIGHT
            Cursor = Cursors.SizeWE
        ElseIf Mouse.Y < ResizeWidth Then
            Current = Direction.TOP
            Cursor = Cursors.SizeNS
        ElseIf Mouse.Y > Height - ResizeWidth Then
            Current = Direction.BOTTOM
            Cursor = Cursors.SizeNS
        Else
            Current = Direction.NONE
            Cursor = Cursors.Default
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' While maximized, left presses neither reach the elements nor start a move or resize.
            If WindowState = FormWindowState.Maximized Then Return

            Dim handled As Boolean = False
            For Each C As GdiControl In GdiControls
                If C.GetRectangle.IntersectsWith(New Rectangle(e.X, e.Y, 1, 1)) AndAlso C.Visible Then : C.Raise(GdiControl.Events.MouseDown) : handled = True
                End If
            Next
                If handled Then : Exit Sub : End If 'eğer controlun üstündeyse

            ' Dragging is only tested once no element has claimed the press, so elements inside
            ' the header stay clickable.
            If Drag.Contains(e.Location) Then
                Capture = False
                ' &HA1 is WM_NCLBUTTONDOWN, and wParam 2 is HTCAPTION, so the system runs its own
                ' window-move loop as if the title bar had been pressed. Releasing Capture first
                ' lets that loop receive the mouse.
                DefWndProc(Message.Create(Handle, &HA1, New IntPtr(2), IntPtr.Zero))

            ElseIf Not Current = Direction.NONE And _Resizeable Then
                Capture = False
                DefWndProc(Message.Create(Handle, &HA1, New IntPtr(Current), IntPtr.Zero))
            End If
        End If
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        For Each ctl As GdiControl In GdiControls
            ' Every element that is not visible under the pointer gets SetOutside on each move,
            ' whether or not the pointer was over it before.
            If ctl.GetRectangle.IntersectsWith(New Rectangle(e.X, e.Y, 1, 1)) AndAlso ctl.Visible Then : ctl.Raise(GdiControl.Events.MouseMove)
            Else : ctl.SetOutside() : End If
        Next
        ' When resizing is off, the cursor and Current are left as they were last set. Current
        ' starts as NONE.
        If _Resizeable Then : SetCurrent() : End If
        MyBase.OnMouseMove(e)
    End Sub

    Private ReadOnly Property Drag() As Rectangle
        Get
            ' The strip is inset by ResizeWidth on the left, right and top, so it never overlaps
            ' those resize bands. With the defaults and Width 400, it is Rectangle(7, 7, 386, 35).
            Return New Rectangle(ResizeWidth, ResizeWidth, Width - (ResizeWidth * 2), HeaderHeigth)
        End Get
    End Property
#End Region

#Region " AnimateWindow "
    <Flags()>
    Public Enum AnimateWindowFlags As Integer
        ''' <summary>
        ''' Makes window seem to collapse from left to right.
        ''' </summary>
        AW_HOR_POSITIVE = &H1

        ''' <summary>
        ''' Makes window seem to collapse from right to left.
        ''' </summary>
        AW_HOR_NEGATIVE = &H2

        ''' <summary>
        ''' Makes window seem to roll down.
        ''' </summary>
        AW_VER_POSITIVE = &H4

        ''' <summary>
        ''' Makes window seem to roll up.
        ''' </summary>
        AW_VER_NEGATIVE = &H8

        ''' <summary>
        ''' Makes window seem to collapse or expand from the center.
        ''' </summary>
        AW_CENTER = &H10

        ''' <summary>
        ''' Hides the window (by default the window is activated.).
        ''' </summary>
        AW_HIDE = &H10000

        ''' <summary>
        ''' Activates the window (this flag should not be specified when AW_HIDE is specified).
        ''' </summary>
        AW_ACTIVATE = &H20000

        ''' <summary>
        ''' Makes window seem to slide from top to bottom or vice versa.
        ''' </summary>
        AW_SLIDE = &H40000

        ''' <summary>
        ''' Makes window seem to fade in or out.
        ''' </summary>
        AW_BLEND = &H80000
    End Enum

    ''' <summary>
    ''' The returned Boolean is ignored by every caller below.
    ''' </summary>
    Private Declare Auto Function AnimateWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal time As Integer, ByVal flags As AnimateWindowFlags) As Boolean

    ''' <summary>
    ''' The int argument is the animation length in milliseconds. AW_HIDE combined with AW_CENTER
    ''' collapses the window toward its center.
    ''' </summary>
    Public Sub CenterHide(Optional ByVal int As Integer = 200)
        AnimateWindow(Me.Handle, int, AnimateWindowFlags.AW_HIDE Or AnimateWindowFlags.AW_CENTER)
    End Sub
    Public Sub BlendHide(Optional ByVal int As Integer = 200)
        AnimateWindow(Me.Handle, int, AnimateWindowFlags.AW_HIDE Or AnimateWindowFlags.AW_BLEND)
    End Sub
    ''' <summary>
    ''' AW_ACTIVATE shows and activates the window while it expands from its center. The Blend
    ''' variants use AW_BLEND to fade instead.
    ''' </summary>
    Public Sub CenterShow(Optional ByVal int As Integer = 200)
        AnimateWindow(Me.Handle, int, AnimateWindowFlags.AW_ACTIVATE Or AnimateWindowFlags.AW_CENTER)
    End Sub
    Public Sub BlendShow(Optional ByVal int As Integer = 200)
        AnimateWindow(Me.Handle, int, AnimateWindowFlags.AW_ACTIVATE Or AnimateWindowFlags.AW_BLEND)
    End Sub
#End Region

End Class
