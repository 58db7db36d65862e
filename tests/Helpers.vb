<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: pumping the message queue, raising a control's protected On… methods as
''' the window system would, and reading back the last call the AnimateWindow stand-in received.
''' </summary>
Module Helpers
    Declare Sub AnimateWindowLastCall Lib "user32.dll" (ByRef hwnd As IntPtr, ByRef time As Integer, ByRef flags As Integer)

    Sub Pump(Optional ByVal ms As Integer = 50)
        Dim Until As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop While Now < Until
    End Sub

    ''' <summary>Shows F and lets the window manager place it before a test reads positions.</summary>
    Sub ShowSettled(ByVal F As Form)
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

    ''' <summary>Paints C through its own OnPaint onto a new bitmap of its size.</summary>
    Function Render(ByVal C As Control) As Bitmap
        Dim B As New Bitmap(C.Width, C.Height)
        Using G As Graphics = Graphics.FromImage(B)
            Fire(C, "OnPaint", New PaintEventArgs(G, New Rectangle(Point.Empty, C.Size)))
        End Using
        Return B
    End Function

    Function LastAnimation(ByVal Expected As IntPtr) As CustomForm.AnimateWindowFlags
        Dim Hwnd As IntPtr, Time, Flags As Integer
        AnimateWindowLastCall(Hwnd, Time, Flags)
        Assert.Equal(Expected, Hwnd)
        Return Flags
    End Function
End Module
