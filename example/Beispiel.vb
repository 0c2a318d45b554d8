''' <summary>
''' The host's part of a game written on cFullScreenAPI, and no more: the information dialog, the
''' game window and a frame loop that draws a frame and moves one object with the arrow keys,
''' until Escape or the window closes.
''' </summary>
Module Beispiel

    Sub Main()
        Dim API As New FullScreenAPI
        API.ShowForms()
        API.Aktiviere()

        Dim Spieler As Byte = API.MYANIM.ObjektReservieren()
        API.MYANIM.SetzeIdee("Spieler", Spieler)
        API.MYANIM.SetzeObjekt(152, 92, 4, 4, 0, 16, 16, Spieler)

        Dim Dreieck(3) As mFullScreenAPI.POINTAPI
        API.MYPOLY.PolygonCreate(20, 0, Dreieck, 0)
        API.MYPOLY.PolygonCreate(40, 40, Dreieck, 1)
        API.MYPOLY.PolygonCreate(0, 40, Dreieck, 2)

        Do Until API.GetKeyScannCode(Keys.Escape) OrElse API.GetIsClose()
            Dim hDC As IntPtr = API.MYGDI.GetBackBufferPointer
            API.MYGDI.ClearBackBuffer(API.GetColorPalette(9))
            API.MYGDI.DrawRechteckGDI(Nothing, hDC, 8, 8, 312, 192, API.GetColorPalette(2), API.GetColorPalette(0), True, True)
            API.MYPOLY.PolygonDraw(Nothing, hDC, 60, 60, 40, 40, API.GetColorPalette(1), API.GetColorPalette(10), Dreieck, 3, False, True)

            Dim Richtung As Byte = 0
            If API.GetKeyScannCode(Keys.Up) Then Richtung = 8
            If API.GetKeyScannCode(Keys.Down) Then Richtung = 2
            If API.GetKeyScannCode(Keys.Left) Then Richtung = 4
            If API.GetKeyScannCode(Keys.Right) Then Richtung = 6
            API.MYANIM.SetzeRichtung(Richtung, Spieler)
            API.MYANIM.MoveObjekt(Spieler)

            Dim X As Integer = API.MYANIM.LeseObjektX(Spieler)
            Dim Y As Integer = API.MYANIM.LeseObjektY(Spieler)
            API.MYGDI.DrawEllipseGDI(Nothing, hDC, X, Y, X + 16, Y + 16, API.GetColorPalette(1), API.GetColorPalette(4), False, True)

            API.WaitVBL(API.The25Frames)
        Loop

        API.DeAktiviere()
        API.CloseForms()
        API.UnloadForms()
    End Sub

End Module
