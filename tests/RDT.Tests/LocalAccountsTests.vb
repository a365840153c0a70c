''' <summary>
''' Checks the eight local account and group jobs of Form5. Each writes a VBScript into the RDT
''' folder on the PC's C$ share and runs it remotely with the tests' account. The user and group
''' names are typed with quotes in them, so the scripts must double each quote inside their string
''' literals. A second test blocks the folder with a file and expects each job to report one
''' connection box.
''' </summary>
Public Class LocalAccountsTests
    Private Const Pc = "127.0.62.2"

    ' Each job, its script and the lines after the three every script starts with (` for ").
    Private Shared ReadOnly Scripts As String(,) = {
        {"addlocaluser", "LocalUserCreate", "Set objGroup = GetObject(`WinNT://` & strComputer & ``)|Set objUser = objGroup.Create(`user`,`o``neil`)|objUser.SetPassword(`<INITIAL_PASSWORD>`)|objUser.SetInfo()"},
        {"removelocaluser", "LocalUserRemove", "Set objGroup = GetObject(`WinNT://` & strComputer & `/Power ``Users``,group`)|Set objUser = GetObject(`WinNT://` & strComputer & `/o``neil,user`)|objGroup.Remove(objUser.ADsPath)"},
        {"adddomaintolocal", "DomainLocalAdd", "Set objGroup = GetObject(`WinNT://` & strComputer & `/Power ``Users```)|Set objUser = GetObject(`WinNT://LAB/o``neil`)|objGroup.Add(objUser.ADsPath)"},
        {"removedomainfromlocal", "DomainLocalRemove", "Set objGroup = GetObject(`WinNT://` & strComputer & `/Power ``Users```)|Set objUser = GetObject(`WinNT://LAB/o``neil`)|objGroup.Remove(objUser.ADsPath)"},
        {"adduser", "LocalUserAdd", "Set objGroup = GetObject(`WinNT://` & strComputer & `/Power ``Users``,group`)|Set objUser = GetObject(`WinNT://` & strComputer & `/o``neil,user`)|objGroup.Add(objUser.ADsPath)"},
        {"removeuser", "LocalUserRemove", "Set objComputer = GetObject(`WinNT://` & strComputer & ``)|objComputer.Delete `user`,`o``neil`"},
        {"Addlocalgroup", "LocalGroupCreate", "Set objGroup = GetObject(`WinNT://` & strComputer & ``)|Set objUser = objGroup.Create(`group`,`o``neil`)|objUser.SetInfo()"},
        {"removelocalgroup", "LocalGroupRemove", "Set objComputer = GetObject(`WinNT://` & strComputer & ``)|objComputer.Delete `group`,`Power ``Users```"}}

    <Fact>
    Public Sub EachJobWritesItsScriptAndRunsItWithRemcom()
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_UserAccount><Name>guest</Name><LocalAccount>True</LocalAccount></Win32_UserAccount><Win32_Group><Name>Users</Name><LocalAccount>True</LocalAccount></Win32_Group></namespace>")
        Run(Sub()
                form.GROUPSVALUE1.Text = "o""neil"
                form.GROUPSVALUE2.Text = "Power ""Users"""
            End Sub)

        For i = 0 To Scripts.GetLength(0) - 1
            ClearJournal()
            ' Each button is fetched by name through reflection as a non-public instance property,
            ' so one loop covers every row of Scripts; the click must show no box.
            Assert.Empty(Click(GetType(Form5).GetProperty(Scripts(i, 0), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)))

            Dim body = "On Error Resume Next|Set WshNetwork = CreateObject(`WScript.Network`)|strComputer = WshNetwork.ComputerName|" & Scripts(i, 2)
            ' A backquote stands for a quote: `o``neil` becomes "o""neil", which is the typed
            ' o"neil with its quote doubled inside a VBScript string.
            Assert.Equal(body.Replace("`", """").Split("|"c), File.ReadAllLines("/" & Pc & "/c$/Program Files/RDT/RDT/" & Scripts(i, 1) & ".vbs"))
            ' Exactly one journal line may appear per job: the remote runner, called with the
            ' tests' domain account and the script's short-path location.
            Assert.Equal({"remcom.exe \\" & Pc & " /user:LAB\rdtadmin /pwd:Sample-Pass1 ""cscript c:\Progra~1\RDT\RDT\" & Scripts(i, 1) & ".vbs"""}, Journal())
        Next
        ' Both lists hold exactly the single local user and the single local group that the PC
        ' description gives.
        Assert.Equal({"guest"}, form.Userlist.Items.Cast(Of Object)().Select(Function(x) x.ToString()))
        Assert.Equal({"Users"}, form.groupview1.Items.Cast(Of Object)().Select(Function(x) x.ToString()))
    End Sub

    <Fact>
    Public Sub EachJobShowsAScriptItCannotWriteAndStopsItsSpinner()
        ' A file named RDT sits where the jobs make their folder on C$.
        Dim form = LookedUp(Pc, "", "Program Files\RDT")
        For i = 0 To Scripts.GetLength(0) - 1
            ' Program's Run waits for the spinner worker to go idle before each click, so a job
            ' that left it busy would make the next pass time out.
            Dim shown = Click(GetType(Form5).GetProperty(Scripts(i, 0), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
            Assert.StartsWith("Couldn't connect: ", Assert.Single(shown))
        Next
    End Sub
End Class
