Imports System.Reflection

''' <summary>
''' The game window, its keyboard and mouse state and the frame loop, through FullScreenAPI as a
''' game calls it, under Xvfb.
''' </summary>
Public Class FensterTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own API with the window
    ''' shown by the constructor.
    ''' </summary>
    Private API As FullScreenAPI = NeueAPI()
    Private Bildschirm As String = Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height

    Sub New()
        API.ShowForms()
        Ereignisse()
    End Sub

    ''' <summary>
    ''' A test that has already unloaded the window leaves cForms at Nothing, and closing it again
    ''' is skipped.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        If cForms IsNot Nothing Then
            API.CloseForms()
            API.UnloadForms()
        End If
    End Sub

    ''' <summary>
    ''' Raises input by calling the form's non-public handler, such as OnKeyDown, through reflection
    ''' with the given arguments, so no real keyboard or mouse is needed.
    ''' </summary>
    Private Sub Ereignis(ByVal Name As String, ByVal Argument As EventArgs)
        GetType(Form).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cForms, New Object() {Argument})
    End Sub

    <Fact>
    Sub FensterOeffnenSchliessenEntladen()
        Dim Fenster As Form = cForms
        Assert.True(Fenster.Visible)
        Assert.Equal(FormBorderStyle.None, Fenster.FormBorderStyle)
        ' The game screen is 320x200, and mDualBreite and mDualHoehe are twice that.
        Assert.Equal(New Integer() {320, 200, 640, 400}, New Integer() {mScreenBreite, mScreenHoehe, mDualBreite, mDualHoehe})
        Assert.False(API.GetIsClose())
        Assert.StartsWith("320x200x", Modus())
        Assert.Equal(-1, Cursor())
        ' Closing sets the close flag and returns the display to the desktop size recorded in
        ' Bildschirm.
        API.CloseForms()
        Assert.True(API.GetIsClose())
        Assert.StartsWith(Bildschirm & "x", Modus())
        Assert.Equal(0, Cursor())
        API.UnloadForms()
        Assert.Null(cForms)
        Assert.True(Fenster.IsDisposed)
    End Sub

    <Fact>
    Sub TastaturUndMaus()
        Ereignis("OnKeyDown", New KeyEventArgs(Keys.Left))
        Ereignis("OnKeyPress", New KeyPressEventArgs("q"c))
        Assert.True(API.GetKeyScannCode(Keys.Left))
        Assert.Equal("q"c, API.GetKeyAsciCode())
        Ereignis("OnKeyUp", New KeyEventArgs(Keys.Left))
        ' A key counts as held from its down event until its up event.
        Assert.False(API.GetKeyScannCode(Keys.Left))
        Ereignis("OnKeyDown", New KeyEventArgs(Keys.Space))
        API.ClrKeyScannCode()
        API.ClrKeyAsciCode()
        Assert.False(API.GetKeyScannCode(Keys.Space))
        Assert.Equal(Nothing, API.GetKeyAsciCode())
        Dim Knoepfe As New List(Of Byte)
        For Each Knopf As MouseButtons In New MouseButtons() {MouseButtons.Left, MouseButtons.Right, MouseButtons.Middle}
            Ereignis("OnMouseDown", New MouseEventArgs(Knopf, 1, 10, 20, 0))
            Knoepfe.Add(API.GetMausB())
        Next
        ' The left, right and middle buttons read as 1, 2 and 3.
        Assert.Equal(New Byte() {1, 2, 3}, Knoepfe.ToArray())
        Ereignis("OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 30, 40, 0))
        ' A move updates the position but keeps the last button; the up event takes its own
        ' position and sets the button to 0.
        Assert.Equal(New Integer() {30, 40, 3}, New Integer() {API.GetMausX(), API.GetMausY(), API.GetMausB()})
        Ereignis("OnMouseUp", New MouseEventArgs(MouseButtons.Middle, 1, 31, 41, 0))
        Assert.Equal(New Integer() {31, 41, 0}, New Integer() {API.GetMausX(), API.GetMausY(), API.GetMausB()})
        Ereignis("OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 5, 6, 0))
        API.ClrMaus()
        Assert.Equal(New Integer() {0, 0, 0}, New Integer() {API.GetMausX(), API.GetMausY(), API.GetMausB()})
    End Sub

    <Fact>
    Sub BildAufbauUndAnzeigen()
        API.Aktiviere()
        Dim hDC As IntPtr = API.MYGDI.GetBackBufferPointer
        API.MYGDI.ClearBackBuffer(API.GetColorPalette(4))
        API.MYGDI.DrawRechteckGDI(Nothing, hDC, 100, 50, 120, 70, API.GetColorPalette(10), API.GetColorPalette(10), False, True)
        API.WaitVBL(API.The25Frames)
        ' After WaitVBL the back buffer is in the window: 319,199 shows the cleared colour and
        ' 110,60 the rectangle, while column 320, past the 320-pixel frame, shows palette colour
        ' 0.
        Assert.Equal(API.GetColorPalette(4), API.MYGDI.GetPixelGDI(cForms.Handle, Nothing, 319, 199, False))
        Assert.Equal(API.GetColorPalette(10), API.MYGDI.GetPixelGDI(cForms.Handle, Nothing, 110, 60, False))
        Assert.Equal(API.GetColorPalette(0), API.MYGDI.GetPixelGDI(cForms.Handle, Nothing, 320, 100, False))
        API.DeAktiviere()
        ' After DeAktiviere the old back-buffer DC yields -1, which is GetPixel's invalid-colour
        ' result.
        Assert.Equal(-1, API.MYGDI.GetPixelGDI(Nothing, hDC, 0, 0, True))
    End Sub

End Class
