''' <summary>
''' Wraps a full-screen game layer behind one object. It creates the drawing, polygon, animation,
''' font and media helpers, and opens and closes the cFORM window through the shared cForms
''' variable. It also exposes the keyboard and mouse state that cFORM's event handlers write into
''' shared variables. A game loop calls ShowForms first, so the form's Load handler sets the 320x200
''' screen size, then Aktiviere, then WaitVBL once per frame. Constructing it seeds the random
''' generator, fills the palette and blocks on a modal information dialog.
''' </summary>
Public Class FullScreenAPI

    Public MYMEDIA As New cMedia
    Private MYSCREEN As New cWinAuf
    Public MYGDI As New cGDI
    Public MYPOLY As New cPOLY
    Public MYANIM As New FastVGAAnimation
    Public MYFONT As New cFont


    ''' <summary>
    ''' Frame delays meant for WaitVBL: 55 ms gives about 18 frames per second and 40 ms gives 25.
    ''' </summary>
    Public The18Frames = 55 '55 ms delay per Frame
    Public The25Frames = 40 '40 ms delay per Frame


    ' # # # # # # # # # # # # # # # Gallium Forms # # # # # # # # # # # # # # #

    Sub ShowForms()
        cForms = New cFORM
        Beep()
        cForms.Show()
    End Sub

    Sub CloseForms()
        cForms.Close()
    End Sub

    Sub UnloadForms()
        cForms.Dispose()
        cForms = Nothing
    End Sub

    ''' <summary>
    ''' Returns False once the form has loaded and True once its Closing or Closed handler has run,
    ''' so a loop can keep going while this is False.
    ''' </summary>
    Function GetIsClose() As Boolean
        Return mScreenIsOpen
    End Function

    ' # # # # # # # # # # # # # # # Gallium Keyboard und Mouse # # # # # # # # # # # # # # #

    Sub ClrKeyAsciCode()
        ' Assigning Nothing to a Char sets it to Chr(0), the value TextEingabe treats as no key.
        KeyAsciCode = Nothing
    End Sub

    Function GetKeyAsciCode() As Char
        Return KeyAsciCode
    End Function

    Sub ClrKeyScannCode()
        Dim A As Integer
        For A = 0 To 255
            KeyScannCode(A) = False
        Next
    End Sub

    Function GetKeyScannCode(ByVal TheKey As Byte) As Boolean
        Return KeyScannCode(TheKey)
    End Function

    Sub ClrMaus()
        MausX = 0 : MausY = 0 : MausB = 0
    End Sub

    Function GetMausX() As Integer
        Return MausX
    End Function

    Function GetMausY() As Integer
        Return MausY
    End Function

    Function GetMausB() As Byte
        Return MausB
    End Function

    ' # # # # # # # # # # # # # # # Gallium GDI # # # # # # # # # # # # # # #

    Sub Aktiviere()
        ' Uses the screen size set by cFORM's Load handler, so call this only after ShowForms.
        MYGDI.Aktiviere(mScreenBreite, mScreenHoehe)
    End Sub

    Sub DeAktiviere()
        MYGDI.Deaktiviere()
    End Sub

    ' # # # # # # # # # # # # # # # Gallium WaitVBL Function # # # # # # # # # # # # # # #

    Sub DoEvents()
        Application.DoEvents()
    End Sub

    Sub DoWait(ByVal TheTime As Byte)
        System.Threading.Thread.Sleep(TheTime)
    End Sub

    Sub DoShowBackBuffer()
        MYGDI.ShowBackBuffer(cForms.Handle)
    End Sub

    ''' <summary>
    ''' Presents the frame, then pumps messages so cFORM's key and mouse handlers update the shared
    ''' input state, then sleeps TheFrames milliseconds, at most 255 because of the Byte type.
    ''' cForms must be shown, since the back buffer is copied to its window handle.
    ''' </summary>
    Sub WaitVBL(ByVal TheFrames As Byte)
        DoShowBackBuffer()
        DoEvents()
        DoWait(TheFrames)
    End Sub

    ' # # # # # # # # # # # # # # # Gallium Palette # # # # # # # # # # # # # # #

    Private MyPalette(16) As Integer

    Function MakeRGBColor(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte) As Integer
        Return RGB(R, G, B)
    End Function

    ''' <summary>
    ''' Fills indices 0 to 15 of the 17-entry palette; index 16 is left for SetColorPaletteUser.
    ''' </summary>
    Private Sub SetColorPalette()
        MyPalette(0) = RGB(0, 0, 0) 'Schwarz
        MyPalette(1) = RGB(255, 255, 255) 'Weiss
        MyPalette(2) = RGB(255, 255, 0) 'Gelb Hell
        MyPalette(3) = RGB(255, 200, 0) 'Gelb Dunkel
        MyPalette(4) = RGB(255, 0, 0) 'Rot Hell
        MyPalette(5) = RGB(155, 0, 0) 'Rot Dunkel
        MyPalette(6) = RGB(125, 0, 0) 'Braun Hell

        MyPalette(7) = RGB(0, 255, 255) 'Cyan 
        MyPalette(8) = RGB(0, 0, 255) 'Blau Hell
        MyPalette(9) = RGB(0, 0, 175) 'Blau Dunkel
        MyPalette(10) = RGB(0, 255, 0) 'Grün Hell
        MyPalette(11) = RGB(0, 175, 0) 'Grün Dunkel
        MyPalette(12) = RGB(200, 200, 200) 'Grau Hell
        MyPalette(13) = RGB(155, 155, 155) 'Grau Dunkel
        MyPalette(14) = RGB(255, 160, 195) 'Rosa 
        MyPalette(15) = RGB(255, 0, 255) 'Lilaa
    End Sub

    ''' <summary>
    ''' Valid numbers are 0 to 16; a larger Nummer throws IndexOutOfRangeException.
    ''' </summary>
    Function GetColorPalette(ByVal Nummer As Byte) As Integer
        Return MyPalette(Nummer)
    End Function

    Sub SetColorPaletteUser(ByVal TheColor As Integer)
        MyPalette(16) = TheColor
    End Sub

    ' # # # # # # # # # # # # # # # Gallium Internal # # # # # # # # # # # # # # #

    Function APIPath() As String
        Return Application.StartupPath & "\"
    End Function

    ''' <summary>
    ''' Rnd returns a value in [0, 1), so the result runs from 1 to Wert; for Wert 6, Rnd 0.99 gives
    ''' Int(6.94) = 6 and Rnd 0 gives 1.
    ''' </summary>
    Function Random(ByVal Wert As Integer) As Integer
        Random = Int(Wert * Rnd() + 1)
    End Function

    Sub Information()
        Dim NewInfoForm As New INFOFORM
        Beep()
        NewInfoForm.ShowDialog()
        NewInfoForm.Dispose()
        NewInfoForm = Nothing
    End Sub

    ''' <summary>
    ''' Randomize runs before any Random call so each run gets a different sequence; the modal
    ''' dialog means construction returns only after the user closes it.
    ''' </summary>
    Sub New()
        Randomize()
        SetColorPalette()
        Information()
    End Sub
End Class
