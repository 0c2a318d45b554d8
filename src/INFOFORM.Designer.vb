Partial Class INFOFORM
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents TheFrame As System.Windows.Forms.GroupBox
    Friend WithEvents MYPICTURE As System.Windows.Forms.PictureBox
    Friend WithEvents MYBUTTON As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MYOTHERTIP As System.Windows.Forms.ToolTip
    'Hinweis: Die folgende Prozedur ist für Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(INFOFORM))
        Me.TheFrame = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MYBUTTON = New System.Windows.Forms.Button()
        Me.MYPICTURE = New System.Windows.Forms.PictureBox()
        Me.MYOTHERTIP = New System.Windows.Forms.ToolTip(Me.components)
        Me.TheFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'TheFrame
        '
        Me.TheFrame.Controls.Add(Me.Label4)
        Me.TheFrame.Controls.Add(Me.Label3)
        Me.TheFrame.Controls.Add(Me.Label2)
        Me.TheFrame.Controls.Add(Me.Label1)
        Me.TheFrame.Controls.Add(Me.MYBUTTON)
        Me.TheFrame.Controls.Add(Me.MYPICTURE)
        Me.TheFrame.Location = New System.Drawing.Point(8, 8)
        Me.TheFrame.Name = "TheFrame"
        Me.TheFrame.Size = New System.Drawing.Size(368, 240)
        Me.TheFrame.TabIndex = 0
        Me.TheFrame.TabStop = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label4.Location = New System.Drawing.Point(120, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(240, 80)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Die Full-Screen API DLL, enthält verschiedene Funktionen, zur Spiele-Programmieru" & _
            "ng ... Diese DLL, ist eine reine Grafik, und  Media Liberray ..."
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(120, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(240, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Version: Beta V.1.7 -"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(120, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(240, 32)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Full-Screen API DLL"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(8, 176)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(256, 56)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Warnung: Das Programm ist urheberlich Geschütz, und darf nur Privat genutzt werde" & _
            "n !!! "
        '
        'MYBUTTON
        '
        Me.MYBUTTON.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MYBUTTON.Location = New System.Drawing.Point(296, 184)
        Me.MYBUTTON.Name = "MYBUTTON"
        Me.MYBUTTON.Size = New System.Drawing.Size(56, 32)
        Me.MYBUTTON.TabIndex = 1
        Me.MYBUTTON.Text = "Oky"
        Me.MYOTHERTIP.SetToolTip(Me.MYBUTTON, "Bestätigen")
        '
        'MYPICTURE
        '
        Me.MYPICTURE.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MYPICTURE.Image = CType(resources.GetObject("MYPICTURE.Image"), System.Drawing.Image)
        Me.MYPICTURE.Location = New System.Drawing.Point(16, 24)
        Me.MYPICTURE.Name = "MYPICTURE"
        Me.MYPICTURE.Size = New System.Drawing.Size(88, 128)
        Me.MYPICTURE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.MYPICTURE.TabIndex = 0
        Me.MYPICTURE.TabStop = False
        Me.MYOTHERTIP.SetToolTip(Me.MYPICTURE, "Bild des Autor's")
        '
        'INFOFORM
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(386, 255)
        Me.Controls.Add(Me.TheFrame)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "INFOFORM"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Information"
        Me.TheFrame.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
