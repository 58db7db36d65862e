Imports System.Drawing.Drawing2D
''' <summary>
''' Dark form whose title bar, icon, text and three caption buttons are all painted here; the base
''' class supplies the header height, resize border, GdiControls list and the fade routines called
''' below.
''' </summary>
Public Class BlackCapForm2 : Inherits CustomForm


#Region " Essential Code -- Don't Mess with this Dewd"

    '[ Buttons ]------------------------------------
    Private WithEvents CloseBtn As New GdiControl()
    Private WithEvents MinimizeBtn As New GdiControl()
    Private WithEvents MaximizeBtn As New GdiControl()

    ''' <summary>
    ''' Used both as each button's width and as the header height, so the buttons always fit the
    ''' title bar.
    ''' </summary>
    Private Const ButtonWidth As Integer = 30
#End Region


    '[ Constructor ]-----------------------------------------------------------------------
    Public Sub New()
        ' The pigment list must be built before Font, ForeColor and BackColor read "Tekst" and
        ' "Bg" from it; moving InitializePigments below those lines would make the lookups run on
        ' an empty list.
        MyBase.new()
        ' The border stays 10 until FormBorderStyle is assigned, which switches it to 7 or 3.
        ResizeWidth = 10
        HeaderHeigth = ButtonWidth

        SetPadding()
        InitializePigments()
        Me.Font = New Font("Verdana", 10, FontStyle.Bold)
        Me.ForeColor = C.Find("Tekst").Value
        Me.BackColor = C.Find("Bg").Value

        GdiControls.AddRange(New GdiControl() {CloseBtn, MaximizeBtn, MinimizeBtn})
        ' Lays out the buttons once now, since no Resize event has fired yet to do it.
        MoveButtons()
    End Sub

    '[ Init ]------------------------------------------------------------------------------
    Private Sub InitializePigments()
        ' Colours are looked up by these names throughout the painting code, so renaming one here
        ' means renaming every Find call that uses it; the four-number entries carry an alpha
        ' value first.
        C = New PigmentList(New Pigment() {New Pigment("Bg", 37, 39, 45), _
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
    ''' Hidden buttons are skipped without taking a slot, so the visible ones close up from the
    ''' right edge.
    ''' </summary>
    Private Sub MoveButtons() Handles Me.Resize
        ' This' just flytter koffortene...
        Dim I As Integer = 0
        For Each FC As GdiControl In GdiControls
            If Not FC.Visible Then Continue For
            ' Height is two thirds of the header; with HeaderHeigth 30 that is 30 - 10 = 20.
            FC.Size = New Size(ButtonWidth, CInt(HeaderHeigth - HeaderHeigth / 3))
            ' The step is 29 against a width of 30, so neighbours overlap by one pixel and share
            ' an edge. For Width 400 and ResizeWidth 10, slot 0 lands at x = 361 and slot 1 at x =
            ' 332; y is CInt(30 / 5) = 6.
            FC.Location = New Point(Width - ResizeWidth - 29 * (I + 1), CInt(HeaderHeigth / 5))

            I += 1
        Next
    End Sub


    Private _ExtraText As String = ""
    Public Property ExtraText() As String
        Get
            Return _ExtraText
        End Get
        Set(ByVal value As String)
            _ExtraText = value
            ' Repaints so the subtitle under the title appears or disappears immediately.
            Me.Invalidate()
        End Set
    End Property


    Private Sub Form_UpdateGrapics(ByRef G As Graphics) Handles Me.UpdateGrapics

        Dim W = Me.Width - 1, H = Me.Height - 1

        With G
            .FillRectangle(New SolidBrush(C.Find("BgMørk").Value), 0, 0, W, H)
            ' The header gradient runs from "OLys" at the top edge to "BgMørk" at HeaderHeigth +
            ' 1.
            .FillRectangle(New System.Drawing.Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, HeaderHeigth + 1), C.Find("OLys").Value, C.Find("BgMørk").Value), 0, 0, W, HeaderHeigth + 1)
            .DrawRectangle(Pens.Black, 0, 0, W, H)

            ' When maximized, the inner panel is drawn with no side or bottom margin, so it fills
            ' the window.
            Dim ResWidth As Integer = If(Me.WindowState <> System.Windows.Forms.FormWindowState.Maximized, Me.ResizeWidth, 0)

            ' Inner body starts just under the header and is inset by ResWidth on the left, right
            ' and bottom, leaving the darker strip that serves as the resize border.
            .FillRectangle(New SolidBrush(Me.BackColor), ResWidth, HeaderHeigth + 1, W - ResWidth * 2, H - (HeaderHeigth + 1) - ResWidth)
            .DrawRectangle(Pens.Black, ResWidth, HeaderHeigth + 1, W - ResWidth * 2, H - (HeaderHeigth + 1) - ResWidth)
            .DrawRectangle(C.Find("OLys").ToPen(1), ResWidth - 1, HeaderHeigth, W - ResWidth * 2 + 2, H - (HeaderHeigth + 1) - ResWidth + 2)
            .DrawRectangle(C.Find("SemiOLys").ToPen(1), 1, 1, W - 2, H - 2)
            ' Subtitle font is 3 points smaller than the title; with the default 10 pt Verdana
            ' that gives 7 pt.
            Dim NewFont As New Font(Me.Font.FontFamily, Me.Font.Size - 3, Me.Font.Style)
            '  [ ( FRAME )----------------------------  ]
            Dim Size As SizeF = .MeasureString(Me.Text, Me.Font)
            Dim Size2 As SizeF = .MeasureString(Me.ExtraText, NewFont)
            ' An empty, blank or Nothing ExtraText selects the single-line layout. There the title
            ' is centred vertically, with a black copy drawn one pixel right and one down as a
            ' shadow. For a measured height of 16, the shadow lands at y = 10 and the text at y =
            ' 9.
            If String.IsNullOrWhiteSpace(ExtraText) Then
                .DrawString(Me.Text, Me.Font, Brushes.Black, CInt(W / 2 - Size.Width / 2) + 1, CInt((HeaderHeigth / 2) - Size.Height / 2) + 3)
                .DrawString(Me.Text, Me.Font, New SolidBrush(Me.ForeColor), CInt(W / 2 - Size.Width / 2), CInt(HeaderHeigth / 2 - Size.Height / 2) + 2)
            Else
                ' With a subtitle, the title moves to the top of the header. For a measured height
                ' of 16 and a 7 pt subtitle font, y = CInt(30/7 - 16/7) = 2 for the shadow and 1
                ' for the text.
                .DrawString(Me.Text, Me.Font, Brushes.Black, CInt(W / 2 - Size.Width / 2) + 1, CInt((HeaderHeigth / NewFont.Size) - Size.Height / NewFont.Size))
                .DrawString(Me.Text, Me.Font, New SolidBrush(Me.ForeColor), CInt(W / 2 - Size.Width / 2), CInt((HeaderHeigth / NewFont.Size) - Size.Height / NewFont.Size) - 1)
                ' The subtitle sits against the bottom of the header. For a measured height of 12,
                ' its shadow lands at y = 17 and the text at y = 16. It is drawn in ForeColor
                ' passed through LysneFarge with 20.
                .DrawString(Me.ExtraText, NewFont, Brushes.Black, CInt(W / 2 - Size2.Width / 2) + 1, CInt(HeaderHeigth - Size2.Height) - 1)
                .DrawString(Me.ExtraText, NewFont, New SolidBrush(GdiMethods.LysneFarge(Me.ForeColor, 20)), CInt(W / 2 - Size2.Width / 2), CInt(HeaderHeigth - Size2.Height) - 2)
            End If
            NewFont.Dispose()
            Dim Ico As Bitmap = If(Me.ShowIcon, Icon.ToBitmap, Nothing)
            If Not Ico Is Nothing Then
                ' The icon is always drawn at 26 by 26 in the top-left corner, whatever the icon's
                ' own size.
                .DrawImage(Ico, 5, 3, 26, 26)
                Ico.Dispose()
            End If

        End With
    End Sub

    Private Sub StartAnime() Handles Me.Load
        BlendShow(200)
    End Sub
    Private Sub OpenedAnimation() Handles Me.Activated
        ' Only a minimized window gets this treatment. The state is set to Normal while the form
        ' is hidden, so CenterShow(200) runs before the form is shown again.
        If Me.WindowState = Windows.Forms.FormWindowState.Minimized Then
            Me.WindowState = Windows.Forms.FormWindowState.Normal
            Me.Hide()
            CenterShow(200)
            Me.Show()
        End If
    End Sub
    Private Sub Skin_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' The title is painted by this class rather than by Windows, so a text change needs an
        ' explicit repaint.
        Me.Invalidate()
    End Sub

#Region "Buttons"
    ' [[[ Close Btn ]]] --------------------------------------------
    Private Sub CloseBtn_Click() Handles CloseBtn.Click
        ' With ControlBox off, the click is ignored and the paint handler draws the button dimmed.
        If Not Me.ControlBox Then Exit Sub
        ' BlendHide runs before Close so it plays while the form is still open.
        Me.BlendHide(200)
        Me.Close()
    End Sub
    Public Sub CloseBtn_Invalidate() Handles CloseBtn.MouseLeave, CloseBtn.MouseEnter
        ' Repaints on enter and leave because the paint handler reads MouseInside to draw the
        ' hover fill.
        Me.CloseBtn.Invalidate(Me)
    End Sub
    Private Sub CloseBtn_Paint(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer) Handles CloseBtn.Paint
        With G
            .FillRectangle(C.Find("BgMørk").ToBrush, 0, 0, W, H)
            .DrawRectangle(C.Find("OLys").ToPen(1), 0, 0, W - 1, H - 1)
            .DrawRectangle(Pens.Black, 1, 1, W - 3, H - 3)
            Dim Size As Drawing.SizeF = .MeasureString("x", Me.Font)
            ' Four "OLys" copies, offset one pixel left, right, up and down, form an outline. The
            ' "Skygge" copy drawn last at the centre stays on top of the hover or disabled
            ' overlay.
            .DrawString("x", Me.Font, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2) + 1, CInt(H / 2 - Size.Height / 2))
            .DrawString("x", Me.Font, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2) - 1, CInt(H / 2 - Size.Height / 2))
            .DrawString("x", Me.Font, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2), CInt(H / 2 - Size.Height / 2) + 1)
            .DrawString("x", Me.Font, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2), CInt(H / 2 - Size.Height / 2) - 1)
            ' Hover highlight appears only while the button is enabled. A disabled button instead
            ' gets a 100-alpha black wash over everything but its outer frame.
            If CloseBtn.MouseInside AndAlso Me.ControlBox Then .FillRectangle(C.Find("OSel").ToBrush, 2, 2, W - 4, H - 4)
            If Not Me.ControlBox Then .FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), 1, 1, W - 2, H - 2)
            .DrawString("x", Me.Font, C.Find("Skygge").ToBrush, CInt(W / 2 - Size.Width / 2), CInt(H / 2 - Size.Height / 2))
        End With
    End Sub

    ' [[[ Minimize Btn ]]] --------------------------------------------
    Private Sub MinimizeBtn_Click() Handles MinimizeBtn.Click
        ' Same gate as the close button, using MinimizeBox. CenterHide runs before the state
        ' changes to Minimized.
        If Not Me.MinimizeBox Then Exit Sub
        Me.CenterHide(200)
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
    End Sub
    Public Sub MinimizeBtn_Invalidate() Handles MinimizeBtn.MouseLeave, MinimizeBtn.MouseEnter
        Me.MinimizeBtn.Invalidate(Me)
    End Sub
    Private Sub MinimizeBtn_Paint(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer) Handles MinimizeBtn.Paint
        With G
            .FillRectangle(C.Find("BgMørk").ToBrush, 0, 0, W, H)
            .DrawRectangle(C.Find("OLys").ToPen(1), 0, 0, W - 1, H - 1)
            .DrawRectangle(Pens.Black, 1, 1, W - 3, H - 3)
            ' Same outline-then-centre drawing as the close glyph, using a Webdings font at the
            ' form's font size and pinned to the top edge (y offsets -1, 0, 1) instead of centred
            ' vertically.
            Dim WebFonts As New Font("Webdings", Me.Font.Size)
            Dim Size As Drawing.SizeF = .MeasureString("0", WebFonts)
            .DrawString("0", WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2) + 1, 0)
            .DrawString("0", WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2) - 1, 0)
            .DrawString("0", WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2), 1)
            .DrawString("0", WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2), -1)
            If MinimizeBtn.MouseInside AndAlso MinimizeBox Then .FillRectangle(C.Find("OSel").ToBrush, 2, 2, W - 4, H - 4)
            If Not MinimizeBox Then .FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), 1, 1, W - 2, H - 2)
            .DrawString("0", WebFonts, C.Find("Skygge").ToBrush, CInt(W / 2 - Size.Width / 2), 0)
            WebFonts.Dispose()
        End With
    End Sub


    ' [[[ Maximize Btn ]]] --------------------------------------------

    Public Sub MaximizeBtn_Invalidate() Handles MaximizeBtn.MouseLeave, MaximizeBtn.MouseEnter
        Me.MaximizeBtn.Invalidate(Me)
    End Sub
    Private Sub MaximizeBtn_Click() Handles MaximizeBtn.Click
        ' Toggles between Maximized and Normal. The resulting resize relays the buttons through
        ' MoveButtons.
        If Not Me.MaximizeBox Then Exit Sub
        If Me.WindowState = System.Windows.Forms.FormWindowState.Maximized Then
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Else
            Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        End If
    End Sub

    Private Sub MaximizeBtn_Paint(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer) Handles MaximizeBtn.Paint
        With G
            .FillRectangle(C.Find("BgMørk").ToBrush, 0, 0, W, H)
            .DrawRectangle(C.Find("OLys").ToPen(1), 0, 0, W - 1, H - 1)
            .DrawRectangle(Pens.Black, 1, 1, W - 3, H - 3)
            Dim WebFonts As New Font("Webdings", Me.Font.Size)
            Dim StrX As String = ""
            ' The glyph depends on the current state, so this button must be repainted after every
            ' window-state change.
            If Me.WindowState = Windows.Forms.FormWindowState.Maximized Then
                StrX = "1"
            Else
                StrX = "2"
            End If

            ' Width is measured on "0" rather than StrX, so both states share the same horizontal
            ' position as the minimize glyph.
            Dim Size As Drawing.SizeF = .MeasureString("0", WebFonts)
            .DrawString(StrX, WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2) + 1, 0)
            .DrawString(StrX, WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2) - 1, 0)
            .DrawString(StrX, WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2), 1)
            .DrawString(StrX, WebFonts, C.Find("OLys").ToBrush, CInt(W / 2 - Size.Width / 2), -1)
            If MaximizeBtn.MouseInside AndAlso MaximizeBox Then .FillRectangle(C.Find("OSel").ToBrush, 2, 2, W - 4, H - 4)
            If Not MaximizeBox Then .FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), 1, 1, W - 2, H - 2)
            .DrawString(StrX, WebFonts, C.Find("Skygge").ToBrush, CInt(W / 2 - Size.Width / 2), 0)
            WebFonts.Dispose()
        End With

    End Sub

#End Region

    Public Property CloseButtonVisible() As Boolean
        Get
            Return CloseBtn.Visible
        End Get
        Set(ByVal value As Boolean)
            CloseBtn.Visible = value
            ' Each visibility setter relays the remaining buttons so no gap is left where a hidden
            ' one was.
            MoveButtons()
            Me.Invalidate()
        End Set
    End Property

    Public Property MinimizeButtonVisible() As Boolean
        Get
            Return MinimizeBtn.Visible
        End Get
        Set(ByVal value As Boolean)
            MinimizeBtn.Visible = value
            MoveButtons()
            Me.Invalidate()
        End Set
    End Property

    Public Property MaximizeButtonVisible() As Boolean
        Get
            Return MaximizeBtn.Visible
        End Get
        Set(ByVal value As Boolean)
            MaximizeBtn.Visible = value
            MoveButtons()
            Me.Invalidate()
        End Set
    End Property


    '[ Skin ]-------------------------------------------------------------------
    Private Fbs As Windows.Forms.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
    ''' <summary>
    ''' The setter only records the value in Fbs and adjusts this class's border width, resize flag
    ''' and button visibility. Styles other than the three handled leave all of that unchanged, but
    ''' still relay and repaint.
    ''' </summary>
    Public Property FormBorderStyle() As Windows.Forms.FormBorderStyle
        Get
            Return Fbs
        End Get
        Set(ByVal value As Windows.Forms.FormBorderStyle)
            Me.Fbs = value
            Select Case value
                Case Windows.Forms.FormBorderStyle.Sizable
                    Me.ResizeWidth = 7
                    Me.HeaderHeigth = ButtonWidth
                    Me.Resizeable = True
                    ' Visibility is set on the buttons directly instead of through the visibility
                    ' properties, so the layout happens only once, after the Select.
                    Me.MaximizeBtn.Visible = True
                    Me.MinimizeBtn.Visible = True
                    Me.CloseBtn.Visible = True
                Case Windows.Forms.FormBorderStyle.FixedToolWindow
                    Me.ResizeWidth = 3
                    Me.HeaderHeigth = ButtonWidth
                    Me.Resizeable = False
                    Me.MaximizeBtn.Visible = False
                    Me.MinimizeBtn.Visible = False
                    Me.CloseBtn.Visible = True
                Case Windows.Forms.FormBorderStyle.FixedSingle
                    Me.ResizeWidth = 7
                    Me.HeaderHeigth = ButtonWidth
                    Me.Resizeable = False
                    Me.MaximizeBtn.Visible = True
                    Me.MinimizeBtn.Visible = True
                    Me.CloseBtn.Visible = True
                Case Else

            End Select
            MoveButtons()
            Me.Invalidate()
            ' Must follow the new ResizeWidth so child controls are inset by the new border width.
            SetPadding()
        End Set
    End Property


    Private Sub SetPadding()
        ' Child controls are kept clear of the border and header. With ResizeWidth 7 and
        ' HeaderHeigth 30 this gives left 8, top 32, right 8 and bottom 8.
        Me.Padding = New System.Windows.Forms.Padding(Me.ResizeWidth + 1, Me.HeaderHeigth + 2, Me.ResizeWidth + 1, Me.ResizeWidth + 1)
    End Sub

End Class
