''' <summary>
''' Draws text from a font bitmap of 16 by 16 glyphs laid out in two rows of 20.
''' </summary>
Public Class cFont
    Private XFontHohl(40) As Integer
    Private YFontHohl(40) As Integer

    Private FontBreite As Integer
    Private FontHöhe As Integer


    Private Const SRCCOPY As Integer = &HCC0020                 ' dest = source
    Private Const SRCAND As Integer = &H8800C6                  ' dest = source And dest
    Private Const SRCINVERT As Integer = &H660046               ' dest = source XOR dest
    Private Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer

    ''' <summary>
    ''' Mode False copies the glyph cell as it is, background included. Mode True draws it
    ''' transparently: the mask is ANDed in first to clear the glyph's pixels in the destination,
    ''' then the image is XORed on top. For this to work, the image must be black wherever the mask
    ''' keeps the background, and the two calls must stay in this order.
    ''' </summary>
    Private Sub KopiereMemoryBlock(ByVal ShDCB As IntPtr, ByVal ShDCM As IntPtr, ByVal DhDC As IntPtr, ByVal AnX As Integer, ByVal AnY As Integer, ByVal VonX As Integer, ByVal VonY As Integer, ByVal Breite As Integer, ByVal Hoehe As Integer, ByVal Mode As Boolean)
        If Mode = False Then
            BitBlt(DhDC, AnX, AnY, Breite, Hoehe, ShDCB, VonX, VonY, SRCCOPY)
        Else
            BitBlt(DhDC, AnX, AnY, Breite, Hoehe, ShDCM, VonX, VonY, SRCAND)
            BitBlt(DhDC, AnX, AnY, Breite, Hoehe, ShDCB, VonX, VonY, SRCINVERT)
        End If
    End Sub

    ''' <summary>
    ''' Fills indices 0 to 39 row by row with X = (index Mod 20) * 16 and Y = (index \ 20) * 16. For
    ''' example, index 25 lands at X 80, Y 16, so glyphs are read from a 320 by 32 area.
    ''' </summary>
    Private Sub InitFont()
        FontBreite = 16
        FontHöhe = 16

        Dim Z, I As Integer
        Dim A As Byte = 0
        Dim StartY As Integer = 0

        For Z = 1 To 2
            Dim StartX As Integer = 0
            For I = 1 To 20
                XFontHohl(A) = StartX
                YFontHohl(A) = StartY
                StartX = StartX + FontBreite
                A = A + 1
            Next
            StartY = StartY + FontHöhe
        Next
    End Sub

    ''' <summary>
    ''' Letters are lowercased first, so upper and lower case share one glyph. Digits 1 to 9 take
    ''' cells 26 to 34, and 0 comes last at 35. A character without a case draws nothing.
    ''' </summary>
    Public Sub ZeichenAusgabe(ByVal X As Integer, ByVal Y As Integer, ByVal C As Char, ByVal ShDCB As IntPtr, ByVal ShDCM As IntPtr, ByVal DhDC As IntPtr, ByVal Mode As Boolean)
        Select Case CChar(StrConv(C, vbLowerCase))
            Case "a"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(00), YFontHohl(00), 16, 16, Mode)
            Case "b"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(01), YFontHohl(01), 16, 16, Mode)
            Case "c"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(02), YFontHohl(02), 16, 16, Mode)
            Case "d"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(03), YFontHohl(03), 16, 16, Mode)
            Case "e"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(04), YFontHohl(04), 16, 16, Mode)
            Case "f"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(05), YFontHohl(05), 16, 16, Mode)
            Case "g"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(06), YFontHohl(06), 16, 16, Mode)
            Case "h"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(07), YFontHohl(07), 16, 16, Mode)
            Case "i"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(08), YFontHohl(08), 16, 16, Mode)
            Case "j"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(09), YFontHohl(09), 16, 16, Mode)
            Case "k"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(10), YFontHohl(10), 16, 16, Mode)
            Case "l"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(11), YFontHohl(11), 16, 16, Mode)
            Case "m"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(12), YFontHohl(12), 16, 16, Mode)
            Case "n"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(13), YFontHohl(13), 16, 16, Mode)
            Case "o"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(14), YFontHohl(14), 16, 16, Mode)
            Case "p"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(15), YFontHohl(15), 16, 16, Mode)
            Case "q"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(16), YFontHohl(16), 16, 16, Mode)
            Case "r"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(17), YFontHohl(17), 16, 16, Mode)
            Case "s"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(18), YFontHohl(18), 16, 16, Mode)
            Case "t"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(19), YFontHohl(19), 16, 16, Mode)
            Case "u"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(20), YFontHohl(20), 16, 16, Mode)
            Case "v"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(21), YFontHohl(21), 16, 16, Mode)
            Case "w"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(22), YFontHohl(22), 16, 16, Mode)
            Case "x"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(23), YFontHohl(23), 16, 16, Mode)
            Case "y"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(24), YFontHohl(24), 16, 16, Mode)
            Case "z"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(25), YFontHohl(25), 16, 16, Mode)
            Case "1"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(26), YFontHohl(26), 16, 16, Mode)
            Case "2"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(27), YFontHohl(27), 16, 16, Mode)
            Case "3"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(28), YFontHohl(28), 16, 16, Mode)
            Case "4"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(29), YFontHohl(29), 16, 16, Mode)
            Case "5"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(30), YFontHohl(30), 16, 16, Mode)
            Case "6"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(31), YFontHohl(31), 16, 16, Mode)
            Case "7"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(32), YFontHohl(32), 16, 16, Mode)
            Case "8"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(33), YFontHohl(33), 16, 16, Mode)
            Case "9"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(34), YFontHohl(34), 16, 16, Mode)
            Case "0"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(35), YFontHohl(35), 16, 16, Mode)
            Case "."c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(36), YFontHohl(36), 16, 16, Mode)
            Case " "c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(37), YFontHohl(37), 16, 16, Mode)
            Case "|"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(38), YFontHohl(38), 16, 16, Mode)
            Case "@"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontHohl(39), YFontHohl(39), 16, 16, Mode)
        End Select
    End Sub

    ''' <summary>
    ''' With Center set, X is ignored and the line is centred on ScreenBreite, assuming 16 pixels
    ''' per character. For example, 5 characters on a 320 wide screen start at 160 - 40 = 120. A
    ''' character without a glyph still advances 16 pixels.
    ''' </summary>
    Public Sub TextAusgabe(ByVal X As Integer, ByVal Y As Integer, ByVal Text As String, ByVal Center As Boolean, ByVal ShDCB As IntPtr, ByVal ShDCM As IntPtr, ByVal DhDC As IntPtr, ByVal Mode As Boolean, ByVal ScreenBreite As Integer)
        Dim NewX As Integer
        Dim MiniChar As Char
        Dim I As Short
        Dim N As Short
        N = Len(Text)
        If Center = True Then
            ' The division is floating point and is rounded when stored in the Integer. On a 320
            ' wide screen, any line over 20 characters starts at a negative X.
            NewX = (ScreenBreite / 2) - ((N * 16) / 2)
        Else
            NewX = X
        End If
        X = NewX
        For I = 1 To N
            MiniChar = CChar(Mid(Text, I, 1))
            ZeichenAusgabe(X, Y, MiniChar, ShDCB, ShDCM, DhDC, Mode)
            X = X + 16
        Next
    End Sub

    ''' <summary>
    ''' Asci 0 means no key and 8 is backspace. Any other code is appended only while the text is
    ''' shorter than MaxiMal, but backspace works at any length. The whole text is redrawn on each
    ''' call and the new text is returned, so the caller must keep it and pass it back as FontBackup
    ''' next time.
    ''' </summary>
    Public Function TextEingabe(ByVal Asci As Short, ByVal X As Integer, ByVal Y As Integer, ByVal Center As Boolean, ByVal MaxiMal As Byte, ByVal FontBackup As String, ByVal ShDCB As IntPtr, ByVal ShDCM As IntPtr, ByVal DhDC As IntPtr, ByVal Mode As Boolean, ByVal ScreenBreite As Integer) As String

        If Len(FontBackup) < MaxiMal Then
            If Asci <> 0 Then
                If Asci <> 8 Then
                    FontBackup = FontBackup & Chr(Asci)
                End If
            End If
        End If

        ' Backspace
        If Asci = 8 Then
            ' On empty text, backspace does nothing.
            If Len(FontBackup) > 0 Then
                Dim TempFontBackup As String = Left(FontBackup, Len(FontBackup) - 1)
                FontBackup = TempFontBackup
            End If
        End If

        Asci = Nothing
        TextAusgabe(X, Y, FontBackup, Center, ShDCB, ShDCM, DhDC, Mode, ScreenBreite)

        Return FontBackup
    End Function

    Sub New()
        InitFont()
    End Sub

End Class
