Imports System.Reflection

''' <summary>
''' cGDI, PolygonDraw, the bitmap font and the display mode, under Xvfb through the stand-in of stubs/.
''' </summary>
Public Class GDITests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh cGDI with off-screen
    ''' slot 1 of 64x40 and a new window.
    ''' </summary>
    Private GDI As New cGDI
    Private Fenster As Form
    ''' <summary>
    ''' Colours are COLORREF values with red in the low byte, so &amp;HFF is red and &amp;HFF0000 is
    ''' blue.
    ''' </summary>
    Private Const ROT As Integer = &HFF
    Private Const GRUEN As Integer = &HFF00
    Private Const BLAU As Integer = &HFF0000
    Private Const WEISS As Integer = &HFFFFFF

    Sub New()
        GDI.OffScreenMake(1, 64, 40)
        Fenster = ZeigeFenster()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        GDI.OffScreenFree(1)
        Fenster.Dispose()
    End Sub

    ''' <summary>
    ''' Reads back from off-screen slot 1; the final True selects the DC argument, while False in
    ''' the other calls selects the window handle.
    ''' </summary>
    Private Function Farbe(ByVal X As Integer, ByVal Y As Integer) As Integer
        Return GDI.GetPixelGDI(Nothing, GDI.OffScreenPointer(1), X, Y, True)
    End Function

    <Fact>
    Sub GrundformenImDC()
        Dim hDC As IntPtr = GDI.OffScreenPointer(1)
        ' GDI lines leave out their end point, so drawing from 0 to 10 colours 0..9 and 10,5 stays
        ' black.
        GDI.DrawLinieGDI(Nothing, hDC, 0, 5, 10, 5, ROT, True)
        Assert.Equal(ROT, Farbe(0, 5))
        Assert.Equal(ROT, Farbe(9, 5))
        Assert.Equal(0, Farbe(10, 5))
        ' The first colour is the border and the second the fill; the right and bottom edges at 20
        ' are left out.
        GDI.DrawRechteckGDI(Nothing, hDC, 10, 10, 20, 20, WEISS, BLAU, False, True)
        Assert.Equal(WEISS, Farbe(10, 10))
        Assert.Equal(WEISS, Farbe(19, 19))
        Assert.Equal(BLAU, Farbe(15, 15))
        Assert.Equal(0, Farbe(20, 20))
        ' True as the eighth argument draws only the border, so 5,25 stays black.
        GDI.DrawRechteckGDI(Nothing, hDC, 0, 20, 10, 30, WEISS, BLAU, True, True)
        Assert.Equal(WEISS, Farbe(0, 25))
        Assert.Equal(0, Farbe(5, 25))
        GDI.DrawEllipseGDI(Nothing, hDC, 20, 0, 40, 10, GRUEN, ROT, False, True)
        Assert.Equal(ROT, Farbe(30, 5))
        Assert.Equal(0, Farbe(20, 0))
        GDI.DrawEllipseGDI(Nothing, hDC, 20, 20, 40, 40, GRUEN, ROT, True, True)
        Assert.Equal(GRUEN, Farbe(20, 30))
        Assert.Equal(0, Farbe(30, 30))
        GDI.SetPixelGDI(Nothing, hDC, 39, 39, GRUEN, True)
        Assert.Equal(GRUEN, Farbe(39, 39))
    End Sub

    <Fact>
    Sub GrundformenUndTextImFenster()
        Dim hWnd As IntPtr = Fenster.Handle
        GDI.DrawRechteckGDI(hWnd, Nothing, 0, 0, 100, 40, ROT, ROT, False, False)
        GDI.DrawLinieGDI(hWnd, Nothing, 0, 50, 10, 50, GRUEN, False)
        GDI.SetPixelGDI(hWnd, Nothing, 60, 60, BLAU, False)
        Assert.Equal(ROT, GDI.GetPixelGDI(hWnd, Nothing, 99, 39, False))
        Assert.Equal(GRUEN, GDI.GetPixelGDI(hWnd, Nothing, 9, 50, False))
        Assert.Equal(BLAU, GDI.GetPixelGDI(hWnd, Nothing, 60, 60, False))
        ' Within the text box of 10..33 by 10..19 only the text and background colours appear, and
        ' the rectangle pixel just left of it keeps red.
        GDI.DrawTextGDI(hWnd, 10, 10, "WWWW", WEISS, BLAU, False)
        Dim Farben As New HashSet(Of Integer)
        For X As Integer = 10 To 33
            For Y As Integer = 10 To 19
                Farben.Add(GDI.GetPixelGDI(hWnd, Nothing, X, Y, False))
            Next
        Next
        Assert.Equal(New Integer() {BLAU, WEISS}, Farben.OrderBy(Function(F) F).ToArray())
        Assert.Equal(ROT, GDI.GetPixelGDI(hWnd, Nothing, 9, 10, False))
    End Sub

    ''' <summary>
    ''' A 4x2 picture: red, green, blue, black in the top row, white in the bottom row.
    ''' </summary>
    Private Function LadeBild(ByVal Slot As Byte) As IntPtr
        Dim Oben As Integer() = {ROT, GRUEN, BLAU, 0}
        ' The file returned by SchreibeBild is loaded into the slot, and the slot's pointer is a
        ' DC that GetPixelGDI reads from.
        GDI.LoadMemoryBitMap(Slot, SchreibeBild("bild.png", 4, 2, Function(X, Y) If(Y = 0, Oben(X), WEISS)))
        Return GDI.GetMemoryBitMapPointer(Slot)
    End Function

    <Fact>
    Sub BildLadenGroesseUndPixel()
        Dim hDC As IntPtr = LadeBild(2)
        Assert.Equal(4, GDI.GetMemoryBitMapBreite(2))
        Assert.Equal(2, GDI.GetMemoryBitMapHoehe(2))
        Assert.Equal(GRUEN, GDI.GetPixelGDI(Nothing, hDC, 1, 0, True))
        Assert.Equal(WEISS, GDI.GetPixelGDI(Nothing, hDC, 3, 1, True))
        ' A missing file raises FileNotFoundException to the caller rather than being skipped.
        Assert.Throws(Of IO.FileNotFoundException)(Sub() GDI.LoadMemoryBitMap(3, "/fehlt/bild.png"))
        GDI.UnLoadMemoryBitMap(2)
    End Sub

    <Fact>
    Sub BildUndGestrecktesBildZeichnen()
        LadeBild(2)
        ' Copies the 2x2 block at source 1,0 to 10,10, giving green and blue on top and white
        ' below; 12,10 stays untouched.
        GDI.DrawMemoryPicture(Nothing, GDI.OffScreenPointer(1), 2, 10, 10, 1, 0, 2, 2, True)
        Assert.Equal(GRUEN, Farbe(10, 10))
        Assert.Equal(BLAU, Farbe(11, 10))
        Assert.Equal(WEISS, Farbe(11, 11))
        Assert.Equal(0, Farbe(12, 10))
        ' Stretching the 4x2 picture to 8x4 doubles each source pixel, so 1,1 is red, 2,0 green
        ' and 7,3 white.
        GDI.DrawMemoryStrechPicture(Fenster.Handle, Nothing, 2, 0, 0, 8, 4, 0, 0, 4, 2, False)
        Assert.Equal(ROT, GDI.GetPixelGDI(Fenster.Handle, Nothing, 1, 1, False))
        Assert.Equal(GRUEN, GDI.GetPixelGDI(Fenster.Handle, Nothing, 2, 0, False))
        Assert.Equal(WEISS, GDI.GetPixelGDI(Fenster.Handle, Nothing, 7, 3, False))
    End Sub

    <Fact>
    Sub SpriteMitMaskeBehaeltHintergrund()
        Dim Maske As IntPtr = LadeBild(3)
        LadeBild(2)
        ' In the mask, the red pixel at 0,0 becomes 0 and the black pixel at 3,0 becomes white.
        GDI.MakeMemoryMaske(Nothing, Maske, 4, 2, True)
        Assert.Equal(0, GDI.GetPixelGDI(Nothing, Maske, 0, 0, True))
        Assert.Equal(WEISS, GDI.GetPixelGDI(Nothing, Maske, 3, 0, True))
        GDI.MakeMemoryFill(Nothing, GDI.OffScreenPointer(1), 10, 10, GRUEN, True)
        ' Where the mask is white, here at 3,0, the green background shows through; elsewhere the
        ' picture's pixels are drawn, and 4,0 lies past the 4-pixel width.
        GDI.DrawMemorySprite(Nothing, GDI.OffScreenPointer(1), 2, 3, 0, 0, 0, 0, 4, 2, True)
        Assert.Equal(ROT, Farbe(0, 0))
        Assert.Equal(BLAU, Farbe(2, 0))
        Assert.Equal(GRUEN, Farbe(3, 0))
        Assert.Equal(WEISS, Farbe(3, 1))
        Assert.Equal(GRUEN, Farbe(4, 0))
    End Sub

    <Fact>
    Sub PixelBearbeitungUndKopie()
        Dim hDC As IntPtr = GDI.OffScreenPointer(1)
        GDI.MakeMemoryFill(Nothing, hDC, 3, 2, ROT, True)
        Assert.Equal(ROT, Farbe(2, 1))
        Assert.Equal(0, Farbe(3, 1))
        GDI.SetPixelGDI(Nothing, hDC, 1, 1, BLAU, True)
        ' Replaces red with green inside the 3x2 block, while the blue pixel set at 1,1 stays.
        GDI.MakeMemoryPixel(Nothing, hDC, 3, 2, ROT, GRUEN, True)
        Assert.Equal(GRUEN, Farbe(0, 0))
        Assert.Equal(BLAU, Farbe(1, 1))
        GDI.MakeMemoryCopy(Nothing, hDC, 0, 0, True, Fenster.Handle, Nothing, 5, 5, False, 3, 2)
        Assert.Equal(GRUEN, GDI.GetPixelGDI(Fenster.Handle, Nothing, 5, 5, False))
        Assert.Equal(BLAU, GDI.GetPixelGDI(Fenster.Handle, Nothing, 6, 6, False))
        ' Pixels of the extra GRUEN colour are not copied: the green 0,0 does not reach 10,0,
        ' while the blue 1,1 lands at 11,1.
        GDI.MakeMemoryCopy(Nothing, hDC, 0, 0, True, Nothing, hDC, 10, 0, True, 3, 2, GRUEN)
        Assert.Equal(0, Farbe(10, 0))
        Assert.Equal(BLAU, Farbe(11, 1))
    End Sub

    <Fact>
    Sub BildschirmAufnahmeInsFenster()
        GDI.Aktiviere(320, 200)
        ' Ecke is the window's client origin on screen; copying the capture back shifted by -Ecke
        ' brings the square drawn at 20,20 back to 20,20.
        Dim Ecke As Point = Fenster.PointToScreen(Point.Empty)
        GDI.DrawRechteckGDI(Fenster.Handle, Nothing, 20, 20, 24, 24, BLAU, BLAU, False, False)
        GDI.CopyWindowWorkingToBuffer()
        GDI.DrawRechteckGDI(Fenster.Handle, Nothing, 0, 0, 200, 200, 0, 0, False, False)
        GDI.CopyWindowWorkingToWindow(Fenster.Handle, -Ecke.X, -Ecke.Y, GDI.WindowWorkingB, GDI.WindowWorkingH)
        Assert.Equal(BLAU, GDI.GetPixelGDI(Fenster.Handle, Nothing, 20, 20, False))
        Assert.Equal(0, GDI.GetPixelGDI(Fenster.Handle, Nothing, 24, 20, False))
        GDI.CopyWindowWorkingToWindow(Fenster.Handle, 0, 0, GDI.WindowWorkingB \ 2, GDI.WindowWorkingH \ 2)
        ' At half size a point lands at half its coordinates: with the window at 100,50, the
        ' square's pixel 122,72 is read at 61,36.
        Assert.Equal(BLAU, GDI.GetPixelGDI(Fenster.Handle, Nothing, (Ecke.X + 22) \ 2, (Ecke.Y + 22) \ 2, False))
        GDI.Deaktiviere()
    End Sub

    <Fact>
    Sub SpeicherBlockMitRasterOperationen()
        GDI.OffScreenMake(2, 4, 4)
        Dim Quelle As IntPtr = GDI.OffScreenPointer(2)
        GDI.MakeMemoryFill(Nothing, Quelle, 4, 4, &HFF00FF, True)
        Dim Ziel As IntPtr = GDI.OffScreenPointer(1)
        GDI.MakeMemoryFill(Nothing, Ziel, 12, 8, &HFFFF, True)
        ' Source &HFF00FF onto destination &HFFFF: SRCCOPY leaves &HFF00FF, SRCAND gives &HFF00FF
        ' And &HFFFF = &HFF, and SRCINVERT gives the Xor &HFFFF00, on 2x2 blocks at X 0, 4 and 8.
        GDI.KopiereMemoryBlock(Quelle, Ziel, 0, 0, 0, 0, 0, 2, 2, cGDI.SRCCOPY)
        GDI.KopiereMemoryBlock(Quelle, Ziel, 0, 4, 0, 0, 0, 2, 2, cGDI.SRCAND)
        GDI.KopiereMemoryBlock(Quelle, Ziel, 0, 8, 0, 0, 0, 2, 2, cGDI.SRCINVERT)
        Assert.Equal(&HFF00FF, Farbe(1, 1))
        Assert.Equal(&HFF, Farbe(5, 1))
        Assert.Equal(&HFFFF00, Farbe(9, 1))
        Assert.Equal(&HFFFF, Farbe(2, 1))
        ' Stretches the 2x2 source onto a 4x4 block at 0,4 with Xor, so 3,7 is its last pixel and
        ' 4,7 lies just outside.
        GDI.KopiereMemoryStrechBlock(Quelle, Ziel, 0, 0, 4, 4, 4, 0, 0, 2, 2, cGDI.SRCINVERT)
        Assert.Equal(&HFFFF00, Farbe(3, 7))
        Assert.Equal(&HFFFF, Farbe(4, 7))
        GDI.OffScreenFree(2)
    End Sub


    <Fact>
    Sub PolygonGefuelltUndUmriss()
        Dim POLY As New cPOLY
        Dim Dreieck(3) As mFullScreenAPI.POINTAPI
        POLY.PolygonCreate(0, 0, Dreieck, 0)
        POLY.PolygonCreate(20, 0, Dreieck, 1)
        POLY.PolygonCreate(0, 20, Dreieck, 2)
        ' The points are shifted so that the WxH box is centred on X,Y: at 10,10 with 20x20 the
        ' shift is 10-20/2=0, so 0,0 is on the outline, 5,5 in the fill, and 15,15 past the
        ' slanted edge stays black.
        POLY.PolygonDraw(Nothing, GDI.OffScreenPointer(1), 10, 10, 20, 20, ROT, GRUEN, Dreieck, 3, False, True)
        Assert.Equal(ROT, Farbe(0, 0))
        Assert.Equal(GRUEN, Farbe(5, 5))
        Assert.Equal(0, Farbe(15, 15))
        ' At 40,10 the shift is 30,0, and True draws only the outline, so 30,10 on the left edge
        ' is red while 35,5 inside stays black.
        POLY.PolygonDraw(Nothing, GDI.OffScreenPointer(1), 40, 10, 20, 20, ROT, GRUEN, Dreieck, 3, True, True)
        Assert.Equal(ROT, Farbe(30, 10))
        Assert.Equal(0, Farbe(35, 5))
    End Sub

    ''' <summary>
    ''' Draws case Fall in colour C and reads the colour back: a line, rectangle, ellipse and
    ''' polygon in a DC (0 to 3) and in the window (4 to 7), the back buffer, a picture slot and an
    ''' off-screen slot, both loaded and freed again.
    ''' </summary>
    Private Function Zeichne(ByVal Fall As Integer, ByVal C As Integer) As Integer
        Dim hDC As IntPtr = GDI.OffScreenPointer(1)
        Dim hWnd As IntPtr = Fenster.Handle
        ' Mode True makes each call use hDC and False makes it use hWnd, so both handles are
        ' passed and the case decides which one is used.
        Dim Mode As Boolean = Fall < 4
        ' Points 0,0, 8,0 and 0,8 plus a spare fourth entry, of which only three are drawn; placed
        ' at 4,4 with size 8x8 the shift is 0, so 2,2 lies inside.
        Dim Dreieck As mFullScreenAPI.POINTAPI() = {Nothing, New mFullScreenAPI.POINTAPI With {.X = 8}, New mFullScreenAPI.POINTAPI With {.Y = 8}, Nothing}
        Select Case Fall
            Case 0, 4 : GDI.DrawLinieGDI(hWnd, hDC, 0, 2, 4, 2, C, Mode)
            Case 1, 5 : GDI.DrawRechteckGDI(hWnd, hDC, 0, 0, 4, 4, C, C, False, Mode)
            Case 2, 6 : GDI.DrawEllipseGDI(hWnd, hDC, 0, 0, 5, 5, C, C, False, Mode)
            Case 3, 7 : Call New cPOLY().PolygonDraw(hWnd, hDC, 4, 4, 8, 8, C, C, Dreieck, 3, False, Mode)
            Case 8
                GDI.ClearBackBuffer(C)
                hDC = GDI.GetBackBufferPointer
                Mode = True
            Case 9
                Dim Datei As String = IO.Path.Combine(IO.Path.GetTempPath(), C & ".png")
                ' Each colour gets one file in the temp folder, written only if it is missing, so
                ' the 10000 rounds reuse it.
                If Not IO.File.Exists(Datei) Then SchreibeBild(C & ".png", 1, 1, Function(X, Y) C)
                GDI.LoadMemoryBitMap(4, Datei)
                Zeichne = GDI.GetPixelGDI(Nothing, GDI.GetMemoryBitMapPointer(4), 0, 0, True)
                GDI.UnLoadMemoryBitMap(4)
                Return Zeichne
            Case 10
                GDI.OffScreenMake(5, 4, 4)
                GDI.MakeMemoryFill(Nothing, GDI.OffScreenPointer(5), 4, 4, C, True)
                Zeichne = GDI.GetPixelGDI(Nothing, GDI.OffScreenPointer(5), 2, 2, True)
                GDI.OffScreenFree(5)
                Return Zeichne
        End Select
        ' Point 2,2 lies on the line at Y 2 and inside the rectangle, the ellipse and the
        ' triangle.
        Return GDI.GetPixelGDI(hWnd, hDC, 2, 2, Mode)
    End Function

    ''' <summary>
    ''' Windows lets a process hold 10000 GDI objects. A call that leaves a pen, brush or bitmap
    ''' behind each time uses them all up in these rounds, and then draws in no new colour.
    ''' </summary>
    <Fact>
    Sub ZeichnenUndFreigebenLassenNichtsZurueck()
        GDI.Aktiviere(320, 200)
        For Fall As Integer = 0 To 10
            For Runde As Integer = 1 To 10000
                Zeichne(Fall, ROT)
            Next
            ' Each case ends in blue, so a case that still returns the red of the earlier rounds
            ' fails the check.
            Assert.Equal(BLAU, Zeichne(Fall, BLAU))
        Next
        GDI.Deaktiviere()
    End Sub

    ''' <summary>
    ''' A 320x32 font picture: every glyph cell is filled with its own colour (cell number + 1).
    ''' </summary>
    Private Function LadeFont() As cFont
        ' Cells are 16x16 with 20 per row: pixel 16,0 gets 0*20+16\16+1=2, and pixel 16,16 gets
        ' 1*20+1+1=22.
        GDI.LoadMemoryBitMap(20, SchreibeBild("font.png", 320, 32, Function(X, Y) (Y \ 16) * 20 + X \ 16 + 1))
        Return New cFont
    End Function

    <Fact>
    Sub TextAusgabeMittigUndNicht()
        Dim Font As cFont = LadeFont()
        Dim Bild As IntPtr = GDI.GetMemoryBitMapPointer(20)
        ' Not centred, the text starts at 0,0: 'A' draws the cell of colour 1 over 0..15 and 'b'
        ' the cell of colour 2 from 16.
        Font.TextAusgabe(0, 0, "Ab", False, Bild, Bild, GDI.OffScreenPointer(1), False, 64)
        Assert.Equal(1, Farbe(15, 15))
        Assert.Equal(2, Farbe(16, 0))
        ' Centred in width 64, the 32-pixel text starts at (64-32)/2=16, leaving 15,20 black.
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
        ' Key 0 adds nothing, and 'y' is refused once the limit of 2 characters is reached.
        For Each Taste As Short In New Short() {Asc("z"), 0, Asc("1"), Asc("y")}
            Text = Font.TextEingabe(Taste, 0, 0, False, 2, Text, Bild, Bild, GDI.OffScreenPointer(1), False, 64)
        Next
        Assert.Equal("z1", Text)
        Assert.Equal(27, Farbe(16, 0))
        ' Key 8 removes the last character; on an empty text it returns the empty text.
        Text = Font.TextEingabe(8, 0, 0, False, 2, Text, Bild, Bild, GDI.OffScreenPointer(1), False, 64)
        Assert.Equal("z", Text)
        Assert.Equal("", Font.TextEingabe(8, 0, 0, False, 2, "", Bild, Bild, GDI.OffScreenPointer(1), False, 64))
    End Sub

    <Fact>
    Sub AufloesungPruefenWechselnUndZurueck()
        Dim Screen As New cWinAuf
        Dim Bildschirm As String = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width & "x" & System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        Assert.True(Screen.CheckAufloesung(Bildschirm))
        ' CheckAufloesung accepts the desktop size and 24 bits but refuses 320x200 and 16 bits.
        Assert.False(Screen.CheckAufloesung("320x200"))
        Assert.True(Screen.CheckAufloesung(Bildschirm, 24))
        Assert.False(Screen.CheckAufloesung(Bildschirm, 16))
        Screen.SetScreenMode(99999, 200)
        Assert.Equal(Bildschirm & "x24", Modus())
        ' SetScreenMode still switches to 320x200 at 16 bits, and RestoreScreenMode returns to the
        ' desktop mode.
        Screen.SetScreenMode(320, 200, 16)
        Assert.Equal("320x200x16", Modus())
        Screen.RestoreScreenMode()
        Assert.Equal(Bildschirm & "x24", Modus())
    End Sub

    <Fact>
    Sub AufloesungAnzeigen()
        Dim Meldung As String = Nothing
        ' ShowAufloesung does not return until its dialog closes; this timer runs while it waits,
        ' copies the dialog's private string fields and closes it so that the call returns.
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
        Assert.Contains("TrueColor, 24-Bit Farben", Meldung)
    End Sub

End Class
