Public Class AssistanceTests
    Private Const Pc = "127.0.62.3"
    Private Shared ReadOnly Programs As String() = {"Windows\System32\cmd.exe", "Windows\System32\taskkill.exe"}

    <Fact>
    Public Sub InstallStopsTheOldCopyMakesTheFolderAndCopiesThePackage()
        Dim form = LookedUp(Pc, "", Programs)

        Assert.Empty(Click(form.InstallVNC))

        ' Expected order: stop the old copy, make the folder, then grant Users read access to it.
        Assert.Equal({"Taskkill /F /IM Remote_Assistance.EXE", "CMD /C MD C:\Remote_Assistance", "cmd /c cacls C:\Remote_Assistance /T /E /C /G Users:R"}, Commands(Pc))
        For Each file In {"Remote_Assistance.exe", "SecureVNCPlugin.dsm", "ultravnc.ini"}
            ' The package files in the working folder must arrive byte for byte in the PC's
            ' c$/Remote_Assistance.
            Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes("/" & Pc & "/c$/Remote_Assistance/" & file))
        Next
    End Sub

    <Fact>
    Public Sub InstallWithAPackageFileMissingSaysSoAndStopsTheSpinner()
        Dim form = LookedUp(Pc, "", Programs)
        ' Moving one package file away makes the copy fail. The Finally block puts it back even if
        ' Click throws, so later tests still find it.
        File.Move("ultravnc.ini", "ultravnc.ini.away")
        Dim shown As List(Of String)
        Try
            shown = Click(form.InstallVNC)
        Finally
            File.Move("ultravnc.ini.away", "ultravnc.ini")
        End Try

        Assert.StartsWith("Could not copy the files, ", Assert.Single(shown))
        ' Once the file is back, a second click succeeds without messages, so the failed run did
        ' not leave the form stuck.
        Assert.Empty(Click(form.InstallVNC))
    End Sub

    <Fact>
    Public Sub InstallOnAPcWithoutCmdSaysSoAndStillCopies()
        Dim form = LookedUp(Pc, "", Programs(1))

        ' Only taskkill.exe exists on this PC, so MD cannot run and the form reports a missing
        ' path, yet the copy still happens.
        Assert.Equal({Pc & ": Can't create the directory. Path not found"}, Click(form.InstallVNC))

        Assert.Equal({"Taskkill /F /IM Remote_Assistance.EXE"}, Commands(Pc))
        Assert.True(IO.File.Exists("/" & Pc & "/c$/Remote_Assistance/Remote_Assistance.exe"))
    End Sub

    <Fact>
    Public Sub ConnectStartsTheViewerOnThePc()
        Dim form = LookedUp(Pc, "")
        ' Clearing the journal first makes its first line the viewer's start.
        ClearJournal()

        Assert.Empty(Click(form.ConnectVNC))

        Assert.Equal("RemoteAssistanceA.exe " & Pc, WaitFor(Function() Journal().FirstOrDefault()))
    End Sub

    <Fact>
    Public Sub RemoveStopsItAndDeletesTheFolder()
        Dim form = LookedUp(Pc, "", Programs)

        Assert.Empty(Click(form.CloseVNC))

        Assert.Equal({"Taskkill /F /IM Remote_Assistance.EXE", "CMD /C Taskkill /F /IM Remote_Assistance.EXE & RD /S /Q C:\Remote_Assistance"}, Commands(Pc))
    End Sub
End Class
