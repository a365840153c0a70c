''' <summary>
''' Tests the buttons that open consoles, shares and help. It checks each against the command line
''' that reaches the journal. Line waits for the first journal entry, so each check clears the
''' journal first. Buttons that open an IPC$ session to the PC get that session removed afterwards,
''' so later clicks start fresh. It also checks that a wrong password turns each connecting button
''' into an access-denied message.
''' </summary>
Public Class ConsolesTests
    Private Const Pc = "127.0.61.1"

    Private Shared Function Line() As String
        Return WaitFor(Function() Journal().FirstOrDefault())
    End Function

    <Fact>
    Public Sub HelpOpensHelpPdf()
        Dim form = LogIn()
        ClearJournal()
        ' Calls the form's protected OnHelpButtonClicked through reflection, as if the title-bar
        ' help button were pressed; the Helpme button must then give the same result.
        Run(Sub() GetType(Form).GetMethod("OnHelpButtonClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {New ComponentModel.CancelEventArgs()}))
        Assert.Equal("xdg-open " & Path.GetFullPath("help.pdf"), Line())
        ClearJournal()
        Click(form.Helpme)
        Assert.Equal("xdg-open " & Path.GetFullPath("help.pdf"), Line())
    End Sub

    <Fact>
    Public Sub ConsolesStartOnThePc()
        Dim form = LookedUp(Pc, "")
        ' These four consoles connect to the PC first; together with BrowseAppslogs they are the
        ' buttons expected to fail when the password is wrong.
        Dim mapping = {form.Eventlog, form.RDP, form.CompMgmt, form.TaskSched}
        ' Each pair is a button and the exact command line it should start; the nltest line
        ' carries the account's domain LAB.
        For Each job In {(form.Eventlog, "Eventvwr \\" & Pc), (form.RDP, "mstsc /v:" & Pc), (form.CompMgmt, "Compmgmt.msc /Computer:" & Pc),
                         (form.TaskSched, "taskschd.msc /s /computer:" & Pc), (form.NSlookup, "cmd.exe /k nslookup.exe " & Pc), (form.NLTEST, "cmd.exe /k nltest /server:PC1 /sc_query:LAB")}
            ClearJournal()
            Assert.Empty(Click(job.Item1))
            Assert.Equal(job.Item2, Line())
            ' The console keeps the IPC$ session it was started in.
            If mapping.Contains(job.Item1) Then CreateObject("WScript.Network").RemoveNetworkDrive("\\" & Pc & "\ipc$", True, False)
        Next
        ' Only the password changes; the form looked up above is reused, so each button must
        ' connect again and fail.
        LogIn(userPassword:="wrong")
        For Each button In mapping.Append(form.BrowseAppslogs)
            Assert.Equal({"Couldn't connect: Access is denied."}, Click(button))
        Next
    End Sub

    <Fact>
    Public Sub OpenCShareHandsItToTheOpener()
        Dim form = LookedUp(Pc, "")
        ClearJournal()
        Assert.Empty(Click(form.BrowseAppslogs))
        Assert.Equal("xdg-open /" & Pc & "/C$", Line())
        CreateObject("WScript.Network").RemoveNetworkDrive("\\" & Pc & "\ipc$", True, False)
    End Sub

    <Fact>
    Public Sub PaExecOpensARemoteConsole()
        Dim form = LookedUp(Pc, "")
        ClearJournal()
        Assert.Empty(Click(form.PaExec))
        ' Mono splits Process.Start's arguments as a POSIX shell does: "\\pc" reaches the program as "\pc".
        Assert.Equal("paexec.exe \" & Pc & " -u LAB\rdtadmin -p Sample-Pass1 -e cmd.exe", Line())
    End Sub

    <Fact>
    Public Sub PowerShellEnablesWinRmThenConnects()
        Dim form = LookedUp(Pc, "", "Windows\System32\cmd.exe")
        ClearJournal()
        Assert.Empty(Click(form.PowershellCMD))
        Assert.Equal({"remcom.exe \\" & Pc & " /user:LAB\rdtadmin /pwd:Sample-Pass1 ""winrm create winrm/config/listener?Address=*+Transport=HTTP""", "powershell -Noexit enter-pssession PC1"},
                     WaitFor(Function() If(Journal().Length = 2, Journal(), Nothing)))
        ' The quickconfig command line is found in the PC's saved description, which shows it was
        ' run there.
        Assert.Contains("<CommandLine>CMD /C winrm quickconfig -quiet</CommandLine>", File.ReadAllText("/" & Pc & "/pc.xml"))
    End Sub

    <Fact>
    Public Sub PurchaseOpensOnlyAListedCount()
        Dim form = LogIn()
        ClearJournal()
        ' Text typed in that matches no listed item must not open anything.
        Run(Sub() form.PurchaseAmount.Text = "60 Admin Licenses")
        Assert.Empty(Click(form.Purchase))
        ' A listed count starts the page's URL; Mono 6.8's shell-execute never hands a URL to the
        ' desktop opener and throws instead.
        Run(Sub() form.PurchaseAmount.SelectedItem = "5 Admin Licenses")
        Dim e = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Click(form.Purchase)).InnerException
        Assert.Equal("Cannot find the specified file", Assert.IsType(Of ComponentModel.Win32Exception)(e).Message)
        ' Neither click wrote to the journal: the first opened nothing, and the second threw
        ' before starting a program.
        Assert.Empty(Journal())
    End Sub
End Class
