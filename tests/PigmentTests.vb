''' <summary>
''' Checks Pigment, a named colour, and PigmentList, which holds pigments and finds them by name.
''' </summary>
Public Class PigmentTests
    <Fact>
    Public Sub PaletteBuiltOneByOneOrAsArrayIsTheSame()
        Dim Red As New Pigment("Red", 255, 0, 0)
        ' With four numbers the first is alpha, so 100, 1, 2, 3 becomes FromArgb(100, 1, 2, 3),
        ' while three numbers give an opaque colour.
        Dim Shade As New Pigment("Shade", 100, 1, 2, 3)
        Dim OneByOne As New PigmentList(Red, Shade)
        Dim AsArray As New PigmentList(New Pigment() {Red, Shade})
        Assert.Equal(AsArray.Items, OneByOne.Items)
        Assert.Equal(Color.FromArgb(100, 1, 2, 3), OneByOne.Find("Shade").Value)
        Using P As Pen = OneByOne.Find("Red").ToPen(3), B As SolidBrush = Shade.ToBrush
            Assert.Equal(Color.FromArgb(255, 0, 0), P.Color)
            Assert.Equal(3.0F, P.Width)
            Assert.Equal(Shade.Value, B.Color)
        End Using
        Dim Extra As New Pigment("Red", 1, 1, 1)
        OneByOne.Add(Extra)
        OneByOne.Remove(Red)
        ' Once Red is removed, Find returns the added pigment with the same name.
        Assert.Same(Extra, OneByOne.Find("Red"))
        OneByOne.RemoveAt(0)
        Assert.Equal({Extra}, OneByOne.Items)
    End Sub

    <Fact>
    Public Sub FindReturnsTheFirstOfADuplicateNameAndNothingForAnAbsentOne()
        Dim First As New Pigment("Bg", 1, 1, 1)
        Dim List As New PigmentList(New Pigment(), First, New Pigment("Bg", 2, 2, 2))
        ' Find is case-sensitive, returns the first match and copes with a nameless pigment in the
        ' list.
        Assert.Same(First, List.Find("Bg"))
        Assert.Null(List.Find("bg"))
        Assert.Null(List.Find("Lys"))
    End Sub
End Class
