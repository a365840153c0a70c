''' <summary>
''' The start: asks for the account RDT uses on the remote PCs, stores it in GlobalVariables, then
''' shows Form5 and hides itself (it stays the main form; closing Form5 ends the program).
''' </summary>
Public Class Form1
    Private Sub LoginButton_Click(sender As Object, e As EventArgs) Handles LoginButton.Click
        GlobalVariables.domain = DomainBox.Text
        GlobalVariables.username = UserNameBox.Text
        GlobalVariables.password = PasswordBox.Text
        Form5.Show()
        Hide()
    End Sub
End Class
