' Provides the full-screen window. On load it switches the display to 320x200, keeps the window on
' top and hides the cursor; on close it reverses those steps. Its key and mouse handlers write the
' shared input variables that FullScreenAPI reads. It also sets the shared closed flag and screen
' sizes that FullScreenAPI uses.
Imports System.ComponentModel
Public Class cFORM
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The same instance is used in Load and Closed, so the restore undoes this window's changes.
    ''' </summary>
    Private MYFULLSCREEN As New cWinAuf

#Region " Private FORM Border und Events "


    Private Sub cFORM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Top = 0
        Me.Left = 0
        ' False while the window runs; the closing handlers set it True, which GetIsClose reports.
        mScreenIsOpen = False

        mScreenBreite = 320
        mScreenHoehe = 200
        ' The Dual sizes are twice the logical 320x200 size, 640x400.
        mDualBreite = 2 * mScreenBreite
        mDualHoehe = 2 * mScreenHoehe

        MYFULLSCREEN.SetScreenTop(Me.Handle, True)
        MYFULLSCREEN.SetScreenMode(320, 200)
        MYFULLSCREEN.SetScreenCursor(False)
    End Sub

    Private Sub cFORM_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        mScreenIsOpen = True
    End Sub

    ''' <summary>
    ''' Undoes the Load steps in reverse order: cursor shown, display mode restored, top-most
    ''' cleared.
    ''' </summary>
    Private Sub cFORM_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        MYFULLSCREEN.SetScreenCursor(True)
        MYFULLSCREEN.RestoreScreenMode()
        MYFULLSCREEN.SetScreenTop(Me.Handle, False)
        mScreenIsOpen = True
    End Sub

    Private Sub cFORM_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyDown and KeyUp keep KeyScannCode as the set of keys held right now, indexed by key
        ' code. KeyPress keeps only the last typed character until ClrKeyAsciCode resets it.
        KeyScannCode(e.KeyValue) = True
    End Sub

    Private Sub cFORM_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        KeyAsciCode = e.KeyChar
    End Sub

    Private Sub cFORM_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        KeyScannCode(e.KeyValue) = False
    End Sub

    Private Sub cFORM_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Buttons are coded 1 left, 2 right, 3 middle. A move with no button updates only the
        ' position and leaves MausB as it was; MouseUp resets it to 0.
        MausX = e.X : MausY = e.Y
        If e.Button = MouseButtons.Left Then
            MausB = 1
        End If
        If e.Button = MouseButtons.Middle Then
            MausB = 3
        End If
        If e.Button = MouseButtons.Right Then
            MausB = 2
        End If
    End Sub

    Private Sub cFORM_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        MausX = e.X : MausY = e.Y
        If e.Button = MouseButtons.Left Then
            MausB = 1
        End If
        If e.Button = MouseButtons.Middle Then
            MausB = 3
        End If
        If e.Button = MouseButtons.Right Then
            MausB = 2
        End If
    End Sub

    Private Sub cFORM_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        MausX = e.X : MausY = e.Y
        MausB = 0
    End Sub

#End Region

End Class
