Imports System.Reflection

''' <summary>
''' PolygonDraw, the bitmap font and the display mode, under Xvfb through the stand-in of stubs/.
''' </summary>
Public Class GrafikTests
    Implements IDisposable

    Private GDI As New cGDI
    Private Const ROT As Integer = &HFF
    Private Const GRUEN As Integer = &HFF00

    Sub New()
        GDI.OffScreenMake(1, 64, 40)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        GDI.OffScreenFree(1)
    End Sub

    Private Function Farbe(ByVal X As Integer, ByVal Y As Integer) As Integer
        Return GDI.GetPixelGDI(Nothing, GDI.OffScreenPointer(1), X, Y, True)
    End Function

    <Fact>
    Sub PolygonGefuelltUndUmriss()
        Dim POLY As New cPOLY
        Dim Dreieck(3) As mFullScreenAPI.POINTAPI
        POLY.PolygonCreate(0, 0, Dreieck, 0)
        POLY.PolygonCreate(20, 0, Dreieck, 1)
        POLY.PolygonCreate(0, 20, Dreieck, 2)
        POLY.PolygonDraw(Nothing, GDI.OffScreenPointer(1), 10, 10, 20, 20, ROT, GRUEN, Dreieck, 3, False, True)
        Assert.Equal(ROT, Farbe(0, 0))
        Assert.Equal(GRUEN, Farbe(5, 5))
        Assert.Equal(0, Farbe(15, 15))
        POLY.PolygonDraw(Nothing, GDI.OffScreenPointer(1), 40, 10, 20, 20, ROT, GRUEN, Dreieck, 3, True, True)
        Assert.Equal(ROT, Farbe(30, 10))
        Assert.Equal(0, Farbe(35, 5))
    End Sub

    ''' <summary>
    ''' A 320x32 font picture: every glyph cell is filled with its own colour (cell number + 1).
    ''' </summary>
    Private Function LadeFont() As cFont
        GDI.LoadMemoryBitMap(20, SchreibeBild("font.png", 320, 32, Function(X, Y) (Y \ 16) * 20 + X \ 16 + 1))
        Return New cFont
    End Function

    <Fact>
    Sub TextAusgabeMittigUndNicht()
        Dim Font As cFont = LadeFont()
        Dim Bild As IntPtr = GDI.GetMemoryBitMapPointer(20)
        Font.TextAusgabe(0, 0, "Ab", False, Bild, Bild, GDI.OffScreenPointer(1), False, 64)
        Assert.Equal(1, Farbe(15, 15))
        Assert.Equal(2, Farbe(16, 0))
        Font.TextAusgabe(0, 20, "0.", True, Bild, Bild, GDI.OffScreenPointer(1), False, 64)
        Assert.Equal(0, Farbe(15, 20))
        Assert.Equal(36, Farbe(16, 20))
        Assert.Equal(37, Farbe(32, 20))
    End Sub

    <Fact>
    Sub TextEingabeTippenLoeschenUndGrenze()
        Dim Font As cFont = LadeFont()
        Dim Bild As IntPtr = GDI.GetMemoryBitMapPointer(20)
        Dim Text As String = ""
        For Each Taste As Short In New Short() {Asc("z"), 0, Asc("1"), Asc("y")}
            Text = Font.TextEingabe(Taste, 0, 0, False, 2, Text, Bild, Bild, GDI.OffScreenPointer(1), False, 64)
        Next
        Assert.Equal("z1", Text)
        Assert.Equal(27, Farbe(16, 0))
        Text = Font.TextEingabe(8, 0, 0, False, 2, Text, Bild, Bild, GDI.OffScreenPointer(1), False, 64)
        Assert.Equal("z", Text)
        Assert.Equal("", Font.TextEingabe(8, 0, 0, False, 2, "", Bild, Bild, GDI.OffScreenPointer(1), False, 64))
    End Sub

    <Fact>
    Sub AufloesungPruefenWechselnUndZurueck()
        Dim Screen As New cWinAuf
        Dim Bildschirm As String = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width & "x" & System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        Assert.True(Screen.CheckAufloesung(Bildschirm))
        Assert.False(Screen.CheckAufloesung("320x200"))
        Assert.True(Screen.CheckAufloesung(Bildschirm, 24))
        Assert.False(Screen.CheckAufloesung(Bildschirm, 16))
        Screen.SetScreenMode(99999, 200)
        Assert.Equal(Bildschirm & "x24", Modus())
        Screen.SetScreenMode(320, 200, 16)
        Assert.Equal("320x200x16", Modus())
        Screen.RestoreScreenMode()
        Assert.Equal(Bildschirm & "x24", Modus())
    End Sub

    <Fact>
    Sub AufloesungAnzeigen()
        Dim Meldung As String = Nothing
        Dim Uhr As New Timer With {.Interval = 100}
        AddHandler Uhr.Tick, Sub()
                                 For Each F As Form In Application.OpenForms
                                     If F.Text = "Grafikinfo" Then
                                         Uhr.Stop()
                                         Meldung = String.Join("|", From Feld In F.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
                                                                    Where Feld.FieldType Is GetType(String) Select CStr(Feld.GetValue(F)))
                                         F.Close()
                                         Exit For
                                     End If
                                 Next
                             End Sub
        Uhr.Start()
        Dim Screen As New cWinAuf
        Screen.ShowAufloesung()
        Uhr.Dispose()
        Assert.Contains(" Bildschirmauflösung " & vbTab & System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width & "x", Meldung)
        Assert.Contains("HighColor, 24-Bit Farben", Meldung)
    End Sub

End Class
