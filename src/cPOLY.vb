' Keeps a polygon as an array of POINTAPI points laid out relative to the top-left of a W by H
' box. It transforms those points in place. PolygonCreate writes single vertices. PolygonScale and
' PolygonRotate shift the points so the box centre is the origin, apply the transform and shift
' them back. PolygonDraw copies the points, offsets them so the box centre lands on (X, Y), and
' renders them with GDI using a pen and brush created for that call. Every method walks indices 0
' through Count, so the buffer must hold at least Count + 1 elements, and W and H must match
' across calls for the centre to stay put.
Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing


Public Class cPOLY

	Private Declare Function GetDC Lib "user32" Alias "GetDC" (ByVal hWnd As IntPtr) As IntPtr
       Private Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hWnd As IntPtr, ByVal hdc As IntPtr) As Integer
       Private Declare Function Polygon Lib "gdi32" Alias "Polygon" (ByVal hdc As IntPtr, ByRef lpPoint As mFullScreenAPI.POINTAPI, ByVal nCount As Integer) As Integer
       Private Declare Function SelectObject Lib "gdi32" Alias "SelectObject" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As Integer
       Private Declare Function DeleteObject Lib "gdi32" Alias "DeleteObject" (ByVal hObject As IntPtr) As Integer
       Private Declare Function CreateHatchBrush Lib "gdi32" Alias "CreateHatchBrush" (ByVal nIndex As Integer, ByVal crColor As Integer) As IntPtr
       Private Declare Function CreateSolidBrush Lib "gdi32" Alias "CreateSolidBrush" (ByVal crColor As Integer) As IntPtr
       Private Declare Function CreatePen Lib "gdi32" Alias "CreatePen" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As IntPtr
       Private Declare Function GetStockObject Lib "gdi32" Alias "GetStockObject" (ByVal nIndex As Integer) As IntPtr

       Private Const BS_SOLID As Short = 0
       Private Const HS_CROSS As Short = 4
       Private Const HS_DIAGCROSS As Short = 5
       Private Const HS_BDIAGONAL As Short = 3
       Private Const HS_FDIAGONAL As Short = 2
       Private Const HS_VERTICAL As Short = 1
       Private Const HS_HORIZONTAL As Short = 0
       Private Const NULL_BRUSH As Integer = 5

       Private MitteX As Integer
       Private MitteY As Integer

       ''' <summary>
       ''' Creates a one-pixel solid pen in FC and a solid brush in BC, both as Win32 COLORREF
       ''' integers. With Mode False it draws onto a device context fetched from hWnd and released
       ''' at the end. With Mode True it draws onto the caller's hDC, which stays the caller's to
       ''' release. Trans True selects the stock null brush so that only the outline is drawn.
       ''' </summary>
       Public Sub PolygonDraw(ByVal hWnd As IntPtr, ByVal hDC As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer, ByVal FC As Integer, ByVal BC As Integer, ByRef Buffer() As mFullScreenAPI.POINTAPI, ByVal Count As Short, ByVal Trans As Boolean, ByVal Mode As Boolean)

           Dim hPEN, hBrush, hDCfront As IntPtr
           Dim hOldPen, hOldBrush As IntPtr
           Dim DrawBuffer() As mFullScreenAPI.POINTAPI
           Dim Verschiebung As Short
           Dim Radius_x, Radius_y As Integer

           ' Assigning W / 2 to an Integer rounds half to even, so W = 101 gives 50 and W = 103
           ' gives 52.
           Radius_x = W / 2 'Radius in Pixel für X
           Radius_y = H / 2 'Radius in Pixel für Y
           hPEN = CreatePen(BS_SOLID, 0, FC)
           hBrush = CreateSolidBrush(BC)

           If Mode = False Then
               'Fenster als Flächen-Ziel
               hDCfront = GetDC(hWnd)
               hOldPen = SelectObject(hDCfront, hPEN)

               'Buffer Dim
               ReDim DrawBuffer(Count)
               'Polygon Zeichen Argumente vorbereiten	
               For Verschiebung = 0 To Count
                   ' Moves each vertex so the box centre lands on (X, Y). With X = 200, W = 100
                   ' and a stored X of 30, the drawn X is 30 + 200 - 50 = 180. Buffer itself is
                   ' left untouched.
                   DrawBuffer(Verschiebung).X = Buffer(Verschiebung).X + X - Radius_x
                   DrawBuffer(Verschiebung).Y = Buffer(Verschiebung).Y + Y - Radius_y
               Next

               If (Trans = False) Then
                   ' The chosen brush only decides the interior fill; the outline always comes
                   ' from hPEN.
                   hOldBrush = SelectObject(hDCfront, hBrush)
               Else : hOldBrush = SelectObject(hDCfront, GetStockObject(NULL_BRUSH))
               End If

               ' Count is passed as the vertex count. Polygon closes the outline from the last
               ' vertex back to the first and fills the interior with the selected brush.
               Polygon(hDCfront, DrawBuffer(0), Count)
               ' The original pen and brush go back into the DC before DeleteObject, because GDI
               ' objects still selected into a DC should not be deleted. hBrush is deleted in both
               ' fill modes because it was created whatever Trans is.
               SelectObject(hDCfront, hOldPen)
               SelectObject(hDCfront, hOldBrush)

               DeleteObject(hPEN)
               DeleteObject(hBrush)

               ' Only this branch obtained its DC with GetDC, so only this branch releases one.
               ReleaseDC(hWnd, hDCfront)
               'API Resourcen freigeben

           Else
               'Bitmap als Flächen-Ziel

               hOldPen = SelectObject(hDC, hPEN)
               'ReDIM DrawBuffer	
               ReDim DrawBuffer(Count)

               ' Step for step the same as the window branch, except that hDC belongs to the
               ' caller and is not released here.
               For Verschiebung = 0 To Count
                   DrawBuffer(Verschiebung).X = Buffer(Verschiebung).X + X - Radius_x
                   DrawBuffer(Verschiebung).Y = Buffer(Verschiebung).Y + Y - Radius_y
               Next

               If (Trans = False) Then
                   hOldBrush = SelectObject(hDC, hBrush)
               Else : hOldBrush = SelectObject(hDC, GetStockObject(NULL_BRUSH))
               End If

               Polygon(hDC, DrawBuffer(0), Count)
               SelectObject(hDC, hOldPen)
               SelectObject(hDC, hOldBrush)

               DeleteObject(hPEN)
               DeleteObject(hBrush)
           End If
       End Sub

       ''' <summary>
       ''' Stores (X, Y) at index Count without a bounds check. Count is ByVal, so the caller must
       ''' advance its own counter and must already have sized Buffer to hold that index.
       ''' </summary>
       Public Sub PolygonCreate(ByVal X As Integer, ByVal Y As Integer, ByRef Buffer() As mFullScreenAPI.POINTAPI, ByVal Count As Short)
           ' ************************************************************
           '	Fügt eine Koordinate in den Koorinaten-Buffer ein und zähler hoch	
           ' ************************************************************
           Buffer(Count).X = X
           Buffer(Count).Y = Y
       End Sub

       ''' <summary>
       ''' Scales every point about the box centre by xMal and yMal; negative factors mirror the
       ''' shape. With R = W / 2, the three loops together give X' = Round((X - R) * xMal) + R. For
       ''' W = 100, X = 60 and xMal = 2 the steps give 10, then 20 - 50 = -30, then 20, then 70.
       ''' Math.Round rounds halves to even, so 2.5 becomes 2.
       ''' </summary>
       Public Sub PolygonScale(ByVal xMal As Single, ByVal yMal As Single, ByVal W As Integer, ByVal H As Integer, ByRef Buffer() As mFullScreenAPI.POINTAPI, ByVal Count As Short)
           ' ************************************************************
           '	Skaliert das Polygon - xMal, yMal : Faktoren + oder -
           ' ************************************************************
           Dim Verschiebung As Short
           Dim Radius_x, Radius_y As Integer

           Radius_x = W / 2 'Radius in Pixel für X
           Radius_y = H / 2 'Radius in Pixel für Y

           'Verschiebung um Radius_x & Radius_y (vom Mittelpunkt)	
           For Verschiebung = 0 To Count
               Buffer(Verschiebung).X = Buffer(Verschiebung).X - Radius_x
               Buffer(Verschiebung).Y = Buffer(Verschiebung).Y - Radius_y
           Next

           ' The subtract and add of Radius inside this loop cancel out. The net shift back to the
           ' box comes from the third loop.
           For Verschiebung = 0 To Count
               'Hier wird das eigentliche Strecken des Polygons vorgenommen	
               Buffer(Verschiebung).X = Math.Round(Buffer(Verschiebung).X * xMal) - Radius_x
               Buffer(Verschiebung).Y = Math.Round(Buffer(Verschiebung).Y * yMal) - Radius_y
               'www Verschiebung $rück, punkt um Radius_x&y	
               Buffer(Verschiebung).X = Buffer(Verschiebung).X + Radius_x
               Buffer(Verschiebung).Y = Buffer(Verschiebung).Y + Radius_y
           Next

           For Verschiebung = 0 To Count

               Buffer(Verschiebung).X = Buffer(Verschiebung).X + Radius_x
               Buffer(Verschiebung).Y = Buffer(Verschiebung).Y + Radius_y
           Next

       End Sub

       ''' <summary>
       ''' Rotates every point by Winkel degrees about the box centre. Because screen Y grows
       ''' downward, positive angles turn the shape clockwise on screen. Each result is rounded to
       ''' whole pixels, so repeated small rotations drift from the exact shape.
       ''' </summary>
       Public Sub PolygonRotate(ByVal Winkel As Short, ByVal W As Integer, ByVal H As Integer, ByRef Buffer() As mFullScreenAPI.POINTAPI, ByVal Count As Short)
           ' ************************************************************
           '	Dreht das Polygon - Winkel / Grad 	
           ' ************************************************************
           Dim Verschiebung As Short
           Dim X, Y As Integer
           Dim cos_w, sin_w As Single
           Dim Radius_x As Integer
           Dim Radius_y As Integer

           Radius_x = W / 2 'Radius in Pixel für X
           Radius_y = H / 2 'Radius in Pixel für Y

           For Verschiebung = 0 To Count	'Verschiebung an den Ursprung	
               Buffer(Verschiebung).X = Buffer(Verschiebung).X - Radius_x
               Buffer(Verschiebung).Y = Buffer(Verschiebung).Y - Radius_y
           Next

           'Diese ist die Rotations Funktion	
           'Cos und Sin des Winkels setzen	
           cos_w = Math.Cos(Winkel * Math.PI / 180)
           ' Single precision is enough here, since the results are rounded to integers anyway.
           sin_w = Math.Sin(Winkel * Math.PI / 180)

           For Verschiebung = 0 To Count
               ' Both new coordinates need the old X and Y, so they are saved first. Otherwise Y
               ' would be computed from an already rotated X. At 90 degrees, the point (10, 0)
               ' becomes (0, 10).
               X = Buffer(Verschiebung).X
               Y = Buffer(Verschiebung).Y
               Buffer(Verschiebung).X = Math.Round(X * cos_w - Y * sin_w)	'Rotiere die Punkte	
               Buffer(Verschiebung).Y = Math.Round(X * sin_w + Y * cos_w)	'Rotiere die Punkte	
           Next

           ' Moves the rotated points back from the origin by the same Radius values, so that the
           ' box centre keeps its place.
           For Verschiebung = 0 To Count
               'Verschiebung an die Alte Position	
               Buffer(Verschiebung).X = Buffer(Verschiebung).X + Radius_x
               Buffer(Verschiebung).Y = Buffer(Verschiebung).Y + Radius_y
           Next
       End Sub

   End Class
