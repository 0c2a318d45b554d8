''' <summary>
''' Global input and screen state: last character, a 256-entry Boolean key table, mouse position and
''' buttons, screen sizes, an open flag and a form reference.
''' </summary>
Public Module mFullScreenAPI

    Public KeyAsciCode As Char
    Public KeyScannCode(255) As Boolean

    Public MausX As Integer
    Public MausY As Integer
    Public MausB As Byte

    Public mScreenBreite As Integer
    Public mScreenHoehe As Integer
    Public mDualBreite As Integer
    Public mDualHoehe As Integer
    Public mScreenIsOpen As Boolean
    Public cForms As System.Windows.Forms.Form


    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

End Module
