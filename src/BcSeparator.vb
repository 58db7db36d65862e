''' <summary>
''' Draws a two-pixel horizontal line: a black top row over a lighter row. Across the outer quarter
''' at each end, both rows blend into the "Bg" colour. Only the top two pixel rows are painted; the
''' rest stays transparent.
''' </summary>
Public Class BcSeparator

#Region "Utvikler Kode"
    Dim C As PigmentList

#End Region

#Region "Auto Generert kode. Ikke rør! :)"

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    Sub New()

        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.Selectable, True)
        ' Together with BackColor = Transparent in OnHandleCreated, this lets the parent show
        ' through around the line. ResizeRedraw recomputes the fades when the width changes.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        InitializePigments()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub InitializePigments()
        C = New PigmentList(New Pigment("Bg", 37, 39, 45),
                           New Pigment("BgMørk", 30, 32, 38),
                           New Pigment("Lys", 74, 79, 90),
                           New Pigment("OLys", 30, 255, 255, 255),
                           New Pigment("Skygge", 15, 16, 19),
                           New Pigment("OSkygge", 150, 15, 16, 19),
                           New Pigment("Tekst", 255, 153, 8),
                           New Pigment("OSel", 100, 255, 153, 8),
                           New Pigment("SemiOSel", 50, 255, 153, 8),
                           New Pigment("SemiOLys", 15, 255, 255, 255),
                           New Pigment("Tom", 0, 0, 0, 0))
    End Sub
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        BackColor = Color.Transparent
        Font = New Font("Verdana", 11.0F, System.Drawing.FontStyle.Bold)
        MyBase.OnHandleCreated(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim W = Width - 1
        Dim H = Height - 1
        ' M1 is the fade length at each end and M2 is the solid middle. At Width 101, W is 100, M1
        ' is 25 and M2 is 50, so fades cover 0–25 and 75–100. CInt rounds halves to even, so W =
        ' 10 gives M1 = 2.
        Dim M1 = CInt(W / 4)
        Dim M2 = W - M1 * 2
        Dim G = e.Graphics

        G.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        ' Left fade of the top row, running from "Bg" at x = 0 to black at M1. The right fade
        ' below mirrors it.
        G.FillRectangle(New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(M1, 1), C.Find("Bg").Value, Color.Black), 0, 0, M1, 1)
        G.FillRectangle(New Drawing2D.LinearGradientBrush(New Point(W - M1, 0), New Point(W, 1), Color.Black, C.Find("Bg").Value), W - M1, 0, M1, 1)
        G.FillRectangle(Brushes.Black, M1, 0, M2, 1)

        ' The second row repeats the pattern one pixel lower, blending between "Bg" and "Lys"
        ' instead of black.
        G.FillRectangle(New Drawing2D.LinearGradientBrush(New Point(0, 1), New Point(M1, 2), C.Find("Bg").Value, C.Find("Lys").Value), 0, 1, M1, 1)
        G.FillRectangle(New Drawing2D.LinearGradientBrush(New Point(W - M1, 1), New Point(W, 2), C.Find("Lys").Value, C.Find("Bg").Value), W - M1, 1, M1, 1)
        G.FillRectangle(New SolidBrush(C.Find("Lys").Value), M1, 1, M2, 1)

        G = Nothing
        MyBase.OnPaint(e)
    End Sub
#End Region

End Class
