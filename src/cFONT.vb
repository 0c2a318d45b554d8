''' <summary>
''' Draws text from a bitmap font sheet of 16x16 glyph cells onto a device context with GDI BitBlt.
''' The constructor computes each glyph's source position once. ZeichenAusgabe maps a character to
''' its cell and copies it either directly or masked for transparency. TextAusgabe lays a string out
''' left to right on top of it, and TextEingabe builds a line-editing field from repeated key calls.
''' Callers pass the glyph bitmap DC, the mask DC and the destination DC on every call; the class
''' holds no handles of its own.
''' </summary>
Public Class cFont
    ''' <summary>
    ''' Source X and Y of each glyph cell on the font sheet, filled by InitFont for indices 0 to 39.
    ''' </summary>
    Private XFontZelle(40) As Integer
    Private YFontZelle(40) As Integer

    Private FontBreite As Integer
    Private FontHöhe As Integer


    Private Const SRCCOPY As Integer = &HCC0020                 ' dest = source
    Private Const SRCAND As Integer = &H8800C6                  ' dest = source And dest
    Private Const SRCINVERT As Integer = &H660046               ' dest = source XOR dest
    Private Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer

    ''' <summary>
    ''' With Mode False the glyph is copied as is, covering the background. With Mode True the mask
    ''' is ANDed into the destination first and the glyph is then XORed in. Where the mask is all
    ''' ones the background stays, and where it is black the glyph's colour appears, provided the
    ''' glyph bitmap is black wherever the mask is white. The AND has to come before the XOR for
    ''' this to hold.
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
    ''' Lays out 40 cells as two rows of 20, each 16x16, so index A sits at column A Mod 20 and row
    ''' A \ 20. Example: index 25 ('z') lands at X = 5 * 16 = 80, Y = 16.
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
                XFontZelle(A) = StartX
                YFontZelle(A) = StartY
                StartX = StartX + FontBreite
                A = A + 1
            Next
            StartY = StartY + FontHöhe
        Next
    End Sub

    Public Sub ZeichenAusgabe(ByVal X As Integer, ByVal Y As Integer, ByVal C As Char, ByVal ShDCB As IntPtr, ByVal ShDCM As IntPtr, ByVal DhDC As IntPtr, ByVal Mode As Boolean)
        ' The character is lowercased first, so 'A' and 'a' share a glyph. Letters map to cells 0
        ' to 25, digits 1 to 9 to cells 26 to 34 and 0 to cell 35. '.', space, '|' and '@' take
        ' cells 36 to 39, and any other character draws nothing.
        Select Case CChar(StrConv(C, vbLowerCase))
            Case "a"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(00), YFontZelle(00), FontBreite, FontHöhe, Mode)
            Case "b"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(01), YFontZelle(01), FontBreite, FontHöhe, Mode)
            Case "c"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(02), YFontZelle(02), FontBreite, FontHöhe, Mode)
            Case "d"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(03), YFontZelle(03), FontBreite, FontHöhe, Mode)
            Case "e"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(04), YFontZelle(04), FontBreite, FontHöhe, Mode)
            Case "f"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(05), YFontZelle(05), FontBreite, FontHöhe, Mode)
            Case "g"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(06), YFontZelle(06), FontBreite, FontHöhe, Mode)
            Case "h"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(07), YFontZelle(07), FontBreite, FontHöhe, Mode)
            Case "i"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(08), YFontZelle(08), FontBreite, FontHöhe, Mode)
            Case "j"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(09), YFontZelle(09), FontBreite, FontHöhe, Mode)
            Case "k"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(10), YFontZelle(10), FontBreite, FontHöhe, Mode)
            Case "l"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(11), YFontZelle(11), FontBreite, FontHöhe, Mode)
            Case "m"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(12), YFontZelle(12), FontBreite, FontHöhe, Mode)
            Case "n"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(13), YFontZelle(13), FontBreite, FontHöhe, Mode)
            Case "o"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(14), YFontZelle(14), FontBreite, FontHöhe, Mode)
            Case "p"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(15), YFontZelle(15), FontBreite, FontHöhe, Mode)
            Case "q"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(16), YFontZelle(16), FontBreite, FontHöhe, Mode)
            Case "r"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(17), YFontZelle(17), FontBreite, FontHöhe, Mode)
            Case "s"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(18), YFontZelle(18), FontBreite, FontHöhe, Mode)
            Case "t"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(19), YFontZelle(19), FontBreite, FontHöhe, Mode)
            Case "u"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(20), YFontZelle(20), FontBreite, FontHöhe, Mode)
            Case "v"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(21), YFontZelle(21), FontBreite, FontHöhe, Mode)
            Case "w"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(22), YFontZelle(22), FontBreite, FontHöhe, Mode)
            Case "x"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(23), YFontZelle(23), FontBreite, FontHöhe, Mode)
            Case "y"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(24), YFontZelle(24), FontBreite, FontHöhe, Mode)
            Case "z"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(25), YFontZelle(25), FontBreite, FontHöhe, Mode)
            Case "1"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(26), YFontZelle(26), FontBreite, FontHöhe, Mode)
            Case "2"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(27), YFontZelle(27), FontBreite, FontHöhe, Mode)
            Case "3"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(28), YFontZelle(28), FontBreite, FontHöhe, Mode)
            Case "4"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(29), YFontZelle(29), FontBreite, FontHöhe, Mode)
            Case "5"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(30), YFontZelle(30), FontBreite, FontHöhe, Mode)
            Case "6"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(31), YFontZelle(31), FontBreite, FontHöhe, Mode)
            Case "7"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(32), YFontZelle(32), FontBreite, FontHöhe, Mode)
            Case "8"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(33), YFontZelle(33), FontBreite, FontHöhe, Mode)
            Case "9"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(34), YFontZelle(34), FontBreite, FontHöhe, Mode)
            Case "0"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(35), YFontZelle(35), FontBreite, FontHöhe, Mode)
            Case "."c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(36), YFontZelle(36), FontBreite, FontHöhe, Mode)
            Case " "c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(37), YFontZelle(37), FontBreite, FontHöhe, Mode)
            Case "|"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(38), YFontZelle(38), FontBreite, FontHöhe, Mode)
            Case "@"c
                KopiereMemoryBlock(ShDCB, ShDCM, DhDC, X, Y, XFontZelle(39), YFontZelle(39), FontBreite, FontHöhe, Mode)
        End Select
    End Sub

    ''' <summary>
    ''' Each character is drawn one glyph width right of the previous one; unmapped characters draw
    ''' nothing but still take up their width. Empty text draws nothing.
    ''' </summary>
    Public Sub TextAusgabe(ByVal X As Integer, ByVal Y As Integer, ByVal Text As String, ByVal Center As Boolean, ByVal ShDCB As IntPtr, ByVal ShDCM As IntPtr, ByVal DhDC As IntPtr, ByVal Mode As Boolean, ByVal ScreenBreite As Integer)
        Dim MiniChar As Char
        Dim I As Short
        Dim N As Short
        N = Len(Text)
        If Center = True Then
            ' Centering replaces the passed X: for ScreenBreite 320 and a 5-character text, X =
            ' 160 - 5 * 16 / 2 = 120. Text wider than the screen gets a negative X.
            X = (ScreenBreite / 2) - ((N * FontBreite) / 2)
        End If
        For I = 1 To N
            MiniChar = CChar(Mid(Text, I, 1))
            ZeichenAusgabe(X, Y, MiniChar, ShDCB, ShDCM, DhDC, Mode)
            X = X + FontBreite
        Next
    End Sub

    ''' <summary>
    ''' Called once per key event with the current buffer in FontBackup; the caller keeps the
    ''' returned string and passes it back next time. Asci 0 means no key and only redraws. Example
    ''' with MaxiMal 3: "AB" plus 67 gives "ABC", a further 68 leaves "ABC", and 8 gives "AB".
    ''' </summary>
    Public Function TextEingabe(ByVal Asci As Short, ByVal X As Integer, ByVal Y As Integer, ByVal Center As Boolean, ByVal MaxiMal As Byte, ByVal FontBackup As String, ByVal ShDCB As IntPtr, ByVal ShDCM As IntPtr, ByVal DhDC As IntPtr, ByVal Mode As Boolean, ByVal ScreenBreite As Integer) As String

        ' The length limit applies only to appending, so backspace below still shortens a full
        ' field. Characters the font does not map are stored but drawn as gaps.
        If Len(FontBackup) < MaxiMal Then
            If Asci <> 0 Then
                If Asci <> 8 Then
                    FontBackup = FontBackup & Chr(Asci)
                End If
            End If
        End If

        ' Backspace
        If Asci = 8 Then
            If Len(FontBackup) > 0 Then
                FontBackup = Left(FontBackup, Len(FontBackup) - 1)
            End If
        End If

        ' Only the current text is drawn and nothing is erased, so the field area has to be
        ' cleared before each call for a removed character to disappear.
        TextAusgabe(X, Y, FontBackup, Center, ShDCB, ShDCM, DhDC, Mode, ScreenBreite)

        Return FontBackup
    End Function

    Sub New()
        ' InitFont must run before any drawing call, as it also sets the glyph width and height
        ' used by every copy.
        InitFont()
    End Sub

End Class
