''' <summary>
''' Drives Form5 into failure paths against PCs built by LookedUp and MakePc, then checks the boxes
''' it shows and the state it leaves behind. A kill with no program file on the PC fails and starts
''' nothing. A PC without the cimv2 namespace refuses both queries but still yields its registry
''' version. A registry value the PC lacks leaves its details row with an empty value.
''' </summary>
Public Class ErrorPathTests
    Private Const Pc = "127.0.42.6"

    <Fact>
    Public Sub CreateOfAMissingProgramIsPathNotFound()
        ' No taskkill.exe file is placed under System32 here, so the kill that the selected row
        ' asks for cannot be created.
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_Process><Name>explorer.exe</Name><ProcessId type=""UInt32"">3012</ProcessId></Win32_Process></namespace>")
        Click(form.cmdRefresh)
        Run(Sub() form.lvwProcesses.Items(0).Selected = True)

        Assert.Equal({Pc & ": Can't create the kill process. Path not found"}, Click(form.endprocessbutton))

        Assert.Single(Xml.Linq.XDocument.Load("/" & Pc & "/pc.xml")...<Win32_Process>)
    End Sub

    <Fact>
    Public Sub PcWithoutCimv2CannotBeConnected()
        Dim form = LookedUp(Pc, "")
        ' MakePc rebuilds the PC after the lookup with only root\DEFAULT and one registry value,
        ' so later queries to root\cimv2 fail.
        MakePc(Pc, "<namespace name=""root\DEFAULT"" /><registry><key path=""HKLM\SOFTWARE\1E\NomadBranch""><value name=""ProductVersion"">6.3.100.29</value></key></registry>")

        Assert.Equal({"Couldn't connect: Invalid namespace"}, Click(form.ProcessorUsage))
        Assert.Equal({"Couldn't connect: Invalid namespace"}, Click(form.Gather1EResults))

        Assert.Equal({"", "6.3.100.29", ""}, {form.IPAddressValue, form.NomadProductVersionValue, form.NomadServiceValue}.Select(Function(l) l.Text))
    End Sub

    <Fact>
    Public Sub MissingRegistryValueLeavesItsDetailsRowBlank()
        Dim form = LookedUp(Pc, "<registry><key path=""HKLM\SOFTWARE\Microsoft\Windows NT\CurrentVersion""><value name=""ProductName"">Windows 10 Enterprise</value></key></registry>")

        Click(form.GETpcDETAILSnow)

        Dim rows = form.DataGridViewDetails.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "|" & r.Cells(1).Value).ToList()
        Assert.Contains("Product Name|Windows 10 Enterprise", rows)
        Assert.Contains("Version|", rows)
    End Sub
End Class
