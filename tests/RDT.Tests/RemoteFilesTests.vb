''' <summary>
''' Checks that buttons on the looked-up form open the PC's cache, log and 1E folders through its
''' admin share. Each test builds the form for one address with the data and files the PC should
''' hold, then clears the journal so only the click's commands remain. It then compares the recorded
''' open command with a path rooted at "/" plus the address, with backslashes turned to slashes.
''' </summary>
Public Class RemoteFilesTests
    Private Const Pc = "127.0.62.1"

    <Fact>
    Public Sub CacheFolderOpensThroughTheAdminShare()
        Dim form = LookedUp(Pc, "<namespace name=""root\ccm\SoftMgmtAgent""><CacheConfig><Location>C:\Windows\ccmcache</Location><Size>5120</Size></CacheConfig></namespace>", "WINDOWS\CCMCACHE\1\x.msi")
        ClearJournal()

        Assert.Empty(Click(form.openSCCMCache))

        ' The expected path is upper case, like the file given to the PC, even though the
        ' configured location is mixed case.
        Assert.Equal("xdg-open /" & Pc & "/C$/WINDOWS/CCMCACHE", WaitFor(Function() Journal().FirstOrDefault()))
    End Sub

    <Fact>
    Public Sub AppVLogOpensFromTheClientsLogFileName()
        Dim log = "Program Files\Microsoft Application Virtualization Client\sftlog.txt"
        Dim form = LookedUp(Pc, "<registry><key path=""HKLM\SOFTWARE\WOW6432node\Microsoft\SoftGrid\4.5\Client\Configuration""><value name=""LogFileName"">C:\" & log & "</value></key></registry>", log)
        ClearJournal()

        Assert.Empty(Click(form.OpenAPPVlog))

        ' The expected path is quoted because the log's folder names contain spaces.
        Assert.Equal("xdg-open ""/" & Pc & "/C$/" & log.Replace("\", "/") & """", WaitFor(Function() Journal().FirstOrDefault()))
    End Sub

    <Fact>
    Public Sub OneEFoldersAndLogsOpenInAnIpcSession()
        Dim paths = {"NomadBranch", "PXELite", "NomadBranch\Logfiles\NomadBranch.log", "PXELite\PXELiteServer.log", "PXELite\TftpRoot\Images"}
        Dim form = LookedUp(Pc, "", "ProgramData\1E\NomadBranch\Logfiles\NomadBranch.log", "ProgramData\1E\PXELite\PXELiteServer.log", "ProgramData\1E\PXELite\TftpRoot\Images\boot.wim")
        ClearJournal()

        Dim buttons = {form.OpenNomad, form.PXEFolderOpen, form.OpenNomadLogFile, form.PXElogOpen, form.OpenTftrootImages}
        For i = 0 To 4
            Assert.Empty(Click(buttons(i)))
            ' The journal keeps earlier clicks, so the i-th click's command is the i-th entry,
            ' here under a lower-case c$.
            Assert.Equal("xdg-open /" & Pc & "/c$/ProgramData/1E/" & paths(i).Replace("\", "/"), WaitFor(Function() Journal().ElementAtOrDefault(i)))
            ' Drops the ipc$ connection so the next button starts without an open session.
            CreateObject("WScript.Network").RemoveNetworkDrive("\\" & Pc & "\ipc$", True, False)
        Next
        ' With a wrong password, every button reports the connection failure instead of opening
        ' anything.
        LogIn(userPassword:="wrong")
        For Each button In buttons
            Assert.Equal({"Couldn't connect: Access is denied."}, Click(button))
        Next
    End Sub
End Class
