Imports System.Reflection

''' <summary>
''' Test helpers: presses "Oky" on the information dialog that New FullScreenAPI shows, and
''' writes small files for the tests.
''' </summary>
Module Hilfe

    Function NeueAPI() As FullScreenAPI
        Dim Uhr As New Timer With {.Interval = 100}
        AddHandler Uhr.Tick, Sub()
                                 For Each F As Form In Application.OpenForms
                                     If TypeOf F Is INFOFORM Then
                                         Uhr.Stop()
                                         CType(F.Controls.Find("MYBUTTON", True)(0), Button).PerformClick()
                                         Exit For
                                     End If
                                 Next
                             End Sub
        Uhr.Start()
        NeueAPI = New FullScreenAPI
        Uhr.Dispose()
    End Function

    ''' <summary>
    ''' Writes a PNG picture of the given size whose pixels Farbe(X, Y) gives as GDI colours.
    ''' </summary>
    Function SchreibeBild(ByVal Name As String, ByVal Breite As Integer, ByVal Hoehe As Integer, ByVal Farbe As Func(Of Integer, Integer, Integer)) As String
        Dim Datei As String = IO.Path.Combine(IO.Path.GetTempPath(), Name)
        Using BMP As New Bitmap(Breite, Hoehe)
            For X As Integer = 0 To Breite - 1
                For Y As Integer = 0 To Hoehe - 1
                    BMP.SetPixel(X, Y, ColorTranslator.FromWin32(Farbe(X, Y)))
                Next
            Next
            BMP.Save(Datei, Imaging.ImageFormat.Png)
        End Using
        Return Datei
    End Function

    ''' <summary>
    ''' Reads the current display mode through cWinAuf's own EnumDisplaySettings declaration.
    ''' </summary>
    Function Modus() As String
        Dim Methode As MethodInfo = GetType(cWinAuf).GetMethod("EnumDisplaySettings", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim Art As Type = Methode.GetParameters()(2).ParameterType.GetElementType()
        Dim Argumente As Object() = {0, -1, Activator.CreateInstance(Art)}
        Art.GetField("dmSize").SetValue(DirectCast(Argumente(2), ValueType), CShort(Runtime.InteropServices.Marshal.SizeOf(Art)))
        Methode.Invoke(Nothing, Argumente)
        Dim Feld = Function(Name As String) Art.GetField(Name).GetValue(Argumente(2))
        Return Feld("dmPelsWidth") & "x" & Feld("dmPelsHeight") & "x" & Feld("dmBitsPerPel")
    End Function

    ''' <summary>
    ''' Reads the cursor's display counter through cWinAuf's own ShowCursor declaration, and leaves
    ''' it as it was.
    ''' </summary>
    Function Cursor() As Integer
        Dim Methode As MethodInfo = GetType(cWinAuf).GetMethod("ShowCursor", BindingFlags.NonPublic Or BindingFlags.Static)
        Cursor = CInt(Methode.Invoke(Nothing, New Object() {1})) - 1
        Methode.Invoke(Nothing, New Object() {0})
    End Function

    Function ZeigeFenster() As Form
        Dim Fenster As New Form With {.FormBorderStyle = FormBorderStyle.None, .BackColor = Color.Black,
            .StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100), .ClientSize = New Size(200, 200)}
        Fenster.Show()
        Ereignisse()
        Return Fenster
    End Function

    ''' <summary>
    ''' Lets a window that was just shown be mapped and painted before a test draws on it.
    ''' </summary>
    Sub Ereignisse()
        For A As Integer = 1 To 20
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next
    End Sub

End Module
