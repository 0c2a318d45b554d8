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

End Module
