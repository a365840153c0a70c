Public Class AppVTests
    ''' <summary>
    ''' The Client template takes a prefix (empty or "WOW6432node\") and a subkey; for example, ""
    ''' and "FileAssociations\.vsd" make the key
    ''' HKLM\SOFTWARE\Microsoft\SoftGrid\4.5\Client\FileAssociations\.vsd.
    ''' </summary>
    Private Const Pc = "127.0.42.4", Client = "<registry><key path=""HKLM\SOFTWARE\{0}Microsoft\SoftGrid\4.5\Client\{1}"" /></registry>"

    <Fact>
    Public Sub FileAssociations()
        Dim form = LookedUp(Pc, String.Format(Client, "", "FileAssociations\.vsd") & String.Format(Client, "", "FileAssociations\.vsdx") & String.Format(Client, "", "FileTypes\Visio.Drawing.11"))

        Assert.Empty(Click(form.Button66))

        Assert.Equal({".vsd", ".vsdx"}, form.FileTypes.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub FileTypesOfA32BitClient()
        Dim form = LookedUp(Pc, String.Format(Client, "WOW6432node\", "FileTypes\Visio.Drawing.11") & String.Format(Client, "WOW6432node\", "FileAssociations\.vsd"))

        ' Only FileTypes subkeys are expected, even though a FileAssociations key exists under the
        ' same 32-bit prefix.
        Assert.Empty(Click(form.Button3))

        Assert.Equal({"Visio.Drawing.11"}, form.FileTypes.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub VersionOpensTheFormOfItsClient()
        Dim version = "<registry><key path=""HKLM\SOFTWARE\{0}""><value name=""Version"">{1}</value></key></registry>"
        ' Each triple gives a key path, the Version value stored there, and the type name of the
        ' form that should open.
        For Each c In {({"Microsoft\SoftGrid\4.5\Client\Configuration", "4.6.3.24870", "AppV"}), ({"WOW6432node\Microsoft\SoftGrid\4.5\Client\Configuration", "4.5.1.1", "AppV"}), ({"Microsoft\AppV\Client", "5.1.85.0", "Appv5"})}
            Dim form = LookedUp(Pc, String.Format(version, c(0), c(1)))

            Assert.Empty(Click(form.DetectAPPV))

            ' Any form that is still open and visible would add to this list, so each pass must
            ' leave none behind.
            Dim shown = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso (TypeOf f Is AppV OrElse TypeOf f Is Appv5)).ToList()
            Assert.Equal({c(2)}, shown.Select(Function(f) f.GetType().Name))
            ' Closing the forms keeps the next pass's count to the form it opens.
            Run(Sub() shown.ForEach(Sub(f) f.Close()))
        Next
        Dim other = LookedUp(Pc, "")
        LogIn(userPassword:="wrong")
        Assert.Equal({"Couldn't connect: Access is denied."}, Click(other.DetectAPPV))
        LogIn()
        ' With the right password and no keys at all, every lookup fails, so the form reports that
        ' it found no client.
        Assert.Equal({"No APPV Client detected!"}, Click(other.DetectAPPV))
    End Sub
End Class
