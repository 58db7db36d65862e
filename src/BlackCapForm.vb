''' <summary>
''' Draws all of its own window chrome in the UpdateGrapics handler. The three title-bar buttons are
''' GdiControl objects that paint themselves through their Paint events, and they are rebuilt on
''' every resize.
''' </summary>
Public Class BlackCapForm
    Inherits CustomForm

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below stay attached: each new instance assigned
    ''' in CreateButtons takes over the Click, Paint and mouse handlers from the old one.
    ''' </summary>
    Private WithEvents CloseBtn As GdiControl
    Private WithEvents MinimizeBtn As GdiControl
    Private WithEvents MaximizeBtn As GdiControl

#Region " Properties "


#End Region

#Region " SsKinControl "

    ''' <summary>
    ''' InitializePigments must run before ForeColor and BackColor, because both are looked up by
    ''' pigment name. The top padding of 33 equals HeaderHeigth 30 plus the separator lines drawn at
    ''' 30, 31 and 32, so child controls start just below them. The 2-pixel sides match the two
    ''' border rectangles at offsets 0 and 1.
    ''' </summary>
    Sub New()
        ResizeWidth = 2
        HeaderHeigth = 30
        Padding = New Padding(2, 33, 2, 2)
        InitializePigments()

        MyBase.Font = New Font("Verdana", 10, FontStyle.Bold)
        ForeColor = C.Find("Tekst").Value
        BackColor = C.Find("Bg").Value

        ' Called directly so the buttons exist before the first Resize event fires.
        CreateButtons()
    End Sub

    Private Sub InitializePigments()
        C = New PigmentList(New Pigment() _
        {New Pigment("Bg", 37, 39, 45), _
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

#Region " Animation "

    ''' <summary>
    ''' Runs on Load, so the fade-in plays once when the form first appears.
    ''' </summary>
    Private Sub StartAnime() Handles MyBase.Load
        BlendShow(200)
    End Sub

#Region " OpenedAnimation "

    ''' <summary>
    ''' Activated also fires when the window is restored from the taskbar. A form minimised by
    ''' MinimizeBtn_Click after its CenterHide is set back to Normal here, hidden, and brought back
    ''' through CenterShow before Show makes it visible.
    ''' </summary>
    Private Sub OpenedAnimation() Handles MyBase.Activated
        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
            Hide()
            Me.CenterShow(200)
            Show()
        End If
    End Sub

#End Region

#End Region

#Region " Metoder "

    ''' <summary>
    ''' Buttons are 30 by 20 at y 6, anchored to the right edge. For Width 400 they start at x 302
    ''' (minimise), 331 (maximise) and 360 (close), leaving a 10-pixel margin on the right.
    ''' </summary>
    Private Sub CreateButtons() Handles Me.Resize
        CloseBtn = New GdiControl(Width - 40, 6, 30, 20)
        MaximizeBtn = New GdiControl(Width - 69, 6, 30, 20)
        MinimizeBtn = New GdiControl(Width - 98, 6, 30, 20)

        ' Clearing first drops the instances from the previous resize, so the list always holds
        ' exactly these three.
        GdiControls.Clear()
        GdiControls.AddRange(New GdiControl() {CloseBtn, MinimizeBtn, MaximizeBtn})
    End Sub

    ''' <summary>
    ''' Layers are painted back to front: body, header band, stripes, separator lines, the two
    ''' borders, the title with its shadow, then the icon. Each layer covers the earlier ones where
    ''' they overlap.
    ''' </summary>
    Private Sub Form_UpdateGrapics(ByRef G As Graphics) Handles Me.UpdateGrapics
        Dim Wm1 As Integer = Width - 1
        Dim Hm1 As Integer = Height - 1
        With G
            ' The fill stops one pixel short of the right and bottom edges. The black border drawn
            ' afterwards covers that pixel.
            Dim Back As New SolidBrush(BackColor)
            .FillRectangle(Back, 0, 0, Wm1, Hm1)
            Back.Dispose()
            ' The header band is filled across the full Width to HeaderHeigth, and the stripes and
            ' separator lines are drawn over it.
            .FillRectangle(C.Find("BgMørk").ToBrush, 0, 0, Width, HeaderHeigth)
            ' Each stripe runs from (i, 0) down-left to (i - 30, 30), a 45-degree line every 8
            ' pixels. The loop runs to Width + HeaderHeigth so that lines starting past the right
            ' edge still reach into it. For Width 400, i = 424 draws from (424, 0) to (394, 30)
            ' and fills the header's bottom-right corner.
            For i As Integer = 0 To Width + HeaderHeigth Step 8
                .DrawLine(C.Find("Skygge").ToPen(2), i, 0, i - HeaderHeigth, HeaderHeigth)
            Next
            'Skygge i Headeren
            .DrawLine(C.Find("Lys").ToPen(1), 0, HeaderHeigth, Wm1, HeaderHeigth)
            'Lys fra venstre
            .DrawLine(C.Find("Lys").ToPen(1), 0, HeaderHeigth + 2, Wm1, HeaderHeigth + 2)
            'Skal give skyggeeffekt
            .DrawRectangle(Pens.Black, 0, 0, Wm1, Hm1)
            'Formkant
            .DrawRectangle(C.Find("Lys").ToPen(1), 1, 1, Wm1 - 2, Hm1 - 2)
            'Indre Lys
            .DrawLine(Pens.Black, 0, HeaderHeigth + 1, Wm1, HeaderHeigth + 1)
            'Til kanten
            Dim strSize As SizeF = .MeasureString(Text, Font)
            ' The shadow copy is drawn first, one pixel right and one pixel down from the coloured
            ' title. Example: Wm1 400, text 100 by 16 and header 30 give the title at (150, 9) and
            ' the shadow at (151, 10).
            .DrawString(Text, Font, Brushes.Black, Convert.ToInt32((Wm1 / 2) - (strSize.Width / 2)) + 1, Convert.ToInt32((HeaderHeigth / 2) - (strSize.Height / 2)) + 3)
            .DrawString(Text, Font, New SolidBrush(ForeColor), Convert.ToInt32((Wm1 / 2) - (strSize.Width / 2)), Convert.ToInt32((HeaderHeigth / 2) - (strSize.Height / 2)) + 2)
            'Teksten
            If ShowIcon Then
                ' The icon is scaled into a 26 by 26 box at (5, 3), which fits inside the 30-pixel
                ' header.
                Dim Ico As Bitmap = Icon.ToBitmap
                If Not Ico.Equals(Nothing) Then .DrawImage(Ico, 5, 3, 26, 26)
                Ico.Dispose()
            End If
        End With


    End Sub

    ''' <summary>
    ''' The title is centred on the form's width, so any text change needs a full repaint to redraw
    ''' it.
    ''' </summary>
    Private Sub Skin_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        Invalidate()
    End Sub

#Region " CloseBtn "

    ''' <summary>
    ''' Does nothing when ControlBox is off, matching the dimmed look drawn in CloseBtn_Paint. The
    ''' fade-out runs before Close.
    ''' </summary>
    Private Sub CloseBtn_Click() Handles CloseBtn.Click
        If ControlBox Then
            BlendHide(200)
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Repainting on both enter and leave lets the Paint handler switch the hover fill on and off
    ''' by reading MouseInside.
    ''' </summary>
    Sub CloseBtn_Invalidate() Handles CloseBtn.MouseEnter, CloseBtn.MouseLeave
        CloseBtn.Invalidate(Me)
    End Sub

    ''' <summary>
    ''' The x is drawn four times, shifted by one pixel left, right, up and down, to form an
    ''' outline. The hover or disabled overlay then goes over that outline, and a final Skygge x is
    ''' drawn centred on top, so only the outline is tinted.
    ''' </summary>
    Private Sub CloseBtn_Paint(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer) Handles CloseBtn.Paint
        With G
            .FillRectangle(C.Find("BgMørk").ToBrush, 0, 0, W, H)
            .DrawRectangle(C.Find("OLys").ToPen(1), 0, 0, W - 1, H - 1)
            .DrawRectangle(Pens.Black, 1, 1, W - 3, H - 3)
            '---------------------- Border ------------------------
            Dim strSize As SizeF = .MeasureString("x", Font)
            .DrawString("x", Font, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) + 1, Convert.ToInt32((H / 2) - (strSize.Height / 2)) + 0)
            .DrawString("x", Font, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) - 1, Convert.ToInt32((H / 2) - (strSize.Height / 2)) + 0)
            .DrawString("x", Font, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) + 0, Convert.ToInt32((H / 2) - (strSize.Height / 2)) + 1)
            .DrawString("x", Font, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) + 0, Convert.ToInt32((H / 2) - (strSize.Height / 2)) - 1)
            '----------------------- Color ------------------------
            If CloseBtn.MouseInside AndAlso ControlBox Then .FillRectangle(C.Find("OSel").ToBrush, 2, 2, W - 4, H - 4)
            ' When ControlBox is off, the hover fill above is skipped and a black layer at alpha
            ' 100 dims the whole button instead.
            If ControlBox = False Then
                Dim Wash As New SolidBrush(Color.FromArgb(100, Color.Black))
                .FillRectangle(Wash, 1, 1, W - 2, H - 2)
                Wash.Dispose()
            End If
            '------------------------- Den grå x ------------------
            .DrawString("x", Font, C.Find("Skygge").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)), Convert.ToInt32((H / 2) - (strSize.Height / 2)))

        End With
    End Sub

#End Region

#Region " MinimizeBtn "

    ''' <summary>
    ''' CenterHide runs before the state change. The return trip is handled in OpenedAnimation.
    ''' </summary>
    Private Sub MinimizeBtn_Click() Handles MinimizeBtn.Click
        If MinimizeBox Then
            CenterHide(200)
            WindowState = FormWindowState.Minimized

        End If
    End Sub

    Sub MinimizeBtn_Invalidate() Handles MinimizeBtn.MouseEnter, MinimizeBtn.MouseLeave
        MinimizeBtn.Invalidate(Me)
    End Sub

    Private Sub MinimizeBtn_Paint(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer) Handles MinimizeBtn.Paint
        With G
            .FillRectangle(C.Find("BgMørk").ToBrush, 0, 0, W, H)
            .DrawRectangle(C.Find("OLys").ToPen(1), 0, 0, W - 1, H - 1)
            .DrawRectangle(Pens.Black, 1, 1, W - 3, H - 3)
            '--------------------------------------------------------------------------
            Dim FontA As New Font("Webdings", Font.Size)
            Dim strSize As SizeF = .MeasureString("0", FontA)
            ' Only the x position is centred; the glyph's y stays at 0 and shifts by one pixel for
            ' the outline copies.
            .DrawString("0", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) + 1, 0) 'Formdannelsen
            .DrawString("0", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) - 1, 0)
            .DrawString("0", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)), 1)
            .DrawString("0", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)), -1)
            '--------------------------------------------------------------------------
            If MinimizeBtn.MouseInside AndAlso MinimizeBox Then .FillRectangle(C.Find("OSel").ToBrush, 2, 2, W - 4, H - 4)
            ' Uses the same dimming as the close button when MinimizeBox is off.
            If MinimizeBox = False Then .FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), 1, 1, W - 2, H - 2)
            '--------------------------------------------------------------------------
            .DrawString("0", FontA, C.Find("Skygge").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)), 0)
            FontA.Dispose()
            '--------------------------------------------------------------------------
        End With

    End Sub

#End Region

#Region " MaximzeBtn "
    Sub MaximizeBtn_Invalidate() Handles MaximizeBtn.MouseEnter, MaximizeBtn.MouseLeave
        MaximizeBtn.Invalidate(Me)
    End Sub

    ''' <summary>
    ''' Switches between Maximized and Normal with no animation, and only while MaximizeBox is on.
    ''' </summary>
    Private Sub MaximizeBtn_Click() Handles MaximizeBtn.Click
        If MaximizeBox Then
            If WindowState = FormWindowState.Maximized Then
                WindowState = FormWindowState.Normal
            Else
                WindowState = FormWindowState.Maximized
            End If

        End If
    End Sub

    Private Sub MaximizeBtn_Paint(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer) Handles MaximizeBtn.Paint
        With G
            .FillRectangle(C.Find("BgMørk").ToBrush, 0, 0, W, H)
            .DrawRectangle(C.Find("OLys").ToPen(1), 0, 0, W - 1, H - 1)
            .DrawRectangle(Pens.Black, 1, 1, W - 3, H - 3)
            '----------------------------------------------
            Dim FontA As New Font("Webdings", Font.Size)
            '-----------------------------------------------
            Dim strSize As SizeF = .MeasureString("0", FontA)
            ' Draws the same four-way outline as the minimise button, using the glyph "1" in the
            ' Webdings font.
            .DrawString("1", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) + 1, 0) 'Formdannelsen
            .DrawString("1", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)) - 1, 0)
            .DrawString("1", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)), 1)
            .DrawString("1", FontA, C.Find("OLys").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)), -1)
            '------------------------------------------------
            If MaximizeBtn.MouseInside AndAlso MaximizeBox Then .FillRectangle(C.Find("OSel").ToBrush, 2, 2, W - 4, H - 4)
            ' Dims the button when MaximizeBox is off, just as the other two buttons do.
            If MaximizeBox = False Then .FillRectangle(New SolidBrush(Color.FromArgb(100, Color.Black)), 1, 1, W - 2, H - 2)
            '------------------------------------------------
            .DrawString("1", FontA, C.Find("Skygge").ToBrush, Convert.ToInt32((W / 2) - (strSize.Width / 2)), 0)
            FontA.Dispose()

        End With

    End Sub

#End Region

#End Region

#End Region

End Class
