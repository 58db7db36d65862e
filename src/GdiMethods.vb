Imports System.Drawing
Public Class GdiMethods
    ''' <summary>
    ''' Builds the shape from four corner circles of diameter Rounding and fills the gaps between
    ''' them with rectangles. Straight border lines then join the arcs. Width and Height are one
    ''' less than the bitmap so the right and bottom lines land on the last pixel. Example: 100 by
    ''' 40 with Rounding 10 gives h 5, and the top line runs from (5,0) to (94,0). The default
    ''' FillColor is the zero Color, which leaves the inside transparent.
    ''' </summary>
    Public Shared Function RoundedRectangle(ByVal BorderColor As Color, ByVal Size As Size, ByVal Rounding As Integer, Optional ByVal FillColor As Color = Nothing) As Bitmap
        Dim B As New Bitmap(Size.Width, Size.Height)
        Dim G As Graphics = Graphics.FromImage(B)
        Dim P As New Pen(BorderColor)
        Dim Fill As New SolidBrush(FillColor)
        Dim Width As Integer = B.Width - 1
        Dim Height As Integer = B.Height - 1
        Dim r As Integer = Rounding
        ' Rounding / 2 is a Double converted to Integer with banker's rounding, so 5 gives 2 and 7
        ' gives 4.
        Dim h As Integer = Rounding / 2
        With G
            .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            .FillEllipse(Fill, 0, 0, r, r)
            .DrawEllipse(P, 0, 0, r, r)
            .FillEllipse(Fill, Width - r, 0, r, r)
            .DrawEllipse(P, Width - r, 0, r, r)
            .FillEllipse(Fill, 0, Height - r, r, r)
            .DrawEllipse(P, 0, Height - r, r, r)
            .FillEllipse(Fill, Width - r, Height - r, r, r)
            .DrawEllipse(P, Width - r, Height - r, r, r)
            .FillRectangles(Fill, {New Rectangle(h, 0, Width - r, r), New Rectangle(Width - r, h, r, Height - r), New Rectangle(h, Height - r, Width - r, r), New Rectangle(0, h, r, Height - r), New Rectangle(h, h, Width - r, Height - r)})
            .DrawLine(P, h, 0, Width - h, 0)
            .DrawLine(P, h, Height, Width - h, Height)
            .DrawLine(P, 0, h, 0, Height - h)
            .DrawLine(P, Width, h, Width, Height - h)
        End With
        G.Dispose() : P.Dispose() : Fill.Dispose()
        Return B
    End Function
    ''' <summary>
    ''' Sets every pixel from (x,y) to (x2,y2), both ends included, to fully transparent. It changes
    ''' the bitmap passed in and returns that same instance; nothing happens when x2 &lt; x or y2
    ''' &lt; y.
    ''' </summary>
    Public Shared Function ClearRegion(ByVal B As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        For Ya = y To y2
            For Xa = x To x2
                B.SetPixel(Xa, Ya, Color.FromArgb(0, 0, 0, 0))
            Next
        Next
        Return B
    End Function
    ''' <summary>
    ''' Replaces every pixel that is not fully transparent with Farge, alpha included, so the soft
    ''' edges of a shape become as opaque as Farge. Works in place on B.
    ''' </summary>
    Public Shared Function ErstattFarge(ByVal B As Bitmap, ByVal Farge As Color)
        For x = 0 To B.Width - 1
            For y = 0 To B.Height - 1
                If B.GetPixel(x, y).A = 0 Then

                Else
                    B.SetPixel(x, y, Farge)
                End If
            Next
        Next
        Return B
    End Function
    ''' <summary>
    ''' Tints each visible pixel by drawing it at alpha 127, then Farge at alpha 127, onto a blank 1
    ''' by 1 bitmap and reading back the result. With GDI+ source-over blending that is roughly two
    ''' thirds Farge and one third the original, at alpha near 191; the original alpha is lost.
    ''' </summary>
    Public Shared Function BlandFarge(ByVal B As Bitmap, ByVal Farge As Color)
        For x = 0 To B.Width - 1
            For y = 0 To B.Height - 1
                Dim c As Color = B.GetPixel(x, y)
                If c.A = 0 Then

                Else
                    c = Color.FromArgb(127, c)
                    Farge = Color.FromArgb(127, Farge)
                    Dim B2 As New Bitmap(1, 1)
                    Dim G As Graphics = Graphics.FromImage(B2)
                    Dim Bc As New SolidBrush(c), Bf As New SolidBrush(Farge)
                    G.FillRectangle(Bc, 0, 0, 1, 1)
                    G.FillRectangle(Bf, 0, 0, 1, 1)
                    B.SetPixel(x, y, B2.GetPixel(0, 0))
                    Bc.Dispose() : Bf.Dispose() : G.Dispose() : B2.Dispose()
                End If
            Next
        Next
        Return B
    End Function
    ''' <summary>
    ''' Adds Lys to red, green and blue, clamps each to 0..255 and keeps alpha. Byte plus Integer is
    ''' computed as Integer, so the sum cannot overflow. Example: (200,100,50) with 80 gives
    ''' (255,180,130), and with -80 gives (120,20,0).
    ''' </summary>
    Public Shared Function LysneFarge(ByVal Orginal As Color, ByVal Lys As Integer) As Color
        If Lys = 0 Then
            Return Orginal
        Else
            Dim R, G, B As Integer
            If Lys > 0 Then
                If Orginal.R + Lys < 255 Then
                    R = Orginal.R + Lys
                Else
                    R = 255
                End If
                If Orginal.B + Lys < 255 Then
                    B = Orginal.B + Lys
                Else
                    B = 255
                End If
                If Orginal.G + Lys < 255 Then
                    G = Orginal.G + Lys
                Else
                    G = 255
                End If
            Else
                If Orginal.R + Lys > 0 Then
                    R = Orginal.R + Lys
                Else
                    R = 0
                End If
                If Orginal.B + Lys > 0 Then
                    B = Orginal.B + Lys
                Else
                    B = 0
                End If
                If Orginal.G + Lys > 0 Then
                    G = Orginal.G + Lys
                Else
                    G = 0
                End If
            End If
            Return Color.FromArgb(Orginal.A, R, G, B)
        End If
    End Function
    ''' <summary>
    ''' Color.FromArgb throws ArgumentException when O is outside 0 to 255.
    ''' </summary>
    Public Shared Function FiksO(ByVal Orginal As Color, ByVal O As Integer) As Color
        Return Color.FromArgb(O, Orginal)
    End Function
End Class
