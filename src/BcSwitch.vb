Imports System.Drawing.Drawing2D

Partial Public Class BcSwitch
    Inherits Control

    Private C As PigmentList


    Public Sub New()
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.Selectable, True)
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        InitializePigments()

        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The alpha-bearing entries "OLys", "OSkygge", "OSel", "SemiOSel" and "SemiOLys" take four
    ''' numbers and the rest take three; OnPaint looks entries up by these exact names, so renaming
    ''' one here breaks the matching Find call there.
    ''' </summary>
    Private Sub InitializePigments()
        Me.C = New PigmentList( _
        New Pigment("Bg", 37, 39, 45), _
        New Pigment("BgMørk", 30, 32, 38), _
        New Pigment("Lys", 74, 79, 90), _
        New Pigment("OLys", 30, 255, 255, 255), _
        New Pigment("Skygge", 15, 16, 19), _
        New Pigment("OSkygge", 150, 15, 16, 19), _
        New Pigment("Tekst", 255, 153, 8), _
        New Pigment("OSel", 100, 255, 153, 8), _
        New Pigment("SemiOSel", 50, 255, 153, 8), _
        New Pigment("SemiOLys", 15, 255, 255, 255), _
        New Pigment("Tom", 0, 0, 0, 0))
    End Sub


    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        ' Setting a transparent BackColor only works because the constructor enabled
        ' SupportsTransparentBackColor; without that style Windows Forms rejects the value.
        Me.BackColor = Color.Transparent
        Me.Font = New Font("Verdana", 11, FontStyle.Bold)
        Tmr.Interval = 1
        ' Re-running the setter snaps SliderPos to the end matching the stored state. It also
        ' raises CheckedChanged.
        Checked = Checked
        MyBase.OnHandleCreated(e)
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' With Width 101, W is 100, so the slider may travel from minX 1 to maxX 49 (100 - 50 -
        ' 1).
        Dim W, minX, maxX As Integer
        W = Me.Width - 1
        minX = 1
        maxX = W - (W / 2) - 1

        ' Clamping here is what turns the 0 or Width written by the Checked setter into the real
        ' end positions.
        If Me.SliderPos < minX Then
            Me.SliderPos = minX
        ElseIf Me.SliderPos > maxX Then
            Me.SliderPos = maxX
        End If

        Dim G As Graphics = e.Graphics
        Dim S1 As SizeF = G.MeasureString(Me.OffText, Me.Font)
        Dim S2 As SizeF = G.MeasureString(Me.OnText, Me.Font)

        Dim Bmp As Bitmap = GdiMethods.RoundedRectangle(Me.C.Find("OLys").Value, Me.Size, 10, Me.C.Find("Bg").Value)
        G.DrawImage(Bmp, 0, 0)
        Bmp.Dispose()

        Bmp = GdiMethods.RoundedRectangle(Color.Black, _
                                                Me.Size - New Size(2, 2), 10, _
                                                Me.C.Find("Bg").Value)
        G.DrawImage(Bmp, 1, 1)
        Bmp.Dispose()


        ' The value handed to FiksO grows with SliderPos. For Width 101 it runs from about 1.9 at
        ' minX (1*100/48/1.1) to about 92.8 at maxX, so the track's highlight strengthens as the
        ' slider moves right.
        Bmp = GdiMethods.ErstattFarge(GdiMethods.RoundedRectangle(Color.Black, Me.Size - New Size(4, 4), 10, Me.C.Find("OSel").Value), GdiMethods.FiksO(Me.C.Find("OSel").Value, (SliderPos * 100 / (maxX - minX) / 1.1)))
        G.DrawImage(Bmp, 2, 2)
        Bmp.Dispose()

        ' Both labels are centred on a quarter point: Off on 3W/4 and On on W/4. The slider, half
        ' the width, covers whichever label belongs to the inactive side.
        Dim Skygge As Brush = Me.C.Find("Skygge").ToBrush
        G.DrawString(Me.OffText, Me.Font, Skygge, W - S1.Width / 2 - W / 4, (Me.Height / 2 - S1.Height / 2))
        G.DrawString(Me.OnText, Me.Font, Skygge, (W / 2) / 2 - S2.Width / 2, Me.Height / 2 - S2.Height / 2)
        Skygge.Dispose()

        ' The slider is Width - W/2 wide, so 51 pixels for Width 101, and is drawn at SliderPos so
        ' it follows the drag.
        Bmp = GdiMethods.RoundedRectangle(Color.Black, Me.Size - New Size(CInt(W / 2), 2), 10, Me.C.Find("BgMørk").Value)
        G.DrawImage(Bmp, Me.SliderPos, 1)
        Bmp.Dispose()
        Bmp = GdiMethods.RoundedRectangle(Me.C.Find("OLys").Value, Me.Size - New Size(CInt(W / 2 + 2), 4), 10, Me.C.Find("BgMørk").Value)
        G.DrawImage(Bmp, Me.SliderPos + 1, 2)
        Bmp.Dispose()

        ' Sel is true only between a MouseDown on the slider and the next MouseUp, so this overlay
        ' marks a drag in progress.
        If Sel Then
            Bmp = GdiMethods.ErstattFarge(GdiMethods.RoundedRectangle(Me.C.Find("Tom").Value, Me.Size - New Size(CInt(W / 2 + 2), 4), 10, Me.C.Find("OSel").Value), Me.C.Find("OSel").Value)
            G.DrawImage(Bmp, SliderPos + 1, 2)
            Bmp.Dispose()

        End If

        G = Nothing
        MyBase.OnPaint(e)
    End Sub

#Region "Checked"

    Public Event CheckedChanged()

    Public Property Checked() As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal value As Boolean)
            Me._Checked = value
            ' FromSlider is true only while KjekkAktiv runs, so a drag keeps the slider where the
            ' mouse put it. Any other assignment jumps it to an end.
            If Not FromSlider Then If Not value Then Me.SliderPos = 0 Else Me.SliderPos = Me.Width
            Me.Invalidate()
            ' The event fires on every assignment, even when the value is unchanged.
            RaiseEvent CheckedChanged()
        End Set
    End Property
#End Region

    Private SliderPos As Integer = 0
    Private Sel As Boolean = False
    Private FromSlider As Boolean = False


    Private _Checked As Boolean = False

    Public Property OnText() As String
        Get
            Return _OnText
        End Get
        Set(ByVal value As String)
            _OnText = value
            Invalidate()
        End Set
    End Property
    Private _OnText As String = "On"


    Public Property OffText() As String
        Get
            Return _OffText
        End Get

        Set(ByVal value As String)
            _OffText = value
            Invalidate()
        End Set
    End Property
    Private _OffText As String = "Off"

    Private WithEvents Tmr As New Timer


    Private Sub Bryter_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' This rectangle matches the slider drawn in OnPaint, so a click on the slider itself does
        ' not toggle.
        Dim sliderBounds As New Rectangle(SliderPos, 2, (Width - 1) / 2, (Height - 1) - 4)
        If sliderBounds.IntersectsWith(New Rectangle(e.X, e.Y, 1, 1)) Then Exit Sub 'handled by mouse up/down

        If Me.Checked Then Me.Checked = False Else Me.Checked = True

    End Sub


    Private Sub Bryter_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim sliderBounds As New Rectangle(SliderPos, 2, (Width - 1) / 2, (Height - 1) - 4)
        ' A drag can start only on the slider; presses elsewhere are left to the click handler.
        If Not sliderBounds.IntersectsWith(New Rectangle(e.X, e.Y, 1, 1)) Then Exit Sub 'handled by click
        Sel = True
        Invalidate()
        ' While running, the timer drives the drag by polling the mouse every tick.
        Tmr.Start()
    End Sub


    Private Sub Bryter_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        'Rund av
        Sel = False
        Tmr.Stop()
        ' Zeroing gammelW makes the next drag's first tick only record a position instead of
        ' jumping by a stale offset.
        Me.gammelW = 0

        ' Reassigning Checked snaps the slider to the end matching the state reached during the
        ' drag.
        Me.Checked = Me.Checked
        Me.Invalidate()
    End Sub


    Private Sub Tmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tmr.Tick
        ' Screen coordinates are turned into coordinates relative to the control by subtracting
        ' the form and control locations.
        Dim p As Point = Control.MousePosition - Me.FindForm.Location - Me.Location
        FlyttSlider(New MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, 0))
    End Sub


    Private gammelW As Integer = 0

    Public Sub FlyttSlider(ByVal e As MouseEventArgs)
        ' Movement is applied as the change since the previous sample; a stored X of 0 counts as
        ' no sample yet.
        If gammelW <> 0 Then Me.SliderPos += (e.X - Me.gammelW)
        Me.KjekkAktiv()

        Invalidate()
        Me.gammelW = e.X
    End Sub


    Public Sub KjekkAktiv()
        ' For Width 101 the threshold is 25 (101/4 rounded), so a slider left of that means
        ' unchecked.
        Dim min As Integer = Me.Width / 4
        Me.FromSlider = True
        If Me.SliderPos < min Then
            If Me.Checked = True Then Me.Checked = False : Me.Invalidate()
        Else
            If Me.Checked = False Then Me.Checked = True : Me.Invalidate()
        End If

        Me.FromSlider = False
    End Sub

End Class
