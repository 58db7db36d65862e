Imports System.Drawing
''' <summary>
''' A named colour; Value stays black unless a constructor sets it. ToPen and ToBrush create a new
''' GDI+ object on every call, and the caller must dispose it.
''' </summary>
Public Class Pigment
    Public Property Name As String
    Public Property Value As Color = Color.Black
    Public Sub New()
        Name = "Pigment"
    End Sub
    Public Sub New(ByVal n As String, v As Color)
        Name = n
        Value = v
    End Sub
    Public Sub New(ByVal n As String, a As Byte, r As Byte, g As Byte, b As Byte)
        Name = n
        Value = Color.FromArgb(a, r, g, b)
    End Sub
    Public Sub New(ByVal n As String, r As Byte, g As Byte, b As Byte)
        Name = n
        Value = Color.FromArgb(r, g, b)
    End Sub
    Public Function ToPen(Optional ByVal Width As Single = 1) As Pen
        Return New Pen(Value, Width)
    End Function
    Public Function ToBrush() As Brush
        Return New SolidBrush(Value)
    End Function
End Class

''' <summary>
''' Items is a plain array. Add, Remove and RemoveAt build a new array each time, so a reference
''' kept to the old array does not see the change, and a Nothing Items makes them throw.
''' </summary>
Public Class PigmentList
    Public Property Items As Pigment()
    Public Sub New(ByVal ParamArray Pigs As Pigment())
        Items = Pigs
    End Sub
    Public Sub Add(ByVal P As Pigment)
        Dim L As List(Of Pigment) = Items.ToList
        L.Add(P)
        Items = L.ToArray
    End Sub
    ''' <summary>
    ''' Removes only the first entry equal to P, which for Pigment means the same instance; an
    ''' absent P leaves Items unchanged.
    ''' </summary>
    Public Sub Remove(ByVal P As Pigment)
        Dim L = Items.ToList
        L.Remove(P)
        Items = L.ToArray
    End Sub
    Public Sub RemoveAt(ByVal Index As Integer)
        Dim L = Items.ToList
        L.RemoveAt(Index)
        Items = L.ToArray
    End Sub
    ''' <summary>
    ''' Returns the first pigment with that Name, so later duplicates are never found, and Nothing
    ''' when none matches.
    ''' </summary>
    Public Function Find(ByVal Name As String) As Pigment
        For Each I As Pigment In Items
            If I.Name = Name Then Return I
        Next
        Return Nothing
    End Function
End Class
