<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: pumping the message queue, raising a control's protected On… methods as
''' the window system would, and reading back the last call the AnimateWindow stand-in received.
''' </summary>
Module Helpers
    Declare Sub AnimateWindowLastCall Lib "user32.dll" (ByRef hwnd As IntPtr, ByRef time As Integer, ByRef flags As Integer)

    Sub Pump(ByVal ms As Integer)
        Dim Until As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop While Now < Until
    End Sub

    ''' <summary>
    ''' Shows F and lets the window manager place it before a test reads positions. The pointer is
    ''' parked in the screen's far corner first, so that no real move reaches F meanwhile.
    ''' </summary>
    Sub ShowSettled(ByVal F As Form)
        Cursor.Position = New Point(Screen.PrimaryScreen.Bounds.Right - 1, Screen.PrimaryScreen.Bounds.Bottom - 1)
        F.Show()
        Pump(200)
    End Sub

    Sub Fire(ByVal Target As Control, ByVal Name As String, ByVal e As EventArgs)
        Target.GetType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {e})
    End Sub

    Function Mouse(ByVal x As Integer, ByVal y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    ''' <summary>Puts the pointer over a client point of F and raises F's Click there.</summary>
    Sub ClickAt(ByVal F As Form, ByVal x As Integer, ByVal y As Integer)
        Cursor.Position = F.Location + New Size(x, y)
        Fire(F, "OnClick", EventArgs.Empty)
    End Sub

    ''' <summary>Moves the pointer over a caption button of F and raises F's Click there.</summary>
    Sub ClickOn(ByVal F As Form, ByVal Btn As GdiControl)
        ClickAt(F, Btn.Location.X + Btn.Size.Width \ 2, Btn.Location.Y + Btn.Size.Height \ 2)
    End Sub

    ''' <summary>A move over a caption button must repaint that button, now lit.</summary>
    Sub AssertHoverLights(ByVal F As CustomForm, ByVal Btn As GdiControl)
        Dim Unlit As Bitmap = Btn.DrawImage, Marked As New List(Of Rectangle)
        AddHandler F.Invalidated, Sub(sender, e) Marked.Add(e.InvalidRect)
        Fire(F, "OnMouseMove", Mouse(Btn.Location.X + 15, Btn.Location.Y + 10))
        Assert.Contains(Btn.GetRectangle, Marked)
        Assert.NotEqual(Unlit.GetPixel(4, 4), Btn.DrawImage.GetPixel(4, 4))
    End Sub

    ''' <summary>The minimise button must hide and minimise F, and activating F must bring it back.</summary>
    Sub AssertMinimisesAndRestores(ByVal F As Form, ByVal Min As GdiControl)
        ClickOn(F, Min)
        Pump(300)
        Assert.Equal(CustomForm.AnimateWindowFlags.AW_HIDE Or CustomForm.AnimateWindowFlags.AW_CENTER, LastAnimation(F.Handle))
        Assert.Equal(FormWindowState.Minimized, F.WindowState)
        Fire(F, "OnActivated", EventArgs.Empty)
        Pump(300)
        Assert.Equal(CustomForm.AnimateWindowFlags.AW_ACTIVATE Or CustomForm.AnimateWindowFlags.AW_CENTER, LastAnimation(F.Handle))
        Assert.True(F.Visible)
        Assert.Equal(FormWindowState.Normal, F.WindowState)
    End Sub

    ''' <summary>The close button must fade F out and close it.</summary>
    Sub AssertClosesWithFade(ByVal F As Form, ByVal Close As GdiControl)
        Dim Closed As Boolean = False, Hwnd As IntPtr = F.Handle
        AddHandler F.FormClosed, Sub() Closed = True
        ClickOn(F, Close)
        Assert.Equal(CustomForm.AnimateWindowFlags.AW_HIDE Or CustomForm.AnimateWindowFlags.AW_BLEND, LastAnimation(Hwnd))
        Assert.True(Closed)
    End Sub

    Function Differs(ByVal A As Bitmap, ByVal B As Bitmap) As Boolean
        For x As Integer = 0 To A.Width - 1
            For y As Integer = 0 To A.Height - 1
                If A.GetPixel(x, y) <> B.GetPixel(x, y) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>Paints C through its own OnPaint onto a new bitmap of its size.</summary>
    Function Render(ByVal C As Control) As Bitmap
        Dim B As New Bitmap(C.Width, C.Height)
        Using G As Graphics = Graphics.FromImage(B)
            Fire(C, "OnPaint", New PaintEventArgs(G, New Rectangle(Point.Empty, C.Size)))
        End Using
        Return B
    End Function

    Private Structure MallocStats
        Public Arena, OrdBlks, SmBlks, HBlks, HBlkHd, UsmBlks, FsmBlks, UordBlks, FordBlks, KeepCost As UIntPtr
    End Structure
    Private Declare Function mallinfo2 Lib "libc.so.6" () As MallocStats

    ''' <summary>
    ''' How many megabytes of native memory stay allocated after Act runs Times times, following one
    ''' run to warm up: GDI+ objects that are never disposed keep theirs until a collection.
    ''' </summary>
    Function GrowthMB(ByVal Times As Integer, ByVal Act As Action) As Long
        Act()
        Dim Before As MallocStats = mallinfo2()
        For i As Integer = 1 To Times
            Act()
        Next
        Dim After As MallocStats = mallinfo2()
        Return (CLng(After.UordBlks.ToUInt64) + CLng(After.HBlkHd.ToUInt64) - CLng(Before.UordBlks.ToUInt64) - CLng(Before.HBlkHd.ToUInt64)) \ 1048576
    End Function

    Function LastAnimation(ByVal Expected As IntPtr) As CustomForm.AnimateWindowFlags
        Dim Hwnd As IntPtr, Time, Flags As Integer
        AnimateWindowLastCall(Hwnd, Time, Flags)
        Assert.Equal(Expected, Hwnd)
        Return Flags
    End Function
End Module
