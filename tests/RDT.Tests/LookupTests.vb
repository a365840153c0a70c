''' <summary>
''' Checks the lookup that Form5 runs on activation. A PC made by MakePc is resolved to its host
''' name and current user, and its pending file renames set the reboot label. An unresolvable name
''' and a wrong password are each reported by one box.
''' </summary>
Public Class LookupTests
    <Fact>
    Public Sub LookupFindsThePcAndItsUser()
        MakePc("127.0.0.21", "<namespace name=""root\cimv2""><Win32_ComputerSystem><UserName>LAB\jsmith</UserName></Win32_ComputerSystem></namespace><namespace name=""root\DEFAULT"" /><registry><key path=""HKLM\SYSTEM\CurrentControlSet\services\Tcpip\Parameters""><value name=""Hostname"">PC0021</value></key></registry>")
        Dim form = LogIn()

        Dim shown = LookUp(form, "127.0.0.21")

        Assert.Empty(shown)
        Assert.Equal("PC0021", GlobalVariables.MachineName)
        Assert.Equal("127.0.0.21", GlobalVariables.txtpcname)
        ' The user that the PC reports in upper-case domain form must appear lower-cased in the
        ' combo box.
        Assert.Equal("lab\jsmith", form.userdomainComboBox.Text)
        Assert.Equal(Drawing.Color.Green, form.AliveButton.BackColor)
    End Sub

    <Fact>
    Public Sub RebootNeededFollowsPendingFileRenameOperations()
        ' {0} takes the Session Manager value, so the same PC can be built both with and without
        ' it.
        Const Key = "<registry><key path=""HKLM\SYSTEM\CurrentControlSet\Control\Session Manager"">{0}</key></registry>"
        Dim form = LookedUp("127.0.41.1", String.Format(Key, "<value name=""PendingFileRenameOperations"">\??\C:\x.tmp</value>"))

        Assert.Equal("Reboot Needed", form.Reboot.Text)
        For Each label In {form.Label50, form.Label51, form.Label52, form.Label53, form.Label54, form.Label55, form.Label56, form.Label59, form.Label62, form.Label11, form.Label13, form.Label17, form.Label28, form.Label29, form.Label191}
            Assert.Equal("127.0.41.1", label.Text)
        Next

        ' A second lookup of the same PC, now without the value, must reset the label to a single
        ' space.
        LookedUp("127.0.41.1", String.Format(Key, ""))
        Assert.Equal(" ", form.Reboot.Text)
    End Sub
End Class

Public Class LookupFailureTests
    <Fact>
    Public Sub NameThatDoesNotResolveIsReported()
        Dim form = LogIn()

        Dim shown = LookUp(form, "nosuchpc.invalid")

        Assert.Equal({"Unable to resolve IP via DNS"}, shown)
        Assert.Equal("", GlobalVariables.MachineName)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        MakePc("127.0.0.22", "<namespace name=""root\DEFAULT"" />")
        ' The PC's pc.xml keeps the tests' password, so the password given at this login does not
        ' match it.
        Dim form = LogIn(userPassword:="wrong")

        Dim shown = LookUp(form, "127.0.0.22")

        Assert.Equal({"Couldn't connect: Access is denied."}, shown)
    End Sub
End Class
