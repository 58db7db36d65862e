Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A drawable element with no window of its own. It paints only when DrawImage is called, and it
''' raises mouse events only when a caller reports them through Raise or SetOutside.
''' </summary>
Public Class GdiControl
    Public Event Paint(ByVal G As Graphics, ByVal W As Integer, ByVal H As Integer)
    Public Event MouseMove()
    Public Event MouseEnter()
    Public Event MouseLeave()
    ''' <summary>
    ''' Becomes True once Raise reports a move and stays True until SetOutside clears it; this flag
    ''' is what turns the first move into MouseEnter.
    ''' </summary>
    Public MouseInside As Boolean = False
    Public Event MouseDown()
    Public Event Click()
    Public Enum Events
        Click = 1
        MouseMove = 2
        MouseDown = 3
    End Enum
    Public Property Visible As Boolean = True
    Public Property Size As Size = New Size(50, 50)
    Public Property Location As Point

    Public Sub New(ByVal CtrlPos As Point, ByVal CtrlSize As Size)
        Me.Size = CtrlSize
        Me.Location = CtrlPos
    End Sub

    Public Sub New(ByVal CtrlPos As Point, ByVal w As Integer, ByVal h As Integer)
        Me.Size = New Size(w, h)
        Me.Location = CtrlPos
    End Sub

    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        Me.Size = New Size(w, h)
        Me.Location = New Point(x, y)
    End Sub

    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal CtrlSize As Size)
        Me.Size = CtrlSize
        Me.Location = New Point(x, y)
    End Sub

    ''' <summary>
    ''' Assigning Nothing gives both properties their zero value, so Size becomes 0 by 0 instead of
    ''' the 50 by 50 default.
    ''' </summary>
    Public Sub New()
        Me.Size = Nothing
        Me.Location = Nothing
    End Sub

    ''' <summary>
    ''' Each call makes a new bitmap of the current Size and lets Paint handlers draw on it with
    ''' coordinates local to the element. Location is not applied here.
    ''' </summary>
    Public Function DrawImage() As Bitmap
        Dim B As Bitmap = New Bitmap(Size.Width, Size.Height)
        Dim G As Graphics = Graphics.FromImage(B)
        RaiseEvent Paint(G, B.Width, B.Height)
        G.Dispose()
        Return B
    End Function
    Public Function GetRectangle() As Rectangle
        Return New Rectangle(Location, Size)
    End Function
    ''' <summary>
    ''' Only the element's rectangle in the parent's client area is marked for repaint.
    ''' </summary>
    Public Sub Invalidate(ByVal Parent As Control)
        Parent.Invalidate(GetRectangle)
    End Sub
    ''' <summary>
    ''' For MouseMove, the first call after entering raises only MouseEnter, and later calls raise
    ''' MouseMove. Example: three moves then SetOutside give MouseEnter, MouseMove, MouseMove,
    ''' MouseLeave.
    ''' </summary>
    Public Sub Raise(ByVal e As Events)
        Select Case e
            Case Events.Click
                RaiseEvent Click()
            Case Events.MouseDown
                RaiseEvent MouseDown()
            Case Events.MouseMove
                If MouseInside = False Then
                    RaiseEvent MouseEnter()
                    MouseInside = True
                Else
                    RaiseEvent MouseMove()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Raises MouseLeave once; further calls do nothing until the next MouseMove.
    ''' </summary>
    Public Sub SetOutside()
        If MouseInside = True Then
            RaiseEvent MouseLeave()
            MouseInside = False
        End If
    End Sub

End Class
