''' <summary>
''' Checks a freshly made FullScreenAPI: its palette, the user colour slot, the bound of the palette
''' index and the range of Random.
''' </summary>
Public Class FullScreenAPITests

    <Fact>
    Sub InformationDialogSchliesstMitOkyUndSetztPalette()
        Dim API As FullScreenAPI = NeueAPI()
        Assert.Equal(RGB(255, 255, 255), API.GetColorPalette(1))
        Assert.Equal(0, Application.OpenForms.Count)
    End Sub

    <Fact>
    Sub PaletteUndHilfsfunktionen()
        Dim API As FullScreenAPI = NeueAPI()
        Assert.Equal(&HC3A0FF, API.GetColorPalette(14))
        API.SetColorPaletteUser(API.MakeRGBColor(1, 2, 3))
        ' MakeRGBColor puts red in the low byte, so 1,2,3 gives &H30201, which is stored in slot
        ' 16, the last valid index.
        Assert.Equal(&H30201, API.GetColorPalette(16))
        Assert.Throws(Of IndexOutOfRangeException)(Function() API.GetColorPalette(17))
        For A As Integer = 1 To 500
            Dim Wert As Integer = API.Random(6)
            Assert.InRange(Wert, 1, 6)
        Next
    End Sub

End Class
