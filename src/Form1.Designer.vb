<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits MetroFramework.Forms.MetroForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.DomainBox = New System.Windows.Forms.TextBox()
        Me.UserNameLabel = New System.Windows.Forms.Label()
        Me.UserNameBox = New System.Windows.Forms.TextBox()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.PasswordBox = New System.Windows.Forms.TextBox()
        Me.LoginButton = New MetroFramework.Controls.MetroButton()
        Me.SuspendLayout()
        Me.DomainLabel.Location = New System.Drawing.Point(20, 23)
        Me.DomainLabel.Text = "Domain:"
        Me.DomainBox.Location = New System.Drawing.Point(130, 20)
        Me.DomainBox.Name = "DomainBox"
        Me.DomainBox.Width = 200
        Me.UserNameLabel.Location = New System.Drawing.Point(20, 53)
        Me.UserNameLabel.Text = "User name:"
        Me.UserNameBox.Location = New System.Drawing.Point(130, 50)
        Me.UserNameBox.Name = "UserNameBox"
        Me.UserNameBox.Width = 200
        Me.PasswordLabel.Location = New System.Drawing.Point(20, 83)
        Me.PasswordLabel.Text = "Password:"
        Me.PasswordBox.Location = New System.Drawing.Point(130, 80)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.UseSystemPasswordChar = True
        Me.PasswordBox.Width = 200
        Me.LoginButton.Location = New System.Drawing.Point(130, 115)
        Me.LoginButton.Name = "LoginButton"
        Me.LoginButton.Text = "Log in"
        Me.AcceptButton = Me.LoginButton
        Me.ClientSize = New System.Drawing.Size(360, 160)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DomainLabel, Me.DomainBox, Me.UserNameLabel, Me.UserNameBox, Me.PasswordLabel, Me.PasswordBox, Me.LoginButton})
        Me.Name = "Form1"
        Me.Text = "RDT"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents DomainBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents LoginButton As MetroFramework.Controls.MetroButton
End Class
