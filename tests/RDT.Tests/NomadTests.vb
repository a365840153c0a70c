''' <summary>
''' Checks that Gather1EResults fills its labels from the PC's cimv2 queries, its registry versions,
''' its service states and the byte size of a folder on its C$ share.
''' </summary>
Public Class NomadTests
    Private Const Pc = "127.0.42.5"

    <Fact>
    Public Sub Gather1EResults()
        ' Multi-valued IPAddress and IPSubnet entries are joined with a space in their labels.
        Dim form = LookedUp(Pc, "<namespace name=""root\cimv2""><Win32_NetworkAdapterConfiguration><IPEnabled>True</IPEnabled><IPAddress><v>10.1.2.3</v><v>fe80::1</v></IPAddress><IPSubnet><v>255.255.255.0</v><v>64</v></IPSubnet></Win32_NetworkAdapterConfiguration>" &
            "<Win32_Service><Name>NomadBranch</Name><State>Running</State></Win32_Service><Win32_Service><Name>PXELiteServer</Name><State>Stopped</State></Win32_Service></namespace>" &
            "<registry><key path=""HKLM\SOFTWARE\1E\NomadBranch""><value name=""ProductVersion"">6.3.100.29</value></key><key path=""HKLM\SOFTWARE\Wow6432Node\1E\PXELiteServer""><value name=""ProductVersion"">3.0.100.7</value></key></registry>")
        Directory.CreateDirectory("/" & Pc & "/c$/ProgramData/1E/NomadBranch/Logfiles")
        File.WriteAllText("/" & Pc & "/c$/ProgramData/1E/NomadBranch/cache.dat", New String("x"c, 1000))
        ' The folder's two files hold 1000 and 24 bytes, so the size label must read 1024, which
        ' includes the file in the Logfiles subfolder.
        File.WriteAllText("/" & Pc & "/c$/ProgramData/1E/NomadBranch/Logfiles/NomadBranch.log", New String("x"c, 24))

        Assert.Empty(Click(form.Gather1EResults))

        Assert.Equal({"10.1.2.3 fe80::1", "255.255.255.0 64", "6.3.100.29", "3.0.100.7", "Running", "Stopped", "1024"},
            {form.IPAddressValue, form.IPsubnetValue, form.NomadProductVersionValue, form.PXEProductVersionValue, form.NomadServiceValue, form.PXEServiceValue, form.NomadFolderSizeValue}.Select(Function(l) l.Text))
    End Sub
End Class
