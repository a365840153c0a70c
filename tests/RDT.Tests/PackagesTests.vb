''' <summary>
''' Checks the package tasks: listing the folders of a share, then three ways of running the picked
''' package on the PC. Each way writes batch files into the PC's RDT folder on C$, starts them
''' remotely and deletes what it made. Listed fills the share and picks one package before each run.
''' Clicks run on a pool task so the test thread can read the batch files while the job waits, since
''' the job deletes them before it returns.
''' </summary>
Public Class PackagesTests
    ''' <summary>
    ''' Rdt is the RDT folder on the PC's C$ share, as the tests see it on disk.
    ''' </summary>
    Private Const Pc = "127.0.62.4", Share = "\\127.0.62.5\packages", Rdt = "/" & Pc & "/c$/Program Files/RDT/"
    Private Const Os64 = "<namespace name=""root\cimv2""><Win32_OperatingSystem><OSArchitecture>64-bit</OSArchitecture></Win32_OperatingSystem></namespace>"

    ' Lists the package share as its user does, typing its path, and picks 7zip.
    Private Shared Function Listed(form As Form5, Optional share As String = PackagesTests.Share) As List(Of String)
        ' The share is only folders made under a directory named by its address; no MakePc is
        ' called for it.
        Directory.CreateDirectory("/127.0.62.5/packages/7zip")
        Directory.CreateDirectory("/127.0.62.5/packages/Notepad++")
        Run(Sub() form.TorvevelSDDirectory.Text = share)
        Dim shown = Click(form.torvevellistpackages)
        Run(Sub() form.TorvevelSD.SelectedItem = "7zip")
        Return shown
    End Function

    <Fact>
    Public Sub ListShowsThePackageFoldersOfTheShare()
        Dim form = LookedUp(Pc, "")

        Assert.Empty(Listed(form))

        Assert.Equal({"7zip", "Notepad++"}, form.TorvevelSD.Items.Cast(Of Object)().Select(Function(i) i.ToString()).OrderBy(Function(s) s))
        Assert.Equal("7zip", form.TorvevelSDBOX.Text)
        ' Listing must also add the typed share to the combo box's items.
        Assert.Contains(Share, form.TorvevelSDDirectory.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub ShareThatDoesNotExistIsReported()
        Dim form = LookedUp(Pc, "")

        Assert.Equal({"Failed to connect to share!"}, Listed(form, "\\127.0.62.5\nosuch"))

        ' A failed listing leaves the package list empty.
        Assert.Empty(form.TorvevelSD.Items)
    End Sub

    <Fact>
    Public Sub RemcomRunsThePackageFromTheShare()
        Dim form = LookedUp(Pc, Os64)
        Listed(form)
        Run(Sub() form.REMCOMPackageText.Text = "install.cmd")
        ClearJournal()

        Dim job = Tasks.Task.Run(Function() Click(form.REMCOMPackageFromDOMAIN, DialogResult.Yes))
        ' REMCOM.bat is deleted before the click returns, so it is read as soon as the first
        ' journal line shows that the runner has started.
        Dim bat = WaitFor(Function() If(Journal().Any(), File.ReadAllLines(Rdt & "REMCOM.bat"), Nothing))

        Assert.Equal({"Are you sure you want to Run 7zip : command line : install.cmd : ?", "The remote package run of 7zip on PC " & Pc & " finished with ExitCode : 0"}, job.Result)
        ' The batch maps the share to Z:, enters the package folder, runs the command and exits
        ' with its errorlevel.
        Assert.Equal({"set SEE_MASK_NOZONECHECKS=1", "Subst Z: """ & Share & """", "Z:", "cd ""7zip""", """install.cmd""", "set errortrack=%ERRORLEVEL%", "EXIT %errortrack%"}, bat)
        ' A second remote run removes the Z: mapping after the package has run.
        Assert.Equal({"remcom.exe \\" & Pc & " ""c:\Program Files\RDT\REMCOM.bat""", "remcom.exe \\" & Pc & " ""subst Z: /d"""}, Journal())
        Assert.False(File.Exists(Rdt & "REMCOM.bat"))
        ' The runner's service file must have been copied into the PC's System32.
        Assert.True(File.Exists("/" & Pc & "/c$/Windows/System32/RemComSvc.exe"))
    End Sub

    <Fact>
    Public Sub PaexecCopiesThePackageAndRunsIt()
        Dim form = LookedUp(Pc, "")
        Listed(form)
        Run(Sub() form.PAEXECPackageText.Text = "install.cmd /S")
        ClearJournal()

        Dim job = Tasks.Task.Run(Function() Click(form.PAEXECPackageFromLocal, DialogResult.Yes))
        ' PAEXEC.bat is written only after the copy batch has run, so both files are read once the
        ' journal holds more than one line.
        Dim bats = WaitFor(Function() If(Journal().Length > 1, {File.ReadAllLines(Rdt & "CopyLocalPAEXEC.bat"), File.ReadAllLines(Rdt & "PAEXEC.bat")}, Nothing))

        Assert.Equal({"Are you sure you want to copy locally and Run : 7zip  : command line : install.cmd /S : ?", "The remote package run of 7zip on PC " & Pc & " finished with ExitCode : 0"}, job.Result)
        Assert.Equal({"set SEE_MASK_NOZONECHECKS=1", "Subst Z: """ & Share & "\7zip""", "ROBOCOPY Z:\ ""C:\Program Files\RDT\RDT\7zip"" /S /E /Z", "EXIT 0"}, bats(0))
        Assert.Equal({"set SEE_MASK_NOZONECHECKS=1", "cd /d ""%~dp0\RDT\7zip""", "install.cmd /S", "set errortrack=%ERRORLEVEL%", "EXIT %errortrack%"}, bats(1))
        Dim paexec = "paexec.exe \\" & Pc & " -u LAB\rdtadmin -p Sample-Pass1 C:\Windows\System32\cmd.exe /C "
        ' The expected order is the copy batch, the run batch, removing Z:, then removing C:\RDT.
        Assert.Equal({paexec & """c:\Program Files\RDT\CopyLocalPAEXEC.bat""", "remcom.exe \\" & Pc & " ""c:\Program Files\RDT\PAEXEC.bat""", paexec & "subst Z: /d", paexec & "RD /S /Q C:\RDT"}, Journal())
        ' Afterwards only an empty RDT subfolder remains: both batches and the copied package are
        ' gone.
        Assert.Equal({"RDT"}, Directory.GetFileSystemEntries(Rdt).Select(AddressOf Path.GetFileName))
        Assert.Empty(Directory.GetFileSystemEntries(Rdt & "RDT"))
    End Sub

    <Fact>
    Public Sub AnyCommandCopiesThePackageThenRunsTheCommand()
        Dim form = LookedUp(Pc, "")
        Listed(form)
        Run(Sub() form.Anycommand.Text = "setup.exe /quiet ""a b""")
        ClearJournal()
        ' The spinner's worker runs with cross-thread checks on, as under a debugger.
        Dim spun As ComponentModel.RunWorkerCompletedEventArgs = Nothing
        Dim completed As ComponentModel.RunWorkerCompletedEventHandler = Sub(s, a) spun = a
        AddHandler form.BackgroundWorkerSpinner.RunWorkerCompleted, completed
        ' With cross-thread checks on, any control the worker touches off the UI thread throws,
        ' and that error lands in spun.Error.
        Control.CheckForIllegalCrossThreadCalls = True
        Dim installAny As String(), shown As List(Of String)
        Try
            ' The replies answer, in order, the space question, the copy-started box, the
            ' check-files box and the run-now question; the fifth box gets the default OK.
            Dim job = Tasks.Task.Run(Function() Click(form.RunAnyCommand, DialogResult.Yes, DialogResult.OK, DialogResult.OK, DialogResult.Yes))
            installAny = WaitFor(Function() If(Journal().Any(), File.ReadAllLines(Rdt & "InstallAny.bat"), Nothing))
            shown = job.Result
            WaitFor(Function() spun)
        Finally
            ' Restoring the flag and removing the handler keep later tests from inheriting either
            ' one.
            Control.CheckForIllegalCrossThreadCalls = False
            RemoveHandler form.BackgroundWorkerSpinner.RunWorkerCompleted, completed
        End Try

        Assert.Null(spun.Error)

        Assert.Equal(5, shown.Count)
        Assert.Equal("Do you have enough space to copy 7zip locally to C:\program Files\RDT\RDT\7zip ?", shown(0))
        Assert.Matches("^Copy process started at : .* : with a process Id of : 4$", shown(1))
        Assert.Equal({"Please check the files have finished copying to \\" & Pc & "\program Files\RDT\RDT\7zip", "Copy complete? Do you want to Run : setup.exe /quiet ""a b"" : command line now ?", "The remote package run of 7zip on PC " & Pc & " finished with ExitCode : 0"}, shown.Skip(2))
        Assert.Equal({"set SEE_MASK_NOZONECHECKS=1", "net use Z: """ & Share & "\7zip"" /user:%1\%2 %RDT_PASSWORD%", "ROBOCOPY Z:\ ""C:\Program Files\RDT\RDT\7zip"" /S /E /Z", "net use Z: /DELETE /YES", "EXIT 0"}, File.ReadAllLines(Rdt & "CopyLocal.bat"))
        ' Only the domain and user are passed as arguments; the password reaches CopyLocal.bat
        ' through the RDT_PASSWORD environment variable recorded in pc.xml.
        Assert.Equal({"""C:\Program Files\RDT\CopyLocal.bat"" LAB rdtadmin"}, Commands(Pc))
        Assert.Equal({"RDT_PASSWORD=" & Password}, XDocument.Load("/" & Pc & "/pc.xml").Descendants("EnvironmentVariables").Elements().Select(Function(v) v.Value))
        Assert.Equal({"set SEE_MASK_NOZONECHECKS=1", "cd /d ""%~dp0\RDT\7zip""", "setup.exe /quiet ""a b""", "set errortrack=%ERRORLEVEL%", "EXIT %errortrack%"}, installAny)
        Assert.Equal({"remcom.exe \\" & Pc & " ""c:\Program Files\RDT\InstallAny.bat"""}, Journal())
        Assert.False(File.Exists(Rdt & "InstallAny.bat"))
    End Sub
End Class
