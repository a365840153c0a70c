''' <summary>
''' Checks the process tab: listing processes with their owners, ending one by starting a kill
''' command on the PC and refilling the list, and the CPU usage rows.
''' </summary>
Public Class ProcessesTests
    Private Const Pc = "127.0.42.2"
    ''' <summary>
    ''' The namespace element is left open so each test can append more elements before closing it.
    ''' </summary>
    Private Const Explorer = "<namespace name=""root\cimv2""><Win32_Process user=""jsmith"" domain=""LAB""><Name>explorer.exe</Name><ProcessId type=""UInt32"">3012</ProcessId><ExecutablePath>C:\Windows\explorer.exe</ExecutablePath></Win32_Process>"

    ''' <summary>
    ''' Each item becomes its subitems' text joined with |, so a whole row can be compared as one
    ''' string.
    ''' </summary>
    Private Shared Function Items(list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
    End Function

    <Fact>
    Public Sub ProcessesWithTheirOwners()
        Dim form = LookedUp(Pc, Explorer & "</namespace>")

        Assert.Empty(Click(form.cmdRefresh))

        Assert.Equal({"explorer.exe|3012|LAB\jsmith|C:\Windows\explorer.exe"}, Items(form.lvwProcesses))
    End Sub

    <Fact>
    Public Sub EndProcessStartsTaskkillAndRefills()
        Dim form = LookedUp(Pc, Explorer & "</namespace>", "Windows\System32\taskkill.exe")
        Click(form.cmdRefresh)
        Run(Sub() form.lvwProcesses.Items(0).Selected = True)

        Assert.Empty(Click(form.endprocessbutton))

        ' The last Win32_Process in pc.xml is the one that Create added, and its command uses
        ' 3012, the id of the selected row.
        Assert.Equal("Taskkill /PID 3012 /F", Xml.Linq.XDocument.Load("/" & Pc & "/pc.xml")...<Win32_Process>.Last().<CommandLine>.Value)
        Assert.Equal({"explorer.exe|3012|LAB\jsmith|C:\Windows\explorer.exe", "taskkill.exe|3016|LAB\rdtadmin|C:\Windows\System32\taskkill.exe"}, Items(form.lvwProcesses))
    End Sub

    <Fact>
    Public Sub ProcessorUsageLeavesOutTotalAndIdle()
        ' Each name|id|percent string becomes one perf-data element, so four processes are
        ' described.
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2"">" & String.Concat({"_Total|0|100", "Idle|0|92", "System|4|0", "explorer|3012|5"}.Select(Function(p) p.Split("|"c)).Select(Function(p) $"<Win32_PerfFormattedData_PerfProc_Process><Name>{p(0)}</Name><IDProcess type=""UInt32"">{p(1)}</IDProcess><PercentProcessorTime type=""UInt64"">{p(2)}</PercentProcessorTime></Win32_PerfFormattedData_PerfProc_Process>")) & "</namespace>")

        Assert.Empty(Click(form.ProcessorUsage))

        ' The _Total and Idle rows are dropped, and System's 0 percent shows as a single space.
        Assert.Equal({"System|4| ", "explorer|3012|5"}, Items(form.ListViewProcessorUsage))
    End Sub
End Class
