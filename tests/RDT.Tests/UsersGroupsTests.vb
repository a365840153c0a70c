''' <summary>
''' Checks the local users and groups page against Win32_Group, Win32_GroupUser and
''' Win32_UserAccount data. Groups and users are listed only when LocalAccount is True. A group's
''' members are read from the GroupUser associations whose GroupComponent names the group typed into
''' GROUPSVALUE2.
''' </summary>
Public Class UsersGroupsTests
    Private Const Pc = "127.0.42.3"

    <Fact>
    Public Sub LocalGroups()
        ' Domain Users has LocalAccount False and must be left out.
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_Group><Name>Administrators</Name><LocalAccount type=""Boolean"">True</LocalAccount></Win32_Group>" &
            "<Win32_Group><Name>Domain Users</Name><LocalAccount type=""Boolean"">False</LocalAccount></Win32_Group><Win32_Group><Name>Users</Name><LocalAccount type=""Boolean"">True</LocalAccount></Win32_Group></namespace>")

        Assert.Empty(Click(form.Groups))

        Assert.Equal({"Administrators", "Users"}, form.groupview1.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub GroupMembers()
        ' Fills in the group name, the member class (UserAccount or Group), the member's domain
        ' and its name.
        Dim member = "<Win32_GroupUser><GroupComponent>\\PC3\root\cimv2:Win32_Group.Domain=""PC3"",Name=""{0}""</GroupComponent><PartComponent>\\PC3\root\cimv2:Win32_{1}.Domain=""{2}"",Name=""{3}""</PartComponent></Win32_GroupUser>"
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2"">" & String.Format(member, "Administrators", "UserAccount", "PC3", "Administrator") &
            String.Format(member, "Administrators", "Group", "LAB", "Domain Admins") & String.Format(member, "Users", "UserAccount", "PC3", "support") & "</namespace>")
        ' Members are fetched for the group name typed here.
        Run(Sub() form.GROUPSVALUE2.Text = "Administrators")

        Assert.Empty(Click(form.Button5))

        ' Only the Administrators associations count, and a domain group member is listed by name
        ' alone. The support member of Users is left out.
        Assert.Equal({"Administrator", "Domain Admins"}, form.userview1.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub LocalUsers()
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_UserAccount><Name>Administrator</Name><LocalAccount type=""Boolean"">True</LocalAccount></Win32_UserAccount>" &
            "<Win32_UserAccount><Name>jsmith</Name><LocalAccount type=""Boolean"">False</LocalAccount></Win32_UserAccount></namespace>")

        Assert.Empty(Click(form.userlistbutton))

        ' jsmith is not a local account and is dropped.
        Assert.Equal({"Administrator"}, form.Userlist.Items.Cast(Of String)())
    End Sub
End Class
