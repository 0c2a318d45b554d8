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

    Function ZeigeFenster() As Form
        Dim Fenster As New Form With {.FormBorderStyle = FormBorderStyle.None, .BackColor = Color.Black,
            .StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100), .ClientSize = New Size(200, 200)}
        Fenster.Show()
        For A As Integer = 1 To 20
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Next
        Return Fenster
    End Function

End Module
