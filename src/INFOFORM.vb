''' <summary>
''' Dialog form whose only shown behaviour is closing itself when MYBUTTON is clicked.
''' </summary>
Public Class INFOFORM

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub MYBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MYBUTTON.Click
        Me.Close()
    End Sub
End Class
