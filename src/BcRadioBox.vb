''' <summary>
''' Paints its Text at the left and a round indicator just right of it, resizing itself to fit both
''' on every paint. Clicking checks it and unchecks every other BcRadioBox that shares the same
''' parent.
''' </summary>
Public Class BcRadioBox

#Region "Utvikler Kode"
    Dim C As PigmentList
    ''' <summary>
    ''' Extra pixels added after the circle when the width is computed in OnPaint.
    ''' </summary>
    Dim spacing As Integer = 3

    Public Event CheckedChenged()
    Private _Checked As Boolean = False
    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(ByVal Value As Boolean)
            ' Assigning the current value does nothing, so no repaint or event happens.
            ' DeaktiverAndre therefore raises CheckedChenged only on siblings that were actually
            ' checked.
            If Value = _Checked Then Return

            _Checked = Value
            Me.Invalidate()

            ' Raised after the field changes, so handlers read the new value.
            RaiseEvent CheckedChenged()
        End Set
    End Property

    Overrides Property Text As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            Invalidate()
        End Set
    End Property

    Sub DeaktiverAndre()
        ' Requires Parent to be set; when it is Nothing this throws a NullReferenceException. Only
        ' direct children of the same parent form a group.
        For Each C As Control In Me.Parent.Controls
            If TypeOf C Is BcRadioBox Then
                ' Reading Handle creates a sibling's window handle if it has none yet.
                If C.Handle = Me.Handle Then Continue For
                DirectCast(C, BcRadioBox).Checked = False
            End If
        Next
    End Sub

    Private Sub RadiBtn_Click(sender As Object, e As EventArgs) Handles Me.Click
        ' Checking itself first means this control's event fires before the siblings are cleared.
        Me.Checked = True
        DeaktiverAndre()
    End Sub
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
        ' This replaces any font assigned before the handle exists, such as one set in the
        ' designer.
        Font = New Font("Verdana", 11.0F, System.Drawing.FontStyle.Bold)
        MyBase.OnHandleCreated(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim G As Graphics = e.Graphics

        G.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        Dim TextSize = G.MeasureString(Text, Font)
        Dim H = Height
        ' The width fits the text, a circle whose diameter equals the height, and the spacing. For
        ' example, text measuring 60 wide at height 20 gives 60 + 20 + 3 = 83. The height is kept.
        Size = New Size(TextSize.Width + H + spacing, H)

        ' Reduced by one so an ellipse of diameter H stays inside the last pixel row and column.
        H -= 1

        Dim Fore As New SolidBrush(ForeColor)
        G.DrawString(Text, Font, Fore, 0, 0)
        Fore.Dispose()

        If Checked Then
            G.FillEllipse(C.Find("OSel").ToBrush, 1 + TextSize.Width, 1, H - 2, H - 2)
        Else
            G.FillEllipse(C.Find("BgMørk").ToBrush, 1 + TextSize.Width, 1, H - 2, H - 2)
        End If
        ' Three rings sit inside each other. At height 20, H is 19, so the rings are 19, 17 and 15
        ' wide at offsets 0, 1 and 2 past the text width. The fill matches the black middle ring.
        G.DrawEllipse(C.Find("OLys").ToPen(1), 0 + TextSize.Width, 0, H, H)
        G.DrawEllipse(Pens.Black, 1 + TextSize.Width, 1, H - 2, H - 2)
        G.DrawEllipse(C.Find("OLys").ToPen(1), 2 + TextSize.Width, 2, H - 4, H - 4)

        G = Nothing

        MyBase.OnPaint(e)
    End Sub
#End Region

End Class
