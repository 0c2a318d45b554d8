' Wraps Win32 GDI calls behind a drawing layer for lines, rectangles, ellipses, pixels, text and
' bitmap blits, aimed either at a window or at a device context the caller supplies. Most methods
' take a Mode flag: False fetches the window's DC with GetDC for that one call and releases it
' afterwards, while True draws on the given hDC, typically a memory DC from GetBackBufferPointer,
' GetMemoryBitMapPointer or OffScreenPointer. Aktiviere must run first to create the back buffer
' and a screen-sized capture buffer, and Deaktiviere deletes those two. Images are loaded from
' files into up to 256 numbered memory DCs, which the picture and sprite methods blit from, and
' the Make methods rework such DCs pixel by pixel, for example to build sprite masks.
Imports System.Drawing
Imports System.Windows.Forms

Public Class cGDI

    ''' <summary>
    ''' TRANSPARENT and OPAQUE are the SetBkMode values DrawTextGDI switches between; NULL_BRUSH is
    ''' the GetStockObject index of the hollow brush used when a shape must be drawn without fill.
    ''' </summary>
    Private Const TRANSPARENT As Integer = 1
    Private Const OPAQUE As Integer = 2
    Private Const NULL_BRUSH As Integer = 5
    Private Const NULL_PEN As Integer = 8
    Private Const PS_SOLID As Integer = 0
    Private Const OBM_COMBO As Integer = 32738
    ''' <summary>
    ''' These raster operations are public so callers can pass them to KopiereMemoryBlock; SRCCOPY
    ''' overwrites the destination, SRCAND ANDs the source into it and SRCINVERT XORs it, which is
    ''' the pair the sprite methods combine.
    ''' </summary>
    Public Const SRCCOPY As Integer = &HCC0020
    Public Const SRCAND As Integer = &H8800C6
    Public Const SRCINVERT As Integer = &H660046

    Private Declare Function GetDC Lib "user32" (ByVal hWnd As IntPtr) As IntPtr
    Private Declare Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hdc As IntPtr) As Integer
    Private Declare Function GetPixel Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer) As Integer
    Private Declare Function SetPixel Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer) As Integer
    Private Declare Function SetTextColor Lib "gdi32" (ByVal hdc As IntPtr, ByVal crColor As Integer) As Integer
    Private Declare Function SetBkColor Lib "gdi32" (ByVal hdc As IntPtr, ByVal crColor As Integer) As Integer
    Private Declare Function SetBkMode Lib "gdi32" (ByVal hdc As IntPtr, ByVal nBkMode As Integer) As Integer
    ''' <summary>
    ''' Bound to the ANSI entry point TextOutA, so the string is marshalled as ANSI and nCount
    ''' receives the character count from Len.
    ''' </summary>
    Private Declare Function TextOut Lib "gdi32" Alias "TextOutA" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal lpString As String, ByVal nCount As Integer) As Integer
    Private Declare Function CreatePen Lib "gdi32" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As IntPtr
    Private Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As IntPtr
    Private Declare Function SelectObject Lib "gdi32" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As Integer
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Integer
    Private Declare Function GetStockObject Lib "gdi32" (ByVal nIndex As Integer) As IntPtr
    Private Declare Function Ellipse Lib "gdi32" (ByVal hdc As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Private Declare Function Rectangle Lib "gdi32" (ByVal hdc As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Private Declare Function MoveToEx Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal lpPoint As mFullScreenAPI.POINTAPI) As Integer
    Private Declare Function LineTo Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer) As Integer
    Private Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Private Declare Function StretchBlt Lib "gdi32" (ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal nSrcWidth As Integer, ByVal nSrcHeight As Integer, ByVal dwRop As Integer) As Integer
    Private Declare Function CreateCompatibleBitmap Lib "gdi32" (ByVal hdc As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
    Private Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As IntPtr) As IntPtr
    Private Declare Function DeleteDC Lib "gdi32" (ByVal hdc As IntPtr) As Integer

    ''' <summary>
    ''' Each array has 256 slots, so any Byte passed as Buffer indexes a valid slot; the Buffer
    ''' arrays hold memory DCs and the Bitmap arrays hold the bitmap selected into the DC of the
    ''' same index, set by LoadMemoryBitMap or OffScreenMake.
    ''' </summary>
    Private MemoryBuffer(0 To 255) As IntPtr
    Private MemoryBitmap(0 To 255) As IntPtr
    Private OffScreenBuffer(0 To 255) As IntPtr
    Private OffScreenBitmap(0 To 255) As IntPtr
    ''' <summary>
    ''' The Win pair is the screen capture buffer and the Back pair is the back buffer, both created
    ''' by Aktiviere; the width and height fields below give the blit sizes for them.
    ''' </summary>
    Private MemoryWinBuffer As IntPtr
    Private MemoryWinBitmap As IntPtr
    Private MemoryBackBuffer As IntPtr
    Private MemoryBackBitmap As IntPtr
    Private MemoryWinBreite As Integer
    Private MemoryWinHoehe As Integer
    Private MemoryBackBreite As Integer
    Private MemoryBackHoehe As Integer
    ''' <summary>
    ''' Pixel sizes of each loaded image, written by LoadMemoryBitMap and read back through
    ''' GetMemoryBitMapBreite and GetMemoryBitMapHoehe.
    ''' </summary>
    Private MemoryBitMapBreite(0 To 255) As Integer
    Private MemoryBitMapHoehe(0 To 255) As Integer

    ''' <summary>
    ''' Builds the back buffer at the requested size and the capture buffer at primary-screen size,
    ''' each as a memory DC with its own bitmap selected so that drawing on the DC lands in the
    ''' bitmap. Each call creates new handles and overwrites these fields.
    ''' </summary>
    Public Sub Aktiviere(ByVal Breite As Integer, ByVal Hoehe As Integer)

        Dim hDC As IntPtr

        MemoryBackBreite = Breite
        MemoryBackHoehe = Hoehe
        hDC = GetDC(Nothing)
        ' The bitmap is made compatible with the screen DC from GetDC(Nothing), not with the new
        ' memory DC, because a fresh memory DC holds a 1x1 monochrome bitmap and a bitmap
        ' compatible with it would be monochrome too.
        MemoryBackBitmap = CreateCompatibleBitmap(hDC, MemoryBackBreite, MemoryBackHoehe)
        ReleaseDC(Nothing, hDC)
        MemoryBackBuffer = CreateCompatibleDC(Nothing)
        SelectObject(MemoryBackBuffer, MemoryBackBitmap)

        ' The capture buffer always matches the primary screen, independent of Breite and Hoehe;
        ' for a 1920x1080 screen it is 1920x1080.
        MemoryWinBreite = Screen.PrimaryScreen.Bounds.Width
        MemoryWinHoehe = Screen.PrimaryScreen.Bounds.Height
        hDC = GetDC(Nothing)
        MemoryWinBitmap = CreateCompatibleBitmap(hDC, MemoryWinBreite, MemoryWinHoehe)
        ReleaseDC(Nothing, hDC)
        MemoryWinBuffer = CreateCompatibleDC(Nothing)
        SelectObject(MemoryWinBuffer, MemoryWinBitmap)

    End Sub

    ''' <summary>
    ''' Deletes each DC first and then its bitmap, and covers only the two buffers from Aktiviere;
    ''' numbered image and off-screen slots are released through UnLoadMemoryBitMap and
    ''' OffScreenFree.
    ''' </summary>
    Public Sub Deaktiviere()

        DeleteDC(MemoryWinBuffer)
        DeleteObject(MemoryWinBitmap)
        DeleteDC(MemoryBackBuffer)
        DeleteObject(MemoryBackBitmap)

    End Sub

    ''' <summary>
    ''' Draws a one-pixel solid line in colour C, a COLORREF such as RGB(255, 0, 0) = 255; GDI's
    ''' LineTo stops just before the end point, so (X2, Y2) itself is not painted.
    ''' </summary>
    Public Sub DrawLinieGDI(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal C As Integer, ByVal Mode As Boolean)

        Dim hPen As IntPtr
        Dim OldBuffer As IntPtr
        Dim hOldPen As IntPtr

        hPen = CreatePen(PS_SOLID, 1, C)
        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            hOldPen = SelectObject(OldBuffer, hPen)
            MoveToEx(OldBuffer, X1, Y1, Nothing)
            LineTo(OldBuffer, X2, Y2)
            ' The original pen is put back before DeleteObject, because GDI does not delete an
            ' object that is still selected into a DC.
            SelectObject(OldBuffer, hOldPen)
            DeleteObject(hPen)
            ReleaseDC(hWnd, OldBuffer)
        Else
            hOldPen = SelectObject(hDC, hPen)
            MoveToEx(hDC, X1, Y1, Nothing)
            LineTo(hDC, X2, Y2)
            SelectObject(hDC, hOldPen)
            DeleteObject(hPen)
        End If

    End Sub

    ''' <summary>
    ''' Draws a rectangle with outline colour F and fill colour B; with Trans set the hollow stock
    ''' brush is selected instead, so only the outline appears. GDI excludes the right and bottom
    ''' edges, so X1 = 0 and X2 = 10 covers columns 0 to 9.
    ''' </summary>
    Public Sub DrawRechteckGDI(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal F As Integer, ByVal B As Integer, ByVal Trans As Boolean, ByVal Mode As Boolean)

        Dim hPen As IntPtr
        Dim hBrush As IntPtr
        Dim OldBuffer As IntPtr
        Dim hOldPen As IntPtr
        Dim hOldBrush As IntPtr

        hPen = CreatePen(PS_SOLID, 1, F)
        hBrush = CreateSolidBrush(B)
        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            hOldPen = SelectObject(OldBuffer, hPen)
            If Trans = False Then
                hOldBrush = SelectObject(OldBuffer, hBrush)
            Else
                ' Stock objects need no deletion, and hOldBrush holds the DC's previous brush in
                ' both branches, so the restore below works either way.
                hOldBrush = SelectObject(OldBuffer, GetStockObject(NULL_BRUSH))
            End If
            Rectangle(OldBuffer, X1, Y1, X2, Y2)
            ' Restoring the previous pen and brush leaves the caller's DC as it was and unselects
            ' hPen and hBrush so they can be deleted.
            SelectObject(OldBuffer, hOldPen)
            SelectObject(OldBuffer, hOldBrush)
            DeleteObject(hPen)
            DeleteObject(hBrush)
            ReleaseDC(hWnd, OldBuffer)
        Else
            hOldPen = SelectObject(hDC, hPen)
            If Trans = False Then
                hOldBrush = SelectObject(hDC, hBrush)
            Else
                hOldBrush = SelectObject(hDC, GetStockObject(NULL_BRUSH))
            End If
            Rectangle(hDC, X1, Y1, X2, Y2)
            SelectObject(hDC, hOldPen)
            SelectObject(hDC, hOldBrush)
            DeleteObject(hPen)
            DeleteObject(hBrush)
        End If

    End Sub

    ''' <summary>
    ''' Same pen, brush and restore pattern as DrawRechteckGDI, drawing the ellipse inscribed in the
    ''' bounding box from (X1, Y1) to (X2, Y2).
    ''' </summary>
    Public Sub DrawEllipseGDI(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal F As Integer, ByVal B As Integer, ByVal Trans As Boolean, ByVal Mode As Boolean)

        Dim hPen As IntPtr
        Dim hBrush As IntPtr
        Dim OldBuffer As IntPtr
        Dim hOldPen As IntPtr
        Dim hOldBrush As IntPtr

        hPen = CreatePen(PS_SOLID, 1, F)
        hBrush = CreateSolidBrush(B)
        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            hOldPen = SelectObject(OldBuffer, hPen)
            If Trans = False Then
                hOldBrush = SelectObject(OldBuffer, hBrush)
            Else
                hOldBrush = SelectObject(OldBuffer, GetStockObject(NULL_BRUSH))
            End If
            Ellipse(OldBuffer, X1, Y1, X2, Y2)
            SelectObject(OldBuffer, hOldPen)
            SelectObject(OldBuffer, hOldBrush)
            DeleteObject(hPen)
            DeleteObject(hBrush)
            ReleaseDC(hWnd, OldBuffer)
        Else
            hOldPen = SelectObject(hDC, hPen)
            If Trans = False Then
                hOldBrush = SelectObject(hDC, hBrush)
            Else
                hOldBrush = SelectObject(hDC, GetStockObject(NULL_BRUSH))
            End If
            Ellipse(hDC, X1, Y1, X2, Y2)
            SelectObject(hDC, hOldPen)
            SelectObject(hDC, hOldBrush)
            DeleteObject(hPen)
            DeleteObject(hBrush)
        End If

    End Sub

    ''' <summary>
    ''' Returns the pixel as a COLORREF laid out like VB's RGB, so results compare directly with RGB
    ''' values; GetPixel reports CLR_INVALID, -1 as an Integer, for points outside the DC's clipping
    ''' region.
    ''' </summary>
    Public Function GetPixelGDI(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal Mode As Boolean) As Integer

        Dim Farbe As Integer
        Dim OldBuffer As IntPtr

        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            Farbe = GetPixel(OldBuffer, X, Y)
            ReleaseDC(hWnd, OldBuffer)
        Else
            Farbe = GetPixel(hDC, X, Y)
        End If

        Return Farbe

    End Function

    ''' <summary>
    ''' With Mode False every call obtains and releases a window DC, which the Make loops below
    ''' repeat once per pixel.
    ''' </summary>
    Public Sub SetPixelGDI(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal Farbe As Integer, ByVal Mode As Boolean)

        Dim OldBuffer As IntPtr

        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            SetPixel(OldBuffer, X, Y, Farbe)
            ReleaseDC(hWnd, OldBuffer)
        Else
            SetPixel(hDC, X, Y, Farbe)
        End If

    End Sub

    ''' <summary>
    ''' Always draws on the window's own DC and has no Mode flag; with T set the background stays
    ''' transparent so existing pixels show between glyphs, otherwise the text cell is filled with
    ''' colour B.
    ''' </summary>
    Public Sub DrawTextGDI(ByVal hWnd As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal Text As String, ByVal F As Integer, ByVal B As Integer, ByVal T As Boolean)

        Dim OldBuffer As IntPtr

        OldBuffer = GetDC(hWnd)
        If T = True Then
            SetTextColor(OldBuffer, F)
            SetBkMode(OldBuffer, TRANSPARENT)
            TextOut(OldBuffer, X, Y, Text, Len(Text))
            ' OPAQUE, GDI's default background mode, is set back before the DC is released.
            SetBkMode(OldBuffer, OPAQUE)
        Else
            SetTextColor(OldBuffer, F)
            SetBkColor(OldBuffer, B)
            TextOut(OldBuffer, X, Y, Text, Len(Text))
        End If
        ReleaseDC(hWnd, OldBuffer)

    End Sub

    ''' <summary>
    ''' Loads an image file into memory slot Buffer, replacing whatever handles that slot held, and
    ''' records its size. Pixels are transferred one SetPixel call at a time into a
    ''' screen-compatible memory DC, so loading time grows with width times height.
    ''' </summary>
    Public Sub LoadMemoryBitMap(ByVal Buffer As Byte, ByVal DateiName As String)

        Dim X As Integer
        Dim Y As Integer
        Dim Farbe As Integer
        Dim XX As Integer
        Dim YY As Integer
        Dim BMP As Bitmap
        Dim Bild As Image
        Dim hDC As IntPtr
        Dim PixelFarbe As Color

        Bild = Image.FromFile(DateiName)
        ' Copying into a new Bitmap and disposing the Image right away lets go of the file, which
        ' Image.FromFile keeps open for as long as that Image lives.
        BMP = New Bitmap(Bild)
        Bild.Dispose()

        hDC = GetDC(Nothing)
        MemoryBitmap(Buffer) = CreateCompatibleBitmap(hDC, BMP.Width, BMP.Height)
        ReleaseDC(Nothing, hDC)
        MemoryBuffer(Buffer) = CreateCompatibleDC(Nothing)
        SelectObject(MemoryBuffer(Buffer), MemoryBitmap(Buffer))

        MemoryBitMapBreite(Buffer) = BMP.Width
        MemoryBitMapHoehe(Buffer) = BMP.Height

        ' YY and XX only count iterations; X and Y are the zero-based coordinates, covering 0 to
        ' Width-1 and 0 to Height-1.
        Y = 0
        For YY = 1 To BMP.Height
            X = 0
            For XX = 1 To BMP.Width
                PixelFarbe = BMP.GetPixel(X, Y)
                ' Converts the GDI+ colour to a COLORREF and drops alpha; R=255, G=128, B=0 gives
                ' 255 + 128*256 = 33023.
                Farbe = RGB(PixelFarbe.R, PixelFarbe.G, PixelFarbe.B)
                SetPixel(MemoryBuffer(Buffer), X, Y, Farbe)
                X = X + 1
            Next
            Y = Y + 1
        Next

        BMP.Dispose()
        BMP = Nothing

    End Sub

    ''' <summary>
    ''' The arrays keep the deleted handle values and sizes, so this slot's pointer and sizes must
    ''' not be used again until it is reloaded.
    ''' </summary>
    Public Sub UnLoadMemoryBitMap(ByVal Buffer As Byte)

        DeleteDC(MemoryBuffer(Buffer))
        DeleteObject(MemoryBitmap(Buffer))

    End Sub

    ''' <summary>
    ''' Hands out the slot's memory DC so callers can draw into the image with Mode True or use it
    ''' as a KopiereMemoryBlock source.
    ''' </summary>
    Public Function GetMemoryBitMapPointer(ByVal Buffer As Byte) As IntPtr

        Return MemoryBuffer(Buffer)

    End Function

    Public Function GetMemoryBitMapBreite(ByVal Buffer As Byte) As Integer

        Return MemoryBitMapBreite(Buffer)

    End Function

    Public Function GetMemoryBitMapHoehe(ByVal Buffer As Byte) As Integer

        Return MemoryBitMapHoehe(Buffer)

    End Function

    ''' <summary>
    ''' Copies a Breite x Hoehe block 1:1 from (VonX, VonY) in slot Buffer to (AnX, AnY) on the
    ''' target.
    ''' </summary>
    Public Sub DrawMemoryPicture(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal Buffer As Byte, ByVal AnX As Integer, ByVal AnY As Integer, ByVal VonX As Integer, ByVal VonY As Integer, ByVal Breite As Integer, ByVal Hoehe As Integer, ByVal Mode As Boolean)

        Dim OldBuffer As IntPtr

        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            BitBlt(OldBuffer, AnX, AnY, Breite, Hoehe, MemoryBuffer(Buffer), VonX, VonY, SRCCOPY)
            ReleaseDC(hWnd, OldBuffer)
        Else
            BitBlt(hDC, AnX, AnY, Breite, Hoehe, MemoryBuffer(Buffer), VonX, VonY, SRCCOPY)
        End If

    End Sub

    ''' <summary>
    ''' Scales the VonB x VonH source block to AnB x AnH; a 16x16 source into 32x32 doubles each
    ''' pixel in both directions.
    ''' </summary>
    Public Sub DrawMemoryStrechPicture(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal Buffer As Byte, ByVal AnX As Integer, ByVal AnY As Integer, ByVal AnB As Integer, ByVal AnH As Integer, ByVal VonX As Integer, ByVal VonY As Integer, ByVal VonB As Integer, ByVal VonH As Integer, ByVal Mode As Boolean)

        Dim OldBuffer As IntPtr

        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            StretchBlt(OldBuffer, AnX, AnY, AnB, AnH, MemoryBuffer(Buffer), VonX, VonY, VonB, VonH, SRCCOPY)
            ReleaseDC(hWnd, OldBuffer)
        Else
            StretchBlt(hDC, AnX, AnY, AnB, AnH, MemoryBuffer(Buffer), VonX, VonY, VonB, VonH, SRCCOPY)
        End If

    End Sub

    ''' <summary>
    ''' Draws a sprite by combining a mask slot and an image slot. The mask must be white where the
    ''' sprite is transparent and black where it is opaque, and the image black where transparent. A
    ''' transparent pixel: AND with white keeps the background and XOR with black keeps it. An
    ''' opaque pixel: AND with black clears it to 0, then XOR writes the sprite colour.
    ''' </summary>
    Public Sub DrawMemorySprite(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal BitMap As Byte, ByVal Maske As Byte, ByVal AnX As Integer, ByVal AnY As Integer, ByVal VonX As Integer, ByVal VonY As Integer, ByVal Breite As Integer, ByVal Hoehe As Integer, ByVal Mode As Boolean)

        Dim OldBuffer As IntPtr

        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            ' The order is required: the AND has to clear the opaque area before the XOR,
            ' otherwise the sprite colours mix with the background.
            BitBlt(OldBuffer, AnX, AnY, Breite, Hoehe, MemoryBuffer(Maske), VonX, VonY, SRCAND)
            BitBlt(OldBuffer, AnX, AnY, Breite, Hoehe, MemoryBuffer(BitMap), VonX, VonY, SRCINVERT)
            ReleaseDC(hWnd, OldBuffer)
        Else
            BitBlt(hDC, AnX, AnY, Breite, Hoehe, MemoryBuffer(Maske), VonX, VonY, SRCAND)
            BitBlt(hDC, AnX, AnY, Breite, Hoehe, MemoryBuffer(BitMap), VonX, VonY, SRCINVERT)
        End If

    End Sub

    ''' <summary>
    ''' Scaled form of DrawMemorySprite; both blits use identical source and destination rectangles
    ''' so mask and image stay aligned after scaling.
    ''' </summary>
    Public Sub DrawMemoryStrechSprite(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal BitMap As Byte, ByVal Maske As Byte, ByVal AnX As Integer, ByVal AnY As Integer, ByVal AnB As Integer, ByVal AnH As Integer, ByVal VonX As Integer, ByVal VonY As Integer, ByVal VonB As Integer, ByVal VonH As Integer, ByVal Mode As Boolean)

        Dim OldBuffer As IntPtr

        If Mode = False Then
            OldBuffer = GetDC(hWnd)
            StretchBlt(OldBuffer, AnX, AnY, AnB, AnH, MemoryBuffer(Maske), VonX, VonY, VonB, VonH, SRCAND)
            StretchBlt(OldBuffer, AnX, AnY, AnB, AnH, MemoryBuffer(BitMap), VonX, VonY, VonB, VonH, SRCINVERT)
            ReleaseDC(hWnd, OldBuffer)
        Else
            StretchBlt(hDC, AnX, AnY, AnB, AnH, MemoryBuffer(Maske), VonX, VonY, VonB, VonH, SRCAND)
            StretchBlt(hDC, AnX, AnY, AnB, AnH, MemoryBuffer(BitMap), VonX, VonY, VonB, VonH, SRCINVERT)
        End If

    End Sub

    ''' <summary>
    ''' Captures the whole primary screen from origin (0, 0) into the capture buffer; requires
    ''' Aktiviere.
    ''' </summary>
    Public Sub CopyWindowWorkingToBuffer()

        Dim hDC As IntPtr

        hDC = GetDC(Nothing)
        BitBlt(MemoryWinBuffer, 0, 0, MemoryWinBreite, MemoryWinHoehe, hDC, 0, 0, SRCCOPY)
        ReleaseDC(Nothing, hDC)

    End Sub

    ''' <summary>
    ''' Paints the capture buffer back onto the screen at origin (0, 0) at full size.
    ''' </summary>
    Public Sub CopyWindowWorkingToScreen()

        Dim hDC As IntPtr

        hDC = GetDC(Nothing)
        BitBlt(hDC, 0, 0, MemoryWinBreite, MemoryWinHoehe, MemoryWinBuffer, 0, 0, SRCCOPY)
        ReleaseDC(Nothing, hDC)

    End Sub

    ''' <summary>
    ''' Scales the whole capture into the given window rectangle; a 1920x1080 capture drawn at
    ''' 480x270 appears at one quarter size.
    ''' </summary>
    Public Sub CopyWindowWorkingToWindow(ByVal hWnd As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal Breite As Integer, ByVal Hoehe As Integer)

        Dim hDC As IntPtr

        hDC = GetDC(hWnd)
        StretchBlt(hDC, X, Y, Breite, Hoehe, MemoryWinBuffer, 0, 0, MemoryWinBreite, MemoryWinHoehe, SRCCOPY)
        ReleaseDC(hWnd, hDC)

    End Sub

    ''' <summary>
    ''' Turns the B x H area at the DC's origin into a sprite mask: black pixels become white and
    ''' every other colour becomes black. An image drawn on black then yields white around the
    ''' sprite and black under it, the layout DrawMemorySprite expects.
    ''' </summary>
    Public Sub MakeMemoryMaske(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal B As Integer, ByVal H As Integer, ByVal Mode As Boolean)

        Dim X As Integer
        Dim Y As Integer
        Dim XX As Integer
        Dim YY As Integer
        Dim Farbe As Integer

        Y = 0
        Farbe = 0
        For YY = 1 To H
            XX = 0
            For X = 1 To B
                Farbe = GetPixelGDI(hWnd, hDC, XX, Y, Mode)
                If Farbe = RGB(0, 0, 0) Then SetPixelGDI(hWnd, hDC, XX, Y, RGB(255, 255, 255), Mode) Else SetPixelGDI(hWnd, hDC, XX, Y, RGB(0, 0, 0), Mode)
                XX = XX + 1
            Next
            Y = Y + 1
        Next

    End Sub

    ''' <summary>
    ''' Replaces every pixel in the B x H area at the origin whose COLORREF equals FarbeIst exactly
    ''' with FarbeSoll; near colours are left unchanged.
    ''' </summary>
    Public Sub MakeMemoryPixel(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal B As Integer, ByVal H As Integer, ByVal FarbeIst As Integer, ByVal FarbeSoll As Integer, ByVal Mode As Boolean)

        Dim X As Integer
        Dim Y As Integer
        Dim XX As Integer
        Dim YY As Integer
        Dim Farbe As Integer

        Y = 0
        Farbe = 0
        For YY = 1 To H
            XX = 0
            For X = 1 To B
                Farbe = GetPixelGDI(hWnd, hDC, XX, Y, Mode)
                If Farbe = FarbeIst Then SetPixelGDI(hWnd, hDC, XX, Y, FarbeSoll, Mode)
                XX = XX + 1
            Next
            Y = Y + 1
        Next

    End Sub

    ''' <summary>
    ''' Fills the B x H area at the origin pixel by pixel with Farbe, through SetPixelGDI with the
    ''' given Mode.
    ''' </summary>
    Public Sub MakeMemoryFill(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal B As Integer, ByVal H As Integer, ByVal Farbe As Integer, ByVal Mode As Boolean)

        Dim X As Integer
        Dim Y As Integer
        Dim XX As Integer
        Dim YY As Integer

        Y = 0
        For YY = 1 To H
            XX = 0
            For X = 1 To B
                SetPixelGDI(hWnd, hDC, XX, Y, Farbe, Mode)
                XX = XX + 1
            Next
            Y = Y + 1
        Next

    End Sub

    ''' <summary>
    ''' Copies a Breite x Hoehe block pixel by pixel from one target to another, each with its own
    ''' hWnd, hDC and Mode, so a window can be copied into a memory DC or the other way round. The
    ''' source and destination offsets advance together.
    ''' </summary>
    Public Sub MakeMemoryCopy(ByVal QuellhWnd As IntPtr, ByVal QuellhDC As IntPtr, ByVal QuellX As Integer, ByVal QuellY As Integer, ByVal QuellMode As Boolean, ByVal DesChWnd As IntPtr, ByVal DesChDC As IntPtr, ByVal DesCX As Integer, ByVal DesCY As Integer, ByVal DesCMode As Boolean, ByVal Breite As Integer, ByVal Hoehe As Integer)

        Dim Farbe As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim QX As Integer
        Dim DX As Integer
        Dim QY As Integer
        Dim DY As Integer

        QY = QuellY
        DY = DesCY
        Farbe = 0
        For Y = 1 To Hoehe
            QX = QuellX
            DX = DesCX
            For X = 1 To Breite
                Farbe = GetPixelGDI(QuellhWnd, QuellhDC, QX, QY, QuellMode)
                SetPixelGDI(DesChWnd, DesChDC, DX, DY, Farbe, DesCMode)
                QX = QX + 1
                DX = DX + 1
            Next
            QY = QY + 1
            DY = DY + 1
        Next

    End Sub

    ''' <summary>
    ''' Overload that skips every pixel whose colour equals ColorKey, so the destination shows
    ''' through wherever the source has the key colour.
    ''' </summary>
    Public Sub MakeMemoryCopy(ByVal QuellhWnd As IntPtr, ByVal QuellhDC As IntPtr, ByVal QuellX As Integer, ByVal QuellY As Integer, ByVal QuellMode As Boolean, ByVal DesChWnd As IntPtr, ByVal DesChDC As IntPtr, ByVal DesCX As Integer, ByVal DesCY As Integer, ByVal DesCMode As Boolean, ByVal Breite As Integer, ByVal Hoehe As Integer, ByVal ColorKey As Integer)

        Dim Farbe As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim QX As Integer
        Dim DX As Integer
        Dim QY As Integer
        Dim DY As Integer

        QY = QuellY
        DY = DesCY
        Farbe = 0
        For Y = 1 To Hoehe
            QX = QuellX
            DX = DesCX
            For X = 1 To Breite
                Farbe = GetPixelGDI(QuellhWnd, QuellhDC, QX, QY, QuellMode)
                If Farbe <> ColorKey Then SetPixelGDI(DesChWnd, DesChDC, DX, DY, Farbe, DesCMode)
                QX = QX + 1
                DX = DX + 1
            Next
            QY = QY + 1
            DY = DY + 1
        Next

    End Sub

    ''' <summary>
    ''' The back buffer's memory DC; draw into it with Mode True, then present it with
    ''' ShowBackBuffer.
    ''' </summary>
    Public ReadOnly Property GetBackBufferPointer() As IntPtr

        Get
            Return MemoryBackBuffer
        End Get

    End Property

    ''' <summary>
    ''' Copies the whole back buffer unscaled to the window's client origin.
    ''' </summary>
    Public Sub ShowBackBuffer(ByVal hWnd As IntPtr)

        Dim hDC As IntPtr

        hDC = GetDC(hWnd)
        BitBlt(hDC, 0, 0, MemoryBackBreite, MemoryBackHoehe, MemoryBackBuffer, 0, 0, SRCCOPY)
        ReleaseDC(hWnd, hDC)

    End Sub

    ''' <summary>
    ''' Pen and brush share RGBCol so the outline matches the fill; since Rectangle excludes its
    ''' right and bottom edges, 0 to MemoryBackBreite covers columns 0 to MemoryBackBreite-1, the
    ''' whole buffer.
    ''' </summary>
    Public Sub ClearBackBuffer(ByVal RGBCol As Integer)

        Dim hPen As IntPtr
        Dim hBrush As IntPtr
        Dim hOldPen As IntPtr
        Dim hOldBrush As IntPtr

        hPen = CreatePen(PS_SOLID, 1, RGBCol)
        hBrush = CreateSolidBrush(RGBCol)
        hOldPen = SelectObject(MemoryBackBuffer, hPen)
        hOldBrush = SelectObject(MemoryBackBuffer, hBrush)
        Rectangle(MemoryBackBuffer, 0, 0, MemoryBackBreite, MemoryBackHoehe)
        SelectObject(MemoryBackBuffer, hOldPen)
        SelectObject(MemoryBackBuffer, hOldBrush)
        DeleteObject(hPen)
        DeleteObject(hBrush)

    End Sub

    ''' <summary>
    ''' Creates a screen-compatible memory DC and bitmap in off-screen slot Buffer with unset
    ''' contents; unlike loaded images, its size is not stored, so callers must keep track of it.
    ''' </summary>
    Public Sub OffScreenMake(ByVal Buffer As Byte, ByVal Breite As Integer, ByVal Hoehe As Integer)

        Dim hDC As IntPtr

        hDC = GetDC(Nothing)
        OffScreenBitmap(Buffer) = CreateCompatibleBitmap(hDC, Breite, Hoehe)
        ReleaseDC(Nothing, hDC)
        OffScreenBuffer(Buffer) = CreateCompatibleDC(Nothing)
        SelectObject(OffScreenBuffer(Buffer), OffScreenBitmap(Buffer))

    End Sub

    ''' <summary>
    ''' Deletes the slot's DC first and then its bitmap; the slot keeps the old handle values.
    ''' </summary>
    Public Sub OffScreenFree(ByVal Buffer As Byte)

        DeleteDC(OffScreenBuffer(Buffer))
        DeleteObject(OffScreenBitmap(Buffer))

    End Sub

    Public Function OffScreenPointer(ByVal Buffer As Byte) As IntPtr

        Return OffScreenBuffer(Buffer)

    End Function

    ''' <summary>
    ''' Plain BitBlt from ShDC to DhDC with a caller-chosen raster operation such as SRCCOPY, SRCAND
    ''' or SRCINVERT.
    ''' </summary>
    Public Sub KopiereMemoryBlock(ByVal ShDC As IntPtr, ByVal DhDC As IntPtr, ByVal Buffer As Byte, ByVal AnX As Integer, ByVal AnY As Integer, ByVal VonX As Integer, ByVal VonY As Integer, ByVal Breite As Integer, ByVal Hoehe As Integer, ByVal dwRop As Integer)

        BitBlt(DhDC, AnX, AnY, Breite, Hoehe, ShDC, VonX, VonY, dwRop)

    End Sub

    ''' <summary>
    ''' Scaled counterpart of KopiereMemoryBlock, mapping a VonB x VonH source block onto AnB x AnH.
    ''' </summary>
    Public Sub KopiereMemoryStrechBlock(ByVal ShDC As IntPtr, ByVal DhDC As IntPtr, ByVal Buffer As Byte, ByVal AnX As Integer, ByVal AnY As Integer, ByVal AnB As Integer, ByVal AnH As Integer, ByVal VonX As Integer, ByVal VonY As Integer, ByVal VonB As Integer, ByVal VonH As Integer, ByVal dwRop As Integer)

        StretchBlt(DhDC, AnX, AnY, AnB, AnH, ShDC, VonX, VonY, VonB, VonH, dwRop)

    End Sub

    ''' <summary>
    ''' Capture buffer width, read from the primary screen when Aktiviere ran.
    ''' </summary>
    Public ReadOnly Property WindowWorkingB() As Integer

        Get
            Return MemoryWinBreite
        End Get

    End Property

    Public ReadOnly Property WindowWorkingH() As Integer

        Get
            Return MemoryWinHoehe
        End Get

    End Property

    ''' <summary>
    ''' Back buffer width as passed to Aktiviere.
    ''' </summary>
    Public ReadOnly Property BackBufferB() As Integer

        Get
            Return MemoryBackBreite
        End Get

    End Property

    Public ReadOnly Property BackBufferH() As Integer

        Get
            Return MemoryBackHoehe
        End Get

    End Property

End Class
