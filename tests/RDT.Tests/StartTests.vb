''' <summary>
''' Logging in must store the domain, user name and password in GlobalVariables, show the returned
''' form and leave the Start form hidden.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub LogInStoresTheAccountAndOpensForm5()
        Dim form = LogIn()

        Assert.Equal("LAB", GlobalVariables.domain)
        Assert.Equal("rdtadmin", GlobalVariables.username)
        Assert.Equal("Sample-Pass1", GlobalVariables.password)
        Assert.True(form.Visible)
        Assert.False(Start().Visible)
    End Sub
End Class
