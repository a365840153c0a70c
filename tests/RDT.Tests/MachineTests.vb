''' <summary>
''' Runs Form5's machine tasks against PCs made by LookedUp and checks the boxes and commands they
''' leave. Tasks that start a program need that program's file present under C:\ on the PC. Commands
''' reads back the command lines recorded in the PC's pc.xml.
''' </summary>
Public Class MachineTests
    Private Const Pc = "127.0.41.6"

    <Fact>
    Public Sub LastBootTimeIsThePrimaryOsBootTime()
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_OperatingSystem><LastBootUpTime>20240611073000.000000+000</LastBootUpTime><Primary type=""Boolean"">True</Primary></Win32_OperatingSystem></namespace>")

        Click(form.GetUptime)

        ' The +000 offset marks this CIM datetime as UTC, so the label must show it converted to
        ' local time, formatted as CStr formats a Date.
        Assert.Equal(CStr(#6/11/2024 7:30:00 AM#.ToLocalTime()), form.uptime1.Text)
    End Sub

    <Fact>
    Public Sub DefragOfCReportsItsExitCode()
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_Volume><Name>C:\</Name></Win32_Volume></namespace>")

        Dim shown = Click(form.DefragC, DialogResult.Yes)

        Assert.Equal(3, shown.Count)
        Assert.StartsWith("Are you sure you want to Defrag the remote C Drive", shown(0))
        Assert.Equal("Defrag started on C: Drive of : PC6", shown(1))
        Assert.EndsWith("249 = One or more drives could not be defragmented" & vbLf & " " & vbLf & "Your Defrag finished with ExitCode : 0", shown(2))
    End Sub

    <Fact>
    Public Sub ForceRestartStartsShutdownOnThePc()
        ' shutdown.exe must exist on the PC, or the remote Create fails with path not found.
        Dim form = LookedUp(Pc, "", "Windows\System32\shutdown.exe")

        Dim shown = Click(form.ForceReboot, DialogResult.Yes)

        Assert.Equal({"Are you sure you want to ""Force - Restart"" the remote PC : " & Pc & " ?", "Shutdown request accepted by remote PC!"}, shown)
        Assert.Equal({"Shutdown /f /r"}, Commands(Pc))
    End Sub

    <Fact>
    Public Sub AntivirusStatusComesFromTheProductState()
        Dim form = LookedUp(Pc, "<namespace name=""root\SecurityCenter2""><AntivirusProduct><displayName>Defender</displayName><productState type=""UInt32"">397568</productState></AntivirusProduct></namespace>")

        Assert.Equal({"Defender ~ AntiVirus enabled ~ AntiVirus up-to-date ~ 61100"}, Click(form.CheckAntivirus))
    End Sub

    <Fact>
    Public Sub OfficeSourceFixAddsTheSourceListValue()
        Dim form = LookedUp(Pc, "", "Windows\System32\cmd.exe")

        ' cmd.exe is placed for the same reason; the fix must show no box and leave exactly one
        ' command line.
        Assert.Empty(Click(form.Button11))
        Assert.Equal({"cmd /c reg add HKLM\Software\Classes\Installer\Products\9040210900063d11c8ef10054038389c\Sourcelist\Net /v 1 /t REG_EXPAND_SZ /d ""\\fileserver.example\software\Applications\Office2003SP2"" /f"}, Commands(Pc))
    End Sub
End Class
