' Reports, checks and switches the primary display mode through Win32 calls, and adds helpers for
' window z-order, cursor visibility and key polling. SetScreenMode reads the current mode into a
' DEVMODE, changes the size and optionally the depth at 60 Hz, tests the result, then applies it,
' keeping the pre-change mode in DevBack. RestoreScreenMode later reapplies DevBack.
' ShowAufloesung and CheckAufloesung read the size from Screen.PrimaryScreen and the colour depth
' from the screen DC as bits per pixel times planes.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class cWinAuf

	Private Declare Function GetDeviceCaps Lib "gdi32" Alias "GetDeviceCaps" (ByVal hDC As Int32, ByVal nIndex As Int32) As Int32
	Private Declare Function GetDC Lib "user32" Alias "GetDC" (ByVal hwnd As Int32) As Int32
	Private Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hwnd As Int32, ByVal hDC As Int32) As Int32
	Private Declare Function EnumDisplaySettings Lib "user32" Alias "EnumDisplaySettingsA" (ByVal lpszDeviceName As Int32, ByVal iModeNum As Int32, ByRef lpDevMode As DEVMODE) As boolean

	Private Declare Function ChangeDisplaySettings Lib "user32" Alias "ChangeDisplaySettingsA" (ByRef lpDevMode As DEVMODE, ByVal dwFlags As Int32) As Int32
	Private Declare Function ShowCursor Lib "user32" Alias "ShowCursor" (ByVal bShow As Int32) As Int32
	Private Declare Function SetWindowPos Lib "User32" Alias "SetWindowPos" (ByVal hwnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
	Private Declare Function GetAsyncKeyState Lib "user32" Alias "GetAsyncKeyState" (ByVal vKey As Integer) As Short

	Private Const CCDEVICENAME As Integer = 32
	Private Const CCFORMNAME As Integer = 32
	Private Const DM_BITSPERPEL As Integer = &H40000
	Private Const DM_PELSWIDTH As Integer = &H80000
	Private Const DM_PELSHEIGHT As Integer = &H100000
	Private Const CDS_UPDATEREGISTRY As Integer = &H1
	Private Const CDS_TEST As Integer = &H4

	Private Const DISP_CHANGE_SUCCESSFUL As Integer = 0
	Private Const DISP_CHANGE_RESTART As Integer = 1
	Private Const ENUM_CURRENT_SETTINGS As Integer = (-1)
	Private Const DM_DISPLAYFREQUENCY As Int32 = &H400000

	''' <summary>
	''' Mirrors the Win32 DEVMODE layout field by field for the ANSI entry points, so field order,
	''' types and the 32-character fixed strings must not change. dmSize is filled from
	''' Marshal.SizeOf before each query.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)> _
	Private Structure DEVMODE
		<MarshalAs(UnmanagedType.ByValTStr, sizeconst:=CCDEVICENAME)> <VBFixedString(32)> Public dmDeviceName As String
		Public dmSpecVersion As Short
		Public dmDriverVersion As Short
		Public dmSize As Short
		Public dmDriverExtra As Short
		Public dmFields As Int32
		Public dmOrientation As Short
		Public dmPaperSize As Short
		Public dmPaperLength As Short
		Public dmPaperWidth As Short
		Public dmScale As Short
		Public dmCopies As Short
		Public dmDefaultSource As Short
		Public dmPrintQuality As Short
		Public dmColor As Short
		Public dmDuplex As Short
		Public dmYResolution As Short
		Public dmTTOption As Short
		Public dmCollate As Short
		<MarshalAs(UnmanagedType.ByValTStr, sizeconst:=CCFORMNAME)> <VBFixedString(32)> Public dmFormName As String
		Public dmUnusedPadding As Short
		Public dmBitsPerPel As Short
		Public dmPelsWidth As Int32
		Public dmPelsHeight As Int32
		Public dmDisplayFlags As Int32
		Public dmDisplayFrequency As Int32
	End Structure

	''' <summary>
	''' Holds the mode captured by the latest successful SetScreenMode call, for RestoreScreenMode.
	''' </summary>
	Private DevBack As DEVMODE

	Public Sub ShowAufloesung()
		Dim Aufloesung As String = Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height
		Dim colorDepth As Int32
		Dim hDC As Int32
		Dim stColors As String

		' Bildschirmkapazität
		hDC = GetDC(0)
		' Indexes 12 and 14 are BITSPIXEL and PLANES, so a 32-bit single-plane display yields 32.
		colorDepth = GetDeviceCaps(hDC, 12) * GetDeviceCaps(hDC, 14)
		ReleaseDC(0, hDC)

		' Depths outside these six values leave stColors unset, which shows up as empty text in
		' the message.
		Select Case colorDepth
			Case 1 : stColors = "Monochrom"
			Case 4 : stColors = "16 Farben"
			Case 8 : stColors = "256 Farben"
			Case 16 : stColors = "HighColor, " & colorDepth & "-Bit Farben"
			Case 24 : stColors = "TrueColor, " & colorDepth & "-Bit Farben"
			Case 32 : stColors = "TrueColor, " & colorDepth & "-Bit Farben"
		End Select

		Dim Anzeige As String = "Anzeige -" & vbCrLf _
		& vbTab & " Bildschirmauflösung " & vbTab & Aufloesung & vbCrLf _
		& vbTab & " Farbeinstellung     " & vbTab & vbTab & stColors

		MsgBox(Anzeige, MsgBoxStyle.Information, "Grafikinfo")
	End Sub

	''' <summary>
	''' Returns True only when the string matches exactly in the form WidthxHeight, for example
	''' 1024x768, and the depth in bits matches as well.
	''' </summary>
	Public Function CheckAufloesung(ByVal TheAufloesung As String, ByVal TheBitTiefe As Byte) As Boolean
		Dim Aufloesung As String
		Dim colorDepth As Int32
		Dim hDC As Int32
		Dim RetAufloesung As Boolean = False

		Aufloesung = Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height

		' Bildschirmkapazität
		hDC = GetDC(0)
		colorDepth = GetDeviceCaps(hDC, 12) * GetDeviceCaps(hDC, 14)
		ReleaseDC(0, hDC)

		If TheAufloesung = Aufloesung AndAlso TheBitTiefe = colorDepth Then RetAufloesung = True

		CheckAufloesung = RetAufloesung
	End Function

	''' <summary>
	''' Same check as the overload above, but colour depth is ignored.
	''' </summary>
	Public Function CheckAufloesung(ByVal TheAufloesung As String) As Boolean
		Dim Aufloesung As String
		Dim RetAufloesung As Boolean = False

		Aufloesung = Screen.PrimaryScreen.Bounds.Width & "x" & Screen.PrimaryScreen.Bounds.Height

		If TheAufloesung = Aufloesung Then RetAufloesung = True

		CheckAufloesung = RetAufloesung
	End Function

	''' <summary>
	''' Returns the mode that was current before the change. DEVMODE is a structure, so assigning
	''' AktDev to the result copies it before the fields below are edited. B = 0 keeps the current
	''' depth by leaving DM_BITSPERPEL out of dmFields. The new mode is applied only when the
	''' CDS_TEST run succeeds, and CDS_UPDATEREGISTRY makes it persist. The Beep marks that change.
	''' </summary>
	Private Function SetScreen(ByVal X As Int32, ByVal Y As Int32, ByVal B As Byte) As DEVMODE
		Dim lResult As Int32
		Dim lSuccess As Int32
		Dim AktDev As DEVMODE

		AktDev.dmSize = Marshal.SizeOf(AktDev)
		lSuccess = EnumDisplaySettings(0, ENUM_CURRENT_SETTINGS, AktDev)

		SetScreen = AktDev

		' If the query fails, the change is skipped and the struct is returned as it was read.
		If lSuccess Then
			' Bitfeld von ChangeDisplaySettings setzen
			If B = 0 Then
				AktDev.dmDisplayFrequency = 60
				' dmFields tells ChangeDisplaySettings which members to read.
				AktDev.dmFields = DM_PELSWIDTH Or DM_PELSHEIGHT Or DM_DISPLAYFREQUENCY
				AktDev.dmPelsWidth = X
				AktDev.dmPelsHeight = Y
			Else
				AktDev.dmDisplayFrequency = 60
				AktDev.dmFields = DM_BITSPERPEL Or DM_PELSWIDTH Or DM_PELSHEIGHT Or DM_DISPLAYFREQUENCY
				AktDev.dmPelsWidth = X
				AktDev.dmPelsHeight = Y
				AktDev.dmBitsPerPel = B
			End If

			' zuerst testen
			lResult = ChangeDisplaySettings(AktDev, CDS_TEST)
			' wenn erfolgreich, dann Modus ändern
			If lResult = DISP_CHANGE_SUCCESSFUL Then
				ChangeDisplaySettings(AktDev, CDS_UPDATEREGISTRY)
				Beep()
			End If
		End If
	End Function

	''' <summary>
	''' Applies the given mode with CDS_UPDATEREGISTRY after a CDS_TEST call; the beep signals only
	''' that the test passed.
	''' </summary>
	Private Sub ResScreen(ByVal TheDevAlt As DEVMODE)
		Dim lSuccess As Int32

		'zwischen DevBack und DevAlt wechseln für Wechsel zwischen Auflösungen
		lSuccess = ChangeDisplaySettings(TheDevAlt, CDS_TEST)
		ChangeDisplaySettings(TheDevAlt, CDS_UPDATEREGISTRY)

		If lSuccess = DISP_CHANGE_SUCCESSFUL Then Beep()
	End Sub

	Public Sub RestoreScreenMode()
		ResScreen(DevBack)
	End Sub

	''' <summary>
	''' Each call overwrites DevBack. After two calls, RestoreScreenMode returns to the mode in
	''' effect before the second call, not the first.
	''' </summary>
	Public Sub SetScreenMode(ByVal TheScreenBreite As Int32, ByVal TheScreenHoehe As Int32)
		DevBack = SetScreen(TheScreenBreite, TheScreenHoehe, 0)
	End Sub

	Public Sub SetScreenMode(ByVal TheScreenBreite As Int32, ByVal TheScreenHoehe As Int32, ByVal TheBitTiefe As Byte)
		' A Byte cannot be negative, so this exits only for 0, leaving both the display and
		' DevBack unchanged.
		If TheBitTiefe <= 0 Then Exit Sub
		DevBack = SetScreen(TheScreenBreite, TheScreenHoehe, TheBitTiefe)
	End Sub

	Public Sub SetScreenTop(ByVal hWnd As IntPtr, ByVal Top As Boolean)
		If Top Then
			' -1 and -2 are HWND_TOPMOST and HWND_NOTOPMOST. Flags 2 and 1, SWP_NOMOVE and
			' SWP_NOSIZE, make the call ignore the zero position and size arguments.
			SetWindowPos(hWnd, -1, 0, 0, 0, 0, &H2 Or &H1)
		Else
			SetWindowPos(hWnd, -2, 0, 0, 0, 0, &H2 Or &H1)
		End If
	End Sub

	''' <summary>
	''' ShowCursor adjusts a display counter rather than setting a state, so hiding twice needs two
	''' shows before the cursor reappears.
	''' </summary>
	Public Sub SetScreenCursor(ByVal AnAus As Boolean)
		If AnAus = False Then
			ShowCursor(0)
		Else
			ShowCursor(1)
		End If
	End Sub

	Public Function Taste(ByVal Key As Integer) As Boolean
		' Any nonzero GetAsyncKeyState result counts as pressed. That covers both a key held down
		' now and the low bit that flags a press since an earlier query.
		Dim Status As Short = GetAsyncKeyState(Key)
		If Status <> 0 Then
			Taste = True
		Else : Taste = False
		End If
	End Function

End Class
