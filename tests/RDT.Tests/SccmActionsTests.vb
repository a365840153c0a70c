' The SCCM client's actions on a small stand-in PC at 127.0.5.2.
Public Class SccmActionsTests
    ''' <summary>
    ''' Wmic is given to LookedUp as a file present on the PC in the tests that expect WMIC
    ''' commands.
    ''' </summary>
    Private Const Address = "127.0.5.2", Wmic = "Windows\System32\wbem\WMIC.exe"

    <Fact>
    Public Sub EachClientActionTriggersItsScheduleAndSaysSo()
        Dim form = LookedUp(Address, "", Wmic)
        ' Each tuple holds the button, the last three digits of its schedule ID, the label it
        ' writes to, and the action name the label should show.
        Dim actions = {(form.Button162, "001", form.Label1162, "Hardware Inventory Cycle"), (form.Button163, "002", form.Label1163, "Software Inventory Cycle"),
            (form.Button164, "003", form.Label1164, "Discovery Data Collection Cycle (Send DDR)"), (form.Button165, "021", form.Label1165, "Machine Policy Retrieval & Evaluation Cycle"),
            (form.Button167, "108", form.Label1167, "Software Updates Deployment Evaluation Cycle"), (form.Button168, "113", form.Label1168, "Software Updates Scan Cycle"),
            (form.Button169, "010", form.Label1169, "File Collection Cycle"), (form.Button170, "032", form.Label1170, "Windows Installer Source List Update Cycle"),
            (form.Button171, "031", form.Label1171, "Software Metering Usage Report Cycle"), (form.Button172, "061", form.Label1172, "Branch Distribution Point Maintenance Task"),
            (form.SCCMCertMaintTask, "051", form.Label1174, "Certificate Maintenance")}

        For Each a In actions
            Assert.Empty(Click(a.Item1))
            Assert.Equal("Successful trigger of '" & a.Item4 & "'", a.Item3.Text)
            ' The schedule ID is all zeros except its last three digits, so "001" gives
            ' {00000000-0000-0000-0000-000000000001}. Last() is the command recorded by this
            ' click.
            Assert.Equal("WMIC /node:" & Address & " /namespace:\\root\ccm path sms_client CALL TriggerSchedule ""{00000000-0000-0000-0000-000000000" & a.Item2 & "}"" /NOINTERACTIVE", Commands(Address).Last())
        Next
        ' One recorded command per click, so no action runs anything extra.
        Assert.Equal(actions.Length, Commands(Address).Length)
    End Sub

    <Fact>
    Public Sub ClientActionRefusesAPcNameThatIsNotAPlainHostName()
        Dim form = LookedUp(Address, "", Wmic)

        ' A name containing a space is not a plain host name. It is set before each click, and the
        ' two buttons word their refusals differently: one prefixes the name and one does not.
        Run(Sub() GlobalVariables.txtpcname = "PC 01")
        Assert.Equal({"PC 01: Invalid computer name."}, Click(form.Button168))
        Run(Sub() GlobalVariables.txtpcname = "PC 01")
        Assert.Equal({"Invalid computer name."}, Click(form.SCCMCertMaintTask))
        ' Neither refusal reached the PC.
        Assert.Empty(Commands(Address))
    End Sub

    <Fact>
    Public Sub EndProcessThatCannotConnectStopsItsSpinner()
        ' The PC is given no WMIC.exe, only one process: explorer.exe with id 3012.
        Dim form = LookedUp(Address, "<namespace name=""root\cimv2""><Win32_Process><Name>explorer.exe</Name><ProcessId type=""UInt32"">3012</ProcessId></Win32_Process></namespace>")
        Click(form.cmdRefresh)
        Run(Sub() form.lvwProcesses.Items(0).Selected = True)
        ' Logging in with another password makes the end-process call fail to connect.
        LogIn(userPassword:="Other-Pass1")

        Assert.Equal({"Couldn't connect: Access is denied."}, Click(form.endprocessbutton))
        ' The second click must report the same error, which shows the failed first click left the
        ' button usable.
        Assert.Equal({"Couldn't connect: Access is denied."}, Click(form.endprocessbutton))
    End Sub

    <Fact>
    Public Sub RepairClientIsStarted()
        Dim form = LookedUp(Address, "", Wmic)

        Assert.Empty(Click(form.Button173))

        Assert.Equal("Successful trigger to 'Repair SCCM Client'", form.Label1173.Text)
        ' Exactly one command, with no schedule ID and no /NOINTERACTIVE switch.
        Assert.Equal({"WMIC /node:" & Address & " /namespace:\\root\ccm path sms_client CALL RepairClient"}, Commands(Address))
    End Sub

    <Fact>
    Public Sub InventoryDatesAreShown()
        ' The id is appended to eleven zeros, so it must be a single digit: 1 gives
        ' {00000000-0000-0000-0000-000000000001}.
        Dim status = Function(id As Integer, started As String) "<InventoryActionStatus><InventoryActionID>{00000000-0000-0000-0000-00000000000" & id & "}</InventoryActionID><LastCycleStartedDate>" & started & "</LastCycleStartedDate></InventoryActionStatus>"
        ' The dates use the WMI datetime form, with the offset in minutes after the sign: +060 is
        ' UTC+1, +000 is UTC and -300 is UTC-5.
        Dim form = LookedUp(Address, "<namespace name=""root\ccm\invagt"">" & status(1, "20240610081500.000000+060") & status(2, "20240609140000.000000+000") & status(3, "20240611073500.000000-300") & "</namespace>")

        For Each b In {(form.Button9162, form.Label9162, New DateTimeOffset(2024, 6, 10, 8, 15, 0, TimeSpan.FromHours(1))),
                       (form.Button9163, form.Label9163, New DateTimeOffset(2024, 6, 9, 14, 0, 0, TimeSpan.Zero)),
                       (form.Button9164, form.Label9164, New DateTimeOffset(2024, 6, 11, 7, 35, 0, TimeSpan.FromHours(-5)))}
            Assert.Empty(Click(b.Item1))
            ' The label shows the time converted to the test machine's local zone, so the expected
            ' text is built the same way rather than fixed.
            Assert.Equal(CStr(b.Item3.LocalDateTime), b.Item2.Text)
        Next
    End Sub

    <Fact>
    Public Sub RepairWmiStopsTheServicesRemovesTheRepositoryAndStartsThem()
        Dim service = Function(name As String) "<Win32_Service><Name>" & name & "</Name><State>Running</State><StartMode>Auto</StartMode></Win32_Service>"
        Dim form = LookedUp(Address, "<namespace name=""root\cimv2"">" & service("CcmExec") & service("Winmgmt") & "</namespace>")
        ' Reads every State element from the PC's file, in the order the services were given.
        Dim states = Function() Xml.Linq.XDocument.Load("/" & Address & "/pc.xml").Descendants("State").Select(Function(s) s.Value).ToArray()

        ' Without cmd.exe on the PC the repository cannot be removed, and the services stay stopped.
        Assert.Equal({Address & ": Can't create the kill process. Path not found"}, Click(form.SCCMREPAIRWMI))
        ' The services were stopped before the kill step failed and are not started again.
        Assert.Equal({"Stopped", "Stopped"}, states())

        ' An empty file is enough for the path to exist.
        File.WriteAllText("/" & Address & "/c$/Windows/System32/cmd.exe", "")
        Assert.Empty(Click(form.SCCMREPAIRWMI))

        Assert.Equal("Successful WMI FIX on : " & Address, form.Label1175.Text)
        ' The repository removal is the only command recorded.
        Assert.Equal({"CMD /C RD /S /Q %windir%\system32\wbem\Repository"}, Commands(Address))
        ' On success both services are running again.
        Assert.Equal({"Running", "Running"}, states())
    End Sub
End Class
